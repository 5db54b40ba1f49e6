' Maps the controller's alarm-setting table (command 59) between a byte buffer, a list of records
' and a two-column grid of label and value. The table size set from the controller, divided by the
' record size fixed in InitializeTable, gives the record count that CopyDataForReceive reads into
' m_listStructAlarmSetting; CopyDataForTransmit writes that list back to the buffer in the same
' field order. ConvertDataFromStructureToDataTableLayers turns each displayed record into a grid
' row chosen by its Title and Type, stores the row number in the record, notes which records got
' rows, and fills the header, combo and decimal row lists that PrepareGridForDisplay later applies
' to the display. UpdateStruct must run after that conversion, because it reads edited values back
' only for the noted records and only from the rows they stored.
Imports DalnoMex

Public Class AlarmSettingTableVer9Layers
    Inherits cPlatinumProTable

#Region "Parameters"

    ''' <summary>
    ''' One alarm-setting record. Type, Num, Value, Title and IsDisplay are the five fields
    ''' converted to and from the buffer, in that order; Num is a zero-based instance index shown to
    ''' the user as Num + 1, Title picks the kind of grid row, IsDisplay must be 1 for the record to
    ''' get a row, and row is filled only by the grid conversion and is never converted.
    ''' </summary>
    Structure AlarmSetting_Struct
        Dim Type As EnumAlarmSettingTableVer9_Layers
        Dim Num As Integer
        Dim Value As Single
        Dim Title As Short
        Dim IsDisplay As Short
        Dim row As Byte
    End Structure

    Private Structure combo_def
        Dim grid_row As Integer
        Dim nof_combo_rows As Integer
        Dim type As String
        Dim name As String
    End Structure

    ''' <summary>
    ''' Holds every record received, in controller order.
    ''' </summary>
    Protected m_listStructAlarmSetting As New List(Of AlarmSetting_Struct)
    Private m_objSysAlarmSetting As Ralsator.Sys_Alarm_Setting
    ''' <summary>
    ''' Scratch record shared by every method; because the record is a structure, reading it from
    ''' the list gives a copy, so any change must be stored back into the list by index to take
    ''' effect.
    ''' </summary>
    Private m_objAlarmSettingParameters As AlarmSetting_Struct

    Private header_rows() As Byte
    ''' <summary>
    ''' Grid rows to be styled as headers, filled by the Title 1 rows of the conversion and applied
    ''' in PrepareGridForDisplay.
    ''' </summary>
    Private header_rows_list As New List(Of Integer)
    ''' <summary>
    ''' Combo definitions added by the Title 2 rows of the conversion; PrepareGridForDisplay turns
    ''' each one's grid row into a combo cell.
    ''' </summary>
    Private combo_rows As New List(Of Object)
    ''' <summary>
    ''' Grid rows whose value cell gets a one-decimal format, from the timeout rows of Title 0 and
    ''' every Title 4 and Title 5 row.
    ''' </summary>
    Private Decimal_rows As New List(Of Object)
    ''' <summary>
    ''' Grid rows whose value cell gets a two-decimal format, from the two pressure rows of Title 0.
    ''' </summary>
    Private LongDecimal_rows As New List(Of Object)

    Private m_intRowIndexForCombo As Integer = 0
    Private m_intRowIndexForHeader As Integer = 0
    Private m_intRowIndexForDecimal As Integer = 0
    Private m_listIntTypesCount As New List(Of EnumAlarmSettingTableVer9_Layers)
    ''' <summary>
    ''' Record indexes that received a grid row in the last conversion; UpdateStruct reads back only
    ''' these, so records without a row keep their received value.
    ''' </summary>
    Private m_listShownRecords As New List(Of Integer)
    ''' <summary>
    ''' Number of records CopyDataForReceive reads, set by the TableSize setter as total size
    ''' divided by record size.
    ''' </summary>
    Private m_intMaxAlarmsParameter As Integer
    Private Local_Total_Row As Integer

#End Region

    ''' <summary>
    ''' Command 59 identifies the table; column headers are hidden, sending is enabled and the table
    ''' size is taken from the controller, which is what lets the TableSize setter compute the
    ''' record count.
    ''' </summary>
    Sub New()
        m_intTableCommandID = 59
        _ShowColumnsHeader = False
        enable_send_to = True
        m_boolReadTableSizeFromController = True
    End Sub
    Public Overrides Property TableSize As Integer
        Get
            Return MyBase.TableSize
        End Get
        Set(value As Integer)
            ' The record count is only derived when the size comes from the controller and a
            ' record size is known; before InitializeTable has run the record size can still be
            ' zero and the count keeps its previous value.
            m_intTotalTableDataSize = value
            If m_boolReadTableSizeFromController And m_intRecordSize > 0 Then
                ' Uses floating division, and the Integer assignment rounds a non-whole quotient
                ' to the nearest integer; for example 240 bytes of 12-byte records gives 20
                ' records.
                m_intMaxAlarmsParameter = m_intTotalTableDataSize / m_intRecordSize
            End If
        End Set
    End Property
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Resets the scratch record to default values before its size is measured.
        m_objAlarmSettingParameters = Nothing
        ' One byte less than the structure's measured size; row is a single Byte and is the only
        ' field never converted, so the record size counts only the transmitted fields.
        m_intRecordSize = Utilities.sizeof(m_objAlarmSettingParameters) - 1
    End Sub
    Protected Overrides Sub CopyDataForReceive()
        Try
            ' The same offset variable k, starting at 1, is handed to every conversion call, so
            ' all fields of all records share one running buffer position.
            Dim k% = 1
            ' The list is rebuilt from scratch on each receive, so no record survives from an
            ' earlier read.
            m_listStructAlarmSetting.Clear()
            For i As Integer = 0 To m_intMaxAlarmsParameter - 1
                ' Clearing the scratch record before each read leaves row at zero until the grid
                ' conversion assigns one.
                m_objAlarmSettingParameters = Nothing
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Type, DataDirection.FromControllerToHost, k)
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Num, DataDirection.FromControllerToHost, k)
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Value, DataDirection.FromControllerToHost, k)
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Title, DataDirection.FromControllerToHost, k)
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.IsDisplay, DataDirection.FromControllerToHost, k)

                ' Every record is kept, so list positions match controller record positions.
                m_listStructAlarmSetting.Add(m_objAlarmSettingParameters)
            Next

            k = 72
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Writes every record in list order with the same five fields in the same order as
    ''' CopyDataForReceive, so record positions and field layout round-trip; row is not written.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        Try
            Dim k As Integer = 1
            For i As Integer = 0 To m_listStructAlarmSetting.Count - 1
                m_objAlarmSettingParameters = m_listStructAlarmSetting(i)
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Type, DataDirection.FromHostToController, k)
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Num, DataDirection.FromHostToController, k)

                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Value, DataDirection.FromHostToController, k)
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Title, DataDirection.FromHostToController, k)
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.IsDisplay, DataDirection.FromHostToController, k)

            Next
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Must follow the grid conversion, since every list used here is filled there.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' Column 0 holds the read-only labels and column 1 the editable values.
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        Dim def As DalnoMex.combo_def

        ' All combo cells are created first; only then does the second loop fill each one's item
        ' list.
        For i As Integer = 0 To combo_rows.Count - 1
            def = CType(combo_rows(i), DalnoMex.combo_def)
            dg_display.CellPresentation(def.grid_row, 1) = New DataGridViewComboBoxCell
        Next

        For i As Integer = 0 To combo_rows.Count - 1
            def = CType(combo_rows(i), DalnoMex.combo_def)
            ' The loop bound is inclusive, so a definition with nof_combo_rows of 1 adds two
            ' items, for example PP_Yes_No0 and PP_Yes_No1, with the item index matching the
            ' stored value.
            For j = 0 To def.nof_combo_rows
                ' Week-day combos take their item texts from the WeekDays enum names, while the
                ' other known names use fixed text-key prefixes; any other name uses the name
                ' itself followed by the index.
                If def.name = "WeekDays" Then
                    dg_display.ComboCellList(def.grid_row, 1) = Language(def.name & "_" & CType(j, WeekDays).ToString)
                ElseIf def.name = "COMBO_NO_YES" Then
                    dg_display.ComboCellList(def.grid_row, 1) = Language("PP_Yes_No" & j)
                ElseIf def.name = "Related" Then
                    dg_display.ComboCellList(def.grid_row, 1) = Language("PP_Related" & j)
                ElseIf def.name = "PerMinOrHour" Then
                    dg_display.ComboCellList(def.grid_row, 1) = Language("PP_PerMinOrHour" & j)
                Else
                    dg_display.ComboCellList(def.grid_row, 1) = Language(def.name & j)
                End If
            Next

        Next
        ' Header rows get their style set on column 0, the label column.
        For i As Integer = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list(i), 0)
        Next
        ' One decimal place for rows noted as decimal, two for the pressure rows.
        For i = 0 To Decimal_rows.Count - 1
            dg_display.CellFormat(Decimal_rows(i), 1) = "{0:0.0}"
        Next
        For i = 0 To LongDecimal_rows.Count - 1
            dg_display.CellFormat(LongDecimal_rows(i), 1) = "{0:0.00}"
        Next
        Return True
    End Function
    ''' <summary>
    ''' The table keeps five columns but only the first two, label and value, are displayed; columns
    ''' 2 and 3 carry each row's text key and grid row number.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ConvertDataFromStructureToDataTableLayers(dg_table)
    End Sub
    ''' <summary>
    ''' Builds one grid row for each record with IsDisplay = 1 whose Title and Type select an add
    ''' branch: Title 0 numeric values, 1 headers, 2 combo choices, 3 times, 4 temperatures and 5
    ''' differences. For each row, column 0 gets the translated label, column 1 the value converted
    ''' for viewing, column 2 a key of the prefix plus the Type name, and column 3 the row number.
    ''' Branches that add no row leave the record without a row and out of the shown list.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableLayers(ByRef dg_table As datagridTable)
        Dim grid_row% = 0
        Dim grid_row_1% = 0
        Dim grid_row_2% = 0
        ' The shown list is rebuilt on each conversion, so UpdateStruct always works from the
        ' latest layout.
        m_listShownRecords.Clear()
        Try
            With dg_table
                For i As Short = 0 To m_listStructAlarmSetting.Count - 1
                    m_objAlarmSettingParameters = m_listStructAlarmSetting(i)
                    If m_listStructAlarmSetting(i).IsDisplay = 1 Then

                        Select Case m_objAlarmSettingParameters.Title

                            Case 0
                                Select Case m_listStructAlarmSetting(i).Type
                                    Case EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_CalibrationWtVacuum
                                        dg_table.AddRow()
                                        ' The translated label's # placeholder is replaced by the
                                        ' one-based instance number, so Num 0 shows as 1.
                                        .Item(grid_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString).ToString.Replace("#", (m_objAlarmSettingParameters.Num + 1).ToString)
                                        .Item(grid_row, 1) = WeightToView(m_listStructAlarmSetting(i).Value, True)
                                        .Item(grid_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString & " " & (m_objAlarmSettingParameters.Num + 1)
                                        .Item(grid_row, 3) = grid_row

                                    Case EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_CalibrationWtPurge
                                        dg_table.AddRow()
                                        .Item(grid_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(grid_row, 1) = WeightToView(m_listStructAlarmSetting(i).Value, True)
                                        .Item(grid_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(grid_row, 3) = grid_row

                                    Case EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_Type
                                        dg_table.AddRow()
                                        ' Appending Num + 1 to both label and key keeps the rows
                                        ' of several instances of this Type apart; Num 2 gives a
                                        ' key ending in " 3".
                                        .Item(grid_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString) & " " & (m_objAlarmSettingParameters.Num + 1)
                                        .Item(grid_row, 1) = String.Format(m_listStructAlarmSetting(i).Value, "0")

                                        .Item(grid_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString & " " & (m_objAlarmSettingParameters.Num + 1)
                                        .Item(grid_row, 3) = grid_row

                                    Case EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_VoltageFrequenzyMaxTimeInEco, _
                                         EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_VoltageFrequenzyMaxTimeInNonEco, _
                                         EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_DevicesCommProtectionTimeout, _
                                         EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_RunningSpeedMaxTimeIn, _
                                         EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_RunningSpeedMaxTimeInNonEco

                                        dg_table.AddRow()
                                        .Item(grid_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(grid_row, 1) = String.Format(m_listStructAlarmSetting(i).Value, "0:0.0")

                                        .Item(grid_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        ' Marks this timeout row for the one-decimal display
                                        ' format.
                                        Decimal_rows.Insert(Utilities.increase(grid_row_1), grid_row)
                                        .Item(grid_row, 3) = grid_row

                                    Case EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_LowVoltage,
                                         EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_LowVoltage + 1
                                        dg_table.AddRow()
                                        ' The label unit follows the length unit setting: BAR
                                        ' unless PSI is selected, matching the conversion
                                        ' PsiToView applies to the value.
                                        Dim END_STR As String = " (BAR)"
                                        If length_unit = LengthUnits.PSI Then
                                            END_STR = " (PSI)"
                                        End If
                                        .Item(grid_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString) & END_STR
                                        .Item(grid_row, 1) = PsiToView(m_listStructAlarmSetting(i).Value)
                                        .Item(grid_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        ' Pressure rows get the two-decimal format rather than
                                        ' one.
                                        LongDecimal_rows.Insert(Utilities.increase(grid_row_2), grid_row)
                                        .Item(grid_row, 3) = grid_row

                                    Case EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_CompressorR_DeltaOil,
                                         EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_CompressorR_DeltaOil + 1
                                        ' These two rows exist only for the Platinum_Maxi_World
                                        ' and Platinum_Midi_World_C controller types; for any
                                        ' other type no row is added, so the record is not marked
                                        ' as shown.
                                        If m_enumPlatinumType = ControllerType.Platinum_Maxi_World Or _
                                           m_enumPlatinumType = ControllerType.Platinum_Midi_World_C Then
                                            dg_table.AddRow()
                                            .Item(grid_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                            .Item(grid_row, 1) = String.Format(m_listStructAlarmSetting(i).Value, "0")
                                            .Item(grid_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                            .Item(grid_row, 3) = grid_row
                                        End If
                                    Case Else
                                        dg_table.AddRow()
                                        .Item(grid_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(grid_row, 1) = String.Format(m_listStructAlarmSetting(i).Value, "0")
                                        .Item(grid_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(grid_row, 3) = grid_row

                                End Select

                            Case 1
                                Select Case m_objAlarmSettingParameters.Type
                                    ' The header just before the unit-control startup time is
                                    ' shown under the same controller-type condition as the
                                    ' startup and shutdown rows it heads.
                                    Case EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_UnitControlStartupTime - 1
                                        If m_enumPlatinumType = ControllerType.Platinum_Maxi_World Or m_enumPlatinumType = ControllerType.Platinum_Midi_World_C Then
                                            dg_table.AddRow()
                                            ' Header rows set only the label and an empty value;
                                            ' no key or row number is written to columns 2 and 3.
                                            header_rows_list.Insert(Utilities.increase(m_intRowIndexForHeader), grid_row)
                                            .Item(grid_row, 0) = Language("AlarmSetParametersHeader_" & m_objAlarmSettingParameters.Type.ToString)
                                            .Item(grid_row, 1) = ""
                                        End If
                                    Case Else
                                        dg_table.AddRow()
                                        header_rows_list.Insert(Utilities.increase(m_intRowIndexForHeader), grid_row)
                                        .Item(grid_row, 0) = Language("AlarmSetParametersHeader_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(grid_row, 1) = ""
                                End Select

                            Case 2
                                Select Case m_objAlarmSettingParameters.Type
                                    ' Combo rows display the translated text for the stored value,
                                    ' and each registers a combo definition so
                                    ' PrepareGridForDisplay can give the cell its items; the
                                    ' number passed is used as the inclusive upper item index.
                                    Case EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_WeekDaysMode

                                        dg_table.AddRow()
                                        .Item(grid_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        ' The stored Single value is cast to the WeekDays enum to
                                        ' pick its translated name.
                                        .Item(grid_row, 1) = Language("WeekDays_" & CType(m_objAlarmSettingParameters.Value, WeekDays).ToString)
                                        .Item(grid_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(grid_row, 3) = grid_row

                                        define_grid_cell_combo(grid_row, 7, "WeekDays", combo_rows)

                                    Case EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_Related_Number_Of_Sections,
                                         EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_SuctionPressureRelated

                                        dg_table.AddRow()
                                        .Item(grid_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        ' The stored value is appended to the text-key prefix, so
                                        ' a value of 1 looks up PP_Related1.
                                        .Item(grid_row, 1) = Language("PP_Related" & m_objAlarmSettingParameters.Value)
                                        .Item(grid_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(grid_row, 3) = grid_row


                                        define_grid_cell_combo(grid_row, 2, "Related", combo_rows)
                                    Case EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_DefaultOrHotLine, _
                                            EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_AmbientCompensation, _
                                            EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_VoltageFrequenzyMaxActive, _
                                            EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_CPHEOutOfWorkingEnvelopeActivation


                                        dg_table.AddRow()
                                        .Item(grid_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(grid_row, 1) = Language("PP_Yes_No" & m_objAlarmSettingParameters.Value)
                                        .Item(grid_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type

                                        .Item(grid_row, 3) = grid_row

                                        define_grid_cell_combo(grid_row, 1, "COMBO_NO_YES", combo_rows)


                                    Case EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_CompressorsOperationAccordingTo1h
                                        dg_table.AddRow()
                                        .Item(grid_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(grid_row, 1) = Language("PP_PerMinOrHour" & m_objAlarmSettingParameters.Value)
                                        .Item(grid_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(grid_row, 3) = grid_row

                                        define_grid_cell_combo(grid_row, 1, "PerMinOrHour", combo_rows)

                                End Select

                            ' Time values are converted with FromNumToTime for display;
                            ' UpdateStruct converts them back with FromTimeToNum.
                            Case 3
                                Select Case m_objAlarmSettingParameters.Type
                                    Case EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_UnitControlStartupTime, EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_UnitControlShutdownTime
                                        If m_enumPlatinumType = ControllerType.Platinum_Maxi_World Or m_enumPlatinumType = ControllerType.Platinum_Midi_World_C Then
                                            dg_table.AddRow()
                                            .Item(grid_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                            .Item(grid_row, 1) = FromNumToTime(m_listStructAlarmSetting(i).Value)
                                            .Item(grid_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                            .Item(grid_row, 3) = grid_row
                                        End If
                                    Case Else
                                        dg_table.AddRow()
                                        .Item(grid_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(grid_row, 1) = FromNumToTime(m_listStructAlarmSetting(i).Value)
                                        .Item(grid_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(grid_row, 3) = grid_row
                                End Select

                            Case 4
                                dg_table.AddRow()
                                .Item(grid_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                ' Temperatures and differences go through their view conversions
                                ' and get the one-decimal format.
                                .Item(grid_row, 1) = TempToView(m_listStructAlarmSetting(i).Value, True)
                                .Item(grid_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                Decimal_rows.Insert(Utilities.increase(grid_row_1), grid_row)
                                .Item(grid_row, 3) = grid_row

                            Case 5
                                dg_table.AddRow()
                                .Item(grid_row, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                .Item(grid_row, 1) = DiffToView(m_listStructAlarmSetting(i).Value)
                                .Item(grid_row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                Decimal_rows.Insert(Utilities.increase(grid_row_1), grid_row)
                                .Item(grid_row, 3) = grid_row

                        End Select

                        ' A row count above grid_row shows that a branch added a row for this
                        ' record; only then is the row number stored in the record, the record
                        ' written back to the list and marked as shown, and grid_row advanced. If
                        ' records 0 to 3 are displayable but record 2 adds no row, grid rows 0, 1
                        ' and 2 map to records 0, 1 and 3.
                        If dg_table.GetDataTable.Rows.Count > grid_row Then
                            m_objAlarmSettingParameters.row = grid_row
                            m_listStructAlarmSetting(i) = m_objAlarmSettingParameters
                            m_listShownRecords.Add(i)
                            grid_row += 1
                        End If
                    End If
                Next
                ' The total row count equals the number of rows actually added.
                m_intTableTotalRows = grid_row
                UpdateHelpArray(dg_table)
            End With
        Catch ex As Exception
            ' On failure the grid keeps whatever rows were added before the error.
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", m_intControllerID, , ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Compares a value with Utilities.SearchedValue by its type name: strings match without regard
    ''' to case, combo definitions match by their grid row, and any other value uses plain equality.
    ''' </summary>
    Private Function FindValueIndexInArray(ByVal s) As Boolean
        Select Case s.GetType.Name
            Case "String"
                If s.ToLower = Utilities.SearchedValue.ToLower Then
                    Return True
                End If
            Case "combo_def"
                If CType(s, DalnoMex.combo_def).grid_row = Utilities.SearchedValue Then
                    Return True
                End If
            Case Else
                If s = Utilities.SearchedValue Then
                    Return True
                End If
        End Select
        Return False
    End Function
    ''' <summary>
    ''' Selects the rows whose Column3 holds param_name and returns item 1 of the match at
    ''' param_index, also passing out its item 3 through param_row_number; with no match at that
    ''' index the array access throws.
    ''' </summary>
    Private Function GetValueFromGridByName(ByVal dg_table As datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0, Optional ByRef param_row_number As Integer = 0) As Object
        Dim dr() As DataRow = dg_table.GetDataTable.Select("Column3='" & param_name & "'")
        GetValueFromGridByName = dr(param_index).Item(1)
        param_row_number = CInt(dr(param_index).Item(3))
    End Function
    Private Function GetRowNumFromGridByName(ByVal dg_table As datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0) As Object
        Dim dr() As DataRow = dg_table.GetDataTable.Select("Column3='" & param_name & "'")
        GetRowNumFromGridByName = dr(param_index).Item(3)
    End Function

    ''' <summary>
    ''' Reads edited values back into the records using the row each one stored during the last grid
    ''' conversion, and converts each value with the inverse of the view conversion used for its row
    ''' kind. Title 1 headers and unmatched cases leave Value unchanged.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try
            For i As Short = 0 To m_listStructAlarmSetting.Count - 1
                m_objAlarmSettingParameters = m_listStructAlarmSetting(i)
                ' Requiring the record to be in the shown list keeps records that got no row from
                ' reading a stale or default row number.
                If m_listStructAlarmSetting(i).IsDisplay = 1 AndAlso m_listShownRecords.Contains(i) Then
                    Select Case m_objAlarmSettingParameters.Title
                        Case 0

                            Select Case m_listStructAlarmSetting(i).Type
                                Case EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_CalibrationWtVacuum, EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_CalibrationWtPurge
                                    m_objAlarmSettingParameters.Value = WeightToTransmit(dg_table(m_objAlarmSettingParameters.row, 1, -1))
                                Case EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_LowVoltage, EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_LowVoltage + 1
                                    m_objAlarmSettingParameters.Value = PsiToTransmit(dg_table(m_objAlarmSettingParameters.row, 1, -1))

                                Case EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_CompressorR_DeltaOil, EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_CompressorR_DeltaOil + 1
                                    ' The same controller-type condition as in the conversion, so
                                    ' values are only read from rows that were created.
                                    If m_enumPlatinumType = ControllerType.Platinum_Maxi_World Or m_enumPlatinumType = ControllerType.Platinum_Midi_World_C Then
                                        m_objAlarmSettingParameters.Value = dg_table(m_objAlarmSettingParameters.row, 1, -1)
                                    End If
                                Case Else
                                    m_objAlarmSettingParameters.Value = dg_table(m_objAlarmSettingParameters.row, 1, -1)
                            End Select

                        Case 2
                            ' Combo rows take their value from the display grid rather than the
                            ' table.
                            m_objAlarmSettingParameters.Value = dg_display(m_objAlarmSettingParameters.row, 1)

                        Case 3
                            Select Case m_objAlarmSettingParameters.Type
                                Case EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_UnitControlStartupTime, EnumAlarmSettingTableVer9_Layers.AlarmSetParameters_UnitControlShutdownTime
                                    If m_enumPlatinumType = ControllerType.Platinum_Maxi_World Or m_enumPlatinumType = ControllerType.Platinum_Midi_World_C Then
                                        m_objAlarmSettingParameters.Value = FromTimeToNum(dg_table(m_objAlarmSettingParameters.row, 1, -1))
                                    End If
                                Case Else
                                    m_objAlarmSettingParameters.Value = FromTimeToNum(dg_table(m_objAlarmSettingParameters.row, 1, -1))
                            End Select

                        Case 4
                            m_objAlarmSettingParameters.Value = TempToTransmit(dg_table(m_objAlarmSettingParameters.row, 1, -1))
                        Case 5
                            m_objAlarmSettingParameters.Value = DiffToTransmit(dg_table(m_objAlarmSettingParameters.row, 1, -1))
                    End Select

                End If
                ' Every record is written back, changed or not, since the scratch record is only a
                ' copy of the list entry.
                m_listStructAlarmSetting(i) = m_objAlarmSettingParameters
            Next
        Catch ex As Exception
            ' Any failure while reading the grid flags the transmit to be aborted and logs the
            ' error, leaving the records already updated in the list.
            AbortTransmit = True
            WriteErrorToFile("NewAlaramSetting", "UpdateStruct", m_intControllerID, , ex.ToString)
        End Try
    End Sub

End Class
