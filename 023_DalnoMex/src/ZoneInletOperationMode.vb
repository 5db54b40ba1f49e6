''' <summary>
''' PRESSURE is 0, so it is the default; POSITION is 1.
''' </summary>
Public Enum ZoneInletOperationMode As Byte
    PRESSURE = 0
    POSITION
End Enum
