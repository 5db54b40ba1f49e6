''' <summary>
''' Shared enumerations and one delegate type for the controller tables: controller subtypes,
''' ventilation mode, sensor temperature ranges, history column identifiers, mortality kinds, analog
''' output roles and calibration command numbers. Only HISTORY_VIEW_ITEMS_GROUP and AC_PCCommands
''' set explicit values. Every other enum counts up from zero in declaration order.
''' </summary>
Public Enum ACControllerSubType
    AC_BROILER
    AC_PULLET

End Enum

Public Enum Vent_Mode
    MinimumVent
    Tunnel
End Enum

Public Enum SensorsTemperatureLimits

    ST_LIMIT_MINUS_10_TO_40
    ST_LIMIT_0_TO_50

End Enum

''' <summary>
''' Takes and returns Object, so one converter can map a raw value to any result type; callers must
''' cast the result themselves.
''' </summary>
Public Delegate Function ValueConvertor(ByVal ValToConvert As Object) As Object
Public Enum MinMaxDefinition
    BY_TIME
    BY_DAY
End Enum
''' <summary>
''' Members without a value continue from the previous explicit one, so TIME is 11, WATER is 13 and
''' FEED is 14, while TEMPERATURE sits at 2.
''' </summary>
Public Enum HISTORY_VIEW_ITEMS_GROUP
    NUMBER = 0
    DAY = 10
    TIME
    TEMPERATURE = 2
    HUMIDITY = 12
    WATER
    FEED

End Enum
Public Enum HISTORY_VIEW_ITEMS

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
    ''' Counting GROWTH_DAY as 0 gives CO2_MAX the value 62, so BROWSER_ITEMS is 63, the number of
    ''' items declared above it.
    ''' </summary>
    BROWSER_ITEMS

End Enum

Public Enum MortalityTypes
    Mortality
    Culled
    Total
End Enum
''' <summary>
''' Same members and values as MortalityTypes, but it is a separate type, so moving a value between
''' the two needs an explicit conversion.
''' </summary>
Public Enum MortalityTypesNew
    Mortality
    Culled
    Total
End Enum
Public Enum AnalogOutput

    None
    VariableFan
    Light
    VariableHeat
    VariableFan2

End Enum

''' <summary>
''' Command numbers of the calibration tables (numbers not taken by the other tables).
''' </summary>
Public Enum AC_PCCommands
    ''' <summary>
    ''' Commands 33 to 37 are consecutive, one per calibration table.
    ''' </summary>
    CalibrationTemperature = 33
    WaterRatio = 34
    FeedRatio = 35
    ScalesCalibrationVoltage = 36
    CalibrationScaleFactor = 37
End Enum
