''' <summary>
''' Values are implicit from NONE = 0, so each member's value is its position; ENDLIST is 71, the
''' number of members before it.
''' </summary>
Public Enum EnumAlarmSettingTableVer8
    ''' <summary>
    ''' NONE is 0, so a variable of this enum that was never assigned reads as NONE rather than as a
    ''' setting.
    ''' </summary>
    NONE
    ''' <summary>
    ''' GLOBAL_DELAY is 1 and ALARM_REMINDER is 2. Every later value is its count of members above
    ''' it, blank lines ignored.
    ''' </summary>
    GLOBAL_DELAY
    ALARM_REMINDER

    ''' <summary>
    ''' Header members take a value like any setting, so removing one shifts every later member down
    ''' by one.
    ''' </summary>
    HEADEAR_SENSOR_ALARM
    ''' <summary>
    ''' The sensor group runs from HEADEAR_SENSOR_ALARM at 3 through SENS_HIGH_ALARM_DIFF at 7.
    ''' </summary>
    SENS_LOW_TEMP_LIMIT
    SENS_HIGH_TEMP_LIMIT
    SENS_LOW_ALARM_DIFF
    SENS_HIGH_ALARM_DIFF

    ''' <summary>
    ''' HEADER_ALARM is 8, so the alarm test settings take 9 to 11.
    ''' </summary>
    HEADER_ALARM
    ALARM_TEST_BEGIN
    ALARM_TEST_DAY
    ALARM_TEST_SEC

    HEADER_AUGER_OVERTIME_ALARM
    FEED_OVERFLOW_DELAY_MIN
    FEED_OVERFLOW_RELAY

    HEADER_FEEDER_OVERTIME_ALARM
    FEEDER_OVERTIME_DELAY
    FEEDER_OF_DURING_OVERTIME

    HEADER_AUGER_EMPTY_ALARM
    AUGER_EMPTY_COND_DETECTION_DELAY
    AUGER_EMPTY_ALARM_THRESHOLD

    ''' <summary>
    ''' The feed group spans 21 to 25, from HEADER_FEED_ALARMS to HIGH_FEED.
    ''' </summary>
    HEADER_FEED_ALARMS
    LOW_FEED_BEGIN
    LOW_FEED_END
    LOW_FEED
    HIGH_FEED

    HEADER_WATER_OVERFLOW_ALARM
    OVERFLOW_LIGHT

    ''' <summary>
    ''' FIRST_DAY_CURVE (28) has no header of its own. It counts within the water overflow run from
    ''' HEADER_WATER_OVERFLOW_ALARM (26) to FOGGER_OVERFLOW (35).
    ''' </summary>
    FIRST_DAY_CURVE
    OVERFLOW_AT_FIRST

    LAST_DAY_CURVE
    OVERFLOW_AT_LAST

    OVERFLOW_AT_NIGHT

    OVERFLOW_DELAY
    OVERFLOW_EX_DELAY
    FOGGER_OVERFLOW

    ''' <summary>
    ''' HEADER_WATER_SHORTAGE_ALARM is 36, and its settings run to SHORTAGE_DAY at 43.
    ''' </summary>
    HEADER_WATER_SHORTAGE_ALARM
    SHORTAGE_BEGIN
    SHORTAGE_END
    SHORTAGE_LIGHT_OFF
    SHORTAGE
    SHORTAGE_PERIOD
    SHORTAGE_DELAY
    SHORTAGE_DAY

    ''' <summary>
    ''' The bird scale group holds 44 to 46.
    ''' </summary>
    HEADER_BIRD_SCALE_ALARM
    SCALES_ALARM_FROM
    SCALES_ALARM_TO

    'fixed type but not existing on Version=10
    HEADER_AUX_ALARMS
    ''' <summary>
    ''' DRY_ALARM_RELAY is 48, one past HEADER_AUX_ALARMS at 47.
    ''' </summary>
    DRY_ALARM_RELAY
    DRY_ALARM_DELAY
    HEADER_CIRCUIT_BREAKER_ALARM
    CIRCUIT_TEMP
    HEADER_CO2_SENSOR_ALARM
    CO2_SENSOR_ALARM
    HEADER_HUMIDITY_SENSOR_ALARM
    ''' <summary>
    ''' Value 55 here; in EnumAlarmSettingTableVer9 the same name is 56.
    ''' </summary>
    HUM_SENSOR_ALARM
    ''' <summary>
    ''' HEADER_WOD_ALARM is 56 here but 57 in EnumAlarmSettingTableVer9. Casting the number 56
    ''' between the two tables therefore lands on different names: HEADER_WOD_ALARM here,
    ''' HUM_SENSOR_ALARM there.
    ''' </summary>
    HEADER_WOD_ALARM
    WOD_ALARM_LIMIT
    WOD_ALARM_SHUTDOWN
    '*****************************
    '*****************************
    HEADER_EGG_COUNTER_ALARM
    ''' <summary>
    ''' COUNTER_START is 60 here and 61 in EnumAlarmSettingTableVer9.
    ''' </summary>
    COUNTER_START
    COUNTER_END
    COUNTER_MIN_EGGS
    COUNTER_DELAY

    HEADER_AMONIA_SENSOR_ALARM
    ''' <summary>
    ''' AMMONIA_SENSOR_HIGH is 65.
    ''' </summary>
    AMMONIA_SENSOR_HIGH

    HEADER_SECONDARY_ALARMS
    ENABLE_SECONDARY_ALARM

    HEADER_POTENTIOMETER_ALARM
    ''' <summary>
    ''' The potentiometer time window takes 69 and 70, the last values below ENDLIST.
    ''' </summary>
    POTENTIOMETER_ALARM_ALLOW_FROM_TIME
    POTENTIOMETER_ALARM_ALLOW_TO_TIME

    ''' <summary>
    ''' Every member after ENDLIST is above 71. A loop or array bounded by ENDLIST therefore never
    ''' reaches them.
    ''' </summary>
    ENDLIST
    ' Members the Platinum Pro alarm tables (PlatinumPro AlarmSettingTableVer8.vb) name; their values follow ENDLIST.
    MainTimeRange1_Start
    ''' <summary>
    ''' MainTimeRange1_Start above is 72 and this is 73. Reordering or inserting here renumbers
    ''' every member below, just as it does above ENDLIST.
    ''' </summary>
    BathTimeRange1_Start
    PulldowmTimeMin
    OilHeaterMax_VELVONO
    MotorTempMain_VELVONO
    OilTempMain_VELVONO
    PulldowmTimeMax
    MainSignalDifferential_ON_OFF
    MaxPressureDrop
    CondenserTemp_High
    HPSwitchSignal
    AirFlowDrop
    MainLowSP
    MainHighSP
    Level_Controller_Difference
    MainSignalDifferential_ON_OFF_Sub_Header
    MainSignalDifferential_ON_OFF_Sub_Header_For_PLATINUM_LINE_WIT
    MotorSafety_Sub_header
    OilReturnStartTime
    ProductErrorActiveAlarm
    WeekDayScheduleStart
    MainTimeHeader
    BathTimeHeader
    SuctionPressure_Blockage
    LLSV360SignalStartTime
    MainRestoreTime1
    MainRestoreTime2
    MainRestoreTime3
    WeekDayScheduleEnd
    ProductCutStartTime
    ''' <summary>
    ''' BathCutStartTime is the last member, at 102.
    ''' </summary>
    BathCutStartTime
End Enum

''' <summary>
''' Same members in the same order as EnumAlarmSettingTableVer8, so every name has the same value in
''' both; change both together.
''' </summary>
Public Enum EnumAlarmSettingTableVer8_Layers
    NONE
    GLOBAL_DELAY
    ALARM_REMINDER

    ''' <summary>
    ''' The HEADEAR spelling matches EnumAlarmSettingTableVer8, so the names still pair up between
    ''' the two enums.
    ''' </summary>
    HEADEAR_SENSOR_ALARM
    SENS_LOW_TEMP_LIMIT
    SENS_HIGH_TEMP_LIMIT
    SENS_LOW_ALARM_DIFF
    SENS_HIGH_ALARM_DIFF

    HEADER_ALARM
    ALARM_TEST_BEGIN
    ALARM_TEST_DAY
    ALARM_TEST_SEC

    HEADER_AUGER_OVERTIME_ALARM
    FEED_OVERFLOW_DELAY_MIN
    FEED_OVERFLOW_RELAY

    HEADER_FEEDER_OVERTIME_ALARM
    FEEDER_OVERTIME_DELAY
    FEEDER_OF_DURING_OVERTIME

    HEADER_AUGER_EMPTY_ALARM
    AUGER_EMPTY_COND_DETECTION_DELAY
    AUGER_EMPTY_ALARM_THRESHOLD

    HEADER_FEED_ALARMS
    LOW_FEED_BEGIN
    LOW_FEED_END
    LOW_FEED
    HIGH_FEED

    HEADER_WATER_OVERFLOW_ALARM
    OVERFLOW_LIGHT

    FIRST_DAY_CURVE
    OVERFLOW_AT_FIRST

    LAST_DAY_CURVE
    OVERFLOW_AT_LAST

    OVERFLOW_AT_NIGHT

    OVERFLOW_DELAY
    OVERFLOW_EX_DELAY
    FOGGER_OVERFLOW

    HEADER_WATER_SHORTAGE_ALARM
    SHORTAGE_BEGIN
    SHORTAGE_END
    SHORTAGE_LIGHT_OFF
    SHORTAGE
    SHORTAGE_PERIOD
    SHORTAGE_DELAY
    SHORTAGE_DAY

    HEADER_BIRD_SCALE_ALARM
    SCALES_ALARM_FROM
    SCALES_ALARM_TO

    HEADER_AUX_ALARMS
    DRY_ALARM_RELAY
    DRY_ALARM_DELAY
    HEADER_CIRCUIT_BREAKER_ALARM
    CIRCUIT_TEMP
    HEADER_CO2_SENSOR_ALARM
    CO2_SENSOR_ALARM
    HEADER_HUMIDITY_SENSOR_ALARM
    ''' <summary>
    ''' HUM_SENSOR_ALARM is 55 here. Like EnumAlarmSettingTableVer8, this table has no
    ''' HUM_SENSOR_IS_ENABLE_ALARM before it.
    ''' </summary>
    HUM_SENSOR_ALARM
    HEADER_WOD_ALARM
    WOD_ALARM_LIMIT
    WOD_ALARM_SHUTDOWN

    HEADER_EGG_COUNTER_ALARM
    COUNTER_START
    COUNTER_END
    COUNTER_MIN_EGGS
    COUNTER_DELAY

    HEADER_AMONIA_SENSOR_ALARM
    AMMONIA_SENSOR_HIGH

    HEADER_SECONDARY_ALARMS
    ENABLE_SECONDARY_ALARM

    HEADER_POTENTIOMETER_ALARM
    POTENTIOMETER_ALARM_ALLOW_FROM_TIME
    POTENTIOMETER_ALARM_ALLOW_TO_TIME

    ''' <summary>
    ''' ENDLIST is 71, the same as in EnumAlarmSettingTableVer8.
    ''' </summary>
    ENDLIST
    ' Members the Platinum Pro alarm tables (PlatinumPro AlarmSettingTableVer8Layers.vb) name; their values follow ENDLIST.
    ISR_FLOAT
    ''' <summary>
    ''' Past ENDLIST the members differ from EnumAlarmSettingTableVer8's. Value 72 is ISR_FLOAT here
    ''' but MainTimeRange1_Start there, and INT here is 73.
    ''' </summary>
    INT
    PREV_NUM
    NUM_0
    NUM_1
    ISR_SUM_DELTA_OIL
    TARGET_DP_TV_NUM
    FLOAT_1
    PSI_FLOAT
    PSI_ISR_FLOAT
    PREV_NUM_PLP
    NUM_PLP
    NO_COMBO
    DAY
    FROM_RELAY
    TO_RELAY
    ENABLE
    NumIsrPlp
    AFTER_TIME_NumCompLastHour
    PER_MIN_OR_HOUR
    DELAY_TIL_RUN
    ''' <summary>
    ''' CRITICAL_DELAY_TIL_RUN is the last member, at 93.
    ''' </summary>
    CRITICAL_DELAY_TIL_RUN
End Enum

''' <summary>
''' Same as EnumAlarmSettingTableVer8 up to HUM_SENSOR_ALARM; from there on every value is one
''' higher.
''' </summary>
Public Enum EnumAlarmSettingTableVer9
    ''' <summary>
    ''' Up to HEADER_HUMIDITY_SENSOR_ALARM at 54, every value equals its EnumAlarmSettingTableVer8
    ''' counterpart.
    ''' </summary>
    NONE
    GLOBAL_DELAY
    ALARM_REMINDER

    HEADEAR_SENSOR_ALARM
    SENS_LOW_TEMP_LIMIT
    SENS_HIGH_TEMP_LIMIT
    SENS_LOW_ALARM_DIFF
    SENS_HIGH_ALARM_DIFF

    HEADER_ALARM
    ALARM_TEST_BEGIN
    ALARM_TEST_DAY
    ALARM_TEST_SEC

    HEADER_AUGER_OVERTIME_ALARM
    FEED_OVERFLOW_DELAY_MIN
    FEED_OVERFLOW_RELAY

    HEADER_FEEDER_OVERTIME_ALARM
    FEEDER_OVERTIME_DELAY
    FEEDER_OF_DURING_OVERTIME

    HEADER_AUGER_EMPTY_ALARM
    AUGER_EMPTY_COND_DETECTION_DELAY
    AUGER_EMPTY_ALARM_THRESHOLD

    HEADER_FEED_ALARMS
    LOW_FEED_BEGIN
    LOW_FEED_END
    LOW_FEED
    HIGH_FEED

    HEADER_WATER_OVERFLOW_ALARM
    OVERFLOW_LIGHT

    FIRST_DAY_CURVE
    OVERFLOW_AT_FIRST

    LAST_DAY_CURVE
    OVERFLOW_AT_LAST

    OVERFLOW_AT_NIGHT

    OVERFLOW_DELAY
    OVERFLOW_EX_DELAY
    FOGGER_OVERFLOW

    HEADER_WATER_SHORTAGE_ALARM
    SHORTAGE_BEGIN
    SHORTAGE_END
    SHORTAGE_LIGHT_OFF
    SHORTAGE
    SHORTAGE_PERIOD
    SHORTAGE_DELAY
    SHORTAGE_DAY

    HEADER_BIRD_SCALE_ALARM
    SCALES_ALARM_FROM
    SCALES_ALARM_TO

    'fixed type but not existing on Version=10
    HEADER_AUX_ALARMS
    DRY_ALARM_RELAY
    DRY_ALARM_DELAY
    HEADER_CIRCUIT_BREAKER_ALARM
    CIRCUIT_TEMP
    HEADER_CO2_SENSOR_ALARM
    CO2_SENSOR_ALARM
    HEADER_HUMIDITY_SENSOR_ALARM
    ''' <summary>
    ''' Value 55; this pushes HUM_SENSOR_ALARM to 56 and ENDLIST to 72.
    ''' </summary>
    HUM_SENSOR_IS_ENABLE_ALARM
    HUM_SENSOR_ALARM
    ''' <summary>
    ''' HEADER_WOD_ALARM is 57. For a Ver8 setting at 55 or above, adding 1 gives the Ver9 value of
    ''' the same name, as 56 becomes 57 here.
    ''' </summary>
    HEADER_WOD_ALARM
    WOD_ALARM_LIMIT
    WOD_ALARM_SHUTDOWN
    '*****************************
    '*****************************
    HEADER_EGG_COUNTER_ALARM
    COUNTER_START
    COUNTER_END
    COUNTER_MIN_EGGS
    COUNTER_DELAY

    HEADER_AMONIA_SENSOR_ALARM
    AMMONIA_SENSOR_HIGH

    HEADER_SECONDARY_ALARMS
    ENABLE_SECONDARY_ALARM

    HEADER_POTENTIOMETER_ALARM
    POTENTIOMETER_ALARM_ALLOW_FROM_TIME
    ''' <summary>
    ''' POTENTIOMETER_ALARM_ALLOW_TO_TIME is 71, the value EnumAlarmSettingTableVer8 gives to
    ''' ENDLIST.
    ''' </summary>
    POTENTIOMETER_ALARM_ALLOW_TO_TIME

    ''' <summary>
    ''' ENDLIST is 72 here against 71 in EnumAlarmSettingTableVer8.
    ''' </summary>
    ENDLIST

    ' Members the Platinum Pro alarm tables (PlatinumPro AlarmSettingTableVer9.vb) name; their values follow ENDLIST.
    AIn_GWA
    ''' <summary>
    ''' AIn_GWA above is 73 and DIn_GWA is 74. The extras here start one higher than in
    ''' EnumAlarmSettingTableVer8, because ENDLIST is 72.
    ''' </summary>
    DIn_GWA
    AOut_GWA
    AIn_ProgramParameter
    DIn_ProgramParameter
    Freeze
    Defrost_cycle_time
    MOP_Suction_AI
    AOut_ProgramParameter
    DOut_ProgramParameter
    Load_Sheddings
    ProgramParameterforAlarm
    AngleValve1Or2
    TD1_Minus_TD2
    Min_Temp
    Max_Temp
    Set_temp_diff
    Prv_Set_Point
    Slave_Relay_Status
    MIX_Relay1_Status
    Aux_Relay2_Status
    Injection_Method
    EnIn_Injection_Method
    EnIn_Application_Type
    Disable_on_Alarm
    Disable_on_Standby
    Open_Soleniod
    open_discharge_temp_override
    Disable_Ash
    Discharge_socket
    MIX_Enable
    Aux_Enable
    Use_Slave_Analog_Inputs
    Disable_on_shutdown
    Disable_on_comp_off
    log_DLT_pressure_supp_menu
    DLT_menu_pressure_suppression_option
    Prv_On_Requires_Pumpdown
    Use_prv_during_shutdown
    CancelSafetyRelayAlarm
    StartUp_Time_change_zone
    Compresser_Type1
    ''' <summary>
    ''' WeekDay1 is 115, 42 members after AIn_GWA. WeekDay2 to WeekDay4 follow as 116 to 118.
    ''' </summary>
    WeekDay1
    WeekDay2
    WeekDay3
    WeekDay4
    Cond_type
    FROST_DURETION
    TOP_TEMP_TIME
    TOP_PRESSURE_TIME
    DELAY_ON_ALARM_TIME
    H_P_LP_OL_Time
    FAN_START_DELAY
    FAN_STOP_DELAY
    Aout_Offset
    AOutMin
    AOutMax
    SEN_2_MIN
    SEN_2_MAX
    SEN_3_MIN
    SEN_3_MAX
    DOutMin
    DOutMax
    AIn_User_Def_Min
    AIn_User_Def_Max
    AIn_GWA_Min
    AIn_GWA_Max
    MIN_TEMP_SENSOR_1
    MAX_TEMP_SENSOR_1
    TRANS_TYPE
    pulse_minimum_ON_Time
    initial_opening
    ''' <summary>
    ''' GWA_Choice is the last member, at 145.
    ''' </summary>
    GWA_Choice
End Enum

''' <summary>
''' Mirrors EnumAlarmSettingTableVer9 member for member, so values match by name; change both
''' together.
''' </summary>
Public Enum EnumAlarmSettingTableVer9_Layers
    ''' <summary>
    ''' NONE is 0 here as in every table of this file.
    ''' </summary>
    NONE
    GLOBAL_DELAY
    ALARM_REMINDER

    HEADEAR_SENSOR_ALARM
    SENS_LOW_TEMP_LIMIT
    SENS_HIGH_TEMP_LIMIT
    SENS_LOW_ALARM_DIFF
    SENS_HIGH_ALARM_DIFF

    HEADER_ALARM
    ALARM_TEST_BEGIN
    ALARM_TEST_DAY
    ALARM_TEST_SEC

    HEADER_AUGER_OVERTIME_ALARM
    FEED_OVERFLOW_DELAY_MIN
    FEED_OVERFLOW_RELAY

    HEADER_FEEDER_OVERTIME_ALARM
    FEEDER_OVERTIME_DELAY
    FEEDER_OF_DURING_OVERTIME

    HEADER_AUGER_EMPTY_ALARM
    AUGER_EMPTY_COND_DETECTION_DELAY
    AUGER_EMPTY_ALARM_THRESHOLD

    HEADER_FEED_ALARMS
    LOW_FEED_BEGIN
    LOW_FEED_END
    LOW_FEED
    HIGH_FEED

    HEADER_WATER_OVERFLOW_ALARM
    OVERFLOW_LIGHT

    FIRST_DAY_CURVE
    OVERFLOW_AT_FIRST

    LAST_DAY_CURVE
    OVERFLOW_AT_LAST

    OVERFLOW_AT_NIGHT

    OVERFLOW_DELAY
    OVERFLOW_EX_DELAY
    FOGGER_OVERFLOW

    HEADER_WATER_SHORTAGE_ALARM
    SHORTAGE_BEGIN
    SHORTAGE_END
    SHORTAGE_LIGHT_OFF
    SHORTAGE
    SHORTAGE_PERIOD
    SHORTAGE_DELAY
    SHORTAGE_DAY

    HEADER_BIRD_SCALE_ALARM
    SCALES_ALARM_FROM
    SCALES_ALARM_TO

    HEADER_AUX_ALARMS
    DRY_ALARM_RELAY
    DRY_ALARM_DELAY
    HEADER_CIRCUIT_BREAKER_ALARM
    CIRCUIT_TEMP
    HEADER_CO2_SENSOR_ALARM
    CO2_SENSOR_ALARM
    HEADER_HUMIDITY_SENSOR_ALARM
    ''' <summary>
    ''' Value 55 here too, matching EnumAlarmSettingTableVer9.
    ''' </summary>
    HUM_SENSOR_IS_ENABLE_ALARM
    ''' <summary>
    ''' HUM_SENSOR_ALARM is 56 here, so this table agrees with EnumAlarmSettingTableVer9 rather than
    ''' with EnumAlarmSettingTableVer8_Layers.
    ''' </summary>
    HUM_SENSOR_ALARM
    HEADER_WOD_ALARM
    WOD_ALARM_LIMIT
    WOD_ALARM_SHUTDOWN

    HEADER_EGG_COUNTER_ALARM
    COUNTER_START
    COUNTER_END
    COUNTER_MIN_EGGS
    COUNTER_DELAY

    HEADER_AMONIA_SENSOR_ALARM
    AMMONIA_SENSOR_HIGH

    HEADER_SECONDARY_ALARMS
    ENABLE_SECONDARY_ALARM

    HEADER_POTENTIOMETER_ALARM
    POTENTIOMETER_ALARM_ALLOW_FROM_TIME
    POTENTIOMETER_ALARM_ALLOW_TO_TIME

    ''' <summary>
    ''' ENDLIST is 72, matching EnumAlarmSettingTableVer9.
    ''' </summary>
    ENDLIST

    ' Members the Platinum Pro alarm tables (PlatinumPro AlarmSettingTableVer9Layers.vb) name; their values follow ENDLIST.
    AlarmSetParameters_CalibrationWtVacuum
    ''' <summary>
    ''' AlarmSetParameters_CalibrationWtVacuum above is 73 and this is 74. Value 73 is AIn_GWA in
    ''' EnumAlarmSettingTableVer9, so the two tables agree by name only up to ENDLIST.
    ''' </summary>
    AlarmSetParameters_CalibrationWtPurge
    AlarmSetParameters_Type
    AlarmSetParameters_VoltageFrequenzyMaxTimeInEco
    AlarmSetParameters_VoltageFrequenzyMaxTimeInNonEco
    AlarmSetParameters_DevicesCommProtectionTimeout
    AlarmSetParameters_RunningSpeedMaxTimeIn
    AlarmSetParameters_RunningSpeedMaxTimeInNonEco
    AlarmSetParameters_LowVoltage
    AlarmSetParameters_CompressorR_DeltaOil
    AlarmSetParameters_UnitControlStartupTime
    AlarmSetParameters_WeekDaysMode
    AlarmSetParameters_Related_Number_Of_Sections
    AlarmSetParameters_SuctionPressureRelated
    AlarmSetParameters_DefaultOrHotLine
    AlarmSetParameters_AmbientCompensation
    AlarmSetParameters_VoltageFrequenzyMaxActive
    AlarmSetParameters_CPHEOutOfWorkingEnvelopeActivation
    AlarmSetParameters_CompressorsOperationAccordingTo1h
    ''' <summary>
    ''' AlarmSetParameters_UnitControlShutdownTime is the last member, at 92.
    ''' </summary>
    AlarmSetParameters_UnitControlShutdownTime
End Enum
