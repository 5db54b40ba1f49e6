' Decodes a controller's daily water history (two daily water values and a cool value per record)
' from a byte buffer, shows it in an eight-column grid with day-over-day percent changes, and
' saves and reloads it through the tbl_WATER database table. The live path goes through CopyData,
' SetRowsAndColsNum, ConvertDataFromStructureToDataTable and PrepareGridForDisplay, each acting
' only when Table_Version is 1. The collection path goes through Collect_CopyData, UpdateDB (which
' fills collect_table via Collect_UpdateValues), ReadFromDB and Collect_UpdateGrid. Both paths
' share the his_water array and the Time object that InitializeTable stores, and both read that
' clock, so InitializeTable must have found it first. On the growth day's row the partial
' consumption is scaled up to a full day before its percent change is computed.
Imports System.Windows.Forms
Imports DalnoMex

Public Class HistoryWater
    Inherits cHisTable
    ''' <summary>
    ''' One record per day, 80 by default; Collect_CopyData resizes it to the number of collected
    ''' records. Grid row r always reads his_water(r).
    ''' </summary>
    Dim his_water(79) As HistoryWater_struct
    ''' <summary>
    ''' Stays Nothing unless InitializeTable finds a related object whose type is named Time;
    ''' UpdateDataGridVer1 and Collect_UpdateValues both call it.
    ''' </summary>
    Dim m_Time As Time

    Sub New()
        MyBase.new()
        m_intTableCommandID = &H55
        Me._ShowColumnsHeader = True
        For i As Integer = 0 To 79
            his_water(i).Initialize()
        Next
        select_last_row = True
        ' Byte length of one record as Len measures it; it is the loop step in both decoders, so
        ' the record count comes from buffer size divided by this.
        struct_size = Len(his_water(0))
        m_strTableName = "Menu_5_4P"
        m_intRecordSize = struct_size

    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object,
                                         Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Matching is by type name only; if several objects are named Time, the last one wins.
        For i As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects.Item(i).GetType.Name
                Case "Time"
                    m_Time = _RelatedObjects.Item(i)

            End Select
        Next
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim buf_index As Integer = 1
        Dim index As Integer = 0
        Try
            index = 0

            ' With a 12-byte record and 960 bytes of data, i runs 1, 13, ..., 949, giving 80
            ' iterations and filling his_water(0) to his_water(79).
            For i As Integer = 1 To m_intTotalTableDataSize Step Len(his_water(0))
                ' Fields are read in the order cool, water 0, water 1, and buf_index carries the
                ' position from one call to the next; Collect_CopyData repeats this order, so both
                ' must change together.
                ElementConverter(conv_buf, his_water(index).cool, data_direction, buf_index, IsBigEndian)
                ElementConverter(conv_buf, his_water(index).Daily_Water(0), data_direction, buf_index, IsBigEndian)
                ElementConverter(conv_buf, his_water(index).Daily_Water(1), data_direction, buf_index, IsBigEndian)
                index += 1
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryWater::CopyDataVer5")
        End Try
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Column layout: 0 day, 1 total, 2 total percent, 3 water 1, 4 water 1 percent, 5 water 2, 6
    ''' water 2 percent, 7 cool, matching the tbl_WATER column names.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Try
            For i As Integer = 0 To m_intTableTotalColumns - 1
                dg_display.TheDataGrid.Columns(i).HeaderText = Language.Item("PPE_His_Water" & i)
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next
            dg_display.TheDataGrid.ReadOnly = True
            dg_display.TheDataGrid.Columns(0).Frozen = True
            ' Only the total percent column shows one decimal; every other column is rounded to a
            ' whole number.
            dg_display.ColumnFormat(2) = "{0:0.0}"
            dg_display.ColumnFormat(4) = "{0:0}"
            dg_display.ColumnFormat(6) = "{0:0}"
            dg_display.ColumnFormat(1) = "{0:0}"
            dg_display.ColumnFormat(3) = "{0:0}"
            dg_display.ColumnFormat(5) = "{0:0}"
            dg_display.ColumnFormat(7) = "{0:0}"
            dg_display.TheDataGrid.Columns(0).DividerWidth = 3

            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryWater::DisplayDataGridVer1")
            Return False
        End Try
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            SetRowsAndColsNumVer1()
        End If
    End Sub
    Private Sub SetRowsAndColsNumVer1()
        Try
            ' The row count comes from the base class; the column count is fixed at 8 to match the
            ' layout above.
            m_intTableTotalRows = SetRowsNumber()
            m_intTableTotalColumns = 8
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryWater::SetRowsAndColsNumVer1")
        End Try
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Try
            Dim today, yesterday As Single
            ' The clock is read from the controller and decoded before the rows, because the
            ' growth-day projection below divides by m_Time.GetTime.
            m_Time.ReadData(CByte(m_intControllerID), curr_secondery, 0)
            m_Time.CopyData(DataDirection.FromByteArray)
            For i As Integer = 1 To m_intTableTotalRows
                ' Day numbers are 1-based offsets from first_day, so with first_day 10 the first
                ' row shows day 11.
                dg_table(i - 1, 0) = i + first_day
                dg_table(i - 1, 1) = his_water(i - 1).Daily_Water(0) + his_water(i - 1).Daily_Water(1)
                dg_table(i - 1, 3) = his_water(i - 1).Daily_Water(0)
                dg_table(i - 1, 5) = his_water(i - 1).Daily_Water(1)
                dg_table(i - 1, 7) = his_water(i - 1).cool
                ' The first row has no previous day to compare with, so all three percent columns
                ' are N/A.
                If i = 1 Then
                    dg_table(0, 2) = "N/A"
                    dg_table(0, 4) = "N/A"
                    dg_table(0, 6) = "N/A"
                Else
                    ' A zero previous total would be the divisor, so the change is shown as N/A
                    ' instead.
                    If (Val(dg_table(i - 2, 1))) = 0 Then
                        dg_table(i - 1, 2) = "N/A"
                    ElseIf (m_intGrowthDay = i) And ((his_water(i - 1).Daily_Water(0) + his_water(i - 1).Daily_Water(1)) <> 0) Then
                        ' Partial-day consumption is scaled by 1440 (minutes in a day) over
                        ' GetTime. With a total of 300, GetTime 720 and a previous total of 500:
                        ' today is 600, 600 / 500 * 100 = 120, and the cell shows 20.
                        today = ((his_water(i - 1).Daily_Water(0) + his_water(i - 1).Daily_Water(1)) * 1440 / m_Time.GetTime)
                        yesterday = (today / (his_water(i - 1 - 1).Daily_Water(0) + his_water(i - 1 - 1).Daily_Water(1))) * 100
                        dg_table(i - 1, 2) = yesterday - (100)
                    ElseIf m_intGrowthDay < i Then
                        dg_table(i - 1, 2) = "N/A"
                    Else
                        ' Plain change against the previous total: 500 yesterday and 550 today
                        ' gives (550 - 500) / 500 * 100 = 10.
                        dg_table(i - 1, 2) = ((his_water(i - 1).Daily_Water(0) + his_water(i - 1).Daily_Water(1) - his_water(i - 1 - 1).Daily_Water(0) - _
                                               his_water(i - 1 - 1).Daily_Water(1)) / dg_table(i - 2, 1)) * 100
                    End If

                    ' Water 1 follows the same four cases as the total, using column 3 and
                    ' Daily_Water(0).
                    If (Val(dg_table(i - 2, 3))) = 0 Then
                        dg_table(i - 1, 4) = "N/A"
                    ElseIf (m_intGrowthDay = i) And (his_water(i - 1).Daily_Water(0) <> 0) Then
                        today = (his_water(i - 1).Daily_Water(0) * 1440 / m_Time.GetTime)
                        yesterday = (today / his_water(i - 1 - 1).Daily_Water(0)) * 100
                        dg_table(i - 1, 4) = yesterday - (100)
                    ElseIf m_intGrowthDay < i Then
                        dg_table(i - 1, 4) = "N/A"
                    Else
                        dg_table(i - 1, 4) = ((his_water(i - 1).Daily_Water(0) - his_water(i - 1 - 1).Daily_Water(0)) / his_water(i - 1 - 1).Daily_Water(0)) * 100
                    End If

                    ' Water 2 follows the same four cases, using column 5 and Daily_Water(1).
                    If (Val(dg_table(i - 2, 5))) = 0 Then
                        dg_table(i - 1, 6) = "N/A"
                    ElseIf (m_intGrowthDay = i) And (his_water(i - 1).Daily_Water(1) <> 0) Then
                        today = (his_water(i - 1).Daily_Water(1) * 1440 / m_Time.GetTime)
                        yesterday = (today / his_water(i - 1 - 1).Daily_Water(1)) * 100
                        dg_table(i - 1, 6) = yesterday - (100)
                    ElseIf m_intGrowthDay < i Then
                        dg_table(i - 1, 6) = "N/A"
                    Else
                        dg_table(i - 1, 6) = ((his_water(i - 1).Daily_Water(1) - his_water(i - 1 - 1).Daily_Water(1)) / his_water(i - 1 - 1).Daily_Water(1)) * 100
                    End If
                End If
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryWater::UpdateDataGridVer1")
        End Try
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        '       Nothing to do since this table is read only
    End Sub
    Public Overrides Sub ValueValidation(ByVal col_num As Integer, ByVal row_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        '       Nothing to do - no validation needed for this table
    End Sub
    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim temp_datatable As New DataTable
        ' Each removal shifts the later columns left. Removing 2 drops total percent; index 3 is
        ' then water 1 percent; index 4 is then water 2 percent. The chart gets day, total, water
        ' 1, water 2 and cool.
        temp_datatable = dg_table.GetDataTable.Copy
        temp_datatable.Columns.RemoveAt(2)
        temp_datatable.Columns.RemoveAt(3)
        If True Then
            temp_datatable.Columns.RemoveAt(4)
        End If
        m_objChart = New ZalviNo.Chart(temp_datatable, form_title, file_path, Me.TableCaption, table_index.HistoryWater, 0)
        m_objChart.Language = Me.LangCollection
        m_objChart.AllowUpdateChart = False
        m_objChart.AxisYInterval = 0
        m_objChart.InitializeChart()
        m_objChart.ShowChart()
        Return (True)

    End Function
    Public Overrides Sub CreateTableInDB()
        MyBase.CreateTableInDB()
        Try
            ' Any exception from CreateTable is swallowed, so UpdateDB can call this on every
            ' update without it stopping the insert.
            m_objCollectDatabase.CreateTable("tbl_WATER", _
                                                New String() {"_DAY", _
                                                            "_TOTAL_DAILY", _
                                                            "_TOTAL_DAILY_PERCENT", _
                                                            "_WATER_1_DAILY", _
                                                            "_WATER_1_DAILY_PERCENT", _
                                                            "_WATER_2_DAILY", _
                                                            "_WATER_2_DAILY_PERCENT", _
                                                            "_COOL_PAD"})
        Catch ex As Exception

        End Try
    End Sub
    Public Overrides Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DalnoMex.DataDirection)
        Dim buf_index As Integer = 1
        Dim index As Integer = 0
        Try
            ' The array is rebuilt to hold exactly length records, and each one is initialised
            ' before decoding writes into it.
            ReDim his_water(length - 1)
            For i As Integer = 0 To length - 1
                his_water(i).Initialize()
            Next

            index = 0

            ' Here the loop is bounded by conv_buf's length rather than m_intTotalTableDataSize;
            ' the field order matches CopyDataVer1.
            For i As Integer = 1 To conv_buf.Length - 1 Step Len(his_water(0))
                ElementConverter(conv_buf, his_water(index).cool, data_direction, buf_index, IsBigEndian)
                ElementConverter(conv_buf, his_water(index).Daily_Water(0), data_direction, buf_index, IsBigEndian)
                ElementConverter(conv_buf, his_water(index).Daily_Water(1), data_direction, buf_index, IsBigEndian)
                index += 1
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Protected Overrides Sub Collect_UpdateValues(ByVal rows As Integer, ByVal cols As Integer, ByVal start_number As Integer)
        MyBase.Collect_UpdateValues(rows, cols, start_number)

        Try


            For i As Integer = 1 To his_water.Length
                collect_table(i - 1, 0) = i + start_number   'COL_5_4_Date column
                ' Each water value is rounded to a whole number before adding, so 12.6 and 7.4
                ' store 13 + 7 = 20, not 20.0 from the raw sum.
                collect_table(i - 1, 1) = Val(String.Format("{0:0}", his_water(i - 1).Daily_Water(0))) + Val(String.Format("{0:0}", his_water(i - 1).Daily_Water(1)))
                ' The total percent slot holds the current clock value, not a percentage;
                ' ArrangeUpdatedGrid later reads column 2 as the divisor for the last row's
                ' projection.
                collect_table(i - 1, 2) = m_Time.GetTime
                collect_table(i - 1, 3) = Val(String.Format("{0:0}", his_water(i - 1).Daily_Water(0)))
                ' Water percent slots are stored as 0; ArrangeUpdatedGrid recomputes them for
                ' display.
                collect_table(i - 1, 4) = 0
                collect_table(i - 1, 5) = Val(String.Format("{0:0}", his_water(i - 1).Daily_Water(1)))
                collect_table(i - 1, 6) = 0
                collect_table(i - 1, 7) = his_water(i - 1).cool
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Sub UpdateDB()
        ' Captured before the base UpdateDB runs and then used as the starting day number for the
        ' rows written below.
        Dim rows_to_update As Integer = collect_last_index
        MyBase.UpdateDB()

        Try
            m_objCollectDatabase.OpenConnection("")
            CreateTableInDB()
            ' When the last collected day is the growth day, its stored row is partial, so it is
            ' deleted and the start number is lowered by one. With index 10, day 10 is deleted and
            ' the first record is rewritten as day 1 + 9 = 10.
            If collect_last_index = m_intGrowthDay Then
                DeleteRowByDay("tbl_WATER", collect_last_index)
                If collect_last_index > 0 Then
                    rows_to_update -= 1
                End If
            End If
            ' collect_table is filled for every record before any insert; column 0 becomes i +
            ' rows_to_update.
            Collect_UpdateValues(his_water.Length - 1, 9, rows_to_update)

            For i As Integer = 0 To his_water.Length - 1
                ' Water columns and cool are written as whole-number strings; columns 2, 4 and 6
                ' are written as stored.
                m_objCollectDatabase.InsertIntoDB("tbl_WATER", _
                                                 New String() {collect_table(i, 0), _
                                                               String.Format("{0:0}", Convert.ToSingle(collect_table(i, 1))), _
                                                               collect_table(i, 2), _
                                                               String.Format("{0:0}", Convert.ToSingle(collect_table(i, 3))), _
                                                               collect_table(i, 4), _
                                                               String.Format("{0:0}", Convert.ToSingle(collect_table(i, 5))), _
                                                               collect_table(i, 6), _
                                                               String.Format("{0:0}", Convert.ToSingle(collect_table(i, 7)))})
            Next
            m_objCollectDatabase.CloseConnection()

        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try

    End Sub
    Public Overrides Sub ReadFromDB()
        Try
            m_objCollectDatabase.OpenConnection("")
            ' Loads every stored day; Collect_UpdateGrid later takes its column count from
            ' m_objCollectDatabase.DataTable.
            m_objCollectDatabase.Read("SELECT * FROM tbl_WATER")
            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the three percent columns from the stored values in the grid, using the same four
    ''' cases as UpdateDataGridVer1, with the last grid row treated as the current day.
    ''' </summary>
    Private Sub ArrangeUpdatedGrid(ByRef grid As DataGridView)
        Dim today, yesterday As Single
        Dim today_col2 As Single
        Try
            For i As Integer = 1 To grid.Rows.Count
                ' Column 2 of row i is read before this loop overwrites it on the next pass, so it
                ' still holds the stored clock value. On the last pass the row's own column 2 is
                ' read before being replaced below.
                If i < grid.Rows.Count Then
                    today_col2 = Convert.ToSingle(grid.Item(2, i).Value)
                Else
                    today_col2 = Convert.ToSingle(grid.Item(2, i - 1).Value)

                End If
                ' As in the live grid, the first row has no previous day.
                If i = 1 Then
                    grid.Item(2, 0).Value = "N/A"
                    grid.Item(4, 0).Value = "N/A"
                    grid.Item(6, 0).Value = "N/A"
                Else

                    If (Val(grid.Item(1, i - 2).Value)) = 0 Then
                        grid.Item(2, i - 1).Value = "N/A"
                    ElseIf (grid.Rows.Count = i) And ((grid.Item(3, i - 1).Value + grid.Item(5, i - 1).Value) <> 0) Then
                        today = ((grid.Item(3, i - 1).Value + grid.Item(5, i - 1).Value) * 1440 / today_col2)
                        yesterday = (today / (grid.Item(3, i - 1 - 1).Value + grid.Item(5, i - 1 - 1).Value)) * 100
                        grid.Item(2, i - 1).Value = String.Format("{0:0.0}", yesterday - (100))
                    ElseIf grid.Rows.Count < i Then
                        grid.Item(2, i - 1).Value = "N/A"
                    Else
                        ' Cells are converted with CSng because grid values come back as objects;
                        ' total percent keeps one decimal, while the water columns below are
                        ' rounded to whole numbers.
                        grid.Item(2, i - 1).Value = String.Format("{0:0.0}", _
                                                                  (((CSng(grid.Item(3, i - 1).Value) + CSng(grid.Item(5, i - 1).Value) - CSng(grid.Item(3, i - 1 - 1).Value) - _
                                                                   CSng(grid.Item(5, i - 1 - 1).Value)) / CSng(grid.Item(1, i - 2).Value)) * 100))
                    End If

                    If (Val(grid.Item(3, i - 2).Value)) = 0 Then
                        grid.Item(4, i - 1).Value = "N/A"
                    ElseIf (grid.Rows.Count = i) And (grid.Item(3, i - 1).Value <> 0) Then
                        today = (grid.Item(3, i - 1).Value * 1440 / today_col2)
                        yesterday = (today / grid.Item(3, i - 1 - 1).Value) * 100
                        grid.Item(4, i - 1).Value = String.Format("{0:0}", yesterday - (100))
                    ElseIf grid.Rows.Count < i Then
                        grid.Item(4, i - 1).Value = "N/A"
                    Else
                        grid.Item(4, i - 1).Value = String.Format("{0:0}", ((CSng(grid.Item(3, i - 1).Value) - CSng(grid.Item(3, i - 1 - 1).Value)) / CSng(grid.Item(3, i - 1 - 1).Value)) * 100)
                    End If

                    If Val(grid.Item(5, i - 2).Value) = 0 Then
                        grid.Item(6, i - 1).Value = "N/A"
                    ElseIf (grid.Rows.Count = i) And (grid.Item(5, i - 1).Value <> 0) Then
                        today = (grid.Item(5, i - 1).Value * 1440 / today_col2)
                        yesterday = (today / grid.Item(5, i - 1 - 1).Value) * 100
                        grid.Item(6, i - 1).Value = String.Format("{0:0}", yesterday - (100))
                    ElseIf grid.Rows.Count < i Then
                        grid.Item(6, i - 1).Value = "N/A"
                    Else
                        grid.Item(6, i - 1).Value = String.Format("{0:0}", ((CSng(grid.Item(5, i - 1).Value) - CSng(grid.Item(5, i - 1 - 1).Value)) / CSng(grid.Item(5, i - 1 - 1).Value)) * 100)
                    End If
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Overrides Sub Collect_UpdateGrid(ByRef grid As DataGridView)
        Try
            MyBase.Collect_UpdateGrid(grid)
            ArrangeUpdatedGrid(grid)

            ' Header height grows by 30 for each column, ending at 30 times the column count, for
            ' example 240 for 8 columns.
            For i As Integer = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1
                grid.Columns(i).HeaderText = Language.Item("PP_His_Water" & i)
                grid.Columns(i).Width = 80
                grid.ColumnHeadersHeight = 30 * (i + 1)
            Next
            ' The last column takes header key 8, and column 0 then gets its own narrower width
            ' and header.
            grid.Columns(m_objCollectDatabase.DataTable.Columns.Count - 1).HeaderText = Language.Item("PP_His_Water" & 8)
            grid.Columns(0).Width = 40
            grid.ReadOnly = True
            grid.Columns(0).Frozen = True
            grid.Columns(0).HeaderText = Language.Item("PB_Alarm_Event2")
        Catch ex As Exception
            Throw
        End Try

    End Sub
    Public Overrides Sub Collect_CopyGridToFullGrid(ByRef from_grid As DataGridView, ByRef to_grid As DataGridView)
        MyBase.Collect_CopyGridToFullGrid(from_grid, to_grid)
        Dim temp_grid As DataGridView = New DataGridView
        Dim time_text As String
        time_text = Language.Item("Menu_5_4P") + " "
        Try
            ' Captured before the three Adds, so total_col, total_col + 1 and total_col + 2 point
            ' at the new total, water 1 and water 2 columns.
            Dim total_col As Integer = to_grid.Columns.Count
            to_grid.Columns.Add(1, time_text & from_grid.Columns(1).HeaderText)
            to_grid.Columns.Add(1, from_grid.Columns(3).HeaderText)
            to_grid.Columns.Add(1, from_grid.Columns(5).HeaderText)

            ' Rows are copied by index, so to_grid must already have at least as many rows as
            ' from_grid.
            For i As Integer = 0 To from_grid.Rows.Count - 1
                to_grid.Item(total_col, i).Value = from_grid.Item(1, i).Value   ' total water
                to_grid.Item(total_col + 1, i).Value = from_grid.Item(3, i).Value ' water1
                to_grid.Item(total_col + 2, i).Value = from_grid.Item(5, i).Value ' water2

            Next

        Catch ex As Exception
            Throw
        End Try

    End Sub

End Class
