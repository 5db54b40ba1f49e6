' Moves one fixed sequence of settings values between the byte buffer conv_buf and the
' m_structSettings_8 structure, in the direction chosen by the caller. The single method
' CopyDataVer5 makes 128 ElementConverter calls in a set order. They share one running index, so
' the order of the calls is the wire layout. IsBigEndian is passed to every call so that all
' elements use the same byte order. The same code runs for both directions, which keeps the read
' layout and the write layout identical as long as only this method defines them.
Imports SolnoLio
Imports DalnoMex.Utilities

Partial Public Class ControlSettings_8C
    Inherits SolnoLio.cSmartTable


    ''' <summary>
    ''' data_direction picks which way every ElementConverter call copies, between conv_buf and
    ''' m_structSettings_8, so one call of this method either fills the structure from the buffer or
    ''' fills the buffer from the structure. Both conv_buf and m_structSettings_8 are members of the
    ''' partial class, so other code must set them up before this runs. Calls in a fixed order mean
    ''' that adding, removing or reordering a line moves every later element to a different buffer
    ''' position, in both directions.
    ''' </summary>
    Private Sub CopyDataVer5(ByVal data_direction As DalnoMex.DataDirection)

        ' The first element is placed at position 1, not 0, and this method never touches position
        ' 0 itself. The method never changes index, yet the same variable goes to all 128 calls,
        ' so each element lands at a different position only if ElementConverter moves index past
        ' what it handled. Starting anywhere other than 1 would shift the whole layout.
        Dim index As Integer = 1
        ' Var_Fan1 fills elements 1 to 8 in this order: min, max, MV_FromDay, Diff, Band_Width,
        ' MV_Off, Volt_Min, Volt_Max. How many bytes each takes depends on the field's type and on
        ' ElementConverter, not on this list.
        ElementConverter(conv_buf, m_structSettings_8.Var_Fan1.min, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Var_Fan1.max, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Var_Fan1.MV_FromDay, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Var_Fan1.Diff, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Var_Fan1.Band_Width, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Var_Fan1.MV_Off, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Var_Fan1.Volt_Min, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Var_Fan1.Volt_Max, data_direction, index, IsBigEndian)

        ' Var_Fan2 repeats the Var_Fan1 field order exactly, as elements 9 to 16, so Var_Fan2.min
        ' is the 9th element, right after Var_Fan1.Volt_Max.
        ElementConverter(conv_buf, m_structSettings_8.Var_Fan2.min, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Var_Fan2.max, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Var_Fan2.MV_FromDay, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Var_Fan2.Diff, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Var_Fan2.Band_Width, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Var_Fan2.MV_Off, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Var_Fan2.Volt_Min, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Var_Fan2.Volt_Max, data_direction, index, IsBigEndian)


        ' VAR_HEAT1 takes elements 17 to 24. Its order is not the same as the Var_Fan groups:
        ' Sensor comes first, and Diff_On and Diff_Off take the place of Diff, MV_FromDay and
        ' MV_Off.
        ElementConverter(conv_buf, m_structSettings_8.VAR_HEAT1.Sensor, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.VAR_HEAT1.min, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.VAR_HEAT1.max, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.VAR_HEAT1.Diff_On, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.VAR_HEAT1.Diff_Off, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.VAR_HEAT1.Band_Width, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.VAR_HEAT1.Volt_Min, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.VAR_HEAT1.Volt_Max, data_direction, index, IsBigEndian)

        ' Mv_Fan1 (elements 25 to 28) and Mv_Fan2 (elements 29 to 32) each carry four fields in
        ' the order MV_FromDay, MV_Off, temp1, temp2.
        ElementConverter(conv_buf, m_structSettings_8.Mv_Fan1.MV_FromDay, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Mv_Fan1.MV_Off, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Mv_Fan1.temp1, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Mv_Fan1.temp2, data_direction, index, IsBigEndian)

        ElementConverter(conv_buf, m_structSettings_8.Mv_Fan2.MV_FromDay, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Mv_Fan2.MV_Off, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Mv_Fan2.temp1, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Mv_Fan2.temp2, data_direction, index, IsBigEndian)

        ' The five On_Off_Fan groups give elements 33 to 42 as Temp_On then Temp_Off pairs. For
        ' example, On_Off_Fan3.Temp_On is element 37, after the two pairs of On_Off_Fan1 and
        ' On_Off_Fan2.
        ElementConverter(conv_buf, m_structSettings_8.On_Off_Fan1.Temp_On, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.On_Off_Fan1.Temp_Off, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.On_Off_Fan2.Temp_On, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.On_Off_Fan2.Temp_Off, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.On_Off_Fan3.Temp_On, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.On_Off_Fan3.Temp_Off, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.On_Off_Fan4.Temp_On, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.On_Off_Fan4.Temp_Off, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.On_Off_Fan5.Temp_On, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.On_Off_Fan5.Temp_Off, data_direction, index, IsBigEndian)

        ' COOLING takes elements 43 to 47. Its order is To_Hum, On_Sec, Off_Sec, then the Temp_On
        ' and Temp_Off pair.
        ElementConverter(conv_buf, m_structSettings_8.COOLING.To_Hum, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.COOLING.On_Sec, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.COOLING.Off_Sec, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.COOLING.Temp_On, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.COOLING.Temp_Off, data_direction, index, IsBigEndian)

        ' Room_Heat has only its Temp_On and Temp_Off pair, as elements 48 and 49. No sensor field
        ' comes before it, unlike Floor_Heat just below.
        ElementConverter(conv_buf, m_structSettings_8.Room_Heat.Temp_On, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Room_Heat.Temp_Off, data_direction, index, IsBigEndian)

        ' Floor_Heat takes elements 50 to 52 and leads with Sensor, in the same way that VAR_HEAT1
        ' puts Sensor before its other values.
        ElementConverter(conv_buf, m_structSettings_8.Floor_Heat.Sensor, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Floor_Heat.Temp_On, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Floor_Heat.Temp_Off, data_direction, index, IsBigEndian)


        ''''''''''''''''' CURTAIN_SET '''''''''''''''''''''''''''
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.delay, data_direction, index, IsBigEndian)
        ' Curtain_Set1 began on the line above with delay, as element 53, and runs through
        ' Wind_Speed as element 76, which makes 24 elements. The twelve Min_Vent_Pos fields are
        ' listed one by one in numeric order, so Min_Vent_Pos1 is element 57 and Min_Vent_Pos12 is
        ' element 68.
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.Oopen1, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.Oopen2, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.Step_Size, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.Min_Vent_Pos1, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.Min_Vent_Pos2, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.Min_Vent_Pos3, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.Min_Vent_Pos4, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.Min_Vent_Pos5, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.Min_Vent_Pos6, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.Min_Vent_Pos7, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.Min_Vent_Pos8, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.Min_Vent_Pos9, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.Min_Vent_Pos10, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.Min_Vent_Pos11, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.Min_Vent_Pos12, data_direction, index, IsBigEndian)
        ' Active_Fan comes right after Min_Vent_Pos12, as element 69, and the wind and Diff pairs
        ' follow it. Each pair stays in its 1-then-2 order.
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.Active_Fan, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.Wind_Dir1, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.Wind_Dir2, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.Max_Open_W_Speed1, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.Max_Open_W_Speed2, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.Diff1, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.Diff2, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set1.Wind_Speed, data_direction, index, IsBigEndian)

        ' Curtain_Set2 copies Curtain_Set1's 24-field order exactly, as elements 77 to 100. A
        ' field added to one curtain set but not the other would misalign everything after it.
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.delay, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.Oopen1, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.Oopen2, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.Step_Size, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.Min_Vent_Pos1, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.Min_Vent_Pos2, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.Min_Vent_Pos3, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.Min_Vent_Pos4, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.Min_Vent_Pos5, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.Min_Vent_Pos6, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.Min_Vent_Pos7, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.Min_Vent_Pos8, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.Min_Vent_Pos9, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.Min_Vent_Pos10, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.Min_Vent_Pos11, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.Min_Vent_Pos12, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.Active_Fan, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.Wind_Dir1, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.Wind_Dir2, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.Max_Open_W_Speed1, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.Max_Open_W_Speed2, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.Diff1, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.Diff2, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Curtain_Set2.Wind_Speed, data_direction, index, IsBigEndian)

        ''''''''''''''''' NATURAL_VENT '''''''''''''''''''''''''''
        ElementConverter(conv_buf, m_structSettings_8.Natural.DDay1, data_direction, index, IsBigEndian)
        ' The Natural group began with DDay1 on the line above, as element 101, and ends with
        ' Wind2 as element 111. Every field here is one half of a numbered pair, except T_Band,
        ' which sits between the TTime and temp pairs.
        ElementConverter(conv_buf, m_structSettings_8.Natural.DDay2, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Natural.TTime1, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Natural.TTime2, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Natural.T_Band, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Natural.temp1, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Natural.temp2, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Natural.Out_Temp1, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Natural.Out_Temp2, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Natural.Wind1, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Natural.Wind2, data_direction, index, IsBigEndian)

        ' Inlet takes elements 112 to 116: Min_Open, Max_Open, Fan2_Pos, then the same Volt_Min
        ' and Volt_Max pair that Var_Fan and VAR_HEAT1 end with.
        ElementConverter(conv_buf, m_structSettings_8.Inlet.Min_Open, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Inlet.Max_Open, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Inlet.Fan2_Pos, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Inlet.Volt_Min, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.Inlet.Volt_Max, data_direction, index, IsBigEndian)

        ''''''''''''''''' USER_TIMER '''''''''''''''''''''''''''
        ElementConverter(conv_buf, m_structSettings_8.User_Timer1.TTime1, data_direction, index, IsBigEndian)
        ' User_Timer1 began with TTime1 on the line above, as element 117. The three timers each
        ' give four elements in the order TTime1, TTime2, Onn, Off, for elements 117 to 128.
        ElementConverter(conv_buf, m_structSettings_8.User_Timer1.TTime2, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.User_Timer1.Onn, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.User_Timer1.Off, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.User_Timer2.TTime1, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.User_Timer2.TTime2, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.User_Timer2.Onn, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.User_Timer2.Off, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.User_Timer3.TTime1, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.User_Timer3.TTime2, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_8.User_Timer3.Onn, data_direction, index, IsBigEndian)
        ' User_Timer3.Off is the last element, number 128. When reading, any buffer content past
        ' the position that index has reached here is not copied into the structure. When writing,
        ' nothing beyond that position is filled by this method.
        ElementConverter(conv_buf, m_structSettings_8.User_Timer3.Off, data_direction, index, IsBigEndian)
    End Sub


    
End Class
