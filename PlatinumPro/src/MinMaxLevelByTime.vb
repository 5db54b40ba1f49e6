' Holds a table of minimum and maximum levels, each starting at a time of day, and moves it
' between a raw memory buffer, a three-column grid and an editable chart. CopyData fills the array
' from the buffer or writes it back. ConvertDataFromStructureToDataTable and UpdateStruct move
' entries 1 onward to and from the grid, and entry 0 is never shown. LoadChart keeps the grid in
' my_dt so that ChangeChartValues can write dragged chart points back into it on mouse-up.
Imports DalnoMex
Public Class MinMaxLevelByTime
    Inherits cPlatinumProTable
    Public Sub New()
        m_intTableCommandID = 32
        _ShowColumnsHeader = True
        enable_send_to = True
    End Sub
    ''' <summary>
    ''' Starts at 11 entries and becomes 31 for memory version 16 or later, so the grid shows 10 or
    ''' 30 rows.
    ''' </summary>
    Private ARRAY_SIZE As Short = 11
    Private Min_Max_Level(ARRAY_SIZE - 1) As MinMaxLevelByTime_Struct
    Private set_button As Object
    Private my_dt As datagridTable
    Private MAX_LEVEL As Byte
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' ReDim without Preserve clears every entry. SetRowsAndColsNum reads ARRAY_SIZE, so its
        ' row count reflects the larger size only if it runs after this step.
        If m_intMemoryVersion >= 16 Then
            ARRAY_SIZE = 31
            ReDim Min_Max_Level(ARRAY_SIZE - 1)
        End If
        MAX_LEVEL = 30
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim i, pp As Integer
        pp = 0

        ' The loop steps one element at a time, with i as a 1-based offset holding min at i, max
        ' at i+1 and From at i+2. With a 3-byte element, offsets 1, 4 and 7 map to entries 0, 1
        ' and 2. The same calls serve both directions.
        For i = 1 To m_intTotalTableDataSize Step Len(Min_Max_Level(1))
            ElementConverter(conv_buf, Min_Max_Level(pp).min, data_direction, i)
            ElementConverter(conv_buf, Min_Max_Level(pp).max, data_direction, i + 1)
            ElementConverter(conv_buf, Min_Max_Level(pp).From, data_direction, i + 2)
            pp = pp + 1
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' The button is disabled only if SetTheSetPointButton found it.
        SetTheSetPointButton(dg_display)
        If set_button IsNot Nothing Then
            set_button.Enabled = False
        End If

        dg_display.TheDataGrid.Columns(0).HeaderText = (Language.Item("PP_P_From")).ToString
        dg_display.TheDataGrid.Columns(1).HeaderText = (Language.Item("MinLevel")).ToString
        dg_display.TheDataGrid.Columns(2).HeaderText = (Language.Item("MaxLevel")).ToString

        For i As Integer = 0 To m_intTableTotalColumns - 1 Step 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        ' One less than the array size because entry 0 is skipped.
        m_intTableTotalRows = ARRAY_SIZE - 1
        m_intTableTotalColumns = 3
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        'Add  data to the data table
        For i As Integer = 1 To m_intTableTotalRows Step 1
            ' Entry i goes to grid row i-1, so entry 1 fills row 0. The column order is From, min,
            ' max, which differs from the buffer order.
            dg_table.AddData(FromNumToTime(Min_Max_Level(i).From), i - 1, 0)
            dg_table.AddData(Min_Max_Level(i).min, i - 1, 1)
            dg_table.AddData(Min_Max_Level(i).max, i - 1, 2)
        Next
        MyBase.UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        'Update struct from table
        For i As Integer = 1 To m_intTableTotalRows Step 1
            ' CByte throws on cell text that is not a number in the range 0 to 255.
            Min_Max_Level(i).From = FromTimeToNum(CStr(dg_table(i - 1, 0)))
            Min_Max_Level(i).min = CByte(dg_table(i - 1, 1))
            Min_Max_Level(i).max = CByte(dg_table(i - 1, 2))
        Next
    End Sub
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, file_path As String, form_title As String) As Boolean
        m_objChart = Nothing
        Dim dt As New DataTable
        Dim cur_time As Date
        Dim prev_time As Date
        Dim last_col As Integer = 0
        dt = dg_table.GetDataTable.Copy
        ' Counts the leading rows whose times strictly increase, and the first row always counts.
        ' For 00:00, 06:00, 12:00, 00:00 the count becomes 1, 2, 3 and then stops, so 3 is passed
        ' to the chart.
        For i As Integer = 0 To dt.Rows.Count - 1 Step 1
            If i = 0 Then
                last_col = last_col + 1
                Continue For
            End If
            cur_time = TimeValue(CStr(dt.Rows(i)(0)))
            prev_time = TimeValue(CStr(dt.Rows(i - 1)(0)))
            If cur_time.ToOADate > prev_time.ToOADate Then
                last_col = last_col + 1
            Else
                Exit For
            End If
        Next

        m_objChart = New ZalviNo.Chart(dt, form_title, last_col, file_path, Me.TableCaption, 5, 0)
        m_objChart.Language = CType(MyBase.LangCollection, MyCol)
        m_objChart.AllowUpdateChart = True
        ' The Y axis stops at MAX_LEVEL, which is 30.
        m_objChart.MaxYAxis = MAX_LEVEL
        m_objChart.InitializeChart()
        m_objChart.AxisXTitle = dt.Columns(0).Caption
        For i As Integer = 0 To m_objChart.NumberOfSeries - 1 Step 1
            m_objChart.SeriesFormat(i) = "0"
        Next
        my_dt = dg_table
        AddHandler CType(m_objChart.ActiveChart, Control).MouseUp, AddressOf ChangeChartValues
        m_objChart.ShowChart()
        Return True
    End Function
    Private Sub ChangeChartValues(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim ch As Dundas.Charting.WinControl.Chart = CType(sender, Dundas.Charting.WinControl.Chart)
        Dim SeriesPtro As Dundas.Charting.WinControl.DataPointCollection
        Dim found_update As Boolean = False

        ' Series j maps to grid column j+1 because column 0 holds the time, and point i maps to
        ' row i. Only the first enabled point whose formatted value differs from its cell is
        ' written back and validated, and then both loops stop.
        For j As Integer = 0 To ch.Series.Count - 1 Step 1
            If ch.Series(j).Enabled = True Then
                SeriesPtro = ch.Series(j).Points
                For i As Integer = 0 To SeriesPtro.Count - 1 Step 1
                    Dim pp() As Double = SeriesPtro.Item(i).YValues
                    If my_dt(i, j + 1) <> String.Format("{0:" & m_objChart.SeriesFormat(j) & "}", pp(0)) Then
                        my_dt(i, j + 1) = String.Format("{0:" & m_objChart.SeriesFormat(j) & "}", pp(0))
                        ValueValidation(i, j + 1, my_dt)
                        found_update = True
                        Exit For
                    End If
                Next
            End If
            If found_update = True Then
                Exit For
            End If
        Next
        ' Every point is then reloaded from the grid, so the chart shows each cell's text as it
        ' stands after ValueValidation.
        For i As Integer = 0 To ch.Series.Count - 1 Step 1
            For j As Integer = 0 To ch.Series(i).Points.Count - 1 Step 1
                ch.Series(i).Points(j).YValues(0) = CDbl(my_dt(j, i + 1))
            Next
        Next
        If found_update = True Then
            ch.Invalidate()
        End If
    End Sub
    Private Sub SetTheSetPointButton(ByVal dg_display As datagridDisplay)

        ' First looks for btnSet in ToolStrip1 two parents above the grid. Any exception there,
        ' including a missing parent, falls back to cmdSetPoint on the direct parent, and
        ' set_button stays Nothing if neither is found.
        Try
            set_button = CType(dg_display.TheDataGrid.Parent.Parent.Controls("ToolStrip1"), ToolStrip).Items("btnSet")
        Catch ex As Exception
            set_button = Nothing
        End Try
        If set_button Is Nothing Then
            Try
                set_button = CType(dg_display.TheDataGrid.Parent.Controls("cmdSetPoint"), Button)
            Catch ex As Exception
                set_button = Nothing
            End Try
        End If
    End Sub
End Class
