' Keeps up to ten time-of-day rows, each a start time with a minimum and maximum level, and moves
' them between the raw buffer conv_buf, a grid and a chart. CopyData fills or empties the struct
' array from the buffer. ConvertDataFromStructureToDataTable writes array elements 1 to 10 into
' grid rows 0 to 9, and UpdateStruct reads them back, turning times into numbers and back again.
' Each public override acts only when Table_Version is 1. LoadChart keeps the grid in my_dt, so
' mouse edits on the chart are written into it, checked, and drawn again.
Partial Public Class MinMaxLevelByTime
    Inherits cTable

    Private Const ARRAY_SIZE As Short = 11

    ''' <summary>
    ''' The array has eleven slots (indices 0 to 10). CopyData fills them from index 0, but the grid
    ''' methods use only indices 1 to 10.
    ''' </summary>
    Dim Min_Max_Level(ARRAY_SIZE - 1) As MinMaxLevelByTime_Struct
    Private set_button As Object
    Private my_dt As DalnoMex.datagridTable

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 32
        Me._ShowColumnsHeader = True
        enable_send_to = True    'Do no remove can cause problems
    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If (Table_Version = 1) Then
            CopyDataVer1(data_direction)
        End If
    End Sub


    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim tn As Integer = 0
        Dim iPosition As Integer = 1
        Dim ind As Integer
        ' Len gives the size of one record in the buffer. Each loop step moves exactly one record,
        ' and tn counts records, so the number of records handled is m_intTotalTableDataSize
        ' divided by this size.
        Dim offset_size As Integer = Len(Min_Max_Level(1))

        ' Inside a record the fields sit at consecutive positions: min at ind, max at ind+1, From
        ' at ind+2. If the record size were 3, record tn=2 would start at position 7.
        For ind = iPosition To m_intTotalTableDataSize Step offset_size
            Utilities.ElementConverter(conv_buf, Min_Max_Level(tn).min, data_direction, ind)
            Utilities.ElementConverter(conv_buf, Min_Max_Level(tn).max, data_direction, ind + 1)
            Utilities.ElementConverter(conv_buf, Min_Max_Level(tn).From, data_direction, ind + 2)
            tn += 1

        Next
    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' For any other version the function falls through and returns the default False.
        If (Table_Version = 1) Then
            Return DisplayDataGridVer1(dg_display)
        End If
    End Function


    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        SetTheSetPointButton(dg_display)
        ' set_button is declared As Object, so Enabled is resolved at run time. This works for
        ' both the toolstrip item and the Button that SetTheSetPointButton may return.
        If Not set_button Is Nothing Then
            set_button.Enabled = False
        End If


        dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_P_From").ToString
        dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("MinLevel").ToString
        dg_display.TheDataGrid.Columns(2).HeaderText = Language.Item("MaxLevel").ToString

        Dim i As Integer
        ' m_intTableTotalColumns comes from SetRowsAndColsNum, so this loop covers three columns
        ' for version 1.
        For i = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        Return True
    End Function


    Public Overrides Sub SetRowsAndColsNum()
        If (Table_Version = 1) Then
            m_intTableTotalRows = 10
            m_intTableTotalColumns = 3
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If (Table_Version = 1) Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub


    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer
        For i = 1 To m_intTableTotalRows
            ' Grid row i-1 shows array element i, with the start time shown through FromNumToTime.
            ' Element 0 never reaches the grid.
            dg_table.AddData((Utilities.FromNumToTime(Min_Max_Level(i).From)), (i - 1), 0)
            dg_table.AddData(Min_Max_Level(i).min, (i - 1), 1)
            dg_table.AddData(Min_Max_Level(i).max, (i - 1), 2)
        Next

        ' Records the values just shown in help_array, which ValueValidationVer1 passes to the
        ' cell checks.
        UpdateHelpArray(dg_table)
    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If (Table_Version = 1) Then
            UpdateStructVer1(dg_table)
        End If
    End Sub


    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable)
        Dim i As Integer
        For i = 1 To m_intTableTotalRows
            ' Uses the same row-to-element mapping as UpdateDataGridVer1, so element 0 is never
            ' changed here.
            Min_Max_Level(i).From = Utilities.FromTimeToNum(dg_table.Item(i - 1, 0))
            Min_Max_Level(i).min = dg_table.Item(i - 1, 1)
            Min_Max_Level(i).max = dg_table.Item(i - 1, 2)
        Next
    End Sub


    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If (Table_Version = 1) Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub
    ''' <summary>Column 0 is the start time; the min and max levels run from 1 to 30 with max not below min, as in MinMaxLevelDay.</summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Select Case col_num
            Case 0 : CheckTimeCell(dg_table, help_array, row_num, col_num)
            Case 1 : CheckNumberCell(dg_table, help_array, row_num, col_num, 1, 30, CStr(Language.Item("PB_Message5")))
            ' The lower limit is the minimum level already in the same row, so max can never be
            ' set below min.
            Case 2 : CheckNumberCell(dg_table, help_array, row_num, col_num, CSng(Val(dg_table.Item(row_num, 1))), 30, CStr(Language.Item("PB_Message5")))
        End Select
    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean

        m_objChart = Nothing
        Dim dummy = New DataTable()
        Dim i As Integer = 0, n As Integer = 0
        dummy = dg_table.GetDataTable().Copy()
        ' Counts how many rows, starting from the first, have strictly increasing start times, and
        ' stops at the first that does not. For example, 06:00, 08:00, 12:00, 00:00 gives n = 3;
        ' an empty table gives n = 0.
        For i = 0 To dummy.Rows.Count - 1 Step 1
            If (i = 0) Then
                n = n + 1
            Else
                Dim A As DateTime = TimeValue(dummy.Rows(i).Item(0))
                Dim B As DateTime = TimeValue(dummy.Rows(i - 1).Item(0))

                If (A.ToOADate() > B.ToOADate()) Then
                    n = n + 1
                Else : Exit For
                End If
            End If
        Next

        ' n tells the chart how many leading rows form the plotted sequence.
        m_objChart = New ZalviNo.Chart(dummy, form_title, n, file_path, TableCaption, 5, 0)
        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = True
        m_objChart.MaxYAxis = 30.0
        m_objChart.InitializeChart()

        m_objChart.AxisXTitle = dummy.Columns(0).Caption
        For i = 0 To m_objChart.NumberOfSeries - 1 Step 1
            m_objChart.SeriesFormat(i) = "0"
        Next


        ' ChangeChartValues writes into this grid reference, so it must be set before the handler
        ' can fire.
        my_dt = dg_table

        AddHandler m_objChart.ActiveChart.MouseUp, AddressOf ChangeChartValues


        m_objChart.ShowChart()

        Return True


    End Function

    Private Sub ChangeChartValues(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim cht As Dundas.Charting.WinControl.Chart = DirectCast(sender, Dundas.Charting.WinControl.Chart)
        Dim changed As Boolean = False
        Dim i As Integer
        ' Series i maps to grid column i+1 and point j to grid row j. Only enabled series are
        ' compared.
        For i = 0 To cht.Series.Count - 1
            If cht.Series(i).Enabled Then
                Dim dpc As Dundas.Charting.WinControl.DataPointCollection = cht.Series(i).Points
                Dim j As Integer
                For j = 0 To dpc.Count - 1
                    Dim dp As Dundas.Charting.WinControl.DataPoint = dpc.Item(j)


                    Dim d As Double() = dp.YValues

                    ' Compares the cell with the point's Y value formatted as the series shows it
                    ' ("0", no decimals). Only the first differing point is written and checked,
                    ' then the search stops.
                    If my_dt.Item(j, i + 1, -1) <> String.Format("{0:" & m_objChart.SeriesFormat(i) & "}", d(0)) Then
                        my_dt.Item(j, i + 1, -1) = String.Format("{0:" & m_objChart.SeriesFormat(i) & "}", d(0))
                        ValueValidation(j, i + 1, my_dt)
                        changed = True
                        Exit For
                    End If

                Next
            End If
            If changed Then Exit For
        Next


        ' Copies every grid value back into the points. Any value that ValueValidation clamped or
        ' reverted then appears on the chart, not the dragged value.
        For i = 0 To cht.Series.Count - 1
            For j As Integer = 0 To cht.Series.Item(i).Points.Count - 1
                Dim dp As Dundas.Charting.WinControl.DataPoint = cht.Series.Item(i).Points(j)
                dp.YValues(0) = my_dt.Item(j, i + 1)
            Next

        Next
        ' Redraws only when a cell was actually changed.
        If changed Then
            cht.Invalidate()
        End If

    End Sub

    ''' <summary>
    ''' Looks first for a toolstrip item "btnSet" in a "ToolStrip1" two parents above the grid, then
    ''' for a button "cmdSetPoint" on the grid's parent. If either lookup fails or throws,
    ''' set_button is left as Nothing.
    ''' </summary>
    Private Sub SetTheSetPointButton(ByVal dg_display As DalnoMex.datagridDisplay)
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
