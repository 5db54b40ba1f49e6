''' <summary>
''' Gathers fifteen parameter sub-structures, covering the temperature curve, heaters, ventilation,
''' pressure, cooling, foggers, humidity, levels, curtains, light, feed, emergency, alarm and
''' natural ventilation, into one value. Initialize prepares only curtain_setup; the other members
''' are left as declared.
''' </summary>
Structure SystemParameters_Struct

    Public temp_curve As Sys_TempCurve_Struct
    Public rad As Sys_RadiantHeaters_Struct
    Public vent_levels As Sys_VentLevels_Struct
    Public pressure As Sys_StaticPressure_Struct
    Public cool_pad As Sys_CoolPad_Struct
    Public foggers As Sys_Foggers_Struct
    Public humidity As Sys_Humidity_struct
    Public min_max_level As Sys_MinMaxLevel_Struct
    Public curtain_level As Sys_CurtainLevel_Struct
    Public curtain_setup As Sys_CurtainSetup_Struct
    Public light As Sys_Light_Struct
    Public feed As Sys_FeedInv_Struct
    Public emergency As Sys_EmergencySet_Struct
    Public alarm As Sys_Alarm_Setting_Struct
    Public natural_min_vent As Sys_NaturalCurtain_Struct

    Public Sub Initialize()
        curtain_setup.Initialize()
    End Sub

End Structure
