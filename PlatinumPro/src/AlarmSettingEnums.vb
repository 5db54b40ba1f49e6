''' <summary>
''' Kinds of the alarm-setting records, one enum per table version (AlarmSettingNew and
''' AlarmSettingTableVer3 ... Ver7, with the layers variants). A record's first field is its kind;
''' the grid's language key is "AlarmSetParameters_" and the member name.
''' </summary>
Public Enum EnumAlarmSetting
    ''' <summary>
    ''' No member has an explicit value, so each takes its position from 0. For example,
    ''' BaroMetricValue is 0 and breed_day is 22, and inserting or reordering members shifts every
    ''' value after the change.
    ''' </summary>
    BaroMetricValue
    BarSP_Offset
    BarSP_Offset_ventilation_only
    Min_Vent_Speed_Div_Factor
    TiltOff
    SinusBirdSilence
    CO2A
    NH3H
    Min_Vent_Pressure
    Min_Vent_Pressure_Range
    Sinus_Offset
    Min_speed_limit
    min_pressure
    max_pressure
    start_week_days
    reset_week_days
    WateringDays
    FeederOffDuringOvertime
    CO2EnableOrDisable
    NH3EnableOrDisable
    FeederOnDuringOvertime
    FanOnDuringOvertime
    breed_day
End Enum

Public Enum EnumAlarmSettingTableVer3
    AlarmSetParameters_MinimumLivequarters
    AlarmSetParameters_MinimumSlaughter
    AlarmSetParameters_CleaningPressureHighThresh
    AlarmSetParameters_CleaningPressure
    AlarmSetParameters_Cooling
    AlarmSetParameters_Bedding
    AlarmSetParameters_Timers
    AlarmSetParameters_TimerSystemOverwrite1Enable
    AlarmSetParameters_BunkFermentingTemp
    AlarmSetParameters_BunkFermentingMaxTemp
    AlarmSetParameters_BunkFermentingMinTemp
    AlarmSetParameters_FerminatorCleaningPressure
    AlarmSetParameters_FerminatorHighPressThresh
    AlarmSetParameters_BeddingPeriodicUnderfloorHeating
    AlarmSetParameters_ControlFeederAfterOvertime
    AlarmSetParameters_VentilationOverrideTime
    AlarmSetParameters_ControlAirHeaterRunTime
    AlarmSetParameters_ManualPhaseLength
    AlarmSetParameters_TimerOnTime
    AlarmSetParameters_TimerOffTime
    AlarmSetParameters_BedVentilationOverride
    AlarmSetParameters_LongPeriodVentilationDailyAverage
    AlarmSetParameters_UnderFloorHeatingPerMin_Hour
End Enum

Public Enum EnumAlarmSettingTableVer4
    ''' <summary>
    ''' NONE is the only member, so it has the value 0.
    ''' </summary>
    NONE
End Enum

Public Enum EnumAlarmSettingTableVer5
    RetArProportionalBand
    VaporInjectionTempResponseTime
    PumpDownTime
    MO_MinRunHours
    MinOilSeparatorHeating
    SiliconeInjRelevantBand
    DischargeOverHeatingHighLimit
    DischargeOverHeatingLowLimit
    PressureRatio
    OilFeedForSeparator
    RPM_DriftOrVirbationValue
    DischargeArProportionalBand
    PsiLowLimit
    PsiHighLimit
    VaporInjectionSystemParam
    TempRelatedToOilLevel
    RTO_Parameters
    WakeUpWeekDay
    PressuresRelayAutoReset
    AutoControllerTimeEnable
    EmergencyModeEnable
    DriftVibrationEnable
    EmergencyTimeRel
    OutSenTestTimeWindow
    OutSenTestTimeFrequency
    HTMC_RunHoursHighLimit
    HTMC_RunHoursLowLimit
End Enum

''' <summary>
''' AlarmSettingTableVer5Layers reads each record's Type as this enum's number from the controller
''' buffer. It also builds grid labels and lookup keys from the member name. Both the order
''' (WeightDeviation 0 through CompressorLowPressureBypassTime_B 16) and the spelling have to stay
''' as they are.
''' </summary>
Public Enum EnumAlarmSettingTableVer5_Layers
    ''' <summary>
    ''' In a numeric (Title 0) row, the "#" in the label is replaced by Num + 1, and the key ends
    ''' with " " and the same number, so repeated records keep distinct keys.
    ''' </summary>
    WeightDeviation
    UnitPressureStandard
    UnitPressureDiff
    OilLevelFailure
    TempFailure
    FloatDecimalNoUnitA
    FloatDecimalNoUnitB
    ''' <summary>
    ''' As numeric rows, these two get a " (PSI)" or " (BAR)" label suffix and two decimals.
    ''' PsiToView converts them for display and PsiToTransmit converts them back.
    ''' </summary>
    UnitPressurePsiDiff
    UnitPressurePsiLevel
    ''' <summary>
    ''' As a combo (Title 2) row, this offers weekday items 0 through 7.
    ''' </summary>
    WeekDayA
    FanOperation_A
    CompressorActivation_A
    ''' <summary>
    ''' As combo rows, DigitalInputA (12) and SecurityDelayDemand_A (13) take keys built from the
    ''' number rather than the name, for example "AlarmSetParameters_12". They offer two yes/no
    ''' items.
    ''' </summary>
    DigitalInputA
    SecurityDelayDemand_A
    EvaporatorTemperatureProtectionCheckPeriod_A
    ''' <summary>
    ''' As time (Title 3) rows, these two get a grid row only on an R1115 controller. Otherwise
    ''' their index goes into m_listNoGridRow, and UpdateStruct leaves their Value as received.
    ''' </summary>
    CompressorLowPressureBypassTime_A
    CompressorLowPressureBypassTime_B
End Enum

Public Enum EnumAlarmSettingTableVer6
    DoubleAlarm
    DoubleAlarm_HS
    Evap_Super_Heat_Min
    Evap_Super_Heat_Max
    Discharge_superheatA
    Discharge_superheatB
    Suction_Temp_Stop
    DoubleAlarm_LS_T
    DoubleAlarm_LS_TRF
    DoubleAlarm_HS_T
    DoubleAlarm2_HS_TRF
    Superheat_Evap_temp
    CompressorCurrent
    LowSuctionPresStop_Psi
    OilPressureDiff
    DoubleAlarm_LS_L
    DoubleAlarm_HS_L
    Superheat_EXV
    HolidayDay1
    Rtype
    Rtype2
    No_Liq_Stop
    LeakageDetection
    REFAct1
    REFSetPont
    PCP_Klixon_Input
    ExvAlrm
    LS_Valt_Delay
    HS_Valt_Delay
End Enum

Public Enum EnumAlarmSettingTableVer6_Layers
    COMP_DUCT_PRESS
    LOADANDUNLOAD_HOURS
    BUSINESS_LOGIC_PARAM1TH
    CIRCUIT_NUMBER
    DICHANNELNUMBER
    GENMDPRELAYNUM
    SETPOINTKW
    TEMP_INCHES_TO_MOTOR_START
    COMP_DISCH_PRESS
    SOR_GOOD_PRESS
    SENSORLOCATION
    WEEKDAYSTH
    GENMDPRELAYNC
    GENMDPRELAYNO
    ENABLE_DISABLE_FUNCTION
    ENABLE_SATPRES
    SETCOMPAUTO
    ACTIVE_END_OF_PERIOD_HOUR
    DELAY_START_TIME_HOUR
End Enum

Public Enum EnumAlarmSettingTableVer7
    OutdoorTempOffset
    SystemSuctionPresOffset
    LPLowPresureTemp
    LPHighPresureTemp
    LPLowPresureTime
    LPHighPresureTime
    ReliefValveTemp
    LPDischargeTemp
    LPLowPresureTempDiff
    OutPressureMinSetPoint
    EvaporatorRetunTempOffset
    CondenserInletOffset
    LowSideEmptyVolume
    HighSideEmptyVolume
    StartDay
    SystemPumpType
    SystemStartupType
    SPP_Header
    SPP_Enable
    EVI_Header
    EVI_Enable
    EVI_PerMinOrHour
    EVIStepMode
    EEV_Header
    OilHeaterEnable
    InverterRestartTime
    OilReturnControlRepetition
    OilHeaterSystemTime
    OilReturnControlSTime
    OilReturnControlDelayTime
    OilReturnStabilizingTime
End Enum

Public Enum EnumAlarmSettingTableVer7_Layers
    HLS_Temp_Alarm
    HLS_TempSensorAlarm
    HLS_TempSensorAlarmWithNumberAtTheEnd
    Filter_Pump_Schedule
    HLS_HLS1_Status_Schedule
    Min_ON_Defrost_Timeout
    Defrost_Timeout
End Enum
