''' <summary>
''' Byte fan profiles numbered 0 to 5, with eLAST_FAN_PRILE = 6 marking the count.
''' </summary>
Public Enum FAN_PROFILE As Byte
    eHR_51 = 0
    eHO_51 = 1
    eHE_51 = 2
    eHO_55 = 3
    eHR_55 = 4
    eHE_55 = 5
    eLAST_FAN_PRILE = 6
End Enum
