' Shows the controller's alarm-setting table as a grid of labels and values and writes edits back
' to the controller records. CopyDataForReceive decodes a flat buffer into AlarmSetting_Struct
' records. The number of records comes from the TableSize setter, which divides the reported size
' by the record size set in InitializeTable. ConvertDataFromStructureToDataTable lays the records
' out by controller type, stamps each shown record with its grid row, and collects the header,
' combo and decimal rows that PrepareGridForDisplay then styles. UpdateStruct reads values back
' through those stored rows, and CopyDataForTransmit encodes the whole list.
Imports System.ComponentModel
Imports StandardMeasuringMessureUnit
Imports DalnoMex
Imports SharedControls
''' <summary>
''' Each record's Title selects how it is shown and read back: 0 plain number (with per-type
''' exceptions), 1 header row, 2 combo, 3 FromNumToTime text, 4 TempToView text, 5 DiffToView text.
''' Titles outside 0 to 5 produce no cell text but still take a row number.
''' </summary>
Public Class AlarmSettingNew
    Inherits cPlatinumProTable
    ''' <summary>
    ''' One controller record. Type, Num, Value, Title and IsDisplay are received and sent in that
    ''' order. row is never converted; it only holds the grid row the last conversion gave the
    ''' record.
    ''' </summary>
    Public Structure AlarmSetting_Struct
        Dim Type As EnumAlarmSetting
        ''' <summary>
        ''' Zero-based; labels and keys show Num + 1, so Num 0 appears as 1.
        ''' </summary>
        Dim Num As Integer
        ''' <summary>
        ''' Held in controller units; the view and transmit helpers convert it to and from grid
        ''' text.
        ''' </summary>
        Dim Value As Single
        Dim Title As Short
        ''' <summary>
        ''' Only records with IsDisplay equal to 1 get grid rows or are read back; all others are
        ''' still transmitted unchanged.
        ''' </summary>
        Dim IsDisplay As Short
        Dim row As Byte
    End Structure
    ''' <summary>
    ''' Holds every received record in buffer order. The conversions and UpdateStruct replace
    ''' elements in place, and CopyDataForTransmit sends the whole list.
    ''' </summary>
    Protected m_listStructAlarmSetting As New List(Of AlarmSetting_Struct)

    Private m_objSysAlarmSetting As Ralsator.Sys_Alarm_Setting

    Private Structure combo_def
        Dim grid_row As Integer
        Dim nof_combo_rows As Integer
        Dim type As String
        Dim name As String
    End Structure
    ''' <summary>
    ''' Scratch copy of the record being handled. Because the struct is a value type, a change
    ''' reaches the list only when the copy is assigned back.
    ''' </summary>
    Private m_objAlarmSettingParameters As AlarmSetting_Struct

    Dim header_rows As Byte()
    ''' <summary>
    ''' Grid rows that PrepareGridForDisplay renders as headers. Title 1 records fill it at
    ''' positions given by increase(m_intRowIndexForHeader).
    ''' </summary>
    Dim header_rows_list As New List(Of Integer)

    ''' <summary>
    ''' Holds DalnoMex.combo_def entries added by define_grid_cell_combo, one per combo value cell;
    ''' PrepareGridForDisplay casts each back to read its row, size and name.
    ''' </summary>
    Dim combo_rows As New List(Of Object)

    ''' <summary>
    ''' Row numbers whose value cell gets a one-decimal format; LongDecimal_rows gets two decimals
    ''' and is used for the pressure rows.
    ''' </summary>
    Dim Decimal_rows As New List(Of Object)
    Dim LongDecimal_rows As New List(Of Object)
    Dim m_intRowIndexForCombo As Integer = 0
    Dim m_intRowIndexForHeader As Integer = 0
    Dim m_intRowIndexForDecimal As Integer = 0

    Dim m_listIntTypesCount As New List(Of EnumAlarmSetting)
    ' The records given a grid row by the last conversion; UpdateStruct reads back only these.
    Dim m_listShownRecords As New List(Of Integer)

    ''' <summary>
    ''' Hides column headers and enables send-to. It also sets m_boolReadTableSizeFromController,
    ''' which lets the TableSize setter derive the record count.
    ''' </summary>
    Sub New()
        MyBase.New()
        m_intTableCommandID = 59
        _ShowColumnsHeader = False
        enable_send_to = True
        m_boolReadTableSizeFromController = True
    End Sub
    ''' <summary>
    ''' Number of records CopyDataForReceive decodes. It stays 0, so nothing is read, until
    ''' TableSize is set while a positive record size is known.
    ''' </summary>
    Dim m_intMaxAlarmsParameter As Integer
    Dim Local_Total_Row As Integer
    Public Overrides Property TableSize As Integer
        Get
            Return MyBase.TableSize
        End Get
        Set(value As Integer)
            ' The total is stored even when no record count can be derived from it.
            m_intTotalTableDataSize = value
            ' CInt rounds the floating quotient to the nearest integer, with halves going to the
            ' even number. For example, with a record size of 16, a size of 165 gives 10 records,
            ' 168 (10.5) gives 10, and 184 (11.5) gives 12.
            If m_boolReadTableSizeFromController And m_intRecordSize > 0 Then
                m_intMaxAlarmsParameter = CInt(m_intTotalTableDataSize / m_intRecordSize)
            End If
        End Set
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' m_intRecordSize must be set here, before the controller's table size arrives; the
        ' TableSize setter skips the record count while the size is 0.
        m_objAlarmSettingParameters = New AlarmSetting_Struct
        m_intRecordSize = Utilities.sizeof(m_objAlarmSettingParameters) - 1 'Minus 1 because every byte is sent as short (16 bit)
    End Sub
    ''' <summary>
    ''' Decodes m_intMaxAlarmsParameter records from conv_buf. index starts at 1 and is shared by
    ''' all calls without reset, so the field order below must mirror CopyDataForTransmit exactly.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()
        Dim index As Integer = 1
        Try
            For fct As Integer = 0 To m_intMaxAlarmsParameter - 1
                ' A fresh struct per record, so row starts at 0 and no field carries over from the
                ' previous record.
                m_objAlarmSettingParameters = New AlarmSetting_Struct()
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Type, DataDirection.Input, index)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Num, DataDirection.Input, index)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Value, DataDirection.Input, index)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Title, DataDirection.Input, index)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.IsDisplay, DataDirection.Input, index)

                ' Every record is kept, hidden ones included, so CopyDataForTransmit writes each
                ' back in its own slot. An exception ends the loop but keeps the records added so far.
                m_listStructAlarmSetting.Add(m_objAlarmSettingParameters)

            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Encodes each list record into conv_buf with the same starting index and field order as
    ''' CopyDataForReceive. row is left out, so grid positions never reach the controller. An
    ''' exception stops the encoding without any report.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        Dim index As Integer = 1
        Try
            ' The records are written in list order, which is the order they were received.
            For fct As Integer = 0 To m_listStructAlarmSetting.Count - 1
                m_objAlarmSettingParameters = m_listStructAlarmSetting(fct)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Type, DataDirection.Output, index)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Num, DataDirection.Output, index)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Value, DataDirection.Output, index)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Title, DataDirection.Output, index)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.IsDisplay, DataDirection.Output, index)
            Next
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Styles the grid from the row lists built by the last conversion, so it must run after
    ''' ConvertDataFromStructureToDataTable. It returns True whenever it completes.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        Dim row As Integer
        ' Column 0 holds the translated labels, so only the value cells in column 1 can be edited.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        Dim this_changed_row As DalnoMex.combo_def

        ' Each listed value cell becomes a combo box cell in this pass; the next pass assigns its
        ' items.
        For row = 0 To combo_rows.Count - 1
            this_changed_row = combo_rows(row)
            dg_display.CellPresentation(this_changed_row.grid_row, 1) = New DataGridViewComboBoxCell
        Next
        For row = 0 To combo_rows.Count - 1
            this_changed_row = combo_rows(row)
            ' The bound is inclusive, so nof_combo_rows of 1 gives items for indexes 0 and 1. Item
            ' text uses the same Language keys the conversions write into column 1, so a cell's
            ' current text matches one of its items. For example, Value 1 on a COMBO_NO_YES row
            ' shows PP_Yes_No1, which is item 1.
            For lang = 0 To this_changed_row.nof_combo_rows
                If this_changed_row.name = "WeekDays" Then
                    dg_display.ComboCellList(this_changed_row.grid_row, 1) = Language($"{this_changed_row.name}_{CType(lang, WeekDays).ToString}")
                ElseIf this_changed_row.name = "COMBO_NO_YES" Then
                    dg_display.ComboCellList(this_changed_row.grid_row, 1) = Language($"PP_Yes_No{lang}")
                Else
                    dg_display.ComboCellList(this_changed_row.grid_row, 1) = Language($"{this_changed_row.name}{lang}")
                End If
            Next
        Next

        ' Header rows are marked on column 0, where their translated title sits; their value cell
        ' is empty.
        For row = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list(row), 0)
        Next
        ' These formats take effect only if the grid holds a number in the cell; the time and
        ' combo rows are never listed here.
        For row = 0 To Decimal_rows.Count - 1
            dg_display.CellFormat(Decimal_rows(row), 1) = "{0:0.0}"
        Next
        For row = 0 To LongDecimal_rows.Count - 1
            dg_display.CellFormat(LongDecimal_rows(row), 1) = "{0:0.00}"
        Next
        Return True

    End Function
    ''' <summary>
    ''' The conversions fill indexes 0 to 3 (label, value, lookup key and row number); the first two
    ''' are the label and value that PrepareGridForDisplay styles.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' Cleared first so UpdateStruct reads back only rows numbered in this pass and never a row
        ' number left from an earlier layout.
        m_listShownRecords.Clear()
        Select Case m_enumPlatinumType
            ' These two controller types use the reduced layout; every other type uses the full
            ' one.
            Case ControllerType._16_DI_16_PIG_NOZZLE_, ControllerType.PRO_B
                ConvertDataFromStructureToDataTablePigs(dg_table)
            Case Else
                ConvertDataFromStructureToDataTableAll(dg_table)
        End Select
    End Sub
    ''' <summary>
    ''' Reduced layout. It skips several ventilation, gas and offset types, headers and time rows
    ''' for some week-day and overtime types, and all Title 2 types except week days and
    ''' FeederOffDuringOvertime. Records whose Type falls in the start_week_days to breed_day range
    ''' are never given a row number, even when a row is added for them.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTablePigs(ByRef dg_table As datagridTable)
        Dim row As Integer = 0
        Dim dec_idx As Integer = 0
        Dim LongDec_idx As Integer = 0
        Try
            With dg_table

                For fct As Int16 = 0 To m_listStructAlarmSetting.Count - 1
                    m_objAlarmSettingParameters = m_listStructAlarmSetting(fct)
                    If m_listStructAlarmSetting(fct).IsDisplay = 1 Then
                        Select Case m_objAlarmSettingParameters.Title
                            Case 0
                                Select Case m_listStructAlarmSetting(fct).Type
                                    Case EnumAlarmSetting.BaroMetricValue
                                        .AddRow()
                                        ' Any # in the translated label becomes Num + 1, so with
                                        ' Num 2 the label shows 3 where the # was.
                                        .Item(row, 0, -1) = Language($"AlarmSetParameters_{m_objAlarmSettingParameters.Type.ToString}").ToString.Replace("#", (m_objAlarmSettingParameters.Num + 1).ToString)
                                        ' WeightToView converts the stored value for display;
                                        ' UpdateStruct reverses it with WeightToTransmit.
                                        .Item(row, 1, -1) = WeightToView(m_listStructAlarmSetting(fct).Value, True)
                                        ' Index 2 is the key that GetValueFromGridByName searches.
                                        ' The Num + 1 suffix keeps several records of one type
                                        ' distinct. Index 3 keeps the row number that it reports.
                                        .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString & " " & (m_objAlarmSettingParameters.Num + 1)
                                        .Item(row, 3, -1) = row

                                    ' In the pig layout these types are skipped, so no grid row
                                    ' and no row number is given to them.
                                    Case EnumAlarmSetting.BarSP_Offset,
                                         EnumAlarmSetting.BarSP_Offset_ventilation_only,
                                         EnumAlarmSetting.Min_Vent_Speed_Div_Factor,
                                         EnumAlarmSetting.TiltOff,
                                         EnumAlarmSetting.SinusBirdSilence,
                                         EnumAlarmSetting.CO2A,
                                         EnumAlarmSetting.NH3H,
                                         EnumAlarmSetting.Min_Vent_Pressure,
                                         EnumAlarmSetting.Min_Vent_Pressure_Range,
                                         EnumAlarmSetting.Sinus_Offset
                                        Continue For

                                    Case EnumAlarmSetting.Min_speed_limit
                                        .AddRow()
                                        .Item(row, 0, -1) = Language($"AlarmSetParameters_{m_objAlarmSettingParameters.Type.ToString}") & " " & (m_objAlarmSettingParameters.Num + 1)
                                        ' Value is passed as the format string, so the cell shows
                                        ' the value's plain text, for example 12.5 as "12.5"; the
                                        ' "0" argument fills no placeholder.
                                        .Item(row, 1, -1) = String.Format(m_listStructAlarmSetting(fct).Value, "0")
                                        .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString & " " & (m_objAlarmSettingParameters.Num + 1)
                                        .Item(row, 3, -1) = row

                                    Case EnumAlarmSetting.min_pressure, EnumAlarmSetting.max_pressure  'pressure kPa, bar
                                        .AddRow()
                                        ' The unit suffix follows length_unit: PSI when it is
                                        ' LengthUnits.PSI, otherwise BAR. PsiToView converts the
                                        ' stored value, and PsiToTransmit reverses it in
                                        ' UpdateStruct.
                                        Dim u As String = " (BAR)"
                                        If length_unit = LengthUnits.PSI Then
                                            u = " (PSI)"
                                        End If


                                        .Item(row, 0, -1) = Language($"AlarmSetParameters_{m_objAlarmSettingParameters.Type.ToString}") & u
                                        .Item(row, 1, -1) = PsiToView(m_listStructAlarmSetting(fct).Value)
                                        .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        ' Pressure rows get the two-decimal format in
                                        ' PrepareGridForDisplay.
                                        LongDecimal_rows.Insert(increase(LongDec_idx), row)
                                        .Item(row, 3, -1) = row

                                    Case Else
                                        .AddRow()
                                        .Item(row, 0, -1) = Language($"AlarmSetParameters_{m_objAlarmSettingParameters.Type.ToString}")
                                        .Item(row, 1, -1) = String.Format(m_listStructAlarmSetting(fct).Value, "0")
                                        .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(row, 3, -1) = row
                                End Select
                            Case 1
                                Select Case m_listStructAlarmSetting(fct).Type
                                    Case EnumAlarmSetting.start_week_days,
                                        EnumAlarmSetting.reset_week_days,
                                        EnumAlarmSetting.WateringDays

                                    Case Else
                                        .AddRow()
                                        ' The header title comes from an AlarmSetParametersHeader_
                                        ' key, not the AlarmSetParameters_ key used for values,
                                        ' and its value cell is left empty.
                                        header_rows_list.Insert(increase(m_intRowIndexForHeader), row)
                                        .Item(row, 0, -1) = Language($"AlarmSetParametersHeader_{m_objAlarmSettingParameters.Type.ToString}")
                                        .Item(row, 1, -1) = ""
                                End Select
                            Case 2
                                Select Case m_objAlarmSettingParameters.Type
                                    Case EnumAlarmSetting.start_week_days,
                                        EnumAlarmSetting.reset_week_days
                                        .AddRow()
                                        .Item(row, 0, -1) = Language($"AlarmSetParameters_{m_objAlarmSettingParameters.Type.ToString}")
                                        ' Value is cast to WeekDays and its name picks the text,
                                        ' so the cell matches one of the WeekDays_ items that
                                        ' PrepareGridForDisplay lists for this row.
                                        .Item(row, 1, -1) = Language($"WeekDays_{CType(m_objAlarmSettingParameters.Value, WeekDays).ToString}")
                                        .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(row, 3, -1) = row
                                        'Handle Week days Combo
                                        define_grid_cell_combo(row, 7, "WeekDays", combo_rows)

                                    Case EnumAlarmSetting.FeederOffDuringOvertime
                                        .AddRow()
                                        .Item(row, 0, -1) = Language($"AlarmSetParameters_{m_objAlarmSettingParameters.Type.ToString}")
                                        .Item(row, 1, -1) = Language($"AlarmSetting_FeederOffDuringOvertime_Combo{m_objAlarmSettingParameters.Value}")
                                        .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(row, 3, -1) = row
                                        ' Value selects the translated text by its number, and the
                                        ' same key prefix names the combo, so the shown text
                                        ' matches a combo item.
                                        define_grid_cell_combo(row, 2, "AlarmSetting_FeederOffDuringOvertime_Combo", combo_rows)

                                    Case EnumAlarmSetting.CO2EnableOrDisable,
                                         EnumAlarmSetting.NH3EnableOrDisable

                                    Case Else
                                        ' Any other combo type gets no row and is not added to
                                        ' m_listShownRecords, so UpdateStruct leaves it as
                                        ' received.
                                        Continue For
                                End Select
                            Case 3
                                Select Case m_listStructAlarmSetting(fct).Type
                                    Case EnumAlarmSetting.FeederOnDuringOvertime,
                                        EnumAlarmSetting.FanOnDuringOvertime
                                        'Handle special presentations when necessary
                                    Case Else
                                        .AddRow()
                                        .Item(row, 0, -1) = Language($"AlarmSetParameters_{m_objAlarmSettingParameters.Type.ToString}")
                                        ' FromNumToTime turns the stored number into time text;
                                        ' UpdateStruct reverses it with FromTimeToNum.
                                        .Item(row, 1, -1) = Utilities.FromNumToTime(m_listStructAlarmSetting(fct).Value)
                                        .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(row, 3, -1) = row
                                End Select
                            Case 4
                                .AddRow()
                                .Item(row, 0, -1) = Language($"AlarmSetParameters_{m_objAlarmSettingParameters.Type.ToString}")
                                ' Passes False to TempToView here, while the full layout passes
                                ' True for the same Title.
                                .Item(row, 1, -1) = TempToView(m_listStructAlarmSetting(fct).Value, False)
                                .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                ' Title 4 and Title 5 rows get the one-decimal format in
                                ' PrepareGridForDisplay.
                                Decimal_rows.Insert(increase(dec_idx), row)
                                .Item(row, 3, -1) = row
                            Case 5
                                .AddRow()
                                .Item(row, 0, -1) = Language($"AlarmSetParameters_{m_objAlarmSettingParameters.Type.ToString}")
                                .Item(row, 1, -1) = DiffToView(m_listStructAlarmSetting(fct).Value)
                                .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                Decimal_rows.Insert(increase(dec_idx), row)
                                .Item(row, 3, -1) = row

                        End Select

                        Select Case m_listStructAlarmSetting(fct).Type
                            ' Only types outside this range record their grid row and advance the
                            ' row counter. A type inside the range keeps the row it already held,
                            ' and UpdateStruct leaves it as received.
                            Case EnumAlarmSetting.start_week_days To EnumAlarmSetting.breed_day
                                'Skip Not Sinus pigs types
                            Case Else
                                ' The row number is stored on the record so UpdateStruct can find
                                ' the record's cell later without searching by key.
                                m_objAlarmSettingParameters.row = row
                                m_listStructAlarmSetting(fct) = m_objAlarmSettingParameters
                                m_listShownRecords.Add(fct)
                                row += 1
                        End Select
                    End If

                Next
            End With
            ' Number of rows numbered in this pass. An exception skips this line and leaves the
            ' earlier count, while the grid keeps the rows added before the failure.
            m_intTableTotalRows = row
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            ' Errors are logged, not raised, so the caller still receives a partly filled grid.
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", m_intControllerID, 0, ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Full layout. Every displayed record gets a row except Title 2 types outside the three
    ''' handled cases, and headers appear for every type. CO2 and NH3 flags become yes/no combos,
    ''' and the offset and pressure-band types show with one decimal.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableAll(ByRef dg_table As datagridTable)
        Dim row As Integer = 0
        Dim dec_idx As Integer = 0
        Dim LongDec_idx As Integer = 0
        Try
            With dg_table

                For fct As Int16 = 0 To m_listStructAlarmSetting.Count - 1
                    m_objAlarmSettingParameters = m_listStructAlarmSetting(fct)
                    If m_listStructAlarmSetting(fct).IsDisplay = 1 Then
                        Select Case m_objAlarmSettingParameters.Title
                            Case 0
                                Select Case m_listStructAlarmSetting(fct).Type
                                    Case EnumAlarmSetting.BaroMetricValue
                                        .AddRow()
                                        .Item(row, 0, -1) = Language($"AlarmSetParameters_{m_objAlarmSettingParameters.Type.ToString}").ToString.Replace("#", (m_objAlarmSettingParameters.Num + 1).ToString)
                                        .Item(row, 1, -1) = WeightToView(m_listStructAlarmSetting(fct).Value, True)
                                        .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString & " " & (m_objAlarmSettingParameters.Num + 1)
                                        .Item(row, 3, -1) = row

                                    Case EnumAlarmSetting.BarSP_Offset_ventilation_only,
                                        EnumAlarmSetting.TiltOff,
                                        EnumAlarmSetting.SinusBirdSilence,
                                        EnumAlarmSetting.Min_Vent_Pressure,
                                        EnumAlarmSetting.Min_Vent_Pressure_Range
                                        .AddRow()
                                        .Item(row, 0, -1) = Language($"AlarmSetParameters_{m_objAlarmSettingParameters.Type.ToString}")


                                        ' As with the whole-number rows, Value acts as the format
                                        ' string, so the text is the value itself; the one-decimal
                                        ' display comes from Decimal_rows.
                                        .Item(row, 1, -1) = String.Format(m_listStructAlarmSetting(fct).Value, "0:0.0")
                                        .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        Decimal_rows.Insert(increase(dec_idx), row)
                                        .Item(row, 3, -1) = row

                                    Case EnumAlarmSetting.Min_speed_limit
                                        .AddRow()
                                        .Item(row, 0, -1) = Language($"AlarmSetParameters_{m_objAlarmSettingParameters.Type.ToString}") & " " & (m_objAlarmSettingParameters.Num + 1)
                                        .Item(row, 1, -1) = String.Format(m_listStructAlarmSetting(fct).Value, "0")
                                        .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString & " " & (m_objAlarmSettingParameters.Num + 1)
                                        .Item(row, 3, -1) = row

                                    Case EnumAlarmSetting.min_pressure, EnumAlarmSetting.max_pressure  'pressure kPa, bar
                                        .AddRow()
                                        Dim u As String = " (BAR)"
                                        If length_unit = LengthUnits.PSI Then
                                            u = " (PSI)"
                                        End If


                                        .Item(row, 0, -1) = Language($"AlarmSetParameters_{m_objAlarmSettingParameters.Type.ToString}") & u
                                        .Item(row, 1, -1) = PsiToView(m_listStructAlarmSetting(fct).Value)
                                        .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        LongDecimal_rows.Insert(increase(LongDec_idx), row)
                                        .Item(row, 3, -1) = row

                                    Case Else
                                        .AddRow()
                                        .Item(row, 0, -1) = Language($"AlarmSetParameters_{m_objAlarmSettingParameters.Type.ToString}")
                                        .Item(row, 1, -1) = String.Format(m_listStructAlarmSetting(fct).Value, "0")
                                        .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(row, 3, -1) = row
                                End Select
                            Case 1
                                .AddRow()

                                ' Headers are shown here for every type, including the week-day
                                ' types that the reduced layout leaves out.
                                header_rows_list.Insert(increase(m_intRowIndexForHeader), row)
                                .Item(row, 0, -1) = Language($"AlarmSetParametersHeader_{m_objAlarmSettingParameters.Type.ToString}")
                                .Item(row, 1, -1) = ""
                            Case 2
                                Select Case m_objAlarmSettingParameters.Type
                                    Case EnumAlarmSetting.start_week_days,
                                        EnumAlarmSetting.reset_week_days
                                        .AddRow()
                                        .Item(row, 0, -1) = Language($"AlarmSetParameters_{m_objAlarmSettingParameters.Type.ToString}")
                                        .Item(row, 1, -1) = Language($"WeekDays_{CType(m_objAlarmSettingParameters.Value, WeekDays).ToString}")
                                        .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(row, 3, -1) = row
                                        'Handle Week days Combo
                                        define_grid_cell_combo(row, 7, "WeekDays", combo_rows)

                                    Case EnumAlarmSetting.CO2EnableOrDisable,
                                         EnumAlarmSetting.NH3EnableOrDisable
                                        .AddRow()
                                        .Item(row, 0, -1) = Language($"AlarmSetParameters_{m_objAlarmSettingParameters.Type.ToString}")
                                        ' The yes/no text key is PP_Yes_No followed by Value,
                                        ' which matches the items built for COMBO_NO_YES in
                                        ' PrepareGridForDisplay.
                                        .Item(row, 1, -1) = Language("PP_Yes_No" & m_objAlarmSettingParameters.Value)
                                        ' Unlike the other rows, the key uses the numeric Type, so
                                        ' a lookup by name must use that form for these two flags.
                                        .Item(row, 2, -1) = "AlarmSetParameters_" & CInt(m_objAlarmSettingParameters.Type)
                                        .Item(row, 3, -1) = row
                                        define_grid_cell_combo(row, 1, "COMBO_NO_YES", combo_rows)

                                    Case EnumAlarmSetting.FeederOffDuringOvertime
                                        .AddRow()
                                        .Item(row, 0, -1) = Language($"AlarmSetParameters_{m_objAlarmSettingParameters.Type.ToString}")
                                        .Item(row, 1, -1) = Language($"AlarmSetting_FeederOffDuringOvertime_Combo{m_objAlarmSettingParameters.Value}")
                                        .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(row, 3, -1) = row
                                        define_grid_cell_combo(row, 2, "AlarmSetting_FeederOffDuringOvertime_Combo", combo_rows)

                                    Case Else
                                        ' Unhandled combo types get no row and are left out of
                                        ' m_listShownRecords.
                                        Continue For
                                End Select
                            Case 3
                                .AddRow()
                                .Item(row, 0, -1) = Language($"AlarmSetParameters_{m_objAlarmSettingParameters.Type.ToString}")
                                .Item(row, 1, -1) = Utilities.FromNumToTime(m_listStructAlarmSetting(fct).Value)
                                .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                .Item(row, 3, -1) = row
                            Case 4
                                .AddRow()
                                .Item(row, 0, -1) = Language($"AlarmSetParameters_{m_objAlarmSettingParameters.Type.ToString}")
                                ' The full layout passes True to TempToView.
                                .Item(row, 1, -1) = TempToView(m_listStructAlarmSetting(fct).Value, True)
                                .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                Decimal_rows.Insert(increase(dec_idx), row)
                                .Item(row, 3, -1) = row
                            Case 5
                                .AddRow()
                                .Item(row, 0, -1) = Language($"AlarmSetParameters_{m_objAlarmSettingParameters.Type.ToString}")
                                .Item(row, 1, -1) = DiffToView(m_listStructAlarmSetting(fct).Value)
                                .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                Decimal_rows.Insert(increase(dec_idx), row)
                                .Item(row, 3, -1) = row
                        End Select
                        ' In this layout every record that reaches here, headers included, is
                        ' given the current row and counted as shown.
                        m_objAlarmSettingParameters.row = row
                        m_listStructAlarmSetting(fct) = m_objAlarmSettingParameters
                        m_listShownRecords.Add(fct)
                        row += 1
                    End If
                Next
            End With
            m_intTableTotalRows = row
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", m_intControllerID, 0, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Match test driven by SearchedValue. Strings compare without regard to case, combo entries
    ''' compare by grid_row, and any other type uses plain equality. The type name is checked, so
    ''' any structure named combo_def is cast to DalnoMex.combo_def.
    ''' </summary>
    Private Function FindValueIndexInArray(s As Object) As Boolean
        Select Case s.GetType().Name
            Case "String"
                If s.ToLower = SearchedValue.ToLower Then Return True
            Case "combo_def"
                If CType(s, DalnoMex.combo_def).grid_row = SearchedValue Then Return True

            Case Else
                If s = SearchedValue Then
                    Return True
                End If
        End Select
        Return False
    End Function
    ''' <summary>
    ''' Looks up rows whose Column3 equals param_name, doubling single quotes so the name stays a
    ''' valid DataTable.Select literal.
    ''' </summary>
    Private Function GetValueFromGridByName(dg_table As datagridTable, param_name As String, Optional param_index As Integer = 0, Optional ByRef param_row_number As Integer = 0)
        Dim query = String.Concat("Column3='" & Replace(param_name, "'", "''") & "'")
        Dim foundRows = dg_table.GetDataTable.[Select](query)
        ' param_index picks among several matches. With fewer matches than param_index + 1,
        ' indexing the result array throws IndexOutOfRangeException.
        GetValueFromGridByName = foundRows(param_index).Item(1)
        ' Reports the row number stored at index 3 by the conversions, so the caller can address
        ' the cell directly.
        param_row_number = foundRows(param_index).Item(3)
    End Function
    ''' <summary>
    ''' Same lookup as GetValueFromGridByName but returns only the stored row number.
    ''' </summary>
    Private Function GetRowNumFromGridByName(dg_table As datagridTable, param_name As String, Optional param_index As Integer = 0)
        Dim query = String.Concat("Column3='" & Replace(param_name, "'", "''") & "'")
        Dim foundRows = dg_table.GetDataTable.[Select](query)
        GetRowNumFromGridByName = foundRows(param_index).Item(3)

    End Function

    ''' <summary>
    ''' Reads edited values back into the records, using the row each record was given by the last
    ''' conversion. This must run after ConvertDataFromStructureToDataTable has filled
    ''' m_listShownRecords; with an empty list, no value is read.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try
            For fct As Int16 = 0 To m_listStructAlarmSetting.Count - 1
                m_objAlarmSettingParameters = m_listStructAlarmSetting(fct)
                ' Records not numbered in the last pass may still hold an old row value, so
                ' reading them could pick up another record's cell.
                If m_listStructAlarmSetting(fct).IsDisplay = 1 AndAlso m_listShownRecords.Contains(fct) Then


                    Select Case m_objAlarmSettingParameters.Title
                        Case 0
                            Select Case m_listStructAlarmSetting(fct).Type
                                Case EnumAlarmSetting.BaroMetricValue
                                    ' BaroMetricValue and the pressure types reverse the
                                    ' converters used for display. Every other Title 0 row is
                                    ' parsed with CSng, so text that is not numeric throws and
                                    ' aborts the update.
                                    m_objAlarmSettingParameters.Value = WeightToTransmit(dg_table.Item(m_objAlarmSettingParameters.row, 1, -1))
                                Case EnumAlarmSetting.min_pressure, EnumAlarmSetting.max_pressure  'pressure kPa, bar
                                    m_objAlarmSettingParameters.Value = PsiToTransmit(dg_table.Item(m_objAlarmSettingParameters.row, 1, -1))
                                Case Else
                                    m_objAlarmSettingParameters.Value = CSng(dg_table.Item(m_objAlarmSettingParameters.row, 1, -1))
                            End Select
                        Case 2
                            ' Combo rows are read from dg_display. The table cell holds the
                            ' translated text written by the conversion, which CSng could not
                            ' parse.
                            m_objAlarmSettingParameters.Value = CSng(dg_display.Item(m_objAlarmSettingParameters.row, 1))
                        Case 3
                            ' Time text goes back through FromTimeToNum, the reverse of
                            ' FromNumToTime used for display.
                            m_objAlarmSettingParameters.Value = FromTimeToNum(dg_table.Item(m_objAlarmSettingParameters.row, 1, -1))
                        Case 4
                            m_objAlarmSettingParameters.Value = TempToTransmit(dg_table.Item(m_objAlarmSettingParameters.row, 1, -1))
                        Case 5
                            m_objAlarmSettingParameters.Value = DiffToTransmit(dg_table.Item(m_objAlarmSettingParameters.row, 1, -1))
                    End Select
                End If
                ' Every record is written back, changed or not, because the list holds copies.
                ' Records whose Title matches no branch, such as headers, and records given no
                ' row go back unchanged.
                m_listStructAlarmSetting(fct) = m_objAlarmSettingParameters
            Next


        Catch ex As Exception
            ' Signals the caller to cancel sending. Records already updated before the failure
            ' keep their new values in the list.
            AbortTransmit = True
            WriteErrorToFile("NewAlaramSetting", "UpdateStruct", m_intControllerID, 0, ex.ToString)

        End Try

    End Sub

End Class
