''' <summary>
''' Holds the shared constants and enumerations for the controller tables: analog sensor codes,
''' analog output codes, relay codes, history view item indexes and groups, vent modes, relay mode
''' bits and a chart axis option. Most enums use implicit numbering, where each member is one more
''' than the one before, so inserting or reordering a member shifts every later value. VENTMODES
''' reuses Relays values, so a vent mode equals the code of its open relay. The feeder table
''' searches _RelaysLayout for Relays members, so these values must match what that layout holds.
''' </summary>
Public Module modConsts
    Public Const CONTROLLER_DAILY_DB_SIZE As Integer = 128
    Public Enum AnalogSensorsCodes
        ''' <summary>
        ''' None takes 0, so TemperatureN has the value N (1 to 18), HumidityIn1 is 19, HumidityOut
        ''' is 21 and Power is 27.
        ''' </summary>
        None

        Temperature1
        Temperature2
        Temperature3
        Temperature4

        Temperature5
        Temperature6
        Temperature7
        Temperature8

        Temperature9
        Temperature10
        Temperature11
        Temperature12

        Temperature13
        Temperature14
        Temperature15
        Temperature16

        Temperature17
        Temperature18
        HumidityIn1
        HumidityIn2
        HumidityOut
        CO2
        Light
        CircuitBreaker
        VentPosition1
        VentPosition2
        Power

        ''' <summary>
        ''' NumberOfSensors is 28, which is the count of members before it, None included.
        ''' </summary>
        NumberOfSensors

    End Enum
    Public Enum Analog_Outputs
        ''' <summary>
        ''' NONE is 0, so the groups of four start at 1, 5 and 9, and VARIABLE_HEAT_1 to
        ''' VARIABLE_HEAT_8 take 13 to 20.
        ''' </summary>
        NONE
        VARIABLE_SPEED_1
        VARIABLE_SPEED_2
        VARIABLE_SPEED_3
        VARIABLE_SPEED_4
        LIGHT_DIMMER_1
        LIGHT_DIMMER_2
        LIGHT_DIMMER_3
        LIGHT_DIMMER_4
        VARIABLE_STIR_FAN_1
        VARIABLE_STIR_FAN_2
        VARIABLE_STIR_FAN_3
        VARIABLE_STIR_FAN_4
        VARIABLE_HEAT_1
        VARIABLE_HEAT_2
        VARIABLE_HEAT_3
        VARIABLE_HEAT_4
        VARIABLE_HEAT_5
        VARIABLE_HEAT_6
        VARIABLE_HEAT_7
        VARIABLE_HEAT_8
        ' Outputs the 4.06 controllers add after VARIABLE_HEAT_8.
        VARIABLE_AIR_AUGER1
        ''' <summary>
        ''' With VARIABLE_AIR_AUGER1 at 21, these members take 22 through 28 in order.
        ''' </summary>
        VARIABLE_AIR_AUGER2
        VARIABLE_AIR_AUGER3
        FOGGERS_OP_1
        FOGGERS_OP_2
        FOGGERS_OP_3
        FOGGERS_OP_4
        FOGGERS_OP_5
    End Enum

    ''' <summary>
    ''' Values are stored as Short and count up from NONE = 0 without gaps until AS_RELAY_1; for
    ''' example HEAT1 to HEAT16 are 1 to 16, the radiant triples take 17 to 64, and FEEDER_WIN_OP to
    ''' DRINK_LINE_DN are 156 to 161.
    ''' </summary>
    Public Enum Relays As Short
        NONE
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

        COOL1
        COOL2
        COOL3
        COOL4
        COOL_PAD1
        COOL_PAD2
        COOL_PAD3
        COOL_PAD4
        FOGGER1
        FOGGER2
        FOGGER3
        FOGGER4

        CURT1_Op
        CURT1_Cl
        CURT2_Op
        CURT2_Cl
        CURT3_Op
        CURT3_CL
        CURT4_OP
        CURT4_CL
        EXT_SYS1
        EXT_SYS2
        EXT_SYS3
        EXT_SYS4
        TUNNEL_OP
        TUNNEL_CL
        INLET_OP
        INLET_CL
        INLET_OP_2
        INLET_CL_2

        WATER1
        WATER2
        WATER3
        WATER4
        FEED1
        FEED2
        FEED3
        FEED4

        LIGHT1
        LIGHT2
        LIGHT3
        LIGHT4
        AUGER1
        AUGER2
        AUGER3
        AUGER4
        FEEDER_WIN_OP
        FEEDER_WIN_CL
        FEED_LINE_UP
        FEED_LINE_DN
        DRINK_LINE_UP
        DRINK_LINE_DN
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

        VENT_SPEED
        ATTIC_OP
        ATTIC_CL

        FAIL_SAFE

        WATER_ON_DEMAND1
        WATER_ON_DEMAND2
        WATER_ON_DEMAND3
        WATER_ON_DEMAND4

        ''' <summary>
        ''' Implicit numbering puts AS_RELAY_1 at 183, so the explicit AS_RELAY_40 = 222 and
        ''' AS_RELAY_80 = 262 keep a step of one per relay number, and the numbers in between have
        ''' no member names. Adding a member above this line would move AS_RELAY_1 but not the
        ''' explicit values after it.
        ''' </summary>
        AS_RELAY_1
        AS_RELAY_40 = 222
        AS_RELAY_80 = 262
        ''' <summary>
        ''' From ATTIC on, the values are explicit and follow AS_RELAY_80 directly, running from 263
        ''' to 271.
        ''' </summary>
        ATTIC = 263
        OUTSIDE = 264
        _3RD_BROOD = 265
        _2ND_BROOD = 266
        _1ST_BROOD = 267
        FULL_HOUSE = 268
        NATURAL = 269
        TUNNEL = 270
        SET_TEMPERATURE = 271

    End Enum

    Public Enum HISTORY_VIEW_ITEMS
        ''' <summary>
        ''' Values are explicit and run from 0 to 53 without gaps. Each house, probe, attic, outside
        ''' and humidity source takes three consecutive values for min, avg and max. BROWSER_ITEMS =
        ''' 54 equals the number of items from 0 to 53.
        ''' </summary>
        GROWTH_DAY = 0

        HISTORY_TIME = 1

        'Temperature
        TARGET_TEMP = 2
        HOUSE_TEMP_MIN = 3
        HOUSE_TEMP_AVG = 4
        HOUSE_TEMP_MAX = 5

        TEMP_1_MIN = 6
        TEMP_1_AVG = 7
        TEMP_1_MAX = 8
        TEMP_2_MIN = 9
        TEMP_2_AVG = 10
        TEMP_2_MAX = 11
        TEMP_3_MIN = 12
        TEMP_3_AVG = 13
        TEMP_3_MAX = 14
        TEMP_4_MIN = 15
        TEMP_4_AVG = 16
        TEMP_4_MAX = 17
        TEMP_5_MIN = 18
        TEMP_5_AVG = 19
        TEMP_5_MAX = 20
        TEMP_6_MIN = 21
        TEMP_6_AVG = 22
        TEMP_6_MAX = 23
        TEMP_7_MIN = 24
        TEMP_7_AVG = 25
        TEMP_7_MAX = 26
        TEMP_8_MIN = 27
        TEMP_8_AVG = 28
        TEMP_8_MAX = 29
        TEMP_9_MIN = 30
        TEMP_9_AVG = 31
        TEMP_9_MAX = 32
        ATTIC_MIN = 33
        ATTIC_AVG = 34
        ATTIC_MAX = 35
        OUTSIDE_MIN = 36
        OUTSIDE_AVG = 37
        OUTSIDE_MAX = 38

        'Humidity
        HUMIDITY_IN_1_MIN = 39
        HUMIDITY_IN_1_AVG = 40
        HUMIDITY_IN_1_MAX = 41
        HUMIDITY_IN_2_MIN = 42
        HUMIDITY_IN_2_AVG = 43
        HUMIDITY_IN_2_MAX = 44
        HUMIDITY_OUT_MIN = 45
        HUMIDITY_OUT_AVG = 46
        HUMIDITY_OUT_MAX = 47
        CO2_MIN = 48
        CO2_MAX = 49
        CO2_AVG = 50

        'Water And Feed
        WATER_CON = 51
        FEED_CON = 52

        'Housing Level
        LEVEL = 53
        BROWSER_ITEMS = 54
    End Enum
    Public Enum HISTORY_VIEW_ITEMS_GROUP
        ''' <summary>
        ''' Values are neither in member order nor contiguous, and TEMP is an alias of TEMPERATURE,
        ''' so both are 2 and compare equal.
        ''' </summary>
        NUMBER = 0
        DAY = 10
        TIME = 11
        TEMPERATURE = 2
        HUMIDITY = 12
        WATER = 13
        FEED = 14
        ' Water-on-demand pressure items of the Platinum Pro history view (PlatinumPro).
        WOD = 20
        ' Names the 4.06 history view items use.
        LEVEL = 15
        TEMP = TEMPERATURE
    End Enum
    ''' <summary>
    ''' It takes and returns Object, so the result's type is not checked at compile time.
    ''' </summary>
    ''' <summary>
    ''' Vent types of the vent and curtain levels table: the relay code of the device's open output.
    ''' </summary>
    Public Enum VENTMODES As Short
        ''' <summary>
        ''' Each value is the code of the open relay; e.g. CURTAIN1_USED is Relays.CURT1_Op, which
        ''' is 122 by the numbering above, and VARIABLE_SPEED_VENT_USED is INLET_OP, which is 136.
        ''' </summary>
        CURTAIN1_USED = Relays.CURT1_Op
        CURTAIN2_USED = Relays.CURT2_Op
        CURTAIN3_USED = Relays.CURT3_Op
        CURTAIN4_USED = Relays.CURT4_OP
        TENNEL_USED = Relays.TUNNEL_OP
        ATTIC_USED = Relays.ATTIC_OP
        VARIABLE_SPEED_VENT_USED = Relays.INLET_OP
        VARIABLE_SPEED_VENT2_USED = Relays.INLET_OP_2
    End Enum

    ' Relay mode bits of the relay layout.
    Public Const BIT_0 As Byte = 1
    ''' <summary>
    ''' Each bit is a distinct power of two, so modes combine with Or and are tested with And; e.g.
    ''' BIT_0 Or BIT_2 is 5, and 5 And BIT_1 is 0.
    ''' </summary>
    Public Const BIT_1 As Byte = 2
    Public Const BIT_2 As Byte = 4

    ''' <summary>
    ''' How many first grid columns a history chart joins into its X axis label.
    ''' </summary>
    Public Enum ChartColsForAxisX
        ''' <summary>
        ''' This is the only option, so a chart that uses it labels the X axis from the first column
        ''' alone.
        ''' </summary>
        LINEAR = 1
    End Enum

    ''' <summary>
    ''' Any one-argument function of this shape can be bound to it with AddressOf.
    ''' </summary>
    Public Delegate Function ValueConvertor(ByVal ValToConvert As Object) As Object

End Module
