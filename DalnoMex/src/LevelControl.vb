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
    ' Names the PlatinumPro tables use.
    None = CM_ByDay
    CurveRatio = CM_ByDayCurve
    Soft = CM_SoftMin
    WeightDemandUnit = CM_ByWeight
    ' Names the PlatinumPro tables use.
    ByWeight = CM_ByWeight
    ByWeightCurve = CM_ByWeight
    ByTemperature = CM_SoftMin
    ' Names the PlatinumPro ventilation levels use.
    BY_WEIGHT = CM_ByWeight
    Ventilation_by_Weight_PWM = CM_ByWeight
    ' Names the PlatinumPro tables use.
    VentLeveByWeight = CM_ByWeight
    MinMaxLEVEL = CM_SoftMin
    ' Names the Platinum controller class (CyroTix cControl_PlatinumPro) uses.
    SoftMinimum = CM_SoftMin
    Tunnel = 6
End Enum
