' Holds ten rows of From time, min and max in a fixed array and moves them between a byte buffer,
' an editable grid and a chart. CopyData fills the array from conv_buf or writes it back.
' ConvertDataFromStructureToDataTable loads the grid from the array, and UpdateStruct reads the
' grid back into it. LoadChart draws the grid's rows and hooks mouse-up, so values dragged on the
' chart are written into the remembered grid and validated. Every public entry point acts only
' when Table_Version is 1, and the grid loops are bounded by the counts SetRowsAndColsNum sets.
Imports SolnoLio
Imports DalnoMex
Partial Public Class MinMaxLevelByTime
    Inherits cTable
    Private Const ARRAY_SIZE As Short = 11
    ''' <summary>
    ''' Element 0 is copied to and from the buffer but never shown. Grid row r maps to element r+1,
    ''' so the ten rows use elements 1 to 10.
    ''' </summary>
    Private Min_Max_Level(ARRAY_SIZE - 1) As MinMaxLevelByTime_Struct
    Private my_dt As datagridTable


    ''' <summary>
    ''' Always reports CM_ByTime, and any value assigned is discarded.
    ''' </summary>
    Public Property LevelControl() As modConsts.LevelControl
        Get
            LevelControl = modConsts.LevelControl.CM_ByTime
        End Get
        Set(ByVal value As modConsts.LevelControl)
        End Set
    End Property
    Public Sub New()
        MyBase.m_intTableCommandID = 32
        MyBase._ShowColumnsHeader = True
        MyBase.m_strTableName = "Menu_1_2P"
        Me.enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then CopyDataVer1(data_direction)
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i As Integer = 1
        Dim j As Integer = 0
        Dim s As Integer
        ' Len gives the byte size of one element, so each loop pass converts one element's From,
        ' min and max in that order, and j then moves to the next element.
        s = Len(Min_Max_Level(1))
        For ii As Integer = 1 To m_intTotalTableDataSize Step s
            Utilities.ElementConverter(conv_buf, Min_Max_Level(j).From, data_direction, i, IsBigEndian)
            Utilities.ElementConverter(conv_buf, Min_Max_Level(j).min, data_direction, i, IsBigEndian)
            Utilities.ElementConverter(conv_buf, Min_Max_Level(j).max, data_direction, i, IsBigEndian)
            j += 1
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        End If
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer
        For i = 0 To m_intTableTotalColumns - 1
            ' The header keys run from PPE_Min_Max1_0 to PPE_Min_Max1_2, one for each of the three
            ' columns.
            dg_display.TheDataGrid.Columns(i).HeaderText = Language.Item("PPE_Min_Max1_" & i).ToString
        Next
        For i = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Me.Table_Version = 1 Then
            ' One element is held back from the grid, which leaves 10 rows.
            MyBase.m_intTableTotalRows = ARRAY_SIZE - 1
            MyBase.m_intTableTotalColumns = 3
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Me.Table_Version = 1 Then UpdateDataGridVer1(dg_table)
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim i As Integer
        For i = 0 To m_intTableTotalRows - 1
            ' From is stored as a number and shown as time text. UpdateStructVer1 reverses this
            ' with FromTimeToNum.
            dg_table.AddData(Utilities.FromNumToTime(Min_Max_Level(i + 1).From), i, 0)
            dg_table.AddData(Min_Max_Level(i + 1).min, i, 1)
            dg_table.AddData(Min_Max_Level(i + 1).max, i, 2)
        Next
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 1 Then UpdateStructVer1(dg_table)
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable)
        Dim i As Integer
        For i = 0 To m_intTableTotalRows - 1
            Min_Max_Level(i + 1).From = Utilities.FromTimeToNum(dg_table(i, 0))
            Min_Max_Level(i + 1).min = dg_table(i, 1)
            Min_Max_Level(i + 1).max = dg_table(i, 2)
        Next
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Me.Table_Version = 1 Then ValueValidationVer1(row_num, col_num, dg_table)
    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim i As Integer, j As Integer
        Dim dt As Data.DataTable = New Data.DataTable
        Dim max_y_axis As Integer = 0

        Dim dt1 As DateTime, dt2 As DateTime
        m_objChart = Nothing
        dt = dg_table.GetDataTable.Copy()
        ' Counts the leading rows whose times strictly increase, and row 0 always counts. For
        ' example, 06:00, 08:00, 07:00 gives 2, because counting stops at the first time that is
        ' not later than the one before it.
        For j = 0 To dt.Rows.Count - 1
            If j = 0 Then
                max_y_axis += 1
            Else
                dt1 = TimeValue(dt.Rows(j).Item(0))
                dt2 = TimeValue(dt.Rows(j - 1).Item(0))
                If dt1.ToOADate > dt2.ToOADate Then
                    max_y_axis += 1
                Else
                    Exit For
                End If
            End If
        Next
        m_objChart = New ZalviNo.Chart(dt, form_title, max_y_axis, file_path, Me.TableCaption, table_index.MinMaxLevelByTime, 0)
        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = True
        ' The "0" format set below rounds values to whole numbers, and ChangeChartValues uses the
        ' same format when it compares points with grid cells.
        m_objChart.MaxYAxis = 30
        m_objChart.InitializeChart()
        For i = 0 To m_objChart.NumberOfSeries - 1
            m_objChart.SeriesFormat(i) = "0"
        Next
        ' Kept so the mouse-up handler can write dragged values back into this grid.
        my_dt = dg_table
        AddHandler m_objChart.ActiveChart.MouseUp, New System.Windows.Forms.MouseEventHandler(AddressOf ChangeChartValues)
        m_objChart.ShowChart()
        Return True

    End Function
    Private Sub ChangeChartValues(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim i As Integer, j As Integer
        Dim objChart As Dundas.Charting.WinControl.Chart = sender
        Dim changed As Boolean = False

        ' Series i maps to grid column i+1, since column 0 holds the time, and point j maps to row
        ' j. Only the first point that differs from its cell is written back and validated, and
        ' then both loops stop.
        For i = 0 To objChart.Series.Count - 1
            If objChart.Series.Item(i).Enabled = True Then
                With objChart.Series.Item(i)
                    For j = 0 To .Points.Count - 1
                        Dim datapoint As Dundas.Charting.WinControl.DataPoint = .Points(j)
                        Dim yvalue() As Double = datapoint.YValues
                        ' For example, a point dragged to 12.6 formats as 13. If the cell holds
                        ' 12, the cell becomes 13.
                        If my_dt(j, i + 1) <> String.Format("{0:" & m_objChart.SeriesFormat(i) & "}", yvalue(0)) Then
                            my_dt(j, i + 1) = String.Format("{0:" & m_objChart.SeriesFormat(i) & "}", yvalue(0))
                            ValueValidation(j, i + 1, my_dt)
                            changed = True
                            Exit For
                        End If
                    Next
                End With
            End If
            If changed = True Then Exit For
        Next
        ' Every point, including those in disabled series, is reset from the grid, so values
        ' adjusted by validation appear on the chart.
        For i = 0 To objChart.Series.Count - 1
            For j = 0 To objChart.Series(i).Points.Count - 1
                Dim pnt As Dundas.Charting.WinControl.DataPoint = objChart.Series(i).Points(j)
                pnt.YValues(0) = CDbl(my_dt(j, i + 1))
            Next
        Next
        ' Redraws only when a cell changed.
        If changed = True Then
            objChart.Invalidate()
        End If
    End Sub

End Class
