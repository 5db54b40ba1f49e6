''' <summary>
''' PROPORTIONAL is 0, so it is the default; LINEAR is 1.
''' </summary>
Public Enum VarHeatMode As Byte
    PROPORTIONAL = 0
    LINEAR
End Enum
