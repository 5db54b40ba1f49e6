''' <summary>
''' Variable-heat mode stored as a byte with just two values, PROPORTIONAL 0 and LINEAR 1; every
''' other name in the enum equals one of these two.
''' </summary>
Public Enum VarHeatMode As Byte
    PROPORTIONAL = 0
    LINEAR
    ' Names the PlatinumPro tables use.
    ByTemp = PROPORTIONAL
    VarHeat = PROPORTIONAL
    Output_Temperature_diff = PROPORTIONAL
    By_Heat_Difference_Only = PROPORTIONAL
    Modulating = PROPORTIONAL
    SetpointMode = PROPORTIONAL
    HystMode = LINEAR
End Enum
