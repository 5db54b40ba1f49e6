''' <summary>
''' Int16-backed, implicit values 0 to 5; CM_NONE is 5, not 0.
''' </summary>
Public Enum LevelControl As Int16
    CM_ByDay
    CM_ByDayCurve
    CM_ByTime
    CM_SoftMin
    CM_ByWeight
    CM_NONE
    MinMaxLevelDay = CM_ByDay
    MinMaxLevelByTime = CM_ByTime
    MinMaxLevelWeight = CM_SoftMin
End Enum
