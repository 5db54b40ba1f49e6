' Keeps a controller's alarm-setting table as a list of fixed-layout records and moves it from the
' byte buffer to a two-column grid and back. The TableSize setter derives the record count, so
' InitializeTable must set the record size before the size arrives; receive then decodes that many
' records into m_listStructAlarmSetting. One of two conversion methods, chosen by controller type,
' turns each displayed record into a grid row, stores that row number in the record and fills the
' header, choice and decimal row lists that PrepareGridForDisplay later styles. UpdateStruct reads
' edited values back through the stored rows. Transmit writes every kept record, shown or not,
' back in list order.
Imports System.Windows.Forms
Imports DalnoMex
Public Class AlarmSettingTableVer3
    Inherits cPlatinumProTable
#Region "Variables"
    'Data Structure
    Public Structure AlarmSetting_Struct
        ''' <summary>
        ''' Type, Num, Value, Title and IsDisplay are decoded and encoded in this order, so this
        ''' order and both copy methods must stay in step. Title picks how a record is shown and
        ''' read back: 0 plain number, 1 header, 2 choice list, 3 time, 4 temperature, 5 temperature
        ''' difference. Only records with IsDisplay equal to 1 can get a grid row.
        ''' </summary>
        Dim Type As EnumAlarmSettingTableVer3
        Dim Num As Integer
        Dim Value As Single
        Dim Title As Short
        Dim IsDisplay As Short
        ''' <summary>
        ''' Grid row given by the last conversion. Neither copy method converts it. As a Byte it
        ''' holds rows 0 to 255 only.
        ''' </summary>
        Public row As Byte
    End Structure
    Private Structure combo_def
        Dim grid_row As Integer
        Dim nof_combo_rows As Integer
        Dim type As String
        Dim name As String
    End Structure
    ''' <summary>
    ''' Records in received order. Its indexes are what m_listShownRecords stores and the order
    ''' transmit follows.
    ''' </summary>
    Protected m_listStructAlarmSetting As New List(Of AlarmSetting_Struct)
    Private m_objSysAlarmSetting As Ralsator.Sys_Alarm_Setting
    ''' <summary>
    ''' Scratch copy shared by every loop in the class. Being a structure, changes to it reach the
    ''' list only when it is assigned back by index.
    ''' </summary>
    Private m_objAlarmSettingParameters As AlarmSetting_Struct
    Private header_rows() As Byte
    ''' <summary>
    ''' These row lists are filled by the conversion methods and read by PrepareGridForDisplay.
    ''' combo_rows gets combo_def items through Utilities.define_grid_cell_combo; the decimal lists
    ''' get plain grid row numbers. Nothing in this class clears them.
    ''' </summary>
    Private header_rows_list As New List(Of Integer)
    Private combo_rows As New List(Of Object)
    Private Decimal_rows As New List(Of Object)
    Private LongDecimal_rows As New List(Of Object)
    Private m_intRowIndexForCombo As Integer = 0
    ''' <summary>
    ''' Insert position for header_rows_list, passed to Utilities.increase on each header. Being a
    ''' field, unlike the local decimal counters, a new conversion does not reset it.
    ''' </summary>
    Private m_intRowIndexForHeader As Integer = 0
    Private m_intRowIndexForDecimal As Integer = 0
    Private m_listIntTypesCount As New List(Of EnumAlarmSettingTableVer3)
    ''' <summary>
    ''' Number of records receive decodes. Only the TableSize setter sets it, and it stays 0 until
    ''' then, in which case receive adds nothing.
    ''' </summary>
    Private m_intMaxAlarmsParameter As Integer
    ' The entries given a grid row by the last conversion; UpdateStruct reads back only these.
    Private m_listShownRecords As New List(Of Integer)
    'update values
    Private Local_Total_Row As Integer 'No need to save this number

#End Region
#Region "Generic Functionality"
    ''' <summary>
    ''' Setting m_boolReadTableSizeFromController here is what lets the TableSize setter derive the
    ''' record count.
    ''' </summary>
    Public Sub New()
        Me.m_intTableCommandID = 59
        Me._ShowColumnsHeader = False
        Me.enable_send_to = True
        Me.m_boolReadTableSizeFromController = True
    End Sub
    Public Overrides Property TableSize As Integer 'size
        Get
            Return MyBase.TableSize
        End Get
        Set(ByVal value As Integer) 'Set m_intMaxAlarmsParameter
            ' The total byte size is always stored, even when the record count cannot yet be
            ' derived.
            Me.m_intTotalTableDataSize = value
            ' The count is derived only once InitializeTable has given m_intRecordSize a positive
            ' value. A size set earlier leaves the count unchanged.
            If ((Me.m_boolReadTableSizeFromController = True) And (Me.m_intRecordSize > 0)) Then
                ' VB's / divides in floating point and CInt rounds to the nearest whole number,
                ' ties to even. With a record size of 15, 300 bytes give 20 records, 307 give 20
                ' and 308 give 21.
                Me.m_intMaxAlarmsParameter = CInt(Me.m_intTotalTableDataSize / Me.m_intRecordSize)
            End If
        End Set
    End Property
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' The base initialisation runs first; only then is the record layout set up.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Me.m_objAlarmSettingParameters = New AlarmSetting_Struct
        ' The record size is one less than Utilities.sizeof reports for the structure. The
        ' one-byte row field is the one member neither copy method converts.
        Me.m_intRecordSize = Utilities.sizeof(Me.m_objAlarmSettingParameters) - 1
    End Sub

#End Region
#Region "Update Table"
    Protected Overrides Sub CopyDataForReceive()
        ' Records start at offset 1 of conv_buf, the same start CopyDataForTransmit uses.
        Dim pointer As Integer = 1
        ' A failure part way through is silent, and the records decoded before it stay in the
        ' list.
        Try
            For i = 0 To Me.m_intMaxAlarmsParameter - 1
                ' A fresh structure per record leaves row at 0 until a conversion assigns one.
                Me.m_objAlarmSettingParameters = New AlarmSetting_Struct
                ' The same pointer is handed to every field and every record, so each read
                ' continues where the last one ended. This order must match CopyDataForTransmit,
                ' or values land in the wrong fields.
                Utilities.ElementConverterA(Me.conv_buf, Me.m_objAlarmSettingParameters.Type, DataDirection.FromByteToElement, pointer)
                Utilities.ElementConverterA(Me.conv_buf, Me.m_objAlarmSettingParameters.Num, DataDirection.FromByteToElement, pointer)
                Utilities.ElementConverterA(Me.conv_buf, Me.m_objAlarmSettingParameters.Value, DataDirection.FromByteToElement, pointer)
                Utilities.ElementConverterA(Me.conv_buf, Me.m_objAlarmSettingParameters.Title, DataDirection.FromByteToElement, pointer)
                Utilities.ElementConverterA(Me.conv_buf, Me.m_objAlarmSettingParameters.IsDisplay, DataDirection.FromByteToElement, pointer)
                ' Every entry is kept, hidden ones included, so transmit writes each back in its own
                ' slot. This method appends to the list and does not clear it.
                Me.m_listStructAlarmSetting.Add(Me.m_objAlarmSettingParameters)
            Next
        Catch ex As Exception

        End Try

    End Sub
    Protected Overrides Sub CopyDataForTransmit()
        Dim pointer As Integer = 1
        ' Any exception stops writing silently, and the bytes already written stay in conv_buf.
        Try
            ' The entries kept at receive are written back to back from offset 1 in list order; row
            ' is not sent.
            For i = 0 To Me.m_listStructAlarmSetting.Count - 1
                Me.m_objAlarmSettingParameters = Me.m_listStructAlarmSetting(i)
                ' Fields are written in the same order and from the same shared pointer as receive
                ' reads them.
                Utilities.ElementConverterA(Me.conv_buf, Me.m_objAlarmSettingParameters.Type, DataDirection.FromElementToByte, pointer)
                Utilities.ElementConverterA(Me.conv_buf, Me.m_objAlarmSettingParameters.Num, DataDirection.FromElementToByte, pointer)
                Utilities.ElementConverterA(Me.conv_buf, Me.m_objAlarmSettingParameters.Value, DataDirection.FromElementToByte, pointer)
                Utilities.ElementConverterA(Me.conv_buf, Me.m_objAlarmSettingParameters.Title, DataDirection.FromElementToByte, pointer)
                Utilities.ElementConverterA(Me.conv_buf, Me.m_objAlarmSettingParameters.IsDisplay, DataDirection.FromElementToByte, pointer)
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Styles the grid from the row lists the last conversion built, so it must run after
    ''' ConvertDataFromStructureToDataTable. It returns True on every path.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        ' Labels in column 0 are made read-only.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True 'task 3728

        Dim i As Integer

        ' First every choice row's value cell is replaced by a combo box cell. The next loop then
        ' fills each one's item list.
        For i = 0 To Me.combo_rows.Count - 1
            ' combo_rows is filled through Utilities.define_grid_cell_combo during conversion and
            ' is read back as DalnoMex.combo_def.
            Dim res As DalnoMex.combo_def = CType(combo_rows(i), DalnoMex.combo_def)
            dg_display.CellPresentation(res.grid_row, 1) = New DataGridViewComboBoxCell

        Next
        For i = 0 To Me.combo_rows.Count - 1
            Dim res As DalnoMex.combo_def = CType(combo_rows(i), DalnoMex.combo_def)
            ' The loop runs from 0 through nof_combo_rows inclusive, so a count of n gives n+1
            ' items. For example, COMBO_NO_YES registered with 1 yields the keys PP_Yes_No0 and
            ' PP_Yes_No1.
            For c = 0 To res.nof_combo_rows
                If res.name = "WeekDays" Then
                    ' Each index is cast to WeekDays and the member's name forms the key. This is
                    ' the same key form the conversion uses for the text it puts in the cell.
                    dg_display.ComboCellList(res.grid_row, 1) = Me.Language(res.name & "_" & CType(CByte(c), WeekDays).ToString)
                ElseIf res.name = "COMBO_NO_YES" Then
                    dg_display.ComboCellList(res.grid_row, 1) = Me.Language("PP_Yes_No" & c)
                ElseIf res.name = "PerMinOrHour" Then
                    dg_display.ComboCellList(res.grid_row, 1) = Me.Language("PP_PerMinOrHour" & c)
                Else
                    ' Any other name, such as AlarmSetting_FeederOffDuringOvertime_Combo, is used
                    ' directly as the key prefix, followed by the index.
                    dg_display.ComboCellList(res.grid_row, 1) = Me.Language(res.name & c)
                End If
            Next


        Next


        ' Each recorded header row is styled as a header from column 0.
        For i = 0 To Me.header_rows_list.Count - 1
            dg_display.SetRowAsHeader(Me.header_rows_list(i), 0)
        Next

        For i = 0 To Me.Decimal_rows.Count - 1
            ' Temperature, temperature difference and, outside pig controllers, bunk fermenting
            ' and ferminator rows show one decimal.
            dg_display.CellFormat(CInt(Me.Decimal_rows(i)), 1) = "{0:0.0}"
        Next

        For i = 0 To Me.LongDecimal_rows.Count - 1
            ' Pressure rows show two decimals.
            dg_display.CellFormat(CInt(Me.LongDecimal_rows(i)), 1) = "{0:0.00}" 'Task 3780
        Next
        Return True 'Task 3695
    End Function
    ''' <summary>
    ''' The data table has five columns: 0 label, 1 value, 2 key text, 3 grid row number. Only the
    ''' first two are displayed.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 5
        Me.m_intNumberOFColumnsToDisplay = 2
    End Sub
    ''' <summary>
    ''' Clearing first means UpdateStruct only reads back rows created by this conversion.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Me.m_listShownRecords.Clear()
        Select Case Me.m_enumPlatinumType
            Case ControllerType.icc2_pig, ControllerType.Platinum_AN_Pig
                ConvertDataFromStructureToDataTablePigs(dg_table)
            Case Else
                ConvertDataFromStructureToDataTableAll(dg_table)
        End Select
    End Sub
    ''' <summary>
    ''' Builds the grid for pig controllers, hiding some headers and records by type. Adding a row
    ''' and numbering it happen in two separate Select blocks, so they must agree for each type. A
    ''' type that adds a row must lie outside the ranges skipped at the end, and a type inside those
    ''' ranges must add none, or later rows get row numbers that no longer match their grid rows.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTablePigs(ByRef dg_table As datagridTable)
        ' Local counter despite the prefix. It is the index of the next grid row to be numbered.
        Dim m_intCurrentRowIndex As Integer = 0
        ' Insert positions for Decimal_rows and LongDecimal_rows. Both restart at 0 on each call.
        Dim m_intCurrentTempRowIndex As Integer = 0
        Dim m_intCurrentLongDecimalRowIndex As Integer = 0
        Try
            With dg_table
                'Add headers and items to datatable
                For i As Short = 0 To Me.m_listStructAlarmSetting.Count - 1
                    Me.m_objAlarmSettingParameters = Me.m_listStructAlarmSetting(i)
                    ' Hidden records bypass both Select blocks. They stay out of
                    ' m_listShownRecords, so UpdateStruct keeps their received values.
                    If Me.m_listStructAlarmSetting(i).IsDisplay <> 1 Then Continue For
                    Select Case Me.m_objAlarmSettingParameters.Title
                        Case 0  'not header and not enum
                            Select Case Me.m_listStructAlarmSetting(i).Type
                                Case EnumAlarmSettingTableVer3.AlarmSetParameters_MinimumLivequarters
                                    dg_table.AddRow()
                                    ' A # in the language text becomes the one-based number, so
                                    ' Num 0 shows as 1.
                                    .Cell(m_intCurrentRowIndex, 0) = ((Me.Language("AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString)).ToString.Replace("#", (Me.m_objAlarmSettingParameters.Num + 1).ToString))
                                    .Cell(m_intCurrentRowIndex, 1) = Me.WeightToView(Me.m_listStructAlarmSetting(i).Value, True) 'Number
                                    ' In VB + binds tighter than &, so Num + 1 is added first.
                                    ' Type MinimumLivequarters with Num 2 gives the key
                                    ' AlarmSetParameters_MinimumLivequarters 3.
                                    .Cell(m_intCurrentRowIndex, 2) = "AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString & " " & Me.m_objAlarmSettingParameters.Num + 1
                                    .Cell(m_intCurrentRowIndex, 3) = m_intCurrentRowIndex 'row number
                                Case EnumAlarmSettingTableVer3.AlarmSetParameters_MinimumSlaughter
                                    dg_table.AddRow()
                                    .Cell(m_intCurrentRowIndex, 0) = Me.Language("AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString) & " " & Me.m_objAlarmSettingParameters.Num + 1
                                    .Cell(m_intCurrentRowIndex, 1) = String.Format(CStr(Me.m_listStructAlarmSetting(i).Value), "0") 'Number
                                    .Cell(m_intCurrentRowIndex, 2) = "AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString & " " & Me.m_objAlarmSettingParameters.Num + 1
                                    .Cell(m_intCurrentRowIndex, 3) = m_intCurrentRowIndex 'row number
                                Case EnumAlarmSettingTableVer3.AlarmSetParameters_CleaningPressureHighThresh, EnumAlarmSettingTableVer3.AlarmSetParameters_CleaningPressure
                                    dg_table.AddRow()
                                    Dim PressUnits As String = " (BAR)"
                                    ' The unit suffix follows length_unit: PSI when it is
                                    ' LengthUnits.PSI, BAR otherwise.
                                    If length_unit = LengthUnits.PSI Then PressUnits = " (PSI)"
                                    .Cell(m_intCurrentRowIndex, 0) = Me.Language("AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString) & PressUnits
                                    .Cell(m_intCurrentRowIndex, 1) = Me.PsiToView(Me.m_listStructAlarmSetting(i).Value) 'Number
                                    .Cell(m_intCurrentRowIndex, 2) = "AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString
                                    ' The row is recorded for two-decimal display. UpdateStruct
                                    ' converts the edited text back with PsiToTransmit.
                                    Me.LongDecimal_rows.Insert(Utilities.increase(m_intCurrentLongDecimalRowIndex), m_intCurrentRowIndex)
                                    .Cell(m_intCurrentRowIndex, 3) = m_intCurrentRowIndex 'row number

                                ' These types add no row here, so they must also fall in the
                                ' ranges the numbering step skips.
                                Case EnumAlarmSettingTableVer3.AlarmSetParameters_TimerSystemOverwrite1Enable To _
                                     EnumAlarmSettingTableVer3.AlarmSetParameters_FerminatorCleaningPressure, EnumAlarmSettingTableVer3.AlarmSetParameters_FerminatorHighPressThresh,
                                     EnumAlarmSettingTableVer3.AlarmSetParameters_VentilationOverrideTime
                                    'do nothing
                                Case Else
                                    dg_table.AddRow()
                                    .Cell(m_intCurrentRowIndex, 0) = Me.Language("AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString)
                                    .Cell(m_intCurrentRowIndex, 1) = String.Format(CStr(Me.m_listStructAlarmSetting(i).Value), "0") 'Number
                                    .Cell(m_intCurrentRowIndex, 2) = "AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString
                                    .Cell(m_intCurrentRowIndex, 3) = m_intCurrentRowIndex 'row number
                            End Select
                        Case 1  'header
                            Select Case Me.m_listStructAlarmSetting(i).Type
                                ' These three headers are hidden on pig controllers and add no
                                ' row.
                                Case EnumAlarmSettingTableVer3.AlarmSetParameters_Cooling,
                                     EnumAlarmSettingTableVer3.AlarmSetParameters_Bedding,
                                     EnumAlarmSettingTableVer3.AlarmSetParameters_Timers
                                    'do nothing
                                Case Else
                                    dg_table.AddRow()
                                    ' The row is recorded for header styling. It gets no row
                                    ' number cell, and UpdateStruct never reads Title 1.
                                    Me.header_rows_list.Insert(Utilities.increase(Me.m_intRowIndexForHeader), m_intCurrentRowIndex)
                                    .Cell(m_intCurrentRowIndex, 0) = Me.Language("AlarmSetParametersHeader_" & Me.m_objAlarmSettingParameters.Type.ToString)
                                    .Cell(m_intCurrentRowIndex, 1) = "" 'empty value
                            End Select
                        Case 2 'Combo
                            Select Case Me.m_objAlarmSettingParameters.Type
                                Case EnumAlarmSettingTableVer3.AlarmSetParameters_BeddingPeriodicUnderfloorHeating
                                    dg_table.AddRow()
                                    .Cell(m_intCurrentRowIndex, 0) = Me.Language("AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString)
                                    ' The stored number is cast to WeekDays and the member's name
                                    ' forms the key. PrepareGridForDisplay builds the list items
                                    ' with the same key form.
                                    .Cell(m_intCurrentRowIndex, 1) = Me.Language("WeekDays_" & CType(Me.m_objAlarmSettingParameters.Value, WeekDays).ToString) 'Number
                                    .Cell(m_intCurrentRowIndex, 2) = "AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString
                                    .Cell(m_intCurrentRowIndex, 3) = m_intCurrentRowIndex 'row number
                                    ' Registers the row as a choice cell under the name WeekDays,
                                    ' which PrepareGridForDisplay checks, with 7 as the count
                                    ' argument.
                                    Utilities.define_grid_cell_combo(m_intCurrentRowIndex, 7, "WeekDays", Me.combo_rows, Nothing, Nothing)
                                Case EnumAlarmSettingTableVer3.AlarmSetParameters_ControlFeederAfterOvertime
                                    dg_table.AddRow()
                                    .Cell(m_intCurrentRowIndex, 0) = Me.Language("AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString)
                                    ' The Single value is joined to the prefix as text, so a Value
                                    ' of 1 gives AlarmSetting_FeederOffDuringOvertime_Combo1.
                                    .Cell(m_intCurrentRowIndex, 1) = Me.Language("AlarmSetting_FeederOffDuringOvertime_Combo" & Me.m_objAlarmSettingParameters.Value) 'Number
                                    .Cell(m_intCurrentRowIndex, 2) = "AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString
                                    .Cell(m_intCurrentRowIndex, 3) = m_intCurrentRowIndex 'row number
                                    Utilities.define_grid_cell_combo(m_intCurrentRowIndex, 2, "AlarmSetting_FeederOffDuringOvertime_Combo", Me.combo_rows, Nothing, Nothing)
                                Case Else
                                    ' Other choice types are dropped: Continue For also skips the
                                    ' numbering step, so no row is added or counted.
                                    Continue For
                            End Select
                        Case 3 'Temps By time ? remove From table
                            Select Case Me.m_listStructAlarmSetting(i).Type
                                ' These time types get no row on pig controllers.
                                Case EnumAlarmSettingTableVer3.AlarmSetParameters_ControlAirHeaterRunTime, EnumAlarmSettingTableVer3.AlarmSetParameters_ManualPhaseLength,
                                     EnumAlarmSettingTableVer3.AlarmSetParameters_TimerOnTime, EnumAlarmSettingTableVer3.AlarmSetParameters_TimerOffTime
                                Case Else
                                    dg_table.AddRow()
                                    .Cell(m_intCurrentRowIndex, 0) = Me.Language("AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString)
                                    ' The stored number is shown as time text. UpdateStruct turns
                                    ' it back with FromTimeToNum.
                                    .Cell(m_intCurrentRowIndex, 1) = Utilities.FromNumToTime(Me.m_listStructAlarmSetting(i).Value) 'Number
                                    .Cell(m_intCurrentRowIndex, 2) = "AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString
                                    .Cell(m_intCurrentRowIndex, 3) = m_intCurrentRowIndex 'row number
                            End Select
                        Case 4 'Temp
                            dg_table.AddRow()
                            .Cell(m_intCurrentRowIndex, 0) = Me.Language("AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString)
                            ' TempToView gets False here, where the general layout passes True.
                            .Cell(m_intCurrentRowIndex, 1) = Me.TempToView(Me.m_listStructAlarmSetting(i).Value, False) 'Number
                            .Cell(m_intCurrentRowIndex, 2) = "AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString
                            ' Temperature rows are recorded for one-decimal display.
                            Me.Decimal_rows.Insert(Utilities.increase(m_intCurrentTempRowIndex), m_intCurrentRowIndex)
                            .Cell(m_intCurrentRowIndex, 3) = m_intCurrentRowIndex 'row number
                        Case 5 'Temp Diff
                            dg_table.AddRow()
                            .Cell(m_intCurrentRowIndex, 0) = Me.Language("AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString)
                            .Cell(m_intCurrentRowIndex, 1) = Me.DiffToView(Me.m_listStructAlarmSetting(i).Value) 'Number
                            .Cell(m_intCurrentRowIndex, 2) = "AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString
                            Me.Decimal_rows.Insert(Utilities.increase(m_intCurrentTempRowIndex), m_intCurrentRowIndex)
                            .Cell(m_intCurrentRowIndex, 3) = m_intCurrentRowIndex 'row number
                    End Select
                    ' Numbering happens only for types outside these ranges. Records inside them
                    ' stay out of m_listShownRecords.
                    Select Case Me.m_listStructAlarmSetting(i).Type
                        Case EnumAlarmSettingTableVer3.AlarmSetParameters_Cooling To EnumAlarmSettingTableVer3.AlarmSetParameters_FerminatorHighPressThresh,
                             EnumAlarmSettingTableVer3.AlarmSetParameters_VentilationOverrideTime To EnumAlarmSettingTableVer3.AlarmSetParameters_TimerOffTime
                            'do nothing
                        Case Else
                            ' The row must be stored in the copy and the copy written back, since
                            ' the list returns structures by value. CByte limits rows to 255: a
                            ' later row throws, the Catch logs it and m_intTableTotalRows is left
                            ' as it was.
                            Me.m_objAlarmSettingParameters.row = CByte(m_intCurrentRowIndex)
                            Me.m_listStructAlarmSetting(i) = Me.m_objAlarmSettingParameters
                            ' The record's list index lets UpdateStruct know this record has a row
                            ' from this conversion.
                            Me.m_listShownRecords.Add(i)
                            m_intCurrentRowIndex = m_intCurrentRowIndex + 1
                    End Select

                Next
            End With
            ' The total row count equals the number of rows that received a row number.
            Me.m_intTableTotalRows = m_intCurrentRowIndex
            Me.UpdateHelpArray(dg_table)
        Catch ex As Exception
            ' The error is logged under the dispatching method's name and not rethrown, so the
            ' grid may be left partly filled.
            Utilities.WriteErrorToFile("AlarmSettingTableVer3", "ConvertDataFromStructureToDataTable", Me.m_intControllerID, 0, ex.ToString, 0, False, "", False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the grid for every controller that is not a pig type. Every header is shown, and
    ''' every displayed record that reaches the end of the loop gets a row number.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableAll(ByRef dg_table As datagridTable)
        Dim m_intCurrentRowIndex As Integer = 0
        Dim m_intCurrentTempRowIndex As Integer = 0
        Dim m_intCurrentLongDecimalRowIndex As Integer = 0
        Try
            With dg_table
                'Add headers and items to datatable
                For i As Short = 0 To Me.m_listStructAlarmSetting.Count - 1
                    Me.m_objAlarmSettingParameters = Me.m_listStructAlarmSetting(i)
                    If Me.m_listStructAlarmSetting(i).IsDisplay <> 1 Then Continue For
                    Select Case Me.m_objAlarmSettingParameters.Title
                        Case 0  'not header and not enum
                            Select Case Me.m_listStructAlarmSetting(i).Type
                                Case EnumAlarmSettingTableVer3.AlarmSetParameters_MinimumLivequarters
                                    dg_table.AddRow()
                                    ' A # in the language text becomes the one-based number. The
                                    ' key below gets Num + 1 added before it is joined, so Num 0
                                    ' gives 1.
                                    .Cell(m_intCurrentRowIndex, 0) = ((Me.Language("AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString)).ToString.Replace("#", (Me.m_objAlarmSettingParameters.Num + 1).ToString))
                                    .Cell(m_intCurrentRowIndex, 1) = Me.WeightToView(Me.m_listStructAlarmSetting(i).Value, True) 'Number
                                    .Cell(m_intCurrentRowIndex, 2) = "AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString & " " & Me.m_objAlarmSettingParameters.Num + 1
                                    .Cell(m_intCurrentRowIndex, 3) = m_intCurrentRowIndex 'row number
                                Case EnumAlarmSettingTableVer3.AlarmSetParameters_BunkFermentingTemp,
                                     EnumAlarmSettingTableVer3.AlarmSetParameters_BunkFermentingMaxTemp,
                                     EnumAlarmSettingTableVer3.AlarmSetParameters_BunkFermentingMinTemp,
                                     EnumAlarmSettingTableVer3.AlarmSetParameters_FerminatorCleaningPressure,
                                     EnumAlarmSettingTableVer3.AlarmSetParameters_FerminatorHighPressThresh
                                    dg_table.AddRow()
                                    .Cell(m_intCurrentRowIndex, 0) = Me.Language("AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString)
                                    .Cell(m_intCurrentRowIndex, 1) = String.Format(CStr(Me.m_listStructAlarmSetting(i).Value), "0:0.0") 'Number
                                    .Cell(m_intCurrentRowIndex, 2) = "AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString
                                    ' Bunk fermenting and ferminator rows are recorded for
                                    ' one-decimal display.
                                    Me.Decimal_rows.Insert(Utilities.increase(m_intCurrentTempRowIndex), m_intCurrentRowIndex)
                                    .Cell(m_intCurrentRowIndex, 3) = m_intCurrentRowIndex
                                Case EnumAlarmSettingTableVer3.AlarmSetParameters_MinimumSlaughter
                                    dg_table.AddRow()
                                    .Cell(m_intCurrentRowIndex, 0) = Me.Language("AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString) & " " & Me.m_objAlarmSettingParameters.Num + 1
                                    .Cell(m_intCurrentRowIndex, 1) = String.Format(CStr(Me.m_listStructAlarmSetting(i).Value), "0") 'Number
                                    .Cell(m_intCurrentRowIndex, 2) = "AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString & " " & Me.m_objAlarmSettingParameters.Num + 1
                                    .Cell(m_intCurrentRowIndex, 3) = m_intCurrentRowIndex 'row number
                                Case EnumAlarmSettingTableVer3.AlarmSetParameters_CleaningPressureHighThresh,
                                     EnumAlarmSettingTableVer3.AlarmSetParameters_CleaningPressure
                                    dg_table.AddRow()
                                    Dim PressUnits As String = " (BAR)"
                                    ' The unit suffix follows length_unit: PSI when it is
                                    ' LengthUnits.PSI, BAR otherwise.
                                    If length_unit = LengthUnits.PSI Then PressUnits = " (PSI)"
                                    .Cell(m_intCurrentRowIndex, 0) = Me.Language("AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString) & PressUnits
                                    .Cell(m_intCurrentRowIndex, 1) = Me.PsiToView(Me.m_listStructAlarmSetting(i).Value) 'Number
                                    .Cell(m_intCurrentRowIndex, 2) = "AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString
                                    ' The pressure row is recorded for two-decimal display and
                                    ' converted back with PsiToTransmit.
                                    Me.LongDecimal_rows.Insert(Utilities.increase(m_intCurrentLongDecimalRowIndex), m_intCurrentRowIndex)
                                    .Cell(m_intCurrentRowIndex, 3) = m_intCurrentRowIndex
                                Case Else
                                    dg_table.AddRow()
                                    .Cell(m_intCurrentRowIndex, 0) = Me.Language("AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString)
                                    .Cell(m_intCurrentRowIndex, 1) = String.Format(CStr(Me.m_listStructAlarmSetting(i).Value), "0") 'Number
                                    .Cell(m_intCurrentRowIndex, 2) = "AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString
                                    .Cell(m_intCurrentRowIndex, 3) = m_intCurrentRowIndex

                            End Select
                        Case 1 'header
                            dg_table.AddRow()
                            ' All headers are shown here and recorded for styling. UpdateStruct
                            ' skips Title 1, so their row number is never read.
                            Me.header_rows_list.Insert(Utilities.increase(Me.m_intRowIndexForHeader), m_intCurrentRowIndex)
                            .Cell(m_intCurrentRowIndex, 0) = Me.Language("AlarmSetParametersHeader_" & Me.m_objAlarmSettingParameters.Type.ToString)
                            .Cell(m_intCurrentRowIndex, 1) = "" 'empty value
                        Case 2 'Combo
                            Select Case Me.m_objAlarmSettingParameters.Type
                                Case EnumAlarmSettingTableVer3.AlarmSetParameters_BeddingPeriodicUnderfloorHeating
                                    dg_table.AddRow()
                                    .Cell(m_intCurrentRowIndex, 0) = Me.Language("AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString)
                                    .Cell(m_intCurrentRowIndex, 1) = Me.Language("WeekDays_" & CType(Me.m_objAlarmSettingParameters.Value, WeekDays).ToString) 'Number
                                    .Cell(m_intCurrentRowIndex, 2) = "AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString
                                    .Cell(m_intCurrentRowIndex, 3) = m_intCurrentRowIndex 'row number
                                    ' The same WeekDays choice as on pig controllers, registered
                                    ' with 7 as the count argument.
                                    Utilities.define_grid_cell_combo(m_intCurrentRowIndex, 7, "WeekDays", Me.combo_rows, Nothing, Nothing)
                                Case EnumAlarmSettingTableVer3.AlarmSetParameters_ControlFeederAfterOvertime
                                    dg_table.AddRow()
                                    .Cell(m_intCurrentRowIndex, 0) = Me.Language("AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString)
                                    .Cell(m_intCurrentRowIndex, 1) = Me.Language("AlarmSetting_FeederOffDuringOvertime_Combo" & Me.m_objAlarmSettingParameters.Value) 'Number
                                    .Cell(m_intCurrentRowIndex, 2) = "AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString
                                    .Cell(m_intCurrentRowIndex, 3) = m_intCurrentRowIndex 'row number
                                    ' The feeder choice item keys are
                                    ' AlarmSetting_FeederOffDuringOvertime_Combo followed by an
                                    ' index; a Value of 2 shows the text for Combo2.
                                    Utilities.define_grid_cell_combo(m_intCurrentRowIndex, 2, "AlarmSetting_FeederOffDuringOvertime_Combo", Me.combo_rows, Nothing, Nothing)
                                Case EnumAlarmSettingTableVer3.AlarmSetParameters_BedVentilationOverride,
                                     EnumAlarmSettingTableVer3.AlarmSetParameters_LongPeriodVentilationDailyAverage
                                    dg_table.AddRow()
                                    .Cell(m_intCurrentRowIndex, 0) = Me.Language("AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString)
                                    ' The yes/no text is keyed by the stored value: 0 gives
                                    ' PP_Yes_No0 and 1 gives PP_Yes_No1.
                                    .Cell(m_intCurrentRowIndex, 1) = Me.Language("PP_Yes_No" & Me.m_objAlarmSettingParameters.Value) 'Number
                                    .Cell(m_intCurrentRowIndex, 2) = "AlarmSetParameters_" & CStr(Me.m_objAlarmSettingParameters.Type)
                                    .Cell(m_intCurrentRowIndex, 3) = m_intCurrentRowIndex 'row number
                                    ' Registered under COMBO_NO_YES, which PrepareGridForDisplay
                                    ' maps to the PP_Yes_No keys.
                                    Utilities.define_grid_cell_combo(m_intCurrentRowIndex, 1, "COMBO_NO_YES", Me.combo_rows, Nothing, Nothing)
                                Case EnumAlarmSettingTableVer3.AlarmSetParameters_UnderFloorHeatingPerMin_Hour
                                    dg_table.AddRow()
                                    .Cell(m_intCurrentRowIndex, 0) = Me.Language("AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString)
                                    .Cell(m_intCurrentRowIndex, 1) = Me.Language("PP_PerMinOrHour" & Me.m_objAlarmSettingParameters.Value) 'Number
                                    .Cell(m_intCurrentRowIndex, 2) = "AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString
                                    .Cell(m_intCurrentRowIndex, 3) = m_intCurrentRowIndex 'row number
                                    ' Registered under PerMinOrHour, which PrepareGridForDisplay
                                    ' maps to the PP_PerMinOrHour keys.
                                    Utilities.define_grid_cell_combo(m_intCurrentRowIndex, 1, "PerMinOrHour", Me.combo_rows, Nothing, Nothing)
                                Case Else
                                    ' Other choice types are dropped, and Continue For also skips
                                    ' the numbering step below.
                                    Continue For
                            End Select

                        Case 3 'Temps By time
                            ' Every time record is shown here, unlike on pig controllers.
                            dg_table.AddRow()
                            .Cell(m_intCurrentRowIndex, 0) = Me.Language("AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString)
                            .Cell(m_intCurrentRowIndex, 1) = Utilities.FromNumToTime(Me.m_listStructAlarmSetting(i).Value) 'Number
                            .Cell(m_intCurrentRowIndex, 2) = "AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString
                            .Cell(m_intCurrentRowIndex, 3) = m_intCurrentRowIndex 'row number
                        Case 4 'Temp
                            dg_table.AddRow()
                            .Cell(m_intCurrentRowIndex, 0) = Me.Language("AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString)
                            ' TempToView gets True here, where the pig layout passes False.
                            .Cell(m_intCurrentRowIndex, 1) = Me.TempToView(Me.m_listStructAlarmSetting(i).Value, True) 'Number
                            .Cell(m_intCurrentRowIndex, 2) = "AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString
                            Me.Decimal_rows.Insert(Utilities.increase(m_intCurrentTempRowIndex), m_intCurrentRowIndex)
                            .Cell(m_intCurrentRowIndex, 3) = m_intCurrentRowIndex 'row number
                        Case 5 'Temp Diff
                            dg_table.AddRow()
                            .Cell(m_intCurrentRowIndex, 0) = Me.Language("AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString)
                            .Cell(m_intCurrentRowIndex, 1) = Me.DiffToView(Me.m_listStructAlarmSetting(i).Value) 'Number
                            .Cell(m_intCurrentRowIndex, 2) = "AlarmSetParameters_" & Me.m_objAlarmSettingParameters.Type.ToString
                            Me.Decimal_rows.Insert(Utilities.increase(m_intCurrentTempRowIndex), m_intCurrentRowIndex)
                            .Cell(m_intCurrentRowIndex, 3) = m_intCurrentRowIndex 'row number
                    End Select
                    ' Unlike the pig layout, every displayed entry that gets here advances the row
                    ' index, whatever its Title (a choice of an unlisted type was skipped above).
                    ' Each branch that is reached must add exactly one row, or row numbers and grid
                    ' rows drift apart.
                    Me.m_objAlarmSettingParameters.row = CByte(m_intCurrentRowIndex)
                    ' The copy carrying the new row is written back by index, so the list keeps
                    ' it.
                    Me.m_listStructAlarmSetting(i) = Me.m_objAlarmSettingParameters
                    Me.m_listShownRecords.Add(i)
                    m_intCurrentRowIndex = m_intCurrentRowIndex + 1
                Next
            End With
            ' The total row count equals the number of rows that received a row number.
            Me.m_intTableTotalRows = m_intCurrentRowIndex
            Me.UpdateHelpArray(dg_table)
        Catch ex As Exception
            Utilities.WriteErrorToFile("AlarmSettingTableVer3", "ConvertDataFromStructureToDataTable", Me.m_intControllerID, 0, ex.ToString, 0, False, "", False)
        End Try
    End Sub
#End Region
#Region "Update Struct"
    ''' <summary>
    ''' Compares one element with Utilities.SearchedValue, choosing the comparison by the short name
    ''' of the element's runtime type. Strings compare ignoring case, so "ABC" matches "abc".
    ''' combo_def items match on grid_row. Anything else uses a late-bound =.
    ''' </summary>
    Private Function FindValueIndexInArray(ByVal s) As Boolean
        Select Case s.GetType.Name
            Case "String"
                If s.ToLower = Utilities.SearchedValue.ToLower Then
                    Return True
                End If
            Case "combo_def"
                Dim ss As DalnoMex.combo_def = s
                If ss.grid_row = Utilities.SearchedValue Then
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
    ''' Takes the rows whose Column3 equals param_name and picks the match at param_index, counting
    ''' from zero. The value comes from position 1 and the row number, returned through
    ''' param_row_number, from position 3, the positions the conversions write. With fewer than
    ''' param_index + 1 matches the array index throws.
    ''' </summary>
    Private Function GetValueFromGridByName(ByVal dg_table As datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0, Optional ByRef param_row_number As Integer = Nothing)
        Dim res = dg_table.GetDataTable.Select("Column3='" & param_name & "'")
        Dim aa = res(param_index)(1)
        param_row_number = res(param_index)(3)
        Return aa
    End Function
    ''' <summary>
    ''' Uses the same Column3 filter but returns only the row number at position 3 of the chosen
    ''' match.
    ''' </summary>
    Private Function GetRowNumFromGridByName(ByVal dg_table As datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0)
        Dim res = dg_table.GetDataTable.Select("Column3='" & param_name & "'")
        Return res(param_index)(3)
    End Function
    ''' <summary>
    ''' Values are read back through each entry's stored row, so the grid must come from the last
    ''' conversion of this same list. Headers (Title 1), entries given no row and entries with
    ''' IsDisplay other than 1 keep their received values.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Any exception ends the loop in the Catch below.
        Try
            ' Every record is assigned back at the end of the loop, so records that are not read
            ' back are stored unchanged.
            For j As Short = 0 To Me.m_listStructAlarmSetting.Count - 1
                Me.m_objAlarmSettingParameters = Me.m_listStructAlarmSetting(j)
                ' Both tests are needed. On pig controllers some displayed records are skipped by
                ' type and have no row from the last conversion, and their row field may still
                ' hold 0 or an old number.
                If Me.m_listStructAlarmSetting(j).IsDisplay = 1 AndAlso Me.m_listShownRecords.Contains(j) Then
                    Select Case Me.m_objAlarmSettingParameters.Title

                        Case 0  'not header and not enum
                            Select Case Me.m_listStructAlarmSetting(j).Type
                                Case EnumAlarmSettingTableVer3.AlarmSetParameters_MinimumLivequarters
                                    ' The weight text is converted by WeightToTransmit, the
                                    ' counterpart of the WeightToView used when the row was built.
                                    Me.m_objAlarmSettingParameters.Value = Me.WeightToTransmit(dg_table.Cell(CInt(Me.m_objAlarmSettingParameters.row), 1))
                                Case EnumAlarmSettingTableVer3.AlarmSetParameters_CleaningPressureHighThresh, EnumAlarmSettingTableVer3.AlarmSetParameters_CleaningPressure
                                    Me.m_objAlarmSettingParameters.Value = Me.PsiToTransmit(dg_table.Cell(CInt(Me.m_objAlarmSettingParameters.row), 1))
                                Case Else
                                    ' Plain values take the cell's content through VB's implicit
                                    ' conversion to Single.
                                    Me.m_objAlarmSettingParameters.Value = dg_table.Cell(CInt(Me.m_objAlarmSettingParameters.row), 1)
                            End Select

                        Case 2 'Combo
                            ' Choice values are read from the display grid rather than the data
                            ' table.
                            Me.m_objAlarmSettingParameters.Value = dg_display.Item(CInt(Me.m_objAlarmSettingParameters.row), 1)

                        Case 3 'Temps By time
                            ' The time text goes back to a number through FromTimeToNum, the
                            ' counterpart of FromNumToTime.
                            Me.m_objAlarmSettingParameters.Value = Utilities.FromTimeToNum(dg_table.Cell(CInt(Me.m_objAlarmSettingParameters.row), 1))
                        Case 4 'Temp
                            ' TempToTransmit is the counterpart of the TempToView used when the
                            ' row was built.
                            Me.m_objAlarmSettingParameters.Value = Me.TempToTransmit(dg_table.Cell(CInt(Me.m_objAlarmSettingParameters.row), 1))
                        Case 5
                            ' DiffToTransmit is the counterpart of the DiffToView used for Title 5
                            ' rows.
                            Me.m_objAlarmSettingParameters.Value = Me.DiffToTransmit(dg_table.Cell(CInt(Me.m_objAlarmSettingParameters.row), 1))
                    End Select
                End If
                Me.m_listStructAlarmSetting(j) = Me.m_objAlarmSettingParameters
            Next
        Catch ex As Exception
            ' AbortTransmit is set on any failure. Records already updated earlier in the loop
            ' keep their new values.
            AbortTransmit = True
            Utilities.WriteErrorToFile("AlarmSettingTableVer3", "UpdateStruct", Me.m_intControllerID, 0, ex.ToString, 0, False, "", False)
        End Try
    End Sub




#End Region
End Class
