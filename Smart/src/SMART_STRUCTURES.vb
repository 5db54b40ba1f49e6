' Enum definitions for SM_RELAY_TEMP_FUNCTION
Public Enum Smart6Relay4Function
    ''' <summary>
    ''' No relay function enum defines 0, so a zero setting matches none of the named functions.
    ''' </summary>
    AsCurtainOpen = 1
    AsFan3 = 2
End Enum

Public Enum Smart6Relay5Function
    AsCurtainClose = 1
    AsFan4 = 2
End Enum

Public Enum Smart6Relay6Function
    AsAlarm = 1
End Enum

Public Enum Smart8Relay4Function
    AsCurtainOpen = 1
    AsFan6 = 2
End Enum

Public Enum Smart8Relay5Function
    AsCurtainClose = 1
    AsFan7 = 2
End Enum

''' <summary>
''' Relays 3 and 4 of a SMART 4 take the same two choices, cooling or fan 3, with the same
''' values.
''' </summary>
Public Enum Smart4Relay3Function
    AsCooling = 1
    AsFan3 = 2
End Enum

Public Enum Smart4Relay4Function
    AsCooling = 1
    AsFan3 = 2
End Enum

''' <summary>
''' Shared by SMART 6 and 8, where the fan choice is fan 5 for both.
''' </summary>
Public Enum Smart6And8Relay3Function
    AsCooling = 1
    AsFan5 = 2
End Enum

Public Enum Relay1Function
    AsFloorHeat = 1
    AsMVFan1 = 2
End Enum

Public Enum Relay2Function
    AsRoomHeat = 1
    AsMVFan2 = 2
    ''' <summary>
    ''' Relay 2 is the only relay with a third choice, value 3.
    ''' </summary>
    AsTimer1 = 3
End Enum


' Structures for SM_SET_A
Public Structure SM_SET_Curtain
    Dim delay As Int16     ' Delay door usages minutes 
    Dim Oopen1 As Int16    ' Minimum open for window 1
    Dim Oopen2 As Int16     ' Minimum open for window 2
    Dim Step_Size As Int16
    ''' <summary>
    ''' Twelve separate fields rather than an array keep the structure made only of value
    ''' fields, so assigning it copies every position.
    ''' </summary>
    Dim Min_Vent_Pos1, _
        Min_Vent_Pos2, _
        Min_Vent_Pos3, _
        Min_Vent_Pos4, _
        Min_Vent_Pos5, _
        Min_Vent_Pos6, _
        Min_Vent_Pos7, _
        Min_Vent_Pos8, _
        Min_Vent_Pos9, _
        Min_Vent_Pos10, _
        Min_Vent_Pos11, _
        Min_Vent_Pos12 As Int16
    Dim Active_Fan As Int16   ' has 0 wind window 1+ 2 window2+ 4 control by disconnect door
    Dim Wind_Dir1 As Int16    ' minimal Door direction from wind if not 0
    Dim Wind_Dir2 As Int16
    Dim Max_Open_W_Speed1 As Int16   ' maximal wind speed
    Dim Max_Open_W_Speed2 As Int16   ' maximal wind speed
    Dim Diff1 As Single                    ' Diff if outbound between the sensor
    Dim Diff2 As Single                    ' Diff if outbound between the sensor
    Dim Wind_Speed As Single      ' maximal wind speed
    ' Fields of the Settings table's layout (Settings.CopyCurtainData).
    Dim OpenDiff, CloseDiff, CloseWindSpeed As Single
    Dim MinOpen, MaxOpen, ActiveFans, WindDirFrom, WindDirTo, MinOpenWindSpeedIn, MinOpenWindSpeedOut As Int16
    Dim Min_Vent_Pos_ForFan() As Int16
End Structure

' Structure for SM_TIMER
Public Structure SM_TIMER

    Dim TTime1 As Int16
    Dim TTime2 As Int16
    Dim Onn As Int16
    Dim Off As Int16
    ' Fields of the Settings table's layout (Settings.CopyTimerData).
    Dim FromTime, ToTime, TimeOn, TimeOff As Int16
End Structure

Public Structure SM_ON_OFF_FAN

    Dim Temp_On As Single
    Dim Temp_Off As Single
End Structure
Public Structure SM_COOLING
    Dim To_Hum As Int16
    Dim On_Sec As Int16
    Dim Off_Sec As Int16
    Dim Temp_On, _
        Temp_Off As Single
End Structure

Public Structure SM_FLOOR_HEAT
    Dim Sensor As Int16
    Dim Temp_On, _
        Temp_Off As Single
End Structure

Public Structure SM_ROOM_HEAT

    Dim Temp_On, _
        Temp_Off As Single

End Structure

Public Structure SM_MV_FAN
    Dim MV_FromDay As Int16
    Dim MV_Off As Single
    Dim temp1, _
        temp2 As Single
    ' Fields of the Settings table's layout (Settings.CopyMVFansData).
    Dim TemperatureOn, TemperatureOff As Single
    Dim FromDay As Int16
End Structure

Public Structure SM_VAR_HEAT
    Dim Sensor As Int16
    Dim min As Int16
    Dim max As Int16
    Dim Diff_On, _
        Diff_Off, _
        Band_Width, _
        Volt_Min, _
        Volt_Max As Single

End Structure

Public Structure SM_VAR_FAN
    Dim min As Int16
    Dim max As Int16
    Dim MV_FromDay As Int16
    Dim Diff, _
        Band_Width, _
        MV_Off, _
        Volt_Min, _
        Volt_Max As Single
End Structure

Public Structure SM_INLET
    Dim Min_Open As Int16
    Dim Max_Open As Int16
    Dim Fan2_Pos As Int16
    Dim Volt_Min, _
        Volt_Max As Single
End Structure

Public Structure SM_NATURAL_CON
    Dim DDay1, _
        DDay2, _
        TTime1, _
        TTime2 As Int16
    Dim T_Band, _
        temp1, temp2, Out_Temp1, Out_Temp2, Wind1, Wind2 As Single
    ' Fields of the Settings table's layout (Settings.CopyNaturalData).
    Dim TemperatureBand, LoTemperatureDiff, HiTemperatureDiff, LoOutTemperatureDiff, HiOutTemperatureDiff, MaxWindSpeedEnter, ExitWindSpeed As Single
    Dim FromDay, ToDay, FromTime, ToTime As Int16
End Structure
