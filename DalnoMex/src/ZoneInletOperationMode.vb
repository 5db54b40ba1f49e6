''' <summary>
''' PRESSURE is 0, so it is the default; POSITION is 1.
''' </summary>
Public Enum ZoneInletOperationMode As Byte
    PRESSURE = 0
    POSITION
    ' Names the PlatinumPro tables use.
    ZONE_INLET_OP_APART = 2
End Enum
