' Keeps a per-day history of minimum, average and maximum temperatures, stored as Shorts in
' hundredths of a degree. It moves them between the shared conv_buf byte buffer and Temp_Struct,
' shows them in a read-only four-column grid and collects them into the tbl_TEMPERATURE database
' table. The usual collection order is Collect_CopyData to fill Temp_Struct from the buffer, then
' UpdateDB to write rows. After that, ReadFromDB and Collect_UpdateGrid rebuild a grid from
' m_objCollectDatabase.DataTable. Collect_CopyGridToFullGrid and LoadChart hand that data to a
' combined grid or a chart.
Imports DalnoMex
Imports SolnoLio


Public Class HistoryTemperature
    Inherits cHisTable

#Region " Structure definition "

    ''' <summary>
    ''' One day's record: three Shorts in hundredths of a degree, so 2350 is shown as 23.5 after
    ''' division by 100.
    ''' </summary>
    Public Structure Temp
        Public Min As Short
        Public Avg As Short
        Public Max As Short
    End Structure

#End Region

#Region " Declarations "

    ''' <summary>
    ''' Holds 501 records, indexes 0 to 500; Collect_CopyData re-dimensions it to the collected
    ''' length.
    ''' </summary>
    Private Temp_Struct(500) As Temp

#End Region

#Region " Constructor "

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 58
        ' Len of a structure of three Shorts gives 6 bytes, which becomes the record size used by
        ' the base class.
        struct_size = Len(Temp_Struct(0))
        m_strTableName = "AC_Menu_3_1"

        '*** Initialize the Bas_Class parameters ***
        m_boolUseGraph = True
        m_intRecordSize = struct_size

    End Sub

#End Region

#Region " Copy Data "

    '***********************************************************************
    '
    ' Task will be performed: Data copying to the structure and Back
    ' Called by : Form_update
    '
    '**********************************************************************
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' Any Table_Version other than 1 leaves the data untouched.
        Select Case Table_Version
            Case 1 : CopyDataVer1(data_direction)
        End Select

    End Sub

    ''' <summary>
    ''' Reads or writes m_intGrowthDay records, assuming that count does not exceed the 501 array
    ''' slots.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)

        ' The buffer is addressed from index 1. The same ptr is passed to every call, so the
        ' fields follow each other as Min, Avg, Max, day by day.
        Dim ptr As Integer = 1   'Pointer to Array

        For x As Integer = 0 To m_intGrowthDay - 1
            Utilities.ElementConverter(conv_buf, Temp_Struct(x).Min, data_direction, ptr, IsBigEndian)
            Utilities.ElementConverter(conv_buf, Temp_Struct(x).Avg, data_direction, ptr, IsBigEndian)
            Utilities.ElementConverter(conv_buf, Temp_Struct(x).Max, data_direction, ptr, IsBigEndian)
        Next
    End Sub
#End Region

#Region " Prepare Grid For Display "

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        ' For any Table_Version other than 1 no Return runs, so the function yields False, the
        ' Boolean default.
        Select Case Table_Version
            Case 1
                Return DisplayDataGridVer1(dg_display)
        End Select

    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.TheDataGrid.ReadOnly = True

        For x As Integer = 0 To m_intTableTotalColumns - 1
            ' Headers come from the language keys Ac2_Temp1_Col0 to Ac2_Temp1_Col3, one per column
            ' counted in SetRowsAndColsNum.
            dg_display.TheDataGrid.Columns(x).HeaderText = Language("Ac2_Temp1_Col" & x).ToString
            dg_display.ColumnAlignment(x) = DataGridViewContentAlignment.MiddleCenter
        Next

        dg_display.TheDataGrid.ReadOnly = True
        ' Column 0 is the day, shown as a whole number; the three temperature columns show one
        ' decimal.
        dg_display.ColumnFormat(0) = "{0:0}"
        dg_display.ColumnFormat(1) = "{0:0.0}"
        dg_display.ColumnFormat(2) = "{0:0.0}"
        dg_display.ColumnFormat(3) = "{0:0.0}"

        Return True

    End Function

#End Region

#Region " Setting Rows and Columns Size "

    Public Overrides Sub SetRowsAndColsNum()

        ' The four columns are day, minimum, average and maximum; the row count comes from the
        ' base class.
        m_intTableTotalColumns = 4
        m_intTableTotalRows = SetRowsNumber()

    End Sub

#End Region

#Region " Select Case ver num to Data grid conversation "

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Select Case Table_Version
            Case 1
                UpdateDataGridVer1(dg_table)
        End Select
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        For i As Integer = 0 To m_intTableTotalRows - 1

            ' Day numbers are offset by m_intFirst_day, so with a first day of 5 row 0 shows day
            ' 5.
            dg_table(i, 0) = i + m_intFirst_day
            ' Dividing the Short by 100 gives a Double; for example 2350 gives 23.5, which is
            ' narrowed to Single before TempToView converts it for display.
            dg_table(i, 1) = TempToView(CSng(Temp_Struct(i).Min / 100), False)
            dg_table(i, 2) = TempToView(CSng(Temp_Struct(i).Avg / 100), False)
            dg_table(i, 3) = TempToView(CSng(Temp_Struct(i).Max / 100), False)

        Next

        UpdateHelpArray(dg_table)

    End Sub

#End Region

#Region " Select Case ver num from Data grid to structure "

    ''' <summary>
    ''' The grid is read-only, so nothing is written back to Temp_Struct from it.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

    End Sub

#End Region

#Region "Range Checking Methods"
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub


#End Region

#Region "Graph Functions"

    Public Overrides Sub CreateTableInDB()
        MyBase.CreateTableInDB()
        Try
            ' Creates the table with a day column and the three temperature columns. A failure is
            ' shown in a message box and not passed on, so UpdateDB continues even if this step
            ' fails.
            m_objCollectDatabase.CreateTable("tbl_TEMPERATURE", _
                                             "_Day", _
                                             "_MINIMUM", _
                                             "_AVERAGE", _
                                             "_MAXIMUM")

        Catch ex As Exception
            MsgBox("CreateTableInDB: " & ex.Message)
        End Try
    End Sub

    Public Overrides Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DalnoMex.DataDirection)

        Dim ptr As Integer = 1   'Pointer to Array

        Try

            ' Resizes to exactly length records, replacing the earlier contents. A length of 0
            ' gives an empty array and the loop does not run.
            ReDim Temp_Struct(length - 1)

            For x As Integer = 0 To length - 1
                Utilities.ElementConverter(conv_buf, Temp_Struct(x).Min, data_direction, ptr, Me.IsBigEndian)
                Utilities.ElementConverter(conv_buf, Temp_Struct(x).Avg, data_direction, ptr, Me.IsBigEndian)
                Utilities.ElementConverter(conv_buf, Temp_Struct(x).Max, data_direction, ptr, Me.IsBigEndian)
            Next

        Catch ex As Exception
            ' The error is logged with this table's controller and command IDs and then rethrown
            ' to the caller.
            DalnoMex.Utilities.WriteErrorToFile("HistoryTemperature", "Collect_CopyData",
                                                 m_intControllerID, m_intTableCommandID,
                                                 ex.ToString)
            Throw
        End Try
    End Sub

    Protected Overrides Sub Collect_UpdateValues(ByVal rows As Integer, ByVal cols As Integer, ByVal start_number As Integer)
        MyBase.Collect_UpdateValues(rows, cols, start_number)

        Dim x As Integer
        Try
            For x = 0 To Temp_Struct.Length - 1
                ' Day numbers start at start_number + 1; UpdateDB passes the adjusted last day
                ' here.
                collect_table(x, 0) = x + 1 + start_number
                ' Values are stored as text with one decimal, after the same hundredths-to-degrees
                ' conversion the grid uses.
                collect_table(x, 1) = String.Format("{0:0.0}", TempToView(CSng(Temp_Struct(x).Min / 100), False))
                collect_table(x, 2) = String.Format("{0:0.0}", TempToView(CSng(Temp_Struct(x).Avg / 100), False))
                collect_table(x, 3) = String.Format("{0:0.0}", TempToView(CSng(Temp_Struct(x).Max / 100), False))
            Next

            x = Nothing
        Catch ex As Exception

            Throw
        End Try
    End Sub

    Public Overrides Sub UpdateDB()

        ' last_day decides where the new rows are numbered from. For example, with
        ' collect_last_index 10, the rows for day 10 are deleted, last_day becomes 9, and the new
        ' rows are numbered 10, 11 and so on. The last stored day is therefore replaced instead of
        ' duplicated. With 0, nothing is deleted and numbering starts at 1.
        Dim last_day As Integer = collect_last_index
        Dim x As Integer

        MyBase.UpdateDB()

        Try

            m_objCollectDatabase.OpenConnection()
            ' The connection is opened before this call, which creates tbl_TEMPERATURE for the
            ' inserts that follow.
            CreateTableInDB()

            If collect_last_index <> 0 Then
                DeleteRowByDay("tbl_TEMPERATURE", collect_last_index)
                If collect_last_index > 0 Then
                    last_day -= 1
                End If
            End If
            ' The connection is closed while collect_table is filled and reopened for the inserts.
            ' On any failure the Catch closes it before rethrowing.
            m_objCollectDatabase.CloseConnection()

            Collect_UpdateValues(Temp_Struct.Length - 1, 3, last_day)

            m_objCollectDatabase.OpenConnection()
            For x = 0 To Temp_Struct.Length - 1
                m_objCollectDatabase.InsertIntoDB("tbl_TEMPERATURE", _
                                                collect_table(x, 0), _
                                                collect_table(x, 1), _
                                                collect_table(x, 2), _
                                                collect_table(x, 3))
            Next

            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub

    Public Overrides Sub ReadFromDB()
        Try
            m_objCollectDatabase.OpenConnection()
            ' Loads every stored row; Collect_UpdateGrid then builds its grid from
            ' m_objCollectDatabase.DataTable.
            m_objCollectDatabase.Read("SELECT * FROM tbl_TEMPERATURE")
            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub

    Public Overrides Sub Collect_UpdateGrid(ByRef grid As DataGridView)
        Dim x As Integer, y As Integer
        Try
            'Preper grid columns etc
            grid.Rows.Clear()
            ' The grid is rebuilt from scratch, with one column per DataTable column and one row
            ' per DataTable row.
            grid.Columns.Clear()

            For x = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1
                grid.Columns.Add(x, x)
            Next

            For x = 0 To m_objCollectDatabase.DataTable.Rows.Count - 1
                grid.Rows.Add()
            Next

            'Insert Values
            For y = 0 To m_objCollectDatabase.DataTable.Rows.Count - 1
                For x = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1
                    If x = 0 Then
                        ' The day column keeps its trimmed text, while the other columns are
                        ' converted to Single so they hold numbers.
                        grid(x, y).Value = Trim(m_objCollectDatabase.DataTable.Rows(y).Item(x))
                    Else
                        grid(x, y).Value = CSng(Trim(m_objCollectDatabase.DataTable.Rows(y).Item(x)))

                        Format(grid(x, y).Value, "{0:0}")
                    End If
                Next
            Next

            'Change Column Headers
            For x = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1
                grid.Columns(x).HeaderText = Language("Ac2_Temp1_Col" & x)
                grid.Columns(x).Width = 80
            Next

            ' All columns are first set to width 80, then the day column is narrowed to 40.
            grid.Columns(0).Width = 40

            grid.ReadOnly = True

        Catch ex As Exception

            Throw
        End Try
    End Sub

    Public Overrides Sub Collect_CopyGridToFullGrid(ByRef from_grid As System.Windows.Forms.DataGridView, ByRef to_grid As System.Windows.Forms.DataGridView)

        MyBase.Collect_CopyGridToFullGrid(from_grid, to_grid)

        Dim x As Integer, y As Integer, x_pos As Integer, empty_grid As New System.Windows.Forms.DataGridView
        Dim temp_string As String

        ' Set First column
        temp_string = Language("Temperature") + " "

        Try

            ' x_pos is the last column that exists before anything is added. Column 0 of
            ' from_grid, the day, is therefore written into that existing column, and the
            ' temperature columns go into the columns added below.
            x_pos = to_grid.Columns.Count - 1

            'Set columns order
            For x = 1 To from_grid.Columns.Count - 1
                ' Each added header is the translated word "Temperature" followed by the source
                ' header, which keeps the columns apart in the combined grid.
                to_grid.Columns.Add(1, temp_string & from_grid.Columns(x).HeaderText)
            Next

            For x = x_pos To (from_grid.Columns.Count - 1) + x_pos
                For y = 0 To from_grid.Rows.Count - 1

                    to_grid(x, y).Value = from_grid(x - x_pos, y).Value
                Next
            Next

        Catch ex As Exception

            Throw
        End Try
    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim data_table As New DataTable

        ' The chart gets an independent copy of the grid's DataTable, so later grid changes do not
        ' reach it.
        data_table = dg_table.GetDataTable.Copy

        m_objChart = New ZalviNo.Chart(data_table, form_title, file_path, Me.TableCaption, table_index.HistoryTemperature)

        m_objChart.Language = Me.LangCollection
        ' The chart is set up as a fixed view that does not update, then initialised and shown.
        m_objChart.AllowUpdateChart = False
        m_objChart.ShowUpToMax = True

        m_objChart.InitializeChart()

        m_objChart.ShowChart()

        Return True

    End Function

#End Region

End Class
