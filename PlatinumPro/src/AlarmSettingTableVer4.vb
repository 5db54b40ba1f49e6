' Parses alarm-setting records from the controller buffer into a list of structures, lays out the
' displayed records as grid rows, and reads edited cells back into the same records before they
' are sent. InitializeTable sets the record size, and the TableSize setter then derives how many
' records CopyDataForReceive parses into m_listStructAlarmSetting.
' ConvertDataFromStructureToDataTable picks a layout by controller type, writes a label, value,
' name key and row number for each shown record, and fills the header, combo and decimal row lists
' that PrepareGridForDisplay applies. UpdateStruct uses each record's stored row and
' m_listShownRecords to read values back, and CopyDataForTransmit writes every record in the field
' order used for receiving.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class AlarmSettingTableVer4
    Inherits cPlatinumProTable
    ''' <summary>
    ''' One controller record. Type, Num, Value, Title and IsDisplay are converted to and from the
    ''' buffer in that order; row is never converted and only holds the grid row the record got in
    ''' the last layout.
    ''' </summary>
    Public Structure AlarmSetting_Struct
        Dim Type As EnumAlarmSettingTableVer4
        Dim Num As Integer
        Dim Value As Single
        ''' <summary>
        ''' Title chooses how the layout shows the value: 0 a number (with special handling for some
        ''' types), 1 a section header, 2 a combo choice, 3 a time, 4 a temperature, 5 a difference.
        ''' </summary>
        Dim Title As Short
        ''' <summary>
        ''' Only records whose IsDisplay equals 1 are laid out and read back; any other value keeps
        ''' the record off the grid, but it is still transmitted with its received value.
        ''' </summary>
        Dim IsDisplay As Short
        Dim row As Byte
    End Structure

    '-----------------------------
    '    Declarations
    '-----------------------------
    Protected m_listStructAlarmSetting As New List(Of AlarmSetting_Struct)
    Dim m_objSysAlarmSetting As Ralsator.Sys_Alarm_Setting
    ''' <summary>
    ''' Working copy of one record. The structure is a value type, so each method copies an entry
    ''' out, changes the copy and assigns it back to the list for the change to stay.
    ''' </summary>
    Private m_objAlarmSettingParameters As New AlarmSetting_Struct

    Dim header_rows() As Byte
    ''' <summary>
    ''' Grid rows that the layouts turn into section headers; PrepareGridForDisplay marks each one
    ''' with SetRowAsHeader.
    ''' </summary>
    Private header_rows_list As New List(Of Integer)
    ''' <summary>
    ''' Combo definitions added by define_grid_cell_combo during the layout; PrepareGridForDisplay
    ''' reads them as DalnoMex.combo_def to create and fill the combo cells.
    ''' </summary>
    Private combo_rows As New List(Of Object)

    ''' <summary>
    ''' Grid rows shown with one decimal: temperature and difference rows, and in the general layout
    ''' the Title 0 rows of types 28, 30, 31, 34 and 39.
    ''' </summary>
    Private Decimal_rows As New List(Of Object)
    ''' <summary>
    ''' Grid rows shown with two decimals, used for the pressure rows of types 55 and 56.
    ''' </summary>
    Private LongDecimal_rows As New List(Of Object)
    Private m_intRowIndexForCombo As Integer = 0
    Private m_intRowIndexForHeader As Integer = 0
    Private m_intRowIndexForDecimal As Integer = 0

    Private m_listIntTypesCount As New List(Of EnumAlarmSettingTableVer4)
    ''' <summary>
    ''' Number of records CopyDataForReceive parses. Only the TableSize setter assigns it, so until
    ''' a size arrives while the record size is positive it stays 0 and no record is read.
    ''' </summary>
    Private m_intMaxAlarmsParameter As Integer
    ' The records given a grid row by the last conversion; UpdateStruct reads back only these.
    Private m_listShownRecords As New List(Of Integer)


    Private Structure combo_def
        Dim grid_row As Integer
        Dim nof_combo_rows As Integer
        Dim type As String
        Dim name As String
    End Structure

    Private Local_Total_Row As Integer

    ''' <summary>
    ''' Sets the command ID, hides the column header, allows sending, and makes the table size come
    ''' from the controller, which is the condition the TableSize setter checks before deriving the
    ''' record count.
    ''' </summary>
    Sub New()
        m_intTableCommandID = 59
        _ShowColumnsHeader = False
        enable_send_to = True
        m_boolReadTableSizeFromController = True
    End Sub

    Public Overrides Property TableSize() As Integer
        Get
            Return MyBase.TableSize
        End Get
        Set(value As Integer)
            ' The total data size is stored here, while the getter returns the base class value.
            m_intTotalTableDataSize = value
            ' The record count is derived only when the size comes from the controller and
            ' InitializeTable has already set a positive record size, so InitializeTable must run
            ' before the size is assigned.
            If m_boolReadTableSizeFromController And m_intRecordSize > 0 Then
                ' The division is floating point and CInt rounds half to even: 100 bytes of
                ' 12-byte records gives 8.33, so 8 records; 102 gives 8.5, so 8; 114 gives 9.5, so
                ' 10.
                m_intMaxAlarmsParameter = CInt(m_intTotalTableDataSize / m_intRecordSize)
            End If
        End Set
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' A fresh default record, so the size measured next does not depend on any earlier
        ' contents.
        m_objAlarmSettingParameters = New AlarmSetting_Struct

        ' The record size is the structure's measured size less one; the TableSize setter divides
        ' the total data size by this value.
        m_intRecordSize = sizeof(m_objAlarmSettingParameters) - 1 'we need to subtract the msg type we just read from the message

    End Sub
    Protected Overrides Sub CopyDataForReceive()
        ' Parsing starts at index 1, so the byte at index 0 of conv_buf is never read as part of a
        ' record.
        Dim pointer As Integer = 1

        Try
            ' Reads exactly m_intMaxAlarmsParameter records back to back; with a count of 0 the
            ' loop does not run and the list is left as it was.
            For i As Integer = 0 To m_intMaxAlarmsParameter - 1
                m_objAlarmSettingParameters = New AlarmSetting_Struct
                ' The field order here must match CopyDataForTransmit, since both walk the same
                ' buffer layout with one shared pointer.
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Type, DataDirection.ReadDataFromController, pointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Num, DataDirection.ReadDataFromController, pointer)


                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Value, DataDirection.ReadDataFromController, pointer)

                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Title, DataDirection.ReadDataFromController, pointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.IsDisplay, DataDirection.ReadDataFromController, pointer)
                ' Every record is kept, hidden ones included, so CopyDataForTransmit writes each
                ' back in its own slot.
                m_listStructAlarmSetting.Add(m_objAlarmSettingParameters)
            Next

        Catch ex As Exception
        End Try

    End Sub

    Protected Overrides Sub CopyDataForTransmit()
        ' Writing starts at the same index 1 as reading, and each record is written with the same
        ' five fields in the same order; row is never written.
        Dim pointer As Integer = 1
        Try
            ' The number written is the list's count, not m_intMaxAlarmsParameter, so hidden
            ' records are sent as well.
            For i As Integer = 0 To m_listStructAlarmSetting.Count - 1
                m_objAlarmSettingParameters = m_listStructAlarmSetting.Item(i)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Type, DataDirection.WriteDataToController, pointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Num, DataDirection.WriteDataToController, pointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Value, DataDirection.WriteDataToController, pointer)

                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Title, DataDirection.WriteDataToController, pointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.IsDisplay, DataDirection.WriteDataToController, pointer)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Uses the row lists built by the layout methods, so it must run after
    ''' ConvertDataFromStructureToDataTable for the combos, headers and formats to reach the right
    ''' rows.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        ' The label column is read-only, so only the value column can be edited.
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True


        Dim i As Integer
        ' Every combo row first gets a combo cell; the next loop adds the list entries to those
        ' cells.
        For i = 0 To combo_rows.Count - 1
            Dim row_combo_data As DalnoMex.combo_def = combo_rows(i)
            dg_display.CellPresentation(row_combo_data.grid_row, 1) = New DataGridViewComboBoxCell
        Next


        For i = 0 To combo_rows.Count - 1
            Dim row_combo_data As DalnoMex.combo_def = combo_rows(i)
            ' The bound is inclusive, so each combo gets nof_combo_rows + 1 entries: COMBO_NO_YES,
            ' defined with 1, gets PP_Yes_No0 and PP_Yes_No1.
            For j As Integer = 0 To (row_combo_data.nof_combo_rows)
                If row_combo_data.name = "WeekDays" Then
                    ' WeekDays, defined with 7, gets eight entries: each index from 0 to 7 is cast
                    ' to the WeekDays enum and its name forms the text key.
                    dg_display.ComboCellList(row_combo_data.grid_row, 1) = Language(row_combo_data.name & "_" & CType(j, WeekDays).ToString)
                ElseIf row_combo_data.name = "COMBO_NO_YES" Then
                    dg_display.ComboCellList(row_combo_data.grid_row, 1) = Language("PP_Yes_No" & j)

                ElseIf row_combo_data.name = "Related" Then
                    dg_display.ComboCellList(row_combo_data.grid_row, 1) = Language("PP_Related" & j)
                ElseIf row_combo_data.name = "PerMinOrHour" Then
                    dg_display.ComboCellList(row_combo_data.grid_row, 1) = Language("PP_PerMinOrHour" & j)
                Else
                    ' Other combos use their name followed by the index;
                    ' AlarmSetting_FeederOffDuringOvertime_Combo, defined with 2, gets the keys
                    ' ending in 0, 1 and 2, the same keys the pigs layout uses for the cell text.
                    dg_display.ComboCellList(row_combo_data.grid_row, 1) = Language(row_combo_data.name & j)
                End If
            Next
        Next

        ' Each header row is styled as a header through column 0, its label column.
        For i = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list.Item(i), 0)
        Next

        ' Rows in Decimal_rows show one decimal and rows in LongDecimal_rows show two, so a value
        ' of 2.345 appears as 2.3 or 2.35.
        For i = 0 To Decimal_rows.Count - 1
            dg_display.CellFormat(Decimal_rows.Item(i), 1) = "{0:0.0}"
        Next
        For i = 0 To LongDecimal_rows.Count - 1
            dg_display.CellFormat(LongDecimal_rows.Item(i), 1) = "{0:0.00}"
        Next

        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        ' Five columns exist but only two are displayed: label and value. The layouts also write a
        ' name key to column 2 and the row number to column 3, which the lookup helpers read back.
        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2

    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' Cleared before each rebuild so UpdateStruct reads back only the rows of the layout now
        ' on the grid.
        m_listShownRecords.Clear()
        ' The two pig controller types get their own layout; every other controller type gets the
        ' general one.
        Select Case m_enumPlatinumType
            Case ControllerType._16Blowers_4TMP_CO2_Pigs, ControllerType.k70_16Blowers_4TMP_CO2_PigsBoom
                ConvertDataFromStructureToDataTablePigs(dg_table)
            Case Else
                ConvertDataFromStructureToDataTableAll(dg_table)
        End Select


    End Sub

    ''' <summary>
    ''' Pigs layout. Unlike the general layout, it gives no row index to records whose Type is 25 to
    ''' 44, and several of those types add no grid row at all.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTablePigs(ByRef dg_table As datagridTable)
        Dim Grid_Row_Counter As Integer = 0
        Dim Decimal_Rows_Index As Integer = 0
        Dim combo_rows_index As Integer = 0

        Try
            With dg_table
                ' Every record is checked, hidden ones included, so the loop index i always
                ' matches the record's position in the list.
                For i As Short = 0 To m_listStructAlarmSetting.Count - 1
                    m_objAlarmSettingParameters = m_listStructAlarmSetting.Item(i)
                    If m_listStructAlarmSetting.Item(i).IsDisplay = 1 Then
                        Select Case m_objAlarmSettingParameters.Title
                            Case 0
                                Select Case m_listStructAlarmSetting.Item(i).Type
                                    Case 24
                                        dg_table.AddRow()
                                        ' Type 24 labels replace "#" with Num + 1, so a record
                                        ' with Num 0 shows "1". The key in column 2 also carries
                                        ' the number, keeping the keys of several type 24 records
                                        ' apart.
                                        dg_table.Item(Grid_Row_Counter, 0, -1) = (Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString).ToString).Replace("#", (m_objAlarmSettingParameters.Num + 1).ToString)

                                        ' The raw value is converted for display by WeightToView;
                                        ' UpdateStruct turns the edited text back with
                                        ' WeightToTransmit.
                                        dg_table.Item(Grid_Row_Counter, 1, -1) = WeightToView(m_listStructAlarmSetting(i).Value, True)

                                        dg_table.Item(Grid_Row_Counter, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString & " " & (m_objAlarmSettingParameters.Num + 1)
                                        dg_table.Item(Grid_Row_Counter, 3, -1) = Grid_Row_Counter

                                    ' These Title 0 types add no grid row in this layout.
                                    Case 27, 28, 29, 30, 31, 33, 34
                                    Case 32, 39, 41
                                    Case 46
                                        dg_table.AddRow()
                                        ' Type 46 records get their number appended to the label
                                        ' and the key, so Num 1 gives a label ending in " 2".
                                        dg_table.Item(Grid_Row_Counter, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString) & " " & (m_objAlarmSettingParameters.Num + 1)
                                        dg_table.Item(Grid_Row_Counter, 1, -1) = String.Format(m_listStructAlarmSetting(i).Value, "0")
                                        dg_table.Item(Grid_Row_Counter, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString & " " & (m_objAlarmSettingParameters.Num + 1)
                                        dg_table.Item(Grid_Row_Counter, 3, -1) = Grid_Row_Counter
                                    Case 55, 56
                                        dg_table.AddRow()
                                        ' The pressure label ends in (BAR), or (PSI) when the
                                        ' length unit is English, while PsiToView converts the
                                        ' value for display.
                                        Dim suffix As String = " (BAR)"
                                        If length_unit = LengthUnits.English Then
                                            suffix = " (PSI)"
                                        End If
                                        dg_table.Item(Grid_Row_Counter, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString) & suffix
                                        dg_table.Item(Grid_Row_Counter, 1, -1) = PsiToView(m_listStructAlarmSetting.Item(i).Value)

                                        dg_table.Item(Grid_Row_Counter, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        LongDecimal_rows.Insert(increase(combo_rows_index), Grid_Row_Counter)
                                        dg_table.Item(Grid_Row_Counter, 3, -1) = Grid_Row_Counter

                                    Case Else
                                        dg_table.AddRow()
                                        dg_table.Item(Grid_Row_Counter, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        dg_table.Item(Grid_Row_Counter, 1, -1) = String.Format(m_listStructAlarmSetting(i).Value, "0")
                                        dg_table.Item(Grid_Row_Counter, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        dg_table.Item(Grid_Row_Counter, 3, -1) = Grid_Row_Counter
                                End Select


                            Case 1
                                Select Case m_listStructAlarmSetting.Item(i).Type
                                    Case 25, 35, 42
                                    Case Else
                                        dg_table.AddRow()
                                        ' A header row has a label and an empty value, but no key
                                        ' or row number in columns 2 and 3, and UpdateStruct reads
                                        ' nothing back for Title 1.
                                        header_rows_list.Insert(increase(m_intRowIndexForHeader), Grid_Row_Counter)
                                        dg_table.Item(Grid_Row_Counter, 0, -1) = Language("AlarmSetParametersHeader_" & m_objAlarmSettingParameters.Type.ToString)
                                        dg_table.Item(Grid_Row_Counter, 1, -1) = ""
                                End Select
                            Case 2
                                Select Case m_objAlarmSettingParameters.Type
                                    Case 10
                                        dg_table.AddRow()
                                        dg_table.Item(Grid_Row_Counter, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        ' The stored value is cast to the WeekDays enum and its
                                        ' name picks the text, the same text the WeekDays combo
                                        ' entries use.
                                        dg_table.Item(Grid_Row_Counter, 1, -1) = Language("WeekDays_" & CType(m_objAlarmSettingParameters.Value, WeekDays).ToString)
                                        dg_table.Item(Grid_Row_Counter, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        dg_table.Item(Grid_Row_Counter, 3, -1) = Grid_Row_Counter
                                        ' The combo has 7, giving eight entries; the displayed
                                        ' value is read back later by UpdateStruct as a Title 2
                                        ' record.
                                        define_grid_cell_combo(Grid_Row_Counter, 7, "WeekDays", combo_rows, Nothing, Nothing)
                                    Case 14
                                        dg_table.AddRow()
                                        dg_table.Item(Grid_Row_Counter, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)

                                        dg_table.Item(Grid_Row_Counter, 1, -1) = Language("AlarmSetting_FeederOffDuringOvertime_Combo" & m_objAlarmSettingParameters.Value)
                                        dg_table.Item(Grid_Row_Counter, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        dg_table.Item(Grid_Row_Counter, 3, -1) = Grid_Row_Counter
                                        define_grid_cell_combo(Grid_Row_Counter, 2, "AlarmSetting_FeederOffDuringOvertime_Combo", combo_rows, Nothing, Nothing)

                                    ' Types 26, 38 and 40 add no grid row in this layout, and as
                                    ' types within 25 to 44 they also get no row index below.
                                    Case 26, 38
                                    Case 40
                                    Case Else
                                        ' Continue For also skips the row index step below, so the
                                        ' record gets no grid row, stays out of the shown list and
                                        ' keeps its received value.
                                        Continue For
                                End Select

                            Case 3

                                Select Case m_listStructAlarmSetting.Item(i).Type
                                    Case 36, 37, 43, 44
                                    Case Else
                                        dg_table.AddRow()
                                        dg_table.Item(Grid_Row_Counter, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        ' FromNumToTime turns the stored number into time text;
                                        ' UpdateStruct reverses it with FromTimeToNum.
                                        dg_table.Item(Grid_Row_Counter, 1, -1) = FromNumToTime(m_listStructAlarmSetting(i).Value)
                                        dg_table.Item(Grid_Row_Counter, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        dg_table.Item(Grid_Row_Counter, 3, -1) = Grid_Row_Counter
                                End Select
                            Case 4
                                dg_table.AddRow()
                                dg_table.Item(Grid_Row_Counter, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                ' The second argument to TempToView is False here and True in the
                                ' general layout.
                                dg_table.Item(Grid_Row_Counter, 1, -1) = TempToView(m_listStructAlarmSetting(i).Value, False)
                                dg_table.Item(Grid_Row_Counter, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                Decimal_rows.Insert(increase(Decimal_Rows_Index), Grid_Row_Counter)
                                dg_table.Item(Grid_Row_Counter, 3, -1) = Grid_Row_Counter
                            Case 5
                                dg_table.AddRow()
                                dg_table.Item(Grid_Row_Counter, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                dg_table.Item(Grid_Row_Counter, 1, -1) = DiffToView(m_listStructAlarmSetting(i).Value)
                                dg_table.Item(Grid_Row_Counter, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                Decimal_rows.Insert(increase(Decimal_Rows_Index), Grid_Row_Counter)
                                dg_table.Item(Grid_Row_Counter, 3, -1) = Grid_Row_Counter

                        End Select

                        ' Records whose Type is 25 to 44 get no row index and are not added to the
                        ' shown list, so UpdateStruct keeps their received values and the row
                        ' counter does not advance for them.
                        Select Case m_listStructAlarmSetting.Item(i).Type
                            Case 25 To 44
                            Case Else
                                m_objAlarmSettingParameters.row = CByte(Grid_Row_Counter)
                                m_listStructAlarmSetting(i) = m_objAlarmSettingParameters
                                m_listShownRecords.Add(i)
                                Grid_Row_Counter += 1
                        End Select
                    End If

                Next
            End With
            ' The counter now equals the number of rows given a row index, and it becomes the
            ' table's row total.
            m_intTableTotalRows = Grid_Row_Counter
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            ' Errors are logged and the method returns; rows added before the failure stay in the
            ' grid, and the row total and help array are not updated.
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", m_intControllerID, 0, ex.ToString, 0, False, "", False)
        End Try
    End Sub
    ''' <summary>
    ''' General layout. Every displayed record with a handled Title gets a grid row; only a Title 2
    ''' record of an unlisted type is skipped.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableAll(ByRef dg_table As datagridTable)
        Dim Grid_Row_Counter As Integer = 0
        Dim Decimal_Rows_Index As Integer = 0
        Dim LongDecimal_Rows_Index As Integer = 0
        Try
            With dg_table
                For i As Short = 0 To m_listStructAlarmSetting.Count - 1
                    m_objAlarmSettingParameters = m_listStructAlarmSetting.Item(i)
                    If m_listStructAlarmSetting.Item(i).IsDisplay = 1 Then
                        Select Case m_objAlarmSettingParameters.Title
                            Case 0
                                Select Case m_listStructAlarmSetting.Item(i).Type
                                    Case 24
                                        dg_table.AddRow()
                                        ' Same label rule as in the pigs layout: "#" becomes Num +
                                        ' 1, and the key carries the number so several type 24
                                        ' records stay apart.
                                        .Item(Grid_Row_Counter, 0, -1) = (Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString).ToString).Replace("#", (m_objAlarmSettingParameters.Num + 1).ToString)


                                        dg_table.Item(Grid_Row_Counter, 1, -1) = WeightToView(m_listStructAlarmSetting(i).Value, True)

                                        dg_table.Item(Grid_Row_Counter, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString & " " & (m_objAlarmSettingParameters.Num + 1)
                                        dg_table.Item(Grid_Row_Counter, 3, -1) = Grid_Row_Counter

                                    Case 28, 30, 31, 34, 39

                                        dg_table.AddRow()
                                        dg_table.Item(Grid_Row_Counter, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        ' These Title 0 types are also listed in Decimal_rows, so
                                        ' PrepareGridForDisplay shows them with one decimal.
                                        dg_table.Item(Grid_Row_Counter, 1, -1) = String.Format(m_listStructAlarmSetting(i).Value, "0:0.0")
                                        dg_table.Item(Grid_Row_Counter, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        Decimal_rows.Insert(increase(Decimal_Rows_Index), Grid_Row_Counter)
                                        dg_table.Item(Grid_Row_Counter, 3, -1) = Grid_Row_Counter
                                    Case 46
                                        dg_table.AddRow()
                                        dg_table.Item(Grid_Row_Counter, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString) & " " & (m_objAlarmSettingParameters.Num + 1)
                                        dg_table.Item(Grid_Row_Counter, 1, -1) = String.Format(m_listStructAlarmSetting(i).Value, "0")
                                        dg_table.Item(Grid_Row_Counter, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString & " " & (m_objAlarmSettingParameters.Num + 1)
                                        dg_table.Item(Grid_Row_Counter, 3, -1) = Grid_Row_Counter
                                    Case 55, 56
                                        dg_table.AddRow()
                                        Dim suffix As String = " (BAR)"
                                        If length_unit = LengthUnits.English Then
                                            suffix = " (PSI)"
                                        End If
                                        dg_table.Item(Grid_Row_Counter, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString) & suffix
                                        dg_table.Item(Grid_Row_Counter, 1, -1) = PsiToView(m_listStructAlarmSetting.Item(i).Value)

                                        dg_table.Item(Grid_Row_Counter, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        LongDecimal_rows.Insert(increase(LongDecimal_Rows_Index), Grid_Row_Counter)
                                        dg_table.Item(Grid_Row_Counter, 3, -1) = Grid_Row_Counter
                                    Case Else
                                        dg_table.AddRow()
                                        dg_table.Item(Grid_Row_Counter, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        dg_table.Item(Grid_Row_Counter, 1, -1) = String.Format(m_listStructAlarmSetting(i).Value, "0")
                                        dg_table.Item(Grid_Row_Counter, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        dg_table.Item(Grid_Row_Counter, 3, -1) = Grid_Row_Counter
                                End Select


                            Case 1
                                ' Here every Title 1 record becomes a header row, whatever its
                                ' type; its value cell stays empty and UpdateStruct reads nothing
                                ' back for it.
                                dg_table.AddRow()
                                header_rows_list.Insert(increase(m_intRowIndexForHeader), Grid_Row_Counter)
                                dg_table.Item(Grid_Row_Counter, 0, -1) = Language("AlarmSetParametersHeader_" & m_objAlarmSettingParameters.Type.ToString)
                                dg_table.Item(Grid_Row_Counter, 1, -1) = ""
                            Case 2
                                Select Case m_objAlarmSettingParameters.Type
                                    Case 10
                                        dg_table.AddRow()
                                        dg_table.Item(Grid_Row_Counter, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        dg_table.Item(Grid_Row_Counter, 1, -1) = Language("WeekDays_" & CType(m_objAlarmSettingParameters.Value, WeekDays).ToString)
                                        dg_table.Item(Grid_Row_Counter, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        dg_table.Item(Grid_Row_Counter, 3, -1) = Grid_Row_Counter
                                        define_grid_cell_combo(Grid_Row_Counter, 7, "WeekDays", combo_rows, Nothing, Nothing)
                                    Case 14, 17
                                        dg_table.AddRow()
                                        dg_table.Item(Grid_Row_Counter, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        ' Types 14 and 17 show their value through the Related
                                        ' combo, defined with 2, giving entries PP_Related0 to
                                        ' PP_Related2.
                                        dg_table.Item(Grid_Row_Counter, 1, -1) = Language("PP_Related" & m_objAlarmSettingParameters.Value)

                                        dg_table.Item(Grid_Row_Counter, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        dg_table.Item(Grid_Row_Counter, 3, -1) = Grid_Row_Counter
                                        define_grid_cell_combo(Grid_Row_Counter, 2, "Related", combo_rows, Nothing, Nothing)

                                    Case 26, 38
                                        dg_table.AddRow()
                                        dg_table.Item(Grid_Row_Counter, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        ' Types 26 and 38 use the yes/no combo; a value of 1 shows
                                        ' the text for PP_Yes_No1.
                                        dg_table.Item(Grid_Row_Counter, 1, -1) = Language("PP_Yes_No" & m_objAlarmSettingParameters.Value)
                                        dg_table.Item(Grid_Row_Counter, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type
                                        dg_table.Item(Grid_Row_Counter, 3, -1) = Grid_Row_Counter
                                        define_grid_cell_combo(Grid_Row_Counter, 1, "COMBO_NO_YES", combo_rows, Nothing, Nothing)
                                    Case 40
                                        dg_table.AddRow()
                                        dg_table.Item(Grid_Row_Counter, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        ' Type 40 uses the PerMinOrHour combo, defined with 1,
                                        ' giving two entries, PP_PerMinOrHour0 and
                                        ' PP_PerMinOrHour1.
                                        dg_table.Item(Grid_Row_Counter, 1, -1) = Language("PP_PerMinOrHour" & m_objAlarmSettingParameters.Value)
                                        dg_table.Item(Grid_Row_Counter, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        dg_table.Item(Grid_Row_Counter, 3, -1) = Grid_Row_Counter
                                        define_grid_cell_combo(Grid_Row_Counter, 1, "PerMinOrHour", combo_rows, Nothing, Nothing)
                                    Case Else
                                        ' An unlisted Title 2 type adds no row and skips the row
                                        ' index step below, so later records keep consecutive row
                                        ' numbers.
                                        Continue For
                                End Select

                            Case 3
                                dg_table.AddRow()
                                dg_table.Item(Grid_Row_Counter, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                dg_table.Item(Grid_Row_Counter, 1, -1) = FromNumToTime(m_listStructAlarmSetting(i).Value)
                                dg_table.Item(Grid_Row_Counter, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                dg_table.Item(Grid_Row_Counter, 3, -1) = Grid_Row_Counter
                            Case 4
                                dg_table.AddRow()
                                dg_table.Item(Grid_Row_Counter, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                ' TempToView is called with True here, while the pigs layout
                                ' passes False for the same kind of row.
                                dg_table.Item(Grid_Row_Counter, 1, -1) = TempToView(m_listStructAlarmSetting(i).Value, True)
                                dg_table.Item(Grid_Row_Counter, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                Decimal_rows.Insert(increase(Decimal_Rows_Index), Grid_Row_Counter)
                                dg_table.Item(Grid_Row_Counter, 3, -1) = Grid_Row_Counter
                            Case 5
                                dg_table.AddRow()
                                dg_table.Item(Grid_Row_Counter, 0, -1) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                dg_table.Item(Grid_Row_Counter, 1, -1) = DiffToView(m_listStructAlarmSetting(i).Value)
                                dg_table.Item(Grid_Row_Counter, 2, -1) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                Decimal_rows.Insert(increase(Decimal_Rows_Index), Grid_Row_Counter)
                                dg_table.Item(Grid_Row_Counter, 3, -1) = Grid_Row_Counter

                        End Select

                        ' The counter advances for every displayed record that gets here (a choice
                        ' of an unlisted type was skipped above), so each Title branch above is
                        ' expected to add exactly one grid row. If a branch adds none, later
                        ' records are written to row indexes that no longer match the appended
                        ' rows. As in the pigs layout, a counter above 255 makes CByte
                        ' throw and ends the conversion.
                        m_objAlarmSettingParameters.row = CByte(Grid_Row_Counter)
                        m_listStructAlarmSetting(i) = m_objAlarmSettingParameters
                        m_listShownRecords.Add(i)
                        Grid_Row_Counter += 1
                    End If

                Next
            End With
            ' Every record that reached the end of the loop body advanced the counter, so it
            ' equals the number of grid rows given a row index.
            m_intTableTotalRows = Grid_Row_Counter
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", m_intControllerID, 0, ex.ToString, 0, False, "", False)
        End Try
    End Sub

    ''' <summary>
    ''' Match test against SearchedValue, chosen by the runtime type name: strings compare without
    ''' case, combo definitions compare by grid row, and other values use late-bound equality.
    ''' </summary>
    Private Function FindValueIndexInArray(s As Object) As Boolean
        Select Case (s.GetType.Name)
            Case "String"
                If s.ToLower = SearchedValue.ToLower Then Return True
            Case "combo_def"
                Dim c As DalnoMex.combo_def = s
                ' Only grid_row is compared, so two combo definitions on the same row count as
                ' equal whatever their type or name.
                If c.grid_row = SearchedValue Then Return True
            Case Else
                ' Other types fall back to the = operator, resolved at run time between s and
                ' SearchedValue.
                If s = SearchedValue Then Return True
        End Select
        Return False
    End Function

    Private Function GetValueFromGridByName(dg_table As datagridTable, param_name As String, Optional param_index As Integer = 0,
                                            Optional ByRef param_row_number As Integer = 0) As Object
        ' The filter looks up rows by their key column. Single quotes in the name are doubled so
        ' the filter literal stays whole: a'b becomes 'a''b'.
        Dim results As DataRow() = dg_table.GetDataTable.Select("Column3='" & Replace(param_name, "'", "''") & "'")
        ' param_index picks among rows that share a key; if no row matches, the empty array makes
        ' this index access throw.
        Dim param_value As Object = results(param_index).Item(1)
        ' The caller also gets the row number stored in column 3 through the ByRef parameter.
        param_row_number = results(param_index).Item(3)
        Return param_value
    End Function
    ''' <summary>
    ''' Same lookup as GetValueFromGridByName, but it returns only the stored row number; a missing
    ''' name throws in the same way.
    ''' </summary>
    Private Function GetRowNumFromGridByName(dg_table As datagridTable, param_name As String, Optional param_index As Integer = 0) As Object
        Dim results As DataRow() = dg_table.GetDataTable.Select("Column3='" & Replace(param_name, "'", "''") & "'")
        Dim row_num As Object = results(param_index).Item(3)
        Return row_num

    End Function


    ''' <summary>
    ''' Reads edited values back into the records before CopyDataForTransmit serializes them; it
    ''' relies on the row field and the shown list set by the last layout.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Short
        Try
            For i = 0 To m_listStructAlarmSetting.Count - 1
                m_objAlarmSettingParameters = m_listStructAlarmSetting.Item(i)
                ' Both checks are needed: a record must be displayed and have been given a row in
                ' this layout, so records skipped by the layout keep their received values.
                If m_listStructAlarmSetting.Item(i).IsDisplay = 1 AndAlso m_listShownRecords.Contains(i) Then
                    Select Case m_objAlarmSettingParameters.Title
                        Case 0
                            Select Case m_listStructAlarmSetting.Item(i).Type

                                Case 24
                                    ' Weight and pressure are converted back with the inverse of
                                    ' the functions used for display.
                                    m_objAlarmSettingParameters.Value = WeightToTransmit(CType(dg_table.Item(CInt(m_objAlarmSettingParameters.row), 1, -1), Single))

                                Case 55, 56
                                    m_objAlarmSettingParameters.Value = PsiToTransmit(CType(dg_table.Item(CInt(m_objAlarmSettingParameters.row), 1, -1), Single))
                                Case Else
                                    ' Other Title 0 values are taken as the cell's number; a cell
                                    ' that cannot convert to Single throws and ends the update
                                    ' below.
                                    m_objAlarmSettingParameters.Value = CType(dg_table.Item(CInt(m_objAlarmSettingParameters.row), 1, -1), Single)

                            End Select


                        Case 2
                            ' Combo values are read from the display grid rather than the data
                            ' table and converted with CSng, so the cell must hold something CSng
                            ' accepts.
                            m_objAlarmSettingParameters.Value = CSng(dg_display.Item(CInt(m_objAlarmSettingParameters.row), 1))

                        Case 3
                            ' Time text from the cell is turned back into a number, the reverse of
                            ' FromNumToTime.
                            m_objAlarmSettingParameters.Value = FromTimeToNum(dg_table.Item(CInt(m_objAlarmSettingParameters.row), 1, -1))

                        Case 4
                            ' Temperature and difference cells go through the transmit conversions
                            ' that match TempToView and DiffToView.
                            m_objAlarmSettingParameters.Value = TempToTransmit(CType(dg_table.Item(CInt(m_objAlarmSettingParameters.row), 1, -1), Single))

                        Case 5
                            m_objAlarmSettingParameters.Value = DiffToTransmit(CType(dg_table.Item(CInt(m_objAlarmSettingParameters.row), 1, -1), Single))

                    End Select

                End If
                ' Each record is written back, changed or not, so the list keeps its order and
                ' length for CopyDataForTransmit.
                m_listStructAlarmSetting(i) = m_objAlarmSettingParameters
            Next


        Catch ex As Exception
            ' An exception stops the loop. Records before it are already updated, later ones keep
            ' their received values, and AbortTransmit keeps the table from being sent.
            AbortTransmit = True
            WriteErrorToFile("NewAlaramSetting", "UpdateStruct", m_intControllerID, 0, ex.ToString, 0, False, "", False)
        End Try
    End Sub
End Class
