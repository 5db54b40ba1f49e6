' Reads a block of alarm-setting records from a controller, shows the ones flagged for display as
' label/value rows in a grid, and writes edited grid values back into the same records before they
' are sent. CopyDataForReceive fills m_listStructAlarmSetting from conv_buf.
' ConvertDataFromStructureToDataTableLayers walks that list, picks a row layout from each record's
' Title and Type, and stores the grid row in the record's row field and the record's index in
' m_listShownRecords. It also collects combo, header and decimal rows that PrepareGridForDisplay
' then formats. UpdateStruct reads values back only for records listed in m_listShownRecords, and
' CopyDataForTransmit serializes the whole list. So the grid must be built before UpdateStruct,
' and UpdateStruct must run before the transmit copy.
Imports DalnoMex

''' <summary>
''' Table of alarm settings. Each record carries a row kind in Title, a type, an index and a value;
''' every record is kept and sent back, and only records with IsDisplay = 1 are shown.
''' </summary>
Public Class AlarmSettingTableVer8Layers
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Holds every received record in controller order, hidden ones included. CopyDataForTransmit
    ''' sends the records back in this order, and m_listShownRecords holds indexes into this list.
    ''' </summary>
    Protected m_listStructAlarmSetting As New List(Of AlarmSetting_Struct)  'List for all the read values 
    Private m_objSysAlarmSetting As Ralsator.Sys_Alarm_Setting
    Private m_objAlarmSettingParameters As AlarmSetting_Struct
    Private header_rows As Byte()
    ''' <summary>
    ''' Grid row numbers that PrepareGridForDisplay draws as headers. They are added while the grid
    ''' is built from Title 1 records.
    ''' </summary>
    Private header_rows_list As New List(Of Integer)
    ''' <summary>
    ''' Holds combo entries that Utilities.define_grid_cell_combo adds during the grid build.
    ''' PrepareGridForDisplay reads each entry as DalnoMex.combo_def and uses its grid_row,
    ''' nof_combo_rows and name.
    ''' </summary>
    Private combo_rows As New List(Of Object)
    ''' <summary>
    ''' Grid rows that get the one-decimal format "{0:0.0}". LongDecimal_rows gets the two-decimal
    ''' format "{0:0.00}".
    ''' </summary>
    Private Decimal_rows As New List(Of Object)
    Private LongDecimal_rows As New List(Of Object)
    Private m_intRowIndexForCombo As Integer = 0
    ''' <summary>
    ''' Passed to Utilities.increase to pick the position at which each header row is inserted into
    ''' header_rows_list.
    ''' </summary>
    Private m_intRowIndexForHeader As Integer = 0
    Private m_intRowIndexForDecimal As Integer = 0
    Private m_listIntTypesCount As New List(Of EnumAlarmSettingTableVer8_Layers)
    ''' <summary>
    ''' Holds the indexes into m_listStructAlarmSetting of the records that actually got a grid row
    ''' in the last build. UpdateStruct uses it to skip records whose layout added no row, such as
    ''' PLP types on other controller types.
    ''' </summary>
    Private m_listShownRecords As New List(Of Integer)
    ''' <summary>
    ''' Record count derived in the TableSize setter. CopyDataForReceive reads exactly this many
    ''' records, so a count of zero leaves the list empty.
    ''' </summary>
    Private m_intMaxAlarmsParameter As Integer
    Private Local_Total_Row As Integer

#Region "Structure/Enumerator"

    ''' <summary>
    ''' Type, Num, Value, Title and IsDisplay are read from and written to the buffer in that order.
    ''' The row field is never serialized; it only remembers the grid row a record was shown on.
    ''' Title selects the layout: 0 numeric, 1 header, 2 combo, 3 time, 4 through TempToView and 5
    ''' through DiffToView.
    ''' </summary>
    Public Structure AlarmSetting_Struct
        Dim Type As EnumAlarmSettingTableVer8_Layers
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
#End Region

    ''' <summary>
    ''' Hides the column headers, sets enable_send_to, and sets m_boolReadTableSizeFromController so
    ''' the TableSize setter derives the record count.
    ''' </summary>
    Public Sub New()
        MyBase.New
        m_intTableCommandID = 59
        _ShowColumnsHeader = False
        enable_send_to = True
        m_boolReadTableSizeFromController = True
    End Sub

    ''' <summary>
    ''' The setter stores the raw byte size and derives m_intMaxAlarmsParameter only once
    ''' m_intRecordSize is known. InitializeTable must therefore run first; otherwise the count
    ''' keeps its old value.
    ''' </summary>
    Public Overrides Property TableSize() As Integer
        Get
            Return MyBase.TableSize
        End Get
        Set(ByVal value As Integer)
            m_intTotalTableDataSize = value
            If m_boolReadTableSizeFromController And m_intRecordSize > 0 Then
                ' '/' gives a Double that is rounded when stored into the Integer. For example, a
                ' size of 120 with a record size of 12 gives 10 records.
                m_intMaxAlarmsParameter = m_intTotalTableDataSize / m_intRecordSize
            End If
        End Set
    End Property

#Region "Main Functions"

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_objAlarmSettingParameters = New AlarmSetting_Struct
        ' Sets the per-record size that the TableSize setter divides by. It is computed from a
        ' fresh structure via sizeof, minus one.
        m_intRecordSize = sizeof(m_objAlarmSettingParameters) - 1
    End Sub

    ''' <summary>
    ''' Unpacks m_intMaxAlarmsParameter records from conv_buf, starting at position 1. The same
    ''' pointer is passed to each ElementConverterA call in the field order Type, Num, Value, Title,
    ''' IsDisplay, which is the order and start used on transmit.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()
        Dim pointer As Integer
        pointer = 1
        ' Clearing first makes a repeated read replace the list instead of appending to it.
        m_listStructAlarmSetting.Clear()
        Try
            For i As Integer = 0 To m_intMaxAlarmsParameter - 1

                ' A fresh structure per record, so each record starts with row = 0 and carries no
                ' field from the previous one.
                m_objAlarmSettingParameters = New AlarmSetting_Struct
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Type, DataDirection.Receive, pointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Num, DataDirection.Receive, pointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Value, DataDirection.Receive, pointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Title, DataDirection.Receive, pointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.IsDisplay, DataDirection.Receive, pointer)
                ' Every record is kept, hidden ones included, so each is sent back in its own
                ' slot.
                m_listStructAlarmSetting.Add(m_objAlarmSettingParameters)
            Next

            pointer = 71

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Packs every record in list order from position 1, using the same five fields in the same
    ''' order as on receive. Hidden records are sent with the values they were read with; the
    ''' grid-only row field is not written.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        Dim pointer As Integer
        pointer = 1
        Try
            For i As Integer = 0 To m_listStructAlarmSetting.Count - 1
                m_objAlarmSettingParameters = m_listStructAlarmSetting.Item(i)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Type, DataDirection.Transmit, pointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Num, DataDirection.Transmit, pointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Value, DataDirection.Transmit, pointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Title, DataDirection.Transmit, pointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.IsDisplay, DataDirection.Transmit, pointer)
            Next

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Applies the formats collected by the last grid build. The first pass turns each combo row's
    ''' value cell into a combo box cell, and the second pass fills that cell's options. The header
    ''' and decimal lists then mark rows as headers or set their number format.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer
        Dim combo_row As DalnoMex.combo_def
        dg_display.ColumnAlignment(0) = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter 'MiddleLeft
        ' Only column 1 stays editable; column 0 holds the translated labels.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True 'make the first column readonly
        For i = 0 To combo_rows.Count - 1
            combo_row = combo_rows(i)
            dg_display.CellPresentation(combo_row.grid_row, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        Next
        For i = 0 To combo_rows.Count - 1
            combo_row = combo_rows(i)
            ' The loop is inclusive, so nof_combo_rows + 1 options are added. For example,
            ' "Related" registered with 2 gives PP_Related0, PP_Related1 and PP_Related2, and
            ' "WeekDays" with 7 gives eight entries from WeekDays values 0 to 7.
            For row As Integer = 0 To combo_row.nof_combo_rows
                ' These option keys are built the same way as the cell text set in the grid build
                ' (for example "PP_Yes_No" & Value), so the current value matches one of the
                ' options.
                If combo_row.name = "WeekDays" Then
                    dg_display.ComboCellList(combo_row.grid_row, 1) = Language(combo_row.name & "_" & CType(row, WeekDays).ToString())
                ElseIf combo_row.name = "COMBO_NO_YES" Then
                    dg_display.ComboCellList(combo_row.grid_row, 1) = Language("PP_Yes_No" & row)
                ElseIf combo_row.name = "Related" Then
                    dg_display.ComboCellList(combo_row.grid_row, 1) = Language("PP_Related" & row)
                ElseIf combo_row.name = "PerMinOrHour" Then
                    dg_display.ComboCellList(combo_row.grid_row, 1) = Language("PP_PerMinOrHour" & row)
                Else
                    dg_display.ComboCellList(combo_row.grid_row, 1) = Language(combo_row.name & row)
                End If
            Next
        Next
        For i = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list(i), 0)
        Next
        For i = 0 To Decimal_rows.Count - 1
            dg_display.CellFormat(Decimal_rows(i), 1) = "{0:0.0}"
        Next
        For i = 0 To LongDecimal_rows.Count - 1
            dg_display.CellFormat(LongDecimal_rows(i), 1) = "{0:0.00}"
        Next
        Return True
    End Function

    ''' <summary>
    ''' The data table has five columns and two are displayed. Column 0 is the label and column 1
    ''' the value; column 2 holds a lookup name and column 3 the row number.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ConvertDataFromStructureToDataTableLayers(dg_table)
    End Sub
    ''' <summary>
    ''' Builds one grid row per displayed record and remembers its row number. Example: records A
    ''' (Title 1, header), B (Title 0, IsDisplay 0) and C (Title 2, Type ENABLE). A becomes row 0,
    ''' and 0 is added to header_rows_list. B gets no row. C becomes row 1, with a COMBO_NO_YES
    ''' combo entry for row 1. m_listShownRecords ends as [0, 2].
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableLayers(ByRef dg_table As datagridTable)
        Dim row_index As Integer = 0
        Dim decimalRowCounter As Integer = 0
        Dim longDecimalRowCounter As Integer = 0
        ' Cleared so indexes from an earlier build cannot make UpdateStruct read rows that no
        ' longer match.
        m_listShownRecords.Clear()
        Try
            With dg_table
                For param_index As Short = 0 To m_listStructAlarmSetting.Count - 1
                    m_objAlarmSettingParameters = m_listStructAlarmSetting.Item(param_index)
                    ' A hidden record gets no row and keeps whatever row value it had before, but
                    ' it is never added to m_listShownRecords.
                    If m_listStructAlarmSetting.Item(param_index).IsDisplay = 1 Then
                        Select Case m_objAlarmSettingParameters.Title
                            Case 0
                                Select Case m_listStructAlarmSetting.Item(param_index).Type
                                    Case EnumAlarmSettingTableVer8_Layers.ISR_FLOAT
                                        dg_table.AddRow()
                                        ' Every "#" in the translated text is replaced by Num + 1,
                                        ' so a record with Num 0 is labelled 1.
                                        dg_table(row_index, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString).ToString.Replace("#", (m_objAlarmSettingParameters.Num + 1).ToString)
                                        dg_table(row_index, 1) = WeightToView(m_listStructAlarmSetting.Item(param_index).Value, True)
                                        ' Appending Num + 1 makes the column-2 name differ for
                                        ' records that share a Type.
                                        dg_table(row_index, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString & " " & m_objAlarmSettingParameters.Num + 1
                                        dg_table(row_index, 3) = row_index
                                    Case EnumAlarmSettingTableVer8_Layers.INT
                                        dg_table.AddRow()
                                        dg_table(row_index, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        dg_table(row_index, 1) = WeightToView(m_listStructAlarmSetting.Item(param_index).Value, True)
                                        dg_table(row_index, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        dg_table(row_index, 3) = row_index
                                    Case EnumAlarmSettingTableVer8_Layers.PREV_NUM
                                        dg_table.AddRow()
                                        dg_table(row_index, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString) & " " & m_objAlarmSettingParameters.Num + 1
                                        dg_table(row_index, 1) = String.Format(m_listStructAlarmSetting.Item(param_index).Value, "0")
                                        dg_table(row_index, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString & " " & m_objAlarmSettingParameters.Num + 1
                                        dg_table(row_index, 3) = row_index
                                    Case EnumAlarmSettingTableVer8_Layers.NUM_0, _
                                        EnumAlarmSettingTableVer8_Layers.NUM_1, _
                                        EnumAlarmSettingTableVer8_Layers.ISR_SUM_DELTA_OIL, _
                                        EnumAlarmSettingTableVer8_Layers.TARGET_DP_TV_NUM, _
                                        EnumAlarmSettingTableVer8_Layers.FLOAT_1
                                        dg_table.AddRow()
                                        dg_table(row_index, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        dg_table(row_index, 1) = String.Format(m_listStructAlarmSetting.Item(param_index).Value, "0:0.0")
                                        dg_table(row_index, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        ' Recording the row here makes PrepareGridForDisplay show
                                        ' this value with one decimal.
                                        Decimal_rows.Insert(Utilities.increase(decimalRowCounter), row_index)
                                        dg_table(row_index, 3) = row_index

                                    Case EnumAlarmSettingTableVer8_Layers.PSI_FLOAT, EnumAlarmSettingTableVer8_Layers.PSI_ISR_FLOAT 'PSI
                                        dg_table.AddRow()
                                        ' The label suffix follows length_unit, while PsiToView
                                        ' converts the stored value for display. PsiToTransmit
                                        ' converts it back in UpdateStruct.
                                        Dim length_unit_str As String = " (BAR)"
                                        If length_unit = DalnoMex.LengthUnits.PSI Then length_unit_str = " (PSI)"
                                        dg_table(row_index, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString) & length_unit_str
                                        dg_table(row_index, 1) = PsiToView(m_listStructAlarmSetting.Item(param_index).Value)
                                        dg_table(row_index, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        LongDecimal_rows.Insert(Utilities.increase(longDecimalRowCounter), row_index)
                                        dg_table(row_index, 3) = row_index
                                    Case EnumAlarmSettingTableVer8_Layers.PREV_NUM_PLP, EnumAlarmSettingTableVer8_Layers.NUM_PLP
                                        ' PLP rows exist only on DIXELL_16R and DIXELL_18R. On
                                        ' other controllers no row is added, so the check below
                                        ' keeps row_index unchanged and leaves the record out of
                                        ' m_listShownRecords.
                                        If m_enumPlatinumType = ControllerType.DIXELL_16R Or m_enumPlatinumType = ControllerType.DIXELL_18R Then
                                            dg_table.AddRow()
                                            dg_table(row_index, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                            dg_table(row_index, 1) = String.Format(m_listStructAlarmSetting.Item(param_index).Value, "0")
                                            dg_table(row_index, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                            dg_table(row_index, 3) = row_index
                                        End If
                                    Case Else
                                        dg_table.AddRow()
                                        dg_table(row_index, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        dg_table(row_index, 1) = String.Format(m_listStructAlarmSetting.Item(param_index).Value, "0")
                                        dg_table(row_index, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        dg_table(row_index, 3) = row_index
                                End Select
                            Case 1
                                Select Case m_objAlarmSettingParameters.Type
                                    Case EnumAlarmSettingTableVer8_Layers.NO_COMBO
                                        If m_enumPlatinumType = ControllerType.DIXELL_16R Or m_enumPlatinumType = ControllerType.DIXELL_18R Then
                                            dg_table.AddRow()
                                            ' Header rows get a blank value cell and no name or
                                            ' row number in columns 2 and 3. UpdateStruct has no
                                            ' Title 1 case, so header records are sent back
                                            ' unchanged.
                                            header_rows_list.Insert(Utilities.increase(m_intRowIndexForHeader), row_index)
                                            dg_table(row_index, 0) = Language("AlarmSetParametersHeader_" & m_objAlarmSettingParameters.Type.ToString)
                                            dg_table(row_index, 1) = ""
                                        End If
                                    Case Else
                                        dg_table.AddRow()
                                        header_rows_list.Insert(Utilities.increase(m_intRowIndexForHeader), row_index)
                                        dg_table(row_index, 0) = Language("AlarmSetParametersHeader_" & m_objAlarmSettingParameters.Type.ToString)
                                        dg_table(row_index, 1) = ""
                                End Select

                            Case 2      ''' combo
                                Select Case m_objAlarmSettingParameters.Type

                                    Case EnumAlarmSettingTableVer8_Layers.DAY
                                        dg_table.AddRow()
                                        dg_table(row_index, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        ' The stored Value is shown as its WeekDays name key, and
                                        ' a WeekDays combo covering values 0 to 7 is registered
                                        ' for this row.
                                        dg_table(row_index, 1) = Language("WeekDays_" & CType(m_objAlarmSettingParameters.Value, WeekDays).ToString())
                                        dg_table(row_index, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        dg_table(row_index, 3) = row_index
                                        Utilities.define_grid_cell_combo(row_index, 7, "WeekDays", combo_rows)


                                    Case EnumAlarmSettingTableVer8_Layers.FROM_RELAY, EnumAlarmSettingTableVer8_Layers.TO_RELAY
                                        dg_table.AddRow()
                                        dg_table(row_index, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        dg_table(row_index, 1) = Language("PP_Related" & m_objAlarmSettingParameters.Value)
                                        dg_table(row_index, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        dg_table(row_index, 3) = row_index
                                        Utilities.define_grid_cell_combo(row_index, 2, "Related", combo_rows)
                                    Case EnumAlarmSettingTableVer8_Layers.ENABLE, _
                                        EnumAlarmSettingTableVer8_Layers.NumIsrPlp, _
                                        EnumAlarmSettingTableVer8_Layers.AFTER_TIME_NumCompLastHour
                                        dg_table.AddRow()
                                        dg_table(row_index, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        dg_table(row_index, 1) = Language("PP_Yes_No" & m_objAlarmSettingParameters.Value)
                                        dg_table(row_index, 2) = "AlarmSetParameters_" & CType(m_objAlarmSettingParameters.Type, Integer)
                                        dg_table(row_index, 3) = row_index
                                        ' Yes/No records show "PP_Yes_No" & Value and register a
                                        ' two-option combo (0 and 1) for the row.
                                        Utilities.define_grid_cell_combo(row_index, 1, "COMBO_NO_YES", combo_rows)
                                    Case EnumAlarmSettingTableVer8_Layers.PER_MIN_OR_HOUR
                                        dg_table.AddRow()
                                        dg_table(row_index, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        dg_table(row_index, 1) = Language("PP_PerMinOrHour" & m_objAlarmSettingParameters.Value)
                                        dg_table(row_index, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        dg_table(row_index, 3) = row_index
                                        Utilities.define_grid_cell_combo(row_index, 1, "PerMinOrHour", combo_rows)
                                End Select
                            Case 3 ''' time
                                Select Case m_objAlarmSettingParameters.Type
                                    ' The two delay types are shown only on DIXELL_16R and
                                    ' DIXELL_18R, which mirrors the same check in UpdateStruct.
                                    Case EnumAlarmSettingTableVer8_Layers.DELAY_TIL_RUN, EnumAlarmSettingTableVer8_Layers.CRITICAL_DELAY_TIL_RUN
                                        If m_enumPlatinumType = ControllerType.DIXELL_16R Or m_enumPlatinumType = ControllerType.DIXELL_18R Then
                                            dg_table.AddRow()
                                            dg_table(row_index, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                            ' FromNumToTime turns the stored number into time
                                            ' text, and UpdateStruct turns it back with
                                            ' FromTimeToNum.
                                            dg_table(row_index, 1) = FromNumToTime(m_listStructAlarmSetting.Item(param_index).Value)
                                            dg_table(row_index, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                            dg_table(row_index, 3) = row_index
                                        End If
                                    Case Else
                                        dg_table.AddRow()
                                        dg_table(row_index, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        dg_table(row_index, 1) = FromNumToTime(m_listStructAlarmSetting.Item(param_index).Value)
                                        dg_table(row_index, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        dg_table(row_index, 3) = row_index
                                End Select
                            Case 4
                                dg_table.AddRow()
                                dg_table(row_index, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                ' Title 4 values pass through TempToView and are formatted with
                                ' one decimal. TempToTransmit reverses the conversion on the way
                                ' back.
                                dg_table(row_index, 1) = TempToView(m_listStructAlarmSetting.Item(param_index).Value, True)
                                dg_table(row_index, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                Decimal_rows.Insert(Utilities.increase(decimalRowCounter), row_index)
                                dg_table(row_index, 3) = row_index
                            Case 5

                                dg_table.AddRow()
                                dg_table(row_index, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                ' Title 5 values pass through DiffToView and are formatted with
                                ' one decimal. DiffToTransmit reverses the conversion on the way
                                ' back.
                                dg_table(row_index, 1) = DiffToView(m_listStructAlarmSetting.Item(param_index).Value)
                                dg_table(row_index, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                Decimal_rows.Insert(Utilities.increase(decimalRowCounter), row_index)
                                dg_table(row_index, 3) = row_index
                        End Select
                        ' The row is stored even when no grid row was added. In that case it
                        ' equals the next row number, but the record is then not in
                        ' m_listShownRecords, so UpdateStruct never reads it.
                        m_objAlarmSettingParameters.row = row_index
                        m_listStructAlarmSetting.Item(param_index) = m_objAlarmSettingParameters
                        ' row_index advances once per grid row actually added; UpdateStruct
                        ' reads back only the records that got one.
                        If dg_table.GetDataTable.Rows.Count > row_index Then
                            m_listShownRecords.Add(param_index)
                            row_index += 1
                        End If
                    End If
                Next
            End With
            ' The total equals the number of grid rows added, not the number of records.
            m_intTableTotalRows = row_index
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            ' On an exception the error is logged; rows and list entries added before the failure
            ' remain.
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", m_intControllerID, 0, ex.ToString())
        End Try
    End Sub
	''' <summary>
	''' Compares a list item with SearchedValue by its runtime type. Strings compare
	''' case-insensitively, a combo_def compares its grid_row, and anything else uses '='. A
	''' non-match returns False.
	''' </summary>
	Private Function FindValueIndexInArray(ByVal s As Object) As Boolean
		Select Case s.GetType().Name
			Case "String"
				If (s.ToLower = SearchedValue.ToLower) Then
					Return True
				End If
			Case "combo_def"
				If (CType(s, DalnoMex.combo_def).grid_row = SearchedValue) Then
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
    ''' Filters the data table for rows whose Column3 equals param_name. It returns column 1 of the
    ''' param_index-th match and passes that row's column 3 out through param_row_number. If fewer
    ''' rows match, indexing the result throws.
    ''' </summary>
    Private Function GetValueFromGridByName(ByVal dg_table As datagridTable, _
                                            ByVal param_name As String, _
                                            Optional ByVal param_index As Integer = 0, _
                                            Optional ByRef param_row_number As Integer = 0) As Object
        Dim row As Data.DataRow() 'arary of rows
        GetValueFromGridByName = Nothing
        row = dg_table.GetDataTable.Select("Column3='" & param_name & "'") 'find by name
        GetValueFromGridByName = row(param_index)(1)
        param_row_number = row(param_index)(3)
    End Function

    ''' <summary>
    ''' Same lookup as GetValueFromGridByName, but it returns only column 3, the stored row number.
    ''' It throws when there are fewer than param_index + 1 matches.
    ''' </summary>
    Private Function GetRowNumFromGridByName(ByVal dg_table As datagridTable, _
                                            ByVal param_name As String, _
                                            Optional ByVal param_index As Integer = 0) As Object 'This row # is contained in table 1 but it is not actulay displayed to user
        Dim row As Data.DataRow() 'arary of rows
        GetRowNumFromGridByName = Nothing
        row = dg_table.GetDataTable.Select("Column3='" & param_name & "'") 'find by name
        GetRowNumFromGridByName = row(param_index)(3)
    End Function

    ''' <summary>
    ''' Copies edited grid values back into the records, using the row each record got in the last
    ''' grid build. Each conversion reverses the one used for display. Any exception sets
    ''' AbortTransmit, but records already processed keep their new values.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try
            For param_index As Short = 0 To m_listStructAlarmSetting.Count - 1
                m_objAlarmSettingParameters = m_listStructAlarmSetting.Item(param_index)
                ' Both checks are needed: IsDisplay could have changed, and a displayed record may
                ' still have received no grid row.
                If m_listStructAlarmSetting.Item(param_index).IsDisplay = 1 AndAlso m_listShownRecords.Contains(param_index) Then
                    Select Case m_objAlarmSettingParameters.Title
                        Case 0
                            Select Case m_listStructAlarmSetting.Item(param_index).Type
                                Case EnumAlarmSettingTableVer8_Layers.ISR_FLOAT, EnumAlarmSettingTableVer8_Layers.INT
                                    ' WeightToTransmit reverses the WeightToView used when these
                                    ' rows were built.
                                    m_objAlarmSettingParameters.Value = WeightToTransmit(CType(dg_table(m_objAlarmSettingParameters.row, 1), Single))
                                Case EnumAlarmSettingTableVer8_Layers.PSI_FLOAT, EnumAlarmSettingTableVer8_Layers.PSI_ISR_FLOAT 'PSI      
                                    m_objAlarmSettingParameters.Value = PsiToTransmit(CType(dg_table(m_objAlarmSettingParameters.row, 1), Single))
                                Case EnumAlarmSettingTableVer8_Layers.PREV_NUM_PLP, EnumAlarmSettingTableVer8_Layers.NUM_PLP
                                    ' The same controller check as the grid build applies, so on
                                    ' other controllers the received value is kept.
                                    If m_enumPlatinumType = ControllerType.DIXELL_16R Or m_enumPlatinumType = ControllerType.DIXELL_18R Then
                                        m_objAlarmSettingParameters.Value = CType(dg_table(m_objAlarmSettingParameters.row, 1), Single)
                                    End If
                                Case Else
                                    m_objAlarmSettingParameters.Value = CType(dg_table(m_objAlarmSettingParameters.row, 1), Single)
                            End Select
                        Case 2
                            ' Combo values are read from the display grid, not from the data
                            ' table, and converted to Single.
                            m_objAlarmSettingParameters.Value = CType(dg_display(m_objAlarmSettingParameters.row, 1), Single)
                        Case 3 'time
                            Select Case m_objAlarmSettingParameters.Type
                                Case EnumAlarmSettingTableVer8_Layers.DELAY_TIL_RUN, EnumAlarmSettingTableVer8_Layers.CRITICAL_DELAY_TIL_RUN
                                    If m_enumPlatinumType = ControllerType.DIXELL_16R Or m_enumPlatinumType = ControllerType.DIXELL_18R Then
                                        m_objAlarmSettingParameters.Value = FromTimeToNum(dg_table(m_objAlarmSettingParameters.row, 1))
                                    End If
                                Case Else
                                    m_objAlarmSettingParameters.Value = FromTimeToNum(dg_table(m_objAlarmSettingParameters.row, 1))
                            End Select

                        Case 4
                            m_objAlarmSettingParameters.Value = TempToTransmit(CType(dg_table(m_objAlarmSettingParameters.row, 1), Single))
                        Case 5
                            m_objAlarmSettingParameters.Value = DiffToTransmit(CType(dg_table(m_objAlarmSettingParameters.row, 1), Single))
                    End Select
                End If

                ' Every record is stored back, even unchanged ones, because the working copy was
                ' taken from the list at the top of the loop.
                m_listStructAlarmSetting.Item(param_index) = m_objAlarmSettingParameters

            Next
        Catch ex As Exception
            WriteErrorToFile("NewAlaramSetting", "UpdateStruct", m_intControllerID, 0, ex.ToString)
            AbortTransmit = True
        End Try
    End Sub
#End Region

End Class
