' Converts the controller's alarm-setting table between a byte buffer, a list of fixed-layout
' records and a grid that shows two columns. CopyDataForReceive unpacks records from conv_buf into
' m_listStructAlarmSetting. ConvertDataFromStructureToDataTableAll turns each displayable record
' into a grid row and notes which rows need combo boxes, header styling or decimal formats;
' PrepareGridForDisplay then applies those notes to the display grid. UpdateStruct reads edited
' cells back into the records through the grid row each one was given, and CopyDataForTransmit
' packs every record, shown or not, back into conv_buf in list order. Because the row lists and
' the stored rows are filled during conversion, the conversion must run before
' PrepareGridForDisplay and before UpdateStruct.
Imports DalnoMex
Imports DalnoMex.Utilities
Partial Public Class AlarmSettingTableVer5
    Inherits cPlatinumProTable

    ''' <summary>
    ''' One record as exchanged with the controller. The copy routines pack only Type, Num, Value,
    ''' Title and IsDisplay, in that order, so row never travels in the buffer.
    ''' </summary>
    Public Structure AlarmSetting_Struct
        Dim Type As EnumAlarmSettingTableVer5
        Dim Num As Integer
        Dim Value As Single
        ''' <summary>
        ''' Selects how Value is shown and read back: 0 is a plain number with per-Type handling, 1
        ''' a section header, 2 a combo box, 3 a time, 4 a temperature and 5 a difference.
        ''' </summary>
        Dim Title As Short
        ''' <summary>
        ''' Only the value 1 gets a grid row; any other value keeps the record out of the grid and
        ''' out of UpdateStruct.
        ''' </summary>
        Dim IsDisplay As Short
        ''' <summary>
        ''' Set during conversion to the grid row that shows this record. UpdateStruct uses it to
        ''' find the edited cell.
        ''' </summary>
        Dim row As Byte
    End Structure
    ''' <summary>
    ''' Holds every record the controller sent, hidden ones included, in the order received.
    ''' </summary>
    Protected m_listStructAlarmSetting As New List(Of AlarmSetting_Struct)
    Private m_objSysAlarmSetting As Ralsator.Sys_Alarm_Setting
    ''' <summary>
    ''' Scratch record shared by every loop. Each method loads a list entry into it, changes it and
    ''' writes it back when needed, because a List of structures hands out copies.
    ''' </summary>
    Private m_objAlarmSettingParameters As AlarmSetting_Struct

    Private Structure combo_def
        Dim grid_row As Integer
        Dim nof_combo_rows As Integer
        Dim type As String
        Dim name As String ' name which appears in each line of the combo
    End Structure
    Private header_rows() As Byte
    ''' <summary>
    ''' Grid rows to be styled as section headers. The conversion fills it at the positions given by
    ''' m_intRowIndexForHeader, and PrepareGridForDisplay reads it.
    ''' </summary>
    Private header_rows_list As New List(Of Integer)
    ''' <summary>
    ''' Combo definitions handed to define_grid_cell_combo during conversion. PrepareGridForDisplay
    ''' turns the grid_row of each one into a combo cell and fills its option list.
    ''' </summary>
    Private combo_rows As New List(Of Object)
    ''' <summary>
    ''' Grid rows whose value cell is formatted with one decimal place; used for temperature,
    ''' difference and some Title 0 types.
    ''' </summary>
    Private Decimal_rows As New List(Of Object)
    ''' <summary>
    ''' Grid rows formatted with two decimal places; only the pressure limit rows are added here.
    ''' </summary>
    Private LongDecimal_rows As New List(Of Object)
    Private m_intRowIndexForCombo As Integer = 0
    Private m_intRowIndexForHeader As Integer = 0
    Private m_intRowIndexForDecimal As Integer = 0
    Private m_listIntTypesCount As New List(Of EnumAlarmSettingTableVer5)
    ''' <summary>
    ''' Number of records CopyDataForReceive unpacks, derived in the TableSize setter. For example,
    ''' 640 bytes at a record size of 16 gives 40. Because / is floating division, a size that is
    ''' not an exact multiple is rounded to the nearest whole count when it is stored.
    ''' </summary>
    Private m_intMaxAlarmsParameter As Integer
    ' The records given a grid row by the last conversion; UpdateStruct reads back only these.
    Private m_listShownRecords As New List(Of Integer)
    Private Local_Total_Row As Integer

    ''' <summary>
    ''' Sets the table's command ID, hides the column header and allows sending. The last flag makes
    ''' the record count come from the size the controller reports, through TableSize.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.m_intTableCommandID = 59
        _ShowColumnsHeader = False
        Me.enable_send_to = True
        Me.m_boolReadTableSizeFromController = True
    End Sub

    ''' <summary>
    ''' The getter defers to the base class. The setter stores the raw byte size and derives
    ''' m_intMaxAlarmsParameter only when sizes come from the controller and the record size is
    ''' already known.
    ''' </summary>
    Public Overrides Property TableSize As Integer
        Get
            Return MyBase.TableSize
        End Get
        Set(value As Integer)
            m_intTotalTableDataSize = value
            ' m_intRecordSize is set by InitializeTable, so a size assigned before initialization
            ' leaves the record count at its previous value, which is zero on a new table.
            If m_boolReadTableSizeFromController And m_intRecordSize > 0 Then
                m_intMaxAlarmsParameter = m_intTotalTableDataSize / m_intRecordSize
            End If
        End Set
    End Property

    ''' <summary>
    ''' After base initialization, computes the record size that TableSize uses to turn a byte count
    ''' into a record count.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_objAlarmSettingParameters = Nothing
        ' The record size is one less than the size reported for an empty record.
        m_intRecordSize = sizeof(m_objAlarmSettingParameters) - 1
    End Sub
    ''' <summary>
    ''' Unpacks m_intMaxAlarmsParameter records from conv_buf, starting at position 1. conv_pos is
    ''' never advanced in this method, so each ElementConverterA call moves it past the field it
    ''' reads. Records are appended to whatever the list already holds.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()
        Dim conv_pos As Integer = 1
        ' A conversion error ends the loop silently, and the records read before it stay in the
        ' list.
        Try
            For i As Integer = 0 To m_intMaxAlarmsParameter - 1
                ' Reset so that no field of the previous record carries into this one; row starts
                ' at zero until conversion assigns it.
                m_objAlarmSettingParameters = Nothing
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Type, DataDirection.FromByteArray, conv_pos)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Num, DataDirection.FromByteArray, conv_pos)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Value, DataDirection.FromByteArray, conv_pos)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Title, DataDirection.FromByteArray, conv_pos)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.IsDisplay, DataDirection.FromByteArray, conv_pos)
                ' Every record is kept, hidden ones included, so each is transmitted back in its
                ' own slot.
                m_listStructAlarmSetting.Add(m_objAlarmSettingParameters)
            Next
            conv_pos = 64
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Packs each list entry into conv_buf with the same start position and field order as the
    ''' receive side, so every record goes back to the slot it came from. Errors are swallowed, and
    ''' whatever was written before the error stays in the buffer.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        Dim conv_pos As Integer = 1
        Try
            For i As Integer = 0 To m_listStructAlarmSetting.Count - 1
                m_objAlarmSettingParameters = m_listStructAlarmSetting(i)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Type, DataDirection.ToByteArray, conv_pos)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Num, DataDirection.ToByteArray, conv_pos)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Value, DataDirection.ToByteArray, conv_pos)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Title, DataDirection.ToByteArray, conv_pos)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.IsDisplay, DataDirection.ToByteArray, conv_pos)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Applies the row lists from the last conversion to the display grid. The name column is
    ''' left-aligned and read-only and the value column is centered. Combo rows get combo cells and
    ''' options, header rows are styled and decimal rows get number formats. Always returns True.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' Each combo row's value cell is replaced with a combo cell before the loop below adds
        ' options to it.
        For i As Integer = 0 To combo_rows.Count - 1
            Dim cbd As DalnoMex.combo_def = combo_rows(i)
            dg_display.CellPresentation(cbd.grid_row, 1) = New DataGridViewComboBoxCell
        Next


        For i As Integer = 0 To combo_rows.Count - 1
            Dim cbd As DalnoMex.combo_def = combo_rows(i)
            ' The loop runs to nof_combo_rows inclusive, so it adds one more option than that
            ' number. WeekDays, defined with 7, gets eight entries for x from 0 to 7. Related,
            ' defined with 2, gets PP_Related0 to PP_Related2.
            For x As Integer = 0 To cbd.nof_combo_rows

                ' The option keys match the text that the conversion builds from a record's Value,
                ' so option x stands for value x. For example, COMBO_NO_YES gives PP_Yes_No0 and
                ' PP_Yes_No1, the same keys used for a Value of 0 or 1.
                If cbd.name = "WeekDays" Then
                    dg_display.ComboCellList(cbd.grid_row, 1) = Language(cbd.name & "_" & CType(x, WeekDays).ToString)
                ElseIf cbd.name = "COMBO_NO_YES" Then
                    dg_display.ComboCellList(cbd.grid_row, 1) = Language("PP_Yes_No" & x)
                ElseIf cbd.name = "Related" Then
                    dg_display.ComboCellList(cbd.grid_row, 1) = Language("PP_Related" & x)

                ElseIf cbd.name = "PerMinOrHour" Then
                    dg_display.ComboCellList(cbd.grid_row, 1) = Language("PP_PerMinOrHour" & x)
                Else
                    dg_display.ComboCellList(cbd.grid_row, 1) = Language(cbd.name & x)
                End If
            Next
        Next
        'setting the headers color
        For row As Integer = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list(row), 0)

        Next
        'Setting Decimal in grid
        For row As Integer = 0 To Decimal_rows.Count - 1
            ' Decimal_rows holds grid row numbers, so the format targets the value cell of each
            ' listed row.
            dg_display.CellFormat(Decimal_rows(row), 1) = "{0:0.0}"
        Next
        For row As Integer = 0 To LongDecimal_rows.Count - 1
            dg_display.CellFormat(LongDecimal_rows(row), 1) = "{0:0.00}"
        Next

        Return True

    End Function

    ''' <summary>
    ''' The table has five columns but shows only the first two. The conversion writes the label to
    ''' column 0, the value to column 1, the lookup key to column 2 and the row number to column 3.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        ConvertDataFromStructureToDataTableAll(dg_table)
    End Sub

    ''' <summary>
    ''' Builds one grid row for each record with IsDisplay = 1 unless its case skips it, numbering
    ''' rows consecutively through dgt_row. Title picks the value conversion and Type picks
    ''' per-record labels, skips and formats. Column 2 receives the key that GetValueFromGridByName
    ''' searches, and column 3 the row number. Each record given a row gets that row stored back and
    ''' its index added to m_listShownRecords.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableAll(ByRef dg_table As datagridTable)
        'Converting logic struct into generic structure which viewed in the screen.
        Dim dgt_row As Integer = 0
        Dim Decimal_row As Integer = 0
        Dim LongDecimal_row As Integer = 0
        ' Cleared first so that UpdateStruct sees only the records shown by this pass.
        m_listShownRecords.Clear()

        Try
            With dg_table
                For i As Int16 = 0 To m_listStructAlarmSetting.Count - 1
                    m_objAlarmSettingParameters = m_listStructAlarmSetting(i)
                    ' Hidden records add no row and do not advance dgt_row, so the rows given to
                    ' shown records stay contiguous.
                    If m_listStructAlarmSetting(i).IsDisplay = 1 Then
                        Select Case m_objAlarmSettingParameters.Title
                            Case 0
                                Select Case m_listStructAlarmSetting(i).Type
                                    Case EnumAlarmSettingTableVer5.RetArProportionalBand
                                        dg_table.AddRow()
                                        ' The '#' in the label becomes the one-based Num, so Num 0
                                        ' shows as 1. The key in column 2 carries the same number
                                        ' after a space, for example
                                        ' "AlarmSetParameters_RetArProportionalBand 1", because +
                                        ' is evaluated before &.
                                        .Item(dgt_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString).ToString.Replace("#", (m_objAlarmSettingParameters.Num + 1).ToString)
                                        .Item(dgt_row, 1) = WeightToView(m_listStructAlarmSetting(i).Value)
                                        .Item(dgt_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString & " " & m_objAlarmSettingParameters.Num + 1
                                        .Item(dgt_row, 3) = dgt_row

                                    Case EnumAlarmSettingTableVer5.VaporInjectionTempResponseTime, EnumAlarmSettingTableVer5.PumpDownTime, EnumAlarmSettingTableVer5.MO_MinRunHours, EnumAlarmSettingTableVer5.MinOilSeparatorHeating _
                                        , EnumAlarmSettingTableVer5.SiliconeInjRelevantBand
                                        ' For the Margalit and BeerSheva controller types these
                                        ' records are skipped before any row is added, which also
                                        ' bypasses the row assignment further down. The same check
                                        ' recurs in the cases below.
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.Margalit, ControllerType.BeerSheva
                                                Continue For
                                        End Select

                                        dg_table.AddRow()
                                        .Item(dgt_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(dgt_row, 1) = String.Format(m_listStructAlarmSetting(i).Value, "0")
                                        .Item(dgt_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(dgt_row, 3) = dgt_row

                                    Case EnumAlarmSettingTableVer5.DischargeOverHeatingHighLimit, EnumAlarmSettingTableVer5.DischargeOverHeatingLowLimit, EnumAlarmSettingTableVer5.PressureRatio _
                    , EnumAlarmSettingTableVer5.OilFeedForSeparator, EnumAlarmSettingTableVer5.RPM_DriftOrVirbationValue
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.Margalit, ControllerType.BeerSheva
                                                Continue For
                                        End Select

                                        dg_table.AddRow()
                                        .Item(dgt_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(dgt_row, 1) = String.Format(m_listStructAlarmSetting(i).Value, "0:0.0")
                                        .Item(dgt_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        ' Marks this row for one decimal place in
                                        ' PrepareGridForDisplay.
                                        Decimal_rows.Insert(increase(Decimal_row), dgt_row)
                                        .Item(dgt_row, 3) = dgt_row

                                    Case EnumAlarmSettingTableVer5.DischargeArProportionalBand
                                        dg_table.AddRow()
                                        ' Label and key both end in the one-based Num, so records
                                        ' of this Type that differ only in Num get distinct keys.
                                        .Item(dgt_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString) & " " & m_objAlarmSettingParameters.Num + 1
                                        .Item(dgt_row, 1) = String.Format(m_listStructAlarmSetting(i).Value, "0")
                                        .Item(dgt_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString & " " & m_objAlarmSettingParameters.Num + 1
                                        .Item(dgt_row, 3) = dgt_row

                                    Case EnumAlarmSettingTableVer5.PsiLowLimit, EnumAlarmSettingTableVer5.PsiHighLimit 'In PSI
                                        dg_table.AddRow()
                                        ' The unit suffix follows length_unit: PSI when it is
                                        ' LengthUnits.PSI, otherwise BAR. UpdateStruct reverses
                                        ' PsiToView with PsiToTransmit.
                                        Dim TempStr As String = " (BAR)"
                                        If length_unit = LengthUnits.PSI Then
                                            TempStr = " (PSI)"
                                        End If
                                        .Item(dgt_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString) & TempStr
                                        .Item(dgt_row, 1) = PsiToView(m_listStructAlarmSetting(i).Value)
                                        .Item(dgt_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        ' Pressure rows are the only ones given two decimal
                                        ' places.
                                        LongDecimal_rows.Insert(increase(LongDecimal_row), dgt_row)
                                        .Item(dgt_row, 3) = dgt_row

                                    Case Else
                                        dg_table.AddRow()
                                        .Item(dgt_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(dgt_row, 1) = String.Format(m_listStructAlarmSetting(i).Value, "0")
                                        .Item(dgt_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(dgt_row, 3) = dgt_row
                                End Select
                            ' Header rows get an empty value cell and no key or row number in
                            ' columns 2 and 3. UpdateStruct has no case for Title 1, so their
                            ' Value is written back unchanged.
                            Case 1
                                'headers grid_def
                                Select Case m_listStructAlarmSetting(i).Type
                                    Case EnumAlarmSettingTableVer5.VaporInjectionSystemParam, EnumAlarmSettingTableVer5.TempRelatedToOilLevel _
                                         , EnumAlarmSettingTableVer5.RTO_Parameters
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.Margalit, ControllerType.BeerSheva
                                                Continue For
                                        End Select

                                        dg_table.AddRow()
                                        ' The header row number is recorded so
                                        ' PrepareGridForDisplay can style it.
                                        header_rows_list.Insert(increase(m_intRowIndexForHeader), dgt_row)
                                        .Item(dgt_row, 0) = Language("AlarmSetParametersHeader_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(dgt_row, 1) = ""

                                    Case Else
                                        dg_table.AddRow()
                                        header_rows_list.Insert(increase(m_intRowIndexForHeader), dgt_row)

                                        .Item(dgt_row, 0) = Language("AlarmSetParametersHeader_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(dgt_row, 1) = ""
                                End Select
                            ' A combo value is shown as the option text whose key ends in Value.
                            ' define_grid_cell_combo receives the row, the highest option index
                            ' and the option set name. UpdateStruct reads these values back from
                            ' the display grid rather than from dg_table.
                            Case 2 'Combo
                                Select Case m_objAlarmSettingParameters.Type
                                    Case EnumAlarmSettingTableVer5.WakeUpWeekDay

                                        dg_table.AddRow()
                                        .Item(dgt_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        ' Value is cast to WeekDays and its member name forms the
                                        ' key, which matches the WeekDays option text built in
                                        ' PrepareGridForDisplay.
                                        .Item(dgt_row, 1) = Language("WeekDays_" & (CType(m_objAlarmSettingParameters.Value, WeekDays)).ToString)
                                        .Item(dgt_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(dgt_row, 3) = dgt_row
                                        define_grid_cell_combo(dgt_row, 7, "WeekDays", combo_rows)

                                    Case EnumAlarmSettingTableVer5.PressuresRelayAutoReset, EnumAlarmSettingTableVer5.AutoControllerTimeEnable

                                        dg_table.AddRow()
                                        .Item(dgt_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(dgt_row, 1) = Language("PP_Related" & m_objAlarmSettingParameters.Value)
                                        .Item(dgt_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(dgt_row, 3) = dgt_row
                                        define_grid_cell_combo(dgt_row, 2, "Related", combo_rows)

                                    Case EnumAlarmSettingTableVer5.EmergencyModeEnable, EnumAlarmSettingTableVer5.DriftVibrationEnable
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.Margalit, ControllerType.BeerSheva
                                                Continue For
                                        End Select

                                        dg_table.AddRow()
                                        .Item(dgt_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(dgt_row, 1) = Language("PP_Yes_No" & m_objAlarmSettingParameters.Value)
                                        ' Concatenating the enum without ToString puts its numeric
                                        ' value in this key, so a lookup by name for these rows
                                        ' must use that number.
                                        .Item(dgt_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type
                                        .Item(dgt_row, 3) = dgt_row
                                        define_grid_cell_combo(dgt_row, 1, "COMBO_NO_YES", combo_rows)
                                    Case EnumAlarmSettingTableVer5.EmergencyTimeRel
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.Margalit, ControllerType.BeerSheva
                                                Continue For
                                        End Select

                                        dg_table.AddRow()
                                        .Item(dgt_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(dgt_row, 1) = Language("PP_PerMinOrHour" & m_objAlarmSettingParameters.Value)
                                        .Item(dgt_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(dgt_row, 3) = dgt_row
                                        define_grid_cell_combo(dgt_row, 1, "PerMinOrHour", combo_rows)
                                    ' Any other combo Type is skipped without a row.
                                    Case Else
                                        Continue For
                                End Select
                            ' FromNumToTime turns the stored number into display text, and
                            ' UpdateStruct applies FromTimeToNum to the edited text.
                            Case 3 'time
                                Select Case m_listStructAlarmSetting(i).Type
                                    Case EnumAlarmSettingTableVer5.OutSenTestTimeWindow, EnumAlarmSettingTableVer5.OutSenTestTimeFrequency _
                                        , EnumAlarmSettingTableVer5.HTMC_RunHoursHighLimit, EnumAlarmSettingTableVer5.HTMC_RunHoursLowLimit
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.Margalit, ControllerType.BeerSheva
                                                Continue For
                                        End Select

                                        dg_table.AddRow()
                                        .Item(dgt_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(dgt_row, 1) = FromNumToTime(m_listStructAlarmSetting(i).Value)
                                        .Item(dgt_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(dgt_row, 3) = dgt_row
                                    Case Else
                                        dg_table.AddRow()
                                        .Item(dgt_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(dgt_row, 1) = FromNumToTime(m_listStructAlarmSetting(i).Value)
                                        .Item(dgt_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(dgt_row, 3) = dgt_row
                                End Select
                            ' Temperatures are shown through TempToView with one decimal place and
                            ' read back with TempToTransmit.
                            Case 4 'temp
                                dg_table.AddRow()
                                .Item(dgt_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                .Item(dgt_row, 1) = TempToView(m_listStructAlarmSetting(i).Value)
                                .Item(dgt_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                Decimal_rows.Insert(increase(Decimal_row), dgt_row)
                                .Item(dgt_row, 3) = dgt_row
                            ' Differences go through DiffToView and back through DiffToTransmit,
                            ' also with one decimal place.
                            Case 5
                                'Diff
                                dg_table.AddRow()
                                .Item(dgt_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                .Item(dgt_row, 1) = DiffToView(m_listStructAlarmSetting(i).Value)
                                .Item(dgt_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                Decimal_rows.Insert(increase(Decimal_row), dgt_row)
                                .Item(dgt_row, 3) = dgt_row
                        End Select

                        ' Assigns the grid row. Types from numeric value 25 up to
                        ' HTMC_RunHoursLowLimit get no row and no listing under the Margalit and
                        ' BeerSheva types; every other displayed record takes the current dgt_row.
                        Select Case m_listStructAlarmSetting(i).Type
                            Case 25 To EnumAlarmSettingTableVer5.HTMC_RunHoursLowLimit
                                If m_enumPlatinumType = ControllerType.Margalit Or m_enumPlatinumType = ControllerType.BeerSheva Then
                                    Continue For
                                End If
                                ' The grid row is stored back into the list entry because
                                ' UpdateStruct reads each value from this row number. A record
                                ' skipped by Continue For keeps the row it had before, and
                                ' UpdateStruct leaves it as received.
                                m_objAlarmSettingParameters.row = dgt_row
                                m_listStructAlarmSetting(i) = m_objAlarmSettingParameters
                                m_listShownRecords.Add(i)
                                ' Advancing only here keeps dgt_row equal to the number of rows
                                ' assigned so far. After three shown records it is 3, and the next
                                ' record writes row 3.
                                dgt_row += 1

                            Case Else
                                m_objAlarmSettingParameters.row = dgt_row
                                m_listStructAlarmSetting(i) = m_objAlarmSettingParameters
                                m_listShownRecords.Add(i)
                                dgt_row += 1
                        End Select

                    End If
                Next
            End With
            ' The final count becomes the table's total row count before UpdateHelpArray receives
            ' the filled table.
            m_intTableTotalRows = dgt_row
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            ' Errors are logged with the controller ID and end the conversion, leaving the rows
            ' built so far.
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", m_intControllerID, 0, ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Compares one element to SearchedValue by the element's runtime type name: strings
    ''' case-insensitively, combo_def by grid_row, and anything else with a late-bound equality
    ''' test. True means a match.
    ''' </summary>
    Private Function FindValueIndexInArray(s As Object) As Boolean
        ' before searching for the index in the array , checking if the value exist already in the array.

        Select Case s.GetType().Name
            Case "String"
                If s.ToLower() = SearchedValue.ToLower Then
                    Return True
                End If
            Case "combo_def"
                Dim tmp As DalnoMex.combo_def = s
                If tmp.grid_row = SearchedValue Then
                    Return True
                End If
            Case Else
                If s = SearchedValue Then
                    'Found! the value does exist in the array, no need to add it.
                    Return True
                End If
        End Select
        Return False


    End Function

    ''' <summary>
    ''' Selects the rows whose Column3 equals param_name and returns column 1 of the match at
    ''' param_index, passing that row's stored row number out through param_row_number. Throws when
    ''' fewer than param_index + 1 rows match.
    ''' </summary>
    Private Function GetValueFromGridByName(dg_table As datagridTable, param_name As String, Optional param_index As Integer = 0, Optional ByRef param_row_number As Integer = 0) As Object
        Dim dt_rows() As DataRow
        dt_rows = dg_table.GetDataTable.Select("Column3='" & param_name & "'")

        Dim dt_value As Object
        dt_value = dt_rows(param_index)(1)
        param_row_number = dt_rows(param_index)(3)

        Return dt_value
    End Function
    ''' <summary>
    ''' Same filter as GetValueFromGridByName, but returns only the stored row number of the match
    ''' at param_index.
    ''' </summary>
    Private Function GetRowNumFromGridByName(dg_table As datagridTable, param_name As String, Optional param_index As Integer = 0) As Object
        Dim dt_rows() As DataRow
        dt_rows = dg_table.GetDataTable.Select("Column3='" & param_name & "'")

        Return dt_rows(param_index)(3) 'fourth column. the real row in the table
    End Function


    ''' <summary>
    ''' Copies edited values back into the records given a grid row, by their stored row. Each
    ''' conversion is the reverse of the one used for display, for example TempToView and
    ''' TempToTransmit.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        'take data from grid and convert to logic      

        'In Platinum Go the fixed rows (header, decimal...) can not be moved so we will use the fixed row number and not just row + 1
        Try
            ' Records that are hidden or were not listed by the last conversion are skipped. They
            ' keep their received values and are still sent by CopyDataForTransmit.
            For i As Int16 = 0 To m_listStructAlarmSetting.Count - 1
                m_objAlarmSettingParameters = m_listStructAlarmSetting(i)
                If m_listStructAlarmSetting(i).IsDisplay <> 1 OrElse Not m_listShownRecords.Contains(i) Then Continue For

                Select Case m_objAlarmSettingParameters.Title
                    ' Title 0 reverses the display conversion for weight and pressure rows and
                    ' stores any other plain cell directly.
                    Case 0
                        Select Case m_listStructAlarmSetting(i).Type
                            Case EnumAlarmSettingTableVer5.RetArProportionalBand
                                m_objAlarmSettingParameters.Value = WeightToTransmit(dg_table(m_objAlarmSettingParameters.row, 1))
                            Case EnumAlarmSettingTableVer5.PsiHighLimit, EnumAlarmSettingTableVer5.PsiLowLimit
                                m_objAlarmSettingParameters.Value = PsiToTransmit(dg_table(m_objAlarmSettingParameters.row, 1))
                            Case Else
                                m_objAlarmSettingParameters.Value = dg_table(m_objAlarmSettingParameters.row, 1)
                        End Select

                    Case 2 'Combo
                        ' Combo values are read from the display grid, not from dg_table, at the
                        ' row stored during conversion.
                        m_objAlarmSettingParameters.Value = dg_display.Item(m_objAlarmSettingParameters.row, 1)

                    Case 3 'time
                        m_objAlarmSettingParameters.Value = FromTimeToNum(dg_table(m_objAlarmSettingParameters.row, 1))
                    Case 4 'temp
                        m_objAlarmSettingParameters.Value = TempToTransmit(dg_table(m_objAlarmSettingParameters.row, 1))
                    Case 5 'Diff
                        m_objAlarmSettingParameters.Value = DiffToTransmit(dg_table(m_objAlarmSettingParameters.row, 1))
                End Select
                ' The scratch copy must be written back, because changing it does not change the
                ' structure held in the list.
                m_listStructAlarmSetting(i) = m_objAlarmSettingParameters
            Next
        Catch ex As Exception
            ' A failed conversion sets AbortTransmit; records updated earlier in this loop keep
            ' their new values.
            AbortTransmit = True
            WriteErrorToFile("NewAlaramSetting", "UpdateStruct", m_intControllerID, 0, ex.ToString)
        End Try

    End Sub

End Class
