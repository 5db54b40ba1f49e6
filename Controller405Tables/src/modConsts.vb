' Numbering tables used by the controller tables: relay and device codes, added analog output
' functions, history view columns and their groups, and digital sensor codes. Most members count
' up by one from the member before, so a member's number depends on every member above it. The
' tables rely on these numbers, such as offsets from RADIANT16IGNITION and the scan of codes 165
' to 174. BROWSER_ITEMS and NOF_DIGITAL_SENSORS each equal the number of members before them.
Imports Ralsator
Imports DalnoMex.modEnvironment

Public Module modConsts


    ''' <summary>
    ''' Codes from NONE = 0 upward: HEAT1 to HEAT16 are 1 to 16, the radiant triples 17 to 64,
    ''' TUN_FAN1 to TUN_FAN20 65 to 84, and EXH_FAN1 to EXH_FAN10 85 to 94. Inserting a member above
    ''' a group moves every later code.
    ''' </summary>
    Public Enum Relays As Short
        NONE = 0

        'Heating
        HEAT1
        HEAT2
        HEAT3
        HEAT4
        HEAT5
        HEAT6
        HEAT7
        HEAT8
        HEAT9
        HEAT10
        HEAT11
        HEAT12
        HEAT13
        HEAT14
        HEAT15
        HEAT16


        'Radiant
        RADIANT1LOW
        RADIANT1HIGH
        RADIANT1IGNITION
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
        RADIANT9LOW
        RADIANT9HIGH
        RADIANT9IGNITION
        RADIANT10LOW
        RADIANT10HIGH
        RADIANT10IGNITION
        RADIANT11LOW
        RADIANT11HIGH
        RADIANT11IGNITION
        RADIANT12LOW
        RADIANT12HIGH
        RADIANT12IGNITION
        RADIANT13LOW
        RADIANT13HIGH
        RADIANT13IGNITION
        RADIANT14LOW
        RADIANT14HIGH
        RADIANT14IGNITION
        RADIANT15LOW
        RADIANT15HIGH
        RADIANT15IGNITION
        RADIANT16LOW
        RADIANT16HIGH
        RADIANT16IGNITION

        'Tunnel fans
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
        TUN_FAN17
        TUN_FAN18
        TUN_FAN19
        TUN_FAN20

        'Exhaust Fans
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

        'Stir Fans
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

        'Cool
        COOL1
        COOL2
        COOL3
        COOL4

        'Cooling Pad
        COOL_PAD1
        COOL_PAD2
        COOL_PAD3
        COOL_PAD4

        'Fogger
        FOGGER1
        FOGGER2
        FOGGER3
        FOGGER4

        'Curtains
        CURT1_Op
        CURT1_Cl
        CURT2_Op
        CURT2_Cl
        CURT3_Op
        CURT3_CL
        CURT4_OP
        CURT4_CL

        'External Systems
        EXT_SYS1
        EXT_SYS2
        EXT_SYS3
        EXT_SYS4

        'Tunnel Inlet
        TUNNEL_OP
        TUNNEL_CL

        'Inlet
        INLET_OP
        INLET_CL
        INLET_OP_2
        INLET_CL_2

        'Water
        WATER1
        WATER2
        WATER3
        WATER4

        'Feed
        FEED1
        FEED2
        FEED3
        FEED4

        'Light
        LIGHT1
        LIGHT2
        LIGHT3
        LIGHT4


        'Auger
        AUGER1
        AUGER2
        AUGER3
        AUGER4

        'Other
        FEEDER_WIN_OP
        FEEDER_WIN_CL


        'Line up and down
        FEED_LINE_UP
        FEED_LINE_DN
        DRINK_LINE_UP
        DRINK_LINE_DN

        ALARM 'General alarm for a fail switch.

        'water lines
        WATER_MAIN
        ''' <summary>
        ''' WATER_MAIN is 163 and WATER_BYPASS 164, so WATER_LINE1 to WATER_LINE10 fall on 165 to
        ''' 174.
        ''' </summary>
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

        VENT_SPEED

        ATTIC_OP
        ATTIC_CL
        FAIL_SAFE

        ''' <summary>
        ''' AS_RELAY_1 lands on 179 by counting, and the fixed 218 and 258 equal 179 + 39 and 179 +
        ''' 79. So AS_RELAY_n is 178 + n only while the members above keep their count.
        ''' </summary>
        AS_RELAY_1
        AS_RELAY_40 = 218
        AS_RELAY_80 = 258

        'Not real relays, just for use in the new curves system
        ATTIC
        OUTSIDE
        _3RD_BROOD
        _2ND_BROOD
        _1ST_BROOD
        FULL_HOUSE
        NATURAL
        TUNNEL

        SET_TEMPERATURE



    End Enum

    ''' <summary>
    ''' Analog output functions the 4.05 controllers add after the Ralsator ones (VARIABLE_HEAT_8);
    ''' the names build the PP_AnalogOutput language keys.
    ''' </summary>
    Public Enum Analog_Outputs
        ''' <summary>
        ''' Heating fans 1 to 4 take VARIABLE_HEAT_8 + 1 to + 4, and cooling fans 1 to 4 take + 5 to
        ''' + 8.
        ''' </summary>
        AnalogCycleHeatingFan1Output = Ralsator.modConsts.Analog_Outputs.VARIABLE_HEAT_8 + 1
        AnalogCycleHeatingFan2Output
        AnalogCycleHeatingFan3Output
        AnalogCycleHeatingFan4Output
        AnalogCycleCoolingFan1Output
        AnalogCycleCoolingFan2Output
        AnalogCycleCoolingFan3Output
        AnalogCycleCoolingFan4Output
    End Enum

    ''' <summary>
    ''' Zero-based codes: GROWTH_DAY is 0, TARGET_TEMP 2, the house and TEMP_1 to TEMP_9 triples 3
    ''' to 32, CO2 45 to 47, LEVEL 50 and BROWSER_ITEMS 51.
    ''' </summary>
    Public Enum HISTORY_VIEW_ITEMS
        GROWTH_DAY
        HISTORY_TIME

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

        ATTIC_MIN
        ATTIC_AVG
        ATTIC_MAX

        OUTSIDE_MIN
        OUTSIDE_AVG
        OUTSIDE_MAX

        HUMIDITY_IN_MIN
        HUMIDITY_IN_AVG
        HUMIDITY_IN_MAX

        HUMIDITY_OUT_MIN
        HUMIDITY_OUT_AVG
        HUMIDITY_OUT_MAX

        ''' <summary>
        ''' CO2 runs MIN, MAX, AVG, unlike the MIN, AVG, MAX order of the other triples.
        ''' </summary>
        CO2_MIN
        CO2_MAX
        CO2_AVG

        'WATER
        WATER_CON

        'Feed
        FEED_CON

        'Level
        LEVEL

        BROWSER_ITEMS

    End Enum

    ''' <summary>
    ''' The values are explicit and not consecutive: TEMPERATURE is 2, while every group except
    ''' NUMBER and TEMPERATURE lies from 10 to 14.
    ''' </summary>
    Public Enum HISTORY_VIEW_ITEMS_GROUP
        NUMBER = 0
        DAY = 10
        TIME = 11
        TEMPERATURE = 2
        HUMIDITY = 12
        WATER = 13
        FEED = 14
    End Enum

    ''' <summary>
    ''' Codes 1 to 19 name the sensors after None = 0, which makes NOF_DIGITAL_SENSORS 20.
    ''' </summary>
    Public Enum DigitalSensorsCodes
        None = 0

        WaterMeter1
        WaterMeter2
        WaterMeter3
        WaterMeter4
        CoolPadWaterMeter
        FoggerWaterMeter

        FeedCount1
        FeedCount2
        FeedCount3
        FeedCount4

        Auger1
        Auger2
        Auger3
        Auger4

        AuxAlarm1
        AuxAlarm2
        AuxAlarm3
        AuxAlarm4

        LowWaterPressure

        NOF_DIGITAL_SENSORS
    End Enum

End Module
