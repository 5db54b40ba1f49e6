' Shows one controller settings record as an editable two-column grid and writes the edits back
' into the same record, for table version 5 only. CopyData moves the record between the byte
' buffer conv_buf and the shared struct m_structSettings_6. ConvertDataFromStructureToDataTable
' then builds rows from that struct according to the configured analog outputs, relays, triac
' flag, sensor-3 function and natural-ventilation flag, and records the header and one-decimal row
' indexes in shared lists. PrepareGridForDisplay formats the grid from those lists, so it has to
' follow the row build. UpdateStruct finds each value by the struct path stored in a hidden column
' and converts it back, after which CopyData in the other direction encodes the struct again.
' CopyData, ConvertDataFromStructureToDataTable, PrepareGridForDisplay, UpdateStruct and
' ValueValidation each check Table_Version = 5 and skip their work otherwise.
Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex

Partial Public Class ControlSettings_6C
    Inherits SolnoLio.cSmartTable

    ''' <summary>
    ''' In-memory copy of one settings record, filled and written back by CopyDataVer5. Some members
    ''' never get a grid row in this class: all of Curtain_Set2, User_Timer2, User_Timer3,
    ''' Curtain_Set1.Min_Vent_Pos8/9/11/12, Active_Fan, Wind_Dir and the Wind_Speed pair.
    ''' UpdateStructVer5 never assigns them, so they return to the controller exactly as they were
    ''' read.
    ''' </summary>
    Public Structure Settings_6_Struct
        ''' <summary>
        ''' Var_Fan1 takes the first eight record fields, min through Volt_Max in the order
        ''' CopyDataVer5 lists them. Its rows appear when analog output 1 is 2, or when it is 0 or 1
        ''' with a triac output. Its voltage rows appear only when analog output 1 is 2 and
        ''' m_boolIsTriac is False.
        ''' </summary>
        Dim Var_Fan1 As SM_VAR_FAN
        ''' <summary>
        ''' Var_Fan2 follows with the same eight fields. It gets grid rows, voltage rows included,
        ''' only when analog output 1 is 2 and the output is a triac.
        ''' </summary>
        Dim Var_Fan2 As SM_VAR_FAN
        ''' <summary>
        ''' VAR_HEAT1 holds eight record fields, starting with Sensor. Its rows exist only when
        ''' analog output 2 is 1, and its Sensor row also needs sensor 3 set to one of the two
        ''' room-temperature functions.
        ''' </summary>
        Dim VAR_HEAT1 As SM_VAR_HEAT
        ''' <summary>
        ''' Mv_Fan1 and Mv_Fan2 hold four fields each. Mv_Fan1 rows come from relay 1 set to 2, and
        ''' Mv_Fan2 rows from relay 2 set to 2.
        ''' </summary>
        Dim Mv_Fan1 As SM_MV_FAN
        Dim Mv_Fan2 As SM_MV_FAN
        ''' <summary>
        ''' Relay 4 set to 2 shows On_Off_Fan1 and On_Off_Fan2, and relay 3 set to 2 shows
        ''' On_Off_Fan3. Each holds only Temp_On and Temp_Off.
        ''' </summary>
        Dim On_Off_Fan1 As SM_ON_OFF_FAN
        Dim On_Off_Fan2 As SM_ON_OFF_FAN
        Dim On_Off_Fan3 As SM_ON_OFF_FAN
        ''' <summary>
        ''' COOLING has five record fields and is shown only when relay 3 is 1. Its two temperatures
        ''' go through TempToView, and the other three are shown raw.
        ''' </summary>
        Dim COOLING As SM_COOLING
        ''' <summary>
        ''' Room_Heat, shown when relay 2 is 1, has two temperature fields. Floor_Heat, shown when
        ''' relay 1 is 1, puts a Sensor byte before its two temperatures in the record.
        ''' </summary>
        Dim Room_Heat As SM_ROOM_HEAT
        Dim Floor_Heat As SM_FLOOR_HEAT
        ''' <summary>
        ''' Curtain_Set1 holds 24 record fields, and its rows come from relay 4 set to 1. Which
        ''' Min_Vent_Pos rows appear depends on the triac flag, analog output 1 and relays 1 to 3,
        ''' and its control rows also need m_byteAllowNatural = 1.
        ''' </summary>
        Dim Curtain_Set1 As SM_SET_Curtain
        ''' <summary>
        ''' Curtain_Set2 has the same 24-field sequence, directly after Curtain_Set1 in the record.
        ''' It therefore keeps its place in the byte layout even though nothing here displays it.
        ''' </summary>
        Dim Curtain_Set2 As SM_SET_Curtain
        ''' <summary>
        ''' Natural holds eleven fields. It is shown under its own header inside the relay 4 curtain
        ''' case, and only when m_byteAllowNatural is 1.
        ''' </summary>
        Dim Natural As SM_NATURAL_CON
        ''' <summary>
        ''' Inlet holds five fields that sit after Natural in the record. Its rows appear only when
        ''' analog output 1 is 1.
        ''' </summary>
        Dim Inlet As SM_INLET
        ''' <summary>
        ''' User_Timer1 is shown when relay 2 is 3. The three timers fill the last twelve fields of
        ''' the record, four fields each.
        ''' </summary>
        Dim User_Timer1 As SM_TIMER
        Dim User_Timer2 As SM_TIMER
        Dim User_Timer3 As SM_TIMER
    End Structure


    ''' <summary>
    ''' The grid is filled from this struct and edits are written back into it, so CopyData must
    ''' have read a version 5 record first for the grid to show controller values.
    ''' </summary>
    Dim m_structSettings_6 As New Settings_6_Struct
    Dim m_dgt As datagridTable

    Protected header_rows() As Byte
    ''' <summary>
    ''' Row indexes of section header rows, appended in row order by UpdateDataGridVer5 and applied
    ''' in DisplayDataGridVer5.
    ''' </summary>
    Protected header_rows_list As New List(Of Integer)
    ''' <summary>
    ''' Each entry is read as a combo_def; its grid_row, name and nof_combo_rows drive the combo
    ''' setup in DisplayDataGridVer5.
    ''' </summary>
    Protected combo_rows As New List(Of Object)
    ''' <summary>
    ''' Row indexes whose value cell gets the one-decimal format. They are stored as Object and
    ''' passed straight to CellFormat.
    ''' </summary>
    Protected Decimal_rows As New List(Of Object)

    ''' <summary>
    ''' Command ID 34 identifies this table and is also written with any error logged from
    ''' UpdateStructVer5.
    ''' </summary>
    Sub New()
        ' None of these base-class settings depend on Table_Version, so they hold for every table
        ' version this class meets.
        m_intTableCommandID = 34
        ' Column titles are switched off; section titles appear as header rows in the grid
        ' instead.
        _ShowColumnsHeader = False
        enable_send_to = True
        m_intRecordSize = 1
    End Sub

    ''' <summary>
    ''' Only table version 5 has a record layout. For any other version nothing is copied in either
    ''' direction, and the struct keeps its previous contents.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Table_Version is tested on each call. Decoding and encoding therefore both follow
        ' whatever version is current when CopyData runs.
        If Table_Version = 5 Then
            CopyDataVer5(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' Decodes or encodes the whole record in one pass. IsBigEndian goes unchanged to each of the
    ''' 124 calls, so one flag sets the byte order of every field. data_direction decides whether
    ''' the struct is the source or the target of each call.
    ''' </summary>
    Private Sub CopyDataVer5(ByVal data_direction As DataDirection)
        ' ptr starts at 1, so byte 0 of conv_buf is never read or written here and the first field
        ' sits at offset 1. This method never moves ptr itself. Each ElementConverter call takes
        ' it and the next call goes on from where the last one left it, so the order of the calls
        ' alone fixes the byte layout of the record.
        Dim ptr As Integer = 1

        ' The same list of calls serves both data directions, which keeps decoding and encoding
        ' symmetric. Inserting, removing or reordering any line shifts every later field in the
        ' controller record. The order here is not the declaration order of Settings_6_Struct; for
        ' example, Inlet follows Natural here. The struct layout is therefore not the record
        ' layout, and only this sequence defines it.
        ElementConverter(conv_buf, m_structSettings_6.Var_Fan1.min, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Var_Fan1.max, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Var_Fan1.MV_FromDay, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Var_Fan1.Diff, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Var_Fan1.Band_Width, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Var_Fan1.MV_Off, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Var_Fan1.Volt_Min, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Var_Fan1.Volt_Max, data_direction, ptr, IsBigEndian)
        ' Var_Fan2 repeats the Var_Fan1 sequence exactly. Both blocks serve the same SM_VAR_FAN
        ' layout, so they have to stay line for line alike.
        ElementConverter(conv_buf, m_structSettings_6.Var_Fan2.min, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Var_Fan2.max, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Var_Fan2.MV_FromDay, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Var_Fan2.Diff, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Var_Fan2.Band_Width, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Var_Fan2.MV_Off, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Var_Fan2.Volt_Min, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Var_Fan2.Volt_Max, data_direction, ptr, IsBigEndian)
        ' VAR_HEAT1 starts with Sensor. Instead of a single Diff it carries Diff_On and Diff_Off,
        ' and the grid shows both through DiffToView.
        ElementConverter(conv_buf, m_structSettings_6.VAR_HEAT1.Sensor, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.VAR_HEAT1.min, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.VAR_HEAT1.max, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.VAR_HEAT1.Diff_On, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.VAR_HEAT1.Diff_Off, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.VAR_HEAT1.Band_Width, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.VAR_HEAT1.Volt_Min, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.VAR_HEAT1.Volt_Max, data_direction, ptr, IsBigEndian)
        ' In the record, each Mv fan puts MV_FromDay and MV_Off before temp1 and temp2, the
        ' reverse of the grid order. The mismatch is harmless because grid rows are matched by
        ' key, not by position.
        ElementConverter(conv_buf, m_structSettings_6.Mv_Fan1.MV_FromDay, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Mv_Fan1.MV_Off, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Mv_Fan1.temp1, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Mv_Fan1.temp2, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Mv_Fan2.MV_FromDay, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Mv_Fan2.MV_Off, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Mv_Fan2.temp1, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Mv_Fan2.temp2, data_direction, ptr, IsBigEndian)
        ' The three on-off fans take two fields each, in fan number order, whichever relay shows
        ' each fan in the grid.
        ElementConverter(conv_buf, m_structSettings_6.On_Off_Fan1.Temp_On, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.On_Off_Fan1.Temp_Off, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.On_Off_Fan2.Temp_On, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.On_Off_Fan2.Temp_Off, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.On_Off_Fan3.Temp_On, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.On_Off_Fan3.Temp_Off, data_direction, ptr, IsBigEndian)
        ' COOLING stores To_Hum, On_Sec and Off_Sec ahead of its two temperatures, the opposite of
        ' the grid order.
        ElementConverter(conv_buf, m_structSettings_6.COOLING.To_Hum, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.COOLING.On_Sec, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.COOLING.Off_Sec, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.COOLING.Temp_On, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.COOLING.Temp_Off, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Room_Heat.Temp_On, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Room_Heat.Temp_Off, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Floor_Heat.Sensor, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Floor_Heat.Temp_On, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Floor_Heat.Temp_Off, data_direction, ptr, IsBigEndian)
        ' Curtain_Set1 starts here and ends with Wind_Speed. Its 24 calls run unbroken, and
        ' Curtain_Set2 repeats the same sequence immediately after them.
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.delay, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.Oopen1, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.Oopen2, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.Step_Size, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.Min_Vent_Pos1, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.Min_Vent_Pos2, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.Min_Vent_Pos3, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.Min_Vent_Pos4, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.Min_Vent_Pos5, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.Min_Vent_Pos6, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.Min_Vent_Pos7, data_direction, ptr, IsBigEndian)
        ' Min_Vent_Pos8 and Min_Vent_Pos9 keep their record slots even though no row edits them.
        ' Removing these lines would shift every field after them.
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.Min_Vent_Pos8, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.Min_Vent_Pos9, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.Min_Vent_Pos10, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.Min_Vent_Pos11, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.Min_Vent_Pos12, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.Active_Fan, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.Wind_Dir1, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.Wind_Dir2, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.Max_Open_W_Speed1, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.Max_Open_W_Speed2, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.Diff1, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.Diff2, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set1.Wind_Speed, data_direction, ptr, IsBigEndian)
        ' The 24 Curtain_Set2 calls have to mirror the Curtain_Set1 calls one for one, so that
        ' both curtain sets take the same span of the record.
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.delay, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.Oopen1, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.Oopen2, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.Step_Size, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.Min_Vent_Pos1, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.Min_Vent_Pos2, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.Min_Vent_Pos3, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.Min_Vent_Pos4, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.Min_Vent_Pos5, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.Min_Vent_Pos6, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.Min_Vent_Pos7, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.Min_Vent_Pos8, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.Min_Vent_Pos9, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.Min_Vent_Pos10, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.Min_Vent_Pos11, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.Min_Vent_Pos12, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.Active_Fan, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.Wind_Dir1, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.Wind_Dir2, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.Max_Open_W_Speed1, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.Max_Open_W_Speed2, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.Diff1, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.Diff2, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Curtain_Set2.Wind_Speed, data_direction, ptr, IsBigEndian)
        ' Natural's eleven fields follow the curtains. The grid shows TTime1 and TTime2 as times
        ' and its four temperatures through TempToView.
        ElementConverter(conv_buf, m_structSettings_6.Natural.DDay1, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Natural.DDay2, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Natural.TTime1, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Natural.TTime2, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Natural.T_Band, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Natural.temp1, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Natural.temp2, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Natural.Out_Temp1, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Natural.Out_Temp2, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Natural.Wind1, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Natural.Wind2, data_direction, ptr, IsBigEndian)
        ' Inlet comes after Natural in the record, although the struct declares it earlier and the
        ' grid shows it much sooner.
        ElementConverter(conv_buf, m_structSettings_6.Inlet.Min_Open, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Inlet.Max_Open, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Inlet.Fan2_Pos, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Inlet.Volt_Min, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.Inlet.Volt_Max, data_direction, ptr, IsBigEndian)
        ' The three timers close the record with four fields each. Only User_Timer1 can be edited
        ' in the grid.
        ElementConverter(conv_buf, m_structSettings_6.User_Timer1.TTime1, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.User_Timer1.TTime2, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.User_Timer1.Onn, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.User_Timer1.Off, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.User_Timer2.TTime1, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.User_Timer2.TTime2, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.User_Timer2.Onn, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.User_Timer2.Off, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.User_Timer3.TTime1, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.User_Timer3.TTime2, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.User_Timer3.Onn, data_direction, ptr, IsBigEndian)
        ElementConverter(conv_buf, m_structSettings_6.User_Timer3.Off, data_direction, ptr, IsBigEndian)
    End Sub

    ''' <summary>
    ''' Version 5 gets the full grid setup. Any other version reports success without changing the
    ''' display.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' Both branches end in True. DisplayDataGridVer5 returns only through its final Return
        ' True, so this override never reports False when it returns normally.
        If Table_Version = 5 Then
            Return DisplayDataGridVer5(dg_display)
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Grid layout for version 5: column 0 holds labels and column 1 holds values, while the key
    ''' and index columns are hidden. This pass uses header_rows_list, Decimal_rows and combo_rows,
    ''' so it has to run after UpdateDataGridVer5 has filled them.
    ''' </summary>
    Private Function DisplayDataGridVer5(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' Value columns end at index 1. If the grid has the five columns set by SetRowsAndColsNum,
        ' the loop below hides columns 2, 3 and 4.
        Dim start_value_col As Integer = 2
        Dim a As combo_def
        Dim i, j As Integer

        ' Labels are aligned left and values centred. Alignment is set per column, so the section
        ' titles in column 0 are also aligned left.
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        ' Column 0 carries only labels, including the section titles on header rows, so the user
        ' cannot edit it.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True


        ' Columns from start_value_col onwards hold the lookup key and the row index. They are
        ' hidden rather than removed, because UpdateStructVer5 still finds values through the key
        ' in column 2.
        For i = start_value_col To dg_display.TheDataGrid.Columns.Count - 1

            ' Hiding a column keeps its cell contents. That is how the key and the index in
            ' columns 2 and 3 survive the display setup.
            dg_display.TheDataGrid.Columns(i).Visible = False

        Next


        ' Value cells listed in combo_rows are turned into combo cells here, before the next loop
        ' fills their item lists.
        For i = 0 To combo_rows.Count - 1
            ' When combo_rows is empty, both combo loops run zero times and no value cell changes
            ' its type.
            a = combo_rows.Item(i)
            dg_display.CellPresentation(a.grid_row, 1) = New DataGridViewComboBoxCell()

        Next


        For i = 0 To combo_rows.Count - 1


            ' Each pass fetches the same combo_def again, because the first loop does not keep the
            ' entries it read.
            a = combo_rows.Item(i)
            ' The upper bound is inclusive, so nof_combo_rows = 3 adds four items, looked up as
            ' name & "0" through name & "3".
            For j = 0 To a.nof_combo_rows

                dg_display.ComboCellList(a.grid_row, 1) = Language.Item(a.name & j)


            Next

        Next


        ' Header rows are marked after the combo setup and before the decimal formatting. Each
        ' entry is a row index recorded by UpdateDataGridVer5, for example 0 and 7 in its
        ' analog-output worked example.
        For i = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list.Item(i), 0)

        Next


        For i = 0 To Decimal_rows.Count - 1
            ' One decimal place: a stored 3 shows as "3.0". The entries are row indexes, so they
            ' are only valid for the rows built by the most recent UpdateDataGridVer5 call.
            dg_display.CellFormat(Decimal_rows.Item(i), 1) = "{0:0.0}"

        Next

        Return True


    End Function


    ''' <summary>
    ''' Five columns in the table (label, value, key, index and one more), of which only the first
    ''' two are displayed.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        ' Column 1 is the last column displayed. DisplayDataGridVer5 also hides every column from
        ' index 2 explicitly.
        m_intNumberOFColumnsToDisplay = 2

    End Sub

    ''' <summary>
    ''' Only version 5 builds rows. For any other version dg_table gets no rows and
    ''' m_intTableTotalRows is left as it was.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 5 Then

            ' A rebuild also refills header_rows_list and Decimal_rows. PrepareGridForDisplay has
            ' to run again afterwards for the new indexes to take effect.
            UpdateDataGridVer5(dg_table)

        Else

        End If
    End Sub

    ''' <summary>
    ''' Builds the version 5 rows. Every data row follows the same pattern: column 0 holds the
    ''' localized label, column 1 the value converted for display, column 2 the struct path as text
    ''' (the lookup key for UpdateStructVer5), and column 3 the row's own index. The code relies on
    ''' increase handing back the current count and then advancing it. The final
    ''' increase(record_counter) in column 3 therefore stores this row's index and moves to the next
    ''' row, so each AddRow must stay paired with exactly one such call. Which rows exist, and so
    ''' every row index, depends on m_int16Analogoutput1, m_int16Analogoutput2, the four
    ''' m_byteSmartRelay values, m_boolIsTriac, m_enumSmartTemp3Function and m_byteAllowNatural.
    ''' </summary>
    Private Sub UpdateDataGridVer5(ByRef dg_table As DalnoMex.datagridTable)
        ' record_counter is both the index of the row being filled and the number of rows finished
        ' so far. It moves only through increase.
        Dim record_counter As Integer = 0
        Dim header_count As Integer = 0
        Dim col_count As Integer = 0
        ' total_headers and total_decimal_rows track the lengths of their lists and serve as
        ' Insert positions, so each Insert lands at the end of its list.
        Dim total_headers As Integer = 0
        Dim total_decimal_rows As Integer = 0

        ' Clearing first keeps row indexes from an earlier build out of the lists; otherwise they
        ' would mark the wrong rows as headers or one-decimal cells.
        header_rows_list.Clear()
        Decimal_rows.Clear()

        With dg_table
            ' Worked example with m_int16Analogoutput1 = 2 and m_boolIsTriac True: header at row
            ' 0, Var_Fan1 rows 1 to 6, header at row 7, Var_Fan2 rows 8 to 15. record_counter
            ' leaves this block at 16, header_rows_list holds 0 and 7, and Decimal_rows holds 1,
            ' 2, 8, 9, 14 and 15. With m_boolIsTriac False, the result is a header at 0, rows 1 to
            ' 8, record_counter 9, and decimal rows 1, 2, 7 and 8.
            Select Case m_int16Analogoutput1

                ' -1 and any value not listed below add no rows for analog output 1.
                Case -1

                ' With m_boolIsTriac True, Case 0 yields a header at row 0 and Var_Fan1 rows 1 to
                ' 6. It leaves record_counter at 7, with Decimal_rows holding 1 and 2.
                Case 0

                    ' Output 1 set to 0 adds the Var_Fan1 section only when m_boolIsTriac is True.
                    If m_boolIsTriac Then

                        dg_table.AddRow()
                        ' A header row gets only a label. It has no value, key or index, and its
                        ' position is recorded before increase moves record_counter past it.
                        ' Inserting at total_headers always appends, so header_rows_list stays in
                        ' row order.
                        header_rows_list.Insert(increase(total_headers), record_counter)
                        ' For the first header, increase(record_counter) returns 0 and leaves
                        ' record_counter at 1, so the next row's fields are written to row 1.
                        .Item(increase(record_counter), 0) = Language.Item("SM_Setting0")

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting2")
                        ' Diff is shown through DiffToView and read back through DiffToTransmit.
                        ' Band_Width in the next row goes through no conversion in either
                        ' direction. A row that gains or loses a conversion here needs the
                        ' matching change in UpdateStructVer5, or the value is scaled on one side
                        ' only.
                        .Item(record_counter, 1) = DiffToView(m_structSettings_6.Var_Fan1.Diff)
                        .Item(record_counter, 2) = "m_structSettings_6.Var_Fan1.Diff"
                        ' The row is recorded as decimal before column 3 advances the counter, so
                        ' the stored index is this row's own index.
                        Decimal_rows.Insert(increase(total_decimal_rows), record_counter)
                        .Item(record_counter, 3) = increase(record_counter)


                        ' Band_Width is flagged as one-decimal even though it skips DiffToView.
                        ' The display format and the value conversion are chosen independently for
                        ' each row.
                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting3")
                        .Item(record_counter, 1) = m_structSettings_6.Var_Fan1.Band_Width
                        .Item(record_counter, 2) = "m_structSettings_6.Var_Fan1.Band_Width"
                        Decimal_rows.Insert(increase(total_decimal_rows), record_counter)
                        .Item(record_counter, 3) = increase(record_counter)

                        ' MV_Off goes through DiffToView like Diff, but it is not added to
                        ' Decimal_rows, so it keeps the grid's default format.
                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting4")
                        .Item(record_counter, 1) = DiffToView(m_structSettings_6.Var_Fan1.MV_Off)
                        .Item(record_counter, 2) = "m_structSettings_6.Var_Fan1.MV_Off"
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting5")
                        ' min, max and MV_FromDay are shown without conversion and read back as
                        ' Short.
                        .Item(record_counter, 1) = m_structSettings_6.Var_Fan1.min
                        .Item(record_counter, 2) = "m_structSettings_6.Var_Fan1.min"
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting6")
                        .Item(record_counter, 1) = m_structSettings_6.Var_Fan1.max
                        .Item(record_counter, 2) = "m_structSettings_6.Var_Fan1.max"
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting77")
                        .Item(record_counter, 1) = m_structSettings_6.Var_Fan1.MV_FromDay
                        .Item(record_counter, 2) = "m_structSettings_6.Var_Fan1.MV_FromDay"
                        .Item(record_counter, 3) = increase(record_counter)

                        If Not m_boolIsTriac Then

                            dg_table.AddRow()
                            .Item(record_counter, 0) = Language.Item("SM_Setting78")
                            .Item(record_counter, 1) = m_structSettings_6.Var_Fan1.Volt_Min
                            .Item(record_counter, 2) = "m_structSettings_6.Var_Fan1.Volt_Min"
                            Decimal_rows.Insert(increase(total_decimal_rows), record_counter)
                            .Item(record_counter, 3) = increase(record_counter)

                            dg_table.AddRow()
                            .Item(record_counter, 0) = Language.Item("SM_Setting79")
                            .Item(record_counter, 1) = m_structSettings_6.Var_Fan1.Volt_Max
                            .Item(record_counter, 2) = "m_structSettings_6.Var_Fan1.Volt_Max"
                            Decimal_rows.Insert(increase(total_decimal_rows), record_counter)
                            .Item(record_counter, 3) = increase(record_counter)

                        End If

                    End If


                ' Output 1 set to 1 adds the Var_Fan1 section only for a triac output, but always
                ' adds the inlet section after it.
                Case 1
                    ' With a triac, Case 1 gives header 0, Var_Fan1 rows 1 to 6, the inlet header
                    ' at 7 and inlet rows 8 to 12. It ends with record_counter 13, headers 0 and 7
                    ' and decimal rows 1 and 2. Without a triac, the inlet header is row 0, its
                    ' rows are 1 to 5, and record_counter ends at 6 with no decimal rows.
                    If m_boolIsTriac Then


                        dg_table.AddRow()
                        header_rows_list.Insert(increase(total_headers), record_counter)
                        .Item(increase(record_counter), 0) = Language.Item("SM_Setting0")

                        ' In this case the triac Var_Fan1 section has six rows and no voltage
                        ' rows, unlike the non-triac section built in Case 2.
                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting2")
                        .Item(record_counter, 1) = DiffToView(m_structSettings_6.Var_Fan1.Diff)
                        .Item(record_counter, 2) = "m_structSettings_6.Var_Fan1.Diff"
                        Decimal_rows.Insert(increase(total_decimal_rows), record_counter)
                        .Item(record_counter, 3) = increase(record_counter)


                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting3")
                        .Item(record_counter, 1) = m_structSettings_6.Var_Fan1.Band_Width
                        .Item(record_counter, 2) = "m_structSettings_6.Var_Fan1.Band_Width"
                        Decimal_rows.Insert(increase(total_decimal_rows), record_counter)
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting4")
                        .Item(record_counter, 1) = DiffToView(m_structSettings_6.Var_Fan1.MV_Off)
                        .Item(record_counter, 2) = "m_structSettings_6.Var_Fan1.MV_Off"
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting5")
                        .Item(record_counter, 1) = m_structSettings_6.Var_Fan1.min
                        .Item(record_counter, 2) = "m_structSettings_6.Var_Fan1.min"
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting6")
                        .Item(record_counter, 1) = m_structSettings_6.Var_Fan1.max
                        .Item(record_counter, 2) = "m_structSettings_6.Var_Fan1.max"
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting77")
                        .Item(record_counter, 1) = m_structSettings_6.Var_Fan1.MV_FromDay
                        .Item(record_counter, 2) = "m_structSettings_6.Var_Fan1.MV_FromDay"
                        .Item(record_counter, 3) = increase(record_counter)
                    End If


                    ' Unlike the fan voltage rows, the inlet voltage rows are not added to
                    ' Decimal_rows, so they take the grid's default format.
                    dg_table.AddRow()
                    ' The inlet header is added whether or not the Var_Fan1 rows were, so its
                    ' index is 7 or 0 depending on m_boolIsTriac.
                    header_rows_list.Insert(increase(total_headers), record_counter)
                    .Item(increase(record_counter), 0) = Language.Item("SM_Setting7")

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting8")
                    .Item(record_counter, 1) = m_structSettings_6.Inlet.Min_Open
                    .Item(record_counter, 2) = "m_structSettings_6.Inlet.Min_Open"
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting9")
                    .Item(record_counter, 1) = m_structSettings_6.Inlet.Max_Open
                    .Item(record_counter, 2) = "m_structSettings_6.Inlet.Max_Open"
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting10")
                    .Item(record_counter, 1) = m_structSettings_6.Inlet.Fan2_Pos
                    .Item(record_counter, 2) = "m_structSettings_6.Inlet.Fan2_Pos"
                    .Item(record_counter, 3) = increase(record_counter)

                    ' The inlet voltage rows reuse the labels SM_Setting78 and SM_Setting79 from
                    ' the fan sections. Only their keys in column 2 tell them apart.
                    dg_table.AddRow()

                    .Item(record_counter, 0) = Language.Item("SM_Setting78")
                    .Item(record_counter, 1) = m_structSettings_6.Inlet.Volt_Min
                    .Item(record_counter, 2) = "m_structSettings_6.Inlet.Volt_Min"
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()

                    .Item(record_counter, 0) = Language.Item("SM_Setting79")
                    .Item(record_counter, 1) = m_structSettings_6.Inlet.Volt_Max
                    .Item(record_counter, 2) = "m_structSettings_6.Inlet.Volt_Max"
                    .Item(record_counter, 3) = increase(record_counter)


                Case 2


                    dg_table.AddRow()
                    header_rows_list.Insert(increase(total_headers), record_counter)
                    .Item(increase(record_counter), 0) = Language.Item("SM_Setting0")

                    ' Case 2 builds these six Var_Fan1 rows without a triac test, so they are
                    ' present for both output types.
                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting2")
                    .Item(record_counter, 1) = DiffToView(m_structSettings_6.Var_Fan1.Diff)
                    .Item(record_counter, 2) = "m_structSettings_6.Var_Fan1.Diff"
                    Decimal_rows.Insert(increase(total_decimal_rows), record_counter)
                    .Item(record_counter, 3) = increase(record_counter)


                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting3")
                    .Item(record_counter, 1) = m_structSettings_6.Var_Fan1.Band_Width
                    .Item(record_counter, 2) = "m_structSettings_6.Var_Fan1.Band_Width"
                    Decimal_rows.Insert(increase(total_decimal_rows), record_counter)
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting4")
                    .Item(record_counter, 1) = DiffToView(m_structSettings_6.Var_Fan1.MV_Off)
                    .Item(record_counter, 2) = "m_structSettings_6.Var_Fan1.MV_Off"
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting5")
                    .Item(record_counter, 1) = m_structSettings_6.Var_Fan1.min
                    .Item(record_counter, 2) = "m_structSettings_6.Var_Fan1.min"
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting6")
                    .Item(record_counter, 1) = m_structSettings_6.Var_Fan1.max
                    .Item(record_counter, 2) = "m_structSettings_6.Var_Fan1.max"
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting77")
                    .Item(record_counter, 1) = m_structSettings_6.Var_Fan1.MV_FromDay
                    .Item(record_counter, 2) = "m_structSettings_6.Var_Fan1.MV_FromDay"
                    .Item(record_counter, 3) = increase(record_counter)

                    ' A non-triac output gets the two voltage limits of Var_Fan1 here. A triac
                    ' output instead gets a complete Var_Fan2 section below, with its own voltage
                    ' rows.
                    If Not m_boolIsTriac Then

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting78")
                        .Item(record_counter, 1) = m_structSettings_6.Var_Fan1.Volt_Min
                        .Item(record_counter, 2) = "m_structSettings_6.Var_Fan1.Volt_Min"
                        Decimal_rows.Insert(increase(total_decimal_rows), record_counter)
                        .Item(record_counter, 3) = increase(record_counter)
                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting79")
                        .Item(record_counter, 1) = m_structSettings_6.Var_Fan1.Volt_Max
                        .Item(record_counter, 2) = "m_structSettings_6.Var_Fan1.Volt_Max"
                        Decimal_rows.Insert(increase(total_decimal_rows), record_counter)
                        .Item(record_counter, 3) = increase(record_counter)

                    End If

                    ' The Var_Fan2 section starts its own header, so header_rows_list grows to two
                    ' entries for this case.
                    If m_boolIsTriac Then
                        ' The Var_Fan2 section has its own header key, SM_Setting1, but the same
                        ' row labels as Var_Fan1. Its eight rows include both voltage limits, so
                        ' this branch adds nine rows in all.
                        dg_table.AddRow()
                        header_rows_list.Insert(increase(total_headers), record_counter)
                        .Item(increase(record_counter), 0) = Language.Item("SM_Setting1")

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting2")
                        .Item(record_counter, 1) = DiffToView(m_structSettings_6.Var_Fan2.Diff)
                        .Item(record_counter, 2) = "m_structSettings_6.Var_Fan2.Diff"
                        Decimal_rows.Insert(increase(total_decimal_rows), record_counter)
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting3")
                        .Item(record_counter, 1) = m_structSettings_6.Var_Fan2.Band_Width
                        .Item(record_counter, 2) = "m_structSettings_6.Var_Fan2.Band_Width"
                        Decimal_rows.Insert(increase(total_decimal_rows), record_counter)
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting4")
                        .Item(record_counter, 1) = DiffToView(m_structSettings_6.Var_Fan2.MV_Off)
                        .Item(record_counter, 2) = "m_structSettings_6.Var_Fan2.MV_Off"
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting5")
                        .Item(record_counter, 1) = m_structSettings_6.Var_Fan2.min
                        .Item(record_counter, 2) = "m_structSettings_6.Var_Fan2.min"
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting6")
                        .Item(record_counter, 1) = m_structSettings_6.Var_Fan2.max
                        .Item(record_counter, 2) = "m_structSettings_6.Var_Fan2.max"
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting77")
                        .Item(record_counter, 1) = m_structSettings_6.Var_Fan2.MV_FromDay
                        .Item(record_counter, 2) = "m_structSettings_6.Var_Fan2.MV_FromDay"
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting78")
                        .Item(record_counter, 1) = m_structSettings_6.Var_Fan2.Volt_Min
                        .Item(record_counter, 2) = "m_structSettings_6.Var_Fan2.Volt_Min"
                        Decimal_rows.Insert(increase(total_decimal_rows), record_counter)
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting79")
                        .Item(record_counter, 1) = m_structSettings_6.Var_Fan2.Volt_Max
                        .Item(record_counter, 2) = "m_structSettings_6.Var_Fan2.Volt_Max"
                        Decimal_rows.Insert(increase(total_decimal_rows), record_counter)
                        .Item(record_counter, 3) = increase(record_counter)

                    End If
            End Select

            ' Only value 1 of analog output 2 adds rows, namely the VAR_HEAT1 section. Every other
            ' value adds nothing.
            Select Case m_int16Analogoutput2


                ' Continuing the triac Case 2 example, this header is row 16, followed by Diff_On
                ' 17, Diff_Off 18, Band_Width 19, min 20 and max 21. With a sensor row at 22, the
                ' voltage rows are 23 and 24 and record_counter ends at 25. Without it they are 22
                ' and 23, and record_counter ends at 24.
                Case 1

                    dg_table.AddRow()
                    header_rows_list.Insert(increase(total_headers), record_counter)
                    .Item(increase(record_counter), 0) = Language.Item("SM_Setting11")

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting12")
                    ' Diff_On and Diff_Off pass through DiffToView but, unlike the Var_Fan Diff
                    ' rows, they are not flagged as one-decimal.
                    .Item(record_counter, 1) = DiffToView(m_structSettings_6.VAR_HEAT1.Diff_On)
                    .Item(record_counter, 2) = "m_structSettings_6.VAR_HEAT1.Diff_On"
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting13")
                    .Item(record_counter, 1) = DiffToView(m_structSettings_6.VAR_HEAT1.Diff_Off)
                    .Item(record_counter, 2) = "m_structSettings_6.VAR_HEAT1.Diff_Off"
                    .Item(record_counter, 3) = increase(record_counter)

                    ' Apart from the two voltage limits, Band_Width is the only one-decimal row in
                    ' this section.
                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting14")
                    .Item(record_counter, 1) = m_structSettings_6.VAR_HEAT1.Band_Width
                    .Item(record_counter, 2) = "m_structSettings_6.VAR_HEAT1.Band_Width"
                    Decimal_rows.Insert(increase(total_decimal_rows), record_counter)
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting15")
                    .Item(record_counter, 1) = m_structSettings_6.VAR_HEAT1.min
                    .Item(record_counter, 2) = "m_structSettings_6.VAR_HEAT1.min"
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting16")
                    .Item(record_counter, 1) = m_structSettings_6.VAR_HEAT1.max
                    .Item(record_counter, 2) = "m_structSettings_6.VAR_HEAT1.max"
                    .Item(record_counter, 3) = increase(record_counter)

                    ' The Sensor row appears only for these two sensor-3 functions. Both labels
                    ' edit the same VAR_HEAT1.Sensor member, and for any other function the member
                    ' keeps the value read from the controller.
                    Select Case m_enumSmartTemp3Function

                        ' Both cases add the same member under different labels, SM_Setting80 and
                        ' SM_Setting17. Any other function skips the row, which moves the two
                        ' voltage rows up by one.
                        Case TemperatureSensor3Function.room_temp_lower_lower

                            dg_table.AddRow()
                            .Item(record_counter, 0) = Language.Item("SM_Setting80")
                            .Item(record_counter, 1) = m_structSettings_6.VAR_HEAT1.Sensor
                            .Item(record_counter, 2) = "m_structSettings_6.VAR_HEAT1.Sensor"
                            .Item(record_counter, 3) = increase(record_counter)

                        Case TemperatureSensor3Function.room_temp_upper_lower

                            dg_table.AddRow()
                            .Item(record_counter, 0) = Language.Item("SM_Setting17")
                            .Item(record_counter, 1) = m_structSettings_6.VAR_HEAT1.Sensor
                            .Item(record_counter, 2) = "m_structSettings_6.VAR_HEAT1.Sensor"
                            .Item(record_counter, 3) = increase(record_counter)

                    End Select


                    ' The voltage rows follow the optional Sensor row, so their indexes also
                    ' depend on m_enumSmartTemp3Function.
                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting78")
                    .Item(record_counter, 1) = m_structSettings_6.VAR_HEAT1.Volt_Min
                    .Item(record_counter, 2) = "m_structSettings_6.VAR_HEAT1.Volt_Min"
                    Decimal_rows.Insert(increase(total_decimal_rows), record_counter)
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting79")
                    .Item(record_counter, 1) = m_structSettings_6.VAR_HEAT1.Volt_Max
                    .Item(record_counter, 2) = "m_structSettings_6.VAR_HEAT1.Volt_Max"
                    Decimal_rows.Insert(increase(total_decimal_rows), record_counter)
                    .Item(record_counter, 3) = increase(record_counter)


            End Select

            ' Relay 1 set to 1 adds floor heating and set to 2 adds Mv_Fan1. Value 2 also brings
            ' in the Min_Vent_Pos6 row inside the curtain section further down.
            Select Case m_byteSmartRelay1

                ' Floor heating adds a header and two temperature rows. The two room-temperature
                ' functions add a Sensor row as well, so the section has three or four rows.
                Case 1
                    dg_table.AddRow()
                    header_rows_list.Insert(increase(total_headers), record_counter)
                    .Item(increase(record_counter), 0) = Language.Item("SM_Setting18")

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting19")
                    ' Temperatures are displayed through TempToView and must be read back through
                    ' TempToTransmit.
                    .Item(record_counter, 1) = TempToView(m_structSettings_6.Floor_Heat.Temp_On)
                    .Item(record_counter, 2) = "m_structSettings_6.Floor_Heat.Temp_On"
                    .Item(record_counter, 3) = increase(record_counter)
                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting20")
                    .Item(record_counter, 1) = TempToView(m_structSettings_6.Floor_Heat.Temp_Off)
                    .Item(record_counter, 2) = "m_structSettings_6.Floor_Heat.Temp_Off"
                    .Item(record_counter, 3) = increase(record_counter)
                    ' Same sensor rule as for VAR_HEAT1: the row exists only for the two
                    ' room-temperature functions and writes Floor_Heat.Sensor.
                    Select Case m_enumSmartTemp3Function

                        ' The labels here are SM_Setting80 and SM_Setting21. For the upper-lower
                        ' function, the second label differs from the one VAR_HEAT1 uses.
                        Case TemperatureSensor3Function.room_temp_lower_lower

                            dg_table.AddRow()
                            .Item(record_counter, 0) = Language.Item("SM_Setting80")
                            .Item(record_counter, 1) = m_structSettings_6.Floor_Heat.Sensor
                            .Item(record_counter, 2) = "m_structSettings_6.Floor_Heat.Sensor"
                            .Item(record_counter, 3) = increase(record_counter)

                        Case TemperatureSensor3Function.room_temp_upper_lower

                            dg_table.AddRow()

                            .Item(record_counter, 0) = Language.Item("SM_Setting21")
                            .Item(record_counter, 1) = m_structSettings_6.Floor_Heat.Sensor
                            .Item(record_counter, 2) = "m_structSettings_6.Floor_Heat.Sensor"
                            .Item(record_counter, 3) = increase(record_counter)
                    End Select


                ' Mv_Fan1 always adds five rows, a header and four values, and none of them is
                ' one-decimal.
                Case 2

                    dg_table.AddRow()
                    header_rows_list.Insert(increase(total_headers), record_counter)
                    .Item(increase(record_counter), 0) = Language.Item("SM_Setting22")

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting24")
                    ' temp1 and temp2 use TempToView, and MV_Off uses DiffToView. UpdateStructVer5
                    ' undoes them with TempToTransmit and DiffToTransmit respectively.
                    .Item(record_counter, 1) = TempToView(m_structSettings_6.Mv_Fan1.temp1)
                    .Item(record_counter, 2) = "m_structSettings_6.Mv_Fan1.temp1"
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting25")
                    .Item(record_counter, 1) = TempToView(m_structSettings_6.Mv_Fan1.temp2)
                    .Item(record_counter, 2) = "m_structSettings_6.Mv_Fan1.temp2"
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting26")
                    .Item(record_counter, 1) = DiffToView(m_structSettings_6.Mv_Fan1.MV_Off)
                    .Item(record_counter, 2) = "m_structSettings_6.Mv_Fan1.MV_Off"
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()
                    ' SM_Setting77 labels MV_FromDay in all four fan sections, so two rows with
                    ' the same label can appear together, for example Var_Fan1 and Mv_Fan1. Only
                    ' the column 2 key tells them apart.
                    .Item(record_counter, 0) = Language.Item("SM_Setting77")
                    .Item(record_counter, 1) = m_structSettings_6.Mv_Fan1.MV_FromDay
                    .Item(record_counter, 2) = "m_structSettings_6.Mv_Fan1.MV_FromDay"
                    .Item(record_counter, 3) = increase(record_counter)

            End Select


            ' Relay 2 set to 1 adds room heating, 2 adds Mv_Fan2 and 3 adds User_Timer1. Value 2
            ' also adds the Min_Vent_Pos7 row in the curtain section.
            Select Case m_byteSmartRelay2

                ' Relay 2 adds three rows for room heating, five for Mv_Fan2 or five for
                ' User_Timer1. Any other value adds none.
                Case 1


                    dg_table.AddRow()
                    header_rows_list.Insert(increase(total_headers), record_counter)
                    .Item(increase(record_counter), 0) = Language.Item("SM_Setting34")


                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting35")
                    .Item(record_counter, 1) = TempToView(m_structSettings_6.Room_Heat.Temp_On)
                    .Item(record_counter, 2) = "m_structSettings_6.Room_Heat.Temp_On"
                    .Item(record_counter, 3) = increase(record_counter)


                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting36")
                    .Item(record_counter, 1) = TempToView(m_structSettings_6.Room_Heat.Temp_Off)
                    .Item(record_counter, 2) = "m_structSettings_6.Room_Heat.Temp_Off"
                    .Item(record_counter, 3) = increase(record_counter)


                ' Mv_Fan2 has its own header, SM_Setting23, but reuses the Mv_Fan1 row labels
                ' SM_Setting24 to SM_Setting26 and SM_Setting77.
                Case 2

                    dg_table.AddRow()
                    header_rows_list.Insert(increase(total_headers), record_counter)
                    .Item(increase(record_counter), 0) = Language.Item("SM_Setting23")

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting24")
                    .Item(record_counter, 1) = TempToView(m_structSettings_6.Mv_Fan2.temp1)
                    .Item(record_counter, 2) = "m_structSettings_6.Mv_Fan2.temp1"
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting25")
                    .Item(record_counter, 1) = TempToView(m_structSettings_6.Mv_Fan2.temp2)
                    .Item(record_counter, 2) = "m_structSettings_6.Mv_Fan2.temp2"
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting26")
                    .Item(record_counter, 1) = DiffToView(m_structSettings_6.Mv_Fan2.MV_Off)
                    .Item(record_counter, 2) = "m_structSettings_6.Mv_Fan2.MV_Off"
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting77")
                    .Item(record_counter, 1) = m_structSettings_6.Mv_Fan2.MV_FromDay
                    .Item(record_counter, 2) = "m_structSettings_6.Mv_Fan2.MV_FromDay"
                    .Item(record_counter, 3) = increase(record_counter)

                Case 3

                    dg_table.AddRow()
                    header_rows_list.Insert(increase(total_headers), record_counter)
                    .Item(increase(record_counter), 0) = Language.Item("SM_Setting37")

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting40")
                    ' Times are shown as text through FromNumToTime. UpdateStructVer5 reads them
                    ' back as String and passes them to FromTimeToNum, so the two formats must
                    ' agree.
                    .Item(record_counter, 1) = FromNumToTime(m_structSettings_6.User_Timer1.TTime1)
                    .Item(record_counter, 2) = "m_structSettings_6.User_Timer1.TTime1"
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting41")
                    .Item(record_counter, 1) = FromNumToTime(m_structSettings_6.User_Timer1.TTime2)
                    .Item(record_counter, 2) = "m_structSettings_6.User_Timer1.TTime2"
                    .Item(record_counter, 3) = increase(record_counter)

                    ' Onn and Off are shown raw and read back as Short, unlike the two times above
                    ' them.
                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting42")
                    .Item(record_counter, 1) = m_structSettings_6.User_Timer1.Onn
                    .Item(record_counter, 2) = "m_structSettings_6.User_Timer1.Onn"
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting43")
                    .Item(record_counter, 1) = m_structSettings_6.User_Timer1.Off
                    .Item(record_counter, 2) = "m_structSettings_6.User_Timer1.Off"
                    .Item(record_counter, 3) = increase(record_counter)

            End Select
            ' Relay 3 set to 1 adds cooling and set to 2 adds On_Off_Fan3. Value 2 also adds the
            ' Min_Vent_Pos10 row in the curtain section.
            Select Case m_byteSmartRelay3

                ' Relay 3 set to 1 adds six rows, a header and five cooling values. Set to 2 it
                ' adds three rows, and any other value adds none.
                Case 1

                    dg_table.AddRow()
                    header_rows_list.Insert(increase(total_headers), record_counter)
                    .Item(increase(record_counter), 0) = Language.Item("SM_Setting59")

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting60")
                    .Item(record_counter, 1) = TempToView(m_structSettings_6.COOLING.Temp_On)
                    .Item(record_counter, 2) = "m_structSettings_6.COOLING.Temp_On"
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting61")
                    .Item(record_counter, 1) = TempToView(m_structSettings_6.COOLING.Temp_Off)
                    .Item(record_counter, 2) = "m_structSettings_6.COOLING.Temp_Off"
                    .Item(record_counter, 3) = increase(record_counter)

                    ' To_Hum, On_Sec and Off_Sec are shown without conversion, while the two
                    ' temperatures above them use TempToView.
                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting62")
                    .Item(record_counter, 1) = m_structSettings_6.COOLING.To_Hum
                    .Item(record_counter, 2) = "m_structSettings_6.COOLING.To_Hum"
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting63")
                    .Item(record_counter, 1) = m_structSettings_6.COOLING.On_Sec
                    .Item(record_counter, 2) = "m_structSettings_6.COOLING.On_Sec"
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting64")
                    .Item(record_counter, 1) = m_structSettings_6.COOLING.Off_Sec
                    .Item(record_counter, 2) = "m_structSettings_6.COOLING.Off_Sec"
                    .Item(record_counter, 3) = increase(record_counter)

                ' On_Off_Fan3 uses the labels SM_Setting32 and SM_Setting33, which On_Off_Fan1 and
                ' On_Off_Fan2 also use in case 2 of relay 4.
                Case 2

                    dg_table.AddRow()
                    header_rows_list.Insert(increase(total_headers), record_counter)
                    .Item(increase(record_counter), 0) = Language.Item("SM_Setting29")

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting32")
                    .Item(record_counter, 1) = TempToView(m_structSettings_6.On_Off_Fan3.Temp_On)
                    .Item(record_counter, 2) = "m_structSettings_6.On_Off_Fan3.Temp_On"
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting33")
                    .Item(record_counter, 1) = TempToView(m_structSettings_6.On_Off_Fan3.Temp_Off)
                    .Item(record_counter, 2) = "m_structSettings_6.On_Off_Fan3.Temp_Off"
                    .Item(record_counter, 3) = increase(record_counter)

            End Select

            ' Relay 4 set to 1 adds the curtain section, plus the natural-ventilation section when
            ' allowed. Value 2 adds On_Off_Fan1 and On_Off_Fan2 under separate headers.
            Select Case m_byteSmartRelay4

                ' Worked count: the header and Pos1 give 2 rows. A triac with analog output 1 at 2
                ' adds Pos2 to Pos5 (4), and relays 1, 2 and 3 all at 2 add Pos6, Pos7 and Pos10
                ' (3). m_byteAllowNatural = 1 then adds 11 curtain rows, a Natural header and 11
                ' Natural rows (23), so the section spans 32 rows.
                Case 1

                    dg_table.AddRow()
                    header_rows_list.Insert(increase(total_headers), record_counter)
                    .Item(increase(record_counter), 0) = Language.Item("SM_Setting44")

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting46")
                    .Item(record_counter, 1) = m_structSettings_6.Curtain_Set1.Min_Vent_Pos1
                    .Item(record_counter, 2) = "m_structSettings_6.Curtain_Set1.Min_Vent_Pos1"
                    .Item(record_counter, 3) = increase(record_counter)
                    ' Min_Vent_Pos1 is always shown. A triac output adds Pos2 and Pos3, and Pos4
                    ' and Pos5 appear in both branches only when analog output 1 is set to 2.
                    If m_boolIsTriac = False Then

                        ' The non-triac branch never shows Pos2 or Pos3. A non-triac output with
                        ' analog output 1 not at 2 therefore shows only Pos1 at this point.
                        If m_int16Analogoutput1 = 2 Then
                            dg_table.AddRow()
                            .Item(record_counter, 0) = Language.Item("SM_Setting83")
                            .Item(record_counter, 1) = m_structSettings_6.Curtain_Set1.Min_Vent_Pos4
                            .Item(record_counter, 2) = "m_structSettings_6.Curtain_Set1.Min_Vent_Pos4"
                            .Item(record_counter, 3) = increase(record_counter)

                            dg_table.AddRow()
                            .Item(record_counter, 0) = Language.Item("SM_Setting84")
                            .Item(record_counter, 1) = m_structSettings_6.Curtain_Set1.Min_Vent_Pos5
                            .Item(record_counter, 2) = "m_structSettings_6.Curtain_Set1.Min_Vent_Pos5"
                            .Item(record_counter, 3) = increase(record_counter)

                        End If

                    Else

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting81")
                        .Item(record_counter, 1) = m_structSettings_6.Curtain_Set1.Min_Vent_Pos2
                        .Item(record_counter, 2) = "m_structSettings_6.Curtain_Set1.Min_Vent_Pos2"
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting82")
                        .Item(record_counter, 1) = m_structSettings_6.Curtain_Set1.Min_Vent_Pos3
                        .Item(record_counter, 2) = "m_structSettings_6.Curtain_Set1.Min_Vent_Pos3"
                        .Item(record_counter, 3) = increase(record_counter)

                        ' This is the same Pos4 and Pos5 pair as in the non-triac branch.
                        ' Whichever branch runs, each of the two keys appears at most once.
                        If m_int16Analogoutput1 = 2 Then

                            dg_table.AddRow()
                            .Item(record_counter, 0) = Language.Item("SM_Setting83")
                            .Item(record_counter, 1) = m_structSettings_6.Curtain_Set1.Min_Vent_Pos4
                            .Item(record_counter, 2) = "m_structSettings_6.Curtain_Set1.Min_Vent_Pos4"
                            .Item(record_counter, 3) = increase(record_counter)

                            dg_table.AddRow()
                            .Item(record_counter, 0) = Language.Item("SM_Setting84")
                            .Item(record_counter, 1) = m_structSettings_6.Curtain_Set1.Min_Vent_Pos5
                            .Item(record_counter, 2) = "m_structSettings_6.Curtain_Set1.Min_Vent_Pos5"
                            .Item(record_counter, 3) = increase(record_counter)



                        End If

                    End If

                    ' One extra minimum-vent row appears for each fan output configured on relays
                    ' 1, 2 and 3: Pos6, Pos7 and Pos10 respectively.
                    If m_byteSmartRelay1 = 2 Then

                        ' These tests read the relay values again, so the extra minimum-vent rows
                        ' match the fan sections built earlier in the same call.
                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting_Fan2")
                        .Item(record_counter, 1) = m_structSettings_6.Curtain_Set1.Min_Vent_Pos6
                        .Item(record_counter, 2) = "m_structSettings_6.Curtain_Set1.Min_Vent_Pos6"
                        .Item(record_counter, 3) = increase(record_counter)
                    End If

                    If m_byteSmartRelay2 = 2 Then

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting_Fan3")
                        .Item(record_counter, 1) = m_structSettings_6.Curtain_Set1.Min_Vent_Pos7
                        .Item(record_counter, 2) = "m_structSettings_6.Curtain_Set1.Min_Vent_Pos7"
                        .Item(record_counter, 3) = increase(record_counter)

                    End If

                    If m_byteSmartRelay3 = 2 Then


                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting_Fan6")
                        .Item(record_counter, 1) = m_structSettings_6.Curtain_Set1.Min_Vent_Pos10
                        .Item(record_counter, 2) = "m_structSettings_6.Curtain_Set1.Min_Vent_Pos10"
                        .Item(record_counter, 3) = increase(record_counter)
                    End If


                    ' The curtain control rows and the whole Natural section exist only when
                    ' m_byteAllowNatural is exactly 1.
                    If m_byteAllowNatural = 1 Then

                        ' Diff1 and Diff2 use DiffToView and are read back through DiffToTransmit,
                        ' but neither is flagged as one-decimal.
                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting48")
                        .Item(record_counter, 1) = DiffToView(m_structSettings_6.Curtain_Set1.Diff1)
                        .Item(record_counter, 2) = "m_structSettings_6.Curtain_Set1.Diff1"
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting49")

                        .Item(record_counter, 1) = DiffToView(m_structSettings_6.Curtain_Set1.Diff2)
                        .Item(record_counter, 2) = "m_structSettings_6.Curtain_Set1.Diff2"
                        .Item(record_counter, 3) = increase(record_counter)

                        ' delay, Oopen1, Oopen2 and Step_Size are shown raw and read back as
                        ' Short.
                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting50")
                        .Item(record_counter, 1) = m_structSettings_6.Curtain_Set1.delay
                        .Item(record_counter, 2) = "m_structSettings_6.Curtain_Set1.delay"
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting51")
                        .Item(record_counter, 1) = m_structSettings_6.Curtain_Set1.Oopen1
                        .Item(record_counter, 2) = "m_structSettings_6.Curtain_Set1.Oopen1"
                        .Item(record_counter, 3) = increase(record_counter)


                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting52")
                        .Item(record_counter, 1) = m_structSettings_6.Curtain_Set1.Oopen2
                        .Item(record_counter, 2) = "m_structSettings_6.Curtain_Set1.Oopen2"
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting53")
                        .Item(record_counter, 1) = m_structSettings_6.Curtain_Set1.Step_Size
                        .Item(record_counter, 2) = "m_structSettings_6.Curtain_Set1.Step_Size"
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting54")
                        .Item(record_counter, 1) = m_structSettings_6.Curtain_Set1.Wind_Dir1
                        .Item(record_counter, 2) = "m_structSettings_6.Curtain_Set1.Wind_Dir1"
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting55")
                        .Item(record_counter, 1) = m_structSettings_6.Curtain_Set1.Wind_Dir2
                        .Item(record_counter, 2) = "m_structSettings_6.Curtain_Set1.Wind_Dir2"
                        .Item(record_counter, 3) = increase(record_counter)

                        ' Wind_Speed is read back as Single, unlike the wind direction and
                        ' maximum-open rows around it, which are read as Short.
                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting56")
                        .Item(record_counter, 1) = m_structSettings_6.Curtain_Set1.Wind_Speed
                        .Item(record_counter, 2) = "m_structSettings_6.Curtain_Set1.Wind_Speed"
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting57")
                        .Item(record_counter, 1) = m_structSettings_6.Curtain_Set1.Max_Open_W_Speed1
                        .Item(record_counter, 2) = "m_structSettings_6.Curtain_Set1.Max_Open_W_Speed1"
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting58")
                        .Item(record_counter, 1) = m_structSettings_6.Curtain_Set1.Max_Open_W_Speed2
                        .Item(record_counter, 2) = "m_structSettings_6.Curtain_Set1.Max_Open_W_Speed2"
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()

                        ' The Natural section starts its own header in the middle of the curtain
                        ' case, and its position is recorded the same way as every other header.
                        header_rows_list.Insert(increase(total_headers), record_counter)
                        .Item(increase(record_counter), 0) = Language.Item("SM_Setting65")

                        ' DDay1 and DDay2 are shown raw and read back as Short.
                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting66")
                        .Item(record_counter, 1) = m_structSettings_6.Natural.DDay1
                        .Item(record_counter, 2) = "m_structSettings_6.Natural.DDay1"
                        .Item(record_counter, 3) = increase(record_counter)


                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting67")
                        .Item(record_counter, 1) = m_structSettings_6.Natural.DDay2
                        .Item(record_counter, 2) = "m_structSettings_6.Natural.DDay2"
                        .Item(record_counter, 3) = increase(record_counter)


                        ' Natural times are shown as text through FromNumToTime, the same way as
                        ' the User_Timer1 times.
                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting68")
                        .Item(record_counter, 1) = FromNumToTime(m_structSettings_6.Natural.TTime1)
                        .Item(record_counter, 2) = "m_structSettings_6.Natural.TTime1"
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting69")
                        .Item(record_counter, 1) = FromNumToTime(m_structSettings_6.Natural.TTime2)
                        .Item(record_counter, 2) = "m_structSettings_6.Natural.TTime2"
                        .Item(record_counter, 3) = increase(record_counter)


                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting70")
                        .Item(record_counter, 1) = TempToView(m_structSettings_6.Natural.temp1)
                        .Item(record_counter, 2) = "m_structSettings_6.Natural.temp1"
                        .Item(record_counter, 3) = increase(record_counter)


                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting71")
                        .Item(record_counter, 1) = TempToView(m_structSettings_6.Natural.temp2)
                        .Item(record_counter, 2) = "m_structSettings_6.Natural.temp2"
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting72")
                        .Item(record_counter, 1) = TempToView(m_structSettings_6.Natural.Out_Temp1)
                        .Item(record_counter, 2) = "m_structSettings_6.Natural.Out_Temp1"
                        .Item(record_counter, 3) = increase(record_counter)


                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting73")
                        .Item(record_counter, 1) = TempToView(m_structSettings_6.Natural.Out_Temp2)
                        .Item(record_counter, 2) = "m_structSettings_6.Natural.Out_Temp2"
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting74")
                        .Item(record_counter, 1) = m_structSettings_6.Natural.T_Band
                        .Item(record_counter, 2) = "m_structSettings_6.Natural.T_Band"
                        ' T_Band is the only one-decimal row in the Natural section. Its
                        ' temperatures go through TempToView, and Wind1 and Wind2 are shown raw.
                        Decimal_rows.Insert(increase(total_decimal_rows), record_counter)
                        .Item(record_counter, 3) = increase(record_counter)

                        ' Wind1 and Wind2 are read back as Single, so fractions survive even
                        ' though these rows are not formatted to one decimal.
                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting75")
                        .Item(record_counter, 1) = m_structSettings_6.Natural.Wind1
                        .Item(record_counter, 2) = "m_structSettings_6.Natural.Wind1"
                        .Item(record_counter, 3) = increase(record_counter)

                        dg_table.AddRow()
                        .Item(record_counter, 0) = Language.Item("SM_Setting76")
                        .Item(record_counter, 1) = m_structSettings_6.Natural.Wind2
                        .Item(record_counter, 2) = "m_structSettings_6.Natural.Wind2"
                        .Item(record_counter, 3) = increase(record_counter)

                    End If

                ' Relay 4 set to 2 adds two headers with two rows each, six rows in all. In that
                ' case no curtain or Natural key reaches the grid.
                Case 2

                    dg_table.AddRow()
                    header_rows_list.Insert(increase(total_headers), record_counter)
                    .Item(increase(record_counter), 0) = Language.Item("SM_Setting27")

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting32")
                    .Item(record_counter, 1) = TempToView(m_structSettings_6.On_Off_Fan1.Temp_On)
                    .Item(record_counter, 2) = "m_structSettings_6.On_Off_Fan1.Temp_On"
                    .Item(record_counter, 3) = increase(record_counter)

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting33")
                    .Item(record_counter, 1) = TempToView(m_structSettings_6.On_Off_Fan1.Temp_Off)
                    .Item(record_counter, 2) = "m_structSettings_6.On_Off_Fan1.Temp_Off"
                    .Item(record_counter, 3) = increase(record_counter)

                    ' The second on-off fan has its own header, SM_Setting28, but reuses the
                    ' SM_Setting32 and SM_Setting33 labels of the first.
                    dg_table.AddRow()
                    header_rows_list.Insert(increase(total_headers), record_counter)
                    .Item(increase(record_counter), 0) = Language.Item("SM_Setting28")

                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting32")
                    .Item(record_counter, 1) = TempToView(m_structSettings_6.On_Off_Fan2.Temp_On)
                    .Item(record_counter, 2) = "m_structSettings_6.On_Off_Fan2.Temp_On"
                    .Item(record_counter, 3) = increase(record_counter)


                    dg_table.AddRow()
                    .Item(record_counter, 0) = Language.Item("SM_Setting33")
                    .Item(record_counter, 1) = TempToView(m_structSettings_6.On_Off_Fan2.Temp_Off)
                    .Item(record_counter, 2) = "m_structSettings_6.On_Off_Fan2.Temp_Off"
                    .Item(record_counter, 3) = increase(record_counter)

            End Select
        End With


        ' The total includes header rows. In the triac example above, with no other output adding
        ' rows, this is 16.
        m_intTableTotalRows = record_counter
        ' Runs only after every row exists, so it sees the final row count and order.
        UpdateHelpArray(dg_table)

    End Sub


    ''' <summary>
    ''' Only version 5 writes grid edits back into the struct.
    ''' </summary>
    Public Overloads Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' AbortTransmit is left as passed. A failed read-back is signalled instead by the
        ' exception that UpdateStructVer5 rethrows.
        If Table_Version = 5 Then
            ' UpdateStructVer5 receives dg_display too, but it looks values up only in dg_table.
            UpdateStructVer5(dg_table, dg_display)
        Else

        End If
    End Sub

    ''' <summary>
    ''' Every value is found by its key text, which must match the string placed in column 2 by
    ''' UpdateDataGridVer5 character for character. Renaming a struct member means changing both
    ''' strings, or the edit is no longer picked up. The order of reads here has no effect on the
    ''' record layout; CopyDataVer5 alone decides that.
    ''' </summary>
    Private Sub UpdateStructVer5(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        Dim i As Integer = 0

        ' A failing conversion stops the whole read-back at that line. Members assigned before it
        ' keep their new values and the rest keep their old ones, so the struct can be left partly
        ' updated. The exception is logged and passed on, so the caller sends nothing.
        Try
            With dg_table


                ' Every call passes the member's current value as the last argument, including
                ' members whose rows were not built for the present output configuration. Any
                ' conversion wrapped around the read must be the inverse of the one used for
                ' display: DiffToTransmit here pairs with DiffToView, and TempToTransmit pairs
                ' with TempToView.
                m_structSettings_6.Var_Fan1.Diff = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Var_Fan1.Diff", 0, 0, m_structSettings_6.Var_Fan1.Diff), Single))
                ' Band_Width is read without conversion, which matches its unconverted display.
                m_structSettings_6.Var_Fan1.Band_Width = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Var_Fan1.Band_Width", 0, 0, m_structSettings_6.Var_Fan1.Band_Width), Single)
                m_structSettings_6.Var_Fan1.MV_Off = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Var_Fan1.MV_Off", 0, 0, m_structSettings_6.Var_Fan1.MV_Off), Single))
                ' CType to Short raises OverflowException outside -32768 to 32767 and rounds
                ' fractions to even. For example, 2.5 becomes 2 and 3.5 becomes 4, so a decimal
                ' typed into a whole-number row is silently rounded.
                m_structSettings_6.Var_Fan1.min = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Var_Fan1.min", 0, 0, m_structSettings_6.Var_Fan1.min), Short)
                m_structSettings_6.Var_Fan1.max = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Var_Fan1.max", 0, 0, m_structSettings_6.Var_Fan1.max), Short)
                m_structSettings_6.Var_Fan1.MV_FromDay = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Var_Fan1.MV_FromDay", 0, 0, m_structSettings_6.Var_Fan1.MV_FromDay), Short)
                ' The voltage limits are read as Single, which keeps the one decimal shown for
                ' them.
                m_structSettings_6.Var_Fan1.Volt_Min = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Var_Fan1.Volt_Min", 0, 0, m_structSettings_6.Var_Fan1.Volt_Min), Single)
                m_structSettings_6.Var_Fan1.Volt_Max = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Var_Fan1.Volt_Max", 0, 0, m_structSettings_6.Var_Fan1.Volt_Max), Single)
                ' The Var_Fan2 lines mirror the Var_Fan1 lines, applying the same conversion to
                ' the same member. The two blocks have to change together.
                m_structSettings_6.Var_Fan2.Diff = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Var_Fan2.Diff", 0, 0, m_structSettings_6.Var_Fan2.Diff), Single))
                m_structSettings_6.Var_Fan2.Band_Width = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Var_Fan2.Band_Width", 0, 0, m_structSettings_6.Var_Fan2.Band_Width), Single)
                m_structSettings_6.Var_Fan2.MV_Off = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Var_Fan2.MV_Off", 0, 0, m_structSettings_6.Var_Fan2.MV_Off), Single))
                m_structSettings_6.Var_Fan2.min = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Var_Fan2.min", 0, 0, m_structSettings_6.Var_Fan2.min), Short)
                m_structSettings_6.Var_Fan2.max = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Var_Fan2.max", 0, 0, m_structSettings_6.Var_Fan2.max), Short)
                m_structSettings_6.Var_Fan2.MV_FromDay = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Var_Fan2.MV_FromDay", 0, 0, m_structSettings_6.Var_Fan2.MV_FromDay), Short)
                m_structSettings_6.Var_Fan2.Volt_Min = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Var_Fan2.Volt_Min", 0, 0, m_structSettings_6.Var_Fan2.Volt_Min), Single)
                m_structSettings_6.Var_Fan2.Volt_Max = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Var_Fan2.Volt_Max", 0, 0, m_structSettings_6.Var_Fan2.Volt_Max), Single)
                ' Inlet positions are whole numbers read as Short. Its voltage limits are read as
                ' Single, although their rows are not one-decimal.
                m_structSettings_6.Inlet.Min_Open = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Inlet.Min_Open", 0, 0, m_structSettings_6.Inlet.Min_Open), Short)
                m_structSettings_6.Inlet.Max_Open = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Inlet.Max_Open", 0, 0, m_structSettings_6.Inlet.Max_Open), Short)
                m_structSettings_6.Inlet.Fan2_Pos = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Inlet.Fan2_Pos", 0, 0, m_structSettings_6.Inlet.Fan2_Pos), Short)
                m_structSettings_6.Inlet.Volt_Min = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Inlet.Volt_Min", 0, 0, m_structSettings_6.Inlet.Volt_Min), Single)
                m_structSettings_6.Inlet.Volt_Max = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Inlet.Volt_Max", 0, 0, m_structSettings_6.Inlet.Volt_Max), Single)


                ' Diff_On and Diff_Off go back through DiffToTransmit, the inverse of the
                ' DiffToView used when their rows were built.
                m_structSettings_6.VAR_HEAT1.Diff_On = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.VAR_HEAT1.Diff_On", 0, 0, m_structSettings_6.VAR_HEAT1.Diff_On), Single))
                m_structSettings_6.VAR_HEAT1.Diff_Off = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.VAR_HEAT1.Diff_Off", 0, 0, m_structSettings_6.VAR_HEAT1.Diff_Off), Single))
                m_structSettings_6.VAR_HEAT1.Band_Width = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.VAR_HEAT1.Band_Width", 0, 0, m_structSettings_6.VAR_HEAT1.Band_Width), Single)
                m_structSettings_6.VAR_HEAT1.min = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.VAR_HEAT1.min", 0, 0, m_structSettings_6.VAR_HEAT1.min), Short)
                m_structSettings_6.VAR_HEAT1.max = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.VAR_HEAT1.max", 0, 0, m_structSettings_6.VAR_HEAT1.max), Short)
                ' Sensor is a Byte. A grid value below 0 or above 255 raises OverflowException
                ' here and ends the read-back through the Catch below.
                m_structSettings_6.VAR_HEAT1.Sensor = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.VAR_HEAT1.Sensor", 0, 0, m_structSettings_6.VAR_HEAT1.Sensor), Byte)
                m_structSettings_6.VAR_HEAT1.Volt_Min = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.VAR_HEAT1.Volt_Min", 0, 0, m_structSettings_6.VAR_HEAT1.Volt_Min), Single)
                m_structSettings_6.VAR_HEAT1.Volt_Max = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.VAR_HEAT1.Volt_Max", 0, 0, m_structSettings_6.VAR_HEAT1.Volt_Max), Single)


                m_structSettings_6.Floor_Heat.Temp_On = TempToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Floor_Heat.Temp_On", 0, 0, m_structSettings_6.Floor_Heat.Temp_On), Single))
                m_structSettings_6.Floor_Heat.Temp_Off = TempToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Floor_Heat.Temp_Off", 0, 0, m_structSettings_6.Floor_Heat.Temp_Off), Single))
                ' Floor_Heat.Sensor has the same 0 to 255 Byte range as VAR_HEAT1.Sensor, and an
                ' out-of-range value ends the read-back in the same way.
                m_structSettings_6.Floor_Heat.Sensor = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Floor_Heat.Sensor", 0, 0, m_structSettings_6.Floor_Heat.Sensor), Byte)

                ' These reads follow the grid's section order, not the record's. Mv_Fan1's
                ' temperatures come first here, while in the record they come after MV_FromDay and
                ' MV_Off.
                m_structSettings_6.Mv_Fan1.temp1 = TempToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Mv_Fan1.temp1", 0, 0, m_structSettings_6.Mv_Fan1.temp1), Single))
                m_structSettings_6.Mv_Fan1.temp2 = TempToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Mv_Fan1.temp2", 0, 0, m_structSettings_6.Mv_Fan1.temp2), Single))
                m_structSettings_6.Mv_Fan1.MV_Off = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Mv_Fan1.MV_Off", 0, 0, m_structSettings_6.Mv_Fan1.MV_Off), Single))
                m_structSettings_6.Mv_Fan1.MV_FromDay = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Mv_Fan1.MV_FromDay", 0, 0, m_structSettings_6.Mv_Fan1.MV_FromDay), Short)

                m_structSettings_6.Room_Heat.Temp_On = TempToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Room_Heat.Temp_On", 0, 0, m_structSettings_6.Room_Heat.Temp_On), Single))
                m_structSettings_6.Room_Heat.Temp_Off = TempToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Room_Heat.Temp_Off", 0, 0, m_structSettings_6.Room_Heat.Temp_Off), Single))

                m_structSettings_6.Mv_Fan2.temp1 = TempToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Mv_Fan2.temp1", 0, 0, m_structSettings_6.Mv_Fan2.temp1), Single))
                m_structSettings_6.Mv_Fan2.temp2 = TempToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Mv_Fan2.temp2", 0, 0, m_structSettings_6.Mv_Fan2.temp2), Single))
                m_structSettings_6.Mv_Fan2.MV_Off = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Mv_Fan2.MV_Off", 0, 0, m_structSettings_6.Mv_Fan2.MV_Off), Single))
                m_structSettings_6.Mv_Fan2.MV_FromDay = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Mv_Fan2.MV_FromDay", 0, 0, m_structSettings_6.Mv_Fan2.MV_FromDay), Short)


                ' The grid holds times as text, so they are cast to String and converted by
                ' FromTimeToNum. This is the inverse of the FromNumToTime call used for display.
                m_structSettings_6.User_Timer1.TTime1 = FromTimeToNum(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.User_Timer1.TTime1", 0, 0, m_structSettings_6.User_Timer1.TTime1), String))
                m_structSettings_6.User_Timer1.TTime2 = FromTimeToNum(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.User_Timer1.TTime2", 0, 0, m_structSettings_6.User_Timer1.TTime2), String))
                m_structSettings_6.User_Timer1.Onn = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.User_Timer1.Onn", 0, 0, m_structSettings_6.User_Timer1.Onn), Short)
                m_structSettings_6.User_Timer1.Off = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.User_Timer1.Off", 0, 0, m_structSettings_6.User_Timer1.Off), Short)

                ' The COOLING temperatures use TempToTransmit, while To_Hum and the two second
                ' counts are read as Short.
                m_structSettings_6.COOLING.Temp_On = TempToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.COOLING.Temp_On", 0, 0, m_structSettings_6.COOLING.Temp_On), Single))
                m_structSettings_6.COOLING.Temp_Off = TempToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.COOLING.Temp_Off", 0, 0, m_structSettings_6.COOLING.Temp_Off), Single))
                m_structSettings_6.COOLING.To_Hum = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.COOLING.To_Hum", 0, 0, m_structSettings_6.COOLING.To_Hum), Short)
                m_structSettings_6.COOLING.On_Sec = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.COOLING.On_Sec", 0, 0, m_structSettings_6.COOLING.On_Sec), Short)
                m_structSettings_6.COOLING.Off_Sec = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.COOLING.Off_Sec", 0, 0, m_structSettings_6.COOLING.Off_Sec), Short)


                m_structSettings_6.On_Off_Fan3.Temp_On = TempToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.On_Off_Fan3.Temp_On", 0, 0, m_structSettings_6.On_Off_Fan3.Temp_On), Single))

                m_structSettings_6.On_Off_Fan3.Temp_Off = TempToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.On_Off_Fan3.Temp_Off", 0, 0, m_structSettings_6.On_Off_Fan3.Temp_Off), Single))


                ' Each Min_Vent_Pos value is a whole number read as Short, matching its
                ' unconverted display.
                m_structSettings_6.Curtain_Set1.Min_Vent_Pos1 = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Curtain_Set1.Min_Vent_Pos1", 0, 0, m_structSettings_6.Curtain_Set1.Min_Vent_Pos1), Short)
                m_structSettings_6.Curtain_Set1.Min_Vent_Pos2 = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Curtain_Set1.Min_Vent_Pos2", 0, 0, m_structSettings_6.Curtain_Set1.Min_Vent_Pos2), Short)
                m_structSettings_6.Curtain_Set1.Min_Vent_Pos3 = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Curtain_Set1.Min_Vent_Pos3", 0, 0, m_structSettings_6.Curtain_Set1.Min_Vent_Pos3), Short)
                m_structSettings_6.Curtain_Set1.Min_Vent_Pos4 = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Curtain_Set1.Min_Vent_Pos4", 0, 0, m_structSettings_6.Curtain_Set1.Min_Vent_Pos4), Short)
                m_structSettings_6.Curtain_Set1.Min_Vent_Pos5 = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Curtain_Set1.Min_Vent_Pos5", 0, 0, m_structSettings_6.Curtain_Set1.Min_Vent_Pos5), Short)
                m_structSettings_6.Curtain_Set1.Min_Vent_Pos6 = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Curtain_Set1.Min_Vent_Pos6", 0, 0, m_structSettings_6.Curtain_Set1.Min_Vent_Pos6), Short)
                m_structSettings_6.Curtain_Set1.Min_Vent_Pos7 = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Curtain_Set1.Min_Vent_Pos7", 0, 0, m_structSettings_6.Curtain_Set1.Min_Vent_Pos7), Short)
                ' Min_Vent_Pos8, 9, 11 and 12 have no rows and are not read here, so they keep the
                ' values from the controller record.
                m_structSettings_6.Curtain_Set1.Min_Vent_Pos10 = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Curtain_Set1.Min_Vent_Pos10", 0, 0, m_structSettings_6.Curtain_Set1.Min_Vent_Pos10), Short)
                ' The curtain Diff1 and Diff2 need DiffToTransmit to match the DiffToView used for
                ' them in the grid.
                m_structSettings_6.Curtain_Set1.Diff1 = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Curtain_Set1.Diff1", 0, 0, m_structSettings_6.Curtain_Set1.Diff1), Single))
                m_structSettings_6.Curtain_Set1.Diff2 = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Curtain_Set1.Diff2", 0, 0, m_structSettings_6.Curtain_Set1.Diff2), Single))
                m_structSettings_6.Curtain_Set1.delay = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Curtain_Set1.delay", 0, 0, m_structSettings_6.Curtain_Set1.delay), Short)
                m_structSettings_6.Curtain_Set1.Oopen1 = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Curtain_Set1.Oopen1", 0, 0, m_structSettings_6.Curtain_Set1.Oopen1), Short)
                m_structSettings_6.Curtain_Set1.Oopen2 = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Curtain_Set1.Oopen2", 0, 0, m_structSettings_6.Curtain_Set1.Oopen2), Short)
                m_structSettings_6.Curtain_Set1.Step_Size = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Curtain_Set1.Step_Size", 0, 0, m_structSettings_6.Curtain_Set1.Step_Size), Short)
                m_structSettings_6.Curtain_Set1.Wind_Dir1 = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Curtain_Set1.Wind_Dir1", 0, 0, m_structSettings_6.Curtain_Set1.Wind_Dir1), Short)
                m_structSettings_6.Curtain_Set1.Wind_Dir2 = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Curtain_Set1.Wind_Dir2", 0, 0, m_structSettings_6.Curtain_Set1.Wind_Dir2), Short)
                ' Wind_Speed is the only Curtain_Set1 member in this group read as Single.
                m_structSettings_6.Curtain_Set1.Wind_Speed = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Curtain_Set1.Wind_Speed", 0, 0, m_structSettings_6.Curtain_Set1.Wind_Speed), Single)
                m_structSettings_6.Curtain_Set1.Max_Open_W_Speed1 = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Curtain_Set1.Max_Open_W_Speed1", 0, 0, m_structSettings_6.Curtain_Set1.Max_Open_W_Speed1), Short)
                m_structSettings_6.Curtain_Set1.Max_Open_W_Speed2 = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Curtain_Set1.Max_Open_W_Speed2", 0, 0, m_structSettings_6.Curtain_Set1.Max_Open_W_Speed2), Short)

                ' The Natural block is read on every call, even when m_byteAllowNatural is not 1
                ' and none of its rows were built.
                m_structSettings_6.Natural.DDay1 = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Natural.DDay1", 0, 0, m_structSettings_6.Natural.DDay1), Short)
                m_structSettings_6.Natural.DDay2 = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Natural.DDay2", 0, 0, m_structSettings_6.Natural.DDay2), Short)
                m_structSettings_6.Natural.TTime1 = FromTimeToNum(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Natural.TTime1", 0, 0, m_structSettings_6.Natural.TTime1), String))
                m_structSettings_6.Natural.TTime2 = FromTimeToNum(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Natural.TTime2", 0, 0, m_structSettings_6.Natural.TTime2), String))
                m_structSettings_6.Natural.temp1 = TempToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Natural.temp1", 0, 0, m_structSettings_6.Natural.temp1), Single))
                m_structSettings_6.Natural.temp2 = TempToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Natural.temp2", 0, 0, m_structSettings_6.Natural.temp2), Single))
                m_structSettings_6.Natural.Out_Temp1 = TempToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Natural.Out_Temp1", 0, 0, m_structSettings_6.Natural.Out_Temp1), Single))
                m_structSettings_6.Natural.Out_Temp2 = TempToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Natural.Out_Temp2", 0, 0, m_structSettings_6.Natural.Out_Temp2), Single))
                ' T_Band is read as Single with no conversion, matching its raw one-decimal
                ' display.
                m_structSettings_6.Natural.T_Band = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Natural.T_Band", 0, 0, m_structSettings_6.Natural.T_Band), Single)

                m_structSettings_6.Natural.Wind1 = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Natural.Wind1", 0, 0, m_structSettings_6.Natural.Wind1), Single)
                m_structSettings_6.Natural.Wind2 = CType(GetValueFromGridByName(dg_table, "m_structSettings_6.Natural.Wind2", 0, 0, m_structSettings_6.Natural.Wind2), Single)

                ' On_Off_Fan1 and On_Off_Fan2 come last, and their temperatures use TempToTransmit
                ' like those of On_Off_Fan3.
                m_structSettings_6.On_Off_Fan1.Temp_On = TempToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.On_Off_Fan1.Temp_On", 0, 0, m_structSettings_6.On_Off_Fan1.Temp_On), Single))
                m_structSettings_6.On_Off_Fan1.Temp_Off = TempToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.On_Off_Fan1.Temp_Off", 0, 0, m_structSettings_6.On_Off_Fan1.Temp_Off), Single))

                m_structSettings_6.On_Off_Fan2.Temp_On = TempToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.On_Off_Fan2.Temp_On", 0, 0, m_structSettings_6.On_Off_Fan2.Temp_On), Single))
                m_structSettings_6.On_Off_Fan2.Temp_Off = TempToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSettings_6.On_Off_Fan2.Temp_Off", 0, 0, m_structSettings_6.On_Off_Fan2.Temp_Off), Single))


            End With
        Catch ex As Exception
            ' The log entry carries the controller ID and this table's command ID, which together
            ' locate the failing table.
            WriteErrorToFile("", "", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "")
            ' Throw with no argument rethrows the caught exception with its original stack trace,
            ' after the log entry has been written.
            Throw
        End Try


    End Sub


    ''' <summary>
    ''' Per-cell validation exists only for version 5. Other versions accept any edit unchecked.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ' For version 5, row_num, col_num and dg_table go unchanged to ValueValidationVer5.
        If Table_Version = 5 Then
            ValueValidationVer5(row_num, col_num, dg_table)
        Else

        End If
    End Sub

    ''' <summary>
    ''' Reports success without using dg_table, file_path or form_title, so this table never loads
    ''' chart data.
    ''' </summary>
    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Return True
    End Function

    Private Sub ChangeChartValues(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)


    End Sub


End Class
