' Lets a user edit a ten-row temperature curve of day, vent, heat, cool, low alarm and high alarm
' values, either in a grid or by dragging points on a chart. CopyData moves the rows between the
' temp_curve array and the base class byte buffer conv_buf. The grid methods then load temp_curve
' into a datagridTable (converting temperatures with TempToView) and write it back (with
' TempToTransmit). ValueValidation checks each edited cell against help_array, which holds the
' last accepted values, and keeps heat and low alarm at or below vent, and cool and high alarm at
' or above it. LoadChart keeps the grid table in my_dt so that a mouse-up on the chart can push
' point values back through the same validation.
Imports SolnoLio.cTable
Imports DalnoMex.Utilities
Imports DalnoMex

Public Class TemperatureCurve
    Inherits SolnoLio.cTable


    Const ARRAY_SIZE As Int16 = 10

    ''' <summary>
    ''' Declared with upper bound ARRAY_SIZE, so it has 11 elements (0 to 10). The grid methods use
    ''' elements 1 to ARRAY_SIZE.
    ''' </summary>
    Dim temp_curve(ARRAY_SIZE) As TemperatureCurve_Struct
    ''' <summary>
    ''' Set by LoadChart and read by ChangeChartValues. The chart's mouse-up handler has no other
    ''' way to reach the grid table.
    ''' </summary>
    Dim my_dt As datagridTable

    Public Sub New()
        ' The base class uses these fields to identify the table. enable_send_to is only set here.
        m_intTableCommandID = 30 'Cmd_TemperatureCurve
        _ShowColumnsHeader = True
        m_strTableName = "Menu_1_1P"
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        CopyDataVer1(data_direction)
    End Sub

    ''' <summary>
    ''' Converts the struct array field by field in a fixed order: Day, Vent, Heat, Cool, Lo_Alarm,
    ''' Hi_Alarm. The same order serves both directions, so reading and writing stay symmetric. i is
    ''' the buffer position handed to every ElementConverter call.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim i, j As Integer

        i = 1
        j = 0

        If data_direction = DataDirection.Get_Data Then
            ' Only a read from the buffer (Get_Data) reallocates conv_buf to the full table size
            ' before converting. In the other direction the existing buffer is used as is.
            ReDim conv_buf(m_intTotalTableDataSize)
        End If

        'Do conversion
        For x As Integer = 1 To m_intTotalTableDataSize Step Len(temp_curve(1))

            ' The loop steps by the byte size of one struct, so it runs once per record that fits
            ' in m_intTotalTableDataSize. j picks the struct for each pass, starting at element 0.
            ElementConverter(conv_buf, temp_curve(j).Day, data_direction, i, IsBigEndian)
            ElementConverter(conv_buf, temp_curve(j).Vent, data_direction, i, IsBigEndian)
            ElementConverter(conv_buf, temp_curve(j).Heat, data_direction, i, IsBigEndian)
            ElementConverter(conv_buf, temp_curve(j).Cool, data_direction, i, IsBigEndian)
            ElementConverter(conv_buf, temp_curve(j).Lo_Alarm, data_direction, i, IsBigEndian)
            ElementConverter(conv_buf, temp_curve(j).Hi_Alarm, data_direction, i, IsBigEndian)
            j += 1
        Next
        j = 0
    End Sub

    '*************************************************************************************************
    ' Function name	: PrepareGridForDisplay
    ' Descrpition	    : Sets the columns of the grid, fonts etc.
    ' Parameters	    : dg_display: Class that holds the data grid
    ' Returns	        : True (sucess) or False (failure)
    '*************************************************************************************************
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' For any Table_Version other than 1, the function reaches End Function without a Return
        ' and so yields False, the Boolean default.
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else

        End If
    End Function

    ''' <summary>
    ''' Any exception while styling the grid is logged with the controller and command IDs, and the
    ''' method returns False instead of throwing.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Try
            dg_display.CaptionText = m_strTableCaption

            For x As Integer = 0 To m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(x) = DataGridViewContentAlignment.MiddleCenter

                ' Each header comes from the language table under a key built from the column
                ' index, so column 2 reads its text from "PPE_Temp_Curve2".
                dg_display.TheDataGrid.Columns(x).HeaderText = Language("PPE_Temp_Curve" & x).ToString
            Next

            ' Column 0 (day) shows whole numbers. The five temperature columns show one decimal
            ' place.
            dg_display.ColumnFormat(0) = "{0:0}"
            dg_display.ColumnFormat(1) = "{0:0.0}"
            dg_display.ColumnFormat(2) = "{0:0.0}"
            dg_display.ColumnFormat(3) = "{0:0.0}"
            dg_display.ColumnFormat(4) = "{0:0.0}"
            dg_display.ColumnFormat(5) = "{0:0.0}"

            Return True
        Catch ex As Exception
            WriteErrorToFile("TemperatureCurve", "DisplayDataGridVer1", m_intControllerID, m_intTableCommandID, ex.ToString)
            Return False
        End Try
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            ' Ten rows, one per curve point. The six columns match the six struct fields in the
            ' same order that CopyDataVer1 uses.
            m_intTableTotalRows = ARRAY_SIZE
            m_intTableTotalColumns = 6
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Grid row x shows temp_curve(x + 1). Day is copied raw, while every temperature goes through
    ''' TempToView before display.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        For x As Integer = 0 To m_intTableTotalRows - 1
            dg_table.AddData(temp_curve(x + 1).Day, x, 0)
            dg_table.AddData(TempToView(temp_curve(x + 1).Vent), x, 1)
            dg_table.AddData(TempToView(temp_curve(x + 1).Heat), x, 2)
            dg_table.AddData(TempToView(temp_curve(x + 1).Cool), x, 3)
            dg_table.AddData(TempToView(temp_curve(x + 1).Lo_Alarm), x, 4)
            dg_table.AddData(TempToView(temp_curve(x + 1).Hi_Alarm), x, 5)
        Next
        ' Called only after every row has been filled.
        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table)
        End If

    End Sub

    ''' <summary>
    ''' Mirrors UpdateDataGridVer1: grid row x goes back to temp_curve(x + 1), and the temperatures
    ''' pass through TempToTransmit.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable)
        For x As Integer = 0 To m_intTableTotalRows - 1
            temp_curve(x + 1).Day = dg_table(x, 0, -1)
            temp_curve(x + 1).Vent = TempToTransmit(dg_table(x, 1, -1))
            temp_curve(x + 1).Heat = TempToTransmit(dg_table(x, 2, -1))
            temp_curve(x + 1).Cool = TempToTransmit(dg_table(x, 3, -1))
            temp_curve(x + 1).Lo_Alarm = TempToTransmit(dg_table(x, 4, -1))
            temp_curve(x + 1).Hi_Alarm = TempToTransmit(dg_table(x, 5, -1))
        Next
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If

    End Sub

    ''' <summary>
    ''' Any cell that fails a check is put back to its help_array value. help_array is updated only
    ''' when a value is accepted, so it always holds the last good value for each cell.
    ''' </summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim Min, Max As Object

        Min = 0
        Max = 0
        Select Case dg_table(row_num, col_num, -1)
            ' An emptied cell is restored rather than treated as an error, and no message is
            ' shown.
            Case "" 'user delete the whole table
                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
            Case Else
                ' Or does not short-circuit, so both checks run. Failing either one silently
                ' restores the old value.
                If CheckMinus(dg_table(row_num, col_num, -1)) = False Or IsNumeric(dg_table(row_num, col_num, -1)) = False Then
                    dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                    Exit Sub
                End If

                Select Case col_num
                    Case 0
                        Min = 0
                        Max = 999

                        ' Entering day 0 clears the whole row to 0, in both the grid and
                        ' help_array. Because 0 is inside 0..999, the range check below then
                        ' accepts it.
                        If dg_table(row_num, col_num, -1) = 0 Then
                            For x As Integer = 0 To m_intTableTotalColumns - 1

                                dg_table(row_num, x, -1) = 0
                                help_array(row_num, x) = 0

                            Next
                        End If

                        If CheckMinMaxValue(dg_table(row_num, col_num, -1), Min, Max) = False Then
                            ShowMinMaxMsg(Language("PPE_Message3"), Min, Max)
                            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                        Else
                            help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
                        End If

                    Case 1
                        ' Vent may range over the view equivalents of 0.5 and 50, whatever unit
                        ' TempToView converts to.
                        Min = TempToView(0.5, False)
                        Max = TempToView(50, False)

                        If CheckMinMaxValue(dg_table(row_num, col_num, -1), Min, Max) = True Then
                            'If vent value is less than constant limit then we take it and insert it into the constant limit 
                            If Val(dg_table(row_num, col_num, -1)) < Val(dg_table(row_num, 2, -1)) Then
                                dg_table(row_num, 2, -1) = dg_table(row_num, col_num, -1)
                                help_array(row_num, 2) = dg_table(row_num, col_num, -1)
                            End If

                            'IF vent value is more than cool temp than we take it and insert it into the cool temp.
                            If Val(dg_table(row_num, col_num, -1)) > Val(dg_table(row_num, 3, -1)) Then
                                dg_table(row_num, 3, -1) = dg_table(row_num, col_num, -1)
                                help_array(row_num, 3) = dg_table(row_num, col_num, -1)
                            End If

                            'If vent value is less than min temp than we take it and insert it into the min temp
                            If Val(dg_table(row_num, col_num, -1)) < Val(dg_table(row_num, 4, -1)) Then
                                dg_table(row_num, 4, -1) = dg_table(row_num, col_num, -1)
                                help_array(row_num, 4) = dg_table(row_num, col_num, -1)
                            End If

                            'If vent value is more than max temp than we take it and insert it into the max temp.
                            If Val(dg_table(row_num, col_num, -1)) > Val(dg_table(row_num, 5, -1)) Then
                                dg_table(row_num, 5, -1) = dg_table(row_num, col_num, -1)
                                help_array(row_num, 5) = dg_table(row_num, col_num, -1)
                            End If

                            help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
                        Else
                            ShowMinMaxMsg(Language("PPE_Message3"), Min, Max)
                            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                        End If

                    ' Heat and low alarm are bounded above by the row's current vent value, so
                    ' they can never exceed vent.
                    Case 2, 4
                        Min = TempToView(0.5, False)
                        Max = dg_table(row_num, 1, -1)

                        If CheckMinMaxValue(dg_table(row_num, col_num, -1), Min, Max) = True Then

                            'If value in heat is more than vent than doesn't make the validation and take the original value.
                            If Val(dg_table(row_num, col_num, -1)) > Val(dg_table(row_num, 1, -1)) Then
                                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                                Exit Sub
                            Else
                                help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
                            End If
                        Else
                            ShowMinMaxMsg(Language("PPE_Message3"), Min, Max)
                            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                        End If
                    ' Cool and high alarm are bounded below by the row's current vent value, so
                    ' they can never drop under vent.
                    Case 3, 5
                        Min = dg_table(row_num, 1, -1)

                        'If value in cool is more than vent than doesn't make the validation and take the original value.
                        Max = TempToView(50, False)

                        If CheckMinMaxValue(dg_table(row_num, col_num, -1), Min, Max) = True Then

                            If Val(dg_table(row_num, col_num, -1)) < Val(dg_table(row_num, 1, -1)) Then
                                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                                Exit Sub
                            Else
                                help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
                            End If
                        Else
                            ShowMinMaxMsg(Language("PPE_Message3"), Min, Max)
                            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                        End If

                    Case Else
                        ' Min and Max are still 0 here, so for any column not listed above only 0
                        ' passes.
                        If CheckMinMaxValue(dg_table(row_num, col_num, -1), Min, Max) = False Then
                            ShowMinMaxMsg(Language("PPE_Message3"), Min, Max)
                            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                        Else
                            help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
                        End If
                End Select
        End Select

    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        m_objChart = Nothing

        'Define variables
        Dim counter As Integer
        Dim worksheetCopy As DataTable

        'Copy the worksheet
        worksheetCopy = New DataTable
        counter = 0
        ' Works on a copy, so counting rows does not touch the grid's own table.
        worksheetCopy = dg_table.GetDataTable.Copy

        ' Counts the leading rows whose day keeps rising and stops at the first row that does not.
        ' Days 1, 5, 10, 0, 0 give counter = 3, and the chart is given that count.
        For i As Integer = 0 To worksheetCopy.Rows.Count - 1
            If i = 0 Then
                counter = counter + 1
            Else
                If Val((worksheetCopy.Rows(i)(0))) > Val((worksheetCopy.Rows(i - 1)(0))) Then
                    counter = counter + 1
                Else
                    Exit For
                End If
            End If
        Next

        'Create Chart
        m_objChart = New ZalviNo.Chart(worksheetCopy, form_title, counter, file_path, TableCaption, table_index.TemperatureCurve, 0)
        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = True
        ' The Y axis tops out at the same view-converted limit that validation enforces.
        m_objChart.MaxYAxis = TempToView(50, False)
        m_objChart.InitializeChart()
        'Set series display format
        For i As Integer = 0 To m_objChart.NumberOfSeries - 1
            m_objChart.SeriesFormat(i) = "0.0"
        Next
        'Set parameters used when the chart is updated
        my_dt = dg_table

        ' Edits made by dragging points are caught on mouse-up and sent back into my_dt by
        ' ChangeChartValues.
        AddHandler m_objChart.ActiveChart.MouseUp, AddressOf ChangeChartValues

        'Draw the chart on screen.
        m_objChart.ShowChart()

        ' No failure path returns False. An exception while building the chart propagates to the
        ' caller.
        Return True

    End Function


    ''' <summary>
    ''' Finds the first enabled series with any point that differs from the grid, writes all of that
    ''' series' changed points into my_dt and validates each one. It then reloads every point of
    ''' every series from my_dt, so reverted or clamped values snap back on the chart.
    ''' </summary>
    Private Sub ChangeChartValues(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim my_chart As Dundas.Charting.WinControl.Chart
        Dim data_point_collection As Dundas.Charting.WinControl.DataPointCollection
        Dim data_point As Dundas.Charting.WinControl.DataPoint
        Dim found_diff As Boolean

        found_diff = False
        my_chart = CType(sender, Dundas.Charting.WinControl.Chart)

        For series_num As Integer = 0 To my_chart.Series.Count - 1
            If my_chart.Series(series_num).Enabled = True Then
                data_point_collection = my_chart.Series(series_num).Points
                For point_num As Integer = 0 To data_point_collection.Count - 1
                    data_point = data_point_collection(point_num)

                    'Verify that up came from hitting the chart and a series matches
                    'Covert it to show format, for double.ToString method.
                    If my_dt(point_num, series_num + 1, -1) <> String.Format("{0:" & m_objChart.SeriesFormat(series_num) & "}", data_point.YValues(0)) Then
                        found_diff = True
                        'Update the datatable Only the series row - others haven't changes

                        'Convert to data format
                        my_dt(point_num, series_num + 1, -1) = String.Format("{0:" & m_objChart.SeriesFormat(series_num) & "}", data_point.YValues(0))

                        'Verify that value that enter is not out of range
                        ValueValidation(point_num, series_num + 1, my_dt)
                    End If
                Next

            End If

            ' Only the first series with a change is processed, and later series are not compared.
            If found_diff = True Then
                Exit For
            End If
        Next

        'Update the graph
        For series_num As Integer = 0 To my_chart.Series.Count - 1
            For point_num As Integer = 0 To my_chart.Series(series_num).Points.Count - 1
                data_point = my_chart.Series(series_num).Points(point_num)
                ' Runs for every series, disabled ones included, so the chart mirrors the grid
                ' after validation.
                data_point.YValues(0) = my_dt(point_num, series_num + 1, -1)
            Next
        Next

        If found_diff = True Then
            ' The chart is redrawn only when a point actually changed.
            my_chart.Invalidate()
        End If

    End Sub


End Class
