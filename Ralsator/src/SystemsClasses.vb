' Declares value-only structures for standard temperature thresholds, timed extra systems, feed
' bins, serial settings, curtains, scales, feeders and drinkers, cool pads, foggers and humidity;
' none has methods.
Imports DalnoMex
Imports SolnoLio
Public Structure STD_Struct
    Dim Set_Temperature As Single
    Dim Tunnel_On As Single
    Dim Tunnel_Off As Single
    Dim Natural_On As Single
    Dim Natural_Off As Single
End Structure
Friend Structure ExtraSystems_Struct
    Dim Start_Time As Short
    Dim End_time As Short
    Dim From_Hum As Short
    Dim To_Hum As Short
    Dim On_Sec As Short
    Dim Off_Sec As Short
    ''' <summary>
    ''' The time, humidity and on/off values are Short, while only the temperature range is Single.
    ''' </summary>
    Dim From_Temp As Single
    Dim To_Temp As Single
End Structure
''' <summary>
''' Dummy is a spare byte that, together with Resume_Time, fills the two bytes ahead of the Single
''' fields.
''' </summary>
Friend Structure FeedBinSetting_Struct
    Dim Resume_Time As Byte
    Dim Dummy As Byte
    Dim Min_Empty As Single
    Dim Min_Fill As Single
    Dim Fill_Detection As Single
End Structure

Friend Structure Serial_Struct
    Dim Baud_Rate As Byte
    Dim Identity As Byte
End Structure
#Region "CurtainSetupClass"

Friend Structure CurtainSetup_Struct
    Dim Curtain_Open As Short
    Dim Curtain_Close As Short
End Structure
Friend Structure GlobalSetting_Struct
    Dim Sexed_Or_Mixed As Byte
    Dim Tare_Sensitivity As Byte
    Dim Weight_Sensitivity As Byte
    Dim Uniformity As Byte
    Dim Curve_select As Byte
    Dim Weight_Cycle As Byte
    Dim Weight_Days As Byte
    Dim Weight_Week As Byte
End Structure
Friend Structure ScaleTimes_Struct
    Dim Begin_time As Short
    Dim End_time As Short
End Structure
Friend Structure ScaleHistory_Struct
    Dim C_V As Byte
    Dim Unif As Byte
    Dim Count As Short
    Dim S_D As Short
    Dim Weight As Single
End Structure
''' <summary>
''' weights is unsigned (0 to 65535), unlike the signed Short time beside it.
''' </summary>
Friend Structure Last512Weights_Struct
    Dim weights As UInt16
    Dim time As Short
End Structure

''' <summary>
''' feeder and dummy together take two bytes between the Short fields day and drinker.
''' </summary>
Friend Structure FeederAndDrinkers_Struct
    Dim day As Short
    Dim feeder As Byte
    Dim dummy As Byte
    Dim drinker As Short
    Dim feed_line As Short

End Structure
#End Region
Public Structure Sys_CoolPad_Struct
    Dim Cool_Flush_Duration As Byte
    Dim Cool_Min_Level As Byte
    Dim Cool_Flush_Time As Short
    Dim Cool_Temp_Hyst As Single
    Dim Cool_Hum_Hyst As Single
    Dim Cool_PadDiff As Single
End Structure
Public Structure Sys_FeedersAndDrinkers_Struct
    Dim feed_of_line As Byte
    Dim feeder_time As Byte
    Dim drinker_time As Byte
    Dim feed_line_time As Byte
    Dim adjust_time As Short
End Structure
''' <summary>
''' The level limits are bytes (0 to 255), while the hysteresis values are Single.
''' </summary>
Public Structure Sys_Foggers_Struct
    Dim FoggMinLevel As Byte
    Dim FoggMaxLevel As Byte
    Dim Foog_Temp_Hyst As Single
    Dim Foog_Hum_Hyst As Single
End Structure
Public Structure Sys_Humidity_struct
    Dim Humidity_Hyst As Byte
    Dim Humidity_Below_heat As Byte
End Structure
