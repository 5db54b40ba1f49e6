''' <summary>
''' Byte-backed with explicit values 0 to 5.
''' </summary>
Public Enum ScaleModeBro As Byte
    Auto = 0
    Custom = 1
    Cobb500 = 2
    Cobb700 = 3
    Ross308 = 4
    Ross708 = 5
End Enum
