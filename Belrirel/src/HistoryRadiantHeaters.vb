' Shows per-day radiant heater history as a read-only grid and a chart, and stores it in a
' database table. Raw bytes in conv_buf are unpacked into records of sixteen Rad_Heat values each.
' CopyDataVer1 does the unpacking for the display path and Collect_CopyData does it for the
' collection path. The display path then runs SetRowsAndColsNum,
' ConvertDataFromStructureToDataTable and PrepareGridForDisplay, each dispatched on Table_Version,
' and only version 1 is handled. The collection path runs UpdateDB, which fills collect_table
' through Collect_UpdateValues and inserts one row per record: column 0 holds the day number and
' the other columns hold values converted to time text.
Imports DalnoMex

Public Class HistoryRadiantHeaters
    Inherits cHisTable
    ''' <summary>
    ''' Holds 80 records until Collect_CopyData replaces it with an array sized by its length
    ''' argument, so later methods work on whichever size was set last. Each record's Rad_Heat
    ''' values map in order to grid columns 1 to 16.
    ''' </summary>
    Private his_rad_heaters(0 To 79) As HistoryRadHeaters_Struct

    Sub New()
        m_intTableCommandID = 72 'CONSTANT
        _ShowColumnsHeader = True
        ' Each record is initialized up front so its Rad_Heat array exists before any copy or
        ' display step reads it.
        For i As Integer = 0 To 79
            his_rad_heaters(i).Initialize()
        Next
        select_last_row = True
        ' struct_size and m_intRecordSize both take the length Len reports for one record, which
        ' is also the step of both copy loops.
        struct_size = Len(his_rad_heaters(0))
        m_strTableName = "Menu_5_8P"
        m_intRecordSize = struct_size
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' Only version 1 has a layout; with any other Table_Version the records are left as they
        ' are.
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' Unpacks conv_buf from index 1, one record per step of the record length. With a record
    ''' length of 32 and a buffer of length 65, i takes the values 1 and 33 and two records are
    ''' filled. The loop counter only decides how many records are read. The buffer position for
    ''' every value comes from ind, which starts at 1 and is passed to each ElementConverter call in
    ''' turn. More records than his_rad_heaters has slots raise an index error, which the Catch
    ''' shows in a message box instead of passing on.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim ind As Integer = 1
        Try
            Dim j_cnt As Integer = 0
            For i As Integer = 1 To (conv_buf.Length - 1) Step (Len(his_rad_heaters(0)))
                his_rad_heaters(j_cnt).Initialize()
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(0), data_direction, ind, Me.IsBigEndian)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(1), data_direction, ind, Me.IsBigEndian)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(2), data_direction, ind, Me.IsBigEndian)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(3), data_direction, ind, Me.IsBigEndian)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(4), data_direction, ind, Me.IsBigEndian)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(5), data_direction, ind, Me.IsBigEndian)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(6), data_direction, ind, Me.IsBigEndian)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(7), data_direction, ind, Me.IsBigEndian)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(8), data_direction, ind, Me.IsBigEndian)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(9), data_direction, ind, Me.IsBigEndian)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(10), data_direction, ind, Me.IsBigEndian)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(11), data_direction, ind, Me.IsBigEndian)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(12), data_direction, ind, Me.IsBigEndian)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(13), data_direction, ind, Me.IsBigEndian)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(14), data_direction, ind, Me.IsBigEndian)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(15), data_direction, ind, Me.IsBigEndian)
                j_cnt += 1
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryRadiantHeaters::CopyDataVer1")
        End Try
    End Sub

    ''' <summary>
    ''' For any Table_Version other than 1 the function reaches End Function and returns False, the
    ''' Boolean default.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else
        End If
    End Function

    ''' <summary>
    ''' Column 0 takes its header from the key "PPE_His_Mortality0". Columns 1 to 16 use
    ''' "PPE_His_Heaters" plus the column index minus one, so column 3 reads "PPE_His_Heaters2". The
    ''' loop depends on m_intTableTotalColumns having been set to 17 by SetRowsAndColsNumVer1. The
    ''' function returns False after showing the error if any step throws.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer
        Try
            For i = 0 To m_intTableTotalColumns - 1
                If i <> 0 Then
                    dg_display.TheDataGrid.Columns(i).HeaderText = Language("PPE_His_Heaters" & (i - 1).ToString)
                Else
                    dg_display.TheDataGrid.Columns(i).HeaderText = Language("PPE_His_Mortality" & "0")
                End If
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next
            dg_display.TheDataGrid.ReadOnly = True
            ' Freezing column 0 with a wider divider keeps the day number in view while the
            ' sixteen value columns scroll.
            dg_display.TheDataGrid.Columns(0).Frozen = True
            dg_display.TheDataGrid.Columns(0).DividerWidth = 3
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryRadiantHeaters::DisplayDataGridVer1")
            Return False

        End Try
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            SetRowsAndColsNumVer1()
        Else
        End If
    End Sub

    Private Sub SetRowsAndColsNumVer1()
        Try
            m_intTableTotalRows = SetRowsNumber()
            ' Seventeen columns means the day column plus one per Rad_Heat value. This count must
            ' match the sixteen values read per record and the Rad_Heat(j - 1) lookup in
            ' UpdateDataGridVer1.
            m_intTableTotalColumns = 17
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryRadiantHeaters::SetRowsAndColsNumVer1")
        End Try
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        Else
        End If
    End Sub

    ''' <summary>
    ''' Column 0 gets the day number i + 1 + first_day, so with first_day 10 the first row shows
    ''' "11". Every other cell j takes Rad_Heat(j - 1) of record i as time text from FromNumToTime.
    ''' Rows are read by index from his_rad_heaters, so m_intTableTotalRows above its length ends in
    ''' an index error, which the Catch shows, and the remaining cells stay unset.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim i, j As Integer
        Try
            For i = 0 To m_intTableTotalRows - 1
                dg_table(i, 0) = (i + 1 + first_day).ToString
            Next
            For j = 1 To (m_intTableTotalColumns - 1)
                For i = 0 To m_intTableTotalRows - 1
                    dg_table(i, j) = FromNumToTime(his_rad_heaters(i).Rad_Heat(j - 1))
                Next
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryRadiantHeaters::UpdateDataGridVer1")
        End Try
    End Sub

    ''' <summary>
    ''' Left empty: DisplayDataGridVer1 makes the grid read-only, and this override does not touch
    ''' the records.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        'none
    End Sub

    Public Overrides Sub ValueValidation(ByVal col_num As Integer, ByVal row_num As Integer, ByRef dg_table As datagridTable)
        'none
    End Sub

    ''' <summary>
    ''' Charts a copy of the grid's DataTable, which replaces the empty table created on the
    ''' previous line, so the chart does not work on the table the grid shows. Y values use the Time
    ''' type to match the FromNumToTime text in the value columns. AllowUpdateChart is turned off
    ''' before InitializeChart. The function returns True whenever no exception is raised.
    ''' </summary>
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim chart_data_table As New DataTable
        chart_data_table = dg_table.GetDataTable.Copy
        m_objChart = New ZalviNo.Chart(chart_data_table, form_title, file_path, TableCaption, table_index.HistoryRadiantHeaters, 0)
        m_objChart.Language = LangCollection
        m_objChart.Y_ValueType = Dundas.Charting.WinControl.ChartValueTypes.Time
        m_objChart.AllowUpdateChart = False
        m_objChart.InitializeChart()
        m_objChart.ShowChart()
        Return True
    End Function

    ''' <summary>
    ''' Creates tbl_RADIANT_HEATERS with _DAY followed by eight LOW/HIGH pairs. These seventeen
    ''' columns line up with collect_table columns 0 to 16 in UpdateDB. Any exception from
    ''' CreateTable is swallowed, so UpdateDB goes on to insert even if this step failed.
    ''' </summary>
    Public Overrides Sub CreateTableInDB()
        MyBase.CreateTableInDB()
        Try
            m_objCollectDatabase.CreateTable("tbl_RADIANT_HEATERS", New String() {"_DAY", "_LOW1", "_HIGH1",
                                                                                 "_LOW2", "_HIGH2", "_LOW3",
                                                                                 "_HIGH3", "_LOW4", "_HIGH4",
                                                                                 "_LOW5", "_HIGH5", "_LOW6",
                                                                                 "_HIGH6", "_LOW7", "_HIGH7",
                                                                                 "_LOW8", "_HIGH8"})
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Resizes his_rad_heaters to length records and initializes each one before unpacking;
    ''' CopyDataVer1 instead keeps the existing array. Here offsets come from the loop counter:
    ''' value k of a record is read at i + 2 * k, so a record starting at 33 reads its last value at
    ''' 63. A length of 0 leaves an empty array, and Len(his_rad_heaters(0)) in the loop header then
    ''' throws. Errors are rethrown to the caller rather than shown.
    ''' </summary>
    Public Overrides Sub Collect_CopyData(ByVal length As Integer, data_direction As DataDirection)
        Try
            ReDim his_rad_heaters(length - 1)
            For i As Integer = 0 To length - 1
                his_rad_heaters(i).Initialize()
            Next

            Dim j_cnt As Integer = 0
            For i As Integer = 1 To (conv_buf.Length - 1) Step (Len(his_rad_heaters(0)))
                his_rad_heaters(j_cnt).Initialize()
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(0), data_direction, i)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(1), data_direction, i + 2)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(2), data_direction, i + 4)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(3), data_direction, i + 6)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(4), data_direction, i + 8)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(5), data_direction, i + 10)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(6), data_direction, i + 12)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(7), data_direction, i + 14)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(8), data_direction, i + 16)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(9), data_direction, i + 18)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(10), data_direction, i + 20)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(11), data_direction, i + 22)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(12), data_direction, i + 24)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(13), data_direction, i + 26)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(14), data_direction, i + 28)
                ElementConverter(conv_buf, his_rad_heaters(j_cnt).Rad_Heat(15), data_direction, i + 30)
                j_cnt += 1
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' rows is the last record index, not a count, because the loop runs 0 To rows inclusive;
    ''' UpdateDB passes his_rad_heaters.Length - 1 and 16. Column 0 gets i + 1 + start_number, so
    ''' with start_number 4 the first row is day 5. Value columns 1 to cols take Rad_Heat(0) to
    ''' Rad_Heat(cols - 1) as time text. MyBase.Collect_UpdateValues runs before any cell is
    ''' written.
    ''' </summary>
    Protected Overrides Sub Collect_UpdateValues(ByVal rows As Integer, ByVal cols As Integer, ByVal start_number As Integer)
        MyBase.Collect_UpdateValues(rows, cols, start_number)
        Dim i, j As Integer
        Try
            For i = 0 To his_rad_heaters.Length - 1
                collect_table(i, 0) = (i + 1 + start_number).ToString
            Next
            For j = 1 To cols
                For i = 0 To rows
                    collect_table(i, j) = FromNumToTime(his_rad_heaters(i).Rad_Heat(j - 1))
                Next
            Next
            i = 0
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Sub UpdateDB()
        ' i takes collect_last_index before MyBase.UpdateDB runs, so the start day uses the value
        ' as it was on entry. The connection is closed on success, and on failure before the error
        ' is rethrown.
        Dim i As Integer = collect_last_index
        MyBase.UpdateDB()
        Try
            Dim ctl As Integer
            m_objCollectDatabase.OpenConnection("")
            CreateTableInDB()
            ' When the last collected day equals the growth day, that day's stored row is deleted
            ' and the start number drops by one so the day is written again. With both at 5, day 5
            ' is deleted, i becomes 4 and the first record is inserted as day 5. At 0 the start
            ' stays 0 and the first record becomes day 1.
            If collect_last_index = m_intGrowthDay Then
                DeleteRowByDay("tbl_RADIANT_HEATERS", collect_last_index)
                If collect_last_index > 0 Then
                    i -= 1
                End If
            End If
            Collect_UpdateValues((his_rad_heaters.Length - 1), 16, i)
            ' One insert per record: the day plus sixteen values, in the column order
            ' CreateTableInDB uses.
            For ctl = 0 To his_rad_heaters.Length - 1
                m_objCollectDatabase.InsertIntoDB("tbl_RADIANT_HEATERS", New String() {collect_table(ctl, 0), _
                                                                                       collect_table(ctl, 1), _
                                                                                       collect_table(ctl, 2), _
                                                                                       collect_table(ctl, 3), _
                                                                                       collect_table(ctl, 4), _
                                                                                       collect_table(ctl, 5), _
                                                                                       collect_table(ctl, 6), _
                                                                                       collect_table(ctl, 7), _
                                                                                       collect_table(ctl, 8), _
                                                                                       collect_table(ctl, 9), _
                                                                                       collect_table(ctl, 10), _
                                                                                       collect_table(ctl, 11), _
                                                                                       collect_table(ctl, 12), _
                                                                                       collect_table(ctl, 13), _
                                                                                       collect_table(ctl, 14), _
                                                                                       collect_table(ctl, 15), _
                                                                                       collect_table(ctl, 16)})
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
            ' Reads every row of tbl_RADIANT_HEATERS through m_objCollectDatabase;
            ' Collect_UpdateGrid takes its column count from m_objCollectDatabase.DataTable.
            m_objCollectDatabase.Read("SELECT * FROM tbl_RADIANT_HEATERS")
            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub

    Public Overrides Sub Collect_UpdateGrid(ByRef grid As DataGridView)
        Dim i As Integer
        Try
            MyBase.Collect_UpdateGrid(grid)

            ' One header per column of m_objCollectDatabase.DataTable, keyed "PB_His_Rad_Heaters"
            ' plus the column index, so the grid needs at least that many columns. Value columns
            ' get width 80; the day column is then narrowed to 40 and frozen.
            For i = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1
                grid.Columns(i).HeaderText = Language.Item("PB_His_Rad_Heaters" & i.ToString)
                grid.Columns(i).Width = 80
            Next
            grid.Columns(0).Width = 40
            grid.ReadOnly = True
            grid.Columns(0).Frozen = True
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Sub Collect_CopyGridToFullGrid(ByRef from_grid As System.Windows.Forms.DataGridView, ByRef to_grid As System.Windows.Forms.DataGridView)
        MyBase.Collect_CopyGridToFullGrid(from_grid, to_grid)
        Dim i, j As Integer
        Dim col_base As Integer
        Dim temp_grid As New DataGridView
        Dim col_txt As String
        col_txt = Language(m_strTableName) + " "
        Try
            ' Sixteen columns are appended after those already in to_grid. Each is titled with the
            ' translated table name and the source header. The values then come from from_grid
            ' columns 1 to 16, so the day column is left out. With five columns already in
            ' to_grid, the values land in columns 5 to 20. Every row of from_grid is copied, so
            ' to_grid needs at least as many rows.
            col_base = to_grid.Columns.Count
            For j = 1 To 16
                to_grid.Columns.Add(1, (col_txt) & (from_grid.Columns(j).HeaderText))
            Next
            For j = 0 To from_grid.Rows.Count - 1
                For i = 0 To 15
                    to_grid(col_base + i, j).Value = from_grid(1 + i, j).Value
                Next
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

End Class
