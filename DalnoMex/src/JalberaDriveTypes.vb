''' <summary>
''' Byte drive models numbered 0 to 5 in declared order.
''' </summary>
Public Enum JalberaDriveTypes As Byte
    VX51HR = 0
    VX51HO
    VX51HE
    VX55HO
    VX55HR
    VX55HE
End Enum
