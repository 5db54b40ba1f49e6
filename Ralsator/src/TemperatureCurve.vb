' Keeps a table of up to fifteen day-by-day temperature settings and moves it between a byte
' buffer, an editable grid and a draggable chart. Each public override checks Table_Version, and
' only version 5 has handling. Data comes from conv_buf into temp_curve through CopyData and goes
' into the grid through ConvertDataFromStructureToDataTable. Edits return from the grid through
' UpdateStruct and then to the buffer through CopyData. m_enumVentMode decides whether rows have
' six columns (Day, Vent, Heat, Cool, low and high alarm) or four (Day, Vent, low and high alarm).
' ValueValidation restores rejected edits from help_array and keeps the even temperature columns
' at or below Vent and the odd ones at or above it, and chart drags pass through the same check.
Imports SolnoLio
Imports DalnoMex
Imports DalnoMex.Utilities
Imports Dundas.Charting.WinControl

Public Class TemperatureCurve
    Inherits cPlatinumTable

    ''' <summary>
    ''' Upper bound, not a count: temp_curve holds 16 records, indices 0 to 15, and the grid methods
    ''' use indices 1 to 15 to match the 15 rows set in SetRowsAndColsNum.
    ''' </summary>
    Private Const ARRAY_SIZE As Short = 15

    ''' <summary>
    ''' CopyDataVer5 fills this array from index 0, while the grid methods read and write indices 1
    ''' through 15.
    ''' </summary>
    Private temp_curve(ARRAY_SIZE) As TemperatureCurve_Struct
    ''' <summary>
    ''' Grid remembered by LoadChart so the MouseUp handler can write dragged chart values back into
    ''' it.
    ''' </summary>
    Private my_dt As datagridTable
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 29
        _ShowColumnsHeader = True
        enable_send_to = True
        ' Byte length of one record; CopyDataVer5 steps through conv_buf by the same length.
        m_intRecordSize = Len(temp_curve(0))
        m_boolUseGraph = True
    End Sub
    ''' <summary>
    ''' Dispatches on Table_Version; any version other than 5 leaves both conv_buf and temp_curve
    ''' untouched.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Select Case Table_Version
            Case 5
                CopyDataVer5(data_direction)
        End Select
    End Sub
    ''' <summary>
    ''' Converts every record between conv_buf and temp_curve in the given direction. Positions are
    ''' 1-based and advance by one record length per pass, and the offsets leave two bytes for Day
    ''' and four for each temperature, so Vent starts at +2 and Hi_Alarm at +18. The pass count is
    ''' m_intTotalTableDataSize divided by the stride, rounded up, and it has to stay within the 16
    ''' records of temp_curve.
    ''' </summary>
    Private Sub CopyDataVer5(ByVal data_direction As DataDirection)
        Dim all_bytes_position As Integer
        Dim rec_counter As Integer = 0
        If data_direction = DataDirection.WriteToBuffer Then
            ' This upper bound gives indices 0 to m_intTotalTableDataSize, which covers the
            ' 1-based positions used below; the buffer is only reallocated when writing.
            ReDim conv_buf(m_intTotalTableDataSize)
        End If

        For all_bytes_position = 1 To m_intTotalTableDataSize Step Len(temp_curve(1))
            ElementConverter(conv_buf, temp_curve(rec_counter).Day, data_direction, all_bytes_position)
            ElementConverter(conv_buf, temp_curve(rec_counter).Vent, data_direction, all_bytes_position + 2)
            ElementConverter(conv_buf, temp_curve(rec_counter).Heat, data_direction, all_bytes_position + 6)
            ElementConverter(conv_buf, temp_curve(rec_counter).Cool, data_direction, all_bytes_position + 10)
            ElementConverter(conv_buf, temp_curve(rec_counter).Lo_Alarm, data_direction, all_bytes_position + 14)
            ElementConverter(conv_buf, temp_curve(rec_counter).Hi_Alarm, data_direction, all_bytes_position + 18)
            rec_counter = rec_counter + 1
        Next
    End Sub

    ''' <summary>
    ''' For any version other than 5 no branch returns a value, so the function yields False, the
    ''' Boolean default.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Select Case Table_Version
            Case 5
                Return DisplayDataGridVer5(dg_display)
        End Select
    End Function
    ''' <summary>
    ''' Sets the caption, centres every column and labels the columns from the language table.
    ''' Inhouse mode gets six headers. Any other mode gets four, and the Curve4 and Curve5 texts
    ''' label the two alarm columns, which lines the labels up with the four-column layout of
    ''' UpdateDataGridVer5. Day shows as a whole number and temperatures with one decimal.
    ''' </summary>
    Private Function DisplayDataGridVer5(ByRef dg_display As datagridDisplay) As Boolean
        Dim column_number As Integer

        dg_display.CaptionText = m_strTableCaption
        For column_number = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(column_number) = DataGridViewContentAlignment.MiddleCenter
        Next
        If m_enumVentMode = DalnoMex.VentMode.Inhouse Then
            dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Day").ToString
            dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Temp_Curve1").ToString
            dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_Temp_Curve2").ToString
            dg_display.TheDataGrid.Columns(3).HeaderText = Language("PP_Temp_Curve3").ToString
            dg_display.TheDataGrid.Columns(4).HeaderText = Language("PP_Temp_Curve4").ToString
            dg_display.TheDataGrid.Columns(5).HeaderText = Language("PP_Temp_Curve5").ToString
            dg_display.ColumnFormat(0) = "{0:0}"
            dg_display.ColumnFormat(1) = "{0:0.0}"
            dg_display.ColumnFormat(2) = "{0:0.0}"
            dg_display.ColumnFormat(3) = "{0:0.0}"
            dg_display.ColumnFormat(4) = "{0:0.0}"
            dg_display.ColumnFormat(5) = "{0:0.0}"
        Else
            dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Day").ToString
            dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Temp_CurveS1").ToString
            dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_Temp_Curve4").ToString
            dg_display.TheDataGrid.Columns(3).HeaderText = Language("PP_Temp_Curve5").ToString
            dg_display.ColumnFormat(0) = "{0:0}"
            dg_display.ColumnFormat(1) = "{0:0.0}"
            dg_display.ColumnFormat(2) = "{0:0.0}"
            dg_display.ColumnFormat(3) = "{0:0.0}"
        End If
        Return True
    End Function

    ''' <summary>
    ''' The row count matches the 15 records at indices 1 to 15, and the column count has to agree
    ''' with the mode branches in the display, grid and validation methods.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Select Case Table_Version
            Case 5
                m_intTableTotalRows = 15
                If m_enumVentMode = DalnoMex.VentMode.Inhouse Then
                    m_intTableTotalColumns = 6
                Else
                    m_intTableTotalColumns = 4
                End If
        End Select
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Select Case Table_Version
            Case 5
                UpdateDataGridVer5(dg_table)
        End Select
    End Sub
    ''' <summary>
    ''' Fills grid row r from temp_curve(r + 1). A row whose Day is 0 shows 0.0 in every temperature
    ''' column instead of the converted value. Because IIf evaluates both of its arguments,
    ''' TempToView still runs for those rows. UpdateHelpArray is called only after every cell is
    ''' filled, and ValueValidation later restores rejected edits from help_array.
    ''' </summary>
    Private Sub UpdateDataGridVer5(ByRef dg_table As datagridTable)
        Dim loop_counter As Integer

        If m_enumVentMode = DalnoMex.VentMode.Inhouse Then
            For loop_counter = 1 To m_intTableTotalRows
                dg_table.AddData(temp_curve(loop_counter).Day, loop_counter - 1, 0)
                dg_table.AddData(IIf((temp_curve(loop_counter).Day <> 0), TempToView(temp_curve(loop_counter).Vent, False), 0.0), loop_counter - 1, 1)
                dg_table.AddData(IIf((temp_curve(loop_counter).Day <> 0), TempToView(temp_curve(loop_counter).Heat, False), 0.0), loop_counter - 1, 2)
                dg_table.AddData(IIf((temp_curve(loop_counter).Day <> 0), TempToView(temp_curve(loop_counter).Cool, False), 0.0), loop_counter - 1, 3)
                dg_table.AddData(IIf((temp_curve(loop_counter).Day <> 0), TempToView(temp_curve(loop_counter).Lo_Alarm, False), 0.0), loop_counter - 1, 4)
                dg_table.AddData(IIf((temp_curve(loop_counter).Day <> 0), TempToView(temp_curve(loop_counter).Hi_Alarm, False), 0.0), loop_counter - 1, 5)
            Next
        Else
            ' In the four-column layout Heat and Cool are left out and the alarms move to columns
            ' 2 and 3.
            For loop_counter = 1 To m_intTableTotalRows
                dg_table.AddData(temp_curve(loop_counter).Day, loop_counter - 1, 0)
                dg_table.AddData(IIf((temp_curve(loop_counter).Day <> 0), TempToView(temp_curve(loop_counter).Vent, False), 0.0), loop_counter - 1, 1)
                dg_table.AddData(IIf((temp_curve(loop_counter).Day <> 0), TempToView(temp_curve(loop_counter).Lo_Alarm, False), 0.0), loop_counter - 1, 2)
                dg_table.AddData(IIf((temp_curve(loop_counter).Day <> 0), TempToView(temp_curve(loop_counter).Hi_Alarm, False), 0.0), loop_counter - 1, 3)
            Next
        End If
        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Table_Version
            Case 5
                UpdateStructVer5(dg_table)
        End Select
    End Sub
    ''' <summary>
    ''' Copies grid row r into temp_curve(r + 1) and converts each temperature with TempToTransmit.
    ''' Here the OutHouse test picks the four-column layout and every other mode the six-column one.
    ''' In OutHouse mode Heat and Cool are not written, so they keep whatever values they already
    ''' held.
    ''' </summary>
    Private Sub UpdateStructVer5(ByVal dg_table As datagridTable)
        Dim loop_counter As Integer

        'do according to mode
        If m_enumVentMode = DalnoMex.VentMode.OutHouse Then
            For loop_counter = 1 To m_intTableTotalRows

                ' Day is stored straight from the cell, with no conversion.
                temp_curve(loop_counter).Day = dg_table(loop_counter - 1, 0, -1)
                temp_curve(loop_counter).Vent = TempToTransmit(dg_table(loop_counter - 1, 1, -1))
                temp_curve(loop_counter).Lo_Alarm = TempToTransmit(dg_table(loop_counter - 1, 2, -1))
                temp_curve(loop_counter).Hi_Alarm = TempToTransmit(dg_table(loop_counter - 1, 3, -1))
            Next
        Else
            For loop_counter = 1 To m_intTableTotalRows
                temp_curve(loop_counter).Day = dg_table(loop_counter - 1, 0, -1)
                temp_curve(loop_counter).Vent = TempToTransmit(dg_table(loop_counter - 1, 1, -1))
                temp_curve(loop_counter).Heat = TempToTransmit(dg_table(loop_counter - 1, 2, -1))
                temp_curve(loop_counter).Cool = TempToTransmit(dg_table(loop_counter - 1, 3, -1))
                temp_curve(loop_counter).Lo_Alarm = TempToTransmit(dg_table(loop_counter - 1, 4, -1))
                temp_curve(loop_counter).Hi_Alarm = TempToTransmit(dg_table(loop_counter - 1, 5, -1))
            Next
        End If
    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Select Case Table_Version
            Case 5
                ValueValidationVer5(row_num, col_num, dg_table)
        End Select

    End Sub
    ''' <summary>
    ''' Checks one edited cell against its column's rules. An empty or non-numeric value is replaced
    ''' by the previous value from help_array. Every temperature case returns from inside itself, so
    ''' the range check after the Select handles only column 0 and any column no case names. An
    ''' accepted value is copied to help_array, so a later reject restores to it.
    ''' </summary>
    Private Sub ValueValidationVer5(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim cell_value As Object
        Dim min_value As Object = 0
        Dim max_value As Object = 0
        Dim i As Integer

        cell_value = dg_table(row_num, col_num, -1)

        'if the value empty[on delete button] save last value
        If cell_value.ToString = "" Then
            dg_table(row_num, col_num, -1) = CType(help_array(row_num, col_num), Object)
            Return
        End If
        'check if this is numeric value
        If Not CheckMinus(cell_value) Or Not IsNumeric(cell_value) Then
            dg_table(row_num, col_num, -1) = CType(help_array(row_num, col_num), Object)
            Return
        End If
        If m_enumVentMode = DalnoMex.VentMode.OutHouse Then
            Select Case col_num
                Case 0
                    ' Day range is -2 to 999, checked after the Select. Entering 0 zeroes every
                    ' column of the row in both the grid and help_array, so the temperatures reset
                    ' together with the day.
                    min_value = -2
                    max_value = 999
                    If cell_value = 0 Then
                        For i = 0 To m_intTableTotalColumns - 1
                            dg_table(row_num, i, -1) = 0
                            help_array(row_num, i) = 0
                        Next
                    End If
                Case 1
                    ' Vent accepts 0.5 to 50.0 converted to display units. When accepted, the low
                    ' alarm is pulled down and the high alarm pushed up to meet it: Vent 20.0 with
                    ' a low alarm of 22.0 sets the low alarm to 20.0 as well.
                    min_value = TempToView(0.5, False)
                    max_value = TempToView(50.0, False)
                    If CheckMinMaxValue(cell_value, min_value, max_value) Then
                        If (Val(cell_value) < Val(dg_table(row_num, 2, -1))) Then
                            dg_table(row_num, 2, -1) = cell_value
                            help_array(row_num, 2) = cell_value
                        End If
                        If (Val(cell_value) > Val(dg_table(row_num, 3, -1))) Then
                            dg_table(row_num, 3, -1) = cell_value
                            help_array(row_num, 3) = cell_value
                        End If
                        help_array(row_num, col_num) = cell_value
                        Return
                    Else
                        ShowMinMaxMsg(Language("PB_Message5"), min_value, max_value)
                        dg_table(row_num, col_num, -1) = CType(help_array(row_num, col_num), Object)
                        Return
                    End If
                Case 2
                    min_value = TempToView(0.5, False)
                    ' The upper bound is the Vent cell itself, so the low alarm can be at most
                    ' Vent; the comparison below restores the old value without a message if Vent
                    ' is exceeded.
                    max_value = dg_table(row_num, col_num - 1, -1)
                    If CheckMinMaxValue(cell_value, min_value, max_value) Then
                        If (Val(cell_value) > Val(dg_table(row_num, 1, -1))) Then
                            dg_table(row_num, col_num, -1) = CType(help_array(row_num, col_num), Object)
                            Return
                        End If
                        help_array(row_num, col_num) = cell_value
                        Return
                    Else
                        ShowMinMaxMsg(Language("PB_Message5"), min_value, max_value)
                        dg_table(row_num, col_num, -1) = CType(help_array(row_num, col_num), Object)
                        Return
                    End If
                Case 3
                    ' The lower bound is the current Vent value, so the high alarm may not fall
                    ' below it.
                    min_value = dg_table(row_num, 1, -1)
                    max_value = TempToView(50.0, False)
                    If CheckMinMaxValue(cell_value, min_value, max_value) Then
                        If (Val(cell_value) < Val(dg_table(row_num, 1, -1))) Then
                            dg_table(row_num, col_num, -1) = CType(help_array(row_num, col_num), Object)
                            Return
                        End If
                        help_array(row_num, col_num) = cell_value
                        Return
                    Else
                        ShowMinMaxMsg(Language("PB_Message5"), min_value, max_value)
                        dg_table(row_num, col_num, -1) = CType(help_array(row_num, col_num), Object)
                        Return
                    End If
            End Select
        Else
            Select Case col_num
                Case 0
                    min_value = -2
                    max_value = 999
                    If cell_value = 0 Then
                        For i = 0 To m_intTableTotalColumns - 1
                            dg_table(row_num, i, -1) = 0
                            help_array(row_num, i) = 0
                        Next
                    End If
                Case 1
                    ' Works like the four-column case, but Vent now also drags Heat and the low
                    ' alarm down and Cool and the high alarm up: Vent 18.0 with Heat 20.0 and Cool
                    ' 16.0 makes both 18.0.
                    min_value = TempToView(0.5, False)
                    max_value = TempToView(50.0, False)
                    If CheckMinMaxValue(cell_value, min_value, max_value) Then
                        If (Val(cell_value) < Val(dg_table(row_num, 2, -1))) Then
                            dg_table(row_num, 2, -1) = cell_value
                            help_array(row_num, 2) = cell_value
                        End If
                        If (Val(cell_value) > Val(dg_table(row_num, 3, -1))) Then
                            dg_table(row_num, 3, -1) = cell_value
                            help_array(row_num, 3) = cell_value
                        End If
                        If (Val(cell_value) < Val(dg_table(row_num, 4, -1))) Then
                            dg_table(row_num, 4, -1) = cell_value
                            help_array(row_num, 4) = cell_value
                        End If
                        If (Val(cell_value) > Val(dg_table(row_num, 5, -1))) Then
                            dg_table(row_num, 5, -1) = cell_value
                            help_array(row_num, 5) = cell_value
                        End If
                        help_array(row_num, col_num) = cell_value
                        Return
                    Else
                        ShowMinMaxMsg(Language("PB_Message5"), min_value, max_value)
                        dg_table(row_num, col_num, -1) = CType(help_array(row_num, col_num), Object)
                        Return
                    End If
                    'alarm
                Case 2, 4
                    ' Heat and the low alarm share bounds, from 0.5 in display units up to Vent.
                    min_value = TempToView(0.5, False)
                    max_value = dg_table(row_num, 1, -1)
                    If CheckMinMaxValue(cell_value, min_value, max_value) Then
                        If (Val(cell_value) > Val(dg_table(row_num, 1, -1))) Then
                            dg_table(row_num, col_num, -1) = CType(help_array(row_num, col_num), Object)
                            Return
                        End If
                        help_array(row_num, col_num) = cell_value
                        Return
                    Else
                        ShowMinMaxMsg(Language("PB_Message5"), min_value, max_value)
                        dg_table(row_num, col_num, -1) = CType(help_array(row_num, col_num), Object)
                        Return
                    End If
                Case 3, 5
                    ' Cool and the high alarm share bounds, from Vent up to 50.0 in display units.
                    min_value = dg_table(row_num, 1, -1)
                    max_value = TempToView(50.0, False)
                    If CheckMinMaxValue(cell_value, min_value, max_value) Then
                        If (Val(cell_value) < Val(dg_table(row_num, 1, -1))) Then
                            dg_table(row_num, col_num, -1) = CType(help_array(row_num, col_num), Object)
                            Return
                        End If
                        help_array(row_num, col_num) = cell_value
                        Return
                    Else
                        ShowMinMaxMsg(Language("PB_Message5"), min_value, max_value)
                        dg_table(row_num, col_num, -1) = CType(help_array(row_num, col_num), Object)
                        Return
                    End If
            End Select
        End If

        ' Reached for column 0, which uses the Day range, and for any column no case names, where
        ' both bounds are still 0.
        If CheckMinMaxValue(cell_value, min_value, max_value) = False Then
            ShowMinMaxMsg(Language("PB_Message5"), min_value, max_value)
            dg_table(row_num, col_num, -1) = CType(help_array(row_num, col_num), Object)
        Else
            help_array(row_num, col_num) = cell_value
        End If
    End Sub
    ''' <summary>
    ''' Builds the chart from a copy of the grid's table, and only the MouseUp handler writes back,
    ''' through my_dt. total_series counts the leading rows whose Day strictly increases and stops
    ''' at the first row that does not: days 1, 3, 7, 0 give 3.
    ''' </summary>
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        m_objChart = Nothing
        Dim i As Integer
        Dim my_table As New DataTable
        Dim total_series As Integer = 0
        ' The new DataTable created above is replaced by this copy.
        my_table = dg_table.GetDataTable.Copy

        For i = 0 To my_table.Rows.Count - 1
            If i = 0 Then
                total_series += 1
            ElseIf Val(my_table.Rows(i).Item(0)) > Val(my_table.Rows(i - 1).Item(0)) Then
                total_series += 1
            Else
                Exit For
            End If
        Next
        'create new chart
        m_objChart = New ZalviNo.Chart(my_table, form_title, total_series, file_path, TableCaption, 2, 0)
        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = True
        ' The top of the Y axis is the same 50.0 limit, in display units, that ValueValidation
        ' enforces for temperatures.
        m_objChart.MaxYAxis = TempToView(50.0, False)
        'create chart
        m_objChart.InitializeChart()

        'adjust interval text format for series's points
        For i = 0 To m_objChart.NumberOfSeries - 1
            ' ChangeChartValues formats point values with this same string before comparing them
            ' to grid cells, so the format has to match the grid's one-decimal display.
            m_objChart.SeriesFormat(i) = "0.0"
        Next
        ' Each LoadChart call adds a MouseUp handler to the chart it just created, and replacing
        ' my_dt makes the handler write to the grid of the latest load.
        my_dt = dg_table
        'event handle for mouse change values
        AddHandler m_objChart.ActiveChart.MouseUp, AddressOf ChangeChartValues

        m_objChart.ShowChart()

        Return True
    End Function
    ''' <summary>
    ''' Runs after a mouse drag on the chart. Series i maps to grid column i + 1, and point j maps
    ''' to row j. Each differing point is formatted, written into the grid and passed through
    ''' ValueValidation, which may reject it or move neighbouring columns. Every point of every
    ''' series is then reset from the grid, so rejected or adjusted values snap back on the chart.
    ''' </summary>
    Private Sub ChangeChartValues(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim my_chart As Dundas.Charting.WinControl.Chart = sender
        Dim flag As Boolean = False
        Dim series_num As Integer
        'variables defined for data points and values in a data point
        Dim my_points As DataPointCollection
        Dim my_point As Dundas.Charting.WinControl.DataPoint
        Dim my_values() As Double
        Dim point_num As Integer

        For series_num = 0 To my_chart.Series.Count - 1
            If my_chart.Series(series_num).Enabled = True Then
                my_points = my_chart.Series(series_num).Points

                For point_num = 0 To my_points.Count - 1
                    my_point = my_points(point_num)
                    my_values = my_point.YValues
                    'series_num + 1 because we start from 0 but the first column in series starts from 1
                    'my_values[0] is the y value in analog point
                    If my_dt.Item(point_num, series_num + 1, -1) <> String.Format("{0:" & m_objChart.SeriesFormat(series_num) & "}", my_values(0)) Then

                        my_dt.Item(point_num, series_num + 1, -1) = String.Format("{0:" & m_objChart.SeriesFormat(series_num) & "}", my_values(0))
                        ValueValidation(point_num, series_num + 1, my_dt)
                        flag = True
                    End If
                Next

                ' Scanning stops after the first enabled series with any change, so later series
                ' are not compared in this call.
                If flag = True Then
                    GoTo next_step
                End If
            End If
        Next
next_step:
        For series_num = 0 To my_chart.Series.Count - 1
            For point_num = 0 To my_chart.Series(series_num).Points.Count - 1
                my_point = my_chart.Series(series_num).Points(point_num)
                ' Copies back every series, including disabled ones, so the chart matches the grid
                ' after validation.
                my_point.YValues(0) = CType(my_dt.Item(point_num, series_num + 1, -1), Double)
            Next
        Next
        ' Redraws only when at least one grid value was written.
        If flag = True Then
            my_chart.Invalidate()
        End If
    End Sub


End Class
