' Reads daily feed history for three feeders from a device buffer and shows it as a read-only grid
' and a chart. CopyData unpacks the records into _historyData, SetRowsAndColsNum sizes the grid
' from that list, and UpdateDataGridVer3 fills one row per record with a day number, each feeder's
' value and its percent change from the previous row. The Time object found in InitializeTable
' supplies the elapsed time used to scale the growth-day row. CopyData, PrepareGridForDisplay and
' ConvertDataFromStructureToDataTable act only when Table_Version is 3.
Imports DalnoMex
Imports ZalviNo
Imports SolnoLio

Public Class HistoryFeed
    Inherits cHisTable


    ''' <summary>
    ''' Used for two things: as the sizing template in the constructor, and as the current record
    ''' while the grid is filled.
    ''' </summary>
    Dim his_feed As HistoryFeed_struct
    Dim _Time As Time
    ''' <summary>
    ''' Holds a copy of the grid table as it was after the last successful fill.
    ''' </summary>
    Dim complete_feed_data As New DataTable
    ''' <summary>
    ''' The index is zero-based, in the same order as _historyData.
    ''' </summary>
    Default ReadOnly Property feed_data(ByVal i As Integer) As HistoryFeed_struct
        Get
            Return _historyData.Item(i)
        End Get
    End Property

    Sub New()
        m_intTableCommandID = &H55
        _ShowColumnsHeader = True
        select_last_row = True
        his_feed.Initialize()
        ' The record size is the byte length of one initialized structure. CopyDataVer3 relies on
        ' it to step through the buffer one record at a time.
        struct_size = Len(his_feed)
        m_intRecordSize = Len(his_feed)
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Only an object whose runtime type name is exactly "Time" is kept. If none is supplied,
        ' _Time stays Nothing, and the growth-day branch in UpdateDataGridVer3 would then fail on
        ' GetTime.
        For i As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType().Name
                Case "Time"
                    _Time = _RelatedObjects(i)
            End Select
        Next
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 3 Then
            CopyDataVer3(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer3(ByVal data_direction As DataDirection)
        Dim index As Integer
        Dim converted_byte As Integer = 1
        Try
            index = 0
            ' Each pass converts one record, and converted_byte carries the read position forward
            ' across calls. For example, if BytesToRead is three times the record size, the loop
            ' runs three times and appends three records.
            For i As Integer = 1 To BytesToRead Step Len(his_feed)
                Dim feed As HistoryFeed_struct = New HistoryFeed_struct
                feed.Initialize()
                Utilities.ElementConverterA(conv_buf, feed.Daily_Feed(0), data_direction, converted_byte)
                Utilities.ElementConverterA(conv_buf, feed.Daily_Feed(1), data_direction, converted_byte)
                Utilities.ElementConverterA(conv_buf, feed.Daily_Feed(2), data_direction, converted_byte)
                _historyData.Add(feed)
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryFeed::CopyDataVer3")
        End Try
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 3 Then
            Return DisplayDataGridVer3(dg_display)
        Else
            ' Exit Function leaves the Boolean result at its default, so other versions report
            ' False.
            Exit Function
        End If
    End Function
    Private Function DisplayDataGridVer3(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer
        Try
            For i = 0 To m_intTableTotalColumns - 1
                If i <> 0 Then
                    dg_display.TheDataGrid.Columns.Item(i).HeaderText = Language("PP_His_Feed" & i)
                End If

                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next
            dg_display.TheDataGrid.Columns.Item(0).HeaderText = Language("PP_Day")

            dg_display.TheDataGrid.ReadOnly = True
            dg_display.TheDataGrid.Columns.Item(0).Frozen = True

            ' With 7 columns, i takes the values 1, 3 and 5. Each pass formats a value column and
            ' the percent column after it, which covers columns 1 to 6.
            For i = 1 To m_intTableTotalColumns - 1 Step 2
                dg_display.ColumnFormat(i) = "{0:0}"
                dg_display.ColumnFormat(i + 1) = "{0:0}"
            Next
            DisplayDataGridVer3 = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryFeed::DisplayDataGridVer1")
            DisplayDataGridVer3 = False
        End Try
    End Function
    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalRows = _historyData.Count
        ' Column 0 holds the day. Each feeder then gets a value column (1, 3, 5) followed by a
        ' percent-change column (2, 4, 6).
        m_intTableTotalColumns = 7   ' if we have 3 feeders  - we'll have 7 columns
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 3 Then
            UpdateDataGridVer3(dg_table)
        End If
    End Sub
    Private Sub UpdateDataGridVer3(ByRef dg_table As datagridTable)
        Dim i As Integer
        Dim num_fed As Single
        Dim num_fed_prev As Single
        Dim num_fed_2_prev As Single
        Dim perc As Single
        Dim perc_2_prev As Single
        Dim perc_prev As Single

        Dim gwd As Int32
        Dim tp_avg As Int32


        Try


            For i = 1 To _historyData.Count
                his_feed = CType(Me._historyData.Item(i - 1), HistoryFeed_struct)
                num_fed = WeightToViewNoFormat(his_feed.Daily_Feed(0))
                num_fed_prev = WeightToViewNoFormat(his_feed.Daily_Feed(1))
                num_fed_2_prev = WeightToViewNoFormat(his_feed.Daily_Feed(2))
                If i > 1 Then
                    perc_2_prev = WeightToViewNoFormat(_historyData(i - 2).Daily_Feed(0))
                End If

                If i > 1 Then
                    perc_prev = WeightToViewNoFormat(_historyData(i - 2).Daily_Feed(1))
                End If
                If i > 1 Then
                    perc = WeightToViewNoFormat(_historyData(i - 2).Daily_Feed(2))
                End If

                ' The day label counts up from _firstDayToDisplay, one day per record.
                dg_table(i - 1, 0, -1) = CStr(_firstDayToDisplay + i - 1)
                dg_table(i - 1, 1, -1) = Format(num_fed, "0")
                dg_table(i - 1, 3, -1) = Format(num_fed_prev, "0")
                dg_table(i - 1, 5, -1) = Format(num_fed_2_prev, "0")

                ' The first row has no earlier row to compare with, so all three percent columns
                ' show the n/a text.
                If i = 1 Then
                    For j As Integer = 2 To 6 Step 2
                        dg_table(0, j, -1) = Language("PP_na")
                    Next

                Else
                    ' Each percent cell tests the previous row's value cell for zero before it
                    ' divides by that value. m_intGrowthDay is compared with the 1-based record
                    ' position i, not with the day label.
                    If dg_table(i - 2, 1, -1) = 0 Then
                        dg_table(i - 1, 2, -1) = Language("PP_na")
                    ElseIf (m_intGrowthDay = i And num_fed <> 0.0) Then
                        ' On the growth day, the partial value is scaled to a full day as value ×
                        ' 1440 / GetTime and then shown as a percent of the previous row, minus
                        ' 100. For example, 500 at time 720 gives 1000, and against a previous 800
                        ' that gives 125, which shows as 25. gwd and tp_avg are Int32, so each
                        ' step is rounded to a whole number.
                        gwd = ((his_feed.Daily_Feed(0) * 1440) / _Time.GetTime)
                        tp_avg = gwd / _historyData(i - 2).Daily_Feed(0) * 100
                        dg_table(i - 1, 2, -1) = Format(tp_avg - 100, "0")
                    ElseIf m_intGrowthDay < i Then
                        dg_table(i - 1, 2, -1) = Language("PP_na")
                    Else
                        ' Plain change from the previous row. For example, 110 after 100 shows as
                        ' 10.
                        dg_table(i - 1, 2, -1) = Format(((his_feed.Daily_Feed(0) - _historyData(i - 2).Daily_Feed(0)) / _historyData(i - 2).Daily_Feed(0) * 100), "0")
                    End If
                    If dg_table(i - 2, 3, -1) = 0 Then
                        dg_table(i - 1, 4, -1) = Language("PP_na")
                    ElseIf m_intGrowthDay = i And num_fed_prev <> 0.0 Then
                        gwd = (num_fed_prev * 1440) / _Time.GetTime
                        tp_avg = (gwd / perc_prev) * 100
                        dg_table(i - 1, 4, -1) = Format(tp_avg - 100, "0")
                    ElseIf m_intGrowthDay < i Then
                        dg_table(i - 1, 4, -1) = Language("PP_na")
                    Else
                        dg_table(i - 1, 4, -1) = Format(((num_fed_prev - perc_prev) / perc_prev) * 100, "0")
                    End If

                    If dg_table(i - 2, 5, -1) = 0 Then
                        dg_table(i - 1, 6, -1) = Language("PP_na")
                    ElseIf m_intGrowthDay = i And num_fed_2_prev <> 0.0 Then
                        gwd = (num_fed_2_prev * 1440) / _Time.GetTime
                        tp_avg = (gwd / perc) * 100
                        dg_table(i - 1, 6, -1) = Format(tp_avg - 100, "0")
                    ElseIf m_intGrowthDay < i Then
                        dg_table(i - 1, 6, -1) = Language("PP_na")
                    Else
                        dg_table(i - 1, 6, -1) = Format(((num_fed_2_prev - perc) / perc) * 100, "0")
                    End If

                End If
            Next
            complete_feed_data = dg_table.GetDataTable.Copy
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryFeed::UpdateDataGridVer3")
        End Try
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(ByVal col_num As Integer, ByVal row_num As Integer, ByRef dg_table As datagridTable)

    End Sub

    Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim chart_feed As New DataTable

        chart_feed = dg_table.GetDataTable.Copy
        ' Each removal shifts the later columns left. Index 2 drops the first percent column, then
        ' index 3 holds old column 4 and index 4 holds old column 6. What remains is the day plus
        ' the three value columns.
        chart_feed.Columns().RemoveAt(2)
        chart_feed.Columns().RemoveAt(3)
        chart_feed.Columns().RemoveAt(4)

        m_objChart = New Chart(chart_feed, form_title, file_path, TableCaption, 13, 0)
        m_objChart.Language = LangCollection
        ' The chart gets a copy of the table, so later grid refreshes do not reach it.
        m_objChart.AllowUpdateChart = False
        m_objChart.AxisYInterval = 0
        m_objChart.InitializeChart()
        m_objChart.ShowChart()
        Return True
    End Function

End Class
