' Holds an alarm-setting table as a list of fixed-layout records that are decoded from and encoded
' into a controller buffer, and shows the visible records as a two-column name/value grid. The
' controller reports the table's byte size, and the TableSize setter turns it into the record
' count that CopyDataForReceive decodes in a fixed field order.
' ConvertDataFromStructureToDataTableAll then builds one grid row per shown record and stores that
' row number back in the record. It also collects the header, combo and decimal rows that
' PrepareGridForDisplay styles. UpdateStruct later reads edited cells back through the stored row
' numbers, and CopyDataForTransmit encodes the whole list again in the same order.
Imports DalnoMex
Public Class AlarmSettingTableVer8
    Inherits cPlatinumProTable

    ''' <summary>
    ''' The decoded records, in controller order. AlarmSetting_Struct is a value type, so indexing
    ''' this list returns a copy, and every method that changes a record must assign it back to the
    ''' same index.
    ''' </summary>
    Protected m_listStructAlarmSetting As New List(Of AlarmSetting_Struct)
    Private m_objSysAlarmSetting As Ralsator.Sys_Alarm_Setting
    ''' <summary>
    ''' Scratch record shared by receive, transmit, conversion and read-back. Each loop loads it
    ''' from the list or resets it, fills or changes its fields, and then stores it back.
    ''' </summary>
    Private m_objAlarmSettingParameters As AlarmSetting_Struct
    ' The records given a grid row by the last conversion; UpdateStruct reads back only these.
    Private m_listShownRecords As New List(Of Integer)

    Dim header_rows As Byte()
    ''' <summary>
    ''' Grid rows to be drawn as section headers. Conversion fills it and PrepareGridForDisplay
    ''' applies it.
    ''' </summary>
    Dim header_rows_list As New List(Of Integer)

    ''' <summary>
    ''' Combo definitions added by define_grid_cell_combo during conversion. PrepareGridForDisplay
    ''' reads grid_row, nof_combo_rows and name from each one.
    ''' </summary>
    Dim combo_rows As New List(Of Object)
    ''' <summary>
    ''' Rows whose values are shown with one decimal: temperatures, differentials and the
    ''' pressure-drop group of Title 0.
    ''' </summary>
    Dim Decimal_rows As New List(Of Object)
    ''' <summary>
    ''' Rows whose values are shown with two decimals, which are the pressure set-points.
    ''' </summary>
    Dim LongDecimal_rows As New List(Of Object)
    Dim m_intRowIndexForCombo As Integer = 0
    Dim m_intRowIndexForHeader As Integer = 0
    Dim m_intRowIndexForDecimal As Integer = 0

    Public Sub New()
        m_intTableCommandID = 59
        _ShowColumnsHeader = False
        enable_send_to = True
        ' With the table length coming from the controller, the TableSize setter can derive the
        ' record count from it.
        m_boolReadTableSizeFromController = True
    End Sub

    Dim m_listIntTypesCount As New List(Of EnumAlarmSettingTableVer8)
    ''' <summary>
    ''' Record count used by CopyDataForReceive. It keeps its default of 0, so receive produces an
    ''' empty list, until TableSize is set while m_intRecordSize is positive.
    ''' </summary>
    Dim m_intMaxAlarmsParameter As Integer
    Dim Local_Total_Row As Integer
    Public Overrides Property TableSize() As Integer
        Get
            Return MyBase.TableSize
        End Get
        Set(ByVal value As Integer)
            ' Keeps the byte count and, when the size comes from the controller and the record
            ' size is known, divides it into records. For example, 160 bytes with 16-byte records
            ' gives 10 records. If InitializeTable has not set the record size yet, the previous
            ' count stays.
            m_intTotalTableDataSize = value
            If m_boolReadTableSizeFromController And m_intRecordSize > 0 Then
                m_intMaxAlarmsParameter = m_intTotalTableDataSize / m_intRecordSize
            End If
        End Set
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Resetting the scratch record before it is measured keeps the size independent of earlier
        ' values. The size must be set here before the controller size arrives, because the
        ' TableSize setter does nothing while m_intRecordSize is not positive.
        m_objAlarmSettingParameters = Nothing
        m_intRecordSize = sizeof(m_objAlarmSettingParameters) - 1
    End Sub

    Protected Overrides Sub CopyDataForReceive()
        ' The offset starts at 1 and is shared by every ElementConverterA call, so records are
        ' decoded back-to-back as Type, Num, Value, Title, IsDisplay. The row field is never
        ' decoded.
        Dim iLocCurConvertPointer As Integer = 1
        m_listStructAlarmSetting.Clear()
        ' Any conversion exception is swallowed, so after a failure the list holds only the
        ' records completed before it.
        Try
            For i = 0 To m_intMaxAlarmsParameter - 1
                ' Resetting to Nothing gives each record default fields, so row starts at 0 and
                ' nothing carries over from the previous record.
                m_objAlarmSettingParameters = Nothing
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Type, DataDirection.Receive, iLocCurConvertPointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Num, DataDirection.Receive, iLocCurConvertPointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Value, DataDirection.Receive, iLocCurConvertPointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Title, DataDirection.Receive, iLocCurConvertPointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.IsDisplay, DataDirection.Receive, iLocCurConvertPointer)
                ' Every record is kept, hidden ones included, so transmit sends the whole table
                ' back in list order.
                m_listStructAlarmSetting.Add(m_objAlarmSettingParameters)
            Next
            iLocCurConvertPointer = 71
        Catch ex As Exception
        End Try
    End Sub

    Protected Overrides Sub CopyDataForTransmit()
        ' Uses the same starting offset and field order as CopyDataForReceive, so the list goes
        ' back in the layout it arrived in. Records that are hidden or skipped in the grid are
        ' written with their received values.
        Dim iLocCurConvertPointer As Integer = 1
        Try
            For i = 0 To m_listStructAlarmSetting.Count - 1 Step 1
                m_objAlarmSettingParameters = m_listStructAlarmSetting(i)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Type, DataDirection.Transmit, iLocCurConvertPointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Num, DataDirection.Transmit, iLocCurConvertPointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Value, DataDirection.Transmit, iLocCurConvertPointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Title, DataDirection.Transmit, iLocCurConvertPointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.IsDisplay, DataDirection.Transmit, iLocCurConvertPointer)
            Next
        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' Column 0 holds the parameter names and is made read-only, while column 1 holds the
        ' editable values.
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        'combos
        For i = 0 To combo_rows.Count - 1
            ' First pass: each combo row's value cell becomes a combo-box cell. The second pass
            ' below fills the lists.
            Dim combo_rec As DalnoMex.combo_def = combo_rows(i)
            dg_display.CellPresentation(combo_rec.grid_row, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        Next
        'then load them
        For i = 0 To combo_rows.Count - 1
            Dim combo_rec As DalnoMex.combo_def = combo_rows(i)
            ' One item is added for each j from 0 through nof_combo_rows inclusive. The text keys
            ' match those the conversion uses to show a stored value (for example "PP_Yes_No" &
            ' Value), so item j is the text for stored value j.
            For j = 0 To combo_rec.nof_combo_rows
                ' WeekDays items use the enum member name of j, the same key form used for
                ' WeekDayScheduleStart. Any name not listed falls back to the name followed by the
                ' number.
                If combo_rec.name = "WeekDays" Then
                    dg_display.ComboCellList(combo_rec.grid_row, 1) = Language(combo_rec.name & "_" & CType(j, DalnoMex.WeekDays).ToString)
                ElseIf combo_rec.name = "COMBO_NO_YES" Then
                    dg_display.ComboCellList(combo_rec.grid_row, 1) = Language("PP_Yes_No" & j)
                ElseIf combo_rec.name = "Related" Then
                    dg_display.ComboCellList(combo_rec.grid_row, 1) = Language("PP_Related" & j)
                ElseIf combo_rec.name = "PerMinOrHour" Then
                    dg_display.ComboCellList(combo_rec.grid_row, 1) = Language("PP_PerMinOrHour" & j)
                Else
                    dg_display.ComboCellList(combo_rec.grid_row, 1) = Language(combo_rec.name & j)
                End If
            Next
        Next

        For i = 0 To header_rows_list.Count - 1
            ' Header styling is applied to column 0, where the header text was written.
            dg_display.SetRowAsHeader(header_rows_list(i), 0)
        Next

        For i = 0 To Decimal_rows.Count - 1
            ' One-decimal display format for temperature, differential and pressure-drop rows.
            dg_display.CellFormat(Decimal_rows(i), 1) = "{0:0.0}"
        Next

        For i = 0 To LongDecimal_rows.Count - 1
            ' Two-decimal display format for the pressure set-point rows.
            dg_display.CellFormat(LongDecimal_rows(i), 1) = "{0:0.00}"
        Next
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Column indexes 0 to 3 hold name, value, lookup key and row number. Only the first two
        ' are displayed.
        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ConvertDataFromStructureToDataTableAll(dg_table)
    End Sub

    ''' <summary>
    ''' Chooses each visible record's display by Title. Title 0 is a number, weight or pressure; 1
    ''' is a section header; 2 is a combo choice; 3 is a time; 4 is a temperature; 5 is a
    ''' differential. Some types add no row on IND85C models, and the cut start times appear only on
    ''' Industrial models. IsRowSkipped must make the same choices so that row_number stays equal to
    ''' the number of rows added.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableAll(ByRef dg_table As datagridTable)
        ' row_number is only advanced after a record's row is handled (see the second Select
        ' below); a choice of an unlisted type is passed over with Continue For. Rows are numbered
        ' 0, 1, 2… in list order, counting only records that produced a row.
        Dim row_number As Integer = 0
        ' Positions passed to Increase when inserting into Decimal_rows and LongDecimal_rows. Both
        ' restart at 0 on each conversion.
        Dim row_number_for_decimal As Integer = 0
        Dim row_number_for_long_decimal As Integer = 0
        m_listShownRecords.Clear()
        Try
            With dg_table
                For i As Short = 0 To m_listStructAlarmSetting.Count - 1
                    m_objAlarmSettingParameters = m_listStructAlarmSetting(i)
                    ' False for hidden records, which get no row.
                    If m_listStructAlarmSetting(i).IsDisplay = 1 Then

                        'set the format for visible table
                        Select Case m_objAlarmSettingParameters.Title
                            Case 0
                                Select Case m_listStructAlarmSetting(i).Type
                                    Case EnumAlarmSettingTableVer8.MainTimeRange1_Start
                                        dg_table.AddRow()
                                        ' The label's "#" placeholder becomes the one-based Num,
                                        ' so Num = 2 shows 3. The column-2 key gets the same " 3"
                                        ' suffix, which keeps entries of one type apart.
                                        .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString).ToString.Replace("#", (m_objAlarmSettingParameters.Num + 1).ToString)
                                        .Item(row_number, 1, -1) = WeightToView(m_listStructAlarmSetting(i).Value, True)
                                        .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString & " " & m_objAlarmSettingParameters.Num + 1
                                        .Item(row_number, 3, -1) = row_number

                                    Case EnumAlarmSettingTableVer8.BathTimeRange1_Start
                                        dg_table.AddRow()
                                        .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(row_number, 1, -1) = WeightToView(m_listStructAlarmSetting(i).Value, True)
                                        .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(row_number, 3, -1) = row_number

                                    ' On both IND85C models these five types add no row, and
                                    ' IsRowSkipped lists them so row_number does not advance.
                                    Case EnumAlarmSettingTableVer8.PulldowmTimeMin, EnumAlarmSettingTableVer8.OilHeaterMax_VELVONO, EnumAlarmSettingTableVer8.MotorTempMain_VELVONO, EnumAlarmSettingTableVer8.OilTempMain_VELVONO, EnumAlarmSettingTableVer8.PulldowmTimeMax
                                        Select Case m_enumPlatinumType
                                            Case DalnoMex.ControllerType.IND85C_New, DalnoMex.ControllerType.IND85C_Old
                                            Case Else
                                                dg_table.AddRow()
                                                .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                                .Item(row_number, 1, -1) = String.Format(m_listStructAlarmSetting(i).Value, "0")
                                                .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                                .Item(row_number, 3, -1) = row_number
                                        End Select

                                    ' Same IND85C rule as above. These rows are also registered
                                    ' for the one-decimal format.
                                    Case EnumAlarmSettingTableVer8.MainSignalDifferential_ON_OFF, EnumAlarmSettingTableVer8.MaxPressureDrop, EnumAlarmSettingTableVer8.CondenserTemp_High, EnumAlarmSettingTableVer8.HPSwitchSignal, EnumAlarmSettingTableVer8.AirFlowDrop
                                        Select Case m_enumPlatinumType
                                            Case DalnoMex.ControllerType.IND85C_New, DalnoMex.ControllerType.IND85C_Old
                                            Case Else
                                                dg_table.AddRow()
                                                .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                                .Item(row_number, 1, -1) = String.Format(m_listStructAlarmSetting(i).Value, "0:0.0")
                                                .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                                Decimal_rows.Insert(Increase(row_number_for_decimal), row_number)
                                                .Item(row_number, 3, -1) = row_number
                                        End Select

                                    ' For pressure set-points the label's unit follows
                                    ' length_unit: PSI for inch units, BAR otherwise. The value is
                                    ' converted by PsiToView and shown with two decimals through
                                    ' LongDecimal_rows.
                                    Case EnumAlarmSettingTableVer8.MainLowSP, EnumAlarmSettingTableVer8.MainHighSP
                                        dg_table.AddRow()
                                        Dim pressure_unit As String = " (BAR)"
                                        If length_unit = DalnoMex.LengthUnits.Inch Then
                                            pressure_unit = " (PSI)"
                                        End If
                                        .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString) & pressure_unit
                                        .Item(row_number, 1, -1) = PsiToView(m_listStructAlarmSetting(i).Value)
                                        .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        LongDecimal_rows.Insert(Increase(row_number_for_long_decimal), row_number)
                                        .Item(row_number, 3, -1) = row_number

                                    ' Label and key carry the one-based Num; Num = 0 gives the
                                    ' suffix " 1".
                                    Case EnumAlarmSettingTableVer8.Level_Controller_Difference
                                        dg_table.AddRow()
                                        .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString) & " " & m_objAlarmSettingParameters.Num + 1
                                        .Item(row_number, 1, -1) = String.Format(m_listStructAlarmSetting(i).Value, "0")
                                        .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString & " " & m_objAlarmSettingParameters.Num + 1
                                        .Item(row_number, 3, -1) = row_number
                                    Case Else
                                        dg_table.AddRow()
                                        .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(row_number, 1, -1) = String.Format(m_listStructAlarmSetting(i).Value, "0")
                                        .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(row_number, 3, -1) = row_number
                                End Select
                            ' Title 1 rows are section headers. They get no value, key or row
                            ' number in columns 2 and 3, they are registered in header_rows_list,
                            ' and UpdateStruct has no case for them.
                            Case 1
                                Select Case m_listStructAlarmSetting(i).Type
                                    Case EnumAlarmSettingTableVer8.MainSignalDifferential_ON_OFF_Sub_Header, EnumAlarmSettingTableVer8.MainSignalDifferential_ON_OFF_Sub_Header_For_PLATINUM_LINE_WIT, EnumAlarmSettingTableVer8.MotorSafety_Sub_header
                                        Select Case m_enumPlatinumType
                                            Case DalnoMex.ControllerType.IND85C_New, DalnoMex.ControllerType.IND85C_Old
                                            Case Else
                                                dg_table.AddRow()
                                                header_rows_list.Insert(Increase(m_intRowIndexForHeader), row_number)
                                                .Item(row_number, 0, -1) = Language("AlarmSetParametersHeader_" & m_objAlarmSettingParameters.Type.ToString)
                                                .Item(row_number, 1, -1) = ""
                                        End Select

                                    Case Else
                                        dg_table.AddRow()
                                        header_rows_list.Insert(Increase(m_intRowIndexForHeader), row_number)
                                        .Item(row_number, 0, -1) = Language("AlarmSetParametersHeader_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(row_number, 1, -1) = ""
                                End Select

                            ' Title 2 rows show a stored number as a localized choice and register
                            ' a combo definition for the row. An unlisted type adds no row, and
                            ' Continue For also skips the row_number step below.
                            Case 2
                                Select Case m_objAlarmSettingParameters.Type
                                    Case EnumAlarmSettingTableVer8.OilReturnStartTime
                                        Select Case m_enumPlatinumType
                                            Case DalnoMex.ControllerType.IND85C_New, DalnoMex.ControllerType.IND85C_Old
                                            Case Else
                                                dg_table.AddRow()
                                                .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                                .Item(row_number, 1, -1) = Language("PP_PerMinOrHour" & m_objAlarmSettingParameters.Value)
                                                .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                                .Item(row_number, 3, -1) = row_number
                                                define_grid_cell_combo(row_number, 1, "PerMinOrHour", combo_rows, Nothing, Nothing)
                                        End Select

                                    Case EnumAlarmSettingTableVer8.ProductErrorActiveAlarm
                                        dg_table.AddRow()
                                        .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(row_number, 1, -1) = Language("PP_Yes_No" & m_objAlarmSettingParameters.Value)
                                        .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type
                                        .Item(row_number, 3, -1) = row_number
                                        define_grid_cell_combo(row_number, 1, "COMBO_NO_YES", combo_rows, Nothing, Nothing)

                                    Case EnumAlarmSettingTableVer8.WeekDayScheduleStart
                                        dg_table.AddRow()
                                        .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        ' Value is cast to WeekDays and its member name forms the
                                        ' key, matching the item keys PrepareGridForDisplay builds
                                        ' for "WeekDays".
                                        .Item(row_number, 1, -1) = Language("WeekDays_" & CType(m_objAlarmSettingParameters.Value, DalnoMex.WeekDays).ToString)
                                        .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(row_number, 3, -1) = row_number
                                        define_grid_cell_combo(row_number, 7, "WeekDays", combo_rows, Nothing, Nothing)

                                    Case EnumAlarmSettingTableVer8.MainTimeHeader, EnumAlarmSettingTableVer8.BathTimeHeader
                                        dg_table.AddRow()
                                        .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(row_number, 1, -1) = Language("PP_Related" & m_objAlarmSettingParameters.Value)
                                        .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(row_number, 3, -1) = row_number
                                        define_grid_cell_combo(row_number, 2, "Related", combo_rows, Nothing, Nothing)

                                    Case EnumAlarmSettingTableVer8.SuctionPressure_Blockage, EnumAlarmSettingTableVer8.LLSV360SignalStartTime
                                        Select Case m_enumPlatinumType
                                            Case DalnoMex.ControllerType.IND85C_New, DalnoMex.ControllerType.IND85C_Old
                                            Case Else
                                                dg_table.AddRow()
                                                .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                                .Item(row_number, 1, -1) = Language("PP_Yes_No" & m_objAlarmSettingParameters.Value)
                                                .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type
                                                .Item(row_number, 3, -1) = row_number
                                                define_grid_cell_combo(row_number, 1, "COMBO_NO_YES", combo_rows, Nothing, Nothing)
                                        End Select
                                    Case Else
                                        Continue For
                                End Select

                            ' Title 3 values are turned into time text by FromNumToTime here and
                            ' back into numbers by FromTimeToNum in UpdateStruct.
                            Case 3
                                Select Case m_listStructAlarmSetting(i).Type
                                    Case EnumAlarmSettingTableVer8.MainRestoreTime1, EnumAlarmSettingTableVer8.MainRestoreTime2, EnumAlarmSettingTableVer8.MainRestoreTime3, EnumAlarmSettingTableVer8.WeekDayScheduleEnd
                                        Select Case m_enumPlatinumType
                                            Case DalnoMex.ControllerType.IND85C_New, DalnoMex.ControllerType.IND85C_Old
                                            Case Else
                                                dg_table.AddRow()
                                                .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                                .Item(row_number, 1, -1) = FromNumToTime(m_listStructAlarmSetting(i).Value)
                                                .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                                .Item(row_number, 3, -1) = row_number
                                        End Select

                                    ' Cut start times are shown only on Industrial_New and
                                    ' Industrial_Old, and IsRowSkipped returns False for exactly
                                    ' those two models.
                                    Case EnumAlarmSettingTableVer8.ProductCutStartTime, EnumAlarmSettingTableVer8.BathCutStartTime
                                        Select Case m_enumPlatinumType
                                            Case DalnoMex.ControllerType.Industrial_New, DalnoMex.ControllerType.Industrial_Old
                                                dg_table.AddRow()
                                                .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                                .Item(row_number, 1, -1) = FromNumToTime(m_listStructAlarmSetting(i).Value)
                                                .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                                .Item(row_number, 3, -1) = row_number
                                        End Select

                                    Case Else
                                        dg_table.AddRow()
                                        .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(row_number, 1, -1) = FromNumToTime(m_listStructAlarmSetting(i).Value)
                                        .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(row_number, 3, -1) = row_number
                                End Select

                            ' Temperatures are converted by TempToView and formatted with one
                            ' decimal.
                            Case 4
                                dg_table.AddRow()
                                .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                .Item(row_number, 1, -1) = TempToView(m_listStructAlarmSetting(i).Value, True)
                                .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                Decimal_rows.Insert(Increase(row_number_for_decimal), row_number)
                                .Item(row_number, 3, -1) = row_number

                            Case 5
                                ' Differentials are converted by DiffToView and formatted with one
                                ' decimal.
                                dg_table.AddRow()
                                .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                .Item(row_number, 1, -1) = DiffToView(m_listStructAlarmSetting(i).Value)
                                .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                Decimal_rows.Insert(Increase(row_number_for_decimal), row_number)
                                .Item(row_number, 3, -1) = row_number
                        End Select
                        'adding row for VELVONO
                        If Not IsRowSkipped(m_listStructAlarmSetting(i).Type) Then
                            ' A record is tied to its row only here, after the Select. A skipped
                            ' type gets no row, no shown-list entry and no row_number step. row is
                            ' a Byte, so a row_number above 255 raises OverflowException, which
                            ' the Catch below logs.
                            m_objAlarmSettingParameters.row = row_number
                            ' Stored back because the scratch record is a copy of the list
                            ' element.
                            m_listStructAlarmSetting(i) = m_objAlarmSettingParameters
                            m_listShownRecords.Add(i)
                            row_number += 1
                        End If
                    End If
                Next
            End With
            ' Both fields get the number of rows added; for example, 12 visible records of which 2
            ' are skipped give 10.
            Local_Total_Row = row_number
            m_intTableTotalRows = row_number
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            ' Any exception ends the pass and is logged. Rows added before it stay in the table.
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", m_intControllerID, 0, ex.ToString, 0, False, "", False)
        End Try
    End Sub


    ''' <summary>
    ''' Compares an element with SearchedValue: strings case-insensitively, combo definitions by
    ''' grid_row, and anything else by plain equality.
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

    Private Function GetValueFromGridByName(ByVal dg_table As DalnoMex.datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0, Optional ByRef param_row_number As Integer = 0) As Object
        ' Selects rows whose Column3 equals param_name; under default DataTable naming that is
        ' column index 2, the lookup key. Single quotes are doubled so a quote in the name cannot
        ' end the filter literal. param_index chooses among duplicates in table order and must be
        ' below the match count, or indexing throws. The ByRef row number comes from index 3.
        Dim table_rows() As DataRow = dg_table.GetDataTable.Select("Column3='" & Replace(param_name, "'", "''") & "'")
        GetValueFromGridByName = table_rows(param_index).Item(1)
        param_row_number = table_rows(param_index).Item(3)
    End Function

    Private Function GetRowNumFromGridByName(ByVal dg_table As DalnoMex.datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0) As Object
        Dim table_rows() As DataRow = dg_table.GetDataTable.Select("Column3='" & Replace(param_name, "'", "''") & "'")
        ' Same lookup as GetValueFromGridByName, returning only the row number stored at index 3.
        GetRowNumFromGridByName = table_rows(param_index).Item(3)
    End Function

    ''' <summary>
    ''' The types that get no grid row, so no row number, on this controller model. The IND85C list
    ''' must match the types that add no row for IND85C models in ConvertDataFromStructureToDataTable;
    ''' if a type skips AddRow but is not listed here, row_number runs ahead of the rows actually
    ''' added, and later rows are written to the wrong index.
    ''' </summary>
    Private Function IsRowSkipped(ByVal alarm_type As EnumAlarmSettingTableVer8) As Boolean
        Select Case alarm_type
            Case EnumAlarmSettingTableVer8.ProductCutStartTime, EnumAlarmSettingTableVer8.BathCutStartTime
                Select Case m_enumPlatinumType
                    Case DalnoMex.ControllerType.Industrial_New, DalnoMex.ControllerType.Industrial_Old
                        Return False
                End Select
                ' Cut start times count as skipped on every model except the two Industrial ones.
                Return True
            Case EnumAlarmSettingTableVer8.PulldowmTimeMin,
             EnumAlarmSettingTableVer8.OilHeaterMax_VELVONO,
             EnumAlarmSettingTableVer8.MotorTempMain_VELVONO,
             EnumAlarmSettingTableVer8.OilTempMain_VELVONO,
             EnumAlarmSettingTableVer8.PulldowmTimeMax,
             EnumAlarmSettingTableVer8.MainSignalDifferential_ON_OFF,
             EnumAlarmSettingTableVer8.MaxPressureDrop,
             EnumAlarmSettingTableVer8.CondenserTemp_High,
             EnumAlarmSettingTableVer8.HPSwitchSignal,
             EnumAlarmSettingTableVer8.AirFlowDrop,
             EnumAlarmSettingTableVer8.MainSignalDifferential_ON_OFF_Sub_Header,
             EnumAlarmSettingTableVer8.MainSignalDifferential_ON_OFF_Sub_Header_For_PLATINUM_LINE_WIT,
             EnumAlarmSettingTableVer8.MotorSafety_Sub_header,
             EnumAlarmSettingTableVer8.SuctionPressure_Blockage,
             EnumAlarmSettingTableVer8.LLSV360SignalStartTime,
             EnumAlarmSettingTableVer8.OilReturnStartTime,
             EnumAlarmSettingTableVer8.MainRestoreTime1,
             EnumAlarmSettingTableVer8.MainRestoreTime2,
             EnumAlarmSettingTableVer8.MainRestoreTime3,
             EnumAlarmSettingTableVer8.WeekDayScheduleEnd
                ' The listed types are skipped only on IND85C_New and IND85C_Old. On other models
                ' they fall through to the final False.
                Select Case m_enumPlatinumType
                    Case DalnoMex.ControllerType.IND85C_New, DalnoMex.ControllerType.IND85C_Old
                        Return True
                End Select
        End Select
        ' Any other type always gets a row.
        Return False
    End Function

    ''' <summary>
    ''' Writes edited grid values back into the records before transmit, through each record's
    ''' stored row. A record is read only if it is visible, not skipped on this model, and given a
    ''' row by the last conversion, so all other records pass through unchanged.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try
            For ii As Short = 0 To m_listStructAlarmSetting.Count - 1
                m_objAlarmSettingParameters = m_listStructAlarmSetting(ii)
                If m_listStructAlarmSetting(ii).IsDisplay = 1 AndAlso Not IsRowSkipped(m_objAlarmSettingParameters.Type) AndAlso m_listShownRecords.Contains(ii) Then
                    Select Case m_objAlarmSettingParameters.Title
                        ' Title 0 reverses the view conversions: weight time ranges go through
                        ' WeightToTransmit, pressure set-points through PsiToTransmit, and every
                        ' other type takes the cell value as it is.
                        Case 0
                            Select Case m_listStructAlarmSetting(ii).Type
                                Case EnumAlarmSettingTableVer8.MainTimeRange1_Start, EnumAlarmSettingTableVer8.BathTimeRange1_Start
                                    m_objAlarmSettingParameters.Value = WeightToTransmit(dg_table.Item(m_objAlarmSettingParameters.row, 1, -1))
                                Case EnumAlarmSettingTableVer8.MainLowSP, EnumAlarmSettingTableVer8.MainHighSP
                                    m_objAlarmSettingParameters.Value = PsiToTransmit(dg_table.Item(m_objAlarmSettingParameters.row, 1, -1))
                                Case Else
                                    m_objAlarmSettingParameters.Value = dg_table.Item(m_objAlarmSettingParameters.row, 1, -1)
                            End Select
                        Case 2
                            ' Combo rows are read from the display grid, not the data table. Title
                            ' 1 headers have no case and keep their values.
                            m_objAlarmSettingParameters.Value = dg_display.Item(m_objAlarmSettingParameters.row, 1)

                        Case 3
                            ' Time text is converted back to the stored number, the reverse of
                            ' FromNumToTime.
                            m_objAlarmSettingParameters.Value = FromTimeToNum(dg_table.Item(m_objAlarmSettingParameters.row, 1, -1))

                        Case 4
                            ' Temperature text is converted back to its transmitted form, the
                            ' reverse of TempToView.
                            m_objAlarmSettingParameters.Value = TempToTransmit(dg_table.Item(m_objAlarmSettingParameters.row, 1, -1))

                        Case 5
                            ' Differential text is converted back to its transmitted form, the
                            ' reverse of DiffToView.
                            m_objAlarmSettingParameters.Value = DiffToTransmit(dg_table.Item(m_objAlarmSettingParameters.row, 1, -1))
                    End Select
                End If
                ' Stored back for every record, changed or not, because the scratch record is a
                ' separate copy.
                m_listStructAlarmSetting(ii) = m_objAlarmSettingParameters
            Next
        Catch ex As Exception
            ' Any failure cancels the transmit through AbortTransmit and is logged. Records
            ' handled before the failure keep their new values.
            AbortTransmit = True
            Utilities.WriteErrorToFile("NewAlaramSetting", "UpdateStruct", m_intControllerID, 0, ex.ToString, 0, False, "", False)
        End Try
    End Sub


    ''' <summary>
    ''' Type, Num, Value, Title and IsDisplay are converted in that order by both copy routines. row
    ''' exists only on this side and is set by the grid conversion.
    ''' </summary>
    Public Structure AlarmSetting_Struct
        Dim Type As EnumAlarmSettingTableVer8
        Dim Num As Integer
        Dim Value As Single 'Float
        ''' <summary>
        ''' Selects the display and read-back mode, 0 to 5, where 1 marks a section header.
        ''' </summary>
        Dim Title As Short 'Int16
        ''' <summary>
        ''' Only the value 1 makes the record eligible for a grid row.
        ''' </summary>
        Dim IsDisplay As Short 'Int16
        ''' <summary>
        ''' Zero-based grid row assigned during conversion, limited by Byte to 0–255.
        ''' </summary>
        Dim row As Byte 'Table row
    End Structure

    Private Structure combo_def
        Dim grid_row As Integer
        Dim nof_combo_rows As Integer
        Dim type As String
        Dim name As String
    End Structure

End Class
