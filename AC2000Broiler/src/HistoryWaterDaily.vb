' Turns daily water pulse counts into a four-column history: day number, daily water, running
' total and percent change from the previous day. The counts arrive as 16-bit values in conv_buf.
' They are scaled by the pulse size of the related HistoryWaterPulse table, which InitializeTable
' must find before any rows are built, because both row builders read its WaterPulse. The display
' path fills the grid from m_intGrowthDay entries. The collection path resizes the array to the
' received length, continues the running total stored in tbl_Water, and writes the rows back;
' ReadFromDB then loads the stored rows for Collect_UpdateGrid and Collect_CopyGridToFullGrid.
Option Strict Off
Option Explicit On

Imports ZalviNo
Imports DalnoMex
Imports System.Collections.Generic

Public Class HistoryWaterDaily
    Inherits cHisTable
    Public Sub New()
        m_intTableCommandID = 60
        ' Each record is one UShort, which is two bytes.
        struct_size = 2
        m_intRecordSize = struct_size
        m_strTableName = "AC_Menu_3_4"
        m_boolUseGraph = True
    End Sub
    ''' <summary>
    ''' Daily pulse counts, indexes 0 to 500, until Collect_CopyData resizes the array to the
    ''' received length.
    ''' </summary>
    Dim m_intDailyWater(500) As UShort
    Dim Water_Pulse As Single

    ''' <summary>
    ''' Supplies the pulse-to-water factor; set by InitializeTable.
    ''' </summary>
    Dim m_objHistoryWaterPulse As HistoryWaterPulse

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Dim k As Integer
        ' Matches on the runtime type name; if several related objects match, the last one wins.
        For k = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(k).GetType().Name
                Case ("HistoryWaterPulse")
                    m_objHistoryWaterPulse = _RelatedObjects(k)
            End Select
        Next
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    ''' <summary>
    ''' Running total carried over from tbl_Water; UpdateDB sets it and Collect_UpdateValues starts
    ''' its sum from it.
    ''' </summary>
    Private m_intTotalFromDB As Integer
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i As Integer
        Dim buf_index As Integer
        ' Reading starts at buffer index 1, and buf_index is passed on each of the m_intGrowthDay
        ' calls, which read the counts in order.
        buf_index = 1

        For i = 0 To m_intGrowthDay - 1
            Utilities.ElementConverter(conv_buf, m_intDailyWater(i), data_direction, buf_index, IsBigEndian)
        Next

    End Sub

#Region "private functions to Edit table only"

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else

            ' Returning Nothing from a Boolean function yields False.
            Return Nothing
        End If
    End Function
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.TheDataGrid.ReadOnly = True

        Dim col_idx As Integer
        For col_idx = 0 To m_intTableTotalColumns - 1
            ' Header keys are built from the column index, so column 2 takes the text for
            ' "Ac2_WaterDialy_Col2".
            dg_display.TheDataGrid.Columns(col_idx).HeaderText = Language.Item("Ac2_WaterDialy_Col" & col_idx).ToString
            dg_display.ColumnAlignment(col_idx) = DataGridViewContentAlignment.MiddleCenter
        Next

        dg_display.TheDataGrid.ReadOnly = True
        ' Day, daily and total are shown as stored; only the percent column is forced to one
        ' decimal.
        dg_display.ColumnFormat(0) = "{0}"
        dg_display.ColumnFormat(1) = "{0}"
        dg_display.ColumnFormat(2) = "{0}"
        dg_display.ColumnFormat(3) = "{0.0}"
        Return True

    End Function

#End Region

    Public Overrides Sub SetRowsAndColsNum()
        'cols
        m_intTableTotalColumns = 4

        'rows
        m_intTableTotalRows = SetRowsNumber()
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)

        Dim i As Integer
        Dim j As Integer
        Dim Sunm As Single
        Try
            ' Prefill, so row 0, which has no previous day, keeps N/A in the percent column.
            For i = 0 To m_intGrowthDay - 1
                dg_table(i, 2) = 0
                dg_table(i, 3) = Language.Item("Ac2_COMMON_na")
            Next


            For i = 0 To m_intGrowthDay - 1
                dg_table(i, 0) = i + m_intFirst_day
                ' Example: 250 pulses with a pulse size of 0.5 gives "125.0".
                dg_table(i, 1) = Format(m_intDailyWater(i) * m_objHistoryWaterPulse.WaterPulse, "#0.0")
                Sunm = Sunm + m_intDailyWater(i) * m_objHistoryWaterPulse.WaterPulse
                dg_table(i, 2) = Format(Sunm, "#0.0")
                If (m_intGrowthDay >= i And i > 0) Then
                    ' Uses the formatted strings of this row and the previous row, converted back
                    ' to numbers. Example: 100.0 then 120.0 gives (120 - 100) / 100 * 100 =
                    ' "20.0".
                    dg_table(i, 3) = Format(((dg_table(i, 1) - dg_table(i - 1, 1)) / (dg_table(i - 1, 1))) * 100, "0.0")
                End If

            Next

            For i = 0 To m_intGrowthDay - 1
                For j = 0 To 3
                    ' A previous day of 0 gives NaN (for 0/0) or positive infinity. Their string
                    ' forms are caught here and replaced by N/A.
                    If (dg_table(i, j) = CStr(Double.NaN) Or dg_table(i, j) = CStr(Double.PositiveInfinity)) Then
                        dg_table(i, j) = Language.Item("Ac2_COMMON_na")
                    End If
                Next
            Next

        Catch ex As Exception
        End Try

        ' Runs even when the Try above failed, because its Catch is empty.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overloads Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub

    Public Overrides Sub CreateTableInDB()
        MyBase.CreateTableInDB()
        Try
            ' The column order matches the grid columns: day, daily, total, percent. Any failure
            ' is ignored.
            m_objCollectDatabase.CreateTable("tbl_Water", "_Day", "_Daily", "_Total", "_Diff")
        Catch ex As Exception
        End Try
    End Sub

    Public Overrides Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DalnoMex.DataDirection)


        Dim i As Integer
        Dim buf_index As Integer

        buf_index = 1
        Try
            ' The array takes exactly the received length, so the collection loops use its Length
            ' rather than m_intGrowthDay.
            ReDim m_intDailyWater(length - 1)

            For i = 0 To length - 1
                Utilities.ElementConverter(conv_buf, m_intDailyWater(i), data_direction, buf_index, IsBigEndian)
            Next
        Catch ex As Exception
            ' The error is logged, then rethrown to the caller.
            Utilities.WriteErrorToFile("HistoryWater", "Collect_CopyData", m_intControllerID, m_intTableCommandID, ex.ToString(), 0, False, "")
            Throw
        End Try

    End Sub

    Protected Overrides Sub Collect_UpdateValues(ByVal rows As Integer, ByVal cols As Integer, ByVal start_number As Integer)
        MyBase.Collect_UpdateValues(rows, cols, start_number)
        Dim i As Integer
        Dim j As Integer
        ' Starting from the stored total lets totals continue across collections.
        Dim Sunm As Single = m_intTotalFromDB
        Try


            For i = 0 To m_intDailyWater.Length - 1
                collect_table(i, 2) = 0
                collect_table(i, 3) = Language.Item("Ac2_COMMON_na")
            Next


            For i = 0 To m_intDailyWater.Length - 1
                ' Day numbers are one-based and offset by start_number; start_number 11 makes the
                ' first row day 12.
                collect_table(i, 0) = i + 1 + start_number
                ' Rounded to whole units here, unlike the one decimal on the display path.
                collect_table(i, 1) = Format(Val(m_intDailyWater(i)) * m_objHistoryWaterPulse.WaterPulse, "#0")
                Sunm = Sunm + m_intDailyWater(i) * m_objHistoryWaterPulse.WaterPulse
                collect_table(i, 2) = Format(Sunm, "#0")
                ' Rows past m_intGrowthDay keep N/A in the percent column.
                If (m_intGrowthDay >= i And i > 0) Then
                    collect_table(i, 3) = Format(((collect_table(i, 1) - collect_table(i - 1, 1)) / (collect_table(i - 1, 1))) * 100, "0.0")
                End If

            Next

            For i = 0 To m_intDailyWater.Length - 1
                For j = 0 To 3
                    If (collect_table(i, j) = CStr(Double.NaN) Or collect_table(i, j) = CStr(Double.PositiveInfinity)) Then
                        collect_table(i, j) = Language.Item("Ac2_COMMON_na")
                    End If
                Next
            Next
        Catch ex As Exception
            Throw
        End Try


    End Sub
    Public Overrides Sub UpdateDB()


        Dim i As Integer
        Dim buf_index As Integer
        ' collect_last_index is both the day to replace and, after adjustment, the numbering
        ' offset passed to Collect_UpdateValues.
        buf_index = collect_last_index

        MyBase.UpdateDB()

        Try
            m_objCollectDatabase.OpenConnection("")
            CreateTableInDB()

            If collect_last_index <> 0 Then
                ' The read happens before the delete, so DataTable still holds the snapshot that
                ' includes the row for collect_last_index. If the table has no rows, Rows(-2)
                ' throws, and the Catch closes the connection and rethrows.
                m_objCollectDatabase.Read("Select * from tbl_Water")
                DeleteRowByDay("tbl_Water", collect_last_index)

                ' The running total resumes from the day before the deleted one.
                If m_objCollectDatabase.DataTable.Rows.Count = 1 Then
                    m_intTotalFromDB = 0
                Else
                    ' Column 2 is _Total.
                    m_intTotalFromDB = m_objCollectDatabase.DataTable.Rows(m_objCollectDatabase.DataTable.Rows.Count - 2)(2)
                End If
                If collect_last_index > 0 Then
                    ' Lowered by one so the first new row gets day number collect_last_index and
                    ' replaces the row just deleted. Example: 12 becomes offset 11, and the first
                    ' row is numbered 11 + 0 + 1 = 12.
                    buf_index = buf_index - 1
                End If

            End If
            ' The connection is closed while the rows are computed and reopened for the inserts.
            m_objCollectDatabase.CloseConnection()

            Collect_UpdateValues(m_intDailyWater.Length - 1, 3, buf_index)
            m_objCollectDatabase.OpenConnection("")


            For i = 0 To m_intDailyWater.Length - 1


                ' Inserts one row per received count, in array order.
                m_objCollectDatabase.InsertIntoDB("tbl_Water", collect_table(i, 0), collect_table(i, 1), collect_table(i, 2), collect_table(i, 3))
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
            ' Leaves the rows in DataTable for Collect_UpdateGrid.
            m_objCollectDatabase.Read("SELECT * FROM tbl_Water")
            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub
    Public Overrides Sub Collect_UpdateGrid(ByRef grid As DataGridView)
        Dim i As Integer
        Dim j As Integer
        Try
            grid.Rows.Clear()
            grid.Columns.Clear()

            For i = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1
                grid.Columns.Add(CStr(i), CStr(i))
            Next

            For i = 0 To (m_objCollectDatabase.DataTable.Rows.Count - 1)
                grid.Rows.Add()
            Next
            For i = 0 To m_objCollectDatabase.DataTable.Rows.Count - 1
                For j = 0 To (m_objCollectDatabase.DataTable.Columns.Count - 1)
                    ' Each cell is trimmed, and a stored "0.0" is shown as "0".
                    grid.Item(j, i).Value = IIf(Trim(m_objCollectDatabase.DataTable.Rows(i)(j)) = "0.0", "0", Trim(m_objCollectDatabase.DataTable.Rows(i)(j)))
                Next
            Next
            For i = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1

                grid.Columns(i).HeaderText = Language.Item("Ac2_WaterDialy_Col" & i)
                grid.Columns(i).Width = 80

            Next

            ' The day column is narrower than the 80 set above.
            grid.Columns(0).Width = 40
            grid.ReadOnly = True
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Overrides Sub Collect_CopyGridToFullGrid(ByRef from_grid As DataGridView, ByRef to_grid As DataGridView)
        MyBase.Collect_CopyGridToFullGrid(from_grid, to_grid)

        Dim i As Integer
        Dim j As Integer
        Dim m_intGridTotalColumns As Integer
        Dim water_daily As String
        Dim temp_grid As New DataGridView

        water_daily = Language.Item("Water") + " "

        Try
            m_intGridTotalColumns = to_grid.Columns.Count
            ' Skips column 0 (day); every other source column is appended with "Water " before its
            ' header.
            For i = 1 To from_grid.Columns.Count - 1
                to_grid.Columns.Add(CStr(1), water_daily + from_grid.Columns.Item(i).HeaderText)
            Next
            ' Example: if to_grid had 5 columns and from_grid has 4, new columns 5 to 7 take
            ' source columns 1 to 3 (i - 5 + 1). to_grid must already have at least as many rows
            ' as from_grid.
            For i = (m_intGridTotalColumns) To from_grid.Columns.Count - 1 + m_intGridTotalColumns - 1
                For j = 0 To (from_grid.Rows.Count - 1)
                    to_grid.Item(i, j).Value = from_grid.Item(i - (m_intGridTotalColumns) + 1, j).Value
                Next
            Next
        Catch ex As Exception
            Throw
        End Try

    End Sub
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean

        Dim dt As New DataTable

        ' The chart gets a copy of the DataTable, so its changes do not reach the grid table.
        dt = dg_table.GetDataTable.Copy


        m_objChart = New Chart(dt, form_title, file_path, Me.TableCaption, table_index.HistoryWater, 0)
        m_objChart.Language = Me.LangCollection
        m_objChart.AllowUpdateChart = False
        m_objChart.ShowUpToMax = True
        m_objChart.InitializeChart()
        m_objChart.ShowChart()

        Return True
    End Function
End Class
