' Decodes a history table of per-day digital counter records from a device buffer, shows them in a
' grid and chart, and stores them in the collection database; a second small class holds a
' one-byte alarm flag. Each record carries a daily and a total value for two counters. CopyData or
' Collect_CopyData fills history_Counters from conv_buf first. The display path then runs
' SetRowsAndColsNum, ConvertDataFromStructureToDataTable and PrepareGridForDisplay, while the
' collection path runs UpdateDB and then Collect_UpdateGrid over that same array. Every public
' override acts only when Table_Version is 1.
Imports DalnoMex

Partial Public Class HistoryDigitalCounters
    Inherits cHisTable

    ''' <summary>
    ''' One entry per day; the constructor sizes it to 80 entries and Collect_CopyData resizes it to
    ''' the length it is given.
    ''' </summary>
    Dim history_Counters() As HistoryDigitalCounters_Struct

    Public Sub New()
        ReDim history_Counters(79)
        For i As Short = 0 To 79
            history_Counters(i).Initialize()
        Next
        m_intTableCommandID = 117
        _ShowColumnsHeader = True
        ' Four values per record, matching the 4 * 4 stride of the decode loops.
        struct_size = 4 * 4
        m_strTableName = "Menu_5_9P"

        select_last_row = True
        m_intRecordSize = struct_size


    End Sub

    ''' <summary>
    ''' For any Table_Version other than 1, the structures are left as they were.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' Buffer layout per record is daily(0), daily(1), total(0), total(1), so counter 1's values
    ''' are not adjacent. Reading starts at conv_buf index 1. j is the running buffer position and
    ''' only ElementConverter moves it; i just counts strides. Example: conv_buf.Length 1281 gives i
    ''' = 1, 17, …, 1265, which is 80 records filling k 0 to 79. A buffer longer than that indexes
    ''' past the 80 entries, and the exception is shown in a message box.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim i As Integer
        Dim j As Integer = 1
        Dim k As Integer

        Try

            k = 0
            For i = 1 To conv_buf.Length - 1 Step 4 * 4
                Utilities.ElementConverter(conv_buf, history_Counters(k).daily(0), data_direction, j, IsBigEndian)
                Utilities.ElementConverter(conv_buf, history_Counters(k).daily(1), data_direction, j, IsBigEndian)
                Utilities.ElementConverter(conv_buf, history_Counters(k).total(0), data_direction, j, IsBigEndian)
                Utilities.ElementConverter(conv_buf, history_Counters(k).total(1), data_direction, j, IsBigEndian)
                k += 1
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryDigitalCounters::CopyDataVer1")
        End Try

    End Sub

    ''' <summary>
    ''' For a version other than 1 no Return runs, so the Boolean result is the default False.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        End If
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim i As Integer
        Try
            dg_display.TheDataGrid.Columns(0).HeaderText = Language("Day")
            ' The same text template serves both counters; "#" is replaced by the counter number.
            dg_display.TheDataGrid.Columns(1).HeaderText = CStr((Language("Counter_Daily")).ToString.Replace("#", "1"))
            dg_display.TheDataGrid.Columns(2).HeaderText = CStr((Language("Counter_Total")).ToString.Replace("#", "1"))
            dg_display.TheDataGrid.Columns(3).HeaderText = CStr((Language("Counter_Daily")).ToString.Replace("#", "2"))
            dg_display.TheDataGrid.Columns(4).HeaderText = CStr((Language("Counter_Total")).ToString.Replace("#", "2"))
            For i = 0 To m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next

            dg_display.TheDataGrid.ReadOnly = True
            ' Columns 1 to 4 hold counter values and are shown with no decimal places; column 0 is
            ' the day.
            For i = 1 To 4
                dg_display.ColumnFormat(i) = "{0:0}"
            Next
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryDigitalCounters::DisplayDataGridVer1")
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

            ' The row count comes from the base class, and it must not exceed the number of
            ' entries in history_Counters, since UpdateDataGridVer1 indexes the array by row.
            m_intTableTotalRows = SetRowsNumber()
            m_intTableTotalColumns = 5
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryDigitalCounters::SetRowsAndColsNumVer1")

        End Try
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Grid column order regroups the buffer order so each counter's daily value sits beside its
    ''' total. Day label example: first_day 10 gives row 0 the label "11".
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer
        Try
            For i = 0 To m_intTableTotalRows - 1
                dg_table(i, 0) = CStr(i + 1 + first_day)
                dg_table(i, 1) = history_Counters(i).daily(0)
                dg_table(i, 2) = history_Counters(i).total(0)
                dg_table(i, 3) = history_Counters(i).daily(1)
                dg_table(i, 4) = history_Counters(i).total(1)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryDigitalCounters::UpdateDataGridVer1")
        End Try
    End Sub

    ''' <summary>
    ''' Nothing is written back, and the display grid is set read-only in DisplayDataGridVer1.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(ByVal col_num As Integer, ByVal row_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim SourceTable As New DataTable
        ' The chart gets a copy of the grid's DataTable, so later grid changes do not reach it.
        SourceTable = dg_table.GetDataTable.Copy()
        m_objChart = New ZalviNo.Chart(SourceTable, form_title, file_path, TableCaption, table_index.HistoryDigitalCounters, 0)
        m_objChart.Language = LangCollection


        m_objChart.AllowUpdateChart = False
        m_objChart.ShowUpToMax = True

        m_objChart.InitializeChart()
        m_objChart.ShowChart()
        Return True
    End Function

    Public Overrides Sub CreateTableInDB()
        MyBase.CreateTableInDB()
        Try
            ' Column order matches the five collect_table columns that UpdateDB inserts. Any
            ' exception from CreateTable is discarded here, so UpdateDB carries on to the inserts.
            m_objCollectDatabase.CreateTable("tbl_DIGITALCOUNTERS", New String() {"_DAY", "_DAILY_1", "_TOTAL_1", "_DAILY_2", "_TOTAL_2"})
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Unlike CopyDataVer1, this resizes the array to length entries and initializes each one
    ''' before decoding, and it rethrows errors to the caller instead of showing them. With length 0
    ''' the array is empty, so any buffer longer than one byte fails on the first record.
    ''' </summary>
    Public Overrides Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DalnoMex.DataDirection)
        Dim i As Integer
        Dim j As Integer = 1
        Dim k As Integer

        Try
            ReDim history_Counters(length - 1)
            k = 0
            For i = 1 To conv_buf.Length - 1 Step 4 * 4
                history_Counters(k).Initialize()
                Utilities.ElementConverter(conv_buf, history_Counters(k).daily(0), data_direction, j, IsBigEndian)
                Utilities.ElementConverter(conv_buf, history_Counters(k).daily(1), data_direction, j, IsBigEndian)
                Utilities.ElementConverter(conv_buf, history_Counters(k).total(0), data_direction, j, IsBigEndian)
                Utilities.ElementConverter(conv_buf, history_Counters(k).total(1), data_direction, j, IsBigEndian)
                k += 1
            Next

        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Fills one collect_table row per history_Counters entry, whatever rows is; values are
    ''' formatted as whole numbers. Day label is i + 1 + start_number.
    ''' </summary>
    Protected Overrides Sub Collect_UpdateValues(ByVal rows As Integer, ByVal cols As Integer, ByVal start_number As Integer)
        MyBase.Collect_UpdateValues(rows, cols, start_number)
        Dim i As Integer
        Try
            For i = 0 To history_Counters.Length - 1
                collect_table(i, 0) = CStr(i + 1 + start_number)
                collect_table(i, 1) = String.Format("{0:0}", history_Counters(i).daily(0))
                collect_table(i, 2) = String.Format("{0:0}", history_Counters(i).total(0))
                collect_table(i, 3) = String.Format("{0:0}", history_Counters(i).daily(1))
                collect_table(i, 4) = String.Format("{0:0}", history_Counters(i).total(1))
            Next

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Sub UpdateDB()
        Dim i As Integer
        ' Read before the base call, so numbering uses the value on entry.
        Dim start_day As Integer = collect_last_index
        MyBase.UpdateDB()
        Try
            m_objCollectDatabase.OpenConnection()
            CreateTableInDB()
            ' When the last collected day equals m_intGrowthDay, that day's stored row is deleted
            ' and numbering steps back one. Example: both are 5, so the day-5 row is deleted,
            ' start_day becomes 4, and the first inserted row is labelled 4 + 0 + 1 = 5, replacing
            ' it.
            If collect_last_index = m_intGrowthDay Then
                Me.DeleteRowByDay("tbl_DIGITALCOUNTERS", collect_last_index)
                If collect_last_index > 0 Then
                    start_day -= 1
                End If
            End If
            Collect_UpdateValues(history_Counters.Length - 1, 4, start_day)
            For i = 0 To history_Counters.Length - 1
                m_objCollectDatabase.InsertIntoDB("tbl_DIGITALCOUNTERS", New String() {collect_table(i, 0), collect_table(i, 1), collect_table(i, 2), collect_table(i, 3), collect_table(i, 4)})
            Next
            m_objCollectDatabase.CloseConnection()

        Catch ex As Exception
            ' The connection is closed on the failure path too before the exception goes on.
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub


    Public Overrides Sub ReadFromDB()

        Try
            ' The query result is held by the database object rather than returned.
            m_objCollectDatabase.OpenConnection("")
            m_objCollectDatabase.Read("SELECT * FROM tbl_DIGITALCOUNTERS")
            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()

            Throw
        End Try

    End Sub

    Public Overrides Sub Collect_UpdateGrid(ByRef grid As System.Windows.Forms.DataGridView)
        Dim i As Integer
        Try
            MyBase.Collect_UpdateGrid(grid)

            grid.Columns(1).HeaderText = (Language("Counter_Daily")).ToString.Replace("#", 1)
            grid.Columns(2).HeaderText = (Language("Counter_Total")).ToString.Replace("#", 1)
            grid.Columns(3).HeaderText = (Language("Counter_Daily")).ToString.Replace("#", 2)
            grid.Columns(4).HeaderText = (Language("Counter_Total")).ToString.Replace("#", 2)

            ' Width is set for as many grid columns as the database DataTable has; the day column
            ' is then narrowed.
            For i = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1
                grid.Columns(i).Width = 80
            Next
            grid.Columns(0).Width = 40
            grid.ReadOnly = True

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Appends every column of from_grid except the day to to_grid, with header text prefixed by
    ''' the Language("Menu_5_12P") text, then copies cell values across. Example: to_grid has 6
    ''' columns and from_grid has 5, so new columns 6 to 9 take source columns 1 to 4. to_grid needs
    ''' at least as many rows as from_grid.
    ''' </summary>
    Public Overrides Sub Collect_CopyGridToFullGrid(ByRef from_grid As System.Windows.Forms.DataGridView, ByRef to_grid As System.Windows.Forms.DataGridView)
        MyBase.Collect_CopyGridToFullGrid(from_grid, to_grid)
        Dim grid As New DataGridView
        Dim col_str As String = (Language("Menu_5_12P") + " ")
        Dim i As Integer
        Dim j As Integer
        Dim last_coulumn As Integer

        Try
            last_coulumn = to_grid.Columns.Count
            For i = 1 To from_grid.Columns.Count - 1    ' CSCIR001  remove the day
                ' The integer 1 becomes the column name; only the header text differs between
                ' added columns.
                to_grid.Columns.Add(1, col_str & from_grid.Columns(i).HeaderText)
            Next

            For i = last_coulumn To from_grid.Columns.Count - 1 + last_coulumn - 1
                For j = 0 To from_grid.Rows.Count - 1
                    ' The DataGridView indexer takes the column first and the row second.
                    to_grid(i, j).Value = from_grid(1 + i - last_coulumn, j).Value
                Next
            Next
        Catch ex As Exception
            Throw
        End Try

    End Sub
End Class


''' <summary>
''' Holds a single alarm-flag byte for command 87. It has no grid, chart or database handling; its
''' display overrides do nothing.
''' </summary>
Public Class AlarmFlag
    Inherits cHisTable

    Private alarm_flag As Byte

    Public Sub New()
        m_intTableCommandID = 87
        ' Starts at 1 until CopyData overwrites it from the buffer.
        alarm_flag = 1
    End Sub

    Public Property Item() As Byte
        Get
            Return alarm_flag
        End Get
        Set(ByVal value As Byte)
            alarm_flag = value
        End Set
    End Property

    ''' <summary>
    ''' Reads nothing from a device; it records the controller and secondary IDs and sizes conv_buf
    ''' to m_intTotalTableDataSize + 1 elements, then reports success.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As System.UInt16) As Boolean
        m_intControllerID = Primery
        curr_secondery = Secondery

        ReDim conv_buf(m_intTotalTableDataSize)
        Return True
    End Function

    ''' <summary>
    ''' Behaves like the other overload; bytes_to_read and offset are not used.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal bytes_to_read As System.UInt16, ByVal offset As System.UInt16) As Boolean
        m_intControllerID = Primery
        curr_secondery = Secondery

        ReDim conv_buf(m_intTotalTableDataSize)
        Return True
    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)

        Dim i As Integer

        Try

            ' The flag sits at buffer index 1, the same start position used by the counter
            ' decoding above.
            i = 1
            Utilities.ElementConverter(conv_buf, alarm_flag, data_direction, i, IsBigEndian)    ' 1 Byte (alarm_flag)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "AlarmFlag::CopyDataVer2")
        End Try

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub

End Class
