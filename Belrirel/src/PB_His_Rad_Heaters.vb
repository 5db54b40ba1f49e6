' Decodes a history table of records holding sixteen time values each from the shared byte buffer
' conv_buf, shows it in a read-only grid and chart, and stores it in the tbl_HEATERS database
' table. The display overrides act only when Table_Version is 1; for other versions they leave the
' array and grid untouched. On the display path, CopyData fills history_heaters, SetRowsAndColsNum
' sizes the grid, and ConvertDataFromStructureToDataTable fills it. On the collection path,
' Collect_CopyData resizes and fills the array, then UpdateDB builds collect_table through
' Collect_UpdateValues and inserts one database row per record.
Option Explicit On
Imports DalnoMex
Imports System.Windows.Forms
Imports ZalviNo
Imports Dundas.Charting.WinControl


Public Class HistoryHeaters
    Inherits cHisTable

    ''' <summary>
    ''' Fixed at 80 records for the display path; Collect_CopyData re-dimensions it to the collected
    ''' record count.
    ''' </summary>
    Private history_heaters(79) As HistoryHeaters_Srtuct

#Region "---- New -----"
    Public Sub New()

        m_intTableCommandID = 90
        _ShowColumnsHeader = True
        For i As Integer = 0 To 79
            history_heaters(i).Initialize()
        Next
        select_last_row = True
        ' The record byte size comes from Len of one initialized record, so Initialize must run
        ' first to give its fixed array a size; the same value is the step used when walking
        ' conv_buf.
        struct_size = Len(history_heaters(0))
        m_strTableName = "Menu_5_7P"
        m_intRecordSize = struct_size

    End Sub
#End Region
#Region "---- Copy Data -----"
    ' Copy Data to the structures
    'Copy data to VelvonoTable
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If

    End Sub

    ''' <summary>
    ''' Reads or writes, depending on data_direction, every record in conv_buf in field order
    ''' Time(0) to Time(15), with IsBigEndian choosing the byte order.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim start_index As Integer = 1
        Try
            Dim index As Integer = 0
            ' indx only counts records and is not used in the body; the buffer position is
            ' start_index, handed to every ElementConverter call. With a record size of 32 and a
            ' buffer length of 65, indx takes the values 1 and 33, so two records are converted.
            For indx = 1 To conv_buf.Length - 1 Step Len(history_heaters(0))
                ElementConverter(conv_buf, history_heaters(index).Time(0), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(1), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(2), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(3), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(4), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(5), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(6), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(7), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(8), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(9), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(10), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(11), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(12), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(13), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(14), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(15), data_direction, start_index, IsBigEndian)
                ' index is not checked against the array bound, so 80 records is the most this
                ' path can hold; going past it ends in the Catch below.
                index += 1
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryHeaters::CopyDataVer1")
        End Try
    End Sub

#End Region
#Region " --- Display Grid ---"
    'response to PrepareGridForDisplay
    'place for describe of struct fields as the coordinator grid need.
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns False only when an exception occurs; the caller gets True once headers, alignment
    ''' and freezing are set.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Try
            For i As Integer = 0 To m_intTableTotalColumns - 1
                If i <> 0 Then
                    ' Arithmetic binds tighter than &, so column 1 reads key PPE_His_Heaters0 and
                    ' column 16 reads PPE_His_Heaters15.
                    dg_display.TheDataGrid.Columns(i).HeaderText = Language("PPE_His_Heaters" & i - 1)
                Else
                    dg_display.TheDataGrid.Columns(i).HeaderText = Language("PPE_His_Mortality0")
                End If
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next
            dg_display.TheDataGrid.ReadOnly = True
            ' Freezing the day column keeps it visible while scrolling across the sixteen time
            ' columns.
            dg_display.TheDataGrid.Columns(0).Frozen = True

            Return True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryHeaters::DisplayDataGridVer1")
            Return False
        End Try
    End Function
#End Region
#Region "--- Update Data to Grid -----"
    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            SetRowsAndColsNumVer1()
        End If

    End Sub

    Private Sub SetRowsAndColsNumVer1()
        Try
            m_intTableTotalRows = SetRowsNumber()

            ' One day column plus the sixteen time fields of each record.
            m_intTableTotalColumns = 17
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryHeaters::SetRowsAndColsNumVer1")
        End Try

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Assumes m_intTableTotalRows is no more than the records in history_heaters, since each row
    ''' reads the record at the same index.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Try
            For current_row As Integer = 0 To m_intTableTotalRows - 1
                ' Day numbers are offset by first_day; with first_day 10, row 0 shows 11.
                dg_table(current_row, 0) = (current_row + 1 + first_day).ToString

            Next
            For col_Number As Integer = 1 To m_intTableTotalColumns - 1
                For row_Number As Integer = 0 To m_intTableTotalRows - 1
                    ' Grid column c shows field c - 1, converted to text by FromNumToTime.
                    dg_table(row_Number, col_Number) = FromNumToTime(history_heaters(row_Number).Time(col_Number - 1))
                Next
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryHeaters::UpdateDataGridVer1")
        End Try
    End Sub
#End Region
#Region "Update Struct Data from Grid"
    ''' <summary>
    ''' Left empty: grid edits are never written back to the records, which matches the grid being
    ''' set read-only.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    'nothing to do
    Public Overrides Sub ValueValidation(ByVal col_num As Integer, ByVal row_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
    End Sub

#End Region
#Region "Excel support"
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim temp_table As New DataTable
        ' Copying the DataTable gives the chart its own data, so later changes to the grid do not
        ' reach it.
        temp_table = dg_table.GetDataTable.Copy
        m_objChart = New ZalviNo.Chart(temp_table, form_title, file_path, TableCaption, table_index.HistoryHeaters, 0)
        m_objChart.Language = LangCollection
        m_objChart.Y_ValueType = ChartValueTypes.Time
        ' AllowUpdateChart is turned off, so the chart is treated as a view of the copied data.
        m_objChart.AllowUpdateChart = False
        m_objChart.InitializeChart()
        m_objChart.ShowChart()
        Return True
    End Function
#End Region

#Region "DB Support Functions"
    ''' <summary>
    ''' Column order here must match the argument order in UpdateDB: _DAY, then field pairs
    ''' _Low1/_High1 to _Low8/_High8 taking Time(0) to Time(15).
    ''' </summary>
    Public Overrides Sub CreateTableInDB()
        MyBase.CreateTableInDB()
        Try
            ' Any exception from table creation is discarded, so UpdateDB goes on to insert rows.
            m_objCollectDatabase.CreateTable("tbl_HEATERS", "_DAY", "_Low1", "_High1", "_Low2", "_High2", "_Low3", "_High3", "_Low4", "_High4", "_Low5", "_High5", "_Low6", "_High6", "_Low7", "_High7", "_Low8", "_High8")

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Unlike CopyDataVer1, sizes the array to length records first and rethrows errors instead of
    ''' showing them. The decode order must stay the same as in CopyDataVer1.
    ''' </summary>
    Public Overrides Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DataDirection)
        Dim start_index As Integer = 1
        Try
            ReDim history_heaters(length - 1)
            For i As Integer = 0 To length - 1
                history_heaters(i).Initialize()
            Next

            Dim index As Integer = 0
            For indx = 1 To conv_buf.Length - 1 Step Len(history_heaters(0))
                ElementConverter(conv_buf, history_heaters(index).Time(0), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(1), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(2), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(3), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(4), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(5), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(6), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(7), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(8), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(9), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(10), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(11), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(12), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(13), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(14), data_direction, start_index, IsBigEndian)
                ElementConverter(conv_buf, history_heaters(index).Time(15), data_direction, start_index, IsBigEndian)
                index += 1
            Next

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' rows is the last row index, not a count, because the inner loop is inclusive; UpdateDB
    ''' passes Length - 1, so 80 records give rows 0 to 79. cols 16 fills columns 1 to 16.
    ''' </summary>
    Protected Overrides Sub Collect_UpdateValues(ByVal rows As Integer, ByVal cols As Integer, ByVal start_number As Integer)
        MyBase.Collect_UpdateValues(rows, cols, start_number)
        Try

            For i As Integer = 0 To history_heaters.Length - 1
                ' Day for record i is i + 1 + start_number, so start_number 5 numbers the records
                ' 6, 7, 8 and on.
                collect_table(i, 0) = (i + 1 + start_number).ToString
            Next
            For col_number As Integer = 1 To cols
                For row_number As Integer = 0 To rows
                    collect_table(row_number, col_number) = FromNumToTime(history_heaters(row_number).Time(col_number - 1))
                Next
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Sub UpdateDB()
        ' collect_last_index is read before the base UpdateDB runs, and that value is the start
        ' number for the day column.
        Dim rec_num As Integer = collect_last_index
        MyBase.UpdateDB()
        Try
            m_objCollectDatabase.OpenConnection("")
            CreateTableInDB()
            ' When the last collected index equals m_intGrowthDay, rows for that day are deleted
            ' first and the numbering starts one lower. For example, 5 becomes 4, so the first
            ' inserted day is 5 rather than 6. At index 0 no decrement happens.
            If collect_last_index = m_intGrowthDay Then
                DeleteRowByDay("tbl_HEATERS", collect_last_index)
                If collect_last_index > 0 Then
                    rec_num -= 1
                End If
            End If
            Collect_UpdateValues(history_heaters.Length - 1, 16, rec_num)
            For i As Integer = 0 To history_heaters.Length - 1
                ' Inserts the day and sixteen time strings in the column order created by
                ' CreateTableInDB.
                m_objCollectDatabase.InsertIntoDB("tbl_HEATERS", collect_table(i, 0), collect_table(i, 1), collect_table(i, 2), collect_table(i, 3), collect_table(i, 4), collect_table(i, 5), collect_table(i, 6), collect_table(i, 7), collect_table(i, 8), collect_table(i, 9), collect_table(i, 10), collect_table(i, 11), collect_table(i, 12), collect_table(i, 13), collect_table(i, 14), collect_table(i, 15), collect_table(i, 16))
            Next
            m_objCollectDatabase.CloseConnection()

        Catch ex As Exception
            ' Closing in the Catch as well keeps the connection from staying open when an insert
            ' throws; the error still goes to the caller.
            m_objCollectDatabase.CloseConnection()
            Throw

        End Try
    End Sub

    Public Overrides Sub ReadFromDB()
        Try
            m_objCollectDatabase.OpenConnection("")
            ' Collect_UpdateGrid takes its column count from m_objCollectDatabase.DataTable, so
            ' this read is expected to run before it.
            m_objCollectDatabase.Read("SELECT * FROM tbl_HEATERS")
            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub

    Public Overrides Sub Collect_UpdateGrid(ByRef grid As DataGridView)
        Try
            MyBase.Collect_UpdateGrid(grid)
            For i As Integer = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1
                ' Header keys start at PB_His_Rad_Heaters0 for the day column, unlike the display
                ' grid, which uses separate keys for the day column.
                grid.Columns(i).HeaderText = Language("PB_His_Rad_Heaters" & i)
                grid.Columns(i).Width = 80
            Next
            grid.Columns(0).Width = 40
            grid.ReadOnly = True
            grid.Columns(0).Frozen = True

        Catch ex As Exception
            Throw
        End Try


    End Sub

    '  from_grid is assumed to be defined like to_grid (include the DayName column)
    Public Overrides Sub Collect_CopyGridToFullGrid(ByRef from_grid As DataGridView, ByRef to_grid As DataGridView)
        MyBase.Collect_CopyGridToFullGrid(from_grid, to_grid)
        Dim to_col_index As Integer
        Dim from_col_index As Integer
        Dim row As Integer
        Dim prefix_string As String

        Dim factory_grid As New DataGridView
        prefix_string = Language(m_strTableName) + " "
        Try
            ' The old column count is where the sixteen new columns begin; with 5 existing columns
            ' they take indexes 5 to 20, and source column 1 lands in column 5.
            to_col_index = to_grid.Columns.Count   ' # of columns before change
            For i As Integer = 1 To 16   ' skipping the first column (Day number)
                ' Each added header is the localized table name followed by the source header, so
                ' columns from different tables can be told apart.
                to_grid.Columns.Add(1, prefix_string & from_grid.Columns(i).HeaderText)
            Next

            ' Rows are matched by index, so to_grid must already have at least as many rows as
            ' from_grid.
            For i As Integer = 0 To from_grid.Rows.Count - 1
                row = i
                For j As Integer = 0 To 15
                    to_grid.Item(to_col_index + j, row).Value = from_grid.Item(j + 1, row).Value

                Next
            Next

        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region


End Class

#Region "Old Types"
''' <summary>
''' Sixteen Int16 values per record; VBFixedArray(15) declares an upper bound of 15, which gives Len
''' a fixed record size.
''' </summary>
Structure HistoryRadHeaters_Struct
    <VBFixedArray(15)> Public Rad_Heat() As Int16
    Public Sub Initialize()
        ' Without this ReDim the array is Nothing, so Initialize must run before the record is
        ' measured or filled.
        ReDim Rad_Heat(15)
    End Sub

End Structure
#End Region
