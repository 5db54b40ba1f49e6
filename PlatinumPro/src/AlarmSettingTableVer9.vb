' Decodes a block of fixed-layout alarm-setting records from a controller buffer, shows the
' displayable ones as a two-column name/value grid, reads edits back and writes every record out
' again. Setting TableSize after InitializeTable fixes the record count. CopyDataForReceive fills
' m_listStructAlarmSetting from conv_buf. ConvertDataFromStructureToDataTableAll then builds one
' row per shown record, storing that row in the record and collecting header, combo and decimal
' row lists, which PrepareGridForDisplay applies to the display grid. UpdateStruct uses the stored
' rows to convert edited cells back into values, and CopyDataForTransmit serializes the whole list
' in its original order.
Imports DalnoMex
Imports System.ComponentModel

Public Class AlarmSettingTableVer9
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Holds every decoded record, hidden ones included, in receive order. Building the grid,
    ''' UpdateStruct and transmit all follow this list.
    ''' </summary>
    Protected m_listStructAlarmSetting As New List(Of AlarmSetting_Struct)

    ''' <summary>
    ''' One decoded record. Only the first five fields travel through conv_buf, in declaration
    ''' order; row is filled locally during grid conversion and is never sent.
    ''' </summary>
    Public Structure AlarmSetting_Struct
        ''' <summary>
        ''' Selects the label key ("AlarmSetParameters_" plus the enum name) and, together with
        ''' Title and the controller type, the branch that formats the value.
        ''' </summary>
        Public Type As EnumAlarmSettingTableVer9
        ''' <summary>
        ''' Zero-based; AIn_GWA and DIn_GWA labels show Num + 1, so Num 0 appears as 1.
        ''' </summary>
        Public Num As Integer
        ''' <summary>
        ''' Raw controller value; the view and transmit helpers chosen by Title convert it to and
        ''' from the text shown in the grid.
        ''' </summary>
        Public Value As Single
        ''' <summary>
        ''' Compared against eAlarmTitleTypes; a Title outside 0 to 5 matches no branch, so the
        ''' record gets no grid row.
        ''' </summary>
        Public Title As Short
        ''' <summary>
        ''' Only a value of 1 puts the record in the grid; any other value leaves it untouched but
        ''' still transmitted.
        ''' </summary>
        Public IsDisplay As Short
        ''' <summary>
        ''' Grid row index assigned by the last conversion; UpdateStruct reads column 1 of this row
        ''' back into Value.
        ''' </summary>
        Public row As Byte
    End Structure

#Region " Members "
    ''' <summary>
    ''' Row kind a record carries in Title.
    ''' </summary>
    Private Enum eAlarmTitleTypes As Short
        ''' <summary>
        ''' Numeric rows whose format and unit conversion depend on Type.
        ''' </summary>
        AlarmLog = 0
        ''' <summary>
        ''' Header rows: a header label and an empty value cell, with no value read back.
        ''' </summary>
        ControllerSetting = 1
        ''' <summary>
        ''' Mostly choice rows backed by a combo list; three Types are shown as headers instead.
        ''' </summary>
        AlarmDialogs = 2
        ''' <summary>
        ''' Shown as h:m:s text and parsed back to a number by UpdateStruct.
        ''' </summary>
        time = 3
        ''' <summary>
        ''' Converted with TempToView/TempToTransmit and shown with one decimal.
        ''' </summary>
        Temperature = 4
        ''' <summary>
        ''' Converted with DiffToView/DiffToTransmit and shown with one decimal.
        ''' </summary>
        difference = 5
    End Enum
    '   Tybe
    '    0 – AL
    '    1 – PSI
    '    2 – T
    '    3 – Diff
    Dim m_objSysAlarmSetting As Ralsator.Sys_Alarm_Setting


    ''' <summary>
    ''' Scratch record shared by all methods; because the structure is a value type, each loop
    ''' copies a list item into it, changes the copy, and must store it back with Item(i) = for the
    ''' change to persist.
    ''' </summary>
    Dim m_objAlarmSettingParameters As AlarmSetting_Struct
    Private header_rows As Byte()
    ''' <summary>
    ''' Grid rows that PrepareGridForDisplay marks as headers in column 0.
    ''' </summary>
    Dim header_rows_list As New List(Of Integer)
    ''' <summary>
    ''' Combo definitions registered by define_grid_cell_combo; PrepareGridForDisplay reads
    ''' grid_row, name and nof_combo_rows from each entry.
    ''' </summary>
    Dim combo_rows As New List(Of Object)
    ''' <summary>
    ''' Grid rows whose value cell PrepareGridForDisplay formats with one decimal.
    ''' </summary>
    Dim Decimal_rows As New List(Of Object)
    ''' <summary>
    ''' Grid rows whose value cell PrepareGridForDisplay formats with two decimals.
    ''' </summary>
    Dim LongDecimal_rows As New List(Of Object)
    Dim m_intRowIndexForCombo As Integer = 0
    ''' <summary>
    ''' Class-level insertion position for header_rows_list, so it carries over between conversions,
    ''' unlike the local decimal counters in ConvertDataFromStructureToDataTableAll.
    ''' </summary>
    Dim m_intRowIndexForHeader As Integer = 0
    Dim m_intRowIndexForDecimal As Integer = 0

    Dim m_listIntTypesCount As New List(Of EnumAlarmSettingTableVer9)()
    ''' <summary>
    ''' Number of records CopyDataForReceive decodes; set only by the TableSize setter and 0 until
    ''' then, in which case nothing is decoded.
    ''' </summary>
    Dim m_intMaxAlarmsParameter As Integer
    Dim Local_Total_Row As Integer
    ''' <summary>
    ''' The records given a grid row by the last conversion; UpdateStruct reads back only these.
    ''' </summary>
    Dim m_listShownRecords As New List(Of Integer)

#End Region
#Region " Structors "

    ''' <summary>
    ''' Sets the table's command identifier and turns on reading the table size from the controller,
    ''' which the TableSize setter needs to derive a record count.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 59
        ' No column header row is shown; the grid is a plain list of label/value pairs.
        _ShowColumnsHeader = False
        enable_send_to = True

        ' Without this flag the TableSize setter stores the byte total but never derives
        ' m_intMaxAlarmsParameter.
        m_boolReadTableSizeFromController = True      'added 10/02/2016
    End Sub

#End Region
#Region " Properties "
    ''' <summary>
    ''' The setter turns the controller's byte total into a record count; the getter still returns
    ''' the base value.
    ''' </summary>
    Public Overrides Property TableSize() As Integer
        Get
            Return MyBase.TableSize
        End Get
        Set(ByVal value As Integer)
            m_intTotalTableDataSize = value

            ' The m_intRecordSize check keeps the division from running before InitializeTable has
            ' set a record size.
            If (m_boolReadTableSizeFromController And (m_intRecordSize > 0)) Then
                ' The / operator yields a Double and CInt rounds it to the nearest integer (ties
                ' to even): a total of 300 with a record size of 15 gives 20, and 310 gives 20.67,
                ' which becomes 21.
                m_intMaxAlarmsParameter = CInt(m_intTotalTableDataSize / m_intRecordSize)
            End If


        End Set
    End Property

#End Region
#Region " Methods "

    ''' <summary>
    ''' Runs the base initialization first, then fixes the record size that the TableSize setter
    ''' divides by, so it must be called before TableSize is set.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Resets the scratch record so its size is measured on default values.
        m_objAlarmSettingParameters = Nothing
        ' The record size is taken from the structure's size minus one.
        m_intRecordSize = sizeof(m_objAlarmSettingParameters) - 1

    End Sub


    ''' <summary>
    ''' Decodes m_intMaxAlarmsParameter records from conv_buf and appends them to
    ''' m_listStructAlarmSetting; nothing here empties the list first.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()

        ' Buffer reads start at position 1; CopyDataForTransmit starts writing at the same
        ' position so the layouts line up.
        Dim index As Integer = 1
        ' Any exception ends decoding silently; records added before it stay in the list.
        Try
            For i = 0 To m_intMaxAlarmsParameter - 1

                ' Clears every field, row included, so a record never inherits values from the one
                ' before it.
                m_objAlarmSettingParameters = Nothing
                ' The same index is handed to every call, one field after another; this order must
                ' stay identical to CopyDataForTransmit or fields will shift.
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Type, DataDirection.Retrieve, index)

                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Num, DataDirection.Retrieve, index)
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Value, DataDirection.Retrieve, index)
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Title, DataDirection.Retrieve, index)
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.IsDisplay, DataDirection.Retrieve, index)

                ' Every record is kept. Records with IsDisplay other than 1 appear in no grid and
                ' are sent back unchanged by CopyDataForTransmit.
                m_listStructAlarmSetting.Add(m_objAlarmSettingParameters)

            Next
            index = 72
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Serializes every kept record back into conv_buf, hidden ones included, so the controller
    ''' receives the full table it sent.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        ' Starts at the same buffer position CopyDataForReceive read from.
        Dim index As Integer = 1


        ' An exception stops writing silently, leaving the buffer filled only up to the failing
        ' record.
        Try
            ' The kept records are written in list order.
            For i = 0 To m_listStructAlarmSetting.Count - 1
                ' Copies the record out of the list; nothing is changed here, so it is not stored
                ' back.
                m_objAlarmSettingParameters = Me.m_listStructAlarmSetting.Item(i)


                ' Field order matches CopyDataForReceive exactly: Type, Num, Value, Title,
                ' IsDisplay.
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Type, DataDirection.Transmit, index)

                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Num, DataDirection.Transmit, index)
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Value, DataDirection.Transmit, index)
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.Title, DataDirection.Transmit, index)
                Utilities.ElementConverterA(conv_buf, m_objAlarmSettingParameters.IsDisplay, DataDirection.Transmit, index)
            Next

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Applies the row lists built by ConvertDataFromStructureToDataTableAll to the visible grid,
    ''' so it only has an effect after a conversion has filled them.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        '---change for platinum express
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter


        ' Column 0 holds the labels, so only the value column can be edited.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        'prepare column 1 as combo
        For i As Integer = 0 To combo_rows.Count - 1
            ' First pass turns each registered row's value cell into a combo cell before any list
            ' items are added in the second pass.
            Dim combo As DalnoMex.combo_def = combo_rows.Item(i)
            dg_display.CellPresentation(combo.grid_row, 1) = New DataGridViewComboBoxCell
        Next
        For i As Integer = 0 To combo_rows.Count - 1
            Dim combo As DalnoMex.combo_def = combo_rows.Item(i)
            ' The upper bound is inclusive, so nof_combo_rows 1 adds two items, for s = 0 and s =
            ' 1.
            For s As Integer = 0 To combo.nof_combo_rows
                ' Items use the WeekDays enum name of s, the same key form the conversion builds
                ' from Value, so the item text matches the cell text.
                If combo.name = "WeekDays" Then
                    dg_display.ComboCellList(combo.grid_row, 1) = Language.Item(combo.name & "_" & CType(s, WeekDays).ToString)
                ElseIf combo.name = "COMBO_NO_YES" Then
                    ' Keys "PP_Yes_No0" and "PP_Yes_No1" match the key built from Value in the
                    ' conversion, so item position equals the stored value.
                    dg_display.ComboCellList(combo.grid_row, 1) = Language.Item("PP_Yes_No" & s)
                ElseIf combo.name = "Related" Then
                    dg_display.ComboCellList(combo.grid_row, 1) = Language.Item("PP_Related" & s)
                ElseIf combo.name = "PerMinOrHour" Then
                    dg_display.ComboCellList(combo.grid_row, 1) = Language.Item("PP_PerMinOrHour" & s)
                Else
                    ' Other lists, such as "PP_M_OR_Y", are keyed by the combo name followed by s,
                    ' again matching the conversion's name-plus-Value key.
                    dg_display.ComboCellList(combo.grid_row, 1) = Language.Item(combo.name & s)
                End If

            Next
        Next
        ' Marks each header row's label cell as a header.
        For i As Integer = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list(i), 0)
        Next

        For i As Integer = 0 To Decimal_rows.Count - 1
            ' One decimal: 12.345 is shown as 12.3.
            dg_display.CellFormat(Decimal_rows(i), 1) = "{0:0.0}"

        Next

        For i As Integer = 0 To LongDecimal_rows.Count - 1
            ' Two decimals: 12.345 is shown as 12.35 or 12.34, depending on how the stored value
            ' rounds.
            dg_display.CellFormat(LongDecimal_rows(i), 1) = "{0:0.00}"
        Next

        Return True
    End Function
    ''' <summary>
    ''' Five data table columns are used as 0 label, 1 value, 2 lookup key, 3 the row's own index;
    ''' only the first two are displayed.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2


    End Sub

    ''' <summary>
    ''' Always builds the full table through ConvertDataFromStructureToDataTableAll.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ConvertDataFromStructureToDataTableAll(dg_table)
    End Sub

    ''' <summary>
    ''' Walks every record and gives each displayable one a grid row according to Title, Type and
    ''' m_enumPlatinumType, recording the row in the record and in m_listShownRecords so
    ''' UpdateStruct can read the value back.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableAll(ByRef dg_table As datagridTable)

        ' Index of the next row to fill; it rises only when a record keeps its row, so it always
        ' equals the number of kept rows.
        Dim row As Integer = 0
        Dim intRowIndexForHeader As Integer = 0
        Dim intRowIndexForDecimal As Integer = 0
        Dim intRowIndexForLongDecimal As Integer = 0
        ' Cleared so UpdateStruct sees only the records placed by this pass.
        m_listShownRecords.Clear()

        Try


            With dg_table

                ' The loop index is a Short, so the list must hold no more than Short.MaxValue
                ' records or the counter overflows and the catch below logs it.
                For i As Short = 0 To m_listStructAlarmSetting.Count - 1

                    ' Working copy; changes reach the list only through the Item(i) assignments
                    ' after the row check.
                    m_objAlarmSettingParameters = Me.m_listStructAlarmSetting.Item(i)

                    If Me.m_listStructAlarmSetting.Item(i).IsDisplay = 1 Then

                        ' Row count before the branches, so the check after them can tell whether
                        ' any branch added a row.
                        Dim intRowsBefore As Integer = dg_table.GetDataTable.Rows.Count
                        ' Title chooses the row kind; the nested selects then pick by Type and,
                        ' for many Types, by controller type.
                        Dim typ As Short = m_objAlarmSettingParameters.Title
                        Select Case typ

                            Case eAlarmTitleTypes.AlarmLog
                                Select Case m_listStructAlarmSetting(i).Type

                                    Case EnumAlarmSettingTableVer9.AIn_GWA, EnumAlarmSettingTableVer9.DIn_GWA

                                        dg_table.AddRow()

                                        ' The label's "#" is replaced by Num + 1, so Num 0 becomes
                                        ' "... 1"; the column 2 key also carries Num + 1 after a
                                        ' space.
                                        dg_table(row, 0, -1) = (Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)).ToString.Replace("#", (m_objAlarmSettingParameters.Num + 1).ToString)
                                        .Item(row, 1, -1) = WeightToView(Me.m_listStructAlarmSetting(i).Value, True)
                                        .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString & " " & (m_objAlarmSettingParameters.Num + 1)
                                        ' Column 3 stores the row's own index, returned by
                                        ' GetValueFromGridByName and GetRowNumFromGridByName.
                                        .Item(row, 3, -1) = row
                                    Case EnumAlarmSettingTableVer9.AOut_GWA
                                        dg_table.AddRow()
                                        dg_table(row, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(row, 1, -1) = WeightToView(Me.m_listStructAlarmSetting(i).Value, True)
                                        .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(row, 3, -1) = row

                                    Case EnumAlarmSettingTableVer9.AIn_ProgramParameter, EnumAlarmSettingTableVer9.DIn_ProgramParameter,
                                         EnumAlarmSettingTableVer9.Freeze, EnumAlarmSettingTableVer9.Defrost_cycle_time, EnumAlarmSettingTableVer9.MOP_Suction_AI
                                        ' The empty Platinum and Platinum_Q cases add no row, so
                                        ' on those controllers the record is skipped by the
                                        ' row-count check.
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.Platinum

                                            Case ControllerType.Platinum_Q

                                            Case Else
                                                dg_table.AddRow()
                                                dg_table.Item(row, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                                dg_table.Item(row, 1, -1) = String.Format(m_listStructAlarmSetting(i).Value, "0")
                                                .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                                .Item(row, 3, -1) = row
                                        End Select

                                    Case EnumAlarmSettingTableVer9.AOut_ProgramParameter, EnumAlarmSettingTableVer9.DOut_ProgramParameter,
                                                 EnumAlarmSettingTableVer9.Load_Sheddings, EnumAlarmSettingTableVer9.ProgramParameterforAlarm,
                                                 EnumAlarmSettingTableVer9.AngleValve1Or2
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.Platinum

                                            Case ControllerType.Platinum_Q

                                            Case Else
                                                dg_table.AddRow()
                                                dg_table.Item(row, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                                dg_table.Item(row, 1, -1) = String.Format(m_listStructAlarmSetting(i).Value, "0:0.0")
                                                .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                                ' Recorded so PrepareGridForDisplay shows this value
                                                ' with one decimal.
                                                Decimal_rows.Insert(increase(intRowIndexForDecimal), row)
                                                .Item(row, 3, -1) = row
                                        End Select

                                    Case EnumAlarmSettingTableVer9.TD1_Minus_TD2, EnumAlarmSettingTableVer9.Min_Temp, EnumAlarmSettingTableVer9.Max_Temp,
                                                EnumAlarmSettingTableVer9.Set_temp_diff, EnumAlarmSettingTableVer9.Prv_Set_Point
                                        dg_table.AddRow()
                                        ' The unit suffix is " (BAR)" unless length_unit is PSI,
                                        ' giving labels such as "... (PSI)".
                                        Dim weight_unit As String = " (BAR)"
                                        If length_unit = LengthUnits.PSI Then weight_unit = " (PSI)"
                                        dg_table(row, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString) & weight_unit
                                        ' UpdateStruct converts these same Types back with
                                        ' PsiToTransmit, so the view and transmit lists of Types
                                        ' must stay in step.
                                        dg_table.Item(row, 1, -1) = PsiToView(m_listStructAlarmSetting(i).Value)
                                        dg_table.Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        ' Recorded so PrepareGridForDisplay shows two decimals.
                                        LongDecimal_rows.Insert(increase(intRowIndexForLongDecimal), row)
                                        .Item(row, 3, -1) = row
                                    Case Else
                                        dg_table.AddRow()
                                        dg_table.Item(row, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        dg_table.Item(row, 1, -1) = String.Format(m_listStructAlarmSetting(i).Value, "0")
                                        .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(row, 3, -1) = row


                                End Select

                            ' Every record of this Title becomes a header row: a header label, an
                            ' empty value and no key or row index in columns 2 and 3.
                            Case eAlarmTitleTypes.ControllerSetting


                                Select Case m_listStructAlarmSetting(i).Type
                                    Case EnumAlarmSettingTableVer9.Slave_Relay_Status, EnumAlarmSettingTableVer9.MIX_Relay1_Status,
                                           EnumAlarmSettingTableVer9.Aux_Relay2_Status
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.Platinum

                                            Case ControllerType.Platinum_Q

                                            Case Else
                                                dg_table.AddRow()
                                                ' Added to the header list so PrepareGridForDisplay
                                                ' styles the label cell as a header.
                                                header_rows_list.Insert(increase(m_intRowIndexForHeader), row)
                                                dg_table.Item(row, 0, -1) = Language("AlarmSetParametersHeader_" & m_objAlarmSettingParameters.Type.ToString)
                                                dg_table.Item(row, 1, -1) = ""
                                        End Select

                                    Case Else
                                        dg_table.AddRow()
                                        header_rows_list.Insert(increase(m_intRowIndexForHeader), row)
                                        dg_table.Item(row, 0, -1) = Language("AlarmSetParametersHeader_" & m_objAlarmSettingParameters.Type.ToString)
                                        dg_table.Item(row, 1, -1) = ""

                                End Select

                            Case eAlarmTitleTypes.AlarmDialogs
                                Select Case m_objAlarmSettingParameters.Type

                                    ' These three Types are shown as headers instead of values,
                                    ' and UpdateStruct leaves their Value as received.
                                    Case EnumAlarmSettingTableVer9.Injection_Method, EnumAlarmSettingTableVer9.EnIn_Injection_Method, EnumAlarmSettingTableVer9.EnIn_Application_Type
                                        Select Case m_enumPlatinumType

                                            Case ControllerType.Platinum

                                            Case ControllerType.Platinum_Q

                                            Case Else
                                                dg_table.AddRow()
                                                header_rows_list.Insert(increase(m_intRowIndexForHeader), row)
                                                dg_table.Item(row, 0, -1) = Language("AlarmSetParametersHeader_" & m_objAlarmSettingParameters.Type.ToString)
                                                dg_table.Item(row, 1, -1) = ""
                                        End Select


                                    ' Yes/no rows: Value 1 shows the text keyed "PP_Yes_No1", and
                                    ' the combo list built later uses the same keys.
                                    Case EnumAlarmSettingTableVer9.Disable_on_Alarm, EnumAlarmSettingTableVer9.Disable_on_Standby, EnumAlarmSettingTableVer9.Open_Soleniod,
                                                    EnumAlarmSettingTableVer9.open_discharge_temp_override, EnumAlarmSettingTableVer9.Disable_Ash, EnumAlarmSettingTableVer9.Discharge_socket,
                                                    EnumAlarmSettingTableVer9.MIX_Enable, EnumAlarmSettingTableVer9.Aux_Enable, EnumAlarmSettingTableVer9.Use_Slave_Analog_Inputs,
                                                    EnumAlarmSettingTableVer9.Disable_on_shutdown, EnumAlarmSettingTableVer9.Disable_on_comp_off,
                                                    EnumAlarmSettingTableVer9.log_DLT_pressure_supp_menu, EnumAlarmSettingTableVer9.DLT_menu_pressure_suppression_option,
                                                    EnumAlarmSettingTableVer9.Prv_On_Requires_Pumpdown, EnumAlarmSettingTableVer9.Use_prv_during_shutdown, EnumAlarmSettingTableVer9.CancelSafetyRelayAlarm

                                        Select Case m_enumPlatinumType
                                            Case ControllerType.Platinum

                                            Case ControllerType.Platinum_Q

                                            Case Else
                                                dg_table.AddRow()
                                                dg_table.Item(row, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                                dg_table(row, 1, -1) = Language("PP_Yes_No" & m_objAlarmSettingParameters.Value)
                                                ' Unlike most rows, the key in column 2 uses the
                                                ' numeric Type rather than its name.
                                                .Item(row, 2, -1) = "AlarmSetParameters_" & CInt(m_objAlarmSettingParameters.Type)
                                                .Item(row, 3, -1) = row
                                                ' Registers the row as a combo cell with the
                                                ' COMBO_NO_YES list for PrepareGridForDisplay.
                                                define_grid_cell_combo(row, 1, "COMBO_NO_YES", combo_rows)
                                        End Select

                                    Case EnumAlarmSettingTableVer9.StartUp_Time_change_zone
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.Platinum

                                            Case ControllerType.Platinum_Q

                                            Case Else
                                                dg_table.AddRow()
                                                dg_table.Item(row, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                                ' The shown text is keyed "PP_PerMinOrHour" plus
                                                ' Value, matching the PerMinOrHour combo items.
                                                dg_table(row, 1, -1) = Language("PP_PerMinOrHour" & m_objAlarmSettingParameters.Value)
                                                .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                                .Item(row, 3, -1) = row
                                                define_grid_cell_combo(row, 1, "PerMinOrHour", combo_rows)
                                        End Select

                                    Case EnumAlarmSettingTableVer9.Compresser_Type1
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.Platinum

                                            Case ControllerType.Platinum_Q

                                            Case Else
                                                dg_table.AddRow()
                                                dg_table.Item(row, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                                ' The shown text is keyed "PP_M_OR_Y" plus Value,
                                                ' matching the combo items built under the same
                                                ' name.
                                                dg_table(row, 1, -1) = Language("PP_M_OR_Y" & m_objAlarmSettingParameters.Value)
                                                .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                                .Item(row, 3, -1) = row
                                                define_grid_cell_combo(row, 1, "PP_M_OR_Y", combo_rows)

                                        End Select


                                    Case EnumAlarmSettingTableVer9.WeekDay1, EnumAlarmSettingTableVer9.WeekDay2, EnumAlarmSettingTableVer9.WeekDay3, EnumAlarmSettingTableVer9.WeekDay4
                                        dg_table.AddRow()
                                        dg_table(row, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        ' Value is cast to the WeekDays enum and its name picks
                                        ' the text, the same form PrepareGridForDisplay uses for
                                        ' the list items.
                                        dg_table(row, 1, -1) = Language("WeekDays_" & CType(m_objAlarmSettingParameters.Value, WeekDays).ToString)
                                        .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(row, 3, -1) = row
                                        define_grid_cell_combo(row, 7, "WeekDays", combo_rows)

                                    Case EnumAlarmSettingTableVer9.Cond_type
                                        dg_table.AddRow()
                                        dg_table(row, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        ' The shown text is keyed "PP_Related" plus Value,
                                        ' matching the Related combo items.
                                        dg_table(row, 1, -1) = Language("PP_Related" & m_objAlarmSettingParameters.Value)
                                        .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(row, 3, -1) = row
                                        define_grid_cell_combo(row, 2, "Related", combo_rows)

                                    ' Any other dialog Type is treated as a yes/no choice on every
                                    ' controller type except Platinum and Platinum_Q, which skip
                                    ' it.
                                    Case Else
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.Platinum

                                            Case ControllerType.Platinum_Q

                                            Case Else
                                                dg_table.AddRow()
                                                dg_table(row, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                                dg_table(row, 1, -1) = Language("PP_Yes_No" & m_objAlarmSettingParameters.Value)
                                                .Item(row, 2, -1) = "AlarmSetParameters_" & CInt(m_objAlarmSettingParameters.Type)
                                                .Item(row, 3, -1) = row
                                                define_grid_cell_combo(row, 1, "COMBO_NO_YES", combo_rows)
                                        End Select
                                End Select


                            Case eAlarmTitleTypes.time
                                Select Case m_listStructAlarmSetting(i).Type
                                    ' On Platinum and Platinum_Q these five time Types add no row
                                    ' and are skipped.
                                    Case EnumAlarmSettingTableVer9.FROST_DURETION, EnumAlarmSettingTableVer9.TOP_TEMP_TIME,
                                     EnumAlarmSettingTableVer9.TOP_PRESSURE_TIME, EnumAlarmSettingTableVer9.DELAY_ON_ALARM_TIME,
                                         EnumAlarmSettingTableVer9.H_P_LP_OL_Time

                                        Select Case m_enumPlatinumType
                                            Case ControllerType.Platinum

                                            Case ControllerType.Platinum_Q

                                            Case Else
                                                dg_table.AddRow()
                                                dg_table.Item(row, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                                ' Time values are shown in h:m:s form; UpdateStruct
                                                ' turns the edited text back into a number with
                                                ' FromTimeHHMMSS_ToNum.
                                                dg_table(row, 1, -1) = FromNumToTime_sec(m_listStructAlarmSetting(i).Value)
                                                .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                                .Item(row, 3, -1) = row
                                        End Select


                                    ' The three branches here are identical, so the fan delays
                                    ' appear on every controller type.
                                    Case EnumAlarmSettingTableVer9.FAN_START_DELAY, EnumAlarmSettingTableVer9.FAN_STOP_DELAY
                                        Select Case m_enumPlatinumType

                                            Case ControllerType.HCFC_PlatinumExpress
                                                dg_table.AddRow()
                                                dg_table.Item(row, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                                dg_table(row, 1, -1) = FromNumToTime_sec(m_listStructAlarmSetting(i).Value)
                                                .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                                .Item(row, 3, -1) = row
                                            Case ControllerType.Platinum_Q
                                                dg_table.AddRow()
                                                dg_table.Item(row, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                                dg_table(row, 1, -1) = FromNumToTime_sec(m_listStructAlarmSetting(i).Value)
                                                .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                                .Item(row, 3, -1) = row
                                            Case Else
                                                dg_table.AddRow()
                                                dg_table.Item(row, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                                dg_table(row, 1, -1) = FromNumToTime_sec(m_listStructAlarmSetting(i).Value)
                                                .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                                .Item(row, 3, -1) = row
                                        End Select


                                    ' Every other time Type is shown on every controller type.
                                    Case Else
                                        dg_table.AddRow()
                                        dg_table.Item(row, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        dg_table(row, 1, -1) = FromNumToTime_sec(m_listStructAlarmSetting(i).Value)
                                        .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(row, 3, -1) = row
                                End Select

                            Case eAlarmTitleTypes.Temperature
                                dg_table.AddRow()
                                dg_table.Item(row, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                ' The value is converted for view by TempToView; UpdateStruct
                                ' reverses it with TempToTransmit.
                                dg_table(row, 1, -1) = TempToView(Me.m_listStructAlarmSetting(i).Value, True)
                                .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                Decimal_rows.Insert(increase(intRowIndexForDecimal), row)
                                .Item(row, 3, -1) = row

                            Case eAlarmTitleTypes.difference
                                dg_table.AddRow()
                                dg_table.Item(row, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                ' The value is converted for view by DiffToView; UpdateStruct
                                ' reverses it with DiffToTransmit.
                                dg_table(row, 1, -1) = DiffToView(Me.m_listStructAlarmSetting(i).Value)
                                .Item(row, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                Decimal_rows.Insert(increase(intRowIndexForDecimal), row)
                                .Item(row, 3, -1) = row

                        End Select   'end title select()



                    ' row advances once per displayed record that added a grid row above (on
                    ' Platinum and Platinum_Q many types add none). The exception is Platinum and
                    ' Platinum_Q, where the types listed here leave it unchanged and remove the row.
                    If dg_table.GetDataTable.Rows.Count = intRowsBefore Then Continue For
                    ' Decides whether a row just added is kept; only the Types listed in the first
                    ' case can be dropped, and only on Platinum and Platinum_Q.
                    Select Case m_listStructAlarmSetting(i).Type

                        Case EnumAlarmSettingTableVer9.Aout_Offset, EnumAlarmSettingTableVer9.AOutMin, EnumAlarmSettingTableVer9.AOutMax,
                     EnumAlarmSettingTableVer9.SEN_2_MIN, EnumAlarmSettingTableVer9.SEN_2_MAX, EnumAlarmSettingTableVer9.SEN_3_MIN,
                     EnumAlarmSettingTableVer9.SEN_3_MAX, EnumAlarmSettingTableVer9.DOutMin, EnumAlarmSettingTableVer9.DOutMax,
                      EnumAlarmSettingTableVer9.AIn_User_Def_Min, EnumAlarmSettingTableVer9.AIn_User_Def_Max,
                     EnumAlarmSettingTableVer9.AIn_GWA_Min, EnumAlarmSettingTableVer9.AIn_GWA_Max, EnumAlarmSettingTableVer9.MIN_TEMP_SENSOR_1,
                      EnumAlarmSettingTableVer9.MAX_TEMP_SENSOR_1, EnumAlarmSettingTableVer9.TRANS_TYPE, EnumAlarmSettingTableVer9.pulse_minimum_ON_Time,
                     EnumAlarmSettingTableVer9.initial_opening
                            Select Case m_enumPlatinumType
                                Case ControllerType.Platinum, ControllerType.Platinum_Q
                                    ' Not shown on these: the row added above goes again, so the
                                    ' next record's cells go to a row of their own.
                                    dg_table.RemoveRow(row)
                                Case Else
                                    ' The record remembers its row, and the updated copy is
                                    ' written back into the list so UpdateStruct can find it.
                                    m_objAlarmSettingParameters.row = row
                                    m_listStructAlarmSetting.Item(i) = m_objAlarmSettingParameters
                                    m_listShownRecords.Add(i)
                                    ' Advancing only here keeps row aligned with the data table's
                                    ' row count, because a removed row leaves the count unchanged.
                                    row = row + 1
                            End Select
                        Case Else
                            ' All other Types keep their row on every controller type.
                            m_objAlarmSettingParameters.row = row
                            m_listStructAlarmSetting.Item(i) = m_objAlarmSettingParameters
                            m_listShownRecords.Add(i)
                            row = row + 1

                    End Select
                    End If   'end if display

                Next


            End With
            ' The total row count equals the number of kept rows.
            m_intTableTotalRows = row
            Me.UpdateHelpArray(dg_table)


        Catch ex As Exception
            ' Errors are logged with the controller ID; rows built before the failure stay in the
            ' table.
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", m_intControllerID, 0, ex.ToString)
        End Try


    End Sub

    ''' <summary>
    ''' A local structure with the same field names as the combo entries; PrepareGridForDisplay
    ''' casts combo_rows items to the imported combo_def type instead.
    ''' </summary>
    Private Structure combo_def
        Dim grid_row As Integer
        Dim nof_combo_rows As Integer
        Dim type As String
        Dim name As String
    End Structure
    ''' <summary>
    ''' Match predicate against SearchedValue: strings compare case-insensitively ("Yes" matches
    ''' "yes"), combo definitions by grid_row, and anything else with the = operator; it returns
    ''' False when nothing matches.
    ''' </summary>
    Private Function FindValueIndexInArray(ByVal s As Object) As Boolean

        Select Case s.GetType.Name
            Case "String"
                If s.ToLower = SearchedValue.ToLower Then
                    Return True
                End If
            ' GetType.Name carries no namespace, so this case is reached by any type named
            ' combo_def.
            Case "combo_def"
                Dim combo As DalnoMex.combo_def = CType(s, DalnoMex.combo_def)
                If combo.grid_row = SearchedValue Then
                    Return True
                End If
            Case Else
                If s = SearchedValue Then
                    Return True
                End If
        End Select
        Return False

    End Function

    ''' <summary>
    ''' Finds the param_index-th row whose key equals param_name and returns its value cell, passing
    ''' its stored row index back through param_row_number.
    ''' </summary>
    Private Function GetValueFromGridByName(ByVal dg_table As datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0, Optional ByRef param_row_number As Integer = 0) As Object
        ' Single quotes in the name are doubled for the Select filter, so "a'b" becomes
        ' Column3='a''b'.
        Dim command As String = "Column3='" & Replace(param_name, "'", "''") & "'"

        Dim foundRows() As DataRow
        foundRows = dg_table.GetDataTable.Select(command)

        Dim return_value As Object
        ' With no matching row the array is empty and indexing it throws IndexOutOfRangeException.
        return_value = foundRows(param_index).Item(1)
        param_row_number = foundRows(param_index).Item(3)
        Return return_value
    End Function
    ''' <summary>
    ''' Same lookup as GetValueFromGridByName, returning only the row index stored in column 3; it
    ''' throws the same way when nothing matches.
    ''' </summary>
    Private Function GetRowNumFromGridByName(ByVal dg_table As datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0) As Object
        Dim command As String = "Column3='" & Replace(param_name, "'", "''") & "'"

        Dim foundRows() As DataRow
        foundRows = dg_table.GetDataTable.Select(command)

        Return foundRows(param_index).Item(3)

    End Function
    ''' <summary>
    ''' Reverses the grid conversion: for each record placed by the last conversion it reads column
    ''' 1 of the stored row and converts it with the counterpart of the view helper used, then
    ''' stores every record back in list order for CopyDataForTransmit.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Try


            For i As Short = 0 To m_listStructAlarmSetting.Count - 1

                m_objAlarmSettingParameters = Me.m_listStructAlarmSetting.Item(i)

                ' Both checks are needed: records with IsDisplay 1 that got no row on Platinum or
                ' Platinum_Q are missing from m_listShownRecords, so their stale row field is
                ' never read.
                If Me.m_listStructAlarmSetting.Item(i).IsDisplay = 1 AndAlso m_listShownRecords.Contains(i) Then

                    Dim typ As Short = m_objAlarmSettingParameters.Title
                    Select Case typ


                        Case eAlarmTitleTypes.AlarmLog
                            Select Case m_listStructAlarmSetting(i).Type

                                Case EnumAlarmSettingTableVer9.AIn_GWA, EnumAlarmSettingTableVer9.DIn_GWA, EnumAlarmSettingTableVer9.AOut_GWA
                                    ' All three GWA Types use WeightToTransmit, mirroring the
                                    ' WeightToView they were shown with.
                                    m_objAlarmSettingParameters.Value = Me.WeightToTransmit(dg_table.Item(m_objAlarmSettingParameters.row, 1, -1))
                                Case EnumAlarmSettingTableVer9.TD1_Minus_TD2, EnumAlarmSettingTableVer9.Min_Temp, EnumAlarmSettingTableVer9.Max_Temp,
                                     EnumAlarmSettingTableVer9.Set_temp_diff, EnumAlarmSettingTableVer9.Prv_Set_Point
                                    m_objAlarmSettingParameters.Value = Me.PsiToTransmit(dg_table.Item(m_objAlarmSettingParameters.row, 1, -1))
                                Case Else
                                    ' Other values are taken as the raw cell contents and
                                    ' converted implicitly to Single; a non-numeric entry throws
                                    ' and ends the update through the catch.
                                    m_objAlarmSettingParameters.Value = dg_table.Item(m_objAlarmSettingParameters.row, 1, -1)

                            End Select

                        Case eAlarmTitleTypes.ControllerSetting
                            ' Header rows show no value, so they keep the one received.

                        Case eAlarmTitleTypes.AlarmDialogs
                            Select Case m_objAlarmSettingParameters.Type
                                Case EnumAlarmSettingTableVer9.Injection_Method, EnumAlarmSettingTableVer9.EnIn_Injection_Method, EnumAlarmSettingTableVer9.EnIn_Application_Type
                                    ' Shown as headers, so they keep the value received.
                                Case Else
                                    ' Choice rows: dg_table holds the item text, dg_display its index.
                                    m_objAlarmSettingParameters.Value = dg_display.Item(m_objAlarmSettingParameters.row, 1)
                            End Select


                        Case eAlarmTitleTypes.time
                            ' The cell text is parsed back from h:m:s form into a number.
                            m_objAlarmSettingParameters.Value = FromTimeHHMMSS_ToNum(CStr(dg_table.Item(m_objAlarmSettingParameters.row, 1, -1)))


                        Case eAlarmTitleTypes.Temperature
                            m_objAlarmSettingParameters.Value = TempToTransmit(dg_table.Item(m_objAlarmSettingParameters.row, 1, -1))


                        Case eAlarmTitleTypes.difference
                            m_objAlarmSettingParameters.Value = DiffToTransmit(dg_table.Item(m_objAlarmSettingParameters.row, 1, -1))
                    End Select

                End If
                ' Runs for every record, so hidden and unchanged ones are stored back as they were
                ' and the list order stays intact.
                m_listStructAlarmSetting.Item(i) = m_objAlarmSettingParameters


            Next

        Catch ex As Exception
            ' The failure is reported through the ByRef flag; records updated before the exception
            ' keep their new values in the list.
            AbortTransmit = True
            WriteErrorToFile("NewAlaramSetting", "UpdateStruct", m_intControllerID, 0, ex.ToString)

        End Try

    End Sub

#End Region

End Class
