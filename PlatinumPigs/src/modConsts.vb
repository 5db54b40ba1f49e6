''' <summary>
''' Defines scale-channel types, with feed bins coded 3 to 6, and level control modes coded 0 to 5.
''' </summary>
Public Class modConsts

    Public Enum Installed_Scales_Pigs As Integer
        NONE = 0
        FEED_BIN_1 = 3
        FEED_BIN_2 = 4
        FEED_BIN_3 = 5
        FEED_BIN_4 = 6
    End Enum

    Public Enum LevelControl As Integer
        CM_ByDay = 0
        CM_ByDayCurve = 1
        CM_ByTime = 2
        CM_SoftMin = 3
        CM_ByWeight = 4
        CM_NONE = 5
    End Enum

End Class
