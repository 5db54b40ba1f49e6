' Exchanges a controller's alarm-setting table as fixed-size records and shows the displayed ones
' as a two-column name/value grid. CopyDataForReceive unpacks the received buffer into
' m_listStructAlarmSetting. ConvertDataFromStructureToDataTableLayers then adds one grid row for
' each displayed record whose Title and Type select a row, stores that grid row in the record, and
' collects the header, combo and decimal row indexes that PrepareGridForDisplay applies later.
' UpdateStruct reads edited cells back into the records through their stored row, and
' CopyDataForTransmit packs every record, hidden ones included, in controller order. The record
' count comes from the TableSize setter, which needs InitializeTable to have set the record size
' first.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports System.Data
Imports System.Windows.Forms
''' <summary>
''' Title works as a row-kind code: 0 numeric, 1 header, 2 combo, 3 time, 4 temperature and 5 angle
''' difference. The grid-building path and UpdateStruct must branch on it the same way, or values
''' are read back from the wrong cell type.
''' </summary>
Public Class AlarmSettingTableVer6Layers
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Holds all records, displayed and hidden, in controller order. Index j here is the controller
    ''' record index.
    ''' </summary>
    Protected m_listStructAlarmSetting As New List(Of AlarmSetting_Struct)

    Private m_objSysAlarmSetting As Ralsator.Sys_Alarm_Setting
    Private m_objAlarmSettingParameters As AlarmSetting_Struct
    Private header_rows() As Byte
    ''' <summary>
    ''' Grid row indexes to style as header rows, filled for Title 1 records during conversion and
    ''' applied by PrepareGridForDisplay.
    ''' </summary>
    Private header_rows_list As New List(Of Integer)
    Private Structure combo_def
        Public grid_row As Integer
        Public nof_combo_rows As Integer
        Public type As String
        Public name As String
    End Structure
    ''' <summary>
    ''' Filled with DalnoMex.combo_def entries by define_grid_cell_combo during conversion;
    ''' PrepareGridForDisplay casts each entry back to that type to build the combo cells.
    ''' </summary>
    Private combo_rows As New List(Of Object)
    ''' <summary>
    ''' Grid row indexes that PrepareGridForDisplay formats with one decimal, for example 3 shows as
    ''' "3.0".
    ''' </summary>
    Private Decimal_rows As New List(Of Object)
    ''' <summary>
    ''' Grid row indexes formatted with two decimals, used for the pressure rows, for example 3
    ''' shows as "3.00".
    ''' </summary>
    Private LongDecimal_rows As New List(Of Object)

    Private m_intRowIndexForCombo As Integer = 0
    Private m_intRowIndexForHeader As Integer = 0
    Private m_intRowIndexForDecimal As Integer = 0
    Private m_listIntTypesCount As New List(Of EnumAlarmSettingTableVer6_Layers)
    ''' <summary>
    ''' Controller record indexes that received a grid row, in grid order, so position k holds the
    ''' record shown on grid row k.
    ''' </summary>
    Private m_listShownRecords As New List(Of Integer)
    ''' <summary>
    ''' Number of records to read on receive, derived in the TableSize setter.
    ''' </summary>
    Private m_intMaxAlarmsParameter As Integer
    Private Local_Total_Row As Integer

    ''' <summary>
    ''' The command ID is kept as given. Reading the table size from the controller is what lets the
    ''' TableSize setter derive the record count.
    ''' </summary>
    Public Sub New()

        MyBase.New()
        Me.m_intTableCommandID = 59
        _ShowColumnsHeader = False
        Me.enable_send_to = True
        Me.m_boolReadTableSizeFromController = True
    End Sub

    ''' <summary>
    ''' Besides storing the byte size, the setter derives how many records the buffer holds. It does
    ''' so only once InitializeTable has set m_intRecordSize; otherwise the count keeps its previous
    ''' value, 0 at first.
    ''' </summary>
    Public Overrides Property TableSize() As Integer
        Get
            Return MyBase.TableSize
        End Get
        Set(ByVal value As Integer)
            Me.m_intTotalTableDataSize = value
            'update helper values, now when you have the table size
            'these values will be used in updatestruct when transmitting
            If Me.m_boolReadTableSizeFromController = True And Me.m_intRecordSize > 0 Then
                ' The "/" gives a Double that is rounded into the Integer, for example 400 / 20 =
                ' 20, while 410 / 20 = 20.5 rounds to 20 (ties go to the even number).
                Me.m_intMaxAlarmsParameter = Me.m_intTotalTableDataSize / Me.m_intRecordSize
            End If
        End Set
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Me.m_objAlarmSettingParameters = New AlarmSetting_Struct

        ' One byte less than Utilities.sizeof reports. The Byte field row is the one struct field
        ' that the converters never copy.
        Me.m_intRecordSize = Utilities.sizeof(Me.m_objAlarmSettingParameters) - 1

    End Sub

    ''' <summary>
    ''' Rebuilds the whole record list from conv_buf, reading m_intMaxAlarmsParameter records in
    ''' controller order. If a conversion throws, the list keeps the records completed so far and
    ''' the exception is dropped.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()

        ' The buffer is read from index 1, and the same conv_index is passed to every call so that
        ' each field follows the previous one.
        Dim conv_index As Integer = 1
        m_listStructAlarmSetting.Clear()
        Try
            ' Each record gets a fresh struct so that values from the previous record cannot carry
            ' over.
            For i As Integer = 0 To m_intMaxAlarmsParameter - 1
                Me.m_objAlarmSettingParameters = New AlarmSetting_Struct
                Utilities.ElementConverterA(conv_buf, Me.m_objAlarmSettingParameters.Type, DataDirection.FromConvBufToParam, conv_index)
                Utilities.ElementConverterA(conv_buf, Me.m_objAlarmSettingParameters.Num, DataDirection.FromConvBufToParam, conv_index)
                Utilities.ElementConverterA(conv_buf, Me.m_objAlarmSettingParameters.Value, DataDirection.FromConvBufToParam, conv_index)
                Utilities.ElementConverterA(conv_buf, Me.m_objAlarmSettingParameters.Title, DataDirection.FromConvBufToParam, conv_index)
                Utilities.ElementConverterA(conv_buf, Me.m_objAlarmSettingParameters.IsDisplay, DataDirection.FromConvBufToParam, conv_index)

                ' All records are kept so that hidden ones are written back on transmit in their
                ' own slots. Only records with IsDisplay = 1 get grid rows.
                Me.m_listStructAlarmSetting.Add(Me.m_objAlarmSettingParameters)
            Next

            conv_index = 67
            Exit Sub

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Packs every record in the list back into conv_buf, with the same fields in the same order as
    ''' CopyDataForReceive, so each record returns to its own slot. Hidden records go out with their
    ''' received values.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()

        Dim conv_index As Integer = 1
        Try
            ' Records are written in list order, i.e. all records in controller order, from index
            ' 1.
            For i As Integer = 0 To Me.m_listStructAlarmSetting.Count - 1
                Me.m_objAlarmSettingParameters = Me.m_listStructAlarmSetting.Item(i)
                Utilities.ElementConverterA(conv_buf, Me.m_objAlarmSettingParameters.Type, DataDirection.FromParamToConvBuf, conv_index)
                Utilities.ElementConverterA(conv_buf, Me.m_objAlarmSettingParameters.Num, DataDirection.FromParamToConvBuf, conv_index)
                Utilities.ElementConverterA(conv_buf, Me.m_objAlarmSettingParameters.Value, DataDirection.FromParamToConvBuf, conv_index)
                Utilities.ElementConverterA(conv_buf, Me.m_objAlarmSettingParameters.Title, DataDirection.FromParamToConvBuf, conv_index)
                Utilities.ElementConverterA(conv_buf, Me.m_objAlarmSettingParameters.IsDisplay, DataDirection.FromParamToConvBuf, conv_index)
            Next
            Exit Sub
        Catch ex As Exception
        End Try
    End Sub

    'the grid is initialized as string grid, specific columns (like combo columns) should be initialized her

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        'set display columns alignmet
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        'disable editing parameter names
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        Dim i As Integer
        ' combo_rows entries are cast to DalnoMex.combo_def. The nested combo_def
        ' structure of this class is a different type.
        Dim c_def As DalnoMex.combo_def
        ' Each combo row's value cell is first replaced by a combo box cell; the next loop fills
        ' the item lists of these cells.
        For i = 0 To combo_rows.Count - 1
            c_def = combo_rows(i)
            Dim combo_cell As New DataGridViewComboBoxCell
            dg_display.CellPresentation(c_def.grid_row, 1) = combo_cell
        Next


        ' Item texts use the same language key prefixes as the cell texts written during
        ' conversion, so a row's initial text matches one of its list items.
        For i = 0 To combo_rows.Count - 1
            c_def = combo_rows(i)
            ' The bound is inclusive: nof_combo_rows of 1 gives two items with suffixes 0 and 1
            ' (PP_Yes_No0, PP_Yes_No1), and 7 gives eight items, 0 to 7.
            For j As Integer = 0 To c_def.nof_combo_rows
                ' For WeekDays, the key suffix is the WeekDays enum name of j rather than the
                ' number itself.
                If c_def.name = "WeekDays" Then
                    dg_display.ComboCellList(c_def.grid_row, 1) = Language(c_def.name & "_" & CType(j, WeekDays).ToString())
                ElseIf c_def.name = "COMBO_NO_YES" Then
                    dg_display.ComboCellList(c_def.grid_row, 1) = Language("PP_Yes_No" & j)
                ElseIf c_def.name = "Related" Then
                    dg_display.ComboCellList(c_def.grid_row, 1) = Language("PP_Related" & j)
                ElseIf c_def.name = "PerMinOrHour" Then
                    dg_display.ComboCellList(c_def.grid_row, 1) = Language("PP_PerMinOrHour" & j)
                Else
                    dg_display.ComboCellList(c_def.grid_row, 1) = Language(c_def.name & j)
                End If
            Next
        Next

        'define header rows
        For i = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list(i), 0)
        Next

        ' Decimal and long-decimal rows are only formatted here; the value conversion was done
        ' when the rows were built.
        For i = 0 To Decimal_rows.Count - 1
            dg_display.CellFormat(Decimal_rows(i), 1) = "{0:0.0}"
        Next
        For i = 0 To LongDecimal_rows.Count - 1
            dg_display.CellFormat(LongDecimal_rows(i), 1) = "{0:0.00}"
        Next

        Return True

    End Function


    ''' <summary>
    ''' Only name and value are shown. Columns 2 and 3 hold the lookup key and the grid row index
    ''' that the name-based lookups use.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 5
        Me.m_intNumberOFColumnsToDisplay = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ConvertDataFromStructureToDataTableLayers(dg_table)
    End Sub

    ''' <summary>
    ''' Grid row counter i is kept apart from record index j, because hidden records and records
    ''' whose case adds no row must not use up a grid row.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableLayers(ByRef dg_table As datagridTable)

        Dim i As Integer = 0
        Dim lNofDecimal As Integer = 0
        Dim lNofLongDecimal As Integer = 0
        ' The map is rebuilt on every conversion so that UpdateStruct matches only the rows of the
        ' current grid.
        m_listShownRecords.Clear()

        Try
            With dg_table

                For j As Short = 0 To Me.m_listStructAlarmSetting.Count - 1 Step 1

                    m_objAlarmSettingParameters = Me.m_listStructAlarmSetting.Item(j)
                    If (Me.m_listStructAlarmSetting.Item(j).IsDisplay = 1) Then
                        ' Taking the row count before the Select lets the code tell afterwards
                        ' whether any case actually added a row.
                        Dim rowsBefore As Integer = .GetDataTable.Rows.Count

                        Select Case m_objAlarmSettingParameters.Title
                            Case 0
                                Select Case m_listStructAlarmSetting.Item(j).Type
                                    Case EnumAlarmSettingTableVer6_Layers.COMP_DUCT_PRESS
                                        ' Num is zero-based while the shown label is one-based:
                                        ' Num 0 appears as "... 1".
                                        .AddRow() : .Item(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString) & " " & m_objAlarmSettingParameters.Num + 1
                                        .Item(i, 1) = String.Format(m_listStructAlarmSetting.Item(j).Value, "0")
                                        .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString & " " & m_objAlarmSettingParameters.Num + 1
                                        .Item(i, 3) = i

                                    Case EnumAlarmSettingTableVer6_Layers.LOADANDUNLOAD_HOURS
                                        ' The translated text carries a "#" placeholder that is
                                        ' replaced by Num + 1, so for Num 2 the "#" becomes "3".
                                        .AddRow() : .Item(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString).ToString.Replace("#", (m_objAlarmSettingParameters.Num + 1).ToString)
                                        .Item(i, 1) = WeightToView(m_listStructAlarmSetting.Item(j).Value, True)
                                        .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString & " " & m_objAlarmSettingParameters.Num + 1
                                        .Item(i, 3) = i

                                    Case EnumAlarmSettingTableVer6_Layers.BUSINESS_LOGIC_PARAM1TH
                                        .AddRow() : .Item(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(i, 1) = WeightToView(m_listStructAlarmSetting.Item(j).Value, True)
                                        .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(i, 3) = i

                                    ' These types show their value as it is received and are
                                    ' registered for one-decimal formatting.
                                    Case EnumAlarmSettingTableVer6_Layers.CIRCUIT_NUMBER, EnumAlarmSettingTableVer6_Layers.DICHANNELNUMBER, _
                                          EnumAlarmSettingTableVer6_Layers.GENMDPRELAYNUM, EnumAlarmSettingTableVer6_Layers.SETPOINTKW, EnumAlarmSettingTableVer6_Layers.TEMP_INCHES_TO_MOTOR_START

                                            .AddRow() : .Item(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                            .Item(i, 1) = String.Format(m_listStructAlarmSetting.Item(j).Value, "0:0.0")
                                            .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                            Decimal_rows.Insert(increase(lNofDecimal), i)

                                            .Item(i, 3) = i

                                    Case EnumAlarmSettingTableVer6_Layers.COMP_DISCH_PRESS, EnumAlarmSettingTableVer6_Layers.SOR_GOOD_PRESS
                                        ' The unit suffix follows length_unit: "(BAR)" by default
                                        ' and "(PSI)" for US_Adapted, and the value itself goes
                                        ' through PsiToView.
                                        .AddRow() : Dim param As String = " (BAR)"
                                        If CType(Me.length_unit, LengthUnits) = LengthUnits.US_Adapted Then
                                            param = " (PSI)"
                                        End If
                                        .Item(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString) & param
                                        .Item(i, 1) = PsiToView(m_listStructAlarmSetting.Item(j).Value)
                                        .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString

                                        LongDecimal_rows.Insert(increase(lNofLongDecimal), i)

                                        .Item(i, 3) = i
                                    Case Else
                                        .AddRow() : .Item(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(i, 1) = String.Format(m_listStructAlarmSetting.Item(j).Value, "0")
                                        .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(i, 3) = i
                                End Select

                            ' Header rows carry only a translated title with an empty value, and
                            ' they get no key or row index in columns 2 and 3.
                            Case 1 'define header column
                                .AddRow()

                                header_rows_list.Insert(increase(m_intRowIndexForHeader), i)

                                .Item(i, 0) = Language("AlarmSetParametersHeader_" & m_objAlarmSettingParameters.Type.ToString)
                                .Item(i, 1) = ""

                            ' A combo type not listed below adds no row; the row-count check after
                            ' the Select then leaves i and the shown-record map unchanged.
                            Case 2 'define combo column
                                Select Case m_objAlarmSettingParameters.Type

                                    Case EnumAlarmSettingTableVer6_Layers.SENSORLOCATION
                                        .AddRow() : .Item(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        ' The cell text is the translation of prefix plus stored
                                        ' value, for example value 1 gives key "PP_PerMinOrHour1",
                                        ' which matches the list item built for the "PerMinOrHour"
                                        ' combo.
                                        .Item(i, 1) = Language("PP_PerMinOrHour" & m_objAlarmSettingParameters.Value)
                                        .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(i, 3) = i
                                        define_grid_cell_combo(i, 1, "PerMinOrHour", combo_rows, Nothing, Nothing)

                                    Case EnumAlarmSettingTableVer6_Layers.WEEKDAYSTH
                                        .AddRow() : .Item(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        ' The value is narrowed to a Byte and mapped to a WeekDays
                                        ' enum name, matching the "WeekDays_" keys used for the
                                        ' combo items.
                                        .Item(i, 1) = Language("WeekDays_" & CType(CByte(m_objAlarmSettingParameters.Value), WeekDays).ToString)
                                        .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(i, 3) = i
                                        define_grid_cell_combo(i, 7, "WeekDays", combo_rows, Nothing, Nothing)

                                    Case EnumAlarmSettingTableVer6_Layers.GENMDPRELAYNC, EnumAlarmSettingTableVer6_Layers.GENMDPRELAYNO
                                        .AddRow() : .Item(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(i, 1) = Language("PP_Related" & m_objAlarmSettingParameters.Value)
                                        .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(i, 3) = i
                                        define_grid_cell_combo(i, 2, "Related", combo_rows, Nothing, Nothing)


                                    Case EnumAlarmSettingTableVer6_Layers.ENABLE_DISABLE_FUNCTION, EnumAlarmSettingTableVer6_Layers.ENABLE_SATPRES, EnumAlarmSettingTableVer6_Layers.SETCOMPAUTO

                                        .AddRow() : .Item(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(i, 1) = Language("PP_Yes_No" & m_objAlarmSettingParameters.Value)
                                        ' Unlike the other rows, the lookup key here ends in the
                                        ' numeric Type value rather than its enum name.
                                        .Item(i, 2) = "AlarmSetParameters_" & CInt(m_objAlarmSettingParameters.Type)
                                        .Item(i, 3) = i
                                        define_grid_cell_combo(i, 1, "COMBO_NO_YES", combo_rows, Nothing, Nothing)


                                End Select

                            Case 3
                                Select Case m_objAlarmSettingParameters.Type

                                    Case EnumAlarmSettingTableVer6_Layers.ACTIVE_END_OF_PERIOD_HOUR, EnumAlarmSettingTableVer6_Layers.DELAY_START_TIME_HOUR
                                        ' These two time types are shown only for a PT_IP
                                        ' controller; for any other controller, no row is added
                                        ' and UpdateStruct leaves their values as received.
                                        If Me.m_enumPlatinumType = ControllerType.PT_IP Then   '1115 
                                            .AddRow() : .Item(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                            .Item(i, 1) = FromNumToTime(m_listStructAlarmSetting.Item(j).Value)
                                            .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                            .Item(i, 3) = i
                                        End If
                                    Case Else
                                        .AddRow() : .Item(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(i, 1) = FromNumToTime(m_listStructAlarmSetting.Item(j).Value)
                                        .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(i, 3) = i
                                End Select
                            ' Temperature rows are converted for the view by TempToView and shown
                            ' with one decimal.
                            Case 4 'temp

                                .AddRow() : .Item(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                .Item(i, 1) = TempToView(m_listStructAlarmSetting.Item(j).Value, True)
                                .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                Decimal_rows.Insert(increase(lNofDecimal), i)

                                .Item(i, 3) = i

                            ' Angle rows use DiffToView and one-decimal formatting, with no
                            ' temperature conversion.
                            Case 5 '5 - angle (degree, no temp conversion
                                .AddRow() : .Item(i, 0) = Language("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                .Item(i, 1) = DiffToView(m_listStructAlarmSetting.Item(j).Value)
                                .Item(i, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                Decimal_rows.Insert(increase(lNofDecimal), i)

                                .Item(i, 3) = i

                        End Select

                        ' The grid row is recorded in the struct and written back to the list,
                        ' because the list holds structure copies. The record index is mapped, and
                        ' i advances only when a row was really added.
                        If .GetDataTable.Rows.Count > rowsBefore Then
                            ' The row is stored as a Byte, so it can hold grid rows 0 to 255.
                            m_objAlarmSettingParameters.row = i
                            Me.m_listStructAlarmSetting.Item(j) = m_objAlarmSettingParameters
                            m_listShownRecords.Add(j)
                            i += 1
                        End If

                    End If

                Next

                ' i counts the grid rows added.
                Me.m_intTableTotalRows = i

                Me.UpdateHelpArray(dg_table)

            End With



        Catch ex As Exception
            ' A failure is logged to file; rows already added stay in the grid, and
            ' m_intTableTotalRows is not updated.
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", m_intControllerID, 0, ex.ToString, 0, False, "", False)
        End Try

    End Sub
    ''' <summary>
    ''' Type, Num, Value, Title and IsDisplay are exchanged with the controller. row is local only,
    ''' holding the grid row set during conversion.
    ''' </summary>
    Public Structure AlarmSetting_Struct
        Public Type As EnumAlarmSettingTableVer6_Layers
        Public Num As Integer
        Public Value As Single
        Public Title As Short
        Public IsDisplay As Short
        Public row As Byte
    End Structure
    ''' <summary>
    ''' Compares s with SearchedValue according to the runtime type name: strings match without
    ''' regard to case, combo_def entries match by grid_row, and anything else uses "=". Its
    ''' signature fits as a match predicate for list searches.
    ''' </summary>
    Private Function FindValueIndexInArray(ByVal s As Object) As Boolean
        Select Case s.GetType.Name

            Case Is = "String"
                If (s.ToLower = SearchedValue.ToLower) Then
                    Return True
                Else
                    Return False
                End If
            Case Is = "combo_def"
                If CType(s, DalnoMex.combo_def).grid_row = SearchedValue Then
                    Return True
                Else
                    Return False
                End If
            Case Else
                If s = SearchedValue Then
                    Return True
                Else
                    Return False
                End If

        End Select
    End Function

    ''' <summary>
    ''' Finds grid rows by their key in the filter column, doubling single quotes as DataTable
    ''' filter syntax requires. Returns the value in column 1 of the param_index-th match and passes
    ''' that row's stored index out through param_row_number.
    ''' </summary>
    Private Function GetValueFromGridByName(ByVal dg_table As datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0, Optional ByRef param_row_number As Integer = 0) As Object
        'The Select method returns an array of matching DataRow objects 
        Dim dr = dg_table.GetDataTable.Select("Column3='" & Replace(param_name, "'", "''") & "'")

        ' With no match, or fewer matches than param_index + 1, indexing the empty result throws.
        Dim ret_value As Object = dr(param_index).Item(1)
        param_row_number = dr(param_index).Item(3)
        Return ret_value
    End Function

    ''' <summary>
    ''' Same lookup as GetValueFromGridByName, but it returns only the stored row index from column
    ''' 3.
    ''' </summary>
    Private Function GetRowNumFromGridByName(ByVal dg_table As datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0) As Object
        'The Select method returns an array of matching DataRow objects 
        Dim dr = dg_table.GetDataTable.Select("Column3='" & Replace(param_name, "'", "''") & "'")

        Return dr(param_index).Item(3)
    End Function

    ''' <summary>
    ''' Writes edited grid values back into the records through the row stored during conversion,
    ''' converting each value back from view units according to Title and Type. On any exception,
    ''' AbortTransmit is set so the caller can stop sending.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Short

        Try
            For i = 0 To Me.m_listStructAlarmSetting.Count - 1 Step 1
                Me.m_objAlarmSettingParameters = Me.m_listStructAlarmSetting.Item(i)
                ' Only records that received a grid row in the current conversion are read. A
                ' record with IsDisplay = 1 whose case added no row has no valid row, so it keeps
                ' its received value.
                If (Me.m_listStructAlarmSetting(i).IsDisplay = 1) AndAlso m_listShownRecords.Contains(i) Then
                    Select Case m_objAlarmSettingParameters.Title
                        Case 0
                            Select Case m_listStructAlarmSetting.Item(i).Type
                                Case EnumAlarmSettingTableVer6_Layers.LOADANDUNLOAD_HOURS, EnumAlarmSettingTableVer6_Layers.BUSINESS_LOGIC_PARAM1TH
                                    ' These types were shown through WeightToView, so the cell
                                    ' text is parsed as a Single and converted back by
                                    ' WeightToTransmit.
                                    m_objAlarmSettingParameters.Value = WeightToTransmit(CSng((dg_table.Item(CInt(m_objAlarmSettingParameters.row), 1))))
                                Case EnumAlarmSettingTableVer6_Layers.COMP_DISCH_PRESS, EnumAlarmSettingTableVer6_Layers.SOR_GOOD_PRESS

                                    ' Pressure was shown through PsiToView, so PsiToTransmit
                                    ' converts the edited value back.
                                    m_objAlarmSettingParameters.Value = PsiToTransmit(CSng((dg_table.Item(CInt(m_objAlarmSettingParameters.row), 1))))
                                Case Else
                                    m_objAlarmSettingParameters.Value = CType((dg_table.Item(CInt(m_objAlarmSettingParameters.row), 1)), Single)
                            End Select

                        Case 2 'case 2 is combo values
                            ' Combo values are read from the display grid rather than the data
                            ' table. Header rows (Title 1) fall through the Select and keep their
                            ' value.
                            m_objAlarmSettingParameters.Value = dg_display.Item(CInt(m_objAlarmSettingParameters.row), 1)
                        Case 3 ' case 3 is time 
                            Select Case m_objAlarmSettingParameters.Type
                                Case EnumAlarmSettingTableVer6_Layers.DELAY_START_TIME_HOUR, EnumAlarmSettingTableVer6_Layers.ACTIVE_END_OF_PERIOD_HOUR
                                    ' Both time branches convert the cell text back to a number
                                    ' with FromTimeToNum.
                                    m_objAlarmSettingParameters.Value = FromTimeToNum(dg_table.Item(CInt(m_objAlarmSettingParameters.row), 1))
                                Case Else
                                    m_objAlarmSettingParameters.Value = FromTimeToNum((dg_table.Item(CInt(m_objAlarmSettingParameters.row), 1)))
                            End Select

                        Case 4 'case 4 is temp
                            ' Temperature is converted back from view units with TempToTransmit
                            ' before it is stored.
                            m_objAlarmSettingParameters.Value = TempToTransmit(CSng(dg_table.Item(CInt(m_objAlarmSettingParameters.row), 1)))
                        Case 5
                            m_objAlarmSettingParameters.Value = DiffToTransmit(CSng(dg_table.Item(CInt(m_objAlarmSettingParameters.row), 1)))
                    End Select

                End If
                ' Every record is written back, changed or not, because the list holds structure
                ' copies and changes made to the field would otherwise be lost.
                Me.m_listStructAlarmSetting.Item(i) = m_objAlarmSettingParameters
            Next
        Catch ex As Exception
            ' Records processed before the failure keep their new values, and the rest keep their
            ' old ones.
            AbortTransmit = True
            WriteErrorToFile("NewAlaramSetting", "UpdateStruct", m_intControllerID, 0, ex.ToString, 0, False, "", False)
        End Try
    End Sub

End Class
