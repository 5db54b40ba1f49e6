' Holds the counts, sizes and numbering shared by the history and relay code. It includes
' per-device totals, table sizes such as MAX_DAY, which cHisTable uses to cap rows and offsets,
' and enumerations that number history columns, relay functions and variable-speed outputs.
' Several enumerations add alias names with explicit values after their sequential members. Two
' names can then share one value, and turning such a number back into a name may give either.
Option Explicit On
Public Module modConsts
    ''' <summary>
    ''' Width of the AS relay block in Relays. AS_RELAY_40 is computed from it, so changing this
    ''' value moves that member.
    ''' </summary>
    Public Const TOTAL_AS_RELAY As Short = 40
    Public Const TOTAL_AS_RELAY_80 As Short = 80
    Public Const minutes_in_day As Integer = 1440

    ''' <summary>
    ''' 186 equals the count of Relays values from NONE = 0 through AS_RELAY_40 = 185.
    ''' </summary>
    Public Const TOTAL_RELAY_DEVICES As Short = 186
    Public Const TOTAL_RELAY_DEVICES_80 As Short = 203
    Public Const TOTAL_HEATERS As Short = 8
    Public Const TOTAL_RAD_HEATERS As Short = 8
    Public Const TOTAL_HIGH_HEATERS As Short = 8
    Public Const TOTAL_A2D_CURTAINS As Short = 6
    Public Const TOTAL_TUNNEL_FANS As Short = 16
    Public Const TOTAL_EXH_FANS As Short = 16
    Public Const TOTAL_STIR_FANS As Short = 16
    Public Const TOTAL_COOL_PAD As Short = 4
    Public Const TOTAL_FOGGERS As Short = 4
    Public Const TOTAL_CURTAINS As Short = 12

    'EX reley
    Public Const TOTAL_EXT_SYS As Short = 4
    Public Const TOTAL_WATER As Short = 2

    Public Const TOTAL_FEED As Short = 2
    Public Const TOTAL_LIGHT As Short = 2
    Public Const TOTAL_AUGER As Short = 2

    'AIO heating
    Public Const TOTAL_VAR_FANS As Short = 4
    Public Const TOTAL_VAR_HEAT As Short = 8

    'NOT EDIT FROM HERE BELOW (only Velvono)
    Public Const TOTAL_FANS As Short = 48
    Public Const TOTAL_ANALOG_OUTPUTS As Short = 26


    Public Const TEMP_SETTING As Short = 125
    Public Const TEMP_INPUT As Short = 140


    Public Const S_D_SIZE As Short = 100
    Public Const CURVE_SIZE As Short = 30
    Public Const MAX_SCREEN_ROW As Short = 77
    Public Const SWITCHED_CARDS As Short = 8


    ''' <summary>
    ''' Days the history tables hold. cHisTable caps its rows at this value, and past it starts at
    ''' growth day minus 80; for example, day 100 gives first_day 20.
    ''' </summary>
    Public Const MAX_DAY As Short = 80
    Public Const ALARM_SIZE As Short = 250
    Public Const EVENT_SIZE As Short = 999

    Public Const TOTAL_HISTORY As Short = 60
    Public Const HISTORY_SIZE As Short = 10000
    Public Const ALARM_TYPE As Short = 122

    Public Const RELAY_LAYOUT As Short = 41

    Public Const MAX_ANALOG_INTPUT As short  = 2
    Public Const MAX_DIGITAL_INTPUT As Short = 2

    ''' <summary>
    ''' Members are numbered 0 to 5 in order, and the aliases below reuse 2, 0 and 3.
    ''' </summary>
    Public Enum LevelControl
        CM_ByDay
        CM_ByTime
        CM_SoftMin
        CM_ByWeight
        CM_ByFlexWeight
        CM_NONE
        ' Names Sys_MinMaxLevel uses: MinMaxSoftware + MinMaxSuply is the soft mode (soft difference and
        ' temperature choice shown); SupplySoftMinMax shows the soft difference alone.
        MinMaxSoftware = CM_SoftMin
        MinMaxSuply = CM_ByDay
        SupplySoftMinMax = CM_ByWeight
    End Enum


    Public Enum HISTORY_VIEW_ITEMS
        ''' <summary>
        ''' Values count up from 0. Each sensor takes a MIN, AVG, MAX triple, so TEMP_n_MIN is 7 + 3
        ''' × (n − 1); for example, TEMP_2_MIN is 10. Inserting a member shifts every later value.
        ''' </summary>
        GROWTH_DAY
        HISTORY_TIME
        LEVEL
        TARGET_TEMP
        HOUSE_TEMP_MIN
        HOUSE_TEMP_AVG
        HOUSE_TEMP_MAX
        TEMP_1_MIN
        TEMP_1_AVG
        TEMP_1_MAX
        TEMP_2_MIN
        TEMP_2_AVG
        TEMP_2_MAX
        TEMP_3_MIN
        TEMP_3_AVG
        TEMP_3_MAX
        TEMP_4_MIN
        TEMP_4_AVG
        TEMP_4_MAX
        TEMP_5_MIN
        TEMP_5_AVG
        TEMP_5_MAX
        TEMP_6_MIN
        TEMP_6_AVG
        TEMP_6_MAX
        TEMP_7_MIN
        TEMP_7_AVG
        TEMP_7_MAX
        TEMP_8_MIN
        TEMP_8_AVG
        TEMP_8_MAX
        TEMP_9_MIN
        TEMP_9_AVG
        TEMP_9_MAX
        TEMP_10_MIN
        TEMP_10_AVG
        TEMP_10_MAX
        TEMP_11_MIN
        TEMP_11_AVG
        TEMP_11_MAX
        TEMP_12_MIN
        TEMP_12_AVG
        TEMP_12_MAX
        TEMP_13_MIN
        TEMP_13_AVG
        TEMP_13_MAX
        OUTSIDE_MIN
        OUTSIDE_AVG
        OUTSIDE_MAX
        HUMIDITY_IN_MIN
        HUMIDITY_IN_AVG
        HUMIDITY_IN_MAX
        HUMIDITY_OUT_MIN
        HUMIDITY_OUT_AVG
        HUMIDITY_OUT_MAX
        WINDSPEED_AVG
        WINDSPEED_MAX
        WINDDIR_AVG
        WATER_CON
        FEED_CON
        CO2_MIN
        CO2_AVG
        CO2_MAX
        ''' <summary>
        ''' Its value, 63, equals the number of members before it.
        ''' </summary>
        BROWSER_ITEMS
    End Enum

    ''' <summary>
    ''' Stored as Byte, so every value must fit 0 to 255. Members count up from NONE until an
    ''' explicit value appears; HEAT1 to HEAT_HIGH8 take 1 to 16.
    ''' </summary>
    Public Enum Relays As Byte
        NONE = 0
        HEAT1       'Bugs 23383
        HEAT_HIGH1
        HEAT2
        HEAT_HIGH2
        HEAT3
        HEAT_HIGH3
        HEAT4
        HEAT_HIGH4
        HEAT5
        HEAT_HIGH5
        HEAT6
        HEAT_HIGH6
        HEAT7
        HEAT_HIGH7
        HEAT8
        HEAT_HIGH8
        'radiant heaters
        RADIANT1LOW
        RADIANT1HIGH
        RADIANT1IGNITION    'Bugs 23383

        RADIANT2LOW
        RADIANT2HIGH
        RADIANT2IGNITION

        RADIANT3LOW
        RADIANT3HIGH
        RADIANT3IGNITION

        RADIANT4LOW
        RADIANT4HIGH
        RADIANT4IGNITION

        RADIANT5LOW
        RADIANT5HIGH
        RADIANT5IGNITION

        RADIANT6LOW
        RADIANT6HIGH
        RADIANT6IGNITION

        RADIANT7LOW
        RADIANT7HIGH
        RADIANT7IGNITION

        RADIANT8LOW
        RADIANT8HIGH
        RADIANT8IGNITION

        'Tunnel Fans
        TUN_FAN1
        TUN_FAN2
        TUN_FAN3
        TUN_FAN4
        TUN_FAN5
        TUN_FAN6
        TUN_FAN7
        TUN_FAN8
        TUN_FAN9
        TUN_FAN10
        TUN_FAN11
        TUN_FAN12
        TUN_FAN13
        TUN_FAN14
        TUN_FAN15
        TUN_FAN16
    
        'Exhaust fans
        EXH_FAN1
        EXH_FAN2
        EXH_FAN3
        EXH_FAN4
        EXH_FAN5
        EXH_FAN6
        EXH_FAN7
        EXH_FAN8
        EXH_FAN9
        EXH_FAN10
        EXH_FAN11
        EXH_FAN12
        EXH_FAN13
        EXH_FAN14
        EXH_FAN15
        EXH_FAN16

        'CIRC FANS
        STIRFAN1
        STIRFAN2
        STIRFAN3
        STIRFAN4
        STIRFAN5
        STIRFAN6
        STIRFAN7
        STIRFAN8
        STIRFAN9
        STIRFAN10
        STIRFAN11
        STIRFAN12
        STIRFAN13
        STIRFAN14
        STIRFAN15
        STIRFAN16

        'Cooling pad
        COOL_PAD1
        COOL_PAD2
        COOL_PAD3
        COOL_PAD4
        FOGGER1
        FOGGER2
        FOGGER3
        FOGGER4

        'EXTENTION SYSTEM
        EXT_SYS1
        EXT_SYS2
        EXT_SYS3
        EXT_SYS4

        'Curtains Relay Layout
        'Curtains 1
        CURT1_OP
        CURT1_Cl

        'Curtains 2
        CURT2_OP
        CURT2_Cl

        'Curtains 3
        CURT3_OP
        CURT3_CL

        'Curtains 4
        CURT4_OP
        CURT4_CL

        'Curtains 5
        CURT5_OP
        CURT5_Cl

        'Curtains 6
        CURT6_OP
        CURT6_Cl

        'Curtains 7
        CURT7_OP
        CURT7_CL

        'Curtains 8
        CURT8_OP
        CURT8_CL


        'Curtains 9
        CURT9_Op
        CURT9_Cl

        'Curtains 10
        CURT10_OP
        CURT10_Cl

        'Curtains 11
        CURT11_OP
        CURT11_CL

        'Curtains 12
        CURT12_OP
        CURT12_CL

        ''' <summary>
        ''' WATER1 is 125. The count continues through ALARM = 133 to WATER_LINE10 = 145.
        ''' </summary>
        WATER1
        WATER2

        FEED1
        FEED2

        LIGHT1
        LIGHT2

        AUGER1
        AUGER2

        ALARM
        WATER_MAIN
        WATER_BYPASS
        WATER_LINE1
        WATER_LINE2
        WATER_LINE3
        WATER_LINE4
        WATER_LINE5
        WATER_LINE6
        WATER_LINE7
        WATER_LINE8
        WATER_LINE9
        WATER_LINE10

        'AS Relays
        AS_RELAY_1
        ''' <summary>
        ''' 146 + 40 − 1 gives 185. The 38 values in between carry no names.
        ''' </summary>
        AS_RELAY_40 = Relays.AS_RELAY_1 + TOTAL_AS_RELAY - 1

        ''' <summary>
        ''' Explicit values stop the count here, so 186 to 246 are unnamed and OUTSIDE to
        ''' SET_TEMPERATURE take 247 to 254.
        ''' </summary>
        OUTSIDE = 247
        ThirdBROOD = 248
        SecendBROOD = 249
        FirstBROOD = 250
        FULL_HOUSE = 251
        NATURAL_SET = 252
        TUNNEL_SET = 253

        SET_TEMPERATURE = 254
        ' Names the tables use: RFn is relay function n; the dampers stand for the last fan of their group.
        RF41 = TUN_FAN1
        RF56 = TUN_FAN16
        RF57 = EXH_FAN1
        RF72 = EXH_FAN16
        tunnel_fan_on_off = TUN_FAN1
        exhaust_fan_on_off = EXH_FAN1
        TUN_DAMPER = TUN_FAN16
        EXH_DAMPER = EXH_FAN16
        water_1 = WATER1
        water_2 = WATER2
        feed_1 = FEED1
        feed_2 = FEED2
        auger_1 = AUGER1
        auger_2 = AUGER2
        light_ramp_1 = LIGHT1
        light_ramp_2 = LIGHT2
        LightRelay = LIGHT1
        LightVar = LIGHT2
        CurtainOpen1 = CURT1_OP
        CurtainOpen2 = CURT2_OP
        CurtainOpen3 = CURT3_OP
        CurtainOpen4 = CURT4_OP
        CurtainOpen5 = CURT5_OP
        CurtainOpen6 = CURT6_OP
        CurtainOpen7 = CURT7_OP
        CurtainOpen8 = CURT8_OP
        CurtainOpen9 = CURT9_Op
        CurtainOpen10 = CURT10_OP
        CurtainOpen11 = CURT11_OP
        CurtainOpen12 = CURT12_OP
    End Enum

    Public Enum VARIABLE_SPEED
        ''' <summary>
        ''' Values start at 1, so 0 is not a defined member.
        ''' </summary>
        VARIABLE_SPEED_1 = 1
        VARIABLE_SPEED_2 = 2
        VARIABLE_SPEED_3 = 3
        VARIABLE_SPEED_4 = 4
        ' Names FanAirCapacity uses for the first and last of the four outputs.
        FAN_2 = VARIABLE_SPEED_1
        FAN_5 = VARIABLE_SPEED_4
    End Enum

End Module
