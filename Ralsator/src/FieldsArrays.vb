' Declares the enums that index history browser columns, group those columns by the kind of value
' they hold, and number the mixed and sexed scale devices; they hold values only, with no logic.
#Region "Fields"
#Region "Consts"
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
    WATER_CON
    FEED_CON
    LEVEL
    ''' <summary>
    ''' Implicitly 48, one past LEVEL, so it equals the number of items declared above it.
    ''' </summary>
    BROWSER_ITEMS
End Enum
Public Enum HISTORY_VIEW_ITEMS_GROUP
    NUMBER
    ''' <summary>
    ''' The explicit values break the sequence: TIME follows DAY as 11, TEMPERATURE is 2, and WATER
    ''' through PERCENT continue from HUMIDITY's 12 as 13 to 20.
    ''' </summary>
    DAY = 10
    TIME
    TEMPERATURE = 2
    HUMIDITY = 12
    WATER
    FEED
    LEVEL
    ' Groups whose values NewHistoryAlarm/NewHistoryEvent scale (SetDivider).
    CO2
    PH
    PERCENT_RH
    PERCENT_CO2
    PERCENT
End Enum
#End Region
#End Region
#Region "Enums"
Public Enum Mixed_Devices
    Female_1
    Male_1
    Female_2
    Male_2
    Avarage
End Enum
Public Enum Sexed_Devices
    Scale_1
    Scale_2
    Avarage
    ' Names of the sexed scale history lists (ScaleSexed_struct).
    Scale_1_Data = Scale_1
    Scale_2_Data = Scale_2
    Common_Data = Avarage
End Enum
Public Enum FemaleMale
    ''' <summary>
    ''' Male is 0 and Female is 1, the reverse of the Female_1/Male_1 order in Mixed_Devices.
    ''' </summary>
    Male
    Female
End Enum
#End Region
