' Presents a controller's alarm settings as a two-column editable grid, and moves them between a
' byte buffer and a private settings record. CopyData reads or writes the record field by field
' against conv_buf. It also copies the alarm mode from the Sys_Alarm_Setting object that
' InitializeTable picked up. ConvertDataFromStructureToDataTable fills the grid table with the 17
' basic rows, plus the advanced sections in advanced mode, and records which rows are headers,
' combo cells and one-decimal cells. PrepareGridForDisplay styles exactly those recorded rows, so
' it must run after the conversion. UpdateStruct reads edited values back by parameter key and
' converts units and scaled values to their stored form.
Imports System.Linq
Imports System.Collections.Generic
Imports System.Data
Imports System.Windows.Forms
Imports Ralsator
Imports DalnoMex
Imports SolnoLio
''' <summary>
''' Each data row uses five table columns: 0 the translated label, 1 the shown value, 2 the
''' parameter key that UpdateStruct looks rows up by, and 3 the row's own index. Column 4 is never
''' written in this class, and only the first two columns are displayed.
''' </summary>
Public Class AlarmSetting : Inherits cPlatinumTable
    '--------------------------------------------
    'CONTROLLER VER 9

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
        ''' Has four entries, indices 0 to 3, allocated in the constructor; CopyData transfers each
        ''' entry as a separate byte.
        ''' </summary>
        Public Dry_Alarm_Relay() As Byte 'enum 4 bytes
        Public Dummy As Byte


        Public Alarm_Delay As Short
        Public Alarm_Test_Begin As Short
        Public Alarm_Test_Sec As Short 'in seconds
        Public Dry_Alarm_Delay As Short

        Public Low_Feed_Begin As Short
        Public Low_Feed_End As Short
        ''' <summary>
        ''' The grid shows this value and reads it back exactly as stored, with no scaling;
        ''' Day2_Curve is handled the same way.
        ''' </summary>
        Public Day1_Curve As Short 'in % intner divided with 10
        Public Day2_Curve As Short 'in % intner divided with 10
        Public Shortage_Begin As Short
        Public Shortage_End As Short
        Public Scales_AlarmFrom As Short
        Public Scales_AlarmTo As Short

        Public OverFlow_At1 As UShort 'Scales ( in tons) divided by 10 
        Public OverFlow_At2 As UShort 'Scales ( in tons) divided by 10 
        Public OverFlow_At_Night As UShort ' Scales ( in tons) divided by 10
        Public Auger_Empty_Cond_Delay As UShort 'in seconds
        Public Auger_Empty_Alarm As UShort
        Public Shortage As UShort ' in tons divided by 10
        Public Fogger_Overflow As UShort 'in tons divided by 10
        ''' <summary>
        ''' Has four silo entries, but CopyData and both grid passes touch only the first
        ''' m_intNumberOfSilos of them, so the silo count must not exceed four.
        ''' </summary>
        Public Low_Feed() As Single 'in tons per silo
        Public Circuit_Temp As Single
        Public Sens_Low_Alarm_Diff As Single
        Public Sens_High_Alarm_Diff As Single
        Public Sens_Low_Temp_Limit As Single
        Public Sens_high_Temp_Limit As Single

        ''' <summary>
        ''' ReDim with bound 3 gives each array four zero elements instead of Nothing, and CopyData
        ''' indexes both arrays directly.
        ''' </summary>
        Public Sub New()
            ReDim Dry_Alarm_Relay(3)
            ReDim Low_Feed(3)
        End Sub

    End Class

    ''' <summary>
    ''' Source of the alarm mode; it is set in InitializeTable and read at the end of CopyData.
    ''' </summary>
    Private m_objSysAlarmSetting As Sys_Alarm_Setting

    ''' <summary>
    ''' Settings record shared by every method here; InitializeTable replaces it with a fresh record
    ''' of zeros.
    ''' </summary>
    Private m_objAlarmSettingParameters As AlarmSetting_Struct

    ''' <summary>
    ''' Sets the base-class table fields: command ID 59, no column header row, and send-to enabled.
    ''' </summary>
    Sub New()
        MyBase.new()

        m_intTableCommandID = 59
        _ShowColumnsHeader = False
        enable_send_to = True

    End Sub


    ''' <summary>
    ''' Keeps the related object whose runtime type name is Sys_Alarm_Setting. If several match, the
    ''' last one wins. If none matches, the field stays Nothing and the mode read in CopyData raises
    ''' into its message box. Afterwards the settings record is replaced, which discards any earlier
    ''' values.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "Sys_Alarm_Setting"
                    m_objSysAlarmSetting = _RelatedObjects.Item(i)
            End Select
        Next

        m_objAlarmSettingParameters = New AlarmSetting_Struct

    End Sub


    ''' <summary>
    ''' Transfers every field between conv_buf and the record in the given direction. Index i starts
    ''' at 1 and is handed to each call in turn, so the call order below is the buffer layout:
    ''' adding, removing or reordering a call shifts every later field. An exception is shown in a
    ''' message box and not rethrown, which also skips the mode update at the end.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim i As Integer = 1
        Try
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Alarm_Reminder, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Alarm_test_day, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Feed_OverFlow_Delay_min, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Feed_OverFlow_Relay, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.OverFlow_Light, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.OverFlow_Delay, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.OverFlow_ExDelay, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Shortage_Light, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Shortage_Delay, data_direction, i)
            ' The relay array goes as four single bytes, followed by Dummy, which is transferred
            ' but never shown or edited.
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Dry_Alarm_Relay(0), data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Dry_Alarm_Relay(1), data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Dry_Alarm_Relay(2), data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Dry_Alarm_Relay(3), data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Dummy, data_direction, i)

            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Alarm_Delay, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Alarm_Test_Begin, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Alarm_Test_Sec, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Dry_Alarm_Delay, data_direction, i)

            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Low_Feed_Begin, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Low_Feed_End, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Day1_Curve, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Day2_Curve, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Shortage_Begin, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Shortage_End, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Scales_AlarmFrom, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Scales_AlarmTo, data_direction, i)

            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.OverFlow_At1, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.OverFlow_At2, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.OverFlow_At_Night, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Auger_Empty_Cond_Delay, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Auger_Empty_Alarm, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Shortage, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Fogger_Overflow, data_direction, i)


            ' Only as many Low_Feed entries as there are silos are transferred, so where the five
            ' singles after this loop sit depends on m_intNumberOfSilos.
            For j = 0 To Me.m_intNumberOfSilos - 1
                ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Low_Feed(j), data_direction, i)
            Next

            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Circuit_Temp, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Sens_Low_Alarm_Diff, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Sens_High_Alarm_Diff, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Sens_Low_Temp_Limit, data_direction, i)
            ElementConverterA(Me.conv_buf, m_objAlarmSettingParameters.Sens_high_Temp_Limit, data_direction, i)

            ' The mode is refreshed after the transfer. SetRowsAndColsNum,
            ' ConvertDataFromStructureToDataTable and UpdateStruct all branch on it, so CopyData
            ' has to run before them for the advanced rows to appear.
            m_intAlarmMode = m_objSysAlarmSetting.AlarmMode

        Catch ex As Exception
            MessageBox.Show(ex.Message, "Alarm Settings::CopyDataVer9")
        End Try
    End Sub
    ''' <summary>
    ''' The mode value that turns on the advanced rows; any other mode gives only the 17 basic rows.
    ''' </summary>
    Private Const ADVANCED As Byte = 1
    Private m_intAlarmMode As Byte
    Private Structure combo_def
        Public grid_row As Integer
        Public nof_combo_rows As Integer
        Public type As String
        Public name As String
    End Structure
    ''' <summary>
    ''' Styles the grid from the row lists that ConvertDataFromStructureToDataTable built, so it
    ''' must be called after that conversion. With empty lists, only the column alignment and the
    ''' read-only label column are applied.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim combo As DalnoMex.combo_def

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True


        'define combo cells
        For i = 0 To combo_rows.Count - 1
            ' Every combo row first gets a combo box cell in the value column; the second loop
            ' then fills the list entries.
            combo = combo_rows(i)
            dg_display.CellPresentation(combo.grid_row, 1) = New DataGridViewComboBoxCell
        Next  'i

        For i = 0 To combo_rows.Count - 1
            combo = combo_rows(i)
            Dim j As Integer = 0
            ' The loop bound is inclusive, so a bound of 7 yields eight entries (k from 0 to 7), 2
            ' yields three and 1 yields two. WeekDays entries are keyed by WeekDays_ plus the enum
            ' name of k. Other lists append the index, for example PP_Yes_No0 and PP_Yes_No1.
            For k = 0 To combo.nof_combo_rows
                If combo.name = "WeekDays" Then
                    dg_display.ComboCellList(combo.grid_row, 1) = CObj(Language(combo.name & "_" & CType(k, DalnoMex.WeekDays).ToString))
                Else
                    dg_display.ComboCellList(combo.grid_row, 1) = CObj(Language(combo.name & k))
                End If
            Next
        Next i

        ' Header rows get header styling from column 0.
        For i = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list(i), 0)
        Next

        ' Decimal rows show their value with one decimal place, so 12 displays as 12.0.
        For i = 0 To Me.Decimal_rows.Count - 1
            dg_display.CellFormat(Decimal_rows(i), 1) = "{0:0.0}"
        Next

        Return True
    End Function

    ''' <summary>
    ''' Basic mode has 17 rows, indices 0 to 16, ending at Auger_Empty_Alarm. The advanced section
    ''' starts at row 17 and, with one silo, ends at Circuit_Temp on row 47, which gives 48 rows.
    ''' Each extra silo adds one row, so two silos give 49. These totals must match the rows the
    ''' conversion writes.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2
        m_intTableTotalRows = 17

        If m_intAlarmMode = ADVANCED Then
            m_intTableTotalRows = 48
            m_intTableTotalRows = m_intTableTotalRows + (Me.m_intNumberOfSilos - 1)
        End If

    End Sub

    Dim header_rows() As Byte
    ''' <summary>
    ''' Filled by ConvertDataFromStructureToDataTable and read by PrepareGridForDisplay: header row
    ''' indices, combo entries added by define_grid_cell_combo, and one-decimal row indices.
    ''' </summary>
    Dim header_rows_list As New List(Of Integer)
    Dim combo_rows As New List(Of Object)
    Dim Decimal_rows As New List(Of Object)
    ''' <summary>
    ''' Insert positions for the three lists. Each starts at 0 and advances by one per entry, so
    ''' entries are appended in row order.
    ''' </summary>
    Dim m_intRowIndexForCombo As Integer = 0
    Dim m_intRowIndexForHeader As Integer = 0
    Dim m_intRowIndexForDecimal As Integer = 0

    ''' <summary>
    ''' Writes the basic rows 0 to 16 and, in advanced mode, the remaining rows, filling label,
    ''' value, key and row index for each. The lists and counters are reset first so that repeated
    ''' calls do not pile up old rows. An error is shown in a message box, and whatever rows were
    ''' already written stay in the table.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        Dim currow As Integer = 0
        header_rows_list.Clear()
        combo_rows.Clear()
        Decimal_rows.Clear()
        m_intRowIndexForCombo = 0
        m_intRowIndexForHeader = 0
        m_intRowIndexForDecimal = 0
        Try

            With dg_table
                'ALARM INFO
                '--------------------------------------------------
                .Value(currow, 0) = Language("AlarmSettingParameters.Alarm_Delay")
                .Value(currow, 1) = String.Format(CStr(m_objAlarmSettingParameters.Alarm_Delay), "0")
                .Value(currow, 2) = "AlarmSettingParameters.Alarm_Delay"
                ' Column 3 stores this row's index, and the row counter then moves on.
                ' UpdateStruct later uses column 3 to find where a combo value sits in the
                ' display.
                .Value(currow, 3) = increase(currow)

                .Value(currow, 0) = Language("AlarmSettingParameters.Alarm_Reminder")
                .Value(currow, 1) = String.Format(m_objAlarmSettingParameters.Alarm_Reminder, "0")
                .Value(currow, 2) = "AlarmSettingParameters.Alarm_Reminder"

                .Value(currow, 3) = increase(currow)


                ' A header row has a label, a blank value and no key, so UpdateStruct never reads
                ' it.
                header_rows_list.Insert(increase(m_intRowIndexForHeader), currow)
                .Value(currow, 0) = Language("AlarmSetting_SensorHeader")
                .Value(increase(currow), 1) = ""


                .Value(currow, 0) = Language("AlarmSettingParameters.Sens_Low_Temp_Limit")
                Dim tmp As String
                tmp = Me.TempToView(m_objAlarmSettingParameters.Sens_Low_Temp_Limit, False)
                ' A stored lower limit of 0 is shown as 32.0 when the unit is Fahrenheit, instead
                ' of what TempToView returned.
                If m_objAlarmSettingParameters.Sens_Low_Temp_Limit = 0.0 And Me.temp_unit = DalnoMex.TempUnits.Fahrenheit Then
                    tmp = "32.0"
                End If
                .Value(currow, 1) = tmp
                .Value(currow, 2) = "AlarmSettingParameters.Sens_Low_Temp_Limit"
                ' Marked for one-decimal display; the decimal list counter advances separately
                ' from the row counter.
                Me.Decimal_rows.Insert(increase(m_intRowIndexForDecimal), currow)
                .Value(currow, 3) = increase(currow)

                .Value(currow, 0) = Language("AlarmSettingParameters.Sens_high_Temp_Limit")
                .Value(currow, 1) = Me.TempToView(m_objAlarmSettingParameters.Sens_high_Temp_Limit, False)
                .Value(currow, 2) = "AlarmSettingParameters.Sens_high_Temp_Limit"
                Me.Decimal_rows.Insert(increase(m_intRowIndexForDecimal), currow)
                .Value(currow, 3) = increase(currow)

                .Value(currow, 0) = Language("AlarmSettingParameters.Sens_Low_Alarm_Diff")
                ' Differences use DiffToView rather than TempToView, and UpdateStruct reverses
                ' them with DiffToTransmit.
                .Value(currow, 1) = Me.DiffToView(m_objAlarmSettingParameters.Sens_Low_Alarm_Diff)
                .Value(currow, 2) = "AlarmSettingParameters.Sens_Low_Alarm_Diff"
                Me.Decimal_rows.Insert(increase(m_intRowIndexForDecimal), currow)
                .Value(currow, 3) = increase(currow)

                .Value(currow, 0) = Language("AlarmSettingParameters.Sens_High_Alarm_Diff")
                .Value(currow, 1) = Me.DiffToView(m_objAlarmSettingParameters.Sens_High_Alarm_Diff)
                .Value(currow, 2) = "AlarmSettingParameters.Sens_High_Alarm_Diff"
                Me.Decimal_rows.Insert(increase(m_intRowIndexForDecimal), currow)
                .Value(currow, 3) = increase(currow)

                header_rows_list.Insert(increase(m_intRowIndexForHeader), currow)


                .Value(currow, 0) = Language("AlarmSetting_AlarmTestHeader")
                .Value(increase(currow), 1) = ""

                .Value(currow, 0) = Language("AlarmSettingParameters.Alarm_Test_Begin")
                ' Time values go through FromNumToTime here and back through FromTimeToNum in
                ' UpdateStruct.
                .Value(currow, 1) = FromNumToTime(m_objAlarmSettingParameters.Alarm_Test_Begin)
                .Value(currow, 2) = "AlarmSettingParameters.Alarm_Test_Begin"
                .Value(currow, 3) = increase(currow)

                .Value(currow, 0) = Language("AlarmSettingParameters.Alarm_test_day")
                ' The value cell holds the translated day name, not the number; UpdateStruct
                ' recovers the number from the display.
                .Value(currow, 1) = Language("WeekDays_" & CType(m_objAlarmSettingParameters.Alarm_test_day, DalnoMex.WeekDays).ToString)
                .Value(currow, 2) = "AlarmSettingParameters.Alarm_test_day"
                ' Column 3 gets the current row before define_grid_cell_combo registers that same
                ' row as a WeekDays combo, and only then does the row counter advance.
                .Value(currow, 3) = currow
                define_grid_cell_combo(increase(currow), 7, "WeekDays", combo_rows, Nothing)

                .Value(currow, 0) = Language("AlarmSettingParameters.Alarm_Test_Sec")
                .Value(currow, 1) = m_objAlarmSettingParameters.Alarm_Test_Sec
                .Value(currow, 2) = "AlarmSettingParameters.Alarm_Test_Sec"
                .Value(currow, 3) = increase(currow)

                header_rows_list.Insert(increase(m_intRowIndexForHeader), currow)
                .Value(currow, 0) = Language("AlarmSetting_AugerOverTimeHeader")
                .Value(increase(currow), 1) = ""

                .Value(currow, 0) = Language("AlarmSettingParameters.Feed_OverFlow_Delay_min")
                .Value(currow, 1) = m_objAlarmSettingParameters.Feed_OverFlow_Delay_min
                .Value(currow, 2) = "AlarmSettingParameters.Feed_OverFlow_Delay_min"
                .Value(currow, 3) = increase(currow)

                .Value(currow, 0) = Language("AlarmSettingParameters.Feed_OverFlow_Relay")
                ' Shows the translated text for the stored index; a relay value of 1, for example,
                ' shows the text for AlarmSetting_FeederOffDuringOvertime_Combo1.
                .Value(currow, 1) = Language("AlarmSetting_FeederOffDuringOvertime_Combo" & m_objAlarmSettingParameters.Feed_OverFlow_Relay)
                .Value(currow, 2) = "AlarmSettingParameters.Feed_OverFlow_Relay"
                .Value(currow, 3) = currow
                define_grid_cell_combo(increase(currow), 2, "AlarmSetting_FeederOffDuringOvertime_Combo", combo_rows, Nothing)

                header_rows_list.Insert(increase(m_intRowIndexForHeader), currow)
                .Value(currow, 0) = Language("AlarmSetting_AugerEmptyAlarm")
                .Value(increase(currow), 1) = ""

                .Value(currow, 0) = Language("AlarmSettingParameters.Auger_Empty_Cond_Delay")
                .Value(currow, 1) = m_objAlarmSettingParameters.Auger_Empty_Cond_Delay
                .Value(currow, 2) = "AlarmSettingParameters.Auger_Empty_Cond_Delay"
                .Value(currow, 3) = increase(currow)

                .Value(currow, 0) = Language("AlarmSettingParameters.Auger_Empty_Alarm")
                .Value(currow, 1) = m_objAlarmSettingParameters.Auger_Empty_Alarm
                .Value(currow, 2) = "AlarmSettingParameters.Auger_Empty_Alarm"
                .Value(currow, 3) = increase(currow)
            End With


            ' The advanced section continues from the row after Auger_Empty_Alarm, so it starts at
            ' row 17.
            If m_intAlarmMode = ADVANCED Then
                ConvertDataForAdvancedMode(dg_table, currow)
            End If

            ' Runs only after all rows, basic and advanced, are in place.
            UpdateHelpArray(dg_table)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdInventory::UpdateDataGridVer1")
        End Try
    End Sub
    ''' <summary>
    ''' Appends the advanced rows starting at row_num. row_num is a copy, so the caller's counter
    ''' does not move. The header, combo and decimal lists and their counters are shared fields, and
    ''' they keep growing from where the basic rows left them.
    ''' </summary>
    Private Sub ConvertDataForAdvancedMode(ByRef dg_table As datagridTable, ByVal row_num As Integer)
        Dim i As Integer
        With dg_table

            header_rows_list.Insert(increase(m_intRowIndexForHeader), row_num)
            .Value(row_num, 0) = Language("AlarmSetting_FeedHeader")
            .Value(increase(row_num), 1) = ""


            .Value(row_num, 0) = Language("AlarmSettingParameters.Low_Feed_Begin")
            .Value(row_num, 1) = FromNumToTime(m_objAlarmSettingParameters.Low_Feed_Begin)
            .Value(row_num, 2) = "AlarmSettingParameters.Low_Feed_Begin"
            .Value(row_num, 3) = increase(row_num)

            .Value(row_num, 0) = Language("AlarmSettingParameters.Low_Feed_End")
            .Value(row_num, 1) = FromNumToTime(m_objAlarmSettingParameters.Low_Feed_End)
            .Value(row_num, 2) = "AlarmSettingParameters.Low_Feed_End"
            .Value(row_num, 3) = increase(row_num)

            ' Writes one low-feed limit row per silo, keyed Low_FeedLimit1, Low_FeedLimit2 and so
            ' on, with the # in the label replaced by the silo number; entry 0 is silo 1.
            ' UpdateStructAdvancedMode rebuilds the same keys, so both loops must agree.
            For i = 0 To m_intNumberOfSilos - 1
                .Value(row_num, 0) = CObj(Language("AlarmSettingParameters.Low_FeedLimit")).ToString.Replace("#", (i + 1).ToString)
                ' WeightToView converts the stored weight for display, and
                ' UpdateStructAdvancedMode reverses it with WeightToTransmit.
                .Value(row_num, 1) = WeightToView(m_objAlarmSettingParameters.Low_Feed(i), True)
                .Value(row_num, 2) = "AlarmSettingParameters.Low_FeedLimit" & (i + 1).ToString
                .Value(row_num, 3) = increase(row_num)
            Next


            header_rows_list.Insert(increase(m_intRowIndexForHeader), row_num)
            .Value(row_num, 0) = Language("AlarmSetting_WaterOverFlowHeader")
            .Value(increase(row_num), 1) = ""


            .Value(row_num, 0) = Language("AlarmSettingParameters.OverFlow_Light")
            ' The cell shows the PP_Yes_No text for the stored value, and the row is then
            ' registered as a PP_Yes_No combo.
            .Value(row_num, 1) = Language("PP_Yes_No" & m_objAlarmSettingParameters.OverFlow_Light)
            .Value(row_num, 2) = "AlarmSettingParameters.OverFlow_Light"
            .Value(row_num, 3) = row_num
            define_grid_cell_combo(increase(row_num), 1, "PP_Yes_No", combo_rows, Nothing)

            .Value(row_num, 0) = Language("AlarmSettingParameters.Day1_Curve")
            .Value(row_num, 1) = m_objAlarmSettingParameters.Day1_Curve
            .Value(row_num, 2) = "AlarmSettingParameters.Day1_Curve"
            .Value(row_num, 3) = increase(row_num)

            .Value(row_num, 0) = Language("AlarmSettingParameters.OverFlow_At1")
            ' Stored in tenths and shown divided by 10, so 125 becomes 12.5, marked for
            ' one-decimal display.
            .Value(row_num, 1) = m_objAlarmSettingParameters.OverFlow_At1 / 10
            .Value(row_num, 2) = "AlarmSettingParameters.OverFlow_At1"
            Me.Decimal_rows.Insert(increase(m_intRowIndexForDecimal), row_num)
            .Value(row_num, 3) = increase(row_num)

            .Value(row_num, 0) = Language("AlarmSettingParameters.Day2_Curve")
            .Value(row_num, 1) = m_objAlarmSettingParameters.Day2_Curve
            .Value(row_num, 2) = "AlarmSettingParameters.Day2_Curve"
            .Value(row_num, 3) = increase(row_num)

            .Value(row_num, 0) = Language("AlarmSettingParameters.OverFlow_At2")
            .Value(row_num, 1) = m_objAlarmSettingParameters.OverFlow_At2 / 10
            .Value(row_num, 2) = "AlarmSettingParameters.OverFlow_At2"
            Me.Decimal_rows.Insert(increase(m_intRowIndexForDecimal), row_num)
            .Value(row_num, 3) = increase(row_num)
            '------------------------------------------------------

            .Value(row_num, 0) = Language("AlarmSettingParameters.OverFlow_At_Night")
            .Value(row_num, 1) = m_objAlarmSettingParameters.OverFlow_At_Night / 10
            .Value(row_num, 2) = "AlarmSettingParameters.OverFlow_At_Night"
            Me.Decimal_rows.Insert(increase(m_intRowIndexForDecimal), row_num)
            .Value(row_num, 3) = increase(row_num)

            .Value(row_num, 0) = Language("AlarmSettingParameters.OverFlow_Delay")
            .Value(row_num, 1) = m_objAlarmSettingParameters.OverFlow_Delay
            .Value(row_num, 2) = "AlarmSettingParameters.OverFlow_Delay"
            .Value(row_num, 3) = increase(row_num)

            .Value(row_num, 0) = Language("AlarmSettingParameters.OverFlow_ExDelay")
            .Value(row_num, 1) = m_objAlarmSettingParameters.OverFlow_ExDelay
            .Value(row_num, 2) = "AlarmSettingParameters.OverFlow_ExDelay"
            .Value(row_num, 3) = increase(row_num)

            .Value(row_num, 0) = Language("AlarmSettingParameters.Fogger_Overflow")
            .Value(row_num, 1) = m_objAlarmSettingParameters.Fogger_Overflow / 10
            .Value(row_num, 2) = "AlarmSettingParameters.Fogger_Overflow"
            Me.Decimal_rows.Insert(increase(m_intRowIndexForDecimal), row_num)
            .Value(row_num, 3) = increase(row_num)

            header_rows_list.Insert(increase(m_intRowIndexForHeader), row_num)
            .Value(row_num, 0) = Language("AlarmSetting_WaterShortageHeader")
            .Value(increase(row_num), 1) = ""

            .Value(row_num, 0) = Language("AlarmSettingParameters.Shortage_Begin")
            .Value(row_num, 1) = FromNumToTime(m_objAlarmSettingParameters.Shortage_Begin)
            .Value(row_num, 2) = "AlarmSettingParameters.Shortage_Begin"
            .Value(row_num, 3) = increase(row_num)

            .Value(row_num, 0) = Language("AlarmSettingParameters.Shortage_End")
            .Value(row_num, 1) = FromNumToTime(m_objAlarmSettingParameters.Shortage_End)
            .Value(row_num, 2) = "AlarmSettingParameters.Shortage_End"
            .Value(row_num, 3) = increase(row_num)

            .Value(row_num, 0) = Language("AlarmSettingParameters.Shortage_Light")
            .Value(row_num, 1) = Language("PP_Yes_No" & m_objAlarmSettingParameters.Shortage_Light)
            .Value(row_num, 2) = "AlarmSettingParameters.Shortage_Light"
            .Value(row_num, 3) = row_num
            define_grid_cell_combo(increase(row_num), 1, "PP_Yes_No", combo_rows, Nothing)

            .Value(row_num, 0) = Language("AlarmSettingParameters.Shortage")
            ' Shown in tenths like the overflow limits, so a stored 34 displays as 3.4.
            .Value(row_num, 1) = m_objAlarmSettingParameters.Shortage / 10
            .Value(row_num, 2) = "AlarmSettingParameters.Shortage"
            Me.Decimal_rows.Insert(increase(m_intRowIndexForDecimal), row_num)
            .Value(row_num, 3) = increase(row_num)

            .Value(row_num, 0) = Language("AlarmSettingParameters.Shortage_Delay")
            .Value(row_num, 1) = m_objAlarmSettingParameters.Shortage_Delay
            .Value(row_num, 2) = "AlarmSettingParameters.Shortage_Delay"
            .Value(row_num, 3) = increase(row_num)

            header_rows_list.Insert(increase(m_intRowIndexForHeader), row_num)
            .Value(row_num, 0) = Language("AlarmSetting_BirdScaleHeader")
            .Value(increase(row_num), 1) = ""

            .Value(row_num, 0) = Language("AlarmSettingParameters.Scales_AlarmFrom")
            .Value(row_num, 1) = FromNumToTime(m_objAlarmSettingParameters.Scales_AlarmFrom)
            .Value(row_num, 2) = "AlarmSettingParameters.Scales_AlarmFrom"
            .Value(row_num, 3) = increase(row_num)

            .Value(row_num, 0) = Language("AlarmSettingParameters.Scales_AlarmTo")
            .Value(row_num, 1) = FromNumToTime(m_objAlarmSettingParameters.Scales_AlarmTo)
            .Value(row_num, 2) = "AlarmSettingParameters.Scales_AlarmTo"
            .Value(row_num, 3) = increase(row_num)

            header_rows_list.Insert(increase(m_intRowIndexForHeader), row_num)
            .Value(row_num, 0) = Language("AlarmSetting_AuxHeader")
            .Value(increase(row_num), 1) = ""

            ' The four relay entries and the dry alarm delay appear as plain numbers, without
            ' combo lists.
            .Value(row_num, 0) = Language("AlarmSettingParameters.Dry_Alarm_Relay_0")
            .Value(row_num, 1) = m_objAlarmSettingParameters.Dry_Alarm_Relay(0)
            .Value(row_num, 2) = "AlarmSettingParameters.Dry_Alarm_Relay_0"
            .Value(row_num, 3) = increase(row_num)

            .Value(row_num, 0) = Language("AlarmSettingParameters.Dry_Alarm_Relay_1")
            .Value(row_num, 1) = m_objAlarmSettingParameters.Dry_Alarm_Relay(1)
            .Value(row_num, 2) = "AlarmSettingParameters.Dry_Alarm_Relay_1"
            .Value(row_num, 3) = increase(row_num)

            .Value(row_num, 0) = Language("AlarmSettingParameters.Dry_Alarm_Relay_2")
            .Value(row_num, 1) = m_objAlarmSettingParameters.Dry_Alarm_Relay(2)
            .Value(row_num, 2) = "AlarmSettingParameters.Dry_Alarm_Relay_2"
            .Value(row_num, 3) = increase(row_num)

            .Value(row_num, 0) = Language("AlarmSettingParameters.Dry_Alarm_Relay_3")
            .Value(row_num, 1) = m_objAlarmSettingParameters.Dry_Alarm_Relay(3)
            .Value(row_num, 2) = "AlarmSettingParameters.Dry_Alarm_Relay_3"
            .Value(row_num, 3) = increase(row_num)

            .Value(row_num, 0) = Language("AlarmSettingParameters.Dry_Alarm_Delay")
            .Value(row_num, 1) = m_objAlarmSettingParameters.Dry_Alarm_Delay
            .Value(row_num, 2) = "AlarmSettingParameters.Dry_Alarm_Delay"
            .Value(row_num, 3) = increase(row_num)

            header_rows_list.Insert(increase(m_intRowIndexForHeader), row_num)
            .Value(row_num, 0) = Language("AlarmSetting_CircuitBreakerHeader")
            .Value(increase(row_num), 1) = ""

            .Value(row_num, 0) = Language("AlarmSettingParameters.Circuit_Temp")
            ' Converted like the sensor limits, but without the Fahrenheit case for zero.
            .Value(row_num, 1) = Me.TempToView(m_objAlarmSettingParameters.Circuit_Temp, False)
            .Value(row_num, 2) = "AlarmSettingParameters.Circuit_Temp"
            Me.Decimal_rows.Insert(increase(m_intRowIndexForDecimal), row_num)
            .Value(row_num, 3) = increase(row_num)


        End With

    End Sub
    ''' <summary>
    ''' Tests s against Utilities.SearchedValue, branching on the runtime type name. Strings compare
    ''' ignoring case, combo_def entries compare their grid_row, and everything else uses VB
    ''' equality. Returns False when nothing matches.
    ''' </summary>
    Private Function FindValueIndexInArray(ByVal s As Object) As Boolean

        Dim name As String = s.GetType.Name
        Select Case name

            Case Is = "String"
                If s.ToLower = Utilities.SearchedValue.ToLower Then Return True
            Case "combo_def"
                Dim combo As DalnoMex.combo_def = s
                If combo.grid_row = Utilities.SearchedValue Then Return True
            Case Else
                If s = Utilities.SearchedValue Then Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Selects the rows whose key equals param_name, returns column 1 of the match at param_index,
    ''' and reports that match's column 3 through param_row_number. Keys are unique here, so index 0
    ''' is used. An unknown key leaves drs empty and the indexing raises, which UpdateStruct turns
    ''' into an aborted transmit.
    ''' </summary>
    Private Function GetValueFromGridByName(ByVal dg_table As datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0, Optional ByRef param_row_number As Integer = 0) As Object
        Dim o As Object
        Dim drs() As DataRow
        o = Nothing
        drs = dg_table.GetDataTable.Select("Column3='" & param_name & "'")
        o = drs(param_index)(1)
        param_row_number = drs(param_index)(3)

        Return o
    End Function
    ''' <summary>
    ''' The same lookup, but it returns only the stored row index from column 3; it is used to reach
    ''' the display cell of combo rows.
    ''' </summary>
    Private Function GetRowNumFromGridByName(ByVal dg_table As datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0) As Object
        Dim o As Object
        Dim drs() As DataRow
        o = Nothing
        drs = dg_table.GetDataTable.Select("Column3='" & param_name & "'")
        o = drs(param_index)(3)

        Return o
    End Function
    ''' <summary>
    ''' Copies edited grid values into the record: the basic fields first, and the advanced fields
    ''' only in advanced mode. Object values go into typed fields through VB's implicit conversion,
    ''' so text that cannot convert raises. On any failure AbortTransmit becomes True and a message
    ''' box appears, while fields assigned before the failure keep their new values.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try

            Dim s As String
            With m_objAlarmSettingParameters


                .Alarm_Delay = GetValueFromGridByName(dg_table, "AlarmSettingParameters.Alarm_Delay")
                .Alarm_Reminder = GetValueFromGridByName(dg_table, "AlarmSettingParameters.Alarm_Reminder")
                ' TempToTransmit and DiffToTransmit reverse the view conversions used when the
                ' grid was filled.
                .Sens_Low_Temp_Limit = TempToTransmit(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Sens_Low_Temp_Limit"))
                .Sens_high_Temp_Limit = TempToTransmit(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Sens_high_Temp_Limit"))
                .Sens_Low_Alarm_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Sens_Low_Alarm_Diff"))
                .Sens_High_Alarm_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Sens_High_Alarm_Diff"))

                s = GetValueFromGridByName(dg_table, "AlarmSettingParameters.Alarm_Test_Begin")
                .Alarm_Test_Begin = FromTimeToNum(s)
                ' Combo fields are read from the display at the row stored in column 3, because
                ' the table's column 1 holds the translated text written during conversion, not
                ' the number.
                .Alarm_test_day = dg_display(GetRowNumFromGridByName(dg_table, "AlarmSettingParameters.Alarm_test_day"), 1)
                .Alarm_Test_Sec = GetValueFromGridByName(dg_table, "AlarmSettingParameters.Alarm_Test_Sec")
                .Feed_OverFlow_Delay_min = GetValueFromGridByName(dg_table, "AlarmSettingParameters.Feed_OverFlow_Delay_min")
                .Feed_OverFlow_Relay = dg_display(GetRowNumFromGridByName(dg_table, "AlarmSettingParameters.Feed_OverFlow_Relay"), 1)

                .Auger_Empty_Cond_Delay = CShort(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Auger_Empty_Cond_Delay"))
                .Auger_Empty_Alarm = CShort(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Auger_Empty_Alarm"))

            End With


            If m_intAlarmMode = ADVANCED Then
                UpdateStructAdvancedMode(dg_table, dg_display, AbortTransmit)
            End If


        Catch ex As Exception
            AbortTransmit = True
            MessageBox.Show(ex.Message, "AlarmSetting::UpdateStructVer9")
        End Try
    End Sub

    ''' <summary>
    ''' Reads the advanced rows back into the record. Any exception propagates to UpdateStruct's
    ''' handler, which sets AbortTransmit.
    ''' </summary>
    Private Sub UpdateStructAdvancedMode(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        With m_objAlarmSettingParameters

            Dim s As String
            s = GetValueFromGridByName(dg_table, "AlarmSettingParameters.Low_Feed_Begin")
            .Low_Feed_Begin = FromTimeToNum(s)
            s = GetValueFromGridByName(dg_table, "AlarmSettingParameters.Low_Feed_End")
            .Low_Feed_End = FromTimeToNum(s)
            For i = 0 To m_intNumberOfSilos - 1
                ' Rebuilds the per-silo keys used when the grid was filled; silo i+1 maps to entry
                ' i.
                .Low_Feed(i) = WeightToTransmit(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Low_FeedLimit" & (i + 1).ToString))
            Next

            .OverFlow_Light = dg_display(GetRowNumFromGridByName(dg_table, "AlarmSettingParameters.OverFlow_Light"), 1)

            .Day1_Curve = GetValueFromGridByName(dg_table, "AlarmSettingParameters.Day1_Curve")
            ' Values shown in tenths are multiplied back by 10, so 12.5 becomes 125.
            .OverFlow_At1 = CShort(GetValueFromGridByName(dg_table, "AlarmSettingParameters.OverFlow_At1") * 10)

            .Day2_Curve = GetValueFromGridByName(dg_table, "AlarmSettingParameters.Day2_Curve")
            .OverFlow_At2 = CShort(GetValueFromGridByName(dg_table, "AlarmSettingParameters.OverFlow_At2") * 10)

            .OverFlow_At_Night = CShort(GetValueFromGridByName(dg_table, "AlarmSettingParameters.OverFlow_At_Night") * 10)

            .OverFlow_Delay = GetValueFromGridByName(dg_table, "AlarmSettingParameters.OverFlow_Delay")
            .OverFlow_ExDelay = GetValueFromGridByName(dg_table, "AlarmSettingParameters.OverFlow_ExDelay")
            .Fogger_Overflow = CShort(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Fogger_Overflow") * 10)

            s = GetValueFromGridByName(dg_table, "AlarmSettingParameters.Shortage_Begin")
            .Shortage_Begin = FromTimeToNum(s)
            s = GetValueFromGridByName(dg_table, "AlarmSettingParameters.Shortage_End")
            .Shortage_End = FromTimeToNum(s)
            .Shortage_Light = dg_display(GetRowNumFromGridByName(dg_table, "AlarmSettingParameters.Shortage_Light"), 1)

            ' Converted through Single before scaling, so an entered 3.4 becomes 34.
            .Shortage = CUShort(CSng(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Shortage")) * 10)
            .Shortage_Delay = GetValueFromGridByName(dg_table, "AlarmSettingParameters.Shortage_Delay")

            s = GetValueFromGridByName(dg_table, "AlarmSettingParameters.Scales_AlarmFrom")
            .Scales_AlarmFrom = FromTimeToNum(s)
            s = GetValueFromGridByName(dg_table, "AlarmSettingParameters.Scales_AlarmTo")
            .Scales_AlarmTo = FromTimeToNum(s)

            ' Relays are read straight from the table's value column because they are plain
            ' numbers, not combo cells.
            .Dry_Alarm_Relay(0) = GetValueFromGridByName(dg_table, "AlarmSettingParameters.Dry_Alarm_Relay_0")
            .Dry_Alarm_Relay(1) = GetValueFromGridByName(dg_table, "AlarmSettingParameters.Dry_Alarm_Relay_1")
            .Dry_Alarm_Relay(2) = GetValueFromGridByName(dg_table, "AlarmSettingParameters.Dry_Alarm_Relay_2")
            .Dry_Alarm_Relay(3) = GetValueFromGridByName(dg_table, "AlarmSettingParameters.Dry_Alarm_Relay_3")
            .Dry_Alarm_Delay = GetValueFromGridByName(dg_table, "AlarmSettingParameters.Dry_Alarm_Delay")
            ' Converted back with TempToTransmit, like the sensor limits.
            .Circuit_Temp = TempToTransmit(GetValueFromGridByName(dg_table, "AlarmSettingParameters.Circuit_Temp"))

        End With
    End Sub

End Class
