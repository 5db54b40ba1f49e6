''' <summary>
''' Byte fan pressure settings numbered 0 to 3 in declared order.
''' </summary>
Public Enum FAN_PRESSURE As Byte
    e0_05 = 0
    e0_10 = 1
    e0_15 = 2
    e0_20 = 3
End Enum
