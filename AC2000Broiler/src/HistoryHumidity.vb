' Moves humidity history records (a minimum, average and maximum byte per day) between a raw
' conversion buffer, grid tables, the tbl_Humidity database table and a chart, as a subclass of
' cHisTable. CopyData and Collect_CopyData fill m_structHumid from conv_buf through
' ElementConverter, and UpdateDataGridVer1 or Collect_UpdateValues turn that array into rows
' numbered by day. UpdateDB rebuilds database rows from the collected array, and ReadFromDB
' queries the table. Collect_UpdateGrid and Collect_CopyGridToFullGrid then lay the results out in
' DataGridViews. Only table version 1 is converted; other versions leave the array and grids
' untouched.
Imports DalnoMex
Imports ZalviNo
Imports System.Windows.Forms
Public Class HistoryHumidity
    Inherits cHisTable

    ''' <summary>
    ''' One record per day, three Bytes, so Len of a Humid gives the 3-byte record size used for
    ''' struct_size and m_intRecordSize.
    ''' </summary>
    Structure Humid
        Dim Min As Byte
        Dim Avg As Byte
        Dim Max As Byte
    End Structure

    ''' <summary>
    ''' Declared with upper bound 500, so 501 records, until Collect_CopyData re-dimensions it to
    ''' the collected length.
    ''' </summary>
    Private m_structHumid(500) As Humid

    Sub New()
        MyBase.New()
        m_intTableCommandID = 59
        struct_size = Len(m_structHumid(0))
        m_strTableName = "AC_Menu_3_2"
        m_boolUseGraph = True
        m_intRecordSize = struct_size
    End Sub

    Overrides Sub CopyData(ByVal data_direction As DataDirection)

        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If

    End Sub

    ''' <summary>
    ''' Each field is converted as a single byte in the order Min, Avg, Max, which is the layout
    ''' read from or written to conv_buf depending on data_direction. Only the first m_intGrowthDay
    ''' records are touched.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim len As Integer = 1
        Dim ii As Integer

        For ii = 0 To m_intGrowthDay - 1
            Call ElementConverter(conv_buf, m_structHumid(ii).Min, data_direction, len, IsBigEndian)
            Call ElementConverter(conv_buf, m_structHumid(ii).Avg, data_direction, len, IsBigEndian)
            Call ElementConverter(conv_buf, m_structHumid(ii).Max, data_direction, len, IsBigEndian)
        Next
    End Sub

    Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else
        End If

    End Function

    ''' <summary>
    ''' Relies on m_intTableTotalColumns being set by SetRowsAndColsNum. Header texts come from the
    ''' language keys Ac2_Humid_Col0 to Ac2_Humid_Col3.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.TheDataGrid.ReadOnly = True
        Dim ii As Integer

        For ii = 0 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(ii).HeaderText = Language("Ac2_Humid_Col" & ii).ToString
            dg_display.ColumnAlignment(ii) = DataGridViewContentAlignment.MiddleCenter
        Next

        ' The format "{0:0}" shows each value rounded to a whole number with no decimals.
        dg_display.ColumnFormat(0) = "{0:0}"
        dg_display.ColumnFormat(1) = "{0:0}"
        dg_display.ColumnFormat(2) = "{0:0}"
        dg_display.ColumnFormat(3) = "{0:0}"

        Return True

    End Function

    Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        m_intTableTotalRows = SetRowsNumber()
    End Sub

    Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim ii As Integer

        For ii = 0 To m_intTableTotalRows - 1
            ' The first column holds the day number, offset from the first day, so with
            ' m_intFirst_day 5 row 0 shows 5 and row 1 shows 6.
            dg_table(ii, 0) = ii + m_intFirst_day
            dg_table(ii, 1) = m_structHumid(ii).Min
            dg_table(ii, 2) = m_structHumid(ii).Avg
            dg_table(ii, 3) = m_structHumid(ii).Max
        Next

        Me.UpdateHelpArray(dg_table)

    End Sub

    Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

    End Sub

    Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub

    ''' <summary>
    ''' Any exception from CreateTable is discarded, so the UpdateDB call that follows carries on
    ''' past it.
    ''' </summary>
    Overrides Sub CreateTableInDB()
        MyBase.CreateTableInDB()

        Try
            m_objCollectDatabase.CreateTable("tbl_Humidity", "_Day", "h_MINIMUM", "h_AVERAGE", "h_MAXIMUM")
        Catch ex As Exception

        End Try

    End Sub

    Overrides Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DataDirection)
        Dim len As Integer = 1
        Dim ii As Integer

        Try

            ' ReDim without Preserve discards the earlier records and sizes the array to exactly
            ' length entries; the bytes are then read in the same Min, Avg, Max order as
            ' CopyDataVer1.
            ReDim m_structHumid(length - 1)

            For ii = 0 To length - 1
                Call ElementConverter(conv_buf, m_structHumid(ii).Min, data_direction, len, IsBigEndian)
                Call ElementConverter(conv_buf, m_structHumid(ii).Avg, data_direction, len, IsBigEndian)
                Call ElementConverter(conv_buf, m_structHumid(ii).Max, data_direction, len, IsBigEndian)
            Next
        Catch ex As Exception
            ' The failure is written to the error file with the controller and command IDs, then
            ' rethrown to the caller.
            WriteErrorToFile("HistoryHumidity", "Collect_CopyData", m_intControllerID, m_intTableCommandID, ex.ToString)
            Throw
        End Try
    End Sub

    Protected Overrides Sub Collect_UpdateValues(ByVal rows As Integer, ByVal cols As Integer, ByVal start_number As Integer)
        MyBase.Collect_UpdateValues(rows, cols, start_number)

        Dim ii As Integer

        Try

            For ii = 0 To m_structHumid.Length - 1
                ' Day numbers start one past start_number, so a start_number of 9 numbers the
                ' first row 10. Values are stored as whole-number text.
                collect_table(ii, 0) = (ii + 1 + start_number)
                collect_table(ii, 1) = String.Format("{0:0}", m_structHumid(ii).Min)
                collect_table(ii, 2) = String.Format("{0:0}", m_structHumid(ii).Avg)
                collect_table(ii, 3) = String.Format("{0:0}", m_structHumid(ii).Max)
            Next
            ii = 0
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Overrides Sub UpdateDB()
        Dim ii As Integer
        ' last_index is captured before the base UpdateDB runs, and only this copy is passed on as
        ' the numbering start.
        Dim last_index As Integer = collect_last_index
        MyBase.UpdateDB()

        Try

            m_objCollectDatabase.OpenConnection()

            'Update Table definition
            CreateTableInDB()

            ' When collect_last_index is nonzero, the rows for that day are removed, and a
            ' positive index moves the numbering back one. With last_index 10 the first inserted
            ' row is numbered 10 instead of 11.
            If collect_last_index <> 0 Then
                DeleteRowByDay("tbl_Humidity", collect_last_index)
                If collect_last_index > 0 Then
                    last_index = last_index - 1
                End If
            End If

            m_objCollectDatabase.CloseConnection()

            'Update values in table base on the file number
            Collect_UpdateValues(m_structHumid.Length - 1, 3, last_index)

            m_objCollectDatabase.OpenConnection()

            ' Inserts one row per collected record using the day number and three formatted values
            ' built by Collect_UpdateValues.
            For ii = 0 To m_structHumid.Length - 1
                m_objCollectDatabase.InsertIntoDB("tbl_Humidity", collect_table(ii, 0), collect_table(ii, 1), collect_table(ii, 2), collect_table(ii, 3))
            Next

            m_objCollectDatabase.CloseConnection()

        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try

    End Sub

    Overrides Sub ReadFromDB()

        Try
            m_objCollectDatabase.OpenConnection()

            m_objCollectDatabase.Read("SELECT * FROM tbl_Humidity")

            m_objCollectDatabase.CloseConnection()

        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try

    End Sub

    Overrides Sub Collect_UpdateGrid(ByRef grid As DataGridView)
        Dim ii, jj As Integer

        Try
            grid.Rows.Clear()
            grid.Columns.Clear()

            ' Columns are created first, named 1 to N, then empty rows, so each cell exists before
            ' values are trimmed into it from m_objCollectDatabase.DataTable.
            For jj = 1 To m_objCollectDatabase.DataTable.Columns.Count
                grid.Columns.Add(jj, jj)
            Next

            For ii = 0 To m_objCollectDatabase.DataTable.Rows.Count - 1
                grid.Rows.Add()
            Next

            For ii = 0 To m_objCollectDatabase.DataTable.Rows.Count - 1
                For jj = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1
                    If jj = 0 Then
                        grid(jj, ii).Value = Trim(m_objCollectDatabase.DataTable.Rows(ii)(jj))
                    Else
                        grid(jj, ii).Value = Trim(m_objCollectDatabase.DataTable.Rows(ii)(jj))
                    End If
                Next
            Next

            For ii = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1
                grid.Columns(ii).HeaderText = Language("Ac2_Humid_Col" & ii)
                grid.Columns(ii).Width = 80
            Next
            ' After every column is set to width 80, the first (day) column is narrowed to 40.
            grid.Columns(0).Width = 40
            grid.ReadOnly = True

        Catch ex As Exception
            Throw
        End Try

    End Sub

    Overrides Sub Collect_CopyGridToFullGrid(ByRef from_grid As DataGridView, ByRef to_grid As DataGridView)
        Dim ii, jj, col_num As Integer
        Dim title As String

        MyBase.Collect_CopyGridToFullGrid(from_grid, to_grid)
        Dim grid As New DataGridView
        title = Language("Humidity") + " "

        Try

            ' Columns 1 onward of from_grid are appended after the columns already in to_grid,
            ' each titled with the Humidity caption. With col_num 5 and four source columns,
            ' targets 5 to 7 take source columns 1 to 3; the source day column is skipped.
            col_num = to_grid.Columns.Count
            For jj = 1 To from_grid.Columns.Count - 1
                to_grid.Columns.Add(1, title + from_grid.Columns(jj).HeaderText)
            Next

            For jj = col_num To from_grid.Columns.Count - 1 + col_num - 1
                For ii = 0 To from_grid.Rows.Count - 1
                    to_grid(jj, ii).Value = from_grid(jj - col_num + 1, ii).Value
                Next
            Next

        Catch ex As Exception

            Throw
        End Try

    End Sub

    Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean

        Dim table As New DataTable

        ' The chart receives a copy of the grid's DataTable.
        table = dg_table.GetDataTable.Copy

        m_objChart = New Chart(table, form_title, file_path, Me.TableCaption, 8, 0)
        m_objChart.Language = Me.LangCollection

        With m_objChart

            ' These chart options are set before InitializeChart and ShowChart run.
            .AllowUpdateChart = False
            .ShowUpToMax = True
            .InitializeChart()
            .ShowChart()

        End With

        Return True

    End Function
End Class
