''' <summary>
''' Codes for what an analog output drives: nothing (0), a variable fan (1) or light (2).
''' </summary>
Public Enum AnalogOutput
    None = 0
    VariableFan = 1
    Light = 2
End Enum
