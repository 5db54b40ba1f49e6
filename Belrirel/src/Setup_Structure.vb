''' <summary>
''' Declares a ValueConvertor delegate that maps one Object value to another, together with value
''' structures and enums that give names and fixed sizes to record fields. Every structure holds
''' only fixed-width fields (Byte, Short, UShort, Single), so each has a set size. VB structures lay
''' out fields sequentially by default, so field order fixes each field's offset. Dummy fields pair
''' a lone Byte so that the wider fields after it start on an even offset. The enums name small
''' integer codes, some with explicit, non-sequential values and some with two names for one value.
''' </summary>
Public Delegate Function ValueConvertor(ByVal ValToConvert As Object) As Object
''' <summary>
''' Field data totals 16 bytes: two Bytes, three Shorts and two Singles. Status and Dummy fill bytes
''' 0 and 1, so Alarm_Code starts at offset 2.
''' </summary>
Friend Structure Alarm_Struct
    Dim Status As Byte
    Dim Dummy As Byte
    Dim Alarm_Code As Short
    Dim Alarm_Day As Short
    Dim Alarm_Day_Off As Short
    Dim Alarm_Time As Single
    Dim Alarm_Time_Off As Single
End Structure
Friend Structure CO2Treatment_Struct
    Dim Day As Short
    Dim StartCo2 As Short
    Dim StopCo2 As Short
    Dim Delay As Short
    Dim Duration As Short
End Structure
Friend Structure ControlMode_Struct
    Dim House_Mode As Byte
    Dim Temp_Curve As Byte
    Dim Min_Vent As Byte
    Dim Min_Max_Curve As Byte
    Dim Min_Max As Byte
    Dim Empty_House As Byte
End Structure
Friend Structure CoolPad_Struct
    Dim Day As Short
    Dim start As Short
    Dim P_End As Short
    Dim To_Hum As Short
    Dim P_On As Short
    Dim Off As Short
    Dim From_Temp As Single
End Structure
Friend Structure CurtainCalibration_Struct
    Dim open As Short
    Dim close As Short
End Structure
Friend Structure CurtainSetup_Struct
    Dim Curtain_Open As Short
    Dim Curtain_Close As Short
End Structure
Friend Structure EmergencySetting_Struct
    Dim Day As Short
    Dim Operation As Short
    Dim Diff As Single
End Structure
''' <summary>
''' Values run from None = 0 to ManualFast = 5 in declaration order, so inserting a member shifts
''' every stored code after it.
''' </summary>
Friend Enum FanWorkingMode
    None
    Continues
    Cycle
    Rotate
    ManualSlow
    ManualFast
End Enum
''' <summary>
''' Resume_Time and Dummy fill two bytes ahead of three Singles, 14 bytes of field data.
''' </summary>
Friend Structure FeedBinSetting_Struct
    Dim Resume_Time As Byte
    Dim Dummy As Byte
    Dim Min_Empty As Single
    Dim Min_Fill As Single
    Dim Fill_Detection As Single
End Structure
Friend Structure FeedCalibration_Struct
    Dim System As Byte
    Dim Dummy As Byte
    Dim Amount As Single
End Structure
Friend Structure Foggers_Struct
    Dim Day As Short
    Dim Start_Time As Short
    Dim end_time As Short
    Dim To_Hum As Short
    Dim On_Sec As Short
    Dim Off_Sec As Short
    Dim From_Temp As Single
End Structure
Friend Structure HistoryEvent_Struct
    Dim Event_Code As Byte
    Dim Num As Byte
    Dim Event_Day As Short
    Dim Event_Time As Single
End Structure
Friend Structure HistorySetup_Struct
    Dim Active As Byte
    Dim Dummy As Byte
End Structure
Friend Structure HumidityTreatment_Struct
    Dim Day As Short
    Dim Target As Short
    Dim Duration As Short
    ''' <summary>
    ''' On is a reserved VB keyword, so the field cannot use that bare name.
    ''' </summary>
    Dim _On As Short
End Structure
''' <summary>
''' Natural = 0, Tunnel = 1 and Minimum = 2, by declaration order.
''' </summary>
Friend Enum LevelVentType
    Natural
    Tunnel
    Minimum
End Enum
Friend Structure LightStatus_Struct
    Dim I_Old As Single
    Dim I_New As Single
    Dim I_Now As Single
End Structure
Friend Structure MinMaxAvrage_Struct
    Dim min As Single
    Dim Avg As Single
    Dim max As Single
End Structure
Friend Structure MinMaxLevelByTime_Struct
    Dim From As Short
    Dim min As Byte
    Dim max As Byte
End Structure
Friend Structure MinMaxLevelDay_Struct
    Dim Day As Short
    Dim cold_min As Byte
    Dim min As Byte
    Dim max As Byte
    Dim dummy As Byte
End Structure
''' <summary>
''' Female_1 to Male_2 are 0 to 3. Common is another name for Avarage, both 4, so a Select Case
''' cannot tell them apart, and converting 4 to text may give either name.
''' </summary>
Public Enum Mixed_Devices
    Female_1
    Male_1
    Female_2
    Male_2
    Avarage
    Common = Avarage
End Enum
Friend Structure NaturalCurtains_Struct
    ''' <summary>
    ''' Step is a reserved VB keyword, so the field cannot use that bare name.
    ''' </summary>
    Dim _Step As Byte
    Dim Wind_Program As Byte
    Dim Wind_Step As Byte
    Dim Dummy As Byte
    Dim Delay As Short
    Dim Wind_Dir_From As Short
    Dim Wind_Dir_To As Short
    Dim Wind_Delay As Short
    Dim Open_Diff As Single
    Dim Close_diff As Single
End Structure
Friend Structure RelayLayout_Struct
    Dim Func As Byte
    Dim Mode As Byte
End Structure
Friend Structure ScaleCalibration_Struct
    Dim offset As Short
    Dim Scale_Calibration As Single
End Structure
Friend Structure ScaleGeneralSetting_Struct
    Dim Sexed_Or_Mixed As Byte
    Dim Tare_Sensitivity As Byte
    Dim Weight_Sensitivity As Byte
    Dim Uniformity As Byte
    Dim Curve_select As Byte
End Structure
Friend Structure ScaleHistory_Struct
    Dim C_V As Byte
    Dim Unif As Byte
    Dim Count As Short
    Dim S_D As Short
    Dim Weight As Single
End Structure
Friend Structure ScaleTimes_Struct
    Dim Begin_time As Short
    Dim End_time As Short
End Structure
Friend Structure Serial_Struct
    Dim Baud_Rate As Byte
    Dim Identity As Byte
End Structure
''' <summary>
''' Thirteen Byte fields and nothing wider, so the fields sit at offsets 0 to 12 in declaration
''' order.
''' </summary>
Friend Structure Setup_Struct
    Dim Language As Byte
    Dim Measure As Byte
    Dim Pressure_Unit As Byte
    Dim Growth_Cisons As Byte
    Dim Power As Byte
    Dim Natural As Byte
    Dim Tunnel_Level As Byte
    Dim History_Res As Byte
    Dim Length_Unit As Byte
    Dim Capacity_Unit As Byte
    Dim Speed_Unit As Byte
    Dim Weight_Unit As Byte
    Dim Weather_Station As Byte
End Structure
''' <summary>
''' Scale_1 = 0 and Scale_2 = 1. Common shares Avarage's value 2, so the two names are
''' interchangeable.
''' </summary>
Public Enum Sexed_Devices
    Scale_1
    Scale_2
    Avarage
    Common = Avarage
End Enum
Friend Structure SiloConst_Struct
    ''' <summary>
    ''' A UShort holds 0 to 65535, so no negative value can be stored here.
    ''' </summary>
    Dim zero As UShort
End Structure
Public Structure Sys_Alarm_Setting_Struct
    Dim Advanced As Byte
    Dim Dummy As Byte
End Structure
Friend Structure Sys_CoolPad_Struct
    Dim Cool_Flush_Duration As Byte
    Dim Cool_Min_Level As Byte
    Dim Cool_Flush_Time As Short
    Dim Cool_Temp_Hyst As Single
    Dim Cool_Hum_Hyst As Single
End Structure
Friend Structure Sys_CurtainLevel_Struct
    Dim Curtain_Step As Byte
    Dim Dummy As Byte
    Dim TR_CurtStopFan As Short
End Structure
Friend Structure Sys_EmergencySet_Struct
    Dim Fans_Delay As Byte
    Dim Dummy As Byte
    Dim MV_Day_1_On As Short
    Dim MV_Day_1_Off As Short
    Dim MV_Day_50_On As Short
    Dim MV_Day_50_Off As Short
    Dim Backup_Low_Diff As Single
    Dim Back_High_Diff As Single
End Structure
Friend Structure Sys_FeedInv_Struct
    Dim Active_Silo As Byte
    Dim Dummy As Byte
End Structure
Friend Structure Sys_Foggers_Struct
    Dim FoggMinLevel As Byte
    Dim FoggMaxLevel As Byte
    Dim Foog_Temp_Hyst As Single
    Dim Foog_Hum_Hyst As Single
End Structure
Friend Structure Sys_Humidity_struct
    Dim Humidity_Hyst As Byte
    Dim Humidity_Below_heat As Byte
    Dim Out_T_Heater_Diff As Single
    Dim Stop_Heater_Diff As Single
End Structure
Friend Structure Sys_Light_Struct
    Dim Sunrise As Byte
    Dim Sunset As Byte
End Structure
''' <summary>
''' Temp_Choice and MM_Dummy fill two bytes, followed by two Shorts and a Single, 10 bytes of field
''' data.
''' </summary>
Public Structure Sys_MinMaxLevel_Struct
    Dim Temp_Choice As Byte
    Dim MM_Dummy As Byte
    Dim High_Level_Delay As Short
    Dim Low_Level_Delay As Short
    Dim Soft_Diff As Single
End Structure
Friend Structure Sys_NaturalCurtain_Struct
    Dim Curtain As UShort
End Structure
Friend Structure Sys_RadiantHeaters_Struct
    Dim Ignition_Rad_Time As Byte
    Dim Dummy As Byte
    Dim Rad_Diff As Single
    Dim High_Rad_Diff As Single
End Structure
''' <summary>
''' Seven setting Bytes plus P_Dummy make eight bytes, so Press_Emergency_Delay starts at offset 8.
''' With its Short and two Singles, field data totals 18 bytes.
''' </summary>
Friend Structure Sys_StaticPressure_Struct
    Dim Wind_Gust As Byte
    Dim Tunnel_Press As Byte
    Dim Transition_Tunnel As Byte
    Dim Emergency_Open As Byte
    Dim Min_Level_Low_Press As Byte
    Dim Tunnel_Low_Press As Byte
    Dim Press_Produce_Time As Byte
    Dim P_Dummy As Byte
    Dim Press_Emergency_Delay As Short
    Dim Pressure_Low_Temp As Single
    Dim Pressure_High_Temp As Single
End Structure
''' <summary>
''' Two Bytes are followed directly by seven Singles with no Dummy, 30 bytes of field data.
''' </summary>
Friend Structure Sys_TempCurve_Struct
    Dim Min_If_Heater As Byte
    Dim Temp_Comp_Precent As Byte
    Dim Offset As Single
    Dim Reminder As Single
    Dim Target_Hyst As Single
    Dim Heater_Hyst As Single
    Dim Fast_Cool_Respond As Single
    Dim High_Heater_Diff As Single
    Dim Non_Brood_Diff As Single
End Structure
''' <summary>
''' Five Bytes plus Dummy make six, so Cycle_Time_Sec starts at offset 6. Field data totals 18
''' bytes.
''' </summary>
Friend Structure Sys_VentLevels_Struct
    Dim Max_levels As Byte
    Dim First_Natural_Level As Byte
    Dim Last_Natural_Level As Byte
    Dim First_Tunnel_Level As Byte
    Dim Max_Fan_To_Tunnel As Byte
    Dim Dummy As Byte
    Dim Cycle_Time_Sec As Short
    Dim Tunnel_Exit_Delay As Short
    Dim Diff_To_Exit_Tunnel As Single
    Dim T_Out_To_Exit_Tunnel As Single
End Structure
Public Structure TempReminder_Struct
    Dim Day As Short
    Dim temp As Short
End Structure
Friend Structure TemperatureCurve_Struct
    Dim Day As Short
    Dim Vent As Single
    Dim Heat As Single
    Dim Cool As Single
    Dim Lo_Alarm As Single
    Dim Hi_Alarm As Single
End Structure
Friend Structure WeatherOut_Struct
    Dim Rain As Short
    Dim Humidity As Single
    Dim temp As Single
    Dim Wind_Speed As Single
    Dim Rain_Flow As Single
    Dim Wind_Direction As Single
End Structure
''' <summary>
''' Eight Shorts followed by two Bytes, 18 bytes of field data.
''' </summary>
Public Structure WeatherStation_Struct
    Dim temp As Short
    Dim Humidity As Short
    Dim Wind_Speed As Short
    Dim Wind_Dir As Short
    Dim Radiation As Short
    Dim Pressure As Short
    Dim Daily_Rain As Short
    Dim Rain_Flow As Short
    Dim Rain As Byte
    Dim House_No As Byte
End Structure
''' <summary>
''' All four fields are Bytes, so each, yy included, holds only 0 to 255.
''' </summary>
Public Structure WeekOfFlock_Struct
    Dim dd As Byte
    Dim MM As Byte
    Dim yy As Byte
    Dim Day_Of_Week As Byte
End Structure
''' <summary>
''' Values are explicit and out of declaration order: TEMPERATURE is 2 while DAY is 10, and 1 and 3
''' to 9 are unused. Looping over a numeric range therefore meets undefined codes.
''' </summary>
Public Enum HISTORY_VIEW_ITEMS_GROUP
    NUMBER = 0
    DAY = 10
    TIME = 11
    TEMPERATURE = 2
    HUMIDITY = 12
    WATER = 13
    FEED = 14
    WIND_SPEED = 15
    CO2 = 16
    ' Groups the shared history item scaling (SetDivider) names; no Belrirel item is in them.
    PRESSURES = 17
    ENGINE_TRIM_GC = 18
    SLS = 19
    DPF = 20
    SETUP_PARAMS = 21
    ENGINE_TRIM_RACK = 22
End Enum

''' <summary>
''' Holds the same ten fields and 18 bytes as WeatherStation_Struct, but in reverse order with the
''' Bytes first. Values must be copied between the two field by field, because a raw byte copy would
''' land each value in the wrong field.
''' </summary>
Friend Structure HK_WeatherStationScreen_Struct
    Dim House_No As Byte
    Dim Rain As Byte
    Dim Rain_Flow As Short
    Dim Daily_Rain As Short
    Dim Pressure As Short
    Dim Radiation As Short
    Dim Wind_Dir As Short
    Dim Wind_Speed As Short
    Dim Humidity As Short
    Dim temp As Short
End Structure
