' Moves the controller's system parameter table between a raw buffer, one structure and a labelled
' grid, in both directions. CopyDataVer6 converts the buffer field by field in a fixed order.
' UpdateDataGridVer6 lays the structure out as rows of label, value, lookup key and row index, and
' fills the header, combo and decimal lists that DisplayDataGridVer6 uses to style the grid. Edits
' are range-checked by key in ValueValidationVer6 and read back by key in UpdateStructVer6, and
' feed bin weights go to a related FeedCon that TransmitData sends after the table. CopyData must
' run before SetRowsAndColsNum, and the grid must be filled before it is styled.
Option Explicit On
Imports DalnoMex
Imports SolnoLio
''' <summary>
''' Besides its own structure, the class keeps the CO2 byte in a separate field and writes the feed
''' bin weights into a related FeedCon instead of its own buffer, so three separate stores take part
''' in one edit.
''' </summary>
Public Class SystemParameters
    Inherits cPlatinumTable

#Region " Ver 6.0 variables"
    ''' <summary>
    ''' The single working copy of every field in this table. CopyDataVer6 fills it from the buffer
    ''' or writes it back, UpdateDataGridVer6 reads it to build rows, and UpdateStructVer6
    ''' overwrites it from the grid. A grid edit therefore reaches the buffer by way of UpdateStruct
    ''' followed by an outgoing CopyData.
    ''' </summary>
    Private m_structSystemParameters As SystemParameters_Struct
#End Region
    ''' <summary>
    ''' Stays Nothing unless InitializeTable finds a related object whose type name is FeedCon.
    ''' TransmitData and the bin weight readback both test for Nothing before they use it.
    ''' </summary>
    Private m_objFeedCon As FeedCon
    Private m_objMainScreen As MainScreen
    ''' <summary>
    ''' Read only by feed_bin_define, which indexes entries 0 to 3 directly. It stays Nothing when
    ''' no ScaleLayout is among the related objects.
    ''' </summary>
    Private m_objScaleLayout As ScaleLayout
    ''' <summary>
    ''' The CO2 setting lives outside the structure. It is converted only for a 162-byte table and
    ''' is shown through the Yes/No text keys, so a stored 1 shows as the PPE_Combo_Yes_No1 text.
    ''' </summary>
    Private m_intCO2TreatmentBelowHeat As Byte
    ''' <summary>
    ''' Starts False, and only CopyDataVer6 sets it to True. Nothing in this class sets it back, so
    ''' once a 162-byte table has been copied, the CO2 rows stay in the layout for the life of the
    ''' object.
    ''' </summary>
    Private m_boolDisplayCO2 As Boolean = False
    Private m_intCO2Row As Integer = -1
    Protected header_rows() As Byte
    ''' <summary>
    ''' Row numbers of the section header rows. UpdateDataGridVer6 adds them in the order it builds
    ''' the sections, and DisplayDataGridVer6 turns each one into header styling.
    ''' </summary>
    Protected header_rows_list As New List(Of Integer)
    ''' <summary>
    ''' Combo definitions added by define_grid_cell_combo, one for each combo row.
    ''' DisplayDataGridVer6 reads each entry as a combo_def with its grid row, last item index and
    ''' key prefix, and ValueValidationVer6 passes the list to row_is_combo so that those rows skip
    ''' the range checks.
    ''' </summary>
    Protected combo_rows As New List(Of Object)
    ''' <summary>
    ''' Row numbers that get the one-decimal cell format. UpdateDataGridVer6 adds a row here while
    ''' pointer still names it, before pointer moves on.
    ''' </summary>
    Protected Decimal_rows As New List(Of Object)

    ''' <summary>
    ''' No MyBase.New call is written, so Visual Basic calls the base class's parameterless
    ''' constructor implicitly before these assignments run.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = &H28
        ' CopyDataVer6 indexes curtain_setup.mode from 0 to 11, so the structure is initialized
        ' before any copy is made.
        m_structSystemParameters.Initialize()
        _ShowColumnsHeader = False
        m_strTableName = "Menu_1_9P"

    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Related objects are matched by their runtime type name. A type with any other name is
        ' ignored, and its field stays Nothing.
        For i As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "MainScreen"
                    ' If two related objects share a type name, the later one in the list replaces
                    ' the earlier assignment, and the same holds for FeedCon and ScaleLayout.
                    m_objMainScreen = CType(_RelatedObjects(i), MainScreen)
                Case "FeedCon"
                    m_objFeedCon = CType(_RelatedObjects(i), FeedCon)
                Case "ScaleLayout"
                    m_objScaleLayout = CType(_RelatedObjects(i), ScaleLayout)
            End Select
        Next
    End Sub


    ''' <summary>
    ''' The base table is sent first. If that fails, FeedCon is not sent at all. Without a FeedCon,
    ''' success depends on the base send alone.
    ''' </summary>
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        ' A failed base send returns False before FeedCon is prepared, so FeedCon's CopyData does
        ' not run either.
        If MyBase.TransmitData(Primery, Secondery, offset) = False Then Return False

        If m_objFeedCon Is Nothing = False Then
            ' FeedCon's buffer is rebuilt before its own send, so the bin weights set in
            ' UpdateStructVer6 go out with it.
            m_objFeedCon.CopyData(0)
            ' FeedCon is sent with the same primary, secondary and offset values as this table, so
            ' both sends go to the same controller address.
            If m_objFeedCon.TransmitData(Primery, Secondery, offset) = False Then Return False
        End If
        Return True
    End Function

#Region "Copy Data"
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Only table version 6 is handled. For any other version the structure is left as it was.
        If Table_Version = 6 Then CopyDataVer6(data_direction)
    End Sub
    Private Sub CopyDataVer6(ByVal data_direction As DataDirection)
        ' Every field is converted in the exact order of the controller's table, one element at a
        ' time, and the same routine serves both directions. Dummy fields hold their places in
        ' that order. Reordering or dropping any call shifts every field after it.
        Dim element_count As Integer = 1
        ' element_count starts at 1 and is passed to every call, so a field's position in conv_buf
        ' depends only on how many conversions come before it. The buffer order is not the grid
        ' order. For example, temp_curve begins with Min_If_Heater here but with Offset in the
        ' grid, so each sequence must be edited on its own.
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.temp_curve.Min_If_Heater, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.temp_curve.Temp_Comp_Precent, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.temp_curve.Offset, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.temp_curve.Reminder, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.temp_curve.Target_Hyst, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.temp_curve.Heater_Hyst, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.temp_curve.Fast_Cool_Respond, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.temp_curve.High_Heater_Diff, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.temp_curve.Non_Brood_Diff, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.rad.Ignition_Rad_Time, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.rad.Dummy, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.rad.Rad_Diff, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.rad.High_Rad_Diff, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.vent_levels.Max_levels, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.vent_levels.First_Natural_Level, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.vent_levels.Last_Natural_Level, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.vent_levels.First_Tunnel_Level, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.vent_levels.Max_Fan_To_Tunnel, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.vent_levels.Dummy, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.vent_levels.Cycle_Time_Sec, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.vent_levels.Tunnel_Exit_Delay, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.vent_levels.Diff_To_Exit_Tunnel, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.vent_levels.T_Out_To_Exit_Tunnel, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.pressure.Wind_Gust, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.pressure.Tunnel_Press, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.pressure.Transition_Tunnel, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.pressure.Emergency_Open, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.pressure.Min_Level_Low_Press, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.pressure.Tunnel_Low_Press, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.pressure.Press_Produce_Time, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.pressure.P_Dummy, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.pressure.Press_Emergency_Delay, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.pressure.Pressure_Low_Temp, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.pressure.Pressure_High_Temp, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.cool_pad.Cool_Flush_Duration, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.cool_pad.Cool_Min_Level, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.cool_pad.Cool_Flush_Time, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.cool_pad.Cool_Temp_Hyst, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.cool_pad.Cool_Hum_Hyst, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.foggers.FoggMinLevel, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.foggers.FoggMaxLevel, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.foggers.Foog_Temp_Hyst, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.foggers.Foog_Hum_Hyst, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.humidity.Humidity_Hyst, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.humidity.Humidity_Below_heat, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.humidity.Out_T_Heater_Diff, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.humidity.Stop_Heater_Diff, data_direction, element_count, IsBigEndian)
        ' In the buffer the min/max block starts with Temp_Choice and MM_Dummy, ahead of the two
        ' delays and Soft_Diff. The grid lists Temp_Choice last in that section.
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.min_max_level.Temp_Choice, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.min_max_level.MM_Dummy, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.min_max_level.High_Level_Delay, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.min_max_level.Low_Level_Delay, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.min_max_level.Soft_Diff, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.curtain_level.Curtain_Step, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.curtain_level.Dummy, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.curtain_level.TR_CurtStopFan, data_direction, element_count, IsBigEndian)
        ' Twelve curtain modes, the same count as the twelve curtain rows built in the grid and
        ' read back in UpdateStructVer6.
        For i As Integer = 0 To 11
            Utilities.ElementConverter(conv_buf, m_structSystemParameters.curtain_setup.mode(i), data_direction, element_count, IsBigEndian)
        Next
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.light.Sunrise, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.light.Sunset, data_direction, element_count, IsBigEndian)
        ' No bin weights are converted in this buffer. The bin rows in the grid show
        ' m_snlArrayFeedInventory, and their edits go to FeedCon, which has its own CopyData and
        ' its own send.
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.feed.Active_Silo, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.feed.Dummy, data_direction, element_count, IsBigEndian)
        ' The emergency block uses the same field order as the Sys_EmergencySet buffer:
        ' Fans_Delay, Dummy, the four MV values, then the low and the high backup difference.
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.emergency.Fans_Delay, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.emergency.Dummy, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.emergency.MV_Day_1_On, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.emergency.MV_Day_1_Off, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.emergency.MV_Day_50_On, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.emergency.MV_Day_50_Off, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.emergency.Backup_Low_Diff, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.emergency.Back_High_Diff, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.alarm.Advanced, data_direction, element_count, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.alarm.Dummy, data_direction, element_count, IsBigEndian)
        ' natural_min_vent.Curtain is a bit mask, not a single setting. UpdateDataGridVer6 splits
        ' it into twelve Yes/No rows, and UpdateStructVer6 rebuilds it from them.
        Utilities.ElementConverter(conv_buf, m_structSystemParameters.natural_min_vent.Curtain, data_direction, element_count, IsBigEndian)
        ' Only a 162-byte table carries the CO2 byte after the curtain mask. The flag set here is
        ' what SetRowsAndColsNum reads, so CopyData must run before the row count is taken.
        If m_intTotalTableDataSize = 162 Then
            ' The flag is set in either direction, before the byte itself is converted, so reading
            ' in a 162-byte table is enough to add the CO2 rows to the layout.
            m_boolDisplayCO2 = True
            Utilities.ElementConverter(conv_buf, m_intCO2TreatmentBelowHeat, data_direction, element_count, IsBigEndian)
        End If

    End Sub

#End Region
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' For any version other than 6 the function returns the default False.
        If Table_Version = 6 Then
            Return DisplayDataGridVer6(dg_display)
        Else
        End If
    End Function
    ''' <summary>
    ''' This relies on combo_rows, header_rows_list and Decimal_rows, which UpdateDataGridVer6
    ''' fills. ConvertDataFromStructureToDataTable must therefore run before this.
    ''' </summary>
    Private Function DisplayDataGridVer6(ByRef dg_display As datagridDisplay)

        'set column alignment
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        ' Only columns 0 and 1 are aligned, because SetRowsAndColsNum displays two of the five
        ' columns.
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        ''========================================
        'set first column read only
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True

        ' combo_rows holds Object, so each entry is converted to combo_def when it is assigned
        ' here. Every entry added to the list must therefore be a combo_def.
        Dim combo As combo_def
        ' All combo cells are created first. Their item lists are filled in the next loop.
        For i As Integer = 0 To combo_rows.Count - 1 'set combo cell
            combo = combo_rows(i)
            ' Column 1 gets a new combo cell before any items are listed, so each list is built on
            ' a fresh cell for that row and not added to an earlier one.
            dg_display.CellPresentation(combo.grid_row, 1) = New DataGridViewComboBoxCell
        Next
        For i As Integer = 0 To combo_rows.Count - 1
            combo = combo_rows(i)
            ' relay is reset for each combo, so every relay list starts again at TUN_FAN1 and does
            ' not continue from the list before it.
            Dim relay As Relays = Relays.NONE
            ' nof_combo_rows is the last index, not a count, because the loop includes both ends.
            ' A value of 7 gives eight items, suffixed 0 to 7, or 1 to 8 for curtain setup.
            For j As Integer = 0 To combo.nof_combo_rows
                ' Relay lists keep item 0 as the plain "RelayCode_0" text. From item 1 on, the
                ' list starts at TUN_FAN1 and moves one relay further for each item.
                If combo.name = "RelayCode_" And j > 0 Then
                    If relay = Relays.NONE Then relay = Relays.TUN_FAN1
                    dg_display.ComboCellList(combo.grid_row, 1) = GetRelayLanguageString(Utilities.increase(relay))
                ElseIf combo.name = "PPE_Set_Curtain_Setup" Then
                    ' Curtain setup items are named from suffix 1 rather than 0. This matches the
                    ' stored mode, which starts at 1, and the +1 applied when the mode is read
                    ' back.
                    dg_display.ComboCellList(combo.grid_row, 1) = Language(combo.name & (j + 1))
                Else
                    ' For a combo defined with last index 2 and the prefix PPE_Min_Max_Combo, the
                    ' items are PPE_Min_Max_Combo0, PPE_Min_Max_Combo1 and PPE_Min_Max_Combo2.
                    ' This matches the way UpdateDataGridVer6 turns the stored number into text
                    ' with the same prefix.
                    dg_display.ComboCellList(combo.grid_row, 1) = Language(combo.name & j)
                End If
            Next
        Next

        For i As Integer = 0 To header_rows_list.Count - 1 'set header row 
            ' Column 0 is passed for each header, because that is the column where
            ' UpdateDataGridVer6 writes the section label.
            dg_display.SetRowAsHeader(header_rows_list(i), 0)
        Next
        For i As Integer = 0 To Decimal_rows.Count - 1   'change decimal
            ' Rows in Decimal_rows show one decimal place, so 2.5 stays 2.5 and 3 shows as 3.0.
            dg_display.CellFormat(Decimal_rows(i), 1) = "{0:0.0}"
        Next


        ' No path returns False. The result is True once all three lists have been applied.
        Return True

    End Function
    Public Overrides Sub SetRowsAndColsNum()
        ' Five columns are kept: label, value, key, row index and one more. Only the label and
        ' value columns are displayed.
        m_intTableTotalColumns = 5
        ' Columns 2 and 3 hold the lookup key and the row index that UpdateStructVer6 and
        ' ValueValidationVer6 depend on, so they stay in the table even though they are not
        ' displayed.
        m_intNumberOFColumnsToDisplay = 2
        ' 101 is the exact number of rows UpdateDataGridVer6 writes without CO2: 15 section
        ' headers and 86 value rows. Adding or removing a row there needs the same change here, or
        ' the row count and the rows written stop matching.
        m_intTableTotalRows = 101
        ' The two extra rows are the CO2 header and its combo row. m_boolDisplayCO2 is set only by
        ' CopyDataVer6 when the table is 162 bytes.
        If m_boolDisplayCO2 = True Then m_intTableTotalRows += 2
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' Only version 6 builds rows. For any other version the table and the three style lists
        ' are left as they were.
        If Table_Version = 6 Then UpdateDataGridVer6(dg_table)
    End Sub
    ''' <summary>
    ''' Each value row writes its localized label to column 0, the display value to column 1, the
    ''' key string to column 2 and its own row number to column 3, with pointer naming the current
    ''' row throughout. A header row uses one row, holding a label and an empty value. A combo row
    ''' also registers a combo definition for the same row. DisplayDataGridVer6 later styles the
    ''' grid from the lists filled here.
    ''' </summary>
    Private Sub UpdateDataGridVer6(ByRef dg_table As datagridTable)
        Dim curtain_str As String
        Dim pointer As Integer
        Dim header_pointer As Integer
        Dim decimal_pointer As Integer
        pointer = 0
        header_pointer = 0
        decimal_pointer = 0
        ' curtain_str is the prefix shared by all curtain labels. curtain_str1 is the suffix, set
        ' first for the min-vent rows and later replaced for the mode rows.
        curtain_str = Language("CurtainNumber") & " "
        Dim curtain_str1 As String = ""

        With dg_table
            ' increase returns the current value and then advances it. Inserting at index 0 of the
            ' empty list only works because the old value is returned. So the header label below
            ' lands on this row, and the next field starts on the following row.
            header_rows_list.Insert(increase(header_pointer), pointer)
            ' Unlike every later header, this first one advances pointer on the label write itself
            ' and writes no empty value cell.
            .Item(increase(pointer), 0) = Language("Sys_Param_Temp_Curve_Header")

            .Item(pointer, 0) = Language("Sys_TempCurve_Struct.Offset")
            ' DiffToView turns the stored difference into display units. UpdateStructVer6 reverses
            ' it with DiffToTransmit on the same key, and the validation limits for this key also
            ' pass through DiffToView, so display, check and storage agree.
            .Item(pointer, 1) = DiffToView(m_structSystemParameters.temp_curve.Offset)
            .Item(pointer, 2) = "Sys_TempCurve_Struct.Offset"
            ' Row numbers listed here get one-decimal formatting in DisplayDataGridVer6. Each
            ' entry must be added before pointer moves past its row.
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            ' Column 3 holds the row's own index and column 2 its lookup key. The pointer advances
            ' only after both are written.
            .Item(pointer, 3) = increase(pointer)


            .Item(pointer, 0) = Language("Sys_TempCurve_Struct.Reminder")
            .Item(pointer, 1) = DiffToView(m_structSystemParameters.temp_curve.Reminder)
            .Item(pointer, 2) = "Sys_TempCurve_Struct.Reminder"
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            .Item(pointer, 3) = increase(pointer)
            .Item(pointer, 0) = Language("Sys_TempCurve_Struct.Target_Hyst")
            .Item(pointer, 1) = DiffToView(m_structSystemParameters.temp_curve.Target_Hyst)
            .Item(pointer, 2) = "Sys_TempCurve_Struct.Target_Hyst"
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_TempCurve_Struct.Heater_Hyst")
            .Item(pointer, 1) = DiffToView(m_structSystemParameters.temp_curve.Heater_Hyst)
            .Item(pointer, 2) = "Sys_TempCurve_Struct.Heater_Hyst"
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            .Item(pointer, 3) = increase(pointer)


            .Item(pointer, 0) = Language("Sys_TempCurve_Struct.High_Heater_Diff")
            .Item(pointer, 1) = DiffToView(m_structSystemParameters.temp_curve.High_Heater_Diff)
            .Item(pointer, 2) = "Sys_TempCurve_Struct.High_Heater_Diff"
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_TempCurve_Struct.Min_If_Heater")
            ' Combo cells in dg_table hold localized text built from the key prefix plus the
            ' stored number. For example, Min_If_Heater = 1 looks up "PPE_Combo_Yes_No1".
            .Item(pointer, 1) = Language("PPE_Combo_Yes_No" & m_structSystemParameters.temp_curve.Min_If_Heater)
            .Item(pointer, 2) = "Sys_TempCurve_Struct.Min_If_Heater"
            ' On combo rows, column 3 gets the index without advancing. define_grid_cell_combo
            ' then takes that same row and moves the pointer on, so the combo definition and the
            ' row stay aligned.
            .Item(pointer, 3) = pointer
            define_grid_cell_combo(increase(pointer), 2, "PPE_Combo_Yes_No", combo_rows, Nothing)
            .Item(pointer, 0) = Language("Sys_TempCurve_Struct.Non_Brood_diff")
            .Item(pointer, 1) = DiffToView(m_structSystemParameters.temp_curve.Non_Brood_Diff)
            .Item(pointer, 2) = "Sys_TempCurve_Struct.Non_Brood_diff"
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            .Item(pointer, 3) = increase(pointer)

            ' The compensation percent is shown and read back without conversion and without a
            ' decimal format. It is checked as a plain 0 to 30.
            .Item(pointer, 0) = Language("Sys_TempCurve_Struct.Temp_Comp_Precent")
            .Item(pointer, 1) = m_structSystemParameters.temp_curve.Temp_Comp_Precent
            .Item(pointer, 2) = "Sys_TempCurve_Struct.Temp_Comp_Precent"
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_TempCurve_Struct.Fast_Cool_respond")
            .Item(pointer, 1) = DiffToView(m_structSystemParameters.temp_curve.Fast_Cool_Respond)
            .Item(pointer, 2) = "Sys_TempCurve_Struct.Fast_Cool_respond"
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            .Item(pointer, 3) = increase(pointer)
            header_rows_list.Insert(increase(header_pointer), pointer)
            .Item(pointer, 0) = Language("Sys_Param_Radiant_Header")
            ' A header row has a label and an empty value, and no key in column 2. This is why
            ' lookups by name never reach it.
            .Item(increase(pointer), 1) = ""


            .Item(pointer, 0) = Language("Sys_RadiantHeaters_Struct.Rad_Diff")
            .Item(pointer, 1) = DiffToView(m_structSystemParameters.rad.Rad_Diff)
            .Item(pointer, 2) = "Sys_RadiantHeaters_Struct.Rad_Diff"
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_RadiantHeaters_Struct.High_Rad_Diff")
            .Item(pointer, 1) = DiffToView(m_structSystemParameters.rad.High_Rad_Diff)
            .Item(pointer, 2) = "Sys_RadiantHeaters_Struct.High_Rad_Diff"
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_RadiantHeaters_Struct.Ignition_Rad_Time")
            ' Ignition time is a plain count in both directions and is validated from 0 to 240.
            .Item(pointer, 1) = m_structSystemParameters.rad.Ignition_Rad_Time
            .Item(pointer, 2) = "Sys_RadiantHeaters_Struct.Ignition_Rad_Time"
            .Item(pointer, 3) = increase(pointer)

            header_rows_list.Insert(increase(header_pointer), pointer)
            .Item(pointer, 0) = Language("Sys_Param_MinMax_Level_Header")
            .Item(increase(pointer), 1) = ""

            .Item(pointer, 0) = Language("Sys_MinMaxLevel_Struct.High_Level_Delay")
            ' Both level delays are plain numbers and share the 10 to 300 range in
            ' ValueValidationVer6.
            .Item(pointer, 1) = m_structSystemParameters.min_max_level.High_Level_Delay
            .Item(pointer, 2) = "Sys_MinMaxLevel_Struct.High_Level_Delay"
            .Item(pointer, 3) = increase(pointer)


            .Item(pointer, 0) = Language("Sys_MinMaxLevel_Struct.Low_Level_Delay")
            .Item(pointer, 1) = m_structSystemParameters.min_max_level.Low_Level_Delay
            .Item(pointer, 2) = "Sys_MinMaxLevel_Struct.Low_Level_Delay"
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_MinMaxLevel_Struct.Soft_Diff")
            .Item(pointer, 1) = DiffToView(m_structSystemParameters.min_max_level.Soft_Diff)
            .Item(pointer, 2) = "Sys_MinMaxLevel_Struct.Soft_Diff"
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_MinMaxLevel_Struct.Temp_Choice")
            ' The stored choice selects the text key directly, so Temp_Choice = 0 shows
            ' PPE_Min_Max_Combo0. The combo defined on this row lists the keys ending 0 to 2.
            .Item(pointer, 1) = Language("PPE_Min_Max_Combo" & m_structSystemParameters.min_max_level.Temp_Choice)
            .Item(pointer, 2) = "Sys_MinMaxLevel_Struct.Temp_Choice"
            .Item(pointer, 3) = pointer
            define_grid_cell_combo(increase(pointer), 2, "PPE_Min_Max_Combo", combo_rows, Nothing)
            header_rows_list.Insert(increase(header_pointer), pointer)
            .Item(pointer, 0) = Language("Sys_Param_Humidity_Header")
            .Item(increase(pointer), 1) = ""


            .Item(pointer, 0) = Language("Sys_Humidity_struct.Humidity_Hyst")
            ' Unlike the cool pad and fogger humidity hysteresis rows, this row is not added to
            ' Decimal_rows, so it shows as a whole number.
            .Item(pointer, 1) = m_structSystemParameters.humidity.Humidity_Hyst
            .Item(pointer, 2) = "Sys_Humidity_struct.Humidity_Hyst"
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_Humidity_struct.Out_T_Heater_Diff")
            .Item(pointer, 1) = DiffToView(m_structSystemParameters.humidity.Out_T_Heater_Diff)
            .Item(pointer, 2) = "Sys_Humidity_struct.Out_T_Heater_Diff"
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_Humidity_struct.Stop_Heater_Diff")
            .Item(pointer, 1) = DiffToView(m_structSystemParameters.humidity.Stop_Heater_Diff)
            .Item(pointer, 2) = "Sys_Humidity_struct.Stop_Heater_Diff"
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            .Item(pointer, 3) = increase(pointer)

            ' When the CO2 block is present, every row after it moves down by two. Readback and
            ' validation look rows up by key, so only the row numbers below this point change.
            If m_boolDisplayCO2 = True Then
                header_rows_list.Insert(increase(header_pointer), pointer)
                .Item(pointer, 0) = Language("Sys_Param_CO2_Header")
                .Item(increase(pointer), 1) = ""

                .Item(pointer, 0) = Language("Sys_CO2Level_Struct.CO2TreatmentBelowHeat")
                ' The combo for this row lists only items 0 and 1, while the Min_If_Heater combo
                ' uses last index 2 with the same prefix.
                .Item(pointer, 1) = Language("PPE_Combo_Yes_No" & m_intCO2TreatmentBelowHeat)
                .Item(pointer, 2) = "Sys_CO2Level_Struct.CO2TreatmentBelowHeat"
                .Item(pointer, 3) = pointer
                define_grid_cell_combo(increase(pointer), 1, "PPE_Combo_Yes_No", combo_rows, Nothing)
            End If

            header_rows_list.Insert(increase(header_pointer), pointer)
            .Item(pointer, 0) = Language("Sys_Param_Pressuer_Header")
            .Item(increase(pointer), 1) = ""


            .Item(pointer, 0) = Language("Sys_StaticPressure_Struct.Wind_Gust")
            .Item(pointer, 1) = m_structSystemParameters.pressure.Wind_Gust
            .Item(pointer, 2) = "Sys_StaticPressure_Struct.Wind_Gust"
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_StaticPressure_Struct.Tunnel_press")
            ' Tunnel_Press and Transition_Tunnel are stored as numbers and shown as Yes/No text.
            ' UpdateStructVer6 reads them back from the display grid, not from this column.
            .Item(pointer, 1) = (Language("PPE_Combo_Yes_No" & m_structSystemParameters.pressure.Tunnel_Press))
            .Item(pointer, 2) = "Sys_StaticPressure_Struct.Tunnel_press"
            .Item(pointer, 3) = pointer
            define_grid_cell_combo(increase(pointer), 1, "PPE_Combo_Yes_No", combo_rows, Nothing)

            .Item(pointer, 0) = Language("Sys_StaticPressure_Struct.Transition_Tunnel")
            .Item(pointer, 1) = Language("PPE_Combo_Yes_No" & m_structSystemParameters.pressure.Transition_Tunnel)
            .Item(pointer, 2) = "Sys_StaticPressure_Struct.Transition_Tunnel"
            .Item(pointer, 3) = pointer
            define_grid_cell_combo(increase(pointer), 1, "PPE_Combo_Yes_No", combo_rows, Nothing)

            .Item(pointer, 0) = Language("Sys_StaticPressure_Struct.Pressure_Low_Temp")
            ' Absolute temperatures use TempToView instead of DiffToView and TempToTransmit on
            ' readback. Their limits of -20 to 50 are converted in the same way before the check.
            .Item(pointer, 1) = TempToView(m_structSystemParameters.pressure.Pressure_Low_Temp)
            .Item(pointer, 2) = "Sys_StaticPressure_Struct.Pressure_Low_Temp"
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_StaticPressure_Struct.Pressure_High_Temp")
            .Item(pointer, 1) = TempToView(m_structSystemParameters.pressure.Pressure_High_Temp)
            .Item(pointer, 2) = "Sys_StaticPressure_Struct.Pressure_High_Temp"
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_StaticPressure_Struct.Press_Emergency_Delay")
            .Item(pointer, 1) = m_structSystemParameters.pressure.Press_Emergency_Delay
            .Item(pointer, 2) = "Sys_StaticPressure_Struct.Press_Emergency_Delay"
            .Item(pointer, 3) = increase(pointer)

            ' Emergency_Open is checked from 0 to 100. Like the other plain pressure values, it is
            ' read back without conversion.
            .Item(pointer, 0) = Language("Sys_StaticPressure_Struct.Emergency_Open")
            .Item(pointer, 1) = m_structSystemParameters.pressure.Emergency_Open
            .Item(pointer, 2) = "Sys_StaticPressure_Struct.Emergency_Open"
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_StaticPressure_Struct.Min_Level_Low_Press")
            .Item(pointer, 1) = m_structSystemParameters.pressure.Min_Level_Low_Press
            .Item(pointer, 2) = "Sys_StaticPressure_Struct.Min_Level_Low_Press"
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_StaticPressure_Struct.Tunnel_Low_Press")
            .Item(pointer, 1) = m_structSystemParameters.pressure.Tunnel_Low_Press
            .Item(pointer, 2) = "Sys_StaticPressure_Struct.Tunnel_Low_Press"
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_StaticPressure_Struct.Press_Produce_Time")
            .Item(pointer, 1) = m_structSystemParameters.pressure.Press_Produce_Time
            .Item(pointer, 2) = "Sys_StaticPressure_Struct.Press_Produce_Time"
            .Item(pointer, 3) = increase(pointer)
            header_rows_list.Insert(increase(header_pointer), pointer)
            .Item(pointer, 0) = Language("Sys_Param_CurtainMinVentHeader")
            .Item(increase(pointer), 1) = ""

            curtain_str1 = " " & Language("natural_min_vent.Curtain")
            ' Twelve rows, one for each bit of natural_min_vent.Curtain. Each label joins the
            ' curtain number to the localized suffix.
            For i As Integer = 0 To 11

                ' i + 1 is worked out before the joins, because + binds tighter than &. So i = 0
                ' labels curtain 1, and i = 11 labels curtain 12.
                .Item(pointer, 0) = curtain_str & i + 1 & curtain_str1
                ' Each curtain row shows one bit of the Curtain mask, read as 0 or 1 and turned
                ' into the Yes/No text key. Bit i belongs to curtain i+1. For example, Curtain = 5
                ' shows curtains 1 and 3 as Yes and the other ten as No.
                .Item(pointer, 1) = Language("PPE_Combo_Yes_No" & (m_structSystemParameters.natural_min_vent.Curtain And 2 ^ i) / 2 ^ i)
                .Item(pointer, 2) = "natural_min_vent.Curtain" & i + 1
                .Item(pointer, 3) = pointer
                define_grid_cell_combo(increase(pointer), 2, "PPE_Combo_Yes_No", combo_rows, Nothing)

            Next
            header_rows_list.Insert(increase(header_pointer), pointer)
            .Item(pointer, 0) = Language("Sys_Param_Fan_Level_Header")
            .Item(increase(pointer), 1) = ""


            .Item(pointer, 0) = Language("Sys_VentLevels_Struct.Max_levels")
            ' The vent level counts are shown and read back as plain numbers. Each is checked on
            ' its own range, with no check between the first, last and tunnel levels.
            .Item(pointer, 1) = m_structSystemParameters.vent_levels.Max_levels
            .Item(pointer, 2) = "Sys_VentLevels_Struct.Max_levels"
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_VentLevels_Struct.First_Natural_Level")
            .Item(pointer, 1) = m_structSystemParameters.vent_levels.First_Natural_Level
            .Item(pointer, 2) = "Sys_VentLevels_Struct.First_Natural_Level"
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_VentLevels_Struct.Last_Natural_Level")
            .Item(pointer, 1) = m_structSystemParameters.vent_levels.Last_Natural_Level
            .Item(pointer, 2) = "Sys_VentLevels_Struct.Last_Natural_Level"
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_VentLevels_Struct.First_Tunnel_Level")
            .Item(pointer, 1) = m_structSystemParameters.vent_levels.First_Tunnel_Level
            .Item(pointer, 2) = "Sys_VentLevels_Struct.First_Tunnel_Level"
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_VentLevels_Struct.Max_Fan_To_Tunnel")
            .Item(pointer, 1) = m_structSystemParameters.vent_levels.Max_Fan_To_Tunnel
            .Item(pointer, 2) = "Sys_VentLevels_Struct.Max_Fan_To_Tunnel"
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_VentLevels_Struct.Diff_To_Exit_Tunnel")
            ' Diff_To_Exit_Tunnel is checked from 0.5 to 20 before conversion and shows one
            ' decimal in the grid.
            .Item(pointer, 1) = DiffToView(m_structSystemParameters.vent_levels.Diff_To_Exit_Tunnel)
            .Item(pointer, 2) = "Sys_VentLevels_Struct.Diff_To_Exit_Tunnel"
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_VentLevels_Struct.T_Out_To_Exit_Tunnel")
            .Item(pointer, 1) = DiffToView(m_structSystemParameters.vent_levels.T_Out_To_Exit_Tunnel)
            .Item(pointer, 2) = "Sys_VentLevels_Struct.T_Out_To_Exit_Tunnel"
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_VentLevels_Struct.Cycle_Time_Sec")
            .Item(pointer, 1) = m_structSystemParameters.vent_levels.Cycle_Time_Sec
            .Item(pointer, 2) = "Sys_VentLevels_Struct.Cycle_Time_Sec"
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_VentLevels_Struct.Tunnel_Exit_Delay")
            .Item(pointer, 1) = m_structSystemParameters.vent_levels.Tunnel_Exit_Delay
            .Item(pointer, 2) = "Sys_VentLevels_Struct.Tunnel_Exit_Delay"
            .Item(pointer, 3) = increase(pointer)
            header_rows_list.Insert(increase(header_pointer), pointer)
            .Item(pointer, 0) = Language("Sys_Param_Curtains_Header")
            .Item(increase(pointer), 1) = ""

            .Item(pointer, 0) = Language("Sys_CurtainsSetup_Struct.Curtain_Step")
            ' Curtain_Step is checked from 3 to 99, and TR_CurtStopFan below it from 0 to 999.
            ' Both are plain numbers.
            .Item(pointer, 1) = m_structSystemParameters.curtain_level.Curtain_Step
            .Item(pointer, 2) = "Sys_CurtainsSetup_Struct.Curtain_Step"
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_CurtainsSetup_Struct.TR_CurtStopFan")
            .Item(pointer, 1) = m_structSystemParameters.curtain_level.TR_CurtStopFan
            .Item(pointer, 2) = "Sys_CurtainsSetup_Struct.TR_CurtStopFan"
            .Item(pointer, 3) = increase(pointer)
            header_rows_list.Insert(increase(header_pointer), pointer)
            .Item(pointer, 0) = Language("Sys_Param_Cool_Pad_Header")
            .Item(increase(pointer), 1) = ""


            .Item(pointer, 0) = Language("Sys_CoolPad_Struct.Cool_Temp_Hyst")
            ' The cool pad temperature hysteresis goes through DiffToView, and its limits of 0.2
            ' to 10 are converted in the same way.
            .Item(pointer, 1) = DiffToView(m_structSystemParameters.cool_pad.Cool_Temp_Hyst)
            .Item(pointer, 2) = "Sys_CoolPad_Struct.Cool_Temp_Hyst"
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            .Item(pointer, 3) = increase(pointer)


            .Item(pointer, 0) = Language("Sys_CoolPad_Struct.Cool_Hum_Hyst")
            ' The humidity hysteresis is shown with one decimal without going through DiffToView,
            ' and it is read back without DiffToTransmit.
            .Item(pointer, 1) = String.Format("{0:0.0}", m_structSystemParameters.cool_pad.Cool_Hum_Hyst)
            .Item(pointer, 2) = "Sys_CoolPad_Struct.Cool_Hum_Hyst"
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_CoolPad_Struct.Cool_Flush_Time")
            ' Flush time is shown as a time string. FromTimeToNum in UpdateStructVer6 turns it
            ' back into the stored number.
            .Item(pointer, 1) = FromNumToTime(m_structSystemParameters.cool_pad.Cool_Flush_Time)
            .Item(pointer, 2) = "Sys_CoolPad_Struct.Cool_Flush_Time"
            .Item(pointer, 3) = increase(pointer)


            .Item(pointer, 0) = Language("Sys_CoolPad_Struct.Cool_Flush_Duration")
            ' Flush duration is a plain number, checked from 0 to 250 and read back without
            ' conversion.
            .Item(pointer, 1) = m_structSystemParameters.cool_pad.Cool_Flush_Duration
            .Item(pointer, 2) = "Sys_CoolPad_Struct.Cool_Flush_Duration"
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_CoolPad_Struct.Cool_Min_Level")
            .Item(pointer, 1) = m_structSystemParameters.cool_pad.Cool_Min_Level
            .Item(pointer, 2) = "Sys_CoolPad_Struct.Cool_Min_Level"
            .Item(pointer, 3) = increase(pointer)
            header_rows_list.Insert(increase(header_pointer), pointer)
            .Item(pointer, 0) = Language("Sys_Param_Foggers_Header")
            .Item(increase(pointer), 1) = ""


            .Item(pointer, 0) = Language("Sys_Foggers_Struct.Foog_Temp_Hyst")
            .Item(pointer, 1) = DiffToView(m_structSystemParameters.foggers.Foog_Temp_Hyst)
            .Item(pointer, 2) = "Sys_Foggers_Struct.Foog_Temp_Hyst"
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            .Item(pointer, 3) = increase(pointer)


            .Item(pointer, 0) = Language("Sys_Foggers_Struct.Foog_Hum_Hyst")
            ' The fogger humidity hysteresis and both fogger levels are in Decimal_rows without
            ' any conversion, so a stored 5 shows as 5.0.
            .Item(pointer, 1) = m_structSystemParameters.foggers.Foog_Hum_Hyst
            .Item(pointer, 2) = "Sys_Foggers_Struct.Foog_Hum_Hyst"
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_Foggers_Struct.FoggMinLevel")
            ' ValueValidationVer6 checks the minimum and maximum levels against each other by
            ' these keys, so both key strings must stay exactly as written here.
            .Item(pointer, 1) = m_structSystemParameters.foggers.FoggMinLevel
            .Item(pointer, 2) = "Sys_Foggers_Struct.FoggMinLevel"
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_Foggers_Struct.FoggMaxLevel")
            .Item(pointer, 1) = m_structSystemParameters.foggers.FoggMaxLevel
            .Item(pointer, 2) = "Sys_Foggers_Struct.FoggMaxLevel"
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            .Item(pointer, 3) = increase(pointer)
            header_rows_list.Insert(increase(header_pointer), pointer)
            .Item(pointer, 0) = Language("Sys_Param_Lights_Header")
            .Item(increase(pointer), 1) = ""
            .Item(pointer, 0) = Language("Sys_Light_Struct.Sunrise")
            ' Sunrise and Sunset are plain numbers, both checked from 0 to 99.
            .Item(pointer, 1) = m_structSystemParameters.light.Sunrise
            .Item(pointer, 2) = "Sys_Light_Struct.Sunrise"

            .Item(pointer, 3) = increase(pointer)
            .Item(pointer, 0) = Language("Sys_Light_Struct.Sunset")
            .Item(pointer, 1) = m_structSystemParameters.light.Sunset
            .Item(pointer, 2) = "Sys_Light_Struct.Sunset"
            .Item(pointer, 3) = increase(pointer)

            header_rows_list.Insert(increase(header_pointer), pointer)
            .Item(pointer, 0) = Language("Sys_Param_Feed_Header")
            .Item(increase(pointer), 1) = ""

            .Item(pointer, 0) = Language("Sys_FeedInv_Struct.Active_Silo")
            ' Active_Silo picks its text key directly, so Active_Silo = 1 shows
            ' PPE_Set_Feed_Combo1. Like the other combos, it is read back from the display grid.
            .Item(pointer, 1) = Language("PPE_Set_Feed_Combo" & m_structSystemParameters.feed.Active_Silo)
            .Item(pointer, 2) = "Sys_FeedInv_Struct.Active_Silo"
            .Item(pointer, 3) = pointer
            define_grid_cell_combo(increase(pointer), 2, "PPE_Set_Feed_Combo", combo_rows, Nothing)

            '''''''''''''''''''''''''''''''
            ' Bin 1
            '''''''''''''''''''''''''''''''
            'Total Feed into bin

            .Item(pointer, 0) = Language("Sys_FeedInv_Struct.Total_Feed_In_Bin1")
            ' Feed inventory is shown in the user's weight unit and rounded to whole units, so any
            ' fraction is dropped from the display.
            .Item(pointer, 1) = String.Format("{0:0}", RoundNumber(CDbl(WeightToView(m_snlArrayFeedInventory(0))), 0))
            .Item(pointer, 2) = "Sys_FeedInv_Struct.Total_Feed_In_Bin1"
            .Item(pointer, 3) = increase(pointer)
            '''''''''''''''''''''''''''''
            ' Bin 2
            '''''''''''''''''''''''''''''''
            'Total Feed into bin

            .Item(pointer, 0) = Language("Sys_FeedInv_Struct.Total_Feed_In_Bin2")
            ' The display takes the bins from indices 0 and 1 of m_snlArrayFeedInventory, while
            ' UpdateStructVer6 writes them to FeedCon at indices 1 and 2.
            .Item(pointer, 1) = String.Format("{0:0}", RoundNumber(CDbl(WeightToView(m_snlArrayFeedInventory(1))), 0))
            .Item(pointer, 2) = "Sys_FeedInv_Struct.Total_Feed_In_Bin2"
            .Item(pointer, 3) = increase(pointer)

            header_rows_list.Insert(increase(header_pointer), pointer)
            .Item(pointer, 0) = Language("Sys_Param_Emergency_Header")
            .Item(increase(pointer), 1) = ""


            .Item(pointer, 0) = Language("Sys_EmergencySet_Struct.Back_High_Diff")
            ' These seven emergency rows follow the same order as the Sys_EmergencySet grid: high
            ' difference, low difference, the four MV values, then Fans_Delay.
            .Item(pointer, 1) = DiffToView(m_structSystemParameters.emergency.Back_High_Diff)
            .Item(pointer, 2) = "Sys_EmergencySet_Struct.Back_High_Diff"
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            .Item(pointer, 3) = increase(pointer)


            .Item(pointer, 0) = Language("Sys_EmergencySet_Struct.Backup_Low_Diff")
            .Item(pointer, 1) = DiffToView(m_structSystemParameters.emergency.Backup_Low_Diff)
            .Item(pointer, 2) = "Sys_EmergencySet_Struct.Backup_Low_Diff"
            Decimal_rows.Insert(increase(decimal_pointer), pointer)
            .Item(pointer, 3) = increase(pointer)


            .Item(pointer, 0) = Language("Sys_EmergencySet_Struct.MV_Day_1_On")
            .Item(pointer, 1) = m_structSystemParameters.emergency.MV_Day_1_On
            .Item(pointer, 2) = "Sys_EmergencySet_Struct.MV_Day_1_On"
            .Item(pointer, 3) = increase(pointer)
            .Item(pointer, 0) = Language("Sys_EmergencySet_Struct.MV_Day_1_Off")
            .Item(pointer, 1) = m_structSystemParameters.emergency.MV_Day_1_Off
            .Item(pointer, 2) = "Sys_EmergencySet_Struct.MV_Day_1_Off"
            .Item(pointer, 3) = increase(pointer)

            ' The Day 50 fields are shown and edited under the MV_Day_21 keys. The readback and
            ' the validation cases use those same keys.
            .Item(pointer, 0) = Language("Sys_EmergencySet_Struct.MV_Day_21_On")
            .Item(pointer, 1) = m_structSystemParameters.emergency.MV_Day_50_On
            .Item(pointer, 2) = "Sys_EmergencySet_Struct.MV_Day_21_On"
            .Item(pointer, 3) = increase(pointer)
            .Item(pointer, 0) = Language("Sys_EmergencySet_Struct.MV_Day_21_Off")
            .Item(pointer, 1) = m_structSystemParameters.emergency.MV_Day_50_Off
            .Item(pointer, 2) = "Sys_EmergencySet_Struct.MV_Day_21_Off"
            .Item(pointer, 3) = increase(pointer)

            .Item(pointer, 0) = Language("Sys_EmergencySet_Struct.Fans_Delay")
            .Item(pointer, 1) = m_structSystemParameters.emergency.Fans_Delay
            .Item(pointer, 2) = "Sys_EmergencySet_Struct.Fans_Delay"
            .Item(pointer, 3) = increase(pointer)
            header_rows_list.Insert(increase(header_pointer), pointer)
            .Item(pointer, 0) = Language("Sys_Param_Alarm_Header")
            .Item(increase(pointer), 1) = ""

            .Item(pointer, 0) = Language("Sys_Alarm_Setting_Struct.Advanced")
            ' Advanced is read back from the display grid by its key, and its combo lists items 0
            ' and 1.
            .Item(pointer, 1) = (Language("PPE_Combo_Yes_No" & m_structSystemParameters.alarm.Advanced))
            .Item(pointer, 2) = "Sys_Alarm_Setting_Struct.Advanced"
            .Item(pointer, 3) = pointer
            define_grid_cell_combo(increase(pointer), 1, "PPE_Combo_Yes_No", combo_rows, Nothing)

            header_rows_list.Insert(increase(header_pointer), pointer)
            ' The same header key labels both the min-vent section and this mode section, so the
            ' two headers read alike in the grid.
            .Item(pointer, 0) = Language("Sys_Param_CurtainMinVentHeader")
            .Item(increase(pointer), 1) = ""
            ' Only the suffix changes here. curtain_str still holds the curtain number prefix, so
            ' these labels differ from the min-vent rows by the suffix alone.
            curtain_str1 = " " & Language("Sys_CurtainsSetup_Struct.mode")

            ' Twelve mode rows, keyed "Sys_CurtainsSetup_Struct.mode1" to "mode12". Each is a
            ' combo whose last index is 7.
            For i As Integer = 0 To 11

                .Item(pointer, 0) = curtain_str & i + 1 & curtain_str1
                ' A stored mode of 1 shows PPE_Set_Curtain_Setup1, which is the first item the
                ' combo lists.
                .Item(pointer, 1) = Language("PPE_Set_Curtain_Setup" & m_structSystemParameters.curtain_setup.mode(i))
                .Item(pointer, 2) = "Sys_CurtainsSetup_Struct.mode" & i + 1
                .Item(pointer, 3) = pointer
                define_grid_cell_combo(increase(pointer), 7, "PPE_Set_Curtain_Setup", combo_rows, Nothing)

            Next
        End With
    End Sub



    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' AbortTransmit is never set here, so it keeps the value the caller passed in.
        If Table_Version = 6 Then UpdateStructVer6(dg_table, dg_display)
    End Sub

    ''' <summary>
    ''' Every value is found by its key in column 2, so row order does not matter here. Each key
    ''' string must still match the one written in UpdateDataGridVer6 exactly.
    ''' </summary>
    Private Sub UpdateStructVer6(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        ' This is a local with no initial value, so it starts at 0 on every call and the bit mask
        ' is built from scratch each time.
        Dim curtains_value As UShort
        Dim curtain_bit As UShort
        With dg_table
            ' DiffToTransmit undoes the DiffToView applied when the row was built. Every
            ' difference row is paired this way on the same key.
            m_structSystemParameters.temp_curve.Offset = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Offset"))
            m_structSystemParameters.temp_curve.Reminder = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Reminder"))
            m_structSystemParameters.temp_curve.Target_Hyst = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Target_Hyst"))
            m_structSystemParameters.temp_curve.Heater_Hyst = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Heater_Hyst"))
            m_structSystemParameters.temp_curve.High_Heater_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.High_Heater_Diff"))
            m_structSystemParameters.temp_curve.Non_Brood_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Non_Brood_diff"))
            m_structSystemParameters.temp_curve.Fast_Cool_Respond = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Fast_Cool_respond"))
            ' Plain numeric rows are stored as read, with no unit conversion, because none was
            ' applied when they were displayed.
            m_structSystemParameters.temp_curve.Temp_Comp_Precent = GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Temp_Comp_Precent")
            ' Combo values are read from the display grid, because column 1 of dg_table holds
            ' localized text rather than the number.
            m_structSystemParameters.temp_curve.Min_If_Heater = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_TempCurve_Struct.Min_If_Heater"), 1)

            m_structSystemParameters.rad.Rad_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.Rad_Diff"))
            m_structSystemParameters.rad.High_Rad_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.High_Rad_Diff"))
            m_structSystemParameters.rad.Ignition_Rad_Time = GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.Ignition_Rad_Time")


            m_structSystemParameters.humidity.Humidity_Hyst = GetValueFromGridByName(dg_table, "Sys_Humidity_struct.Humidity_Hyst")
            m_structSystemParameters.humidity.Out_T_Heater_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_Humidity_struct.Out_T_Heater_Diff"))
            m_structSystemParameters.humidity.Stop_Heater_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_Humidity_struct.Stop_Heater_Diff"))

            If m_boolDisplayCO2 = True Then m_structSystemParameters.min_max_level.Temp_Choice = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_CO2Level_Struct.CO2TreatmentBelowHeat"), 1)
            m_structSystemParameters.min_max_level.Soft_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_MinMaxLevel_Struct.Soft_Diff"))
            m_structSystemParameters.min_max_level.Temp_Choice = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_MinMaxLevel_Struct.Temp_Choice"), 1)
            m_structSystemParameters.min_max_level.High_Level_Delay = GetValueFromGridByName(dg_table, "Sys_MinMaxLevel_Struct.High_Level_Delay")
            m_structSystemParameters.min_max_level.Low_Level_Delay = GetValueFromGridByName(dg_table, "Sys_MinMaxLevel_Struct.Low_Level_Delay")

            m_structSystemParameters.pressure.Wind_Gust = GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Wind_Gust")
            m_structSystemParameters.pressure.Tunnel_Press = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.Tunnel_press"), 1)
            m_structSystemParameters.pressure.Transition_Tunnel = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.Transition_Tunnel"), 1)
            ' TempToTransmit pairs with the TempToView used for these two rows when the grid was
            ' built.
            m_structSystemParameters.pressure.Pressure_Low_Temp = TempToTransmit(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Pressure_Low_Temp"))
            m_structSystemParameters.pressure.Pressure_High_Temp = TempToTransmit(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Pressure_High_Temp"))
            m_structSystemParameters.pressure.Press_Emergency_Delay = GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Press_Emergency_Delay")
            m_structSystemParameters.pressure.Emergency_Open = GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Emergency_Open")
            m_structSystemParameters.pressure.Min_Level_Low_Press = GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Min_Level_Low_Press")
            m_structSystemParameters.pressure.Tunnel_Low_Press = GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Tunnel_Low_Press")
            m_structSystemParameters.pressure.Press_Produce_Time = GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Press_Produce_Time")

            ' This loop must use the same twelve keys as the display loop,
            ' "natural_min_vent.Curtain1" to "natural_min_vent.Curtain12". A key that differs
            ' returns no row, and that curtain's bit is lost.
            For i As Integer = 0 To 11

                ' The combo index (0 for No, 1 for Yes) is used as the bit for curtain i+1. For
                ' example, Yes on curtains 1 and 3 gives 1 + 4 = 5. Twelve bits reach at most
                ' 4095, so the sum fits in a UShort.
                curtain_bit = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "natural_min_vent.Curtain" & i + 1), 1))
                ' In Visual Basic ^ gives a Double, so each step is worked out as a Double, and
                ' CUShort turns the running total back into an integer.
                curtains_value = CUShort(curtains_value + curtain_bit * 2 ^ i)
            Next
            ' The whole mask is stored once, after all twelve rows are read, and replaces the
            ' previous value instead of merging bits into it.
            m_structSystemParameters.natural_min_vent.Curtain = curtains_value

            m_structSystemParameters.vent_levels.Max_levels = GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Max_levels")
            m_structSystemParameters.vent_levels.First_Natural_Level = GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.First_Natural_Level")
            m_structSystemParameters.vent_levels.Last_Natural_Level = GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Last_Natural_Level")
            m_structSystemParameters.vent_levels.First_Tunnel_Level = GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.First_Tunnel_Level")
            m_structSystemParameters.vent_levels.Max_Fan_To_Tunnel = GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Max_Fan_To_Tunnel")
            m_structSystemParameters.vent_levels.Diff_To_Exit_Tunnel = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Diff_To_Exit_Tunnel"))
            m_structSystemParameters.vent_levels.T_Out_To_Exit_Tunnel = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.T_Out_To_Exit_Tunnel"))
            m_structSystemParameters.vent_levels.Cycle_Time_Sec = GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Cycle_Time_Sec")
            m_structSystemParameters.vent_levels.Tunnel_Exit_Delay = GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Tunnel_Exit_Delay")

            m_structSystemParameters.curtain_level.Curtain_Step = GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Curtain_Step")
            m_structSystemParameters.curtain_level.TR_CurtStopFan = GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.TR_CurtStopFan")

            m_structSystemParameters.cool_pad.Cool_Temp_Hyst = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Temp_Hyst"))
            m_structSystemParameters.cool_pad.Cool_Hum_Hyst = GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Hum_Hyst")
            ' This pairs with FromNumToTime in the display, so the cell must keep the time format
            ' produced there.
            m_structSystemParameters.cool_pad.Cool_Flush_Time = FromTimeToNum(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Flush_Time"))
            m_structSystemParameters.cool_pad.Cool_Flush_Duration = GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Flush_Duration")
            m_structSystemParameters.cool_pad.Cool_Min_Level = GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Min_Level")

            m_structSystemParameters.foggers.Foog_Temp_Hyst = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.Foog_Temp_Hyst"))
            m_structSystemParameters.foggers.Foog_Hum_Hyst = GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.Foog_Hum_Hyst")
            m_structSystemParameters.foggers.FoggMinLevel = GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.FoggMinLevel")
            m_structSystemParameters.foggers.FoggMaxLevel = GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.FoggMaxLevel")


            m_structSystemParameters.light.Sunrise = GetValueFromGridByName(dg_table, "Sys_Light_Struct.Sunrise")
            m_structSystemParameters.light.Sunset = GetValueFromGridByName(dg_table, "Sys_Light_Struct.Sunset")

            ' Silo weight
            If m_objFeedCon Is Nothing = False Then
                m_objFeedCon(1) = WeightToTransmit(GetValueFromGridByName(dg_table, "Sys_FeedInv_Struct.Total_Feed_In_Bin1"))
                ' Bin weights are written into FeedCon by index, 1 and 2, and not into this table's
                ' structure. They reach the controller through FeedCon's own transmit in TransmitData.
                m_objFeedCon(2) = WeightToTransmit(GetValueFromGridByName(dg_table, "Sys_FeedInv_Struct.Total_Feed_In_Bin2"))
            End If
            ' Active_Silo comes from the display grid like the other combos, so the stored number
            ' is the position of the selected item.
            m_structSystemParameters.feed.Active_Silo = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_FeedInv_Struct.Active_Silo"), 1)

            m_structSystemParameters.emergency.Back_High_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Back_High_Diff"))
            m_structSystemParameters.emergency.Backup_Low_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Backup_Low_Diff"))
            ' The Day 1 values are read back under their own keys without conversion. Both Day 1
            ' rows share the 0 to 999 range.
            m_structSystemParameters.emergency.MV_Day_1_On = GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_1_On")
            m_structSystemParameters.emergency.MV_Day_1_Off = GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_1_Off")
            ' These keys must stay the same as the MV_Day_21 keys used in UpdateDataGridVer6 and
            ' ValueValidationVer6.
            m_structSystemParameters.emergency.MV_Day_50_On = GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_21_On")
            m_structSystemParameters.emergency.MV_Day_50_Off = GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_21_Off")
            m_structSystemParameters.emergency.Fans_Delay = GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Fans_Delay")

            m_structSystemParameters.alarm.Advanced = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Alarm_Setting_Struct.Advanced"), 1)

            For i As Integer = 0 To 11

                m_structSystemParameters.curtain_setup.mode(i) = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.mode" & i + 1), 1)
                ' The combo gives a zero-based index, while the stored mode counts from 1. The
                ' combo items are named "PPE_Set_Curtain_Setup1" and up, and the display looks up
                ' mode(i) directly. So index 0 is stored as mode 1.
                m_structSystemParameters.curtain_setup.mode(i) += 1

            Next


            ' The CO2 setting is stored back only for a 162-byte table, which matches the size
            ' under which CopyDataVer6 converts that byte.
            If m_intTotalTableDataSize = 162 Then m_intCO2TreatmentBelowHeat = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_CO2Level_Struct.CO2TreatmentBelowHeat"), 1)

        End With

    End Sub


    ''' <summary>
    ''' Versions other than 6 are not validated, so their edited cells keep whatever was typed.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 6 Then ValueValidationVer6(row_num, col_num, dg_table)
    End Sub

    ''' <summary>
    ''' An edited cell goes through these steps in order. An empty cell is restored, combo rows
    ''' leave, non-numeric input is restored, and then the key in column 2 picks the limits for a
    ''' range check. Only a value that passes every step is copied into help_array, and that copy is
    ''' what the next failed edit of the cell falls back to.
    ''' </summary>
    Private Sub ValueValidationVer6(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min As Object
        Dim max As Object
        Dim value_name As String
        Dim max_level_row As Integer
        ' Both limits start at 0, so a key that matches no Case below leaves the range at 0 to 0,
        ' and only 0 passes.
        min = 0
        max = 0

        Dim cell_value As Object = dg_table.Item(row_num, col_num)
        ' An empty cell gets back its last accepted value from help_array, with no message shown.
        If cell_value.ToString = "" Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Combo rows hold text from a fixed list and skip the numeric and range checks.
        If Utilities.row_is_combo(row_num, combo_rows) Then Exit Sub
        ' A value that fails either the minus-sign check or the numeric check is put back to its
        ' last accepted value.
        If Utilities.CheckMinus(cell_value) = False Or IsNumeric(cell_value) = False Then  'if value is not number
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' The column 2 key selects the range. Temperature and difference limits are passed through
        ' DiffToView or TempToView, so the check is made in the units the user sees.
        value_name = dg_table.Item(row_num, 2)
        Select Case value_name
            Case "Sys_TempCurve_Struct.Offset"
                ' Apart from Non_Brood_diff, Offset is the only temperature-curve value allowed
                ' below zero. Its range is -5.5 to 5.5 before conversion.
                max = DiffToView(5.5)
                min = DiffToView(-5.5)
            Case "Sys_TempCurve_Struct.Reminder"
                max = DiffToView(55)
                min = DiffToView(0)
            ' Both hysteresis values share 0.2 to 10 in stored units, and the lower limit keeps
            ' them above zero.
            Case "Sys_TempCurve_Struct.Target_Hyst", "Sys_TempCurve_Struct.Heater_Hyst"
                max = DiffToView(10)
                min = DiffToView(0.2)

            Case "Sys_TempCurve_Struct.High_Heater_Diff"
                max = DiffToView(10)
                min = DiffToView(0)
            Case "Sys_TempCurve_Struct.Temp_Comp_Precent"
                max = 30
                min = 0
            Case "Sys_TempCurve_Struct.Fast_Cool_respond"
                max = DiffToView(10)
                min = DiffToView(0.5)
            Case "Sys_TempCurve_Struct.Non_Brood_diff"
                max = DiffToView(10)
                min = DiffToView(-55)
            Case "Sys_RadiantHeaters_Struct.Rad_Diff"
                max = DiffToView(10)
                min = DiffToView(-10)
            Case "Sys_RadiantHeaters_Struct.High_Rad_Diff"
                max = DiffToView(10)
                min = DiffToView(0)
            Case "Sys_RadiantHeaters_Struct.Ignition_Rad_Time"
                max = 240
                min = 0

            Case "Sys_Humidity_struct.Humidity_Hyst"
                ' Humidity_Hyst has no conversion. Entering 0 fails the 1 to 10 check, shows the
                ' limits and restores the last accepted value.
                max = 10
                min = 1
            Case "Sys_Humidity_struct.Out_T_Heater_Diff"
                min = DiffToView(0)
                max = DiffToView(55.5)
            Case "Sys_Humidity_struct.Stop_Heater_Diff"
                min = DiffToView(-5.5)
                max = DiffToView(20)

            Case "Sys_MinMaxLevel_Struct.High_Level_Delay", "Sys_MinMaxLevel_Struct.Low_Level_Delay"
                max = 300
                min = 10
            Case "Sys_MinMaxLevel_Struct.Soft_Diff"
                max = DiffToView(50)
                min = DiffToView(0)
            Case "Sys_StaticPressure_Struct.Wind_Gust"
                max = 60
                min = 0
            Case "Sys_StaticPressure_Struct.Pressure_Low_Temp", "Sys_StaticPressure_Struct.Pressure_High_Temp"
                min = TempToView(-20)
                max = TempToView(50)
            ' Press_Emergency_Delay goes from 10 to 600, and Press_Produce_Time below it from 6 to
            ' 20. Neither one is converted.
            Case "Sys_StaticPressure_Struct.Press_Emergency_Delay"
                max = 600
                min = 10
            Case "Sys_StaticPressure_Struct.Emergency_Open"
                max = 100
                min = 0
            Case "Sys_StaticPressure_Struct.Min_Level_Low_Press", "Sys_StaticPressure_Struct.Tunnel_Low_Press"
                max = 30
                min = 0
            Case "Sys_StaticPressure_Struct.Press_Produce_Time"
                max = 20
                min = 6
            Case "Sys_VentLevels_Struct.Max_levels"
                max = 30
                min = 1
            Case "Sys_VentLevels_Struct.First_Natural_Level", "Sys_VentLevels_Struct.Last_Natural_Level", "Sys_VentLevels_Struct.First_Tunnel_Level"
                max = 30
                min = 0

            Case "Sys_VentLevels_Struct.Max_Fan_To_Tunnel"
                max = 20
                min = 0
            ' The outside temperature difference for leaving tunnel may be negative, from -50 to
            ' 50 before conversion.
            Case "Sys_VentLevels_Struct.Diff_To_Exit_Tunnel"
                max = DiffToView(20)
                min = DiffToView(0.5)
            Case "Sys_VentLevels_Struct.T_Out_To_Exit_Tunnel"
                max = DiffToView(50)
                min = DiffToView(-50)
            Case "Sys_VentLevels_Struct.Cycle_Time_Sec"
                max = 999
                min = 0
            Case "Sys_VentLevels_Struct.Tunnel_Exit_Delay"
                max = 300
                min = 1
            Case "Sys_CurtainsSetup_Struct.Curtain_Step"
                max = 99
                min = 3
            Case "Sys_CurtainsSetup_Struct.TR_CurtStopFan"
                max = 999
                min = 0
            Case "Sys_CoolPad_Struct.Cool_Temp_Hyst"
                max = DiffToView(10)
                min = DiffToView(0.2)
            ' The cool pad and fogger humidity hysteresis are plain 1 to 10 ranges, matching their
            ' unconverted display.
            Case "Sys_CoolPad_Struct.Cool_Hum_Hyst"
                max = 10
                min = 1
            Case "Sys_CoolPad_Struct.Cool_Flush_Duration"
                max = 250
                min = 0
            Case "Sys_CoolPad_Struct.Cool_Min_Level"
                max = 30
                min = 0
            Case "Sys_Foggers_Struct.Foog_Temp_Hyst"
                max = DiffToView(10)
                min = DiffToView(0.2)
            Case "Sys_Foggers_Struct.Foog_Hum_Hyst"
                max = 10
                min = 1
            Case "Sys_Foggers_Struct.FoggMinLevel"
                max = 30
                min = 0
                ' A valid fogger minimum above the current maximum also raises the maximum to the
                ' same value. Both cells are recorded as accepted, and the method returns early.
                ' This keeps FoggMinLevel no greater than FoggMaxLevel.
                If Utilities.CheckMinMaxValue(cell_value, min, max) Then
                    ' The maximum row is found by its key, so raising it works wherever the fogger
                    ' rows sit in the grid.
                    max_level_row = Utilities.GetRowNumFromGridByName(dg_table, "Sys_Foggers_Struct.FoggMaxLevel")
                    ' Val is used on both sides so that the two cells are compared as numbers, not
                    ' as text.
                    If Val(GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.FoggMaxLevel")) < Val(cell_value) Then
                        ' For example, with the maximum at 10 and a new minimum of 15, the maximum
                        ' cell also becomes 15. With a new minimum of 5 the condition is false,
                        ' and the method goes on to the common range check below, which passes
                        ' with the same 0 to 30 limits and records the value.
                        dg_table.Item(max_level_row, col_num) = cell_value
                        help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
                        help_array(max_level_row, col_num) = dg_table.Item(max_level_row, col_num)
                        Exit Sub
                    End If
                Else ' if value not in the range 
                    ' An out-of-range minimum ends here, so the common check at the end never runs
                    ' for it.
                    ShowMinMaxMsg(Language("PPE_Message3"), min, max)
                    dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub

                End If

            Case "Sys_Foggers_Struct.FoggMaxLevel"
                max = 30
                ' The lower limit for the maximum is the current minimum cell, so the maximum can
                ' never be set below the minimum.
                min = GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.FoggMinLevel")

            Case "Sys_Light_Struct.Sunrise", "Sys_Light_Struct.Sunset"
                max = 99
                min = 0

            Case "Sys_FeedInv_Struct.Total_Feed_In_Bin1", "Sys_FeedInv_Struct.Total_Feed_In_Bin2"

                ' Bin weights may be negative, down to -99999. The upper limit depends on the
                ' weight unit: 220258 in general and 99999 when the unit is kg.
                min = -99999
                max = 220258
                ' The kg limit replaces the general one only when weight_unit is Kg_. The lower
                ' limit stays at -99999 in every unit.
                If weight_unit = WeightUnits.Kg_ Then max = 99999


            ' The upper difference is limited to 0 through DiffToView(25). Its lower limit is a
            ' plain 0 and is not converted.
            Case "Sys_EmergencySet_Struct.Back_High_Diff"
                max = DiffToView(25)
                min = 0

            ' The lower backup difference can only be zero or negative, down to DiffToView(-25).
            Case "Sys_EmergencySet_Struct.Backup_Low_Diff"
                max = 0
                min = DiffToView(-25)

            ' The Day 21 keys stand for the Day 50 fields, so all four MV rows share 0 to 999.
            Case "Sys_EmergencySet_Struct.MV_Day_1_On", "Sys_EmergencySet_Struct.MV_Day_1_Off", "Sys_EmergencySet_Struct.MV_Day_21_On", "Sys_EmergencySet_Struct.MV_Day_21_Off"
                max = 999
                min = 0
            Case "Sys_EmergencySet_Struct.Fans_Delay"

                ' Fans_Delay takes 0 to 250, the same range the Sys_EmergencySet grid uses.
                max = 250
                min = 0
        End Select

        ' On success the value becomes the new fallback in help_array. On failure the cell is
        ' restored from it.
        If Not Utilities.CheckMinMaxValue(cell_value, min, max) Then 'if value is not in the range 
            ' The message shows the limits just used, so for the fogger maximum it gives the
            ' current minimum cell as the lower limit.
            ShowMinMaxMsg(Language("PPE_Message3"), min, max)
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
        Else
            ' The accepted value is stored as typed, without conversion, so a later restore puts
            ' back exactly what the user entered.
            help_array(row_num, col_num) = cell_value
        End If
    End Sub

    ''' <summary>
    ''' The result starts as False and becomes True on the first match, then stays True for the rest
    ''' of the loop. m_objScaleLayout is indexed without a Nothing check, so a ScaleLayout must be
    ''' among the related objects passed to InitializeTable before this runs.
    ''' </summary>
    Private Function feed_bin_define() As Boolean
        feed_bin_define = False
        ' All four layout entries are checked, and any one matching bin type makes the result
        ' True.
        For i As Integer = 0 To 3
            ' Or evaluates both comparisons, so each entry is read twice whether or not the first
            ' comparison matches.
            If m_objScaleLayout(i) = ScaleType.Feed_Bin_Scale Or m_objScaleLayout(i) = ScaleType.Actual_Feed_Bin_Scale Then feed_bin_define = True
        Next

    End Function

End Class
