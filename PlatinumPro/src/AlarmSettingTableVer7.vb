' Holds a controller's alarm-setting table as a list of fixed-layout records and moves it between
' a raw byte buffer and an editable two-column grid. When the TableSize setter runs it turns the
' reported data size into a record count. CopyDataForReceive then decodes that many records from
' conv_buf. ConvertDataFromStructureToDataTableAll builds one grid row per displayed record, skips
' some records for certain controller models, and stores each record's grid row. It also collects
' the header, combo and decimal-format rows that PrepareGridForDisplay later applies. UpdateStruct
' reads edited cells back through the stored rows and converts them to transmit units, and
' CopyDataForTransmit re-encodes every record in the same field order. InitializeTable must run
' before TableSize is set, and the grid conversion must run before PrepareGridForDisplay and
' UpdateStruct.
Imports DalnoMex
Imports System.Windows.Forms

Public Class AlarmSettingTableVer7
    Inherits cPlatinumProTable

    ''' <summary>
    ''' One alarm parameter. Type picks the label key and the special cases, Num numbers repeated
    ''' types, and Title picks the display category: 0 plain value, 1 section header, 2 combo
    ''' choice, 3 time, 4 temperature, 5 difference. IsDisplay must equal 1 for the record to get a
    ''' grid row.
    ''' </summary>
    Public Structure AlarmSetting_Struct
        Dim Type As EnumAlarmSettingTableVer7
        Dim Num As Integer
        Dim Value As Single
        Dim Title As Short
        Dim IsDisplay As Short
        ''' <summary>
        ''' Grid row assigned during grid conversion and read back by UpdateStruct; the buffer
        ''' converters never read or write it.
        ''' </summary>
        Dim row As Byte
    End Structure
    ''' <summary>
    ''' Kept in buffer order, and that order is also the transmit order. Because AlarmSetting_Struct
    ''' is a value type, Item(i) returns a copy, so any change has to be stored back into the list.
    ''' </summary>
    Protected m_listStructAlarmSetting As New List(Of AlarmSetting_Struct)
    Dim m_objSysAlarmSetting As Ralsator.Sys_Alarm_Setting
    Dim m_objAlarmSettingParameters As AlarmSetting_Struct
    Dim header_rows As Byte()
    Dim header_rows_list As New List(Of Integer)
    ''' <summary>
    ''' Holds the DalnoMex.combo_def entries that Utilities.define_grid_cell_combo adds during grid
    ''' conversion; PrepareGridForDisplay turns each one into a combo cell in column 1.
    ''' </summary>
    Dim combo_rows As New List(Of Object)
    ''' <summary>
    ''' Grid rows whose value cell gets one decimal place in PrepareGridForDisplay; LongDecimal_rows
    ''' gets two.
    ''' </summary>
    Dim Decimal_rows As New List(Of Object)
    Dim LongDecimal_rows As New List(Of Object)
    Dim m_intRowIndexForCombo As Integer = 0
    Dim m_intRowIndexForHeader As Integer = 0
    Dim m_intRowIndexForDecimal As Integer = 0
    Dim m_listIntTypesCount As New List(Of EnumAlarmSettingTableVer7)
    ''' <summary>
    ''' Number of records to decode, set only by the TableSize setter.
    ''' </summary>
    Dim m_intMaxAlarmsParameter As Integer
    ''' <summary>
    ''' Indices into m_listStructAlarmSetting of the records that got a grid row in the last
    ''' conversion; UpdateStruct reads back only these.
    ''' </summary>
    Private m_listShownRecords As New List(Of Integer)
    Private Structure combo_def
        Dim grid_row As Integer
        Dim nof_combo_rows As Integer
        Dim type As String
        Dim name As String
    End Structure
    Dim Local_Total_Row As Integer
    Public Sub New()
        MyBase.New()
        ' Requesting the table size from the controller is what makes the base class assign
        ' TableSize, and that assignment sets the record count below.
        m_intTableCommandID = 59
        _ShowColumnsHeader = False
        enable_send_to = True
        m_boolReadTableSizeFromController = True
    End Sub
    ' We are overriding the property, so everytime the parent class will call set on the tablesize, we will intercept the call
    ' here. We keep the value as the total data size and use it to decide how many records of data we have in the table.
    Public Overrides Property TableSize As Integer
        Get
            ' The setter never stores into MyBase, so the getter returns whatever the base class
            ' holds, not the value last assigned here.
            Return MyBase.TableSize
        End Get
        Set(value As Integer)
            ' The assigned value is kept as the total data size in bytes rather than as a row
            ' count.
            m_intTotalTableDataSize = value
            ' Until InitializeTable has set m_intRecordSize, the count is left as it was (zero on
            ' a fresh object), so no records are decoded.
            If m_boolReadTableSizeFromController And m_intRecordSize > 0 Then
                ' CInt rounds to the nearest whole number instead of truncating: with 15-byte
                ' records, 307 bytes gives 20.47, which becomes 20, while 308 gives 20.53, which
                ' becomes 21.
                m_intMaxAlarmsParameter = CInt(m_intTotalTableDataSize / m_intRecordSize)
            End If
        End Set
    End Property
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_objAlarmSettingParameters = New AlarmSetting_Struct
        ' Subtracting one matches the single Byte of the row field, the only field the converters
        ' skip, so the record size covers only Type, Num, Value, Title and IsDisplay.
        m_intRecordSize = Utilities.sizeof(m_objAlarmSettingParameters) - 1
    End Sub
    Protected Overrides Sub CopyDataForReceive()
        ' The read offset starts at 1 and is shared across all records and fields, so each
        ' converter call has to advance it past the field it read.
        Dim st_index As Integer = 1
        m_listStructAlarmSetting.Clear()
        Try
            For i = 0 To m_intMaxAlarmsParameter - 1
                ' A fresh structure for each record leaves row at zero until grid conversion
                ' assigns a real row.
                m_objAlarmSettingParameters = New AlarmSetting_Struct

                ' The field order Type, Num, Value, Title, IsDisplay is the buffer layout and must
                ' match CopyDataForTransmit exactly.
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Type, DataDirection.read_from_array, st_index)
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Num, DataDirection.read_from_array, st_index)
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Value, DataDirection.read_from_array, st_index)
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Title, DataDirection.read_from_array, st_index)
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.IsDisplay, DataDirection.read_from_array, st_index)
                ' Every record is kept, hidden ones included, so CopyDataForTransmit sends each
                ' back in its own slot.
                m_listStructAlarmSetting.Add(m_objAlarmSettingParameters)
            Next
            st_index = 68
        Catch ex As Exception

        End Try
    End Sub
    Protected Overrides Sub CopyDataForTransmit()
        ' Writing starts at the same offset 1 that reception reads from, so each record returns to
        ' the slot it came from.
        Dim st_index As Integer = 1
        Try
            ' Writes as many records as the last receive decoded, including hidden ones, whose
            ' values pass through unchanged.
            For i = 0 To m_listStructAlarmSetting.Count - 1
                m_objAlarmSettingParameters = m_listStructAlarmSetting.Item(i)

                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Type, DataDirection.write_to_array, st_index)
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Num, DataDirection.write_to_array, st_index)
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Value, DataDirection.write_to_array, st_index)
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Title, DataDirection.write_to_array, st_index)
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.IsDisplay, DataDirection.write_to_array, st_index)
            Next

        Catch ex As Exception

        End Try
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' Column 0 holds the read-only label and column 1 the editable value; the other table
        ' columns are not shown, because only two are displayed.
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        Dim i As Integer
        Dim c As DalnoMex.combo_def
        ' Every combo cell is created first so that the item lists filled in the next loop attach
        ' to combo cells.
        For i = 0 To combo_rows.Count - 1
            c = combo_rows.Item(i)
            dg_display.CellPresentation(c.grid_row, 1) = New DataGridViewComboBoxCell
        Next
        For i = 0 To combo_rows.Count - 1
            c = combo_rows.Item(i)

            ' The loop bound is inclusive, so an entry with nof_combo_rows n gets n+1 items, for
            ' values 0 through n.
            For j = 0 To c.nof_combo_rows
                If c.name = "WeekDays" Then
                    ' Item j is the translated WeekDays enum name for j, the same key that grid
                    ' conversion uses to display the stored day, so the displayed text matches a
                    ' list item.
                    dg_display.ComboCellList(c.grid_row, 1) = Language(c.name & "_" & CType(j, DalnoMex.WeekDays).ToString)
                ElseIf c.name = "COMBO_NO_YES" Then
                    ' "PP_Yes_No" followed by j matches the text that grid conversion writes for
                    ' Value j, so the combo shows the current choice selected.
                    dg_display.ComboCellList(c.grid_row, 1) = Language("PP_Yes_No" & j)
                ElseIf c.name = "Related" Then
                    dg_display.ComboCellList(c.grid_row, 1) = Language("PP_Related" & j)

                ElseIf c.name = "PerMinOrHour" Then
                    dg_display.ComboCellList(c.grid_row, 1) = Language("PP_PerMinOrHour" & j)
                Else
                    ' Any other combo name uses the name with the index appended as its language
                    ' key.
                    dg_display.ComboCellList(c.grid_row, 1) = Language(c.name & j)
                End If
            Next
        Next


        ' Marks every row that grid conversion recorded for a Title 1 record as a header row.
        For i = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list.Item(i), 0)
        Next

        For i = 0 To Decimal_rows.Count - 1
            ' Decimal_rows comes from Title 4 and 5 records and from the listed Title 0 types that
            ' use one decimal.
            dg_display.CellFormat(Decimal_rows.Item(i), 1) = "{0:0.0}"
        Next

        For i = 0 To LongDecimal_rows.Count - 1
            ' Holds only the BAR/PSI volume rows, which are shown with two decimals.
            dg_display.CellFormat(LongDecimal_rows.Item(i), 1) = "{0:0.00}"
        Next

        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        ' Columns 0 to 3 are filled during grid conversion: label, value, untranslated key and row
        ' number.
        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ConvertDataFromStructureToDataTableAll(dg_table)
    End Sub
    Public Sub ConvertDataFromStructureToDataTableAll(ByRef dg_table As datagridTable)
        ' row_number is the next free grid row; it advances only in the second Select, after the
        ' row has been built.
        Dim row_number As Integer = 0
        ' Both insert positions start at zero on every call, so this pass's rows are inserted at
        ' the front of their lists in row order.
        Dim decimal_list_index As Integer = 0
        Dim long_decimal_list_index As Integer = 0
        ' The shown-record list is rebuilt on each call so that UpdateStruct matches the grid just
        ' produced.
        m_listShownRecords.Clear()

        Try
            With dg_table
                For i As Int16 = 0 To m_listStructAlarmSetting.Count - 1
                    m_objAlarmSettingParameters = m_listStructAlarmSetting.Item(i)
                    ' Records with any other IsDisplay value get no row and no row number, and
                    ' keep their previous row field.
                    If m_listStructAlarmSetting(i).IsDisplay = 1 Then
                        Select Case m_objAlarmSettingParameters.Title
                            Case 0
                                Select Case m_listStructAlarmSetting(i).Type
                                    Case EnumAlarmSettingTableVer7.OutdoorTempOffset
                                        dg_table.AddRow()
                                        ' The "#" in the translated label is replaced by Num plus
                                        ' one, so Num 0 shows as 1, Num 1 as 2, and so on.
                                        .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()).ToString.Replace("#", (m_objAlarmSettingParameters.Num + 1).ToString)
                                        .Item(row_number, 1, -1) = WeightToView(m_listStructAlarmSetting(i).Value, True)
                                        ' Column 2 holds the untranslated key plus the number, so
                                        ' repeated records of this type have distinct lookup
                                        ' names. Column 3 holds the row number;
                                        ' GetValueFromGridByName filters on Column3 and reads
                                        ' items 1 and 3.
                                        .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString() & " " & CInt(m_objAlarmSettingParameters.Num + 1)
                                        .Item(row_number, 3, -1) = row_number
                                    Case EnumAlarmSettingTableVer7.SystemSuctionPresOffset
                                        dg_table.AddRow()
                                        .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                        .Item(row_number, 1, -1) = WeightToView(m_listStructAlarmSetting(i).Value, True)
                                        .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                        .Item(row_number, 3, -1) = row_number
                                    Case EnumAlarmSettingTableVer7.LPLowPresureTemp, EnumAlarmSettingTableVer7.LPHighPresureTemp, EnumAlarmSettingTableVer7.LPLowPresureTime, EnumAlarmSettingTableVer7.LPHighPresureTime, _
                                         EnumAlarmSettingTableVer7.EVIStepMode
                                        ' For PlatinumProCONU and PlatinumProCONW the empty cases
                                        ' add no row, which hides these types on those models.
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.PlatinumProCONU
                                            Case ControllerType.PlatinumProCONW
                                            Case Else
                                                dg_table.AddRow()
                                                .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                                ' Value is converted to text and used as the format
                                                ' string, and the "0" argument is ignored because a
                                                ' number's text has no placeholder, so the cell
                                                ' shows Value's plain text, for example 12.5 gives
                                                ' "12.5".
                                                .Item(row_number, 1, -1) = String.Format(m_listStructAlarmSetting(i).Value, "0")
                                                .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                                .Item(row_number, 3, -1) = row_number
                                        End Select
                                    Case EnumAlarmSettingTableVer7.ReliefValveTemp, EnumAlarmSettingTableVer7.LPDischargeTemp, EnumAlarmSettingTableVer7.LPLowPresureTempDiff, EnumAlarmSettingTableVer7.OutPressureMinSetPoint, EnumAlarmSettingTableVer7.EvaporatorRetunTempOffset
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.PlatinumProCONU
                                            Case ControllerType.PlatinumProCONW
                                            Case Else
                                                dg_table.AddRow()
                                                .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                                .Item(row_number, 1, -1) = String.Format(m_listStructAlarmSetting(i).Value, "0:0.0")
                                                .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                                ' Registers this row for one-decimal formatting in
                                                ' PrepareGridForDisplay.
                                                Decimal_rows.Insert(Utilities.increase(decimal_list_index), row_number)
                                                .Item(row_number, 3, -1) = row_number
                                        End Select
                                    Case EnumAlarmSettingTableVer7.CondenserInletOffset
                                        dg_table.AddRow()
                                        ' The numeral is appended to the label instead of being
                                        ' substituted, and the key in column 2 carries the same
                                        ' number.
                                        .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()) & " " & m_objAlarmSettingParameters.Num + 1
                                        .Item(row_number, 1, -1) = String.Format(m_listStructAlarmSetting(i).Value, "0")
                                        .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString() & " " & CInt(m_objAlarmSettingParameters.Num + 1)
                                        .Item(row_number, 3, -1) = row_number
                                    Case EnumAlarmSettingTableVer7.LowSideEmptyVolume, EnumAlarmSettingTableVer7.HighSideEmptyVolume
                                        dg_table.AddRow()
                                        ' The unit suffix depends on length_unit, and PsiToView
                                        ' converts the stored value into that unit.
                                        Dim psi As String = " (BAR)"
                                        If length_unit = LengthUnits.PSI Then
                                            psi = " (PSI)"
                                        End If
                                        .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()) & psi
                                        .Item(row_number, 1, -1) = PsiToView(m_listStructAlarmSetting(i).Value)
                                        .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                        ' Registers this row for two-decimal formatting.
                                        LongDecimal_rows.Insert(Utilities.increase(long_decimal_list_index), row_number)
                                        .Item(row_number, 3, -1) = row_number
                                    Case Else
                                        dg_table.AddRow()
                                        .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                        .Item(row_number, 1, -1) = String.Format(m_listStructAlarmSetting(i).Value, "0")
                                        .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                        .Item(row_number, 3, -1) = row_number
                                End Select
                            Case 1
                                Select Case m_listStructAlarmSetting(i).Type
                                    ' These three section headers are hidden on CONU and CONW,
                                    ' like the parameters under them.
                                    Case EnumAlarmSettingTableVer7.SPP_Header, EnumAlarmSettingTableVer7.EVI_Header, EnumAlarmSettingTableVer7.EEV_Header
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.PlatinumProCONU
                                            Case ControllerType.PlatinumProCONW
                                            Case Else
                                                dg_table.AddRow()
                                                ' A header row gets only a label and an empty value,
                                                ' with no key or row number, so it cannot be found
                                                ' by name lookup and UpdateStruct leaves its value
                                                ' unchanged.
                                                header_rows_list.Insert(Utilities.increase(m_intRowIndexForHeader), row_number)
                                                .Item(row_number, 0, -1) = Language("AlarmSetParametersHeader_" & m_objAlarmSettingParameters.Type.ToString())
                                                .Item(row_number, 1, -1) = ""
                                        End Select

                                    Case Else
                                        dg_table.AddRow()
                                        header_rows_list.Insert(Utilities.increase(m_intRowIndexForHeader), row_number)
                                        .Item(row_number, 0, -1) = Language("AlarmSetParametersHeader_" & m_objAlarmSettingParameters.Type.ToString())
                                        .Item(row_number, 1, -1) = ""
                                End Select

                            Case 2
                                Select Case m_objAlarmSettingParameters.Type
                                    Case EnumAlarmSettingTableVer7.StartDay
                                        dg_table.AddRow()
                                        .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                        ' The stored number is cast to DalnoMex.WeekDays and its
                                        ' name is translated, using the same key that the combo
                                        ' items use.
                                        .Item(row_number, 1, -1) = Language("WeekDays_" & CType(m_objAlarmSettingParameters.Value, DalnoMex.WeekDays).ToString)
                                        .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                        .Item(row_number, 3, -1) = row_number
                                        ' Registers a WeekDays combo on this row;
                                        ' PrepareGridForDisplay turns it into a combo cell.
                                        Utilities.define_grid_cell_combo(row_number, 7, "WeekDays", combo_rows, Nothing, Nothing)
                                    Case EnumAlarmSettingTableVer7.SystemPumpType, EnumAlarmSettingTableVer7.SystemStartupType
                                        dg_table.AddRow()
                                        .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                        ' Both pump type and startup type share the "Related"
                                        ' texts, so value k shows "PP_Related" followed by k.
                                        .Item(row_number, 1, -1) = Language("PP_Related" & m_objAlarmSettingParameters.Value)
                                        .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                        .Item(row_number, 3, -1) = row_number
                                        Utilities.define_grid_cell_combo(row_number, 2, "Related", combo_rows, Nothing, Nothing)
                                    ' Yes/no enables for SPP and EVI are hidden on CONU and CONW;
                                    ' the oil heater enable further down is shown on every model.
                                    Case EnumAlarmSettingTableVer7.SPP_Enable, EnumAlarmSettingTableVer7.EVI_Enable
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.PlatinumProCONU
                                            Case ControllerType.PlatinumProCONW
                                            Case Else
                                                dg_table.AddRow()
                                                .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                                .Item(row_number, 1, -1) = Language("PP_Yes_No" & m_objAlarmSettingParameters.Value)
                                                .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                                .Item(row_number, 3, -1) = row_number
                                                Utilities.define_grid_cell_combo(row_number, 1, "COMBO_NO_YES", combo_rows, Nothing, Nothing)
                                        End Select
                                    Case EnumAlarmSettingTableVer7.EVI_PerMinOrHour
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.PlatinumProCONU
                                            Case ControllerType.PlatinumProCONW
                                            Case Else
                                                dg_table.AddRow()
                                                .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                                .Item(row_number, 1, -1) = Language("PP_PerMinOrHour" & m_objAlarmSettingParameters.Value)
                                                .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                                .Item(row_number, 3, -1) = row_number
                                                Utilities.define_grid_cell_combo(row_number, 1, "PerMinOrHour", combo_rows, Nothing, Nothing)
                                        End Select
                                    Case EnumAlarmSettingTableVer7.OilHeaterEnable
                                        dg_table.AddRow()
                                        .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                        .Item(row_number, 1, -1) = Language("PP_Yes_No" & m_objAlarmSettingParameters.Value)
                                        .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                        .Item(row_number, 3, -1) = row_number
                                        Utilities.define_grid_cell_combo(row_number, 1, "COMBO_NO_YES", combo_rows, Nothing, Nothing)
                                    Case Else
                                        ' A Title 2 record of an unlisted type leaves the loop
                                        ' before the row-number step, so it gets neither a row nor
                                        ' a row number.
                                        Continue For
                                End Select
                            Case 3
                                Select Case m_listStructAlarmSetting(i).Type
                                    ' FromNumToTime renders the stored number as time text, and
                                    ' UpdateStruct reverses it with FromTimeToNum.
                                    Case EnumAlarmSettingTableVer7.InverterRestartTime, EnumAlarmSettingTableVer7.OilReturnControlRepetition, EnumAlarmSettingTableVer7.OilHeaterSystemTime, EnumAlarmSettingTableVer7.OilReturnControlSTime
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.PlatinumProCONU
                                            Case ControllerType.PlatinumProCONW
                                            Case Else
                                                dg_table.AddRow()
                                                .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                                .Item(row_number, 1, -1) = Utilities.FromNumToTime(m_listStructAlarmSetting(i).Value)
                                                .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                                .Item(row_number, 3, -1) = row_number
                                        End Select
                                    Case EnumAlarmSettingTableVer7.OilReturnControlDelayTime, EnumAlarmSettingTableVer7.OilReturnStabilizingTime
                                        Select Case m_enumPlatinumType
                                            ' Unlike the other model checks, these two types are
                                            ' shown only on the Plus models and hidden on every
                                            ' other controller.
                                            Case ControllerType.PlatinumProCONUPlus, ControllerType.PlatinumProCONWPlus
                                                dg_table.AddRow()
                                                .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                                .Item(row_number, 1, -1) = Utilities.FromNumToTime(m_listStructAlarmSetting(i).Value)
                                                .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                                .Item(row_number, 3, -1) = row_number
                                        End Select
                                    Case Else
                                        dg_table.AddRow()
                                        .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                        .Item(row_number, 1, -1) = Utilities.FromNumToTime(m_listStructAlarmSetting(i).Value)
                                        .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                        .Item(row_number, 3, -1) = row_number
                                End Select
                            Case 4
                                ' Every Title 4 record is shown as a temperature through
                                ' TempToView, with one decimal.
                                dg_table.AddRow()
                                .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                .Item(row_number, 1, -1) = TempToView(m_listStructAlarmSetting(i).Value, True)
                                .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                Decimal_rows.Insert(Utilities.increase(decimal_list_index), row_number)
                                .Item(row_number, 3, -1) = row_number
                            Case 5
                                dg_table.AddRow()
                                .Item(row_number, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString())
                                ' Title 5 values pass through DiffToView and are read back with
                                ' DiffToTransmit.
                                .Item(row_number, 1, -1) = DiffToView(m_listStructAlarmSetting(i).Value)
                                .Item(row_number, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString()
                                Decimal_rows.Insert(Utilities.increase(decimal_list_index), row_number)
                                .Item(row_number, 3, -1) = row_number
                        End Select
                        ' Row numbers advance only here, never next to AddRow (a choice of an
                        ' unlisted type was passed over above). A record hidden for CONU or CONW
                        ' must fall inside one of these enum ranges, and a record outside them
                        ' must get a row above. Otherwise row_number drifts from the
                        ' real grid row count and every later row is misaddressed. The ranges rely
                        ' on the declared order of EnumAlarmSettingTableVer7, so inserting an enum
                        ' member between the bounds changes which records are hidden.
                        Select Case m_listStructAlarmSetting(i).Type
                            ' This case mirrors the Plus-only check above, so the row advances
                            ' exactly when that row was added.
                            Case EnumAlarmSettingTableVer7.OilReturnControlDelayTime, EnumAlarmSettingTableVer7.OilReturnStabilizingTime
                                Select Case m_enumPlatinumType
                                    Case ControllerType.PlatinumProCONUPlus, ControllerType.PlatinumProCONWPlus
                                        ' The row is set on the working copy and the copy is
                                        ' written back, because the list holds value-type copies.
                                        m_objAlarmSettingParameters.row = row_number
                                        m_listStructAlarmSetting.Item(i) = m_objAlarmSettingParameters
                                        m_listShownRecords.Add(i)
                                        row_number = row_number + 1
                                End Select
                            Case EnumAlarmSettingTableVer7.LPLowPresureTemp To EnumAlarmSettingTableVer7.EvaporatorRetunTempOffset, EnumAlarmSettingTableVer7.SPP_Header To EnumAlarmSettingTableVer7.EVIStepMode, EnumAlarmSettingTableVer7.EEV_Header To EnumAlarmSettingTableVer7.OilReturnControlSTime
                                Select Case m_enumPlatinumType
                                    Case ControllerType.PlatinumProCONU
                                    Case ControllerType.PlatinumProCONW
                                    Case Else
                                        m_objAlarmSettingParameters.row = row_number
                                        m_listStructAlarmSetting.Item(i) = m_objAlarmSettingParameters
                                        m_listShownRecords.Add(i)
                                        row_number = row_number + 1
                                End Select
                            Case Else
                                m_objAlarmSettingParameters.row = row_number
                                m_listStructAlarmSetting.Item(i) = m_objAlarmSettingParameters
                                m_listShownRecords.Add(i)
                                row_number = row_number + 1
                        End Select
                    End If
                Next
            End With
            ' The row total equals the number of rows actually added, as long as the advances
            ' above stay paired with AddRow.
            m_intTableTotalRows = row_number
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            ' Errors are logged rather than rethrown, so the grid may hold only the rows built
            ' before the failure.
            Utilities.WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", m_intControllerID, 0, ex.ToString(), 0, False, "", False)
        End Try
    End Sub
    ''' <summary>
    ''' Compares one item with Utilities.SearchedValue, which matches the shape of a Predicate(Of
    ''' Object). The branch is chosen by the item's runtime type name.
    ''' </summary>
    Private Function FindValueIndexInArray(ByVal s As Object) As Boolean
        Select Case s.GetType().Name
            Case "String"
                ' String items are compared without regard to case.
                If s.ToLower = Utilities.SearchedValue.ToLower Then Return True
            Case "combo_def"
                Dim val As DalnoMex.combo_def = s
                ' A combo_def item matches when its grid_row equals the searched value.
                If val.grid_row = Utilities.SearchedValue Then Return True
            Case Else
                ' Any other item is compared with late-bound equality.
                If s = Utilities.SearchedValue Then Return True
        End Select
        Return False
    End Function
    Private Function GetValueFromGridByName(ByVal dg_table As datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0, Optional ByRef param_row_number As Integer = 0) As Object
        ' Single quotes are doubled to escape them in the DataTable filter expression, so a name
        ' containing "'" still matches as text.
        Dim rows() As System.Data.DataRow = dg_table.GetDataTable.Select("Column3='" + Replace(param_name, "'", "''") + "'")
        ' param_index chooses among rows with the same name; when there are no matches, or too
        ' few, indexing the array throws.
        Dim val As Object = rows(param_index).Item(1)
        ' Returns the row number stored in item 3 through the ByRef argument, alongside the value
        ' in item 1.
        param_row_number = CInt(rows(param_index).Item(3))
        Return val
    End Function
    Private Function GetRowNumFromGridByName(ByVal dg_table As datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0) As Object
        ' Uses the same filter as GetValueFromGridByName but returns only the stored row number.
        Dim rows() As System.Data.DataRow = dg_table.GetDataTable.Select("Column3='" + Replace(param_name, "'", "''") + "'")
        Dim val As Object = rows(param_index).Item(3)
        Return val
    End Function
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try
            For i As Int16 = 0 To m_listStructAlarmSetting.Count - 1
                m_objAlarmSettingParameters = m_listStructAlarmSetting.Item(i)
                ' Both checks are needed: IsDisplay alone would include records that the model
                ' filter hid, whose row fields are stale or zero.
                If m_listStructAlarmSetting(i).IsDisplay = 1 AndAlso m_listShownRecords.Contains(i) Then
                    ' We need to retrieve the parameter value from the grid based on the table this struct is currently mapped to
                    Select Case m_objAlarmSettingParameters.Title
                        Case 0 ' Data is on first table
                            ' Check for all the data types set that are relevent to page 0:
                            Select Case m_listStructAlarmSetting(i).Type
                                Case EnumAlarmSettingTableVer7.OutdoorTempOffset, EnumAlarmSettingTableVer7.SystemSuctionPresOffset
                                    ' Converts back with the inverse of WeightToView, which was
                                    ' used to display these two types.
                                    m_objAlarmSettingParameters.Value = WeightToTransmit(dg_table.Item(m_objAlarmSettingParameters.row, 1, -1))
                                Case EnumAlarmSettingTableVer7.LowSideEmptyVolume, EnumAlarmSettingTableVer7.HighSideEmptyVolume
                                    ' The inverse of PsiToView turns the BAR or PSI cell back into
                                    ' the stored unit.
                                    m_objAlarmSettingParameters.Value = PsiToTransmit(dg_table.Item(m_objAlarmSettingParameters.row, 1, -1))
                                Case Else 'This default case covers all other types
                                    ' The cell text is converted implicitly to Single, so a
                                    ' non-numeric entry throws and is handled by the Catch below.
                                    m_objAlarmSettingParameters.Value = dg_table.Item(m_objAlarmSettingParameters.row, 1, -1)
                            End Select
                        Case 2 ' Data is on third table
                            ' Combo choices are read from the display grid, not the data table.
                            m_objAlarmSettingParameters.Value = dg_display.Item(m_objAlarmSettingParameters.row, 1)
                        Case 3
                            ' The time text is turned back into the number that FromNumToTime
                            ' displayed.
                            m_objAlarmSettingParameters.Value = Utilities.FromTimeToNum(dg_table.Item(m_objAlarmSettingParameters.row, 1, -1))
                        Case 4
                            m_objAlarmSettingParameters.Value = TempToTransmit(dg_table.Item(m_objAlarmSettingParameters.row, 1, -1))
                        Case 5
                            m_objAlarmSettingParameters.Value = DiffToTransmit(dg_table.Item(m_objAlarmSettingParameters.row, 1, -1))
                    End Select
                End If

                ' Every record is written back, changed or not, so the list keeps its length and
                ' order for CopyDataForTransmit.
                m_listStructAlarmSetting.Item(i) = m_objAlarmSettingParameters
            Next
        Catch ex As Exception
            ' Records updated before the failure keep their new values, but setting AbortTransmit
            ' tells the caller not to send them.
            AbortTransmit = True
            Utilities.WriteErrorToFile("NewAlaramSetting", "UpdateStruct", m_intControllerID, 0, ex.ToString(), 0, False, "", False)
        End Try
    End Sub

End Class
