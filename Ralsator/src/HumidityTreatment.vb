' Holds a 20-row humidity treatment table of day, target, duration and on values, and moves it
' between a controller byte buffer, an internal structure array and an editable grid. CopyData
' packs or unpacks conv_buf. ConvertDataFromStructureToDataTable fills the grid from the array and
' then snapshots it with UpdateHelpArray, and UpdateStruct reads the edited cells back.
' ValueValidation checks each edited cell and restores help_array's last accepted value on bad
' input. LoadChart draws the grid as a chart, and mouse edits on that chart are written back to
' the same grid and validated cell by cell. Most operations act only when Table_Version is 1.
Imports SolnoLio
Imports DalnoMex
Imports ZalviNo

Public Class HumidityTreatment : Inherits cPlatinumTable
    Private Const ARRAY_SIZE As Int16 = 20
    ''' <summary>
    ''' The upper bound of 20 gives 21 elements, indices 0 to 20; the grid methods use indices 1 to
    ''' 20 for grid rows 0 to 19.
    ''' </summary>
    Private hum_treat(ARRAY_SIZE) As HumidityTreatment_Struct
    ''' <summary>
    ''' The grid kept from the last LoadChart, so the chart mouse handler can read and write its
    ''' cells.
    ''' </summary>
    Private my_dt As datagridTable

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 34
        _ShowColumnsHeader = True
        enable_send_to = True
    End Sub
#Region "Access to Table structure"
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Other versions leave both the buffer and the array untouched.
        If (Me.Table_Version = 1) Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i As Integer = 0
        ' The buffer is recreated only when packing from the grid side, sized by
        ' m_intTotalTableDataSize as an upper bound; in the other direction the existing contents
        ' of conv_buf are unpacked.
        If data_direction = DataDirection.FromGridToStruct Then ReDim conv_buf(m_intTotalTableDataSize)
        ' j is a 1-based byte position that steps by one record length, and the four fields sit 2
        ' bytes apart. If Len gives 8, records start at 1, 9, 17 and so on, while i counts records
        ' from 0.
        For j As Integer = 1 To m_intTotalTableDataSize Step Len(hum_treat(1))
            Utilities.ElementConverter(conv_buf, hum_treat(i).Day, data_direction, j)
            Utilities.ElementConverter(conv_buf, hum_treat(i).Target, data_direction, j + 2)
            Utilities.ElementConverter(conv_buf, hum_treat(i).Duration, data_direction, j + 4)
            Utilities.ElementConverter(conv_buf, hum_treat(i)._On, data_direction, j + 6)
            i = i + 1
        Next j
    End Sub
#End Region
#Region "Display the table in Data-Grid"
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' For any other version the function falls through and returns False, the Boolean default.
        If Me.Table_Version = 1 Then Return DisplayDataGridVer1(dg_display)
    End Function
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        ' In Precision vent mode the table is not shown: the user gets a message, and False tells
        ' the caller to skip the display.
        If m_enumVentMode = DalnoMex.VentMode.Precision Then
            MessageBox.Show(Language("Precision_Msg").ToString)
            Return False
        End If
        dg_display.CaptionText = m_strTableCaption
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Day")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Humidity")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("IntervalMinute")
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("DurationSecond")
        ' Every column counted by SetRowsAndColsNum is centred and shown as a whole number.
        For i As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            dg_display.ColumnFormat(i) = "{0:0}"
        Next
        Return True
    End Function
#End Region
#Region "All about the table size"
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        ' Twenty rows match ARRAY_SIZE, so the grid rows map onto array indices 1 to 20.
        m_intTableTotalRows = ARRAY_SIZE
    End Sub
#End Region
#Region "Copy data from struct to grid and back"
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Me.Table_Version = 1 Then UpdateDataGridVer1(dg_table)
    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        ' Grid row i - 1 takes array element i, so element 0 is never shown.
        For i As Integer = 1 To m_intTableTotalRows
            dg_table.AddData(hum_treat(i).Day, i - 1, 0)
            dg_table.AddData(hum_treat(i).Target, i - 1, 1)
            dg_table.AddData(hum_treat(i).Duration, i - 1, 2)
            dg_table.AddData(hum_treat(i)._On, i - 1, 3)
        Next
        ' The freshly loaded values become the snapshot that ValueValidation restores on bad
        ' input.
        Me.UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 1 Then UpdateStructVer1(dg_table)
    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable)
        For i As Integer = 1 To m_intTableTotalRows
            ' CType to Int16 raises an exception on a cell that cannot convert to a 16-bit
            ' integer, so this relies on ValueValidation having kept each cell numeric and in
            ' range.
            hum_treat(i).Day = CType(dg_table(i - 1, 0), Int16)
            hum_treat(i).Target = CType(dg_table(i - 1, 1), Int16)
            hum_treat(i).Duration = CType(dg_table(i - 1, 2), Int16)
            hum_treat(i)._On = CType(dg_table(i - 1, 3), Int16)
        Next i
    End Sub
#End Region
#Region "Validate values before transmitting to controller"
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Me.Table_Version = 1 Then ValueValidationVer1(row_num, col_num, dg_table)
    End Sub
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_val As Object = 0
        Dim max_val As Object = 0

        ' Each rejection below writes back help_array's value for the same cell, so this method
        ' leaves no rejected entry in the grid.
        Dim val As Object = dg_table(row_num, col_num)
        If val.ToString = "" Then                 'The string is empty
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        ElseIf Not Utilities.CheckMinus(val) Or Not IsNumeric(val) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            Select Case col_num
                ' Day and the two time columns accept 0 to 999. For example, 1200 shows the range
                ' message and the cell reverts.
                Case 0, 2, 3
                    min_val = 0
                    max_val = 999
                    If Not Utilities.CheckMinMaxValue(val, min_val, max_val) Then
                        Utilities.ShowMinMaxMsg(Language.Item("PB_Message5"), min_val, max_val)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Else
                        ' Accepted values update the snapshot, so the next rejection reverts to
                        ' them.
                        help_array(row_num, col_num) = val
                    End If
                Case 1                              'Pot. Hum.
                    min_val = 0
                    ' The humidity column is limited to 0 to 100. Typing 150 shows the message and
                    ' restores the previous value.
                    max_val = 100
                    If Not Utilities.CheckMinMaxValue(val, min_val, max_val) Then
                        Utilities.ShowMinMaxMsg(Language.Item("PB_Message5"), min_val, max_val)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Else
                        help_array(row_num, col_num) = val
                    End If
            End Select
        End If
    End Sub

#End Region
#Region "Chart Methods"
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        m_objChart = Nothing                                                                   'Create new instance so it would not pint to old table
        Dim hum_interval_cnt As Integer
        Dim tempTable As New DataTable
        hum_interval_cnt = 0                                                                     'Initialize counter
        ' The chart works on a copy of the grid data, so building it does not alter the grid's own
        ' DataTable.
        tempTable = dg_table.GetDataTable.Copy

        'Here we would like to find how many time the chart would get to zero (0) and could
        'not go more backwards
        For i As Integer = 0 To tempTable.Rows.Count - 1
            ' The first row always counts, and later rows count while their day in column 0 is
            ' greater than the previous row's. Days 1, 5, 9, 0, 0 give a count of 3, which is
            ' passed to the chart.
            If i = 0 Then
                hum_interval_cnt = hum_interval_cnt + 1
            ElseIf Val(tempTable.Rows(i).Item(0)) > Val(tempTable.Rows(i - 1).Item(0)) Then
                hum_interval_cnt = hum_interval_cnt + 1
            Else : Exit For
            End If
        Next i
        m_objChart = New Chart(tempTable, form_title, hum_interval_cnt, file_path, Me.TableCaption, 3, 0)
        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = True
        ' The Y axis runs to 999 in steps of 50, covering the widest validation range.
        m_objChart.MaxYAxis = 999
        m_objChart.AxisYInterval = 50
        m_objChart.InitializeChart()

        'No Rounding For Values Display
        For i As Integer = 0 To m_objChart.NumberOfSeries - 1
            m_objChart.SeriesFormat(i) = "0"

        Next

        ' The grid is kept so that ChangeChartValues, attached to this new chart's MouseUp, edits
        ' the caller's grid.
        my_dt = dg_table
        AddHandler m_objChart.ActiveChart.MouseUp, AddressOf ChangeChartValues
        m_objChart.ShowChart()
        Return True
    End Function
    ''http://forums.microsoft.com/MSDN/showpost.aspx?postid=327108&siteid=1
    Private Sub ChangeChartValues(ByVal sender As Object, ByVal e As MouseEventArgs)
        ' Convert sender object to Dundas chart
        Dim chart As Global.Dundas.Charting.WinControl.Chart = DirectCast(sender, Global.Dundas.Charting.WinControl.Chart)
        Dim had_change As Boolean = False

        ' Series i maps to grid column i + 1 because column 0 holds the day. Only the first point
        ' whose formatted value differs from its cell is written and validated, and then both
        ' loops stop.
        For i As Integer = 0 To chart.Series.Count - 1
            If chart.Series(i).Enabled = True Then
                With chart.Series(i)
                    ' Loop thought all points
                    For j As Integer = 0 To .Points.Count - 1
                        ' Get a edit a point
                        Dim datapoint As Global.Dundas.Charting.WinControl.DataPoint = .Points.Item(j)
                        Dim yValues() As Double = datapoint.YValues

                        If my_dt(j, i + 1) <> String.Format("{0:" & m_objChart.SeriesFormat(i) & "}", yValues(0)) Then
                            my_dt(j, i + 1) = String.Format("{0:" & m_objChart.SeriesFormat(i) & "}", yValues(0))
                            ' Validation may reject the dragged value and restore the previous
                            ' cell value.
                            ValueValidation(j, i + 1, my_dt)
                            had_change = True
                            Exit For
                        End If
                    Next j
                End With
            End If
            If had_change Then Exit For
        Next i

        ' Every point is then reset from the grid, so a rejected drag snaps back and the chart
        ' matches the validated cells.
        For i As Integer = 0 To chart.Series.Count - 1
            For j As Integer = 0 To chart.Series(i).Points.Count - 1
                Dim datapoint As Global.Dundas.Charting.WinControl.DataPoint = chart.Series(i).Points.Item(j)
                datapoint.YValues(0) = my_dt(j, i + 1)
            Next j
        Next i
        ' The chart is redrawn only when a cell was changed.
        If had_change Then chart.Invalidate()
    End Sub
#End Region


End Class
