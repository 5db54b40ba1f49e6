' Holds the controller's variable-length alarm-setting table as a list of fixed-size records and
' moves it between the raw buffer, the editable grid and back. The TableSize setter derives the
' record count from the total data size, and CopyDataForReceive decodes that many records from
' conv_buf. ConvertDataFromStructureToDataTableLayers turns each displayable record into a
' labelled grid row, choosing a format from its Title and Type and noting which rows need header
' styling, combo lists or decimal formats. PrepareGridForDisplay applies those notes, so it must
' run after the conversion. UpdateStruct reads edited values back through each record's stored row
' number, and CopyDataForTransmit writes every record, shown or not, into the buffer in the same
' field order as receive.
Imports Ralsator.ClsSingleChartSetting
Imports DalnoMex
Imports DevicesGroupsManager
Imports ControllerConfiguration
Imports PceClass
Imports System.ComponentModel

Partial Public Class AlarmSettingTableVer7Layers
    Inherits cPlatinumProTable


    ''' <summary>
    ''' Every record decoded from the controller, in buffer order, hidden ones included; a record's
    ''' index here is what m_listShownRecords holds and is the order in which CopyDataForTransmit
    ''' writes.
    ''' </summary>
    Protected m_listStructAlarmSetting As New List(Of AlarmSetting_Struct)
    Private m_objSysAlarmSetting As Ralsator.Sys_Alarm_Setting
    Private m_objAlarmSettingParameters As AlarmSetting_Struct

    Private header_rows() As Byte
    ''' <summary>
    ''' This list, and combo_rows, Decimal_rows and LongDecimal_rows below, are filled by the
    ''' conversion and read by PrepareGridForDisplay, so the conversion has to run before the grid
    ''' is prepared.
    ''' </summary>
    Private header_rows_list As New List(Of Integer)
    Private combo_rows As New List(Of Object)
    Private Decimal_rows As New List(Of Object)
    Private LongDecimal_rows As New List(Of Object)
    Private m_intRowIndexForCombo As Integer = 0
    Private m_intRowIndexForHeader As Integer = 0
    Private m_intRowIndexForDecimal As Integer = 0

    Private m_listIntTypesCount As New List(Of EnumAlarmSettingTableVer7_Layers)

    ''' <summary>
    ''' Number of records to decode; set only by the TableSize setter and used as the loop bound in
    ''' CopyDataForReceive, so while it stays 0 a receive decodes nothing.
    ''' </summary>
    Private m_intMaxAlarmsParameter As Integer
    Private Local_Total_Row As Integer
    ' The records given a grid row by the last conversion; UpdateStruct reads back only these.
    Private m_listShownRecords As New List(Of Integer)

    ''' <summary>
    ''' Turns on reading the table size from the controller, which is the flag that lets the
    ''' TableSize setter derive the record count; the column header row is hidden and sending is
    ''' enabled.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.m_intTableCommandID = 59
        Me._ShowColumnsHeader = False
        Me.enable_send_to = True
        Me.m_boolReadTableSizeFromController = True
    End Sub

#Region " Table size "
    Public Overrides Property TableSize() As Integer
        Get
            Return MyBase.TableSize
        End Get

        Set(ByVal value As Integer)
            'If this function is invoked it is called with the total table size. Because this is a variable length table we can use this
            'to find how many element we have:

            m_intTotalTableDataSize = value
            'MaxValuesParameter = Number of parameters on controller (). Ex - Temperature Alarms - 8, Voltage Alarms - 21, etc.
            If m_boolReadTableSizeFromController And m_intRecordSize > 0 Then
                ' Example: a total of 240 with a record size of 12 gives 20 records. The /
                ' operator divides as floating point and the assignment to Integer rounds, so a
                ' total that is not a multiple, such as 250 / 12 ≈ 20.83, becomes 21. With a
                ' record size of 0 the previous count is kept.
                m_intMaxAlarmsParameter = m_intTotalTableDataSize / m_intRecordSize
            End If
        End Set
    End Property



#End Region

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As [Object], Optional ByVal RelatedObjects As List(Of [Object]) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The record size is set here and TableSize only derives a count when it is above zero, so
        ' InitializeTable has to run before the table size arrives.
        Me.m_objAlarmSettingParameters = New AlarmSetting_Struct()
        ' The subtracted byte matches the Byte-sized row field, which neither copy method
        ' converts; only Type, Num, Value, Title and IsDisplay travel in the buffer.
        Me.m_intRecordSize = Utilities.sizeof(Me.m_objAlarmSettingParameters) - 1 ' 'sends type and num CBYTE
    End Sub

#Region "Copy data"
    ''' <summary>
    ''' Decodes the fields in the order Type, Num, Value, Title, IsDisplay; CopyDataForTransmit uses
    ''' the same order and the same starting index, so a received table can be sent back unchanged.
    ''' </summary>
    Protected Overloads Overrides Sub CopyDataForReceive()
        ' Both copy methods start at buffer index 1; the two must stay in agreement.
        Dim indx As Integer = 1
        ' The list is rebuilt on each receive, so row numbers from an earlier conversion are gone
        ' and the grid has to be converted again.
        m_listStructAlarmSetting.Clear()
        Try
            For i As Integer = 0 To m_intMaxAlarmsParameter - 1
                ' Each record starts from default field values, with row at 0 until the conversion
                ' assigns one.
                m_objAlarmSettingParameters = New AlarmSetting_Struct()
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Type, DataDirection.IN_Renamed, indx)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Num, DataDirection.IN_Renamed, indx)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Value, DataDirection.IN_Renamed, indx)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Title, DataDirection.IN_Renamed, indx)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.IsDisplay, DataDirection.IN_Renamed, indx)
                ' Every record is kept, including hidden ones, so transmit writes the full table.
                ' Only records with IsDisplay = 1 are shown in the grid.
                m_listStructAlarmSetting.Add(m_objAlarmSettingParameters)
            Next
            indx = 68
        Catch ex As Exception
            ' On a decoding error the records already read stay in the list and the rest are
            ' dropped; the error is only logged.
            WriteErrorToFile("NewAlaramSetting", "CopyDataForReceive", CByte(m_intControllerID), 0, ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Writes every record in the list, including those with IsDisplay other than 1 and those
    ''' UpdateStruct did not touch, so the controller gets the full table back in the order it was
    ''' received.
    ''' </summary>
    Protected Overloads Overrides Sub CopyDataForTransmit()
        Dim indx As Integer = 1
        Try
            'Copy all the structure members into buffer for transmission to controller
            For i As Integer = 0 To m_listStructAlarmSetting.Count - 1
                m_objAlarmSettingParameters = CType(m_listStructAlarmSetting(i), AlarmSetting_Struct)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Type, DataDirection.OUT_Renamed, indx)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Num, DataDirection.OUT_Renamed, indx)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Value, DataDirection.OUT_Renamed, indx)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Title, DataDirection.OUT_Renamed, indx)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.IsDisplay, DataDirection.OUT_Renamed, indx)
            Next
        Catch ex As Exception
        End Try
    End Sub

#End Region
    ''' <summary>
    ''' Applies the styling noted during conversion: column 0 holds read-only labels and column 1
    ''' the values; combo rows get a combo cell whose list is filled from language keys, header rows
    ''' are marked, and decimal rows get a one- or two-place format.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        Dim c As DalnoMex.combo_def
        For remember = 0 To Me.combo_rows.Count - 1
            c = Me.combo_rows.Item(remember)
            ' All combo cells are created before any list is filled; the second loop writes the
            ' lists into these cells.
            dg_display.CellPresentation(c.grid_row, 1) = New DataGridViewComboBoxCell()
        Next

        For remember = 0 To Me.combo_rows.Count - 1
            c = Me.combo_rows.Item(remember)
            ' Fills entries 0 through nof_combo_rows inclusive, so a value of 1 gives two entries.
            ' The keys match those the conversion used for the cell text, e.g. Value 1 of a
            ' COMBO_NO_YES row shows Language("PP_Yes_No1"), the same text as entry 1.
            For i = 0 To c.nof_combo_rows
                If c.name = "WeekDays" Then
                    ' Week-day entries are keyed by the WeekDays enum name for each index, the
                    ' same way the conversion builds the key from Value.
                    dg_display.ComboCellList(c.grid_row, 1) = Language(c.name & "_" & CType(i, WeekDays).ToString)
                ElseIf c.name = "COMBO_NO_YES" Then
                    dg_display.ComboCellList(c.grid_row, 1) = Language("PP_Yes_No" & i)
                ElseIf c.name = "Related" Then
                    dg_display.ComboCellList(c.grid_row, 1) = Language("PP_Related" & i)
                ElseIf c.name = "PerMinOrHour" Then
                    dg_display.ComboCellList(c.grid_row, 1) = Language("PP_PerMinOrHour" & i)
                Else
                    ' Any other combo name is used directly as the key prefix, followed by the
                    ' index.
                    dg_display.ComboCellList(c.grid_row, 1) = Language(c.name & i)
                End If
            Next
        Next
        For z1 = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list(z1), 0)
        Next
        For z1 = 0 To Decimal_rows.Count - 1
            ' One decimal place, e.g. 12.34 shows as 12.3; the two-place format below shows it as
            ' 12.34.
            dg_display.CellFormat(Decimal_rows(z1), 1) = "{0:0.0}"
        Next

        For z1 = 0 To LongDecimal_rows.Count - 1
            dg_display.CellFormat(LongDecimal_rows(z1), 1) = "{0:0.00}"
        Next
        Return True
    End Function
    ''' <summary>
    ''' Five columns are kept in the data table while only label and value are shown; the conversion
    ''' puts the key text in column 2 and the grid row number in column 3.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' All conversion work is done by the layered method below.
        ConvertDataFromStructureToDataTableLayers(dg_table)

    End Sub
    ''' <summary>
    ''' Variable i is the next grid row and advances only when a row was actually added and
    ''' recorded, so grid rows stay dense while records are skipped; j and k are the counters passed
    ''' to increase for the two decimal-format lists.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableLayers(ByRef dg_table As datagridTable)
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim k As Integer = 0
        ' Cleared on every conversion so UpdateStruct never reads through a row number from an
        ' earlier layout.
        m_listShownRecords.Clear()

        Try
            With dg_table
                For iStructCtr As Int16 = 0 To m_listStructAlarmSetting.Count - 1
                    m_objAlarmSettingParameters = m_listStructAlarmSetting(iStructCtr)
                    If m_listStructAlarmSetting(iStructCtr).IsDisplay = 1 Then
                        Dim intRowsBefore As Integer = dg_table.GetDataTable.Rows.Count
                        ' Title picks the presentation: 0 plain values with per-Type handling, 1
                        ' section headers, 2 combos, and 3, 4 and 5 values shown through
                        ' FromNumToTime, TempToView and DiffToView. Apart from headers, each
                        ' writes the label in column 0, value in column 1, key in column 2 and its
                        ' row in column 3.
                        Select Case m_objAlarmSettingParameters.Title

                            Case 0  '                   0 - regular ,     1 - header
                                Select Case m_listStructAlarmSetting(iStructCtr).Type
                                    Case EnumAlarmSettingTableVer7_Layers.HLS_Temp_Alarm
                                        dg_table.AddRow()
                                        ' The label's "#" becomes the one-based instance number,
                                        ' so Num 0 shows as 1.
                                        dg_table(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString).ToString.Replace("#", (m_objAlarmSettingParameters.Num + 1).ToString)
                                        .Item(i, 1) = WeightToView(Me.m_listStructAlarmSetting(iStructCtr).Value, True)
                                        ' Adding Num + 1 keeps records of the same Type apart; &
                                        ' binds looser than +, so Type X with Num 2 gives
                                        ' "AlarmSetParameters_X 3".
                                        .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString & " " & m_objAlarmSettingParameters.Num + 1
                                        .Item(i, 3) = i



                                    Case EnumAlarmSettingTableVer7_Layers.HLS_TempSensorAlarm
                                        dg_table.AddRow()
                                        dg_table(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(i, 1) = WeightToView(Me.m_listStructAlarmSetting(iStructCtr).Value, True)
                                        ' No number in this key, so several records of this Type
                                        ' share it; GetValueFromGridByName tells them apart by
                                        ' param_index.
                                        .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(i, 3) = i

                                    Case EnumAlarmSettingTableVer7_Layers.HLS_TempSensorAlarmWithNumberAtTheEnd
                                        dg_table.AddRow()
                                        dg_table(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString) & " " & (m_objAlarmSettingParameters.Num + 1)
                                        .Item(i, 1) = String.Format(m_listStructAlarmSetting(iStructCtr).Value, "0")
                                        .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString & " " & m_objAlarmSettingParameters.Num + 1
                                        .Item(i, 3) = i

                                    Case CType(29, EnumAlarmSettingTableVer7_Layers), CType(31, EnumAlarmSettingTableVer7_Layers), CType(32, EnumAlarmSettingTableVer7_Layers), CType(35, EnumAlarmSettingTableVer7_Layers), CType(40, EnumAlarmSettingTableVer7_Layers)

                                        dg_table.AddRow()
                                        dg_table(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(i, 1) = String.Format(m_listStructAlarmSetting(iStructCtr).Value, "0:0.0")
                                        .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        ' Recorded so PrepareGridForDisplay gives this row the
                                        ' one-decimal format.
                                        Decimal_rows.Insert(increase(j), i)
                                        .Item(i, 3) = i

                                    Case CType(57, EnumAlarmSettingTableVer7_Layers), CType(58, EnumAlarmSettingTableVer7_Layers)
                                        dg_table.AddRow()
                                        ' The label unit follows length_unit and PsiToView
                                        ' converts the stored value for display; UpdateStruct
                                        ' reverses it with PsiToTransmit.
                                        Dim unit As String = " (BAR)"
                                        If length_unit = LengthUnits.Psi Then unit = " (PSI)"
                                        dg_table(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString) & unit
                                        .Item(i, 1) = PsiToView(Me.m_listStructAlarmSetting(iStructCtr).Value)
                                        .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        ' Recorded so PrepareGridForDisplay gives this row the
                                        ' two-decimal format.
                                        LongDecimal_rows.Insert(increase(k), i)
                                        .Item(i, 3) = i
                                    Case CType(62, EnumAlarmSettingTableVer7_Layers), CType(63, EnumAlarmSettingTableVer7_Layers)
                                        ' On other controller types no row is added; the row-count
                                        ' check after this Select sees that, so the record gets no
                                        ' row number and UpdateStruct leaves its Value alone.
                                        If m_enumPlatinumType <> ControllerType.DALVIRIX_MVXL And m_enumPlatinumType <> ControllerType.DALVIRIX_MVXES_TA Then Exit Select
                                        dg_table.AddRow()
                                        dg_table(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(i, 1) = String.Format(m_listStructAlarmSetting(iStructCtr).Value, "0")
                                        .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(i, 3) = i
                                    Case Else

                                        dg_table.AddRow()
                                        dg_table(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(i, 1) = String.Format(m_listStructAlarmSetting(iStructCtr).Value, "0")
                                        .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(i, 3) = i

                                End Select

                            Case 1
                                Select Case m_objAlarmSettingParameters.Type
                                    Case EnumAlarmSettingTableVer7_Layers.Filter_Pump_Schedule
                                        If m_enumPlatinumType = ControllerType.DALVIRIX_MVXL Or m_enumPlatinumType = ControllerType.DALVIRIX_MVXES_TA Then
                                            dg_table.AddRow()
                                            ' Header rows get an empty value and no key or
                                            ' row-number cell; UpdateStruct has no Title 1 branch,
                                            ' so header records go back to the controller
                                            ' unchanged.
                                            header_rows_list.Insert(increase(Me.m_intRowIndexForHeader), i)
                                            dg_table(i, 0) = Language("AlarmSetParametersHeader_" & m_objAlarmSettingParameters.Type.ToString)
                                            dg_table(i, 1) = ""

                                        End If
                                    Case Else
                                        dg_table.AddRow()
                                        header_rows_list.Insert(increase(Me.m_intRowIndexForHeader), i)
                                        dg_table(i, 0) = Language("AlarmSetParametersHeader_" & m_objAlarmSettingParameters.Type.ToString)
                                        dg_table(i, 1) = ""
                                End Select

                            Case 2
                                Select Case m_objAlarmSettingParameters.Type
                                    Case EnumAlarmSettingTableVer7_Layers.HLS_HLS1_Status_Schedule
                                        dg_table.AddRow()
                                        dg_table(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        ' The cell shows translated text for the stored Value;
                                        ' define_grid_cell_combo notes the row in combo_rows so
                                        ' PrepareGridForDisplay turns it into a combo.
                                        dg_table(i, 1) = Language("PP_PerMinOrHour" & m_objAlarmSettingParameters.Value)
                                        .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(i, 3) = i
                                        define_grid_cell_combo(i, 1, "PerMinOrHour", Me.combo_rows)

                                    Case CType(10, EnumAlarmSettingTableVer7_Layers)
                                        dg_table.AddRow()
                                        dg_table(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        ' Value is cast to WeekDays to build the key, matching the
                                        ' keys of the WeekDays combo list.
                                        dg_table(i, 1) = Language("WeekDays_" & CType(m_objAlarmSettingParameters.Value, WeekDays).ToString)
                                        .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(i, 3) = i
                                        define_grid_cell_combo(i, 7, "WeekDays", Me.combo_rows)
                                    Case CType(14, EnumAlarmSettingTableVer7_Layers), CType(17, EnumAlarmSettingTableVer7_Layers)
                                        dg_table.AddRow()
                                        dg_table(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        dg_table(i, 1) = Language("PP_Related" & m_objAlarmSettingParameters.Value)
                                        .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(i, 3) = i
                                        define_grid_cell_combo(i, 2, "Related", Me.combo_rows)
                                    Case CType(27, EnumAlarmSettingTableVer7_Layers), CType(39, EnumAlarmSettingTableVer7_Layers), CType(67, EnumAlarmSettingTableVer7_Layers)
                                        dg_table.AddRow()
                                        dg_table(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        dg_table(i, 1) = Language("PP_Yes_No" & m_objAlarmSettingParameters.Value)
                                        .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type

                                        .Item(i, 3) = i
                                        define_grid_cell_combo(i, 1, "COMBO_NO_YES", Me.combo_rows)
                                    Case Else
                                        ' A Title 2 record of any other Type is skipped before the
                                        ' row-count check and gets no grid row.
                                        Continue For
                                End Select
                            Case 3
                                Select Case m_objAlarmSettingParameters.Type
                                    Case EnumAlarmSettingTableVer7_Layers.Min_ON_Defrost_Timeout, EnumAlarmSettingTableVer7_Layers.Defrost_Timeout
                                        If m_enumPlatinumType = ControllerType.DALVIRIX_MVXL Or m_enumPlatinumType = ControllerType.DALVIRIX_MVXES_TA Then
                                            dg_table.AddRow()
                                            dg_table(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                            ' FromNumToTime renders the stored number;
                                            ' UpdateStruct reverses it with FromTimeToNum.
                                            .Item(i, 1) = FromNumToTime(Me.m_listStructAlarmSetting(iStructCtr).Value)
                                            .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                            .Item(i, 3) = i
                                        End If

                                    Case Else
                                        dg_table.AddRow()
                                        dg_table(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(i, 1) = FromNumToTime(Me.m_listStructAlarmSetting(iStructCtr).Value)
                                        .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(i, 3) = i

                                End Select
                            Case 4
                                dg_table.AddRow()
                                dg_table(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                ' TempToView gives the display value, which UpdateStruct reverses
                                ' with TempToTransmit; the row also takes the one-decimal format.
                                .Item(i, 1) = TempToView(Me.m_listStructAlarmSetting(iStructCtr).Value, True)
                                .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                Decimal_rows.Insert(increase(j), i)
                                .Item(i, 3) = i
                            Case 5
                                dg_table.AddRow()
                                dg_table(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                ' DiffToView gives the display value, reversed by DiffToTransmit
                                ' in UpdateStruct; one-decimal format as well.
                                .Item(i, 1) = DiffToView(Me.m_listStructAlarmSetting(iStructCtr).Value)
                                .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                Decimal_rows.Insert(increase(j), i)
                                .Item(i, 3) = i

                        End Select
                        ' A record that got no row above (as those left out on models other
                        ' than MVXL and MVXES_TA) takes no row index.
                        If dg_table.GetDataTable.Rows.Count = intRowsBefore Then Continue For
                        Select Case Me.m_listStructAlarmSetting(iStructCtr).Type
                            Case CType(59, EnumAlarmSettingTableVer7_Layers) To CType(63, EnumAlarmSettingTableVer7_Layers)
                                Select Case m_enumPlatinumType
                                    Case CType(1107, ControllerType), CType(1118, ControllerType)
                                        Continue For
                                End Select
                                m_objAlarmSettingParameters.row = i
                                m_listStructAlarmSetting.Item(iStructCtr) = m_objAlarmSettingParameters
                                m_listShownRecords.Add(iStructCtr)
                                i += 1

                            Case Else
                                ' The grid row is stored in the record and the copy written back,
                                ' since the list holds structures by value; the record index goes
                                ' into m_listShownRecords and i moves on to the next row.
                                m_objAlarmSettingParameters.row = i
                                m_listStructAlarmSetting.Item(iStructCtr) = m_objAlarmSettingParameters
                                m_listShownRecords.Add(iStructCtr)
                                i += 1

                        End Select

                    End If


                Next
            End With
            ' The final counter is the number of grid rows built.
            m_intTableTotalRows = i
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            ' An exception ends the conversion at the failing record; rows built before it remain
            ' and m_intTableTotalRows keeps its earlier value.
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", CByte(m_intControllerID), 0, ex.ToString)
        End Try

    End Sub
    ''' <summary>
    ''' Match test against SearchedValue: strings compare ignoring case, an object whose type is
    ''' named combo_def compares by its grid_row, and anything else uses late-bound equality.
    ''' </summary>
    Private Function FindValueIndexInArray(ByVal s As Object) As Boolean

        Select Case s.GetType.Name
            Case "String"
                If s.ToLower = SearchedValue.ToLower() Then
                    Return (True)

                End If
            Case "combo_def"
                Dim cd As DalnoMex.combo_def = s
                If cd.grid_row = SearchedValue Then
                    Return (True)
                End If
            Case Else
                If s = SearchedValue Then
                    Return (True)
                End If
        End Select

        Return (False)
    End Function

    Private Function GetValueFromGridByName(ByVal dg_table As datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0, Optional ByRef param_row_number As Integer = 0) As Object

        ' param_name goes into a filter on the column named Column3 with single quotes doubled, so
        ' a name containing a quote stays a valid literal. param_index picks among rows sharing
        ' that name; with no match the indexing throws. Returns column 1 and sets param_row_number
        ' from column 3.
        Dim dr As DataRow() = dg_table.GetDataTable.Select("Column3='" & Replace(param_name, "'", "''") & "'")
        Dim obj As Object = dr(param_index)(1)
        param_row_number = dr(param_index)(3)
        Return (obj)
    End Function
    Private Function GetRowNumFromGridByName(ByVal dg_table As datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0) As Object
        Dim dr As DataRow() = dg_table.GetDataTable.Select("Column3='" & Replace(param_name, "'", "''") & "'")
        ' Same lookup, returning only the row number from column 3.
        Dim obj As Object = dr(param_index)(3)
        Return (obj)
    End Function


    ''' <summary>
    ''' this function updates m_listStructAlarmSetting from the data in the display table
    ''' </summary>
    ''' <param name="dg_table"></param>
    ''' <remarks></remarks>

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        ' Reads each edited value back through the row stored during conversion, reversing the
        ' display conversion used for its Title and Type. Only records listed in
        ' m_listShownRecords are read, so hidden or skipped records keep their received Value.
        Try
            For iAllAlarmSettings As Int16 = 0 To m_listStructAlarmSetting.Count - 1
                m_objAlarmSettingParameters = m_listStructAlarmSetting.Item(iAllAlarmSettings)
                If m_listStructAlarmSetting(iAllAlarmSettings).IsDisplay = 1 AndAlso m_listShownRecords.Contains(iAllAlarmSettings) Then
                    Select Case m_objAlarmSettingParameters.Title
                        Case 0
                            Select Case m_listStructAlarmSetting(iAllAlarmSettings).Type
                                Case EnumAlarmSettingTableVer7_Layers.HLS_Temp_Alarm, EnumAlarmSettingTableVer7_Layers.HLS_TempSensorAlarm

                                    ' Both weight-formatted Types go back through
                                    ' WeightToTransmit, the reverse of the WeightToView used when
                                    ' the row was built.
                                    m_objAlarmSettingParameters.Value = WeightToTransmit(dg_table(m_objAlarmSettingParameters.row, 1))
                                Case CType(57, EnumAlarmSettingTableVer7_Layers), CType(58, EnumAlarmSettingTableVer7_Layers)

                                    m_objAlarmSettingParameters.Value = PsiToTransmit(dg_table(m_objAlarmSettingParameters.row, 1))
                                Case CType(62, EnumAlarmSettingTableVer7_Layers), CType(63, EnumAlarmSettingTableVer7_Layers)

                                    If m_enumPlatinumType <> ControllerType.DALVIRIX_MVXL And m_enumPlatinumType <> ControllerType.DALVIRIX_MVXES_TA Then
                                        Exit Select
                                    End If
                                    m_objAlarmSettingParameters.Value = dg_table(m_objAlarmSettingParameters.row, 1)

                                Case Else
                                    m_objAlarmSettingParameters.Value = dg_table(m_objAlarmSettingParameters.row, 1)


                            End Select
                        Case 2
                            ' Combo rows are read from the display grid rather than from dg_table.
                            m_objAlarmSettingParameters.Value = dg_display(m_objAlarmSettingParameters.row, 1)

                        Case 3
                            Select Case m_objAlarmSettingParameters.Type
                                Case EnumAlarmSettingTableVer7_Layers.Min_ON_Defrost_Timeout, EnumAlarmSettingTableVer7_Layers.Defrost_Timeout
                                    ' Same controller-type guard as in the conversion, so records
                                    ' that got no row there keep their Value here.
                                    If m_enumPlatinumType <> ControllerType.DALVIRIX_MVXL And m_enumPlatinumType <> ControllerType.DALVIRIX_MVXES_TA Then
                                        Exit Select
                                    End If
                                    m_objAlarmSettingParameters.Value = FromTimeToNum(dg_table(m_objAlarmSettingParameters.row, 1))
                                Case Else
                                    m_objAlarmSettingParameters.Value = FromTimeToNum(dg_table(m_objAlarmSettingParameters.row, 1))
                            End Select
                        Case 4
                            m_objAlarmSettingParameters.Value = TempToTransmit(dg_table(m_objAlarmSettingParameters.row, 1))
                        Case 5
                            m_objAlarmSettingParameters.Value = DiffToTransmit(dg_table(m_objAlarmSettingParameters.row, 1))
                    End Select


                End If
                ' Every record is written back, changed or not, because the loop works on a copy
                ' of the structure.
                m_listStructAlarmSetting.Item(iAllAlarmSettings) = m_objAlarmSettingParameters
            Next
        Catch ex As Exception
            ' Tells the caller to stop sending; records before the failing one have already been
            ' updated in the list.
            AbortTransmit = True
            WriteErrorToFile("NewAlaramSetting", "UpdateStruct", CByte(m_intControllerID), 0, ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' One controller record: Type, Num, Value, Title and IsDisplay are converted in that order,
    ''' Title chooses the grid presentation, IsDisplay = 1 makes the record eligible for the grid,
    ''' and row holds the grid row assigned by the conversion.
    ''' </summary>
    Public Structure AlarmSetting_Struct
        Public Type As EnumAlarmSettingTableVer7_Layers
        Public Num As Int32
        Public Value As Single
        Public Title As Int16
        Public IsDisplay As Int16
        ''' <summary>
        ''' Set only during conversion and never sent; as a Byte it cannot hold a row above 255.
        ''' </summary>
        Public row As Byte
    End Structure
    Private Structure combo_def
        Public grid_row As Integer
        Public nof_combo_rows As Integer
        Public type As String
        Public name As String
    End Structure

End Class
