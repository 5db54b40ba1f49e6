' Reads the controller's alarm-setting table (command 59) as a run of fixed-size records, shows
' the displayable ones as label and value rows in a two-column grid, and writes edited values
' back. TableSize sets how many records CopyDataForReceive reads into m_listStructAlarmSetting.
' ConvertDataFromStructureToDataTableLayers then builds one grid row per shown record, stores that
' row number in the record, and collects header, combo and decimal row lists for
' PrepareGridForDisplay. UpdateStruct uses the stored row numbers to read edited values back, and
' CopyDataForTransmit writes every record out in its original order. Conversion must therefore run
' after each receive and before any UpdateStruct.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports DalnoMex
Public Class AlarmSettingTableVer5Layers
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Holds every record, displayed or hidden, in buffer order, so its indexes match record
    ''' positions in the controller table.
    ''' </summary>
    Protected m_listStructAlarmSetting As New List(Of AlarmSetting_Struct)

    Private m_objSysAlarmSetting As Ralsator.Sys_Alarm_Setting
    ''' <summary>
    ''' Shared working copy used by every method. AlarmSetting_Struct is a value type, so a change
    ''' made here only reaches the list when it is assigned back, as conversion and UpdateStruct do.
    ''' </summary>
    Private m_objAlarmSettingParameters As AlarmSetting_Struct

    Private header_rows() As Byte
    ''' <summary>
    ''' Grid rows of Title 1 records, filled during conversion and turned into section headers by
    ''' PrepareGridForDisplay.
    ''' </summary>
    Private header_rows_list As New List(Of Integer)
    ''' <summary>
    ''' Combo definitions passed to define_grid_cell_combo during conversion, then read back as
    ''' DalnoMex.combo_def by PrepareGridForDisplay and FindValueIndexInArray.
    ''' </summary>
    Private combo_rows As New List(Of Object)
    ''' <summary>
    ''' Grid rows whose value PrepareGridForDisplay formats with one decimal; LongDecimal_rows below
    ''' holds the rows formatted with two.
    ''' </summary>
    Private Decimal_rows As New List(Of Object)
    Private LongDecimal_rows As New List(Of Object)

    Private m_intRowIndexForCombo As Integer = 0
    ''' <summary>
    ''' Counter passed to increase when header rows are inserted. Unlike the decimal counters, which
    ''' are locals starting at zero on each conversion, this field keeps its value between
    ''' conversions.
    ''' </summary>
    Private m_intRowIndexForHeader As Integer = 0
    Private m_intRowIndexForDecimal As Integer = 0 ' Row Index For Decimal

    Private m_listIntTypesCount As New List(Of EnumAlarmSettingTableVer5_Layers)
    ''' <summary>
    ''' Number of records CopyDataForReceive reads. The TableSize setter derives it, and it stays 0
    ''' until that setter runs with a known record size.
    ''' </summary>
    Private m_intMaxAlarmsParameter As Integer
    ''' <summary>
    ''' Indexes of records marked for display that conversion still left off the grid, so
    ''' UpdateStruct leaves their values unchanged.
    ''' </summary>
    Private m_listNoGridRow As New List(Of Integer)

    ''' <summary>
    ''' Type, Num, Value, Title and IsDisplay are converted in this order to and from the buffer.
    ''' Title picks how conversion renders the value: 0 by Type, 1 as a header, 2 as a combo list, 3
    ''' through FromNumToTime, 4 through TempToView and 5 through DiffToView. Only IsDisplay = 1
    ''' produces a row.
    ''' </summary>
    Public Structure AlarmSetting_Struct
        Dim Type As EnumAlarmSettingTableVer5_Layers
        Dim Num As Integer
        Dim Value As Single
        Dim Title As Short
        Dim IsDisplay As Short
        ''' <summary>
        ''' Grid row assigned during conversion and read by UpdateStruct. The copy routines never
        ''' read or write it.
        ''' </summary>
        Dim row As Byte
    End Structure

    Private Structure combo_def
        Dim grid_row As Integer
        Dim nof_combo_rows As Integer
        Dim type As String
        Dim name As String
    End Structure
    Private Local_Total_Row As Integer

    ''' <summary>
    ''' Uses table command 59, hides column headers, enables sending and takes the table size from
    ''' the controller.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 59
        _ShowColumnsHeader = False
        enable_send_to = True
        m_boolReadTableSizeFromController = True

    End Sub
    ''' <summary>
    ''' The setter derives the record count only when the size comes from the controller and the
    ''' record size is already known. For example, 100 bytes with 20-byte records gives 5. CInt
    ''' rounds rather than truncates, so 110 / 20 = 5.5 gives 6. If InitializeTable has not yet set
    ''' the record size, the count keeps its previous value.
    ''' </summary>
    Public Overrides Property TableSize() As Integer
        Get
            Return MyBase.TableSize
        End Get
        Set(value As Integer)
            m_intTotalTableDataSize = value
            If m_boolReadTableSizeFromController And m_intRecordSize > 0 Then
                m_intMaxAlarmsParameter = CInt(m_intTotalTableDataSize / m_intRecordSize)
            End If
        End Set
    End Property
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_objAlarmSettingParameters = New AlarmSetting_Struct

        ' Record size is one byte less than sizeof reports for the structure, which matches the
        ' one-byte row field that the copy routines never convert.
        m_intRecordSize = sizeof(m_objAlarmSettingParameters) - 1

    End Sub
    Protected Overrides Sub CopyDataForReceive()
        ' The position starts at 1 and is never advanced here, so each ElementConverterA call must
        ' move it past the field it converts for records to follow one another.
        Dim lngConvBufStartPointer As Integer = 1
        m_listStructAlarmSetting.Clear()

        Try
            ' Any exception ends reading. Records added before it stay in the list, and the error is
            ' logged.
            For i = 0 To m_intMaxAlarmsParameter - 1
                ' A fresh structure per record means row starts at 0 until conversion assigns a
                ' real grid row.
                m_objAlarmSettingParameters = New AlarmSetting_Struct
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Type, DataDirection.BufferToGrid, lngConvBufStartPointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Num, DataDirection.BufferToGrid, lngConvBufStartPointer)

                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Value, DataDirection.BufferToGrid, lngConvBufStartPointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Title, DataDirection.BufferToGrid, lngConvBufStartPointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.IsDisplay, DataDirection.BufferToGrid, lngConvBufStartPointer)
                ' Every record is kept, hidden ones included, so indexes into
                ' m_listStructAlarmSetting match record positions in the buffer.
                m_listStructAlarmSetting.Add(m_objAlarmSettingParameters)

            Next
            lngConvBufStartPointer = 64

        Catch ex As Exception
            WriteErrorToFile("NewAlaramSetting", "CopyDataForReceive", m_intControllerID, 0, ex.ToString, 0, False, "", False)
        End Try

    End Sub

    Protected Overrides Sub CopyDataForTransmit()

        Dim k As Integer
        ' Writing starts at position 1, the same place receive started reading.
        Dim lngConvBufStartPointer As Integer = 1

        Try
            ' Every record kept on receive is written one after another from position 1, hidden
            ' records included, so each returns to its original buffer position.
            For k = 0 To m_listStructAlarmSetting.Count - 1
                ' The row field is not written, so the buffer layout matches what receive read.
                m_objAlarmSettingParameters = m_listStructAlarmSetting(k)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Type, DataDirection.GridToBuffer, lngConvBufStartPointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Num, DataDirection.GridToBuffer, lngConvBufStartPointer)

                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Value, DataDirection.GridToBuffer, lngConvBufStartPointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.Title, DataDirection.GridToBuffer, lngConvBufStartPointer)
                ElementConverterA(conv_buf, m_objAlarmSettingParameters.IsDisplay, DataDirection.GridToBuffer, lngConvBufStartPointer)

            Next

        Catch ex As Exception
            WriteErrorToFile("NewAlaramSetting", "CopyDataForTransmit", m_intControllerID, 0, ex.ToString, 0, False, "", False)
            ' Unlike receive, the error is rethrown after logging so the caller learns the
            ' transmit buffer is incomplete.
            Throw
        End Try
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        Dim j As Integer
        ' Column 0 holds labels and column 1 holds values; only the value column stays editable.
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        Dim combo As DalnoMex.combo_def

        ' Every combo cell is created in this first pass, so the second pass only fills lists on
        ' cells that are already combo cells.
        For i = 0 To combo_rows.Count - 1
            combo = DirectCast(combo_rows(i), DalnoMex.combo_def)
            dg_display.CellPresentation(combo.grid_row, 1) = New DataGridViewComboBoxCell
        Next
        For i = 0 To combo_rows.Count - 1
            combo = DirectCast(combo_rows(i), DalnoMex.combo_def)
            ' The loop is inclusive, so nof_combo_rows + 1 entries are added; a count of 2 adds
            ' indexes 0, 1 and 2.
            For j = 0 To combo.nof_combo_rows
                ' Entry keys are built the same way conversion builds the current value's text,
                ' for example "PP_Related" plus the index, so the shown value matches one of the
                ' list entries. Week days use the WeekDays enum name for the index instead of the
                ' number.
                If combo.name = "WeekDays" Then
                    dg_display.ComboCellList(combo.grid_row, 1) = Language.Item(combo.name & "_" & CType(j, WeekDays).ToString)
                Else
                    If combo.name = "COMBO_NO_YES" Then
                        dg_display.ComboCellList(combo.grid_row, 1) = Language.Item("PP_Yes_No" & j)
                    Else
                        If combo.name = "Related" Then
                            dg_display.ComboCellList(combo.grid_row, 1) = Language.Item("PP_Related" & j)
                        Else
                            If combo.name = "PerMinOrHour" Then
                                dg_display.ComboCellList(combo.grid_row, 1) = Language.Item("PP_PerMinOrHour" & j)
                            Else
                                dg_display.ComboCellList(combo.grid_row, 1) = Language.Item(combo.name & j)
                            End If
                        End If

                    End If
                End If
            Next
        Next
        ' Header rows come from Title 1 records and are styled from column 0.
        For i = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list(i), 0)
        Next
        ' Value cells in these rows show one decimal, for example 3 becomes "3.0".
        For i = 0 To Decimal_rows.Count - 1
            dg_display.CellFormat(CInt(Decimal_rows(i)), 1) = "{0:0.0}"
        Next

        ' PSI and BAR rows show two decimals, for example 1.5 becomes "1.50".
        For i = 0 To LongDecimal_rows.Count - 1
            dg_display.CellFormat(CInt(LongDecimal_rows(i)), 1) = "{0:0.00}"
        Next
        PrepareGridForDisplay = True
    End Function

    ''' <summary>
    ''' Conversion fills columns 0 to 3: label, value, lookup key and row number. Only the first two
    ''' are displayed.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ConvertDataFromStructureToDataTableLayers(dg_table)
    End Sub

    ''' <summary>
    ''' Builds one row per shown record. The record index u tracks the buffer position while row
    ''' counts only grid rows, so if record 0 is hidden, record 1 becomes row 0.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableLayers(ByRef dg_table As datagridTable)
        Dim u As Short
        Dim row As Integer = 0
        Dim Decimal_count As Integer = 0
        Dim LongDecimal_count As Integer = 0
        Try
            ' Rebuilt on every conversion because UpdateStruct relies on it matching the rows made
            ' in this pass.
            m_listNoGridRow.Clear()

            With dg_table
                For u = 0 To CShort(m_listStructAlarmSetting.Count - 1)
                    m_objAlarmSettingParameters = m_listStructAlarmSetting(u)
                    ' Hidden records get no row and keep whatever row value they already had.
                    If m_listStructAlarmSetting(u).IsDisplay = 1 Then

                        Select Case m_objAlarmSettingParameters.Title
                            Case 0
                                Select Case m_listStructAlarmSetting(u).Type
                                    Case EnumAlarmSettingTableVer5_Layers.WeightDeviation
                                        dg_table.AddRow()
                                        ' "#" in the language text is replaced by the one-based
                                        ' Num, so Num 0 shows as 1.
                                        .Item(row, 0) = Language.Item("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString).ToString.Replace("#", (m_objAlarmSettingParameters.Num + 1).ToString)
                                        .Item(row, 1) = WeightToView(m_listStructAlarmSetting(u).Value, True)
                                        .Item(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString & " " & (m_objAlarmSettingParameters.Num + 1)
                                        .Item(row, 3) = row
                                    Case EnumAlarmSettingTableVer5_Layers.UnitPressureStandard
                                        dg_table.AddRow()
                                        .Item(row, 0) = Language.Item("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString) & " " & m_objAlarmSettingParameters.Num + 1
                                        ' The Value is passed as the format string, which has no
                                        ' placeholders, so the result is just the Value's own
                                        ' text; for example, 12 gives "12".
                                        .Item(row, 1) = String.Format(m_listStructAlarmSetting(u).Value, "0")
                                        .Item(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString & " " & (m_objAlarmSettingParameters.Num + 1)
                                        .Item(row, 3) = row
                                    Case EnumAlarmSettingTableVer5_Layers.UnitPressureDiff, _
                                        EnumAlarmSettingTableVer5_Layers.OilLevelFailure, _
                                        EnumAlarmSettingTableVer5_Layers.TempFailure, _
                                        EnumAlarmSettingTableVer5_Layers.FloatDecimalNoUnitA, _
                                        EnumAlarmSettingTableVer5_Layers.FloatDecimalNoUnitB
                                        dg_table.AddRow()
                                        .Item(row, 0) = Language.Item("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        ' As above, this yields the Value's plain text, and the
                                        ' one-decimal display comes from the CellFormat that
                                        ' PrepareGridForDisplay applies to Decimal_rows.
                                        .Item(row, 1) = String.Format(m_listStructAlarmSetting(u).Value, "0:0.0")
                                        .Item(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        Decimal_rows.Insert(increase(Decimal_count), row)
                                        .Item(row, 3) = row
                                    Case EnumAlarmSettingTableVer5_Layers.UnitPressurePsiDiff, _
                                        EnumAlarmSettingTableVer5_Layers.UnitPressurePsiLevel
                                        dg_table.AddRow()
                                        ' The label shows BAR unless the length unit is psi; the
                                        ' value itself is converted by PsiToView.
                                        Dim LengthUnitframe As String = " (BAR)"
                                        If length_unit = LengthUnits.psi Then
                                            LengthUnitframe = " (PSI)"
                                        End If
                                        .Item(row, 0) = Language.Item("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString) & LengthUnitframe
                                        .Item(row, 1) = PsiToView(m_listStructAlarmSetting(u).Value)
                                        .Item(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        LongDecimal_rows.Insert(increase(LongDecimal_count), row)
                                        .Item(row, 3) = row
                                    Case Else
                                        dg_table.AddRow()
                                        .Item(row, 0) = Language.Item("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(row, 1) = String.Format(m_listStructAlarmSetting(u).Value, "0")
                                        .Item(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(row, 3) = row
                                End Select

                            Case 1
                                dg_table.AddRow()
                                ' Header rows leave columns 2 and 3 unset, so name lookups cannot
                                ' find them, and UpdateStruct has no Title 1 case, so their values
                                ' never change.
                                header_rows_list.Insert(increase(m_intRowIndexForHeader), row)
                                .Item(row, 0) = Language.Item("AlarmSetParametersHeader_" & m_objAlarmSettingParameters.Type.ToString)
                                .Item(row, 1) = ""

                            Case 2
                                Select Case m_objAlarmSettingParameters.Type
                                    Case EnumAlarmSettingTableVer5_Layers.WeekDayA
                                        dg_table.AddRow()
                                        .Item(row, 0) = Language.Item("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        ' The stored Value is cast to WeekDays and its name picks
                                        ' the language text, matching the week-day combo entries
                                        ' built with indexes 0 to 7.
                                        .Item(row, 1) = Language.Item("WeekDays_" & CType(m_objAlarmSettingParameters.Value, WeekDays).ToString)
                                        .Item(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(row, 3) = row
                                        define_grid_cell_combo(row, 7, "WeekDays", combo_rows, Nothing, Nothing)
                                    Case EnumAlarmSettingTableVer5_Layers.FanOperation_A, _
                                         EnumAlarmSettingTableVer5_Layers.CompressorActivation_A
                                        dg_table.AddRow()
                                        .Item(row, 0) = Language.Item("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        ' The Value becomes the key suffix, so 1 selects
                                        ' "PP_Related1", one of the entries PP_Related0 to
                                        ' PP_Related2.
                                        .Item(row, 1) = Language.Item("PP_Related" & m_objAlarmSettingParameters.Value)
                                        .Item(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(row, 3) = row
                                        define_grid_cell_combo(row, 2, "Related", combo_rows, Nothing, Nothing)
                                    Case EnumAlarmSettingTableVer5_Layers.DigitalInputA, _
                               EnumAlarmSettingTableVer5_Layers.SecurityDelayDemand_A
                                        dg_table.AddRow()
                                        .Item(row, 0) = Language.Item("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)

                                        .Item(row, 1) = Language.Item("PP_Yes_No" & m_objAlarmSettingParameters.Value)
                                        ' Unlike the other rows, this key uses the enum's numeric
                                        ' value, not its name.
                                        .Item(row, 2) = "AlarmSetParameters_" & CInt(m_objAlarmSettingParameters.Type)
                                        .Item(row, 3) = row
                                        define_grid_cell_combo(row, 1, "COMBO_NO_YES", combo_rows, Nothing, Nothing)
                                    Case EnumAlarmSettingTableVer5_Layers.EvaporatorTemperatureProtectionCheckPeriod_A
                                        dg_table.AddRow()
                                        .Item(row, 0) = Language.Item("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)

                                        .Item(row, 1) = Language.Item("PP_PerMinOrHour" & m_objAlarmSettingParameters.Value)
                                        .Item(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(row, 3) = row
                                        define_grid_cell_combo(row, 1, "PerMinOrHour", combo_rows, Nothing, Nothing)
                                    Case Else
                                        ' Continue For skips the row assignment and increment, so
                                        ' the next shown record takes this row number. The index
                                        ' is recorded so UpdateStruct does not read a row that
                                        ' belongs to another record.
                                        m_listNoGridRow.Add(u)
                                        Continue For
                                End Select
                            Case 3
                                Select Case m_objAlarmSettingParameters.Type
                                    Case EnumAlarmSettingTableVer5_Layers.CompressorLowPressureBypassTime_A, _
                                        EnumAlarmSettingTableVer5_Layers.CompressorLowPressureBypassTime_B
                                        ' The bypass-time rows are shown only for the R1115
                                        ' controller type; on other types they are treated like
                                        ' the unknown combo types above.
                                        Select Case m_enumPlatinumType
                                            Case ControllerType.R1115
                                                dg_table.AddRow()
                                                .Item(row, 0) = Language.Item("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                                .Item(row, 1) = FromNumToTime(m_listStructAlarmSetting(u).Value)
                                                .Item(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                                .Item(row, 3) = row
                                            Case Else
                                                m_listNoGridRow.Add(u)
                                                Continue For
                                        End Select
                                    Case Else
                                        dg_table.AddRow()
                                        .Item(row, 0) = Language.Item("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                        .Item(row, 1) = FromNumToTime(m_listStructAlarmSetting(u).Value)
                                        .Item(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                        .Item(row, 3) = row
                                End Select
                            Case 4
                                dg_table.AddRow()
                                .Item(row, 0) = Language.Item("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                ' Temperature rows are converted by TempToView and shown with one
                                ' decimal.
                                .Item(row, 1) = TempToView(m_listStructAlarmSetting(u).Value, True)
                                .Item(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                Decimal_rows.Insert(increase(Decimal_count), row)
                                .Item(row, 3) = row
                            Case 5
                                dg_table.AddRow()
                                .Item(row, 0) = Language.Item("AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString)
                                .Item(row, 1) = DiffToView(m_listStructAlarmSetting(u).Value)
                                .Item(row, 2) = "AlarmSetParameters_" & m_objAlarmSettingParameters.Type.ToString
                                Decimal_rows.Insert(increase(Decimal_count), row)
                                .Item(row, 3) = row
                        End Select
                        ' The grid row is kept in a Byte, so a row above 255 raises an overflow.
                        ' The Catch logs it, and the remaining records are not converted.
                        m_objAlarmSettingParameters.row = CByte(row)
                        m_listStructAlarmSetting(u) = m_objAlarmSettingParameters

                        row += 1
                    End If


                Next
            End With
            ' Records the rows actually built, which can be fewer than the record count.
            m_intTableTotalRows = row
            UpdateHelpArray(dg_table)

        Catch ex As Exception
            WriteErrorToFile("NewAlaramSetting", "ConvertDataFromStructureToDataTable", m_intControllerID, 0, ex.ToString, 0, False, "", False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when s matches SearchedValue: strings compare case-insensitively, combo
    ''' definitions compare by grid_row and other values use late-bound equality. A Nothing argument
    ''' throws on GetType.
    ''' </summary>
    Private Function FindValueIndexInArray(ByVal s As Object) As Boolean

        Dim x As DalnoMex.combo_def
        Select Case s.GetType.Name
            Case "String"
                If s.ToLower = SearchedValue.ToLower Then
                    Return True
                End If
            Case "combo_def"
                x = CType(s, DalnoMex.combo_def)
                If x.grid_row = SearchedValue Then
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
    ''' Finds the row whose key column matches param_name and returns its value (index 1), passing
    ''' back the row number stored at index 3. param_index chooses among duplicate matches, and
    ''' having no match throws on the array index.
    ''' </summary>
    Private Function GetValueFromGridByName(ByVal dg_table As datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0, Optional ByRef param_row_number As Integer = 0) As Object
        Dim return_data As Object
        Dim row_numer As Integer
        Dim dr() As System.Data.DataRow
        Dim q As String = "Column3='" & param_name & "'"
        dr = dg_table.GetDataTable.Select(q)
        return_data = dr(param_index).Item(1)
        row_numer = dr(param_index).Item(3)
        param_row_number = row_numer
        Return return_data
    End Function
    ''' <summary>
    ''' Same lookup as GetValueFromGridByName, but returns only the row number stored at index 3.
    ''' </summary>
    Private Function GetRowNumFromGridByName(ByVal dg_table As datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0) As Object
        Dim return_row As Object
        Dim dr() As System.Data.DataRow
        Dim q As String = "Column3='" & param_name & "'"
        dr = dg_table.GetDataTable.Select(q)

        return_row = dr(param_index).Item(3)
        Return return_row
    End Function

    ''' <summary>
    ''' Reads each shown record's value from the grid row stored during conversion and converts it
    ''' back to controller units. Any error sets AbortTransmit so the caller can stop before
    ''' sending.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Dim e As Short

        Try

            For e = 0 To CShort(m_listStructAlarmSetting.Count - 1)
                m_objAlarmSettingParameters = m_listStructAlarmSetting(e)
                ' Records hidden by IsDisplay or left off the grid during conversion keep their
                ' received value.
                If m_listStructAlarmSetting(e).IsDisplay = 1 AndAlso Not m_listNoGridRow.Contains(e) Then
                    Select Case m_objAlarmSettingParameters.Title
                        Case 0
                            Select Case m_listStructAlarmSetting(e).Type
                                Case EnumAlarmSettingTableVer5_Layers.WeightDeviation
                                    ' The cell text is converted to Single first, then
                                    ' WeightToTransmit reverses the WeightToView applied during
                                    ' conversion.
                                    m_objAlarmSettingParameters.Value = WeightToTransmit(CSng(dg_table.Item(m_objAlarmSettingParameters.row, 1)))
                                Case EnumAlarmSettingTableVer5_Layers.UnitPressurePsiDiff, _
                                        EnumAlarmSettingTableVer5_Layers.UnitPressurePsiLevel
                                    m_objAlarmSettingParameters.Value = PsiToTransmit(CSng(dg_table.Item(m_objAlarmSettingParameters.row, 1)))
                                Case Else
                                    m_objAlarmSettingParameters.Value = CSng(dg_table.Item(m_objAlarmSettingParameters.row, 1))
                            End Select
                        Case 2
                            ' Combo rows are read from dg_display, not dg_table.
                            m_objAlarmSettingParameters.Value = CSng(dg_display.Item(m_objAlarmSettingParameters.row, 1))
                        Case 3
                            Select Case m_objAlarmSettingParameters.Type
                                Case EnumAlarmSettingTableVer5_Layers.CompressorLowPressureBypassTime_A, _
                                     EnumAlarmSettingTableVer5_Layers.CompressorLowPressureBypassTime_B
                                    ' Both branches convert the same way, through FromTimeToNum,
                                    ' which reverses the FromNumToTime used during conversion.
                                    m_objAlarmSettingParameters.Value = FromTimeToNum(CStr(dg_table.Item(m_objAlarmSettingParameters.row, 1)))
                                Case Else
                                    m_objAlarmSettingParameters.Value = FromTimeToNum(CStr(dg_table.Item(m_objAlarmSettingParameters.row, 1)))
                            End Select
                        Case 4
                            m_objAlarmSettingParameters.Value = TempToTransmit(CSng(dg_table.Item(m_objAlarmSettingParameters.row, 1)))
                        Case 5
                            m_objAlarmSettingParameters.Value = DiffToTransmit(CSng(dg_table.Item(m_objAlarmSettingParameters.row, 1)))
                    End Select
                End If

                ' Every record is written back, changed or not, keeping the list complete for
                ' CopyDataForTransmit.
                m_listStructAlarmSetting(e) = m_objAlarmSettingParameters
            Next
        Catch ex As Exception
            ' A failure partway leaves earlier records already updated; AbortTransmit signals the
            ' caller not to send them.
            AbortTransmit = True
            WriteErrorToFile("NewAlaramSetting", "UpdateStruct", m_intControllerID, 0, ex.ToString, 0, False, "", False)

        End Try

    End Sub

End Class
