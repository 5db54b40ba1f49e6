''' <summary>
''' Being a Structure, a copy read from a list or dictionary is independent: changing its fields
''' leaves the stored entry unchanged until the copy is written back. A default instance has Key
''' STATUS_START, Type Status, all flags False and IndexInGrid 0. Name, AllLanguageNames and
''' value start as Nothing.
''' </summary>
Public Structure MainScreenParameterExtendDefinition
    ''' <summary>
    ''' NOTE: This key must be unique for all keys 
    ''' </summary>
    ''' <remarks>CallStack: SendCommand==>ScanBarn(Search Mode!), CollectController, GetDataFromMainScreen, ManualMode==>GetParameterSetting!!</remarks>
    Public Key As MainScreenParametersKeys

    ''' <summary>
    ''' AKA Parameters
    ''' </summary>
    ''' <remarks>Use for property grid right now.</remarks>
    Public Name As String

    ''' <summary>
    ''' Use that to stor the translate name.
    ''' the constant reaffect by LoadTranslateTable
    ''' </summary>
    ''' <remarks></remarks>
    Public AllLanguageNames As List(Of String)

    ''' <summary>
    ''' Show status or not and if not Use those button
    ''' </summary>
    ''' <remarks>
    ''' 1. Status (Semaphore) ==> HMI Screen
    ''' 2. Write the value in Grid! INFO IT ONE OF take code that call this member
    ''' </remarks>
    Public DisplayStatus As Boolean

    ''' <summary>
    ''' The index that use to display by order in CollectForm,MainScreen or else
    ''' </summary>
    ''' <remarks>Do not confuse with Key!!!</remarks>
    Public IndexInGrid As Integer

    ''' <summary>
    ''' the parameter its self
    ''' </summary>
    ''' <remarks>in inital can be the default WORST value! should be treat on demand not more.</remarks>
    Public value As Object

    Public AllwayDisplay As Boolean

    ''' <summary>
    ''' check if there is a relevent info regards this parameter (mean is relevent even if ther is no value!)
    ''' </summary>
    ''' <remarks>use for info massage according to InfoMassage on the form</remarks>
    Public IsRelevent As Boolean

    ''' <summary>
    ''' the info about the parameter
    ''' </summary>
    ''' <remarks>Always have default value!</remarks>
    Public ReleventInfo As String

    ''' <summary>
    ''' For display disable or load a dirrent coumns (Parameters - Status , Sensor , Active)
    ''' </summary>
    ''' <remarks></remarks>
    Public Type As ParameterType

End Structure

''' <summary>
''' Status is 0, so a definition whose Type is never set counts as Status.
''' </summary>
Public Enum ParameterType
    Status
    Sensor
    Active
End Enum

''' <summary>
''' !!! NOTE: THIS IS NOT A CONST VALUE SINCE WE WANT TO PROVIDE AVIBILITY TO SAVE IT IN APPLICATION!!! 
''' </summary>
''' <remarks></remarks>
Public Enum MainScreenParametersKeys
    ''' <summary>
    ''' All values are implicit and sequential from STATUS_START = 0 (Alarm = 1). Inserting or
    ''' removing a key renumbers every later key and marker, so a numeric key saved earlier
    ''' would then name a different entry.
    ''' </summary>
    STATUS_START

    Alarm
    Growth_Day
    Time
    Temperature_Curve
    House_Mode
    Vent_Mode
    Vent_Level
    Set_Temperature
    Tunnel_Temperature
    TemperatureOffset
    Heating_Temperatue
    Cooling_Temperatue
    Target_Humidity
    Target_Pressure
    Humidity_Treatment
    CO2_Treatment
    Cool_Pad_Flush
    Nipple_Flush
    Cycle
    Min_Vent_Cycle
    Cycle_Status

    Mode
    Stage
    Feed_Supplied
    Target_Feed
    Feed_Weight

    ''' <summary>
    ''' SENSORS_START is 27; the sensor keys run from Average_Temperature = 28 to Humidity_2 =
    ''' 75.
    ''' </summary>
    SENSORS_START

    Average_Temperature
    Outside_Temperature
    Wind_Chill_Temperature

    Inside_Humidity
    Outside_Humidity

    Static_Pressure
    Attic_Temperature

    ''' <summary>
    ''' Temperature_Sensor_N equals N + 34 (sensor 1 = 35, sensor 18 = 52). This holds only
    ''' while the eighteen stay contiguous.
    ''' </summary>
    Temperature_Sensor_1
    Temperature_Sensor_2
    Temperature_Sensor_3
    Temperature_Sensor_4
    Temperature_Sensor_5
    Temperature_Sensor_6
    Temperature_Sensor_7
    Temperature_Sensor_8
    Temperature_Sensor_9
    Temperature_Sensor_10
    Temperature_Sensor_11
    Temperature_Sensor_12
    Temperature_Sensor_13
    Temperature_Sensor_14
    Temperature_Sensor_15
    Temperature_Sensor_16
    Temperature_Sensor_17
    Temperature_Sensor_18

    Emergency_Temperature_1
    Emergency_Temperature_2

    Daily_Water
    Daily_Feed
    Daily_Feed2

    Average_Weight
    Scale_1_Weight
    Scale_2_Weight
    Number_Of_Weights

    Feed_Bin_1
    Feed_Bin_2
    Feed_Bin_3
    Feed_Bin_4

    Wind_Speed
    Wind_Direction

    Rain_Flow
    Rain

    CO2

    Hopper_Sensor
    Intermediate
    Circuit_Breaker_Temp
    Humidity_1
    Humidity_2

    ''' <summary>
    ''' RELAYS_START is 76; the relay keys run from Heaters = 77 to Cool = 136.
    ''' </summary>
    RELAYS_START

    '!!!!!!!!!!!!!IMPORTATNT NOTE!!!!!!!(SOLTION FOR THE NAME WRITING IN THE VISIONS)
    'SOLUTION FOR THE PROBLEM IN DISPLAY NAMES:
    'First in the specific Phrase put in the beginning of the pharase ALL the word order. So for example Heat High if stand in oredr 3 to the comes in order of INIDEX so the first will be Heat High and the other after .So in position 3 will be High and in 4 low.
    'Second BEFORE THE PHRSE YOU JUST EDITED ADD ALSO THIS WORDS LANGUAGE COMMON RELAY X. for example Heat High and Heat Low edited to High Low then ad Heat in the preivuos one language common so : LANGUAGE_COMMON_HEAT LANGUAGE_COMMON_RELAY HIGH LANGUAGE_COMMON_RELAY LOW. 
    'THAT will LEAD TO SEARCH FIRST after BOTH WORDS! thus the prevuos problem that searched only in the first word and lead to the problem CAN HAS NO MORE TO ROTEMGLOBAL!!!
    Heaters
    Heaters_High
    Radiant_Low
    Radiant_High
    Tunnel_Fans
    Exh_Fans
    Stir_Fans
    Cooling
    Cooling_Pad
    Foggers

    ''' <summary>
    ''' Curtain_N_Position equals N + 86 (curtain 1 = 87, curtain 12 = 98).
    ''' </summary>
    Curtain_1_Position
    Curtain_2_Position
    Curtain_3_Position
    Curtain_4_Position
    Curtain_5_Position
    Curtain_6_Position
    Curtain_7_Position
    Curtain_8_Position
    Curtain_9_Position
    Curtain_10_Position
    Curtain_11_Position
    Curtain_12_Position

    Tunnel_Curtain_Position
    Air_Vent_1_Position
    Air_Vent_2_Position
    Attic

    Extra_System_1
    Extra_System_2
    Extra_System_3
    Extra_System_4

    Light_1
    Light_2
    Light_3
    Light_4

    Water
    Feeding
    Auger
    Auger2
    Water_Main
    Water_Bypass
    Water_Line
    Valve
    Feeder

    Variable_Heat
    Variable_Fan1
    Variable_Fan2

    Floor_Heater
    Room_Heater

    Minimum_Vent_Fan1
    Minimum_Vent_Fan2
    Minimum_Vent_Fan3

    MVFan1
    MVFan2

    ON_OFF_Fan3
    ON_OFF_Fan4
    ON_OFF_Fan5
    ON_OFF_Fan6
    ON_OFF_Fan7

    Inlet_Position
    Cool

    ''' <summary>
    ''' END_PARAMS is 137, one past the last key, Cool = 136.
    ''' </summary>
    END_PARAMS

    ' The RSC2 scales (CyroTix cControl_RSC2, cControl_RSC2_Turkey); after END_PARAMS so the keys above keep their values.
    AlarmStatus
    Day
    LocalMachineTime
    RSC_SCALE_Type_1_1
    RSC_Weight_1_1
    RSC_Reference_Weight_1_1
    RSC_Uniformity_1_1
    RSC_Daily_Gain_1_1
    RSC_Curve_value_1_1
    RSC_SD_1_1
    RSC_Number_of_weights_1
    RSC_Last_Weight_1_1
    RSC_Curve_Type_Auto_1_1
    RSC_Curve_Type_Scale1
    RSC_SCALE_Type_1_2
    RSC_Weight_1_2
    RSC_Reference_Weight_1_2
    RSC_Uniformity_1_2
    RSC_Daily_Gain_1_2
    RSC_Curve_value_1_2
    RSC_SD_1_2
    RSC_Number_of_weights_2
    RSC_Last_Weight_1_2
    RSC_Curve_Type_Scale2
    GrowthDay
    currentTime
    Scale1ScaleType
    Scale1AverageWeight
    Scale1ReferenceWeight
    Scale1uniformity
    Scale1DailyGain
    Scale1CV
    Scale1SD
    Scale1NumberOfWeights
    Scale1LastWeights
    CurveType
    Scale2ScaleType
    Scale2AverageWeight
    Scale2ReferenceWeight
    Scale2Uniformity
    Scale2DailyGain
    Scale2CV
    Scale2SD
    Scale2NumberOfWeights
    Scale2LastWeights
    CurveTypeScale2
     ' Keys of the Platinum main screen (CyroTix cControl_PlatinumPro); real members, so ToString gives them.
     AMONIA_LEVEL
     AVERAGE_TEMP
     Alarm_Status
     CIRCULATION_FAN
     CO2_LEVEL
     CO2_Treatment_Level_Sensor
     CoolPad_Flush_Status
     DOS_AND_HOT_PUMP
     DRIP_LINE
     EXHAUST_FAN
     FAN_AREA_SENSOR
     FAN_TEMP_LAYER_1
     FAN_TEMP_LAYER_2
     FAN_TEMP_LAYER_3
     FAN_TEMP_LAYER_4
     FAN_TEMP_LAYER_5
     FAN_TEMP_LAYER_6
     FEED_1
     FEED_2
     FEED_AREA_SENSOR
     FEED_AREA_TEMP_LAYER_1
     FEED_AREA_TEMP_LAYER_2
     FEED_AREA_TEMP_LAYER_3
     FEED_AREA_TEMP_LAYER_4
     FEED_AREA_TEMP_LAYER_5
     FEED_AREA_TEMP_LAYER_6
     FRESH_AIR
     HEATER
     HUM_1
     HUM_2
     HUM_3
     HUM_4
     HUM_5
     HUM_6
     HUM_AVG
     Humidity_Treatment_vs_Avr
     LIGHT_10
     LIGHT_5
     LIGHT_6
     LIGHT_7
     LIGHT_8
     LIGHT_9
     LIGHT_DIMMER_1
     LIGHT_DIMMER_2
     LIGHT_DIMMER_3
     Nipple_Flush_Status
     PRESSURE_TESTING_FLAG
     SELROTO_SENSOR_1
     SELROTO_SENSOR_2
     STATUS
     Silo_Sensor_1
     Silo_Sensor_4
     Silo_Sensor_8
     T_1_Sensor
     WATER_INLET
     enmAtticOpen_parameter
     enmCurtainOpen_1_parameter
     enmCurtainOpen_2_parameter
     enmCurtainOpen_3_parameter
     enmCurtainOpen_4_parameter
     enmEggRoomCool
     enmEggRoomFan
     enmEggRoomHeat
     enmEggRoomHumidifier
     enmExtraSystemOn_1_parameter
     enmExtraSystemOn_2_parameter
     enmExtraSystemOn_3_parameter
     enmExtraSystemOn_4_parameter
     enmInletOpen_1_parameter
     enmInletOpen_2_parameter
     enmInletOpen_3_parameter
     enmInletOpen_4_parameter
     enmLightsOnOffValue_1_parameter
     enmTotalGroupAugerDevices
     enmTotalGroupCoolDevices
     enmTotalGroupCoolPadDevices
     enmTotalGroupExhaustFanDevices
     enmTotalGroupFeedDevices
     enmTotalGroupFoggerDevices
     enmTotalGroupHeatDevices
     enmTotalGroupRadiantHighDevices
     enmTotalGroupRadiantLowDevices
     enmTotalGroupStirFanDevices
     enmTotalGroupTunnelFanDevices
     enmTotalGroupWaterDevices
     enmTotalGroupWaterLineDevices
     enmTotalGroupWaterOnDemandDevices
     enmTunnelOpen_1_parameter
     enmTunnelOpen_2_parameter
     enmTunnelOpen_3_parameter
     enmTunnelOpen_4_parameter
     enmTunnelOpen_5_parameter
     enmTunnelOpen_6_parameter
     enmWaterBypassPresure_parameter
     enmWaterMainPresure_parameter
     enmZoneInletOpen_12_parameter
     enmZoneInletOpen_1_parameter
     EC_Sensor
End Enum
