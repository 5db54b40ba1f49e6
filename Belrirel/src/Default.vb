' Keeps a per-day mortality history and moves it between a raw byte buffer, grid tables, a chart
' and the tbl_MORTALITY database table. Each HistoryMortality_Struct record holds three parallel
' slots of mortality, culled, total, a percentage kept in hundredths and an updated value. For
' version 1 of the table, CopyDataVer1 decodes conv_buf into the fixed 80-record array, and
' UpdateDataGridVer1 spreads each record over a 16-column row: a day number, then five columns per
' slot. The collect path works in this order: Collect_CopyData resizes the array to the received
' count and decodes it, then UpdateDB fills collect_table through Collect_UpdateValues and inserts
' one row per record.
Imports DalnoMex
Imports ZalviNo

''' <summary>
''' One day's record; each field is a three-slot array, and slot k of every field belongs to the
''' same group.
''' </summary>
Public Structure HistoryMortality_Struct
    <VBFixedArray(2)> Dim Mortality() As Short
    <VBFixedArray(2)> Dim Culled() As Short
    <VBFixedArray(2)> Dim Total() As Short
    <VBFixedArray(2)> Dim Precent() As Short
    <VBFixedArray(2)> Dim Update() As Integer
    ''' <summary>
    ''' VBFixedArray only records the size and does not allocate, so every record needs Initialize
    ''' before any field is read or converted; ReDim (2) gives indexes 0 to 2.
    ''' </summary>
    Sub Initialize()
        ReDim Mortality(2)
        ReDim Culled(2)
        ReDim Total(2)
        ReDim Precent(2)
        ReDim Update(2)
    End Sub
End Structure

''' <summary>
''' Read-only history table; UpdateStruct and ValueValidation are empty, so grid edits never reach
''' the records.
''' </summary>
Public Class HistoryMortality
    Inherits cHisTable
    ''' <summary>
    ''' Eighty records, index 0 to 79, until Collect_CopyData replaces the array with one sized to
    ''' the received data.
    ''' </summary>
    Friend his_mortality(79) As HistoryMortality_Struct 'Mortality history at pp menu 5/6
    Sub New()
        MyBase.New()
        m_intTableCommandID = 89
        Dim i As Integer
        For i = 0 To 79
            his_mortality(i).Initialize()
        Next
        ' Len counts the fixed arrays at their declared sizes: twelve Shorts and three Integers,
        ' 36 bytes. This value is the record size and the stride of the copy loops.
        struct_size = Len(his_mortality(0))
        m_strTableName = "Menu_5_6P"
        select_last_row = True
        m_intRecordSize = struct_size
    End Sub

    ''' <summary>
    ''' The value returned is a copy of the structure, but its arrays are the same objects, so
    ''' writing to an array element changes the stored record.
    ''' </summary>
    Default Public ReadOnly Property HisMortality(ByVal i As Integer) As HistoryMortality_Struct
        Get
            Return his_mortality(i)
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Only version 1 is handled; any other version leaves the records as they are.
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
        End Select
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        ' The buffer position starts at 1 and is never advanced here, so the loop depends on
        ' ElementConverter to step through conv_buf.
        Dim i As Integer = 1
        Try
            Dim ha As Integer = 0
            ' One pass per record. For example, a data size of 360 with 36-byte records gives l =
            ' 1, 37, ..., 325, which is ten records, ha 0 to 9. More than 80 records would index
            ' past the array and end in the message box.
            For l = 1 To m_intTotalTableDataSize Step Len(his_mortality(0))
                ' The buffer layout groups records by field, not by column: all three Mortality
                ' values, then Culled, Total, Precent and Update, each in slot order. The order of
                ' these calls must match it exactly.
                Call Utilities.ElementConverter(conv_buf, his_mortality(ha).Mortality(0), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(ha).Mortality(1), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(ha).Mortality(2), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(ha).Culled(0), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(ha).Culled(1), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(ha).Culled(2), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(ha).Total(0), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(ha).Total(1), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(ha).Total(2), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(ha).Precent(0), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(ha).Precent(1), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(ha).Precent(2), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(ha).Update(0), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(ha).Update(1), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(ha).Update(2), data_direction, i, IsBigEndian)
                ha = ha + 1
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Mortality::CopyDataVer1")
        End Try
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Select Case Table_Version
            Case 1
                Return DisplayDataGridVer1(dg_display)
            Case Else
                ' Nothing converted to Boolean is False, so other versions report failure.
                Return Nothing
        End Select
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        Dim cols_no As Integer = m_intTableTotalColumns - 1
        Dim hg As Integer
        Try
            For hg = 0 To cols_no
                ' Str gives a leading space for non-negative numbers, and Trim removes it. Column
                ' 3 therefore looks up "PPE_His_Mortality3".
                dg_display.TheDataGrid.Columns(hg).HeaderText = CStr(Language("PPE_His_Mortality" & Trim(Str(hg))))
                dg_display.ColumnAlignment(hg) = DataGridViewContentAlignment.MiddleCenter
            Next
            dg_display.TheDataGrid.ReadOnly = True
            ' Freezing the day column keeps it visible while the fifteen data columns scroll.
            dg_display.TheDataGrid.Columns(0).Frozen = True
            dg_display.TheDataGrid.Columns(0).DividerWidth = 3
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Mortality::DisplayDataGridVer1")
            Return False
        End Try
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        Select Case Table_Version
            Case 1
                SetRowsAndColsNumVer1()
        End Select
    End Sub

    Private Sub SetRowsAndColsNumVer1()
        Try
            m_intTableTotalRows = SetRowsNumber()
            ' Sixteen columns: one day column plus five per slot for three slots.
            m_intTableTotalColumns = 16
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Mortality::SetRowsAndColsNumVer1")
        End Try
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Select Case Table_Version
            Case 1
                UpdateDataGridVer1(dg_table)
        End Select
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim i As Integer
        Try
            For i = 0 To m_intTableTotalRows - 1
                ' The day is the row index offset by first_day. With first_day 10, row 0 shows
                ' "11".
                dg_table(i, 0) = CStr(i + 1 + first_day)
                dg_table(i, 1) = his_mortality(i).Mortality(0)
                dg_table(i, 2) = his_mortality(i).Culled(0)
                dg_table(i, 3) = his_mortality(i).Total(0)
                ' Precent is stored in hundredths, so 1234 shows as "12.34".
                dg_table(i, 4) = String.Format("{0:0.00}", his_mortality(i).Precent(0) / 100)
                dg_table(i, 5) = his_mortality(i).Update(0)
                dg_table(i, 6) = his_mortality(i).Mortality(1)
                dg_table(i, 7) = his_mortality(i).Culled(1)
                dg_table(i, 8) = his_mortality(i).Total(1)
                dg_table(i, 9) = String.Format("{0:0.00}", his_mortality(i).Precent(1) / 100)
                dg_table(i, 10) = his_mortality(i).Update(1)
                dg_table(i, 11) = his_mortality(i).Mortality(2)
                dg_table(i, 12) = his_mortality(i).Culled(2)
                dg_table(i, 13) = his_mortality(i).Total(2)
                dg_table(i, 14) = String.Format("{0:0.00}", his_mortality(i).Precent(2) / 100)
                dg_table(i, 15) = his_mortality(i).Update(2)
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Mortality::UpdateDataGridVer1")
        End Try
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    End Sub

    Public Overrides Sub ValueValidation(ByVal col_num As Integer, ByVal row_num As Integer, ByRef dg_table As datagridTable)
    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean

        Dim tmp_table As New DataTable
        'Order the values in the master table in order to be charted as desired
        tmp_table = dg_table.GetDataTable.Copy

        ' Each RemoveAt shifts later columns left, so the repeated indexes drop Precent and Update
        ' of slot 0 (old 4 and 5), then of slot 1 (old 9 and 10 at 7), then of slot 2 (old 14 and
        ' 15 at 10). The chart is left with day plus mortality, culled and total for each slot,
        ' ten columns in all. Reordering these calls would remove the wrong columns.
        tmp_table.Columns.RemoveAt(4)
        tmp_table.Columns.RemoveAt(4)
        tmp_table.Columns.RemoveAt(7)
        tmp_table.Columns.RemoveAt(7)
        tmp_table.Columns.RemoveAt(10)
        tmp_table.Columns.RemoveAt(10)

        ' The chart gets the trimmed copy, so the caller's grid table keeps all sixteen columns.
        m_objChart = New Chart(tmp_table, form_title, file_path, TableCaption, table_index.HistoryMortality, 0)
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
            ' The column prefixes T, F and M follow slots 0, 1 and 2, in the same field order that
            ' Collect_UpdateValues writes.
            m_objCollectDatabase.CreateTable("tbl_MORTALITY", "_DAY", _
                                    "_T_MORT", "_T_CULL", "_T_TOTAL", "_T_PERCENT", "_T_UPDATED", _
                                    "_F_MORT", "_F_CULL", "_F_TOTAL", "_F_PERCENT", "_F_UPDATED", _
                                    "_M_MORT", "_M_CULL", "_M_TOTAL", "_M_PERCENT", "_M_UPDATED")
        Catch ex As Exception
            'If table exists - ignore
        End Try
    End Sub

    Public Overrides Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DataDirection)
        Dim i As Integer = 1
        Dim care As Integer = 0
        Try
            ' The array is replaced by exactly length records, and each is initialized before
            ' decoding so that its arrays exist.
            ReDim his_mortality(length - 1)
            For l = 0 To length - 1
                his_mortality(l).Initialize()
            Next

            ' conv_buf is read from index 1. For example, a buffer of length 73 with 36-byte
            ' records gives l = 1 and 37, so two records. A buffer holding more records than
            ' length raises an index error, which is rethrown.
            For l = 1 To conv_buf.Length - 1 Step Len(his_mortality(0))

                Call Utilities.ElementConverter(conv_buf, his_mortality(care).Mortality(0), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(care).Mortality(1), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(care).Mortality(2), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(care).Culled(0), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(care).Culled(1), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(care).Culled(2), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(care).Total(0), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(care).Total(1), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(care).Total(2), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(care).Precent(0), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(care).Precent(1), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(care).Precent(2), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(care).Update(0), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(care).Update(1), data_direction, i, IsBigEndian)
                Call Utilities.ElementConverter(conv_buf, his_mortality(care).Update(2), data_direction, i, IsBigEndian)

                care = care + 1
            Next
            care = 0
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Protected Overrides Sub Collect_UpdateValues(ByVal rows As Integer, ByVal cols As Integer, ByVal start_number As Integer)
        MyBase.Collect_UpdateValues(rows, cols, start_number)

        Dim icount As Integer

        Try
            ' Rows come from the array length, not from the rows argument. The day column is
            ' offset by start_number, so with start_number 4, record 0 becomes day "5".
            For icount = 0 To his_mortality.Length - 1
                collect_table(icount, 0) = CStr(icount + 1 + start_number)
                collect_table(icount, 1) = CStr(CInt(his_mortality(icount).Mortality(0)))
                collect_table(icount, 2) = CStr(CInt(his_mortality(icount).Culled(0)))
                collect_table(icount, 3) = CStr(CInt(his_mortality(icount).Total(0)))
                collect_table(icount, 4) = String.Format("{0:0.00}", his_mortality(icount).Precent(0) / 100)
                collect_table(icount, 5) = CStr(his_mortality(icount).Update(0))
                collect_table(icount, 6) = CStr(CInt(his_mortality(icount).Mortality(1)))
                collect_table(icount, 7) = CStr(CInt(his_mortality(icount).Culled(1)))
                collect_table(icount, 8) = CStr(CInt(his_mortality(icount).Total(1)))
                collect_table(icount, 9) = String.Format("{0:0.00}", his_mortality(icount).Precent(1) / 100)
                collect_table(icount, 10) = CStr(his_mortality(icount).Update(1))
                collect_table(icount, 11) = CStr(CInt(his_mortality(icount).Mortality(2)))
                collect_table(icount, 12) = CStr(CInt(his_mortality(icount).Culled(2)))
                collect_table(icount, 13) = CStr(CInt(his_mortality(icount).Total(2)))
                collect_table(icount, 14) = String.Format("{0:0.00}", his_mortality(icount).Precent(2) / 100)
                collect_table(icount, 15) = CStr(his_mortality(icount).Update(2))
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Sub UpdateDB()
        Dim i As Integer
        ' The index is read before the base UpdateDB call, so the numbering uses the value from
        ' before that call.
        Dim start_num As Integer = collect_last_index
        MyBase.UpdateDB()

        Try
            m_objCollectDatabase.OpenConnection()
            CreateTableInDB()

            ' When the last collected day equals the current growth day, that day's row is deleted
            ' and start_num moves back one. For example, with index 5 the rows are renumbered from
            ' day 5 (0 + 1 + 4), so day 5 is rewritten rather than duplicated. At index 0 nothing
            ' moves, and numbering starts at day 1.
            If collect_last_index = m_intGrowthDay Then
                DeleteRowByDay("tbl_MORTALITY", collect_last_index)
                If collect_last_index > 0 Then
                    start_num = start_num - 1
                End If
            End If

            ' Rows and columns are passed as last indexes, not counts: Length - 1 and 15.
            Collect_UpdateValues(his_mortality.Length - 1, 15, start_num)
            For i = 0 To his_mortality.Length - 1
                m_objCollectDatabase.InsertIntoDB("tbl_MORTALITY", collect_table(i, 0), _
                                                  collect_table(i, 1), collect_table(i, 2), collect_table(i, 3), collect_table(i, 4), collect_table(i, 5), _
                                                  collect_table(i, 6), collect_table(i, 7), collect_table(i, 8), collect_table(i, 9), collect_table(i, 10), _
                                                  collect_table(i, 11), collect_table(i, 12), collect_table(i, 13), collect_table(i, 14), collect_table(i, 15))
            Next
            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            ' The connection is closed on failure as well, and the error is then passed on to the
            ' caller.
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub

    Public Overrides Sub ReadFromDB()
        Try
            ' The connection is opened, the full table is read and the connection is closed again
            ' within this one call.
            m_objCollectDatabase.OpenConnection("")
            m_objCollectDatabase.Read("SELECT * FROM tbl_MORTALITY")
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
            For i = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1
                grid.Columns(i).HeaderText = CStr(Language("PP_His_Mortality" & Trim(Str(i))))
                grid.Columns(i).Width = 100
            Next
            ' This is set after the loop so that the day header and narrower width override what
            ' the loop gave column 0.
            grid.Columns(0).HeaderText = CStr(Language("PP_Day"))
            grid.Columns(0).Width = 40
            grid.Columns(0).DividerWidth = 3

            grid.ReadOnly = True
            grid.Columns(0).Frozen = True
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Sub Collect_CopyGridToFullGrid(ByRef from_grid As DataGridView, ByRef to_grid As DataGridView)
        MyBase.Collect_CopyGridToFullGrid(from_grid, to_grid)

        Dim start_col As Integer
        Dim i As Integer
        Dim col_name As String
        Dim ppe_table As New DataGridView

        col_name = CStr(Language("Menu_5_6P") + " ")

        Try
            ' The column count is taken before adding, so the three new columns sit at start_col,
            ' start_col + 1 and start_col + 2.
            start_col = to_grid.Columns.Count
            ' Columns 3, 8 and 13 are the Total of slots 0, 1 and 2, each labelled with the
            ' localized table name in front.
            to_grid.Columns.Add(CStr(1), col_name & from_grid.Columns(3).HeaderText)
            to_grid.Columns.Add(CStr(1), col_name & from_grid.Columns(8).HeaderText)
            to_grid.Columns.Add(CStr(1), col_name & from_grid.Columns(13).HeaderText)

            ' This copies by row index and assumes to_grid already has at least as many rows as
            ' from_grid.
            For i = 0 To from_grid.Rows.Count - 1
                to_grid.Item(start_col, i).Value = from_grid.Item(3, i).Value
                to_grid.Item(start_col + 1, i).Value = from_grid.Item(8, i).Value
                to_grid.Item(start_col + 2, i).Value = from_grid.Item(13, i).Value
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub
End Class

''' <summary>
''' Sixteen Short time values, indexes 0 to 15. As with the mortality record, Initialize must run
''' before Time is used.
''' </summary>
Friend Structure HistoryHeaters_Srtuct
    <VBFixedArray(15)> Dim Time() As Short
    Sub Initialize()
        ReDim Me.Time(15)
    End Sub
End Structure
