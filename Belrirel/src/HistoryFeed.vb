' Shows a controller's feed history as a read-only table of daily records, each holding three
' Daily_Feed values, and stores collected history in the tbl_FEED database table. Raw bytes in
' conv_buf are unpacked into the his_feed array, either as a fixed 80 rows by CopyData or as a
' variable count by Collect_CopyData. UpdateDataGridVer6 and ArrangeUpdatedGrid then turn the
' array into seven columns: the day, then each feed value followed by its percentage change from
' the previous day. The Time object captured in InitializeTable must be set before the methods
' that read it, because its elapsed minutes scale the growth day's partial total up to a full day.
' The overrides that dispatch on Table_Version act only for version 6; for any other version they
' leave the grid and the array untouched.
Imports System.Windows.Forms
Imports DalnoMex
Imports DalnoMex.Utilities
Imports ZalviNo

Public Class HistoryFeed
    Inherits cHisTable

    ''' <summary>
    ''' Holds 80 rows, indices 0-79, for the controller table. Collect_CopyData and
    ''' ArrangeUpdatedGrid ReDim it to other lengths and discard the old contents.
    ''' </summary>
    Friend his_feed(79) As HistoryFeed_struct
    ''' <summary>
    ''' Taken from the related objects in InitializeTable. UpdateDataGridVer6, Collect_CopyData,
    ''' Collect_UpdateValues and UpdateDB all read it, so it must be set before any of them runs.
    ''' </summary>
    Dim m_Time As Time

    ''row is 0-79
#Region "Table Functions"

    ''' <summary>
    ''' Initialize runs on every row before Len(his_feed(0)) is taken, so the record size is
    ''' measured on an initialized row.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 86
        _ShowColumnsHeader = True

        For row As Integer = 0 To 79 Step 1
            his_feed(row).Initialize()
        Next row

        select_last_row = True
        struct_size = Len(his_feed(0))
        m_strTableName = "Menu_5_5P"
        m_intRecordSize = struct_size
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Matches by runtime type name. If several related objects are named Time, the last one
        ' wins; if none is, m_Time stays Nothing.
        For i As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "Time"
                    m_Time = _RelatedObjects(i)
            End Select
        Next

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Me.Table_Version = 6 Then CopyDataVer6(data_direction)
    End Sub

    ''' <summary>
    ''' conv_index starts at 1 and is passed to every ElementConverter call. The row order and the
    ''' order of the three calls in each row therefore decide which part of conv_buf each value maps
    ''' to, and the same sequence serves both data directions.
    ''' </summary>
    Private Sub CopyDataVer6(ByVal data_direction As DalnoMex.DataDirection)
        Dim conv_index As Integer = 1

        Try

            For row As Integer = 0 To 79 Step 1
                ElementConverter(conv_buf, his_feed(row).Daily_Feed(0), data_direction, conv_index, Me.IsBigEndian)
                ElementConverter(conv_buf, his_feed(row).Daily_Feed(1), data_direction, conv_index, Me.IsBigEndian)
                ElementConverter(conv_buf, his_feed(row).Daily_Feed(2), data_direction, conv_index, Me.IsBigEndian)
            Next row

        Catch excep As Exception

            ' Errors are shown, not rethrown, so rows converted before the failure keep their new
            ' values.
            MessageBox.Show(excep.Message, "HistoryFeed::CopyDataVer1")

        End Try
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Me.Table_Version = 6 Then
            Return DisplayDataGridVer6(dg_display)
        Else
            Return False
        End If

    End Function


    Private Function DisplayDataGridVer6(ByRef dg_display As datagridDisplay) As Boolean
        Try
            ' Header keys are "PPE_His_Feed" plus the column index, PPE_His_Feed0 through
            ' PPE_His_Feed6 once SetRowsAndColsNumVer6 has set 7 columns.
            For col_num As Integer = 0 To m_intTableTotalColumns - 1 Step 1
                dg_display.TheDataGrid.Columns(col_num).HeaderText = Language("PPE_His_Feed" & col_num)
                dg_display.ColumnAlignment(col_num) = DataGridViewContentAlignment.MiddleCenter
            Next

            dg_display.TheDataGrid.ReadOnly = True
            dg_display.TheDataGrid.Columns(0).Frozen = True

            ' With 7 columns this visits 1, 3 and 5. Each pass sets a whole-number format on a
            ' feed column and on the percentage column after it, so columns 1 through 6 are
            ' covered.
            For col_num As Integer = 1 To m_intTableTotalColumns - 1 Step 2
                dg_display.ColumnFormat(col_num) = "{0:0}"
                dg_display.ColumnFormat(col_num + 1) = "{0:0}"
            Next

            Return True

        Catch excep As Exception

            MessageBox.Show(excep.Message, "HistoryFeed::DisplayDataGridVer1")
            Return False

        End Try
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Me.Table_Version = 6 Then SetRowsAndColsNumVer6()
    End Sub

    Private Sub SetRowsAndColsNumVer6()
        Try
            m_intTableTotalRows = SetRowsNumber()
            ' The seven columns are the day, then three pairs of a feed value and its day-over-day
            ' percentage.
            m_intTableTotalColumns = 7

        Catch excep As Exception

            MessageBox.Show(excep.Message, "HistoryFeed::SetRowsAndColsNumVer1")

        End Try
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Me.Table_Version = 6 Then UpdateDataGridVer6(dg_table)
    End Sub

    Private Sub UpdateDataGridVer6(ByRef dg_table As datagridTable)
        Dim The_Time As Integer

        Try
            ' Refreshes Time from the controller before the loop, because GetTime scales the
            ' growth day's value below.
            m_Time.ReadData(CByte(Me.m_intControllerID), curr_secondery, 0)
            m_Time.CopyData(DalnoMex.DataDirection.FromByteArrayToStruct)

            For row As Integer = 1 To m_intTableTotalRows Step 1
                ' For example, row 1 with first_day 3 shows day 4.
                dg_table(row - 1, 0) = row + first_day 'needs to be greater because the first time record is empty
                dg_table(row - 1, 1) = String.Format("{0:0}", WeightToViewNoFormat(his_feed(row - 1).Daily_Feed(0)))

                dg_table(row - 1, 3) = String.Format("{0:0}", WeightToViewNoFormat(his_feed(row - 1).Daily_Feed(1)))
                dg_table(row - 1, 5) = String.Format("{0:0}", WeightToViewNoFormat(his_feed(row - 1).Daily_Feed(2)))

                ' Row 1 has no previous day, so all three percentage columns get the localized n/a
                ' text.
                If row = 1 Then
                    'first row will be "N/A" for everybody
                    For col As Integer = 2 To 6 Step 2
                        dg_table(0, col) = Language("PP_na")
                    Next col

                Else

                    'dividing by zero
                    'day's weight will not point to n/a if there is no data in previous day
                    If dg_table(row - 2, 1) = 0 Then
                        dg_table(row - 1, 2) = Language("PP_na")
                    Else
                        ' On the growth day with a nonzero reading, the partial total is first
                        ' extrapolated to a full day (feed * minutes_in_day / GetTime) and then
                        ' compared with the previous day. For example, 500 after half a day
                        ' becomes 1000; against 800 the day before that gives 125, shown as 25.
                        ' The_Time and percent are Integers, so each step rounds.
                        If (m_intGrowthDay = row And _
                            his_feed(row - 1).Daily_Feed(0) <> 0) Then

                            '-100 is substracted because in Rig display 100% is 0% growth and not 100%
                            The_Time = (his_feed(row - 1).Daily_Feed(0) * minutes_in_day) / m_Time.GetTime
                            Dim percent As Integer = (The_Time / his_feed(row - 2).Daily_Feed(0)) * 100
                            dg_table(row - 1, 2) = percent - 100


                        Else
                            ' Rows after the growth day get n/a. Earlier rows get the plain change
                            ' (today - yesterday) / yesterday * 100, so 880 after 800 gives 10.
                            If m_intGrowthDay < row Then
                                dg_table(row - 1, 2) = Language("PP_na")
                            Else
                                dg_table(row - 1, 2) = ((his_feed(row - 1).Daily_Feed(0) - his_feed(row - 2).Daily_Feed(0)) / his_feed(row - 2).Daily_Feed(0)) * 100
                            End If
                        End If
                    End If

                    ' The same three cases for the second feed value, writing column 4 and testing
                    ' column 3 of the previous row.
                    If dg_table(row - 2, 3) = 0 Then
                        dg_table(row - 1, 4) = Language("PP_na")
                    Else
                        If (m_intGrowthDay = row And _
                            his_feed(row - 1).Daily_Feed(1) <> 0) Then

                            '-100 is substracted because in Rig display 100% is 0% growth and not 100%
                            The_Time = (his_feed(row - 1).Daily_Feed(1) * minutes_in_day) / m_Time.GetTime
                            Dim percent As Integer = (The_Time / his_feed(row - 2).Daily_Feed(1)) * 100
                            dg_table(row - 1, 4) = percent - 100

                        Else
                            If m_intGrowthDay < row Then
                                dg_table(row - 1, 4) = Language("PP_na")
                            Else
                                dg_table(row - 1, 4) = ((his_feed(row - 1).Daily_Feed(1) - his_feed(row - 2).Daily_Feed(1)) / his_feed(row - 2).Daily_Feed(1)) * 100
                            End If
                        End If
                    End If

                    ' The same three cases for the third feed value, writing column 6 and testing
                    ' column 5 of the previous row.
                    If dg_table(row - 2, 5) = 0 Then
                        dg_table(row - 1, 6) = Language("PP_na")
                    Else
                        If (m_intGrowthDay = row And _
                            his_feed(row - 1).Daily_Feed(2) <> 0) Then

                            '-100 is substracted because in Rig display 100% is 0% growth and not 100%
                            The_Time = (his_feed(row - 1).Daily_Feed(2) * minutes_in_day) / m_Time.GetTime
                            Dim percent As Integer = (The_Time / his_feed(row - 2).Daily_Feed(2)) * 100
                            dg_table(row - 1, 6) = percent - 100

                        Else

                            If m_intGrowthDay < row Then
                                dg_table(row - 1, 6) = Language("PP_na")
                            Else
                                dg_table(row - 1, 6) = ((his_feed(row - 1).Daily_Feed(2) - his_feed(row - 2).Daily_Feed(2)) / his_feed(row - 2).Daily_Feed(2)) * 100
                            End If
                        End If
                    End If
                End If
            Next row
        Catch excep As Exception

            MessageBox.Show(excep.Message, "HistoryFeed::UpdateDataGridVer1")

        End Try
    End Sub

    ''' <summary>
    ''' Writes nothing back to his_feed; DisplayDataGridVer6 makes the grid read-only.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(ByVal col_num As Integer, ByVal row_num As Integer, ByRef dg_table As datagridTable)

    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim table As New DataTable

        'Creating a legend landscape, it is temporary solution!!!!!
        table = dg_table.GetDataTable.Copy
        ' Each RemoveAt shifts the later columns left. Removing index 2, then 3, then 4 from
        ' columns 0-6 therefore drops the original columns 2, 4 and 6, leaving the day and the
        ' three feed values for the chart.
        table.Columns.RemoveAt(2)
        table.Columns.RemoveAt(3)
        table.Columns.RemoveAt(4)

        ' The chart gets the reduced copy; dg_table's own DataTable keeps all seven columns.
        m_objChart = New Chart(table, form_title, file_path, Me.TableCaption, table_index.HistoryFeed, 0)
        m_objChart.Language = Me.LangCollection
        m_objChart.AllowUpdateChart = False
        m_objChart.AxisYInterval = 0

        m_objChart.InitializeChart()
        m_objChart.ShowChart()


        ' Always returns True; exceptions from building or showing the chart propagate to the
        ' caller.
        Return True
    End Function

    Public Overrides Sub CreateTableInDB()
        MyBase.CreateTableInDB()


        Try
            ' ArrangeUpdatedGrid relies on this column order (_DAY, three feed values, _THE_TIME)
            ' when it reads items 1-3 and the last column. Any exception is ignored, so the call
            ' made on every UpdateDB does not abort it when the table already exists.
            m_objCollectDatabase.CreateTable("tbl_FEED", "_DAY", "_DAILY0", "_DAILY1", "_DAILY2", "_THE_TIME")
        Catch ex As Exception
            'table already exists
        End Try
    End Sub

    Public Overrides Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DalnoMex.DataDirection)

        Dim data_count As Integer = 1
        Dim row As Integer

        Try
            ' Replaces the array with length rows. length must be at least 1, because the loop
            ' step reads his_feed(0).
            ReDim his_feed(length - 1)

            row = 0
            ' Offsets start at 1, like data_count, and advance one record per pass. A buffer of 1
            ' plus n records' bytes yields n rows. If the buffer holds more records than length,
            ' indexing his_feed fails and the exception is rethrown.
            For offset As Integer = 1 To conv_buf.Length - 1 Step Len(his_feed(0))
                his_feed(row).Initialize()
                ElementConverter(conv_buf, his_feed(row).Daily_Feed(0), data_direction, data_count, Me.IsBigEndian)
                ElementConverter(conv_buf, his_feed(row).Daily_Feed(1), data_direction, data_count, Me.IsBigEndian)
                ElementConverter(conv_buf, his_feed(row).Daily_Feed(2), data_direction, data_count, Me.IsBigEndian)

                row += 1
            Next

            ' Refreshes Time so that the GetTime value UpdateDB stores with each row is current.
            m_Time.ReadData(CByte(Me.m_intControllerID), curr_secondery, 0)
            m_Time.CopyData(DalnoMex.DataDirection.FromByteArrayToStruct)


        Catch excep As Exception
            Throw

        End Try

    End Sub

    'Updates collect_table
    Protected Overrides Sub Collect_UpdateValues(ByVal rows As Integer, ByVal cols As Integer, ByVal start_number As Integer)
        MyBase.Collect_UpdateValues(rows, cols, start_number)

        Dim i As Integer

        Try

            m_Time.ReadData(CByte(Me.m_intControllerID), curr_secondery, 0)
            m_Time.CopyData(DalnoMex.DataDirection.FromByteArrayToStruct)

            ' Day numbers continue from start_number, so start_number 10 gives 11, 12 and so on.
            ' Feed values go to columns 3, 5 and 7, and the same elapsed time goes to column 2 in
            ' every row.
            For i = 1 To his_feed.Length Step 1
                collect_table(i - 1, 0) = i + start_number

                collect_table(i - 1, 3) = Val(String.Format(his_feed(i - 1).Daily_Feed(0), "####0"))
                collect_table(i - 1, 5) = Val(String.Format(his_feed(i - 1).Daily_Feed(1), "####0"))
                collect_table(i - 1, 7) = Val(String.Format(his_feed(i - 1).Daily_Feed(2), "####0"))
                collect_table(i - 1, 2) = m_Time.GetTime
            Next

        Catch excep As Exception
            Throw

        End Try

    End Sub

    Public Overrides Sub UpdateDB()
        Dim row As Integer

        ' Read before MyBase.UpdateDB runs; the growth-day test below reads collect_last_index
        ' after it.
        Dim new_row_num As Integer = CInt(collect_last_index)

        MyBase.UpdateDB()

        Try
            m_objCollectDatabase.OpenConnection("")
            CreateTableInDB()

            ' If the last stored day is the growth day, that day's row is deleted and the
            ' numbering steps back one, so the first inserted row reuses the day number. With
            ' collect_last_index 10 equal to the growth day, inserts start at day 10; otherwise
            ' they start at 11.
            If collect_last_index = m_intGrowthDay Then
                DeleteRowByDay("tbl_FEED", collect_last_index)
                If collect_last_index > 0 Then
                    new_row_num = new_row_num - 1
                End If
            End If

            For row = 0 To his_feed.Length - 1 Step 1
                ' Every inserted row gets the same GetTime value.
                m_objCollectDatabase.InsertIntoDB("tbl_FEED", (row + new_row_num + 1).ToString, his_feed(row).Daily_Feed(0), his_feed(row).Daily_Feed(1), his_feed(row).Daily_Feed(2), m_Time.GetTime)
            Next row

            m_objCollectDatabase.CloseConnection()

        Catch excep As Exception
            ' Closes the connection before rethrowing, so a failed insert does not leave it open.
            m_objCollectDatabase.CloseConnection()
            Throw

        End Try
    End Sub

    Public Overrides Sub ReadFromDB()
        Try
            m_objCollectDatabase.OpenConnection("")
            ' Loads every tbl_FEED row; Collect_UpdateGrid sizes its grid from
            ' m_objCollectDatabase.DataTable.
            m_objCollectDatabase.Read("SELECT * FROM tbl_FEED")
            m_objCollectDatabase.CloseConnection()

        Catch excep As Exception
            m_objCollectDatabase.CloseConnection()
            Throw

        End Try
    End Sub

    ''' <summary>
    ''' convert from string to float and do calculations for collect data grid
    ''' </summary>
    ''' <param name="grid">data grid to display updated table</param>
    ''' <remarks></remarks>
    Private Sub ArrangeUpdatedGrid(ByRef grid As DataGridView)
        Dim row As Integer
        Dim The_Time As Single
        Dim day_value As Integer
        ' Plays the role m_intGrowthDay has in UpdateDataGridVer6: the final stored row is the one
        ' extrapolated to a full day.
        Dim last_row As Integer = m_objCollectDatabase.DataTable.Rows.Count
        Dim percent As Integer
        Dim new_str As String

        Try

            ' Rebuilds his_feed from the database rows, replacing whatever the controller read
            ' left in it. Items 1-3 follow the _DAY column.
            ReDim his_feed(m_objCollectDatabase.DataTable.Rows.Count - 1)

            For counter As Integer = 0 To m_objCollectDatabase.DataTable.Rows.Count - 1 Step 1
                his_feed(counter).Initialize()
                his_feed(counter).Daily_Feed(0) = m_objCollectDatabase.DataTable.Rows(counter).Item(1)
                his_feed(counter).Daily_Feed(1) = m_objCollectDatabase.DataTable.Rows(counter).Item(2)
                his_feed(counter).Daily_Feed(2) = m_objCollectDatabase.DataTable.Rows(counter).Item(3)
            Next

            For row = 1 To his_feed.Length Step 1
                ' Each row's stored elapsed time comes from the last column (_THE_TIME); it is
                ' used only when that row is the last one.
                The_Time = m_objCollectDatabase.DataTable.Rows(row - 1).Item(m_objCollectDatabase.DataTable.Columns.Count - 1)
                ' The day cell is the 1-based row index, not the stored _DAY value.
                grid.Rows.Item(row - 1).Cells(0).Value = row
                grid.Rows.Item(row - 1).Cells(1).Value = his_feed(row - 1).Daily_Feed(0)
                grid.Rows.Item(row - 1).Cells(3).Value = his_feed(row - 1).Daily_Feed(1)
                grid.Rows.Item(row - 1).Cells(5).Value = his_feed(row - 1).Daily_Feed(2)

                If row = 1 Then
                    ' With 7 columns this marks 2, 4 and 6; the bound is inclusive, but 8 lies
                    ' beyond it.
                    For col As Integer = 2 To grid.Columns.Count Step 2
                        grid.Rows.Item(0).Cells(col).Value = "N/A"
                    Next col
                    Continue For
                End If

                'dividing by zero
                'day's weight will not point to n/a if there is no data in previous day
                If grid.Rows.Item(row - 2).Cells(1).Value = 0 Then
                    grid.Rows.Item(row - 1).Cells(2).Value = "N/A"
                Else

                    ' On the last row with a nonzero value, this applies the same full-day
                    ' extrapolation as UpdateDataGridVer6 but divides by a Single time. day_value
                    ' and percent are Integers, so each step rounds.
                    If (last_row = row And _
                        his_feed(row - 1).Daily_Feed(0) <> 0) Then

                        '-100 is substracted because in Rig display 100% is 0% growth and not 100%
                        day_value = (his_feed(row - 1).Daily_Feed(0) * minutes_in_day) / The_Time
                        percent = (day_value / his_feed(row - 1 - 1).Daily_Feed(0)) * 100
                        grid.Rows.Item(row - 1).Cells(2).Value = percent - 100

                    Else
                        If last_row < row Then
                            grid.Rows.Item(row - 1).Cells(2).Value = "N/A"
                        Else
                            grid.Rows.Item(row - 1).Cells(2).Value = ((his_feed(row - 1).Daily_Feed(0) - his_feed(row - 1 - 1).Daily_Feed(0)) / his_feed(row - 1 - 1).Daily_Feed(0)) * 100
                        End If
                    End If
                End If

                If grid.Rows.Item(row - 2).Cells(3).Value = 0 Then
                    grid.Rows.Item(row - 1).Cells(4).Value = "N/A"
                Else
                    If (last_row = row And _
                        his_feed(row - 1).Daily_Feed(1) <> 0) Then

                        '-100 is substracted because in Rig display 100% is 0% growth and not 100%
                        day_value = (his_feed(row - 1).Daily_Feed(1) * minutes_in_day) / The_Time
                        percent = (day_value / his_feed(row - 1 - 1).Daily_Feed(1)) * 100
                        grid.Rows.Item(row - 1).Cells(4).Value = percent - 100

                    Else
                        If last_row < row Then
                            grid.Rows.Item(row - 1).Cells(4).Value = "N/A"
                        Else
                            grid.Rows.Item(row - 1).Cells(4).Value = ((his_feed(row - 1).Daily_Feed(1) - his_feed(row - 1 - 1).Daily_Feed(1)) / his_feed(row - 1 - 1).Daily_Feed(1)) * 100
                        End If
                    End If
                End If

                If grid.Rows.Item(row - 2).Cells(5).Value = 0 Then
                    grid.Rows.Item(row - 1).Cells(6).Value = "N/A"
                Else
                    If (last_row = row And _
                        his_feed(row - 1).Daily_Feed(2) <> 0) Then

                        '-100 is substracted because in Rig display 100% is 0% growth and not 100%
                        day_value = (his_feed(row - 1).Daily_Feed(2) * minutes_in_day) / The_Time
                        percent = (day_value / his_feed(row - 1 - 1).Daily_Feed(2)) * 100
                        grid.Rows.Item(row - 1).Cells(6).Value = percent - 100

                    Else
                        If last_row < row Then
                            grid.Rows.Item(row - 1).Cells(6).Value = "N/A"
                        Else
                            grid.Rows.Item(row - 1).Cells(6).Value = ((his_feed(row - 1).Daily_Feed(2) - his_feed(row - 1 - 1).Daily_Feed(2)) / his_feed(row - 1 - 1).Daily_Feed(2)) * 100
                        End If
                    End If
                End If

            Next row

            'converted before percent calculations
            For row = 0 To grid.Rows.Count - 1 Step 1
                ' Weights are converted to display units only after every percentage is computed,
                ' so the zero tests and ratios above work on stored values.
                grid.Rows(row).Cells(1).Value = CInt(WeightToView(grid.Rows(row).Cells(1).Value, False))
                grid.Rows(row).Cells(3).Value = CInt(WeightToView(grid.Rows(row).Cells(3).Value, False))
                grid.Rows(row).Cells(5).Value = CInt(WeightToView(grid.Rows(row).Cells(5).Value, False))


                ' Percentage cells that are not N/A are reformatted to one decimal, so 12.345
                ' becomes 12.3.
                If Convert.ToString(grid.Rows(row).Cells(2).Value) <> "N/A" Then
                    new_str = String.Format("{0:0.0}", Convert.ToSingle(grid.Rows(row).Cells(2).Value))
                    grid.Rows(row).Cells(2).Value = new_str
                End If

                If Convert.ToString(grid.Rows(row).Cells(4).Value) <> "N/A" Then
                    new_str = String.Format("{0:0.0}", Convert.ToSingle(grid.Rows(row).Cells(4).Value))
                    grid.Rows(row).Cells(4).Value = new_str
                End If

                If Convert.ToString(grid.Rows(row).Cells(6).Value) <> "N/A" Then
                    new_str = String.Format("{0:0.0}", Convert.ToSingle(grid.Rows(row).Cells(6).Value))
                    grid.Rows(row).Cells(6).Value = new_str
                End If
            Next

        Catch excep As Exception
            Throw

        End Try
    End Sub

    Public Overrides Sub Collect_UpdateGrid(ByRef grid As DataGridView)
        Try
            ' Rebuilds the grid from scratch with seven columns named 0-6, then one empty row per
            ' database row. These rows must exist before ArrangeUpdatedGrid writes into them by
            ' index.
            grid.Rows.Clear()
            grid.Columns.Clear()

            For i As Integer = 0 To 6 Step 1
                grid.Columns.Add(i, i)
            Next i

            For i As Integer = 0 To m_objCollectDatabase.DataTable.Rows.Count - 1
                grid.Rows.Add()
            Next

            ArrangeUpdatedGrid(grid)

            For i As Integer = 0 To grid.Columns.Count - 1 Step 1
                ' Headers come from the keys PB_His_Feed0 through PB_His_Feed6 and are set after
                ' the grid is filled.
                grid.Columns(i).HeaderText = Language("PB_His_Feed" & i)
                grid.Columns(i).Width = 80
            Next i

            grid.Columns(0).Width = 40
            grid.ReadOnly = True
            grid.Columns(0).Frozen = True

        Catch excep As Exception
            Throw

        End Try
    End Sub

    Public Overrides Sub Collect_CopyGridToFullGrid(ByRef from_grid As DataGridView, ByRef to_grid As DataGridView)
        MyBase.Collect_CopyGridToFullGrid(from_grid, to_grid)

        Dim j As Integer
        Dim i As Integer
        Dim strFrontName As String

        strFrontName = Language("Menu_5_5P") + " "

        Try

            ' j is the index of the first new column, so a to_grid with 4 columns gets the feed
            ' values in columns 4, 5 and 6. Only the first new header carries the localized table
            ' name as a prefix.
            j = to_grid.Columns.Count
            to_grid.Columns.Add(1, strFrontName + from_grid.Columns(1).HeaderText)
            to_grid.Columns.Add(1, from_grid.Columns(3).HeaderText)
            to_grid.Columns.Add(1, from_grid.Columns(5).HeaderText)

            ' Stops at Rows.Count - 2, so from_grid's last row is not copied. to_grid must already
            ' have at least that many rows.
            For i = 0 To from_grid.Rows.Count - 2 Step 1
                to_grid.Item(j, i).Value = from_grid.Item(1, i).Value
                to_grid.Item(j + 1, i).Value = from_grid.Item(3, i).Value
                to_grid.Item(j + 2, i).Value = from_grid.Item(5, i).Value

            Next

        Catch excep As Exception
            Throw

        End Try
    End Sub

#End Region


End Class
