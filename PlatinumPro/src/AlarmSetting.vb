' Presents a controller's alarm settings as a two-column label/value grid and carries edits back
' into a flat parameter record. CopyData moves every field of the record to or from the shared
' conversion buffer in one fixed sequence. It also reads the alarm mode from the related
' Sys_Alarm_Setting object that InitializeTable found. That mode and the platform type decide how
' many rows SetRowsAndColsNum reserves and which rows ConvertDataFromStructureToDataTable writes;
' the conversion also records header, combo and one-decimal rows in lists that
' PrepareGridForDisplay then applies. UpdateStruct reverses the path, finding each value by the
' parameter key stored in column 2, so the keys written and the keys looked up must stay
' identical.
Imports DalnoMex

Public Class AlarmSetting
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Related object that supplies AlarmMode. It is assigned in InitializeTable and read at the
    ''' end of every CopyData, so a Sys_Alarm_Setting must have been found first; otherwise the
    ''' access throws and CopyData's catch shows the message.
    ''' </summary>
    Private m_objSysAlarmSetting As Ralsator.Sys_Alarm_Setting
    ''' <summary>
    ''' The record all methods share: CopyData fills or empties it, the conversion reads it into the
    ''' grid, and UpdateStruct writes grid values back into it. InitializeTable replaces it with a
    ''' fresh instance, dropping any values held before.
    ''' </summary>
    Private m_objAlarmSettingParameters As AlarmSetting_Struct

    ''' <summary>
    ''' Field order here matches the order in which CopyData transfers the fields one after another
    ''' with a running index. Adding, removing or reordering a field means changing CopyData in
    ''' step. Dummy is transferred like any other byte and keeps the later fields at their
    ''' positions.
    ''' </summary>
    Private Class AlarmSetting_Struct
        Public Alarm_Reminder As Byte
        Public Alarm_test_day As Byte
        Public Feed_OverFlow_Delay_min As Byte
        Public Feed_OverFlow_Relay As Byte
        Public OverFlow_Light As Byte
        Public OverFlow_Delay As Byte
        Public OverFlow_ExDelay As Byte
        Public Shortage_Light As Byte
        Public Shortage_Delay As Byte
        ''' <summary>
        ''' Four relay bytes, indices 0 to 3. CopyData always moves all four, but the grid shows
        ''' only indices 0 and 1 when the platform type is 1103.
        ''' </summary>
        Public Dry_Alarm_Relay(3) As Byte
        Public Dummy As Byte
        Public Alarm_Delay As Short
        Public Alarm_Test_Begin As Short
        Public Alarm_Test_Sec As Short
        Public Dry_Alarm_Delay As Short
        Public Low_Feed_Begin As Short
        Public Low_Feed_End As Short
        Public Day1_Curve As Short
        Public Day2_Curve As Short
        Public Shortage_Begin As Short
        Public Shortage_End As Short

        Public Scales_AlarmFrom As Short
        Public Scales_AlarmTo As Short
        ''' <summary>
        ''' The three overflow thresholds, Fogger_Overflow and Shortage are held in tenths. The grid
        ''' shows the stored value divided by 10 and the update multiplies by 10, so a stored 125
        ''' appears as 12.5.
        ''' </summary>
        Public OverFlow_At1 As UShort
        Public OverFlow_At2 As UShort
        Public OverFlow_At_Night As UShort
        Public Auger_Empty_Cond_Delay As UShort
        Public Auger_Empty_Alarm As UShort
        Public Shortage As UShort
        Public Fogger_Overflow As UShort
        ''' <summary>
        ''' Four per-silo limits, indices 0 to 3. CopyData and both advanced-mode loops index it
        ''' from 0 to m_intNumberOfSilos - 1, so the silo count must not exceed four.
        ''' </summary>
        Public Low_Feed(3) As Single
        Public Circuit_Temp As Single
        Public Sens_Low_Alarm_Diff As Single
        Public Sens_High_Alarm_Diff As Single
        Public Sens_Low_Temp_Limit As Single
        Public Sens_high_Temp_Limit As Single


        ''' <summary>
        ''' Arrays get their sizes from their declarations, so the empty constructor needs no setup.
        ''' </summary>
        Public Sub New()
        End Sub
    End Class
    Private Structure combo_def
        Public grid_row As Int32   'datagrid row number
        Public nof_combo_rows As Integer         'number of rows for combo box
        Public type As String
        Public name As String

    End Structure
    Dim header_rows() As Byte  'the numbers of rows displayed as headers
    ''' <summary>
    ''' Grid rows to style as section headers. They are appended in row order during conversion and
    ''' applied by PrepareGridForDisplay.
    ''' </summary>
    Dim header_rows_list As New List(Of Integer)

    ''' <summary>
    ''' Items are read back as DalnoMex.combo_def in PrepareGridForDisplay.
    ''' </summary>
    Dim combo_rows As New List(Of Object)
    ''' <summary>
    ''' Row numbers whose value cell is shown with one decimal. They are filled during conversion
    ''' and read back through CInt by PrepareGridForDisplay.
    ''' </summary>
    Dim Decimal_rows As New List(Of Object)
    ''' <summary>
    ''' Alarm mode value that adds the advanced sections; any other mode value shows only the simple
    ''' rows.
    ''' </summary>
    Const ADVANCED As Byte = 1
    Dim m_intAlarmMode As Byte ' We need this in order to set table Rows num

    Dim m_intRowIndexForCombo As Integer = 0
    ''' <summary>
    ''' Next insert positions for header_rows_list and Decimal_rows. Each conversion resets them to
    ''' 0 and clears the lists at the same time, because List.Insert rejects an index beyond the
    ''' current count.
    ''' </summary>
    Dim m_intRowIndexForHeader As Integer = 0
    Dim m_intRowIndexForDecimal As Integer = 0

    ''' <summary>
    ''' Sets this table's command ID, hides the grid's column headers and enables send-to before any
    ''' data is loaded.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 59 'Update table command ID
        _ShowColumnsHeader = False
        Me.enable_send_to = True
    End Sub

    ''' <summary>
    ''' Takes the Sys_Alarm_Setting object, matched by its runtime type name, from the related
    ''' objects the base call stored. If several match, the last one wins; if none does, the field
    ''' stays Nothing. A new empty parameter record follows, so CopyData must run before the grid
    ''' can show real values.
    ''' </summary>
    Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "Sys_Alarm_Setting"
                    m_objSysAlarmSetting = _RelatedObjects(i)
            End Select
        Next
        m_objAlarmSettingParameters = New AlarmSetting_Struct
    End Sub

    ''' <summary>
    ''' Transfers the record to or from conv_buf in the direction given by data_direction, with
    ''' si_index as the running position that all converter calls share. The sequence is a fixed
    ''' layout: each call takes the next element, so one inserted or skipped call shifts every later
    ''' field. The alarm mode is refreshed at the end, so CopyData must precede SetRowsAndColsNum
    ''' and the conversion, which both branch on it.
    ''' </summary>
    Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim si_index As Int32 = 1 'running index used by utilities
        Try
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Alarm_Reminder, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Alarm_test_day, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Feed_OverFlow_Delay_min, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Feed_OverFlow_Relay, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.OverFlow_Light, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.OverFlow_Delay, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.OverFlow_ExDelay, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Shortage_Light, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Shortage_Delay, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Dry_Alarm_Relay(0), data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Dry_Alarm_Relay(1), data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Dry_Alarm_Relay(2), data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Dry_Alarm_Relay(3), data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Dummy, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Alarm_Delay, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Alarm_Test_Begin, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Alarm_Test_Sec, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Dry_Alarm_Delay, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Low_Feed_Begin, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Low_Feed_End, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Day1_Curve, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Day2_Curve, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Shortage_Begin, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Shortage_End, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Scales_AlarmFrom, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Scales_AlarmTo, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.OverFlow_At1, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.OverFlow_At2, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.OverFlow_At_Night, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Auger_Empty_Cond_Delay, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Auger_Empty_Alarm, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Shortage, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Fogger_Overflow, data_direction, si_index)
            ' Only as many silo limits as m_intNumberOfSilos are transferred, so the layout length
            ' depends on the silo count. With two silos, Low_Feed(0) and Low_Feed(1) move and
            ' Circuit_Temp follows directly after them.
            For i = 0 To m_intNumberOfSilos - 1
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Low_Feed(i), data_direction, si_index)
            Next
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Circuit_Temp, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Sens_Low_Alarm_Diff, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Sens_High_Alarm_Diff, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Sens_Low_Temp_Limit, data_direction, si_index)
            ElementConverterA(conv_buf, m_objAlarmSettingParameters.Sens_high_Temp_Limit, data_direction, si_index)
            ' This read comes last, after all the buffer work. An exception in any earlier call
            ' skips it and leaves the previous mode in place, and the catch shows the message
            ' instead of rethrowing.
            m_intAlarmMode = m_objSysAlarmSetting.AlarmMode
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Alarm Settings::CopyDataVer9")
        End Try
    End Sub
    ''' <summary>
    ''' Applies the row lists gathered by the last conversion to the display grid: column 0 holds
    ''' read-only label text and column 1 holds the values. It must run after
    ''' ConvertDataFromStructureToDataTable, since it only reads combo_rows, header_rows_list and
    ''' Decimal_rows. It returns True on every path.
    ''' </summary>
    Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        'set first column read only

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        Dim i As Integer

        Dim myDef As DalnoMex.combo_def
        ' The first pass turns each registered combo row's value cell into a combo cell; a second
        ' pass then fills the lists.
        For i = 0 To combo_rows.Count - 1
            myDef = combo_rows(i)
            dg_display.CellPresentation(myDef.grid_row, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        Next
        'add combo lists
        For i = 0 To combo_rows.Count - 1
            myDef = combo_rows(i)
            ' The loop bound is inclusive, giving nof_combo_rows + 1 entries. The weekday combo
            ' registered with 7 gets entries 0 to 7, and a yes/no combo registered with 1 gets two
            ' entries.
            For j = 0 To myDef.nof_combo_rows
                ' Weekday entries are looked up by enum name: the key is "WeekDays_" plus the
                ' WeekDays member name for j, and for a j with no matching member ToString yields
                ' the number itself. Other combos append the bare number, so "PP_Yes_No" with j =
                ' 1 becomes "PP_Yes_No1".
                If myDef.name = "WeekDays" Then
                    Dim myTemp As String
                    myTemp = myDef.name & "_" & CType(j, WeekDays).ToString
                    dg_display.ComboCellList(myDef.grid_row, 1) = Language.Item(myTemp)
                Else
                    dg_display.ComboCellList(myDef.grid_row, 1) = Language.Item(myDef.name & j)
                End If
            Next
        Next

        'add Header Rows
        For i = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list.Item(i), 0)
        Next
        ' The format "{0:0.0}" shows one decimal place, so 12.34 appears as 12.3.
        For i = 0 To Decimal_rows.Count - 1
            dg_display.CellFormat(CInt(Decimal_rows(i)), 1) = "{0:0.0}"   'tempOffset
        Next

        Return True

    End Function


    ''' <summary>
    ''' These counts must match exactly the rows that ConvertDataFromStructureToDataTable writes. In
    ''' simple mode there are 14 rows for platform type 1103 and 17 otherwise; the extra three are
    ''' the auger-empty header and its two rows. Five table columns exist but only two are
    ''' displayed.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2
        If m_enumPlatinumType = 1103 Then
            m_intTableTotalRows = 14
        Else
            m_intTableTotalRows = 17
        End If


        ' Advanced mode replaces the simple count rather than adding to it, since the totals
        ' already include the simple rows. For type 1103 the advanced sections add 28 rows plus
        ' one per silo, so one silo gives 14 + 29 = 43. Other types add two more relay rows: 17 +
        ' 31 = 48. Each further silo adds one limit row, hence the silo count minus one.
        If m_intAlarmMode = ADVANCED Then
            If m_enumPlatinumType = 1103 Then
                m_intTableTotalRows = 43
            Else
                m_intTableTotalRows = 48
            End If

            m_intTableTotalRows += (m_intNumberOfSilos - 1)
        End If

    End Sub

    ''' <summary>
    ''' Writes one grid row per setting: column 0 is the translated label, column 1 the display
    ''' value, column 2 the parameter key that UpdateStruct searches for, and column 3 the row
    ''' number. i is the write cursor, and increase returns its current value and then advances it,
    ''' so the last write of each row moves i to the next row. Lists and cursors are reset first so
    ''' that a repeated conversion does not stack entries from an earlier one.
    ''' </summary>
    Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim i As Integer = 0
        header_rows_list.Clear()
        combo_rows.Clear()
        Decimal_rows.Clear()
        m_intRowIndexForCombo = 0
        m_intRowIndexForHeader = 0
        m_intRowIndexForDecimal = 0
        Try
            With dg_table
                'simple mode
                'alarm Settings
                .Value(i, 0) = Language.Item("AlarmSettingParameters.Alarm_Delay")
                .Value(i, 1) = String.Format(m_objAlarmSettingParameters.Alarm_Delay, "0")
                .Value(i, 2) = "AlarmSettingParameters.Alarm_Delay"
                .Value(i, 3) = increase(i)

                .Value(i, 0) = Language.Item("AlarmSettingParameters.Alarm_Reminder")
                .Value(i, 1) = String.Format(m_objAlarmSettingParameters.Alarm_Reminder, "0")
                .Value(i, 2) = "AlarmSettingParameters.Alarm_Reminder"
                .Value(i, 3) = increase(i)

                ' A header row gets its label in column 0, a blank value and no key, so no key
                ' lookup ever lands on it. Its row number goes into the header list at the next
                ' list position.
                header_rows_list.Insert(increase(m_intRowIndexForHeader), i)
                .Value(i, 0) = Language.Item("AlarmSetting_SensorHeader")
                .Value(increase(i), 1) = ""

                .Value(i, 0) = Language.Item("AlarmSettingParameters.Sens_Low_Temp_Limit")
                Dim m_stTempOffset As String = TempToView(m_objAlarmSettingParameters.Sens_Low_Temp_Limit, False)
                ' A stored zero is forced to show "32.0" whenever the unit is Fahrenheit, whatever
                ' TempToView returns for it.
                If m_objAlarmSettingParameters.Sens_Low_Temp_Limit = 0 And temp_unit = TempUnits.F Then m_stTempOffset = "32.0"
                .Value(i, 1) = m_stTempOffset
                .Value(i, 2) = "AlarmSettingParameters.Sens_Low_Temp_Limit"
                ' The row is recorded as a one-decimal row before the cursor moves, so the saved
                ' number is this row's own index.
                Decimal_rows.Insert(increase(m_intRowIndexForDecimal), i)
                .Value(i, 3) = increase(i)

                .Value(i, 0) = Language.Item("AlarmSettingParameters.Sens_high_Temp_Limit")
                .Value(i, 1) = TempToView(m_objAlarmSettingParameters.Sens_high_Temp_Limit, False)
                .Value(i, 2) = "AlarmSettingParameters.Sens_high_Temp_Limit"
                Decimal_rows.Insert(increase(m_intRowIndexForDecimal), i)
                .Value(i, 3) = increase(i)

                .Value(i, 0) = Language.Item("AlarmSettingParameters.Sens_Low_Alarm_Diff")
                ' Differences go through DiffToView rather than TempToView, and UpdateStruct
                ' reverses them with the matching DiffToTransmit.
                .Value(i, 1) = DiffToView(m_objAlarmSettingParameters.Sens_Low_Alarm_Diff)
                .Value(i, 2) = "AlarmSettingParameters.Sens_Low_Alarm_Diff"
                Decimal_rows.Insert(increase(m_intRowIndexForDecimal), i)
                .Value(i, 3) = increase(i)

                .Value(i, 0) = Language.Item("AlarmSettingParameters.Sens_High_Alarm_Diff")
                .Value(i, 1) = DiffToView(m_objAlarmSettingParameters.Sens_High_Alarm_Diff)
                .Value(i, 2) = "AlarmSettingParameters.Sens_High_Alarm_Diff"
                Decimal_rows.Insert(increase(m_intRowIndexForDecimal), i)
                .Value(i, 3) = increase(i)

                'alarm test
                header_rows_list.Insert(increase(m_intRowIndexForHeader), i)
                .Value(i, 0) = Language.Item("AlarmSetting_AlarmTestHeader")
                .Value(increase(i), 1) = ""


                .Value(i, 0) = Language.Item("AlarmSettingParameters.Alarm_Test_Begin")
                ' Times are stored as numbers and shown through FromNumToTime; UpdateStruct
                ' converts them back with FromTimeToNum.
                .Value(i, 1) = FromNumToTime(m_objAlarmSettingParameters.Alarm_Test_Begin)
                .Value(i, 2) = "AlarmSettingParameters.Alarm_Test_Begin"
                .Value(i, 3) = increase(i)

                .Value(i, 0) = Language.Item("AlarmSettingParameters.Alarm_test_day")
                ' The cell holds the translated day name, not the number. UpdateStruct therefore
                ' reads the day from the display grid cell at the row number stored in column 3.
                .Value(i, 1) = Language.Item("WeekDays_" & CType(m_objAlarmSettingParameters.Alarm_test_day, DalnoMex.WeekDays).ToString)

                .Value(i, 2) = "AlarmSettingParameters.Alarm_test_day"
                .Value(i, 3) = i    'we the row index as value

                ' Registers this row as a weekday combo with count 7 and only then advances i, so
                ' the combo definition and the column 3 value both refer to the same row.
                define_grid_cell_combo(increase(i), 7, "WeekDays", combo_rows, Nothing, Nothing)

                .Value(i, 0) = Language.Item("AlarmSettingParameters.Alarm_Test_Sec")
                .Value(i, 1) = m_objAlarmSettingParameters.Alarm_Test_Sec
                .Value(i, 2) = "AlarmSettingParameters.Alarm_Test_Sec"
                .Value(i, 3) = increase(i)

                '1) Feed
                'header
                header_rows_list.Insert(increase(m_intRowIndexForHeader), i)
                .Value(i, 0) = Language.Item("AlarmSetting_AugerOverTimeHeader")
                .Value(increase(i), 1) = ""

                'Feeder off during overflow
                .Value(i, 0) = Language.Item("AlarmSettingParameters.Feed_OverFlow_Delay_min")
                .Value(i, 1) = m_objAlarmSettingParameters.Feed_OverFlow_Delay_min
                .Value(i, 2) = "AlarmSettingParameters.Feed_OverFlow_Delay_min"
                .Value(i, 3) = increase(i)


                .Value(i, 0) = Language.Item("AlarmSettingParameters.Feed_OverFlow_Relay")
                ' The label key is the combo name plus the stored number. For example, a stored
                ' value of 2 gives "AlarmSetting_FeederOffDuringOvertime_Combo2", the last of the
                ' three entries in a combo of count 2.
                .Value(i, 1) = Language.Item("AlarmSetting_FeederOffDuringOvertime_Combo" & m_objAlarmSettingParameters.Feed_OverFlow_Relay)
                .Value(i, 2) = "AlarmSettingParameters.Feed_OverFlow_Relay"
                .Value(i, 3) = i    'we the row index as value

                define_grid_cell_combo(increase(i), 2, "AlarmSetting_FeederOffDuringOvertime_Combo", combo_rows, Nothing, Nothing)

                'Auger_Empty_Alarm not available in TMP
                If m_enumPlatinumType <> 1103 Then
                    '1) Feed
                    'header
                    header_rows_list.Insert(increase(m_intRowIndexForHeader), i)
                    ' These three rows are the difference between the 14 and 17 simple-mode rows
                    ' counted in SetRowsAndColsNum. UpdateStruct skips their fields under the same
                    ' type test.
                    .Value(i, 0) = Language.Item("AlarmSetting_AugerEmptyAlarm")
                    .Value(increase(i), 1) = ""
                    'Feeder delay during empty Auger
                    .Value(i, 0) = Language.Item("AlarmSettingParameters.Auger_Empty_Cond_Delay")
                    .Value(i, 1) = m_objAlarmSettingParameters.Auger_Empty_Cond_Delay
                    .Value(i, 2) = "AlarmSettingParameters.Auger_Empty_Cond_Delay"
                    .Value(i, 3) = increase(i)
                    'Feeder off during empty Auger
                    .Value(i, 0) = Language.Item("AlarmSettingParameters.Auger_Empty_Alarm")
                    .Value(i, 1) = m_objAlarmSettingParameters.Auger_Empty_Alarm
                    .Value(i, 2) = "AlarmSettingParameters.Auger_Empty_Alarm"
                    .Value(i, 3) = increase(i)
                End If
            End With
            ' The advanced sections continue at the row after the last simple row. i is passed by
            ' value, so its further advance stays inside that method.
            If m_intAlarmMode = ADVANCED Then
                ConvertDataForAdvancedMode(dg_table, i)
            End If

            UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdInventory::UpdateDataGridVer1")
        End Try
    End Sub

    ''' <summary>
    ''' Appends the advanced sections starting at row_num, in the fixed order feed, water overflow,
    ''' water shortage, bird scale, aux relay, circuit breaker. row_num advances the same way as in
    ''' the simple part, and UpdateStructAdvancedMode looks up every key written here again.
    ''' </summary>
    Private Sub ConvertDataForAdvancedMode(ByRef dg_table As datagridTable, ByVal row_num As Integer)
        With dg_table
            '1) Feed
            'header
            header_rows_list.Insert(increase(m_intRowIndexForHeader), row_num)
            .Value(row_num, 0) = Language.Item("AlarmSetting_FeedHeader")
            .Value(increase(row_num), 1) = ""

            'Low_Feed_Begin
            .Value(row_num, 0) = Language.Item("AlarmSettingParameters.Low_Feed_Begin")
            .Value(row_num, 1) = FromNumToTime(m_objAlarmSettingParameters.Low_Feed_Begin)
            .Value(row_num, 2) = "AlarmSettingParameters.Low_Feed_Begin"
            .Value(row_num, 3) = increase(row_num)

            'Low_Feed_End
            .Value(row_num, 0) = Language.Item("AlarmSettingParameters.Low_Feed_End")
            .Value(row_num, 1) = FromNumToTime(m_objAlarmSettingParameters.Low_Feed_End)
            .Value(row_num, 2) = "AlarmSettingParameters.Low_Feed_End"
            .Value(row_num, 3) = increase(row_num)

            ' Table_Version 73 and above use the Low_SiloLimit label and key family, earlier
            ' versions use Low_FeedLimit; the update path branches on the same test, so both must
            ' change together. "#" in the label becomes the 1-based silo number, so index 0 shows
            ' as silo 1 and its key ends in "1".
            If Table_Version >= 73 Then
                For i = 0 To m_intNumberOfSilos - 1
                    .Value(row_num, 0) = Language.Item("AlarmSettingParameters.Low_SiloLimit").ToString.Replace("#", (i + 1).ToString)
                    .Value(row_num, 1) = WeightToView(m_objAlarmSettingParameters.Low_Feed(i), True)
                    .Value(row_num, 2) = "AlarmSettingParameters.Low_SiloLimit" & (i + 1).ToString
                    .Value(row_num, 3) = increase(row_num)
                Next
            Else
                For i = 0 To m_intNumberOfSilos - 1
                    .Value(row_num, 0) = Language.Item("AlarmSettingParameters.Low_FeedLimit").ToString.Replace("#", (i + 1).ToString)
                    .Value(row_num, 1) = WeightToView(m_objAlarmSettingParameters.Low_Feed(i), True)
                    .Value(row_num, 2) = "AlarmSettingParameters.Low_FeedLimit" & (i + 1).ToString
                    .Value(row_num, 3) = increase(row_num)
                Next
            End If


            '2) Water Over Flow
            'header
            header_rows_list.Insert(increase(m_intRowIndexForHeader), row_num)
            .Value(row_num, 0) = Language.Item("AlarmSetting_WaterOverFlowHeader")
            .Value(increase(row_num), 1) = ""

            'OverFlow_Light
            .Value(row_num, 0) = Language.Item("AlarmSettingParameters.OverFlow_Light")
            .Value(row_num, 1) = Language.Item("PP_Yes_No" & m_objAlarmSettingParameters.OverFlow_Light)
            .Value(row_num, 2) = "AlarmSettingParameters.OverFlow_Light"
            ' Combo rows store their own row number in column 3 and advance only through
            ' define_grid_cell_combo. Here that call registers a yes/no list of two entries.
            .Value(row_num, 3) = row_num
            define_grid_cell_combo(increase(row_num), 1, "PP_Yes_No", combo_rows, Nothing, Nothing)

            'Day1_Curve
            .Value(row_num, 0) = Language.Item("AlarmSettingParameters.Day1_Curve")
            .Value(row_num, 1) = m_objAlarmSettingParameters.Day1_Curve
            .Value(row_num, 2) = "AlarmSettingParameters.Day1_Curve"
            .Value(row_num, 3) = increase(row_num)

            'OverFlow_At1
            .Value(row_num, 0) = Language.Item("AlarmSettingParameters.OverFlow_At1")
            ' Dividing a UShort by 10 gives a Double, so a stored 125 shows as 12.5. The row is
            ' then listed for one-decimal display.
            .Value(row_num, 1) = m_objAlarmSettingParameters.OverFlow_At1 / 10
            .Value(row_num, 2) = "AlarmSettingParameters.OverFlow_At1"
            Decimal_rows.Insert(increase(m_intRowIndexForDecimal), row_num)
            .Value(row_num, 3) = increase(row_num)

            'Day2_Curve
            .Value(row_num, 0) = Language.Item("AlarmSettingParameters.Day2_Curve")
            .Value(row_num, 1) = m_objAlarmSettingParameters.Day2_Curve
            .Value(row_num, 2) = "AlarmSettingParameters.Day2_Curve"
            .Value(row_num, 3) = increase(row_num)

            'OverFlow_At2
            .Value(row_num, 0) = Language.Item("AlarmSettingParameters.OverFlow_At2")
            .Value(row_num, 1) = m_objAlarmSettingParameters.OverFlow_At2 / 10
            .Value(row_num, 2) = "AlarmSettingParameters.OverFlow_At2"
            Decimal_rows.Insert(increase(m_intRowIndexForDecimal), row_num)
            .Value(row_num, 3) = increase(row_num)

            'OverFlow_At_Night
            .Value(row_num, 0) = Language.Item("AlarmSettingParameters.OverFlow_At_Night")
            .Value(row_num, 1) = m_objAlarmSettingParameters.OverFlow_At_Night / 10
            .Value(row_num, 2) = "AlarmSettingParameters.OverFlow_At_Night"
            Decimal_rows.Insert(increase(m_intRowIndexForDecimal), row_num)
            .Value(row_num, 3) = increase(row_num)

            'OverFlow_Delay
            .Value(row_num, 0) = Language.Item("AlarmSettingParameters.OverFlow_Delay")
            .Value(row_num, 1) = m_objAlarmSettingParameters.OverFlow_Delay
            .Value(row_num, 2) = "AlarmSettingParameters.OverFlow_Delay"
            .Value(row_num, 3) = increase(row_num)

            'OverFlow_ExDelay
            .Value(row_num, 0) = Language.Item("AlarmSettingParameters.OverFlow_ExDelay")
            .Value(row_num, 1) = m_objAlarmSettingParameters.OverFlow_ExDelay
            .Value(row_num, 2) = "AlarmSettingParameters.OverFlow_ExDelay"
            .Value(row_num, 3) = increase(row_num)

            'Fogger_Overflow
            .Value(row_num, 0) = Language.Item("AlarmSettingParameters.Fogger_Overflow")
            .Value(row_num, 1) = m_objAlarmSettingParameters.Fogger_Overflow / 10
            .Value(row_num, 2) = "AlarmSettingParameters.Fogger_Overflow"
            Decimal_rows.Insert(increase(m_intRowIndexForDecimal), row_num)
            .Value(row_num, 3) = increase(row_num)


            '3) Water Shortage
            'header
            header_rows_list.Insert(increase(m_intRowIndexForHeader), row_num)
            .Value(row_num, 0) = Language.Item("AlarmSetting_WaterShortageHeader")
            .Value(increase(row_num), 1) = ""

            'Shortage_Begin
            .Value(row_num, 0) = Language.Item("AlarmSettingParameters.Shortage_Begin")
            .Value(row_num, 1) = FromNumToTime(m_objAlarmSettingParameters.Shortage_Begin)
            .Value(row_num, 2) = "AlarmSettingParameters.Shortage_Begin"
            .Value(row_num, 3) = increase(row_num)

            'Shortage_End
            .Value(row_num, 0) = Language.Item("AlarmSettingParameters.Shortage_End")
            .Value(row_num, 1) = FromNumToTime(m_objAlarmSettingParameters.Shortage_End)
            .Value(row_num, 2) = "AlarmSettingParameters.Shortage_End"
            .Value(row_num, 3) = increase(row_num)

            'Shortage_Light
            .Value(row_num, 0) = Language.Item("AlarmSettingParameters.Shortage_Light")
            .Value(row_num, 1) = Language.Item("PP_Yes_No" & m_objAlarmSettingParameters.Shortage_Light)
            .Value(row_num, 2) = "AlarmSettingParameters.Shortage_Light"
            .Value(row_num, 3) = row_num
            define_grid_cell_combo(increase(row_num), 1, "PP_Yes_No", combo_rows, Nothing, Nothing)

            'Shortage
            .Value(row_num, 0) = Language.Item("AlarmSettingParameters.Shortage")
            .Value(row_num, 1) = m_objAlarmSettingParameters.Shortage / 10
            .Value(row_num, 2) = "AlarmSettingParameters.Shortage"
            Decimal_rows.Insert(increase(m_intRowIndexForDecimal), row_num)
            .Value(row_num, 3) = increase(row_num)

            'Shortage_Delay
            .Value(row_num, 0) = Language.Item("AlarmSettingParameters.Shortage_Delay")
            .Value(row_num, 1) = m_objAlarmSettingParameters.Shortage_Delay
            .Value(row_num, 2) = "AlarmSettingParameters.Shortage_Delay"
            .Value(row_num, 3) = increase(row_num)

            '4) Bird Scale
            'header
            header_rows_list.Insert(increase(m_intRowIndexForHeader), row_num)
            .Value(row_num, 0) = Language.Item("AlarmSetting_BirdScaleHeader")
            .Value(increase(row_num), 1) = ""
            'Scales_AlarmFrom
            .Value(row_num, 0) = Language.Item("AlarmSettingParameters.Scales_AlarmFrom")
            .Value(row_num, 1) = FromNumToTime(m_objAlarmSettingParameters.Scales_AlarmFrom)
            .Value(row_num, 2) = "AlarmSettingParameters.Scales_AlarmFrom"
            .Value(row_num, 3) = increase(row_num)
            'Scales_AlarmTo
            .Value(row_num, 0) = Language.Item("AlarmSettingParameters.Scales_AlarmTo")
            .Value(row_num, 1) = FromNumToTime(m_objAlarmSettingParameters.Scales_AlarmTo)
            .Value(row_num, 2) = "AlarmSettingParameters.Scales_AlarmTo"
            .Value(row_num, 3) = increase(row_num)

            '6) Aux relay
            'header
            header_rows_list.Insert(increase(m_intRowIndexForHeader), row_num)
            .Value(row_num, 0) = Language.Item("AlarmSetting_AuxHeader")
            .Value(increase(row_num), 1) = ""
            'Dry_Alarm_Relay(0)
            .Value(row_num, 0) = Language.Item("AlarmSettingParameters.Dry_Alarm_Relay_0")
            .Value(row_num, 1) = m_objAlarmSettingParameters.Dry_Alarm_Relay(0)
            .Value(row_num, 2) = "AlarmSettingParameters.Dry_Alarm_Relay_0"
            .Value(row_num, 3) = increase(row_num)
            'Dry_Alarm_Relay(1)
            .Value(row_num, 0) = Language.Item("AlarmSettingParameters.Dry_Alarm_Relay_1")
            .Value(row_num, 1) = m_objAlarmSettingParameters.Dry_Alarm_Relay(1)
            .Value(row_num, 2) = "AlarmSettingParameters.Dry_Alarm_Relay_1"
            .Value(row_num, 3) = increase(row_num)

            ' Relay rows 2 and 3 exist only for types other than 1103. This matches the two-row
            ' difference in SetRowsAndColsNum and the same test in UpdateStructAdvancedMode.
            If m_enumPlatinumType <> 1103 Then
                'Dry_Alarm_Relay(2)
                .Value(row_num, 0) = Language.Item("AlarmSettingParameters.Dry_Alarm_Relay_2")
                .Value(row_num, 1) = m_objAlarmSettingParameters.Dry_Alarm_Relay(2)
                .Value(row_num, 2) = "AlarmSettingParameters.Dry_Alarm_Relay_2"
                .Value(row_num, 3) = increase(row_num)
                'Dry_Alarm_Relay(3)
                .Value(row_num, 0) = Language.Item("AlarmSettingParameters.Dry_Alarm_Relay_3")
                .Value(row_num, 1) = m_objAlarmSettingParameters.Dry_Alarm_Relay(3)
                .Value(row_num, 2) = "AlarmSettingParameters.Dry_Alarm_Relay_3"
                .Value(row_num, 3) = increase(row_num)
            End If

            'Dry_Alarm_Delay
            .Value(row_num, 0) = Language.Item("AlarmSettingParameters.Dry_Alarm_Delay")
            .Value(row_num, 1) = m_objAlarmSettingParameters.Dry_Alarm_Delay
            .Value(row_num, 2) = "AlarmSettingParameters.Dry_Alarm_Delay"
            .Value(row_num, 3) = increase(row_num)

            '7) Circuit Breaker
            'header
            header_rows_list.Insert(increase(m_intRowIndexForHeader), row_num)
            .Value(row_num, 0) = Language.Item("AlarmSetting_CircuitBreakerHeader")
            .Value(increase(row_num), 1) = ""
            'Circuit_Temp
            .Value(row_num, 0) = Language.Item("AlarmSettingParameters.Circuit_Temp")
            .Value(row_num, 1) = TempToView(m_objAlarmSettingParameters.Circuit_Temp, False)
            .Value(row_num, 2) = "AlarmSettingParameters.Circuit_Temp"
            ' This is the last advanced row; after it, row_num points one past the total that
            ' SetRowsAndColsNum reserves.
            Decimal_rows.Insert(increase(m_intRowIndexForDecimal), row_num)

            .Value(row_num, 3) = increase(row_num)
        End With
    End Sub

    ''' <summary>
    ''' Tests one list element against SearchedValue, choosing the comparison by the element's
    ''' runtime type name. Strings compare case-insensitively, a DalnoMex.combo_def matches on
    ''' grid_row, and anything else uses late-bound equality. Returns False when nothing matches.
    ''' </summary>
    Private Function FindValueIndexInArray(ByVal s As Object) As Boolean
        Select Case s.GetType.Name
            Case "String"
                If s.ToLower = SearchedValue.ToLower Then Return True
            Case "combo_def"
                With CType(s, DalnoMex.combo_def)
                    If .grid_row = SearchedValue Then Return True
                End With
            Case Else
                If s = SearchedValue Then Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Filters the grid's DataTable for rows whose Column3 equals the key and returns column 1 of
    ''' the param_index-th match, also passing back the row number stored in column 3. With no
    ''' match, indexing the empty array throws IndexOutOfRangeException. UpdateStruct's catch turns
    ''' that into an aborted transmit.
    ''' </summary>
    Private Function GetValueFromGridByName(ByVal dg_table As datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0, Optional ByRef param_row_number As Int32 = 0) As Object
        'select the names corresponding rows only
        Dim myRows As DataRow() = dg_table.GetDataTable.Select("Column3='" & param_name & "'") 'version
        Dim ret_val As Object = myRows(param_index).Item(1)
        param_row_number = myRows(param_index).Item(3) 'return the row number by using saved value in column 3 
        Return ret_val
    End Function
    ''' <summary>
    ''' Uses the same filter but returns only the stored row number. It serves combo rows, whose
    ''' chosen value must be read from the display grid rather than from the table text.
    ''' </summary>
    Private Function GetRowNumFromGridByName(ByVal dg_table As datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0) As Object
        'select the names corresponding rows only
        Dim myRows As DataRow() = dg_table.GetDataTable.Select("Column3='" & param_name & "'") 'version
        Return myRows(param_index).Item(3) 'return the row number by using saved value in column 3 
    End Function


    ''' <summary>
    ''' Reads each simple-mode value back by its key and converts it to the record's field type,
    ''' then hands over to the advanced update when the mode is advanced. Any failure aborts the
    ''' remaining fields and sets AbortTransmit to True; examples are a missing key, a non-numeric
    ''' entry or a value outside the target type. Fields assigned before the failure keep their new
    ''' values.
    ''' </summary>
    Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try
            With m_objAlarmSettingParameters
                .Alarm_Delay = CType(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Alarm_Delay", 0), Int16)
                ' CByte throws OverflowException below 0 or above 255. It rounds fractions to the
                ' nearest even integer, so 2.5 becomes 2.
                .Alarm_Reminder = CByte(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Alarm_Reminder", 0))
                .Sens_Low_Temp_Limit = TempToTransmit(CSng(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Sens_Low_Temp_Limit", 0)))
                .Sens_high_Temp_Limit = TempToTransmit(CSng(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Sens_high_Temp_Limit", 0)))
                .Sens_Low_Alarm_Diff = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Sens_Low_Alarm_Diff", 0)))
                .Sens_High_Alarm_Diff = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Sens_High_Alarm_Diff", 0)))
                .Alarm_Test_Begin = FromTimeToNum(CType(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Alarm_Test_Begin", 0), String))
            End With
            ' Combo settings come from the display grid's column 1 at the row stored in column 3,
            ' because the table cell holds translated text; the result is implicitly converted to
            ' Byte.
            m_objAlarmSettingParameters.Alarm_test_day = dg_display.Item(GetRowNumFromGridByName(dg_table, "AlarmSettingParameters.Alarm_test_day", 0), 1)
            m_objAlarmSettingParameters.Alarm_Test_Sec = GetValueFromGridByName(dg_table, "AlarmSettingParameters.Alarm_Test_Sec", 0)
            m_objAlarmSettingParameters.Feed_OverFlow_Delay_min = GetValueFromGridByName(dg_table, "AlarmSettingParameters.Feed_OverFlow_Delay_min", 0)
            m_objAlarmSettingParameters.Feed_OverFlow_Relay = dg_display.Item(GetRowNumFromGridByName(dg_table, "AlarmSettingParameters.Feed_OverFlow_Relay", 0), 1)

            If m_enumPlatinumType <> 1103 Then
                ' Converting through Short first caps the entry at 32767. A negative entry passes
                ' CShort but then makes CUShort throw.
                m_objAlarmSettingParameters.Auger_Empty_Cond_Delay = CUShort(CShort(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Auger_Empty_Cond_Delay", 0)))
                m_objAlarmSettingParameters.Auger_Empty_Alarm = CUShort(CShort(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Auger_Empty_Alarm", 0)))
            End If

            'Advanced mode
            If m_intAlarmMode = ADVANCED Then
                UpdateStructAdvancedMode(dg_table, dg_display, AbortTransmit)
            End If
        Catch ex As Exception
            AbortTransmit = True
            MessageBox.Show(ex.Message, "AlarmSetting::UpdateStructVer9")
        End Try
    End Sub
    ''' <summary>
    ''' Advanced counterpart of UpdateStruct, called only from there. It has no catch of its own, so
    ''' its exceptions reach UpdateStruct's handler and set AbortTransmit there. Its keys and
    ''' version branch mirror ConvertDataForAdvancedMode.
    ''' </summary>
    Private Sub UpdateStructAdvancedMode(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        With m_objAlarmSettingParameters
            'Feed
            .Low_Feed_Begin = FromTimeToNum(CType(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Low_Feed_Begin", 0), String))
            .Low_Feed_End = FromTimeToNum(CType(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Low_Feed_End", 0), String))
            If Table_Version >= 73 Then
                For i = 0 To m_intNumberOfSilos - 1

                    .Low_Feed(i) = WeightToTransmit(CSng(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Low_SiloLimit" & (i + 1).ToString, 0)))
                Next
            Else
                For i = 0 To m_intNumberOfSilos - 1
                    .Low_Feed(i) = WeightToTransmit(CSng(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Low_FeedLimit" & (i + 1).ToString, 0)))
                Next
            End If
        End With

        'Water_Overflow
        m_objAlarmSettingParameters.OverFlow_Light = CType(dg_display.Item(GetRowNumFromGridByName(dg_table, "AlarmSettingParameters.OverFlow_Light", 0), 1), Byte)
        With m_objAlarmSettingParameters
            .Day1_Curve = CType(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Day1_Curve", 0), Int16)
            ' The shown value is multiplied by 10 to return to tenths, so 12.5 becomes 125. CShort
            ' rounds half to even and overflows for shown values above 3276.7; negative results
            ' then fail in CUShort.
            .OverFlow_At1 = CUShort(CShort(GetValueFromGridByName(dg_table, "AlarmSettingParameters.OverFlow_At1", 0) * 10))
            .Day2_Curve = CType(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Day2_Curve", 0), Int16)
            .OverFlow_At2 = CUShort(CShort(GetValueFromGridByName(dg_table, "AlarmSettingParameters.OverFlow_At2", 0) * 10))
            .OverFlow_At_Night = CUShort(CShort(GetValueFromGridByName(dg_table, "AlarmSettingParameters.OverFlow_At_Night", 0) * 10))
            .OverFlow_Delay = CType(GetValueFromGridByName(dg_table, "AlarmSettingParameters.OverFlow_Delay", 0), Byte)
            .OverFlow_ExDelay = CType(GetValueFromGridByName(dg_table, "AlarmSettingParameters.OverFlow_ExDelay", 0), Byte)
            .Fogger_Overflow = CUShort(CShort(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Fogger_Overflow", 0) * 10))
        End With

        'Shortage
        With m_objAlarmSettingParameters
            .Shortage_Begin = FromTimeToNum(CType(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Shortage_Begin", 0), String))
            .Shortage_End = FromTimeToNum(CType(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Shortage_End", 0), String))
        End With
        m_objAlarmSettingParameters.Shortage_Light = CType(dg_display.Item(GetRowNumFromGridByName(dg_table, "AlarmSettingParameters.Shortage_Light", 0), 1), Byte)

        With m_objAlarmSettingParameters
            ' Unlike the overflow fields, Shortage converts straight to UShort after CSng, so
            ' shown values up to 6553.5 fit.
            .Shortage = CUShort(CSng(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Shortage", 0)) * 10)
            .Shortage_Delay = CType(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Shortage_Delay", 0), Byte)
            'Bird_Scale
            .Scales_AlarmFrom = FromTimeToNum(CType(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Scales_AlarmFrom", 0), String))
            .Scales_AlarmTo = FromTimeToNum(CType(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Scales_AlarmTo", 0), String))
            'Aux_Relay
            .Dry_Alarm_Relay(0) = CType(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Dry_Alarm_Relay_0", 0), Byte)
            .Dry_Alarm_Relay(1) = CType(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Dry_Alarm_Relay_1", 0), Byte)
            ' For type 1103, relays 2 and 3 are left unchanged and keep whatever CopyData last
            ' brought in.
            If m_enumPlatinumType <> 1103 Then
                .Dry_Alarm_Relay(2) = CType(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Dry_Alarm_Relay_2", 0), Byte)
                .Dry_Alarm_Relay(3) = CType(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Dry_Alarm_Relay_3", 0), Byte)
            End If

            .Dry_Alarm_Delay = CType(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Dry_Alarm_Delay", 0), Int16)
            'Circuit_Breaker
            .Circuit_Temp = TempToTransmit(CSng(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Circuit_Temp", 0)))
        End With
    End Sub
End Class
