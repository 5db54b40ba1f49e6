' Holds ten rows of day-indexed level limits (a day count plus cold-minimum, minimum and maximum
' values) and moves them between a binary buffer, an editable grid and an interactive chart.
' CopyData unpacks or packs the record array through ElementConverter,
' ConvertDataFromStructureToDataTable fills the grid, ValueValidation checks each edited cell
' against help_array, and UpdateStruct writes the grid back into the records. The LevelControl
' value picks the layout: CM_ByDay shows three columns (day, min, max), and every other value
' shows four, adding the cold minimum. Every method dispatches on Table_Version and does nothing
' for versions other than 1.
Imports DalnoMex.Utilities

Public Class MinMaxLevelDay
    Inherits SolnoLio.cTable
    ''' <summary>
    ''' Eleven records: index 0 is packed and unpacked with the rest, but only indices 1 to 10 reach
    ''' the grid.
    ''' </summary>
    Private Const ARRAY_SIZE As Short = 11
    ''' <summary>
    ''' Grid row r reads and writes record r + 1, so record 0 and every dummy field are only carried
    ''' through the buffer.
    ''' </summary>
    Private min_max_level(ARRAY_SIZE - 1) As MinMaxLevelDay_Struct
    ''' <summary>
    ''' Read by the layout, fill, write-back and validation methods each time they run, so the grid
    ''' shape follows whatever value it holds at that moment.
    ''' </summary>
    Dim _LevelControl As modConsts.LevelControl
#Region "Properties"
    Public Property LevelControl() As modConsts.LevelControl
        Get
            Return Me._LevelControl
        End Get
        Set(ByVal value As modConsts.LevelControl)
            Me._LevelControl = value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Sets the base table's command ID, table name, header visibility and send-to flag before any
    ''' data is handled.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 31
        _ShowColumnsHeader = True
        MyBase.m_strTableName = "Menu_1_2P"
        enable_send_to = True
    End Sub
    ''' <summary>
    ''' For Table_Version values other than 1 the records are left untouched.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' Walks the buffer one record at a time, converting all five fields in a fixed order and
    ''' relying on ElementConverter to advance struct_ind between fields.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim y As Integer
        Dim struct_ind As Integer = 1
        Dim struct_num As Integer = 0
        Dim index As Integer = 1
        Dim start As Integer = m_intTotalTableDataSize
        Dim last As Integer
        ' Record length as reported by Len, used as the loop step so each pass covers one record.
        Dim struct_size As Integer = Len(min_max_level(1))
        last = start
        ' The pass count is derived from m_intTotalTableDataSize: if it equals 11 record lengths
        ' s, y takes 1, 1+s, … 1+10s, giving 11 passes that fill indices 0 to 10.
        For y = index To last Step struct_size
            ' Field order Day, cold_min, min, max, dummy must match the buffer layout in both
            ' directions.
            ElementConverter(conv_buf, min_max_level(struct_num).Day, data_direction, struct_ind, IsBigEndian)
            ElementConverter(conv_buf, min_max_level(struct_num).cold_min, data_direction, struct_ind, IsBigEndian)
            ElementConverter(conv_buf, min_max_level(struct_num).min, data_direction, struct_ind, IsBigEndian)
            ElementConverter(conv_buf, min_max_level(struct_num).max, data_direction, struct_ind, IsBigEndian)
            ElementConverter(conv_buf, min_max_level(struct_num).dummy, data_direction, struct_ind, IsBigEndian)
            struct_num += 1
        Next
        ' In soft-min mode the label above the grid gets its own caption.
        If _LevelControl = modConsts.LevelControl.CM_SoftMin Then
            m_strUpperInfoLabelText = Language("PPE_Min_Max_Caption2")
        End If
    End Sub
    ''' <summary>
    ''' With no version-1 match the function ends without Return and yields False.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        End If
    End Function
    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim y As Integer
        For y = 0 To m_intTableTotalColumns - 1
            ' Header keys combine the numeric LevelControl value and the column index; for
            ' example, value 2 and column 1 give "PPE_Min_Max2_1".
            dg_display.TheDataGrid.Columns(y).HeaderText = Language("PPE_Min_Max" & Val(_LevelControl) & "_" & y).ToString
        Next


        ' Both layouts currently get the same settings: column 0 (the day) shown as a whole number
        ' and every column centred.
        If _LevelControl = modConsts.LevelControl.CM_ByDay Then
            dg_display.ColumnFormat(0) = "{0:0}"
            For y = 0 To m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(y) = DataGridViewContentAlignment.MiddleCenter
            Next
            Return True

        End If

        dg_display.ColumnFormat(0) = "{0:0}"
        For y = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(y) = DataGridViewContentAlignment.MiddleCenter
        Next
        Return True

    End Function

    ''' <summary>
    ''' Always 10 rows, matching records 1 to 10; the extra column outside CM_ByDay holds cold_min.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            If _LevelControl = modConsts.LevelControl.CM_ByDay Then
                m_intTableTotalColumns = 3
                m_intTableTotalRows = 10
            Else
                m_intTableTotalColumns = 4
                m_intTableTotalRows = 10
            End If
        End If
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' In CM_ByDay mode cold_min is neither shown nor overwritten, so it keeps whatever value the
    ''' buffer gave it.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Dim y As Integer
        If _LevelControl = modConsts.LevelControl.CM_ByDay Then
            For y = 0 To m_intTableTotalRows - 1
                dg_table.AddData(min_max_level(y + 1).Day, y, 0)
                dg_table.AddData(min_max_level(y + 1).min, y, 1)
                dg_table.AddData(min_max_level(y + 1).max, y, 2)
            Next
        Else
            For y = 0 To m_intTableTotalRows - 1
                dg_table.AddData(min_max_level(y + 1).Day, y, 0)
                dg_table.AddData(min_max_level(y + 1).cold_min, y, 1)
                dg_table.AddData(min_max_level(y + 1).min, y, 2)
                dg_table.AddData(min_max_level(y + 1).max, y, 3)
            Next
        End If

        ' Snapshots the freshly loaded grid into help_array, which validation later uses to
        ' restore rejected or blank entries.
        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' The mirror of UpdateDataGridVer1; the column-to-field mapping must stay in step with it or
    ''' values would land in the wrong fields.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable)
        Dim y As Integer
        If _LevelControl = modConsts.LevelControl.CM_ByDay Then
            For y = 0 To m_intTableTotalRows - 1
                min_max_level(y + 1).Day = dg_table(y, 0)
                min_max_level(y + 1).min = dg_table(y, 1)
                min_max_level(y + 1).max = dg_table(y, 2)
            Next
        Else
            For y = 0 To m_intTableTotalRows - 1
                min_max_level(y + 1).Day = dg_table(y, 0)
                min_max_level(y + 1).cold_min = dg_table(y, 1)
                min_max_level(y + 1).min = dg_table(y, 2)
                min_max_level(y + 1).max = dg_table(y, 3)
            Next
        End If
    End Sub

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub
    ''' <summary>
    ''' Every rejected edit restores the cell from help_array, and every accepted edit stores the
    ''' new value there, so help_array always tracks the last accepted grid state.
    ''' </summary>
    Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim min_val, max_val
        min_val = 0
        max_val = 0
        Dim value = dg_table(row_num, col_num)

        ' A blank cell is undone without any message.
        If value.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Non-numeric text, or text that fails CheckMinus, is also undone silently.
        If CheckMinus(value) = False Or IsNumeric(value) = False Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        If _LevelControl = modConsts.LevelControl.CM_ByDay Then

            ' CM_ByDay layout: column 0 is the day (0–999), column 1 is min, column 2 is max.
            Select Case col_num
                Case 0
                    min_val = 0
                    max_val = 999

                    If CheckMinMaxValue(value, min_val, max_val) = True Then
                        help_array(row_num, col_num) = dg_table(row_num, col_num)
                        ' A day of 0 zeroes the row's limits. For a non-zero day, row 0 gets
                        ' limits of 1, and later rows copy the limits of the nearest earlier row
                        ' whose min is above 0, falling back to 1.
                        If Val(dg_table(row_num, col_num)) = 0 Then
                            For y = 1 To 2
                                dg_table(row_num, y) = 0
                                help_array(row_num, y) = 0
                            Next
                        ElseIf row_num = 0 Then
                            For y = 1 To 2
                                dg_table(row_num, y) = 1
                                help_array(row_num, y) = 1
                            Next
                        Else
                            Dim prev_row_num As Integer
                            ' If no row from row_num - 1 down to 1 has a positive min, the loop
                            ' leaves prev_row_num at 0, so row 0 is checked last. For example,
                            ' editing row 3 when rows 2 and 1 have min 0 copies row 0 if its min
                            ' is positive.
                            For prev_row_num = row_num - 1 To 1 Step -1

                                If Val(dg_table(prev_row_num, 1)) > 0 Then
                                    Exit For
                                End If

                            Next
                            If Val(dg_table(prev_row_num, 1)) = 0 Then
                                For y = 1 To 2
                                    dg_table(row_num, y) = 1
                                    help_array(row_num, y) = 1
                                Next
                            Else
                                For y = 1 To 2
                                    dg_table(row_num, y) = dg_table(prev_row_num, y)
                                    help_array(row_num, y) = dg_table(prev_row_num, y)
                                Next
                            End If
                        End If 'row_num
                    Else
                        ShowMinMaxMsg(Language("PPE_Message3"), min_val, max_val)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    End If
                ' Min must be 1–30. A min above the current max drags the max up, so min 12
                ' against max 8 makes both 12.
                Case 1
                    min_val = 1
                    max_val = 30
                    If CheckMinMaxValue(value, min_val, max_val) = True Then
                        If Val(value) > Val(dg_table(row_num, 2)) Then
                            dg_table(row_num, 2) = dg_table(row_num, col_num)
                            help_array(row_num, 2) = dg_table(row_num, col_num)
                            help_array(row_num, col_num) = dg_table(row_num, col_num)
                        Else
                            help_array(row_num, col_num) = dg_table(row_num, col_num)
                        End If
                    Else
                        ShowMinMaxMsg(Language("PPE_Message3"), min_val, max_val)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    End If
                ' The lower bound is the current min cell, so the accepted range is min to 30; a
                ' value still below min is raised to it.
                Case 2
                    min_val = dg_table(row_num, col_num - 1)
                    max_val = 30
                    If CheckMinMaxValue(value, min_val, max_val) = True Then
                        If value < Val(dg_table(row_num, 1)) Then
                            dg_table(row_num, col_num) = dg_table(row_num, 1)
                            help_array(row_num, col_num) = dg_table(row_num, col_num)
                        Else
                            help_array(row_num, col_num) = dg_table(row_num, col_num)
                        End If
                    Else
                        ShowMinMaxMsg(Language("PPE_Message3"), min_val, max_val)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    End If
                ' No other columns exist in this layout; the zero-to-zero range check stays as a
                ' catch-all.
                Case Else
                    If CheckMinMaxValue(value, min_val, max_val) = False Then
                        ShowMinMaxMsg(Language("PPE_Message3"), min_val, max_val)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Else
                        help_array(row_num, col_num) = value
                    End If

            End Select
        Else

            ' Four-column layout: column 0 is the day, and columns 1, 2 and 3 hold cold_min, min
            ' and max, each capped at 30.
            Select Case col_num
                Case 0
                    min_val = 0
                    max_val = 999

                    If CheckMinMaxValue(value, min_val, max_val) = True Then
                        help_array(row_num, col_num) = dg_table(row_num, col_num)
                        ' Same day rules as the three-column layout, but all three limit columns
                        ' are zeroed, set to 1 or copied.
                        If Val(dg_table(row_num, col_num)) = 0 Then
                            For y = 1 To 3
                                dg_table(row_num, y) = 0
                                help_array(row_num, y) = 0
                            Next
                        ElseIf row_num = 0 Then
                            For y = 1 To 3
                                dg_table(row_num, y) = 1
                                help_array(row_num, y) = 1
                            Next
                        Else
                            Dim prev_row_num As Integer
                            For prev_row_num = row_num - 1 To 1 Step -1

                                If Val(dg_table(prev_row_num, 1)) > 0 Then
                                    Exit For
                                End If

                            Next
                            If Val(dg_table(prev_row_num, 1)) = 0 Then
                                For y = 1 To 3
                                    dg_table(row_num, y) = 1
                                    help_array(row_num, y) = 1
                                Next
                            Else
                                For y = 1 To 3
                                    dg_table(row_num, y) = dg_table(prev_row_num, y)
                                    help_array(row_num, y) = dg_table(prev_row_num, y)
                                Next
                            End If
                        End If 'row_num
                    Else
                        ShowMinMaxMsg(Language("PPE_Message3"), min_val, max_val)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    End If
                ' Raising cold_min above min pushes min up to match, but max is not adjusted here.
                Case 1
                    min_val = 1
                    max_val = 30
                    If CheckMinMaxValue(value, min_val, max_val) = True Then
                        If Val(value) > Val(dg_table(row_num, 2)) Then
                            dg_table(row_num, 2) = dg_table(row_num, col_num)
                            help_array(row_num, 2) = dg_table(row_num, col_num)
                            help_array(row_num, col_num) = dg_table(row_num, col_num)
                        Else
                            help_array(row_num, col_num) = dg_table(row_num, col_num)
                        End If
                    Else
                        ShowMinMaxMsg(Language("PPE_Message3"), min_val, max_val)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    End If
                ' Min is bounded below by cold_min; after any clamp, a min above max pushes max
                ' up, keeping cold_min ≤ min ≤ max within the row.
                Case 2
                    min_val = dg_table(row_num, col_num - 1)
                    max_val = 30
                    If CheckMinMaxValue(value, min_val, max_val) = True Then
                        If value < Val(dg_table(row_num, 1)) Then
                            dg_table(row_num, col_num) = dg_table(row_num, 1)
                            help_array(row_num, col_num) = dg_table(row_num, col_num)
                        Else
                            help_array(row_num, col_num) = dg_table(row_num, col_num)
                        End If
                        If Val(dg_table(row_num, col_num)) > Val(dg_table(row_num, 3)) Then
                            dg_table(row_num, 3) = dg_table(row_num, col_num)
                            help_array(row_num, 3) = dg_table(row_num, col_num)
                        End If
                    Else
                        ShowMinMaxMsg(Language("PPE_Message3"), min_val, max_val)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    End If
                ' Max is bounded below by min and above by 30; a max still below min is raised to
                ' min.
                Case 3
                    min_val = dg_table(row_num, col_num - 1)
                    max_val = 30
                    If CheckMinMaxValue(value, min_val, max_val) = True Then
                        If value < Val(dg_table(row_num, 2)) Then
                            dg_table(row_num, col_num) = dg_table(row_num, 2)
                            help_array(row_num, col_num) = dg_table(row_num, col_num)
                        Else
                            help_array(row_num, col_num) = dg_table(row_num, col_num)
                        End If
                    Else
                        ShowMinMaxMsg(Language("PPE_Message3"), min_val, max_val)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    End If
                Case Else
                    If CheckMinMaxValue(value, min_val, max_val) = False Then
                        ShowMinMaxMsg(Language("PPE_Message3"), min_val, max_val)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Else
                        help_array(row_num, col_num) = value
                    End If
            End Select
        End If

    End Sub
    ''chart
    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        ' Drops any earlier chart before building a new one from the current grid.
        MyBase.m_objChart = Nothing

        Dim dt = New Data.DataTable
        Dim total_used_rows = 0
        dt = dg_table.GetDataTable.Copy
        ' Counts leading rows until the first day of 0, so with days 1, 3, 0, 7 only the first two
        ' rows are charted.
        For y = 0 To dt.Rows.Count - 1
            If dt.Rows(y)(0) <> 0 Then
                total_used_rows += 1
            Else
                Exit For
            End If
        Next

        ' The chart works on a copy of the grid's DataTable; its 30 y-axis ceiling matches the
        ' upper bound used in validation.
        m_objChart = New ZalviNo.Chart(dt, form_title, total_used_rows, file_path, TableCaption, table_index.MinMaxLevelDay, 0)
        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = True
        'set bias to max of y axis
        m_objChart.MaxYAxis = 30
        m_objChart.InitializeChart()
        ' Format "0" makes each plotted value compare and write back as a whole number.
        For y = 0 To m_objChart.NumberOfSeries - 1
            m_objChart.SeriesFormat(y) = "0"
        Next

        ' The live grid table is kept so the MouseUp handler can write dragged values back and
        ' validate them.
        my_dt = dg_table
        ' A handler is added each time LoadChart runs, on the newly created chart.
        AddHandler m_objChart.ActiveChart.MouseUp, AddressOf ChangeChartValues
        m_objChart.ShowChart()
        Return True

    End Function
    ''' <summary>
    ''' The grid table that chart edits are written to, set by LoadChart.
    ''' </summary>
    Private my_dt As DalnoMex.datagridTable
    ''' <summary>
    ''' Syncs one dragged chart point back into the grid and then redraws every point from the grid,
    ''' so clamps made by validation show on the chart.
    ''' </summary>
    Private Sub ChangeChartValues(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim active_chart As Dundas.Charting.WinControl.Chart = DirectCast(sender, Dundas.Charting.WinControl.Chart)
        Dim updated = False
        Dim y As Integer
        ' Series y maps to grid column y + 1, because column 0 holds the day and is not plotted.
        For y = 0 To active_chart.Series.Count - 1

            If active_chart.Series(y).Enabled = True Then
                Dim Points As Dundas.Charting.WinControl.DataPointCollection = active_chart.Series(y).Points
                Dim x As Integer
                For x = 0 To Points.Count - 1
                    Dim p As Dundas.Charting.WinControl.DataPoint = Points(x)
                    Dim pYValue As Double() = p.YValues
                    ' A point counts as changed when its formatted Y value differs from the cell
                    ' text; a point dragged to 12.4 becomes "12".
                    If my_dt(x, y + 1) <> String.Format("{0:" & m_objChart.SeriesFormat(y) & "}", pYValue(0)) Then
                        my_dt(x, y + 1) = String.Format("{0:" & m_objChart.SeriesFormat(y) & "}", pYValue(0))
                        ' Validation may reject, clamp or cascade the edit into neighbouring
                        ' cells, exactly as for typed input.
                        ValueValidation(x, y + 1, my_dt)
                        updated = True
                        ' At most one changed point is handled per mouse release.
                        Exit For
                    End If
                Next
            End If
            If updated Then Exit For
        Next

        Dim s As Integer
        Dim point As Integer
        ' Every point is rebuilt from the grid after validation, whether or not anything changed.
        For s = 0 To active_chart.Series.Count - 1
            For point = 0 To active_chart.Series(s).Points.Count - 1
                ' X is the row number counted from 1, and Y is the validated cell value.
                Dim dp2 As Dundas.Charting.WinControl.DataPoint = New Dundas.Charting.WinControl.DataPoint(point + 1, my_dt(point, s + 1))
                active_chart.Series(s).Points(point) = dp2

                ' The chart is redrawn only when an edit was written back to the grid.
                If updated Then
                    active_chart.Invalidate()
                End If
            Next
        Next

    End Sub
End Class
