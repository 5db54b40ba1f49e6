''' <summary>
''' This is stored as a Byte; Speed follows Cycle as 1.
''' </summary>
Public Enum VAR_FAN_BY As Byte
    Cycle = 0
    Speed
    ' Names the Smart settings (Smart) use.
    VarFanBy_2_4_Point = Cycle
    VarFanBySpeed = Speed
    SENSOR = Speed
End Enum
