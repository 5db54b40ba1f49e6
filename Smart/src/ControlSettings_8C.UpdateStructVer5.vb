' Copies the edited settings grid into the settings record m_structSettings_8, a field of the
' class. Each field is fetched from dg_table by a text key, with its present value passed along.
' The result is then stored in one of four ways: through DiffToTransmit for differentials, through
' TempToTransmit for absolute temperatures, through FromTimeToNum for clock times, or as read. The
' converter paired with each field decides the form it takes in the record, so that pairing is
' what needs the most care when lines are added or moved. On any exception, the class's controller
' and table command IDs are logged with it before it goes on to the caller.
Imports DalnoMex

Partial Public Class ControlSettings_8C
    Inherits SolnoLio.cSmartTable

#Region "Private Methods"
    ''' <summary>
    ''' Copies each edited value from dg_table back into m_structSettings_8, one field at a time in
    ''' the order below. Temperatures, differentials and clock times are converted to the form sent
    ''' to the controller, and all other values are stored as read. A failure part way leaves a mix
    ''' of new and old values (see the Catch).
    ''' </summary>
    Private Sub UpdateStructVer5(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        ' Starts at zero and is handed to every lookup below.
        Dim intIndex As Integer = 0
        ' Everything sits in one Try, so the first exception ends the whole read. It may come from
        ' a lookup or from converting a grid value into a field's type. If the 40th assignment
        ' throws, the 39 fields before it already hold grid values, and every field after it keeps
        ' its previous value.
        Try

            ' The blocks below run in a fixed sequence: Var_Fan1 and Var_Fan2, Inlet, VAR_HEAT1,
            ' Floor_Heat, Mv_Fan1, Room_Heat, Mv_Fan2, User_Timer1 to 3, COOLING, On_Off_Fan3,
            ' Curtain_Set1 and Curtain_Set2, Natural, then On_Off_Fan1 to 5. The pass stops at the
            ' first exception, so after a failed read the blocks near the end are the ones most
            ' likely to keep their old values.
            With dg_table

                ' Each key is the full field path written as a string literal, and the compiler
                ' does not check it. Renaming or moving a field in the record leaves the key as it
                ' was, and the key has to match the name under which the grid row was filled. The
                ' field's present value is passed as the last argument of every lookup.
                m_structSettings_8.Var_Fan1.Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.Var_Fan1.Diff", 0, intIndex, m_structSettings_8.Var_Fan1.Diff))
                ' Band widths, percentages and voltages are stored as read, while Diff and MV_Off
                ' beside them go through DiffToTransmit. Moving a field from one group to the
                ' other changes what the controller receives for it, since nothing else converts
                ' it before sending.
                m_structSettings_8.Var_Fan1.Band_Width = GetValueFromGridByName(dg_table, "m_structSettings_8.Var_Fan1.Band_Width", 0, intIndex, m_structSettings_8.Var_Fan1.Band_Width)
                ' MV_Off is handled as a differential, like Diff two lines up, so it goes through
                ' DiffToTransmit even though it sits between two fields that are stored as read.
                m_structSettings_8.Var_Fan1.MV_Off = DiffToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.Var_Fan1.MV_Off", 0, intIndex, m_structSettings_8.Var_Fan1.MV_Off))
                ' min and max are assigned separately. This method never compares them, so the
                ' pair reaches the record in whatever relation the grid holds.
                m_structSettings_8.Var_Fan1.min = GetValueFromGridByName(dg_table, "m_structSettings_8.Var_Fan1.min", 0, intIndex, m_structSettings_8.Var_Fan1.min)
                m_structSettings_8.Var_Fan1.max = GetValueFromGridByName(dg_table, "m_structSettings_8.Var_Fan1.max", 0, intIndex, m_structSettings_8.Var_Fan1.max)
                ' MV_FromDay is stored as read here and in the matching lines of Var_Fan2, Mv_Fan1
                ' and Mv_Fan2. None of the four passes through a converter.
                m_structSettings_8.Var_Fan1.MV_FromDay = GetValueFromGridByName(dg_table, "m_structSettings_8.Var_Fan1.MV_FromDay", 0, intIndex, m_structSettings_8.Var_Fan1.MV_FromDay)
                ' Volt_Min and Volt_Max close each output block (both variable fans, the inlet and
                ' the heater). This method never converts them.
                m_structSettings_8.Var_Fan1.Volt_Min = GetValueFromGridByName(dg_table, "m_structSettings_8.Var_Fan1.Volt_Min", 0, intIndex, m_structSettings_8.Var_Fan1.Volt_Min)
                m_structSettings_8.Var_Fan1.Volt_Max = GetValueFromGridByName(dg_table, "m_structSettings_8.Var_Fan1.Volt_Max", 0, intIndex, m_structSettings_8.Var_Fan1.Volt_Max)


                ' Var_Fan2 repeats Var_Fan1 field for field, in the same order. Diff and MV_Off
                ' are converted, and the other six fields are stored as read. Keeping the two
                ' lists identical keeps both fans encoded the same way.
                m_structSettings_8.Var_Fan2.Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.Var_Fan2.Diff", 0, intIndex, m_structSettings_8.Var_Fan2.Diff))
                m_structSettings_8.Var_Fan2.Band_Width = GetValueFromGridByName(dg_table, "m_structSettings_8.Var_Fan2.Band_Width", 0, intIndex, m_structSettings_8.Var_Fan2.Band_Width)
                m_structSettings_8.Var_Fan2.MV_Off = DiffToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.Var_Fan2.MV_Off", 0, intIndex, m_structSettings_8.Var_Fan2.MV_Off))
                ' Fan2's limits pass straight through, as Fan1's do, and no range is applied to
                ' them in this method.
                m_structSettings_8.Var_Fan2.min = GetValueFromGridByName(dg_table, "m_structSettings_8.Var_Fan2.min", 0, intIndex, m_structSettings_8.Var_Fan2.min)
                m_structSettings_8.Var_Fan2.max = GetValueFromGridByName(dg_table, "m_structSettings_8.Var_Fan2.max", 0, intIndex, m_structSettings_8.Var_Fan2.max)
                m_structSettings_8.Var_Fan2.MV_FromDay = GetValueFromGridByName(dg_table, "m_structSettings_8.Var_Fan2.MV_FromDay", 0, intIndex, m_structSettings_8.Var_Fan2.MV_FromDay)
                m_structSettings_8.Var_Fan2.Volt_Min = GetValueFromGridByName(dg_table, "m_structSettings_8.Var_Fan2.Volt_Min", 0, intIndex, m_structSettings_8.Var_Fan2.Volt_Min)
                m_structSettings_8.Var_Fan2.Volt_Max = GetValueFromGridByName(dg_table, "m_structSettings_8.Var_Fan2.Volt_Max", 0, intIndex, m_structSettings_8.Var_Fan2.Volt_Max)

                ' Inlet positions and voltages all pass through without conversion.
                m_structSettings_8.Inlet.Min_Open = GetValueFromGridByName(dg_table, "m_structSettings_8.Inlet.Min_Open", 0, intIndex, m_structSettings_8.Inlet.Min_Open)
                ' Worked case: if the Min_Open lookup just above throws, the sixteen fan fields
                ' already hold grid values. Min_Open, this field and every field after them keep
                ' their previous values.
                m_structSettings_8.Inlet.Max_Open = GetValueFromGridByName(dg_table, "m_structSettings_8.Inlet.Max_Open", 0, intIndex, m_structSettings_8.Inlet.Max_Open)
                ' Fan2_Pos is stored as read, like Min_Open and Max_Open around it.
                m_structSettings_8.Inlet.Fan2_Pos = GetValueFromGridByName(dg_table, "m_structSettings_8.Inlet.Fan2_Pos", 0, intIndex, m_structSettings_8.Inlet.Fan2_Pos)
                m_structSettings_8.Inlet.Volt_Min = GetValueFromGridByName(dg_table, "m_structSettings_8.Inlet.Volt_Min", 0, intIndex, m_structSettings_8.Inlet.Volt_Min)
                m_structSettings_8.Inlet.Volt_Max = GetValueFromGridByName(dg_table, "m_structSettings_8.Inlet.Volt_Max", 0, intIndex, m_structSettings_8.Inlet.Volt_Max)

                ' Heater switching points are differentials, so they use DiffToTransmit rather
                ' than TempToTransmit. Sensor is stored as read.
                m_structSettings_8.VAR_HEAT1.Diff_On = DiffToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.VAR_HEAT1.Diff_On", 0, intIndex, m_structSettings_8.VAR_HEAT1.Diff_On))
                ' Diff_Off takes the same conversion as Diff_On, so both switching points reach
                ' the record in one encoding.
                m_structSettings_8.VAR_HEAT1.Diff_Off = DiffToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.VAR_HEAT1.Diff_Off", 0, intIndex, m_structSettings_8.VAR_HEAT1.Diff_Off))
                ' The heater's Band_Width, min and max are stored as read, the same as the
                ' matching fields of the variable fan blocks.
                m_structSettings_8.VAR_HEAT1.Band_Width = GetValueFromGridByName(dg_table, "m_structSettings_8.VAR_HEAT1.Band_Width", 0, intIndex, m_structSettings_8.VAR_HEAT1.Band_Width)
                m_structSettings_8.VAR_HEAT1.min = GetValueFromGridByName(dg_table, "m_structSettings_8.VAR_HEAT1.min", 0, intIndex, m_structSettings_8.VAR_HEAT1.min)
                m_structSettings_8.VAR_HEAT1.max = GetValueFromGridByName(dg_table, "m_structSettings_8.VAR_HEAT1.max", 0, intIndex, m_structSettings_8.VAR_HEAT1.max)
                m_structSettings_8.VAR_HEAT1.Sensor = GetValueFromGridByName(dg_table, "m_structSettings_8.VAR_HEAT1.Sensor", 0, intIndex, m_structSettings_8.VAR_HEAT1.Sensor)
                m_structSettings_8.VAR_HEAT1.Volt_Min = GetValueFromGridByName(dg_table, "m_structSettings_8.VAR_HEAT1.Volt_Min", 0, intIndex, m_structSettings_8.VAR_HEAT1.Volt_Min)
                m_structSettings_8.VAR_HEAT1.Volt_Max = GetValueFromGridByName(dg_table, "m_structSettings_8.VAR_HEAT1.Volt_Max", 0, intIndex, m_structSettings_8.VAR_HEAT1.Volt_Max)

                ' Floor heating, room heating, cooling, natural ventilation and on/off fans hold
                ' absolute temperatures. These go through TempToTransmit, not DiffToTransmit.
                m_structSettings_8.Floor_Heat.Temp_On = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.Floor_Heat.Temp_On", 0, intIndex, m_structSettings_8.Floor_Heat.Temp_On))
                ' Temp_Off is converted the same way as Temp_On. Changing the converter for only
                ' one of the pair would leave the on and off points in different encodings.
                m_structSettings_8.Floor_Heat.Temp_Off = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.Floor_Heat.Temp_Off", 0, intIndex, m_structSettings_8.Floor_Heat.Temp_Off))
                ' Floor_Heat.Sensor is stored as read, as VAR_HEAT1.Sensor is.
                m_structSettings_8.Floor_Heat.Sensor = GetValueFromGridByName(dg_table, "m_structSettings_8.Floor_Heat.Sensor", 0, intIndex, m_structSettings_8.Floor_Heat.Sensor)

                ' In these fan blocks temp1 and temp2 are absolute temperatures, while MV_Off is a
                ' differential, so each needs its own conversion. MV_FromDay is stored as read.
                m_structSettings_8.Mv_Fan1.temp1 = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.Mv_Fan1.temp1", 0, intIndex, m_structSettings_8.Mv_Fan1.temp1))
                ' temp2 is converted exactly as temp1 is.
                m_structSettings_8.Mv_Fan1.temp2 = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.Mv_Fan1.temp2", 0, intIndex, m_structSettings_8.Mv_Fan1.temp2))
                m_structSettings_8.Mv_Fan1.MV_Off = DiffToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.Mv_Fan1.MV_Off", 0, intIndex, m_structSettings_8.Mv_Fan1.MV_Off))
                m_structSettings_8.Mv_Fan1.MV_FromDay = GetValueFromGridByName(dg_table, "m_structSettings_8.Mv_Fan1.MV_FromDay", 0, intIndex, m_structSettings_8.Mv_Fan1.MV_FromDay)

                ' Room_Heat reads only an on and an off temperature. Unlike Floor_Heat, it has no
                ' Sensor field read here.
                m_structSettings_8.Room_Heat.Temp_On = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.Room_Heat.Temp_On", 0, intIndex, m_structSettings_8.Room_Heat.Temp_On))
                m_structSettings_8.Room_Heat.Temp_Off = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.Room_Heat.Temp_Off", 0, intIndex, m_structSettings_8.Room_Heat.Temp_Off))

                ' Mv_Fan2 mirrors Mv_Fan1 in its fields, their order and their conversions.
                m_structSettings_8.Mv_Fan2.temp1 = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.Mv_Fan2.temp1", 0, intIndex, m_structSettings_8.Mv_Fan2.temp1))
                m_structSettings_8.Mv_Fan2.temp2 = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.Mv_Fan2.temp2", 0, intIndex, m_structSettings_8.Mv_Fan2.temp2))
                m_structSettings_8.Mv_Fan2.MV_Off = DiffToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.Mv_Fan2.MV_Off", 0, intIndex, m_structSettings_8.Mv_Fan2.MV_Off))
                m_structSettings_8.Mv_Fan2.MV_FromDay = GetValueFromGridByName(dg_table, "m_structSettings_8.Mv_Fan2.MV_FromDay", 0, intIndex, m_structSettings_8.Mv_Fan2.MV_FromDay)

                ' TTime1 and TTime2 are clock times turned into numbers by FromTimeToNum before
                ' storage. The three timers follow the same four-field pattern and have to stay in
                ' step when one changes.
                m_structSettings_8.User_Timer1.TTime1 = FromTimeToNum(GetValueFromGridByName(dg_table, "m_structSettings_8.User_Timer1.TTime1", 0, intIndex, m_structSettings_8.User_Timer1.TTime1))
                ' TTime2 goes through FromTimeToNum exactly like TTime1.
                m_structSettings_8.User_Timer1.TTime2 = FromTimeToNum(GetValueFromGridByName(dg_table, "m_structSettings_8.User_Timer1.TTime2", 0, intIndex, m_structSettings_8.User_Timer1.TTime2))
                ' Onn and Off are stored as read, without FromTimeToNum, unlike the two times
                ' above.
                m_structSettings_8.User_Timer1.Onn = GetValueFromGridByName(dg_table, "m_structSettings_8.User_Timer1.Onn", 0, intIndex, m_structSettings_8.User_Timer1.Onn)
                m_structSettings_8.User_Timer1.Off = GetValueFromGridByName(dg_table, "m_structSettings_8.User_Timer1.Off", 0, intIndex, m_structSettings_8.User_Timer1.Off)
                ' User_Timer2 repeats User_Timer1's four assignments, with the timer name changed
                ' in both the target field and the key.
                m_structSettings_8.User_Timer2.TTime1 = FromTimeToNum(GetValueFromGridByName(dg_table, "m_structSettings_8.User_Timer2.TTime1", 0, intIndex, m_structSettings_8.User_Timer2.TTime1))
                m_structSettings_8.User_Timer2.TTime2 = FromTimeToNum(GetValueFromGridByName(dg_table, "m_structSettings_8.User_Timer2.TTime2", 0, intIndex, m_structSettings_8.User_Timer2.TTime2))
                m_structSettings_8.User_Timer2.Onn = GetValueFromGridByName(dg_table, "m_structSettings_8.User_Timer2.Onn", 0, intIndex, m_structSettings_8.User_Timer2.Onn)
                m_structSettings_8.User_Timer2.Off = GetValueFromGridByName(dg_table, "m_structSettings_8.User_Timer2.Off", 0, intIndex, m_structSettings_8.User_Timer2.Off)
                ' User_Timer3 is the last timer read. Nothing loops over the timers, so another
                ' timer would need its own four lines here.
                m_structSettings_8.User_Timer3.TTime1 = FromTimeToNum(GetValueFromGridByName(dg_table, "m_structSettings_8.User_Timer3.TTime1", 0, intIndex, m_structSettings_8.User_Timer3.TTime1))
                m_structSettings_8.User_Timer3.TTime2 = FromTimeToNum(GetValueFromGridByName(dg_table, "m_structSettings_8.User_Timer3.TTime2", 0, intIndex, m_structSettings_8.User_Timer3.TTime2))
                m_structSettings_8.User_Timer3.Onn = GetValueFromGridByName(dg_table, "m_structSettings_8.User_Timer3.Onn", 0, intIndex, m_structSettings_8.User_Timer3.Onn)
                m_structSettings_8.User_Timer3.Off = GetValueFromGridByName(dg_table, "m_structSettings_8.User_Timer3.Off", 0, intIndex, m_structSettings_8.User_Timer3.Off)

                ' COOLING's switch points are absolute temperatures and take TempToTransmit.
                ' Worked case: if this line throws, the 54 fields above it (16 fan, 5 inlet, 8
                ' heater, 3 floor, 4 plus 4 Mv_Fan, 2 room and 12 timer) already hold grid values,
                ' and the rest keep their previous ones.
                m_structSettings_8.COOLING.Temp_On = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.COOLING.Temp_On", 0, intIndex, m_structSettings_8.COOLING.Temp_On))
                m_structSettings_8.COOLING.Temp_Off = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.COOLING.Temp_Off", 0, intIndex, m_structSettings_8.COOLING.Temp_Off))
                m_structSettings_8.COOLING.To_Hum = GetValueFromGridByName(dg_table, "m_structSettings_8.COOLING.To_Hum", 0, intIndex, m_structSettings_8.COOLING.To_Hum)
                ' On_Sec and Off_Sec, like To_Hum, are taken as read with no conversion.
                m_structSettings_8.COOLING.On_Sec = GetValueFromGridByName(dg_table, "m_structSettings_8.COOLING.On_Sec", 0, intIndex, m_structSettings_8.COOLING.On_Sec)
                ' Off_Sec is stored as read, like On_Sec. Neither goes through FromTimeToNum, even
                ' though the user timers' times do.
                m_structSettings_8.COOLING.Off_Sec = GetValueFromGridByName(dg_table, "m_structSettings_8.COOLING.Off_Sec", 0, intIndex, m_structSettings_8.COOLING.Off_Sec)

                m_structSettings_8.On_Off_Fan3.Temp_On = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.On_Off_Fan3.Temp_On", 0, intIndex, m_structSettings_8.On_Off_Fan3.Temp_On))
                m_structSettings_8.On_Off_Fan3.Temp_Off = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.On_Off_Fan3.Temp_Off", 0, intIndex, m_structSettings_8.On_Off_Fan3.Temp_Off))

                ' Both curtain sets read the same field list in the same order, so a field added
                ' to one set needs the matching line in the other.
                m_structSettings_8.Curtain_Set1.Min_Vent_Pos1 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Min_Vent_Pos1", 0, intIndex, m_structSettings_8.Curtain_Set1.Min_Vent_Pos1)
                m_structSettings_8.Curtain_Set1.Min_Vent_Pos2 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Min_Vent_Pos2", 0, intIndex, m_structSettings_8.Curtain_Set1.Min_Vent_Pos2)
                m_structSettings_8.Curtain_Set1.Min_Vent_Pos3 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Min_Vent_Pos3", 0, intIndex, m_structSettings_8.Curtain_Set1.Min_Vent_Pos3)
                m_structSettings_8.Curtain_Set1.Min_Vent_Pos4 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Min_Vent_Pos4", 0, intIndex, m_structSettings_8.Curtain_Set1.Min_Vent_Pos4)
                m_structSettings_8.Curtain_Set1.Min_Vent_Pos5 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Min_Vent_Pos5", 0, intIndex, m_structSettings_8.Curtain_Set1.Min_Vent_Pos5)
                m_structSettings_8.Curtain_Set1.Min_Vent_Pos6 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Min_Vent_Pos6", 0, intIndex, m_structSettings_8.Curtain_Set1.Min_Vent_Pos6)
                m_structSettings_8.Curtain_Set1.Min_Vent_Pos7 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Min_Vent_Pos7", 0, intIndex, m_structSettings_8.Curtain_Set1.Min_Vent_Pos7)
                ' Min_Vent_Pos10 comes straight after Min_Vent_Pos7. These eight positions are the
                ' only vent positions read for the set.
                m_structSettings_8.Curtain_Set1.Min_Vent_Pos10 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Min_Vent_Pos10", 0, intIndex, m_structSettings_8.Curtain_Set1.Min_Vent_Pos10)
                ' Diff1 and Diff2 are differentials and go through DiffToTransmit. Positions,
                ' delay, openings, step size, wind directions and wind speeds are stored as read.
                m_structSettings_8.Curtain_Set1.Diff1 = DiffToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Diff1", 0, intIndex, m_structSettings_8.Curtain_Set1.Diff1))
                ' Diff2 takes the same DiffToTransmit conversion as Diff1.
                m_structSettings_8.Curtain_Set1.Diff2 = DiffToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Diff2", 0, intIndex, m_structSettings_8.Curtain_Set1.Diff2))
                m_structSettings_8.Curtain_Set1.delay = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Curtain_Set1.delay", 0, intIndex, m_structSettings_8.Curtain_Set1.delay)
                m_structSettings_8.Curtain_Set1.Oopen1 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Oopen1", 0, intIndex, m_structSettings_8.Curtain_Set1.Oopen1)
                m_structSettings_8.Curtain_Set1.Oopen2 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Oopen2", 0, intIndex, m_structSettings_8.Curtain_Set1.Oopen2)
                m_structSettings_8.Curtain_Set1.Step_Size = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Step_Size", 0, intIndex, m_structSettings_8.Curtain_Set1.Step_Size)
                m_structSettings_8.Curtain_Set1.Wind_Dir1 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Wind_Dir1", 0, intIndex, m_structSettings_8.Curtain_Set1.Wind_Dir1)
                m_structSettings_8.Curtain_Set1.Wind_Dir2 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Wind_Dir2", 0, intIndex, m_structSettings_8.Curtain_Set1.Wind_Dir2)
                m_structSettings_8.Curtain_Set1.Wind_Speed = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Wind_Speed", 0, intIndex, m_structSettings_8.Curtain_Set1.Wind_Speed)
                m_structSettings_8.Curtain_Set1.Max_Open_W_Speed1 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Max_Open_W_Speed1", 0, intIndex, m_structSettings_8.Curtain_Set1.Max_Open_W_Speed1)
                m_structSettings_8.Curtain_Set1.Max_Open_W_Speed2 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Max_Open_W_Speed2", 0, intIndex, m_structSettings_8.Curtain_Set1.Max_Open_W_Speed2)

                ' Curtain_Set2 runs through the same 19 fields as Curtain_Set1, in the same order
                ' and with the same conversions.
                m_structSettings_8.Curtain_Set2.Min_Vent_Pos1 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set2.Min_Vent_Pos1", 0, intIndex, m_structSettings_8.Curtain_Set2.Min_Vent_Pos1)
                m_structSettings_8.Curtain_Set2.Min_Vent_Pos2 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set2.Min_Vent_Pos2", 0, intIndex, m_structSettings_8.Curtain_Set2.Min_Vent_Pos2)
                m_structSettings_8.Curtain_Set2.Min_Vent_Pos3 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set2.Min_Vent_Pos3", 0, intIndex, m_structSettings_8.Curtain_Set2.Min_Vent_Pos3)
                m_structSettings_8.Curtain_Set2.Min_Vent_Pos4 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set2.Min_Vent_Pos4", 0, intIndex, m_structSettings_8.Curtain_Set2.Min_Vent_Pos4)
                m_structSettings_8.Curtain_Set2.Min_Vent_Pos5 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set2.Min_Vent_Pos5", 0, intIndex, m_structSettings_8.Curtain_Set2.Min_Vent_Pos5)
                m_structSettings_8.Curtain_Set2.Min_Vent_Pos6 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set2.Min_Vent_Pos6", 0, intIndex, m_structSettings_8.Curtain_Set2.Min_Vent_Pos6)
                m_structSettings_8.Curtain_Set2.Min_Vent_Pos7 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set2.Min_Vent_Pos7", 0, intIndex, m_structSettings_8.Curtain_Set2.Min_Vent_Pos7)
                m_structSettings_8.Curtain_Set2.Min_Vent_Pos10 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set2.Min_Vent_Pos10", 0, intIndex, m_structSettings_8.Curtain_Set2.Min_Vent_Pos10)
                ' As in the first set, Diff1 and Diff2 are the only converted fields. The
                ' positions above and the remaining fields are stored as read.
                m_structSettings_8.Curtain_Set2.Diff1 = DiffToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set2.Diff1", 0, intIndex, m_structSettings_8.Curtain_Set2.Diff1))
                m_structSettings_8.Curtain_Set2.Diff2 = DiffToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set2.Diff2", 0, intIndex, m_structSettings_8.Curtain_Set2.Diff2))
                m_structSettings_8.Curtain_Set2.delay = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set2.Curtain_Set1.delay", 0, intIndex, m_structSettings_8.Curtain_Set2.delay)
                m_structSettings_8.Curtain_Set2.Oopen1 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set2.Oopen1", 0, intIndex, m_structSettings_8.Curtain_Set2.Oopen1)
                m_structSettings_8.Curtain_Set2.Oopen2 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set2.Oopen2", 0, intIndex, m_structSettings_8.Curtain_Set2.Oopen2)
                m_structSettings_8.Curtain_Set2.Step_Size = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set2.Step_Size", 0, intIndex, m_structSettings_8.Curtain_Set2.Step_Size)
                m_structSettings_8.Curtain_Set2.Wind_Dir1 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set2.Wind_Dir1", 0, intIndex, m_structSettings_8.Curtain_Set2.Wind_Dir1)
                m_structSettings_8.Curtain_Set2.Wind_Dir2 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set2.Wind_Dir2", 0, intIndex, m_structSettings_8.Curtain_Set2.Wind_Dir2)
                m_structSettings_8.Curtain_Set2.Wind_Speed = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set2.Wind_Speed", 0, intIndex, m_structSettings_8.Curtain_Set2.Wind_Speed)
                m_structSettings_8.Curtain_Set2.Max_Open_W_Speed1 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set2.Max_Open_W_Speed1", 0, intIndex, m_structSettings_8.Curtain_Set2.Max_Open_W_Speed1)
                m_structSettings_8.Curtain_Set2.Max_Open_W_Speed2 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set2.Max_Open_W_Speed2", 0, intIndex, m_structSettings_8.Curtain_Set2.Max_Open_W_Speed2)

                m_structSettings_8.Natural.DDay1 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Natural.DDay1", 0, intIndex, m_structSettings_8.Natural.DDay1)
                m_structSettings_8.Natural.DDay2 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Natural.DDay2", 0, intIndex, m_structSettings_8.Natural.DDay2)
                ' Natural ventilation mixes three formats. Times go through FromTimeToNum and
                ' inside and outside temperatures through TempToTransmit, while days, band and
                ' wind limits are stored as read.
                m_structSettings_8.Natural.TTime1 = FromTimeToNum(GetValueFromGridByName(dg_table, "m_structSettings_8.Natural.TTime1", 0, intIndex, m_structSettings_8.Natural.TTime1))
                ' These times share FromTimeToNum with the three user timers, so a change to that
                ' converter affects both groups.
                m_structSettings_8.Natural.TTime2 = FromTimeToNum(GetValueFromGridByName(dg_table, "m_structSettings_8.Natural.TTime2", 0, intIndex, m_structSettings_8.Natural.TTime2))
                m_structSettings_8.Natural.temp1 = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.Natural.temp1", 0, intIndex, m_structSettings_8.Natural.temp1))
                m_structSettings_8.Natural.temp2 = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.Natural.temp2", 0, intIndex, m_structSettings_8.Natural.temp2))
                ' Outside temperatures take the same TempToTransmit conversion as the inside pair
                ' above.
                m_structSettings_8.Natural.Out_Temp1 = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.Natural.Out_Temp1", 0, intIndex, m_structSettings_8.Natural.Out_Temp1))
                m_structSettings_8.Natural.Out_Temp2 = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.Natural.Out_Temp2", 0, intIndex, m_structSettings_8.Natural.Out_Temp2))
                m_structSettings_8.Natural.T_Band = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Natural.T_Band", 0, intIndex, m_structSettings_8.Natural.T_Band)
                m_structSettings_8.Natural.Wind1 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Natural.Wind1", 0, intIndex, m_structSettings_8.Natural.Wind1)
                m_structSettings_8.Natural.Wind2 = GetValueFromGridByName(dg_table, "m_structSettings_8.Curtain_Set1.Natural.Wind2", 0, intIndex, m_structSettings_8.Natural.Wind2)

                ' Each on/off fan block converts a switch-on and a switch-off temperature with
                ' TempToTransmit.
                m_structSettings_8.On_Off_Fan1.Temp_On = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.On_Off_Fan1.Temp_On", 0, intIndex, m_structSettings_8.On_Off_Fan1.Temp_On))
                ' On_Off_Fan1 to On_Off_Fan5 each convert their Temp_On and Temp_Off pair the same
                ' way. The blocks differ only in the fan number, which appears in both the field
                ' and the key.
                m_structSettings_8.On_Off_Fan1.Temp_Off = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.On_Off_Fan1.Temp_Off", 0, intIndex, m_structSettings_8.On_Off_Fan1.Temp_Off))

                m_structSettings_8.On_Off_Fan2.Temp_On = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.On_Off_Fan2.Temp_On", 0, intIndex, m_structSettings_8.On_Off_Fan2.Temp_On))
                m_structSettings_8.On_Off_Fan2.Temp_Off = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.On_Off_Fan2.Temp_Off", 0, intIndex, m_structSettings_8.On_Off_Fan2.Temp_Off))

                m_structSettings_8.On_Off_Fan3.Temp_On = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.On_Off_Fan3.Temp_On", 0, intIndex, m_structSettings_8.On_Off_Fan3.Temp_On))
                m_structSettings_8.On_Off_Fan3.Temp_Off = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.On_Off_Fan3.Temp_Off", 0, intIndex, m_structSettings_8.On_Off_Fan3.Temp_Off))

                m_structSettings_8.On_Off_Fan4.Temp_On = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.On_Off_Fan4.Temp_On", 0, intIndex, m_structSettings_8.On_Off_Fan4.Temp_On))
                m_structSettings_8.On_Off_Fan4.Temp_Off = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.On_Off_Fan4.Temp_Off", 0, intIndex, m_structSettings_8.On_Off_Fan4.Temp_Off))

                ' On_Off_Fan5 holds the last of the 120 assignments in this method. Only when this
                ' pair is stored without an exception has every field come from the grid.
                m_structSettings_8.On_Off_Fan5.Temp_On = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.On_Off_Fan5.Temp_On", 0, intIndex, m_structSettings_8.On_Off_Fan5.Temp_On))
                m_structSettings_8.On_Off_Fan5.Temp_Off = TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_8.On_Off_Fan5.Temp_Off", 0, intIndex, m_structSettings_8.On_Off_Fan5.Temp_Off))


            End With


        Catch ex As Exception
            ' The exception is logged with the controller and table command IDs and then passed
            ' on, so the caller can tell a full read from a partial one. m_structSettings_8 keeps
            ' whatever was assigned before the failure.
            WriteErrorToFile("", "", m_intControllerID, m_intTableCommandID, ex.ToString)
            ' A bare Throw rethrows the same exception object with its original stack trace,
            ' whereas Throw ex would reset the trace to this line.
            Throw
        End Try
    End Sub
#End Region


End Class
