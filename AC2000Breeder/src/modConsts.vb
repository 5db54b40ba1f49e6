''' <summary>
''' Shared constants: the day limit, two relay layout values, humidity and A/D scaling factors,
''' counts of stir fans, sensors, heaters, radiant heaters, lights and extra systems, the screen row
''' limit, the alarm type and the curve size.
''' </summary>
Public Module modConsts
    Public Const MAX_DAY As Short = 500

    Public Const RELAY_LAYOUT As Integer = 28
    Public Const RELAY_LAYOUT_HP As Integer = 32

    Public Const AD_HUM As Double = 2.55
    Public Const A_D_multiplier As Double = 5.1

    Public Const TOTAL_STIR_FAN As Short = 15

    Public Const SENSORS_NUM As Short = 18
    Public Const TOTAL_HEATERS As Short = 6
    Public Const TOTAL_RAD_HEATERS As Short = 8
    Public Const TOTAL_LIGHT As Short = 1

    Public Const MAX_SCREEN_ROW As Short = 23

    Public Const TOTAL_EXT_SYS As Short = 4
    Public Const ALARM_TYPE As Short = 121
    Public Const CURVE_SIZE As Short = 30   '  curve size in bytes  

End Module
