' Reads daily minimum, average and maximum history records from a byte buffer into an array of
' structures, shows them in a read-only four-column grid and a chart, and keeps a day-keyed copy
' in a collect database. CopyData or Collect_CopyData fill the shared array
' MinMaxAvrageHistory_strct from conv_buf, and the grid, chart and database methods then read from
' that array. Each version-dependent step switches on Table_Version and handles version 1 only.
' The database path stores raw values and applies TempToView only when stored rows are shown
' again. The three subclasses differ only in command ID, name key, collect table name and, for
' humidity, chart settings.
Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex
Imports ZalviNo

Public Class MinMaxAvrageHistoryClass
    Inherits cHisTable

    ''' <summary>
    ''' Shadows hides any base member of this name; starts with 80 records (indices 0 to 79), and
    ''' Collect_CopyData resizes it to the collected record count.
    ''' </summary>
    Shadows Dim MinMaxAvrageHistory_strct(79) As MinMaxAvrage_Struct
    ''' <summary>
    ''' Name of the collect database table, set by each subclass constructor and used by
    ''' CreateTableInDB, UpdateDB and ReadFromDB.
    ''' </summary>
    Protected m_strTableNameForCollect As String
    ''' <summary>The chart settings the table's chart uses; HistoryHumidity sets its own.</summary>
    Protected MinMaxAvrage As table_index = table_index.HistoryTemperature


    Public Sub New()

        MyBase.New()

        _ShowColumnsHeader = True
        ' The record size is taken from one element, so struct_size and m_intRecordSize both match
        ' the three-value record that CopyDataVer1 steps through.
        struct_size = Len(MinMaxAvrageHistory_strct(0))
        select_last_row = True
        m_intRecordSize = struct_Size

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Any version other than 1 leaves the structures unchanged.
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
        End Select

    End Sub

    ''' <summary>
    ''' Converts between conv_buf and the structures in the given direction, reading or writing min,
    ''' Avg and max in that order for each record.
    ''' </summary>
    Protected Sub CopyDataVer1(ByVal data_direction As DataDirection)

        Dim i As Integer
        Dim ii As Integer = 1
        Dim byte_num As Integer


        Try

            byte_num = 0

            ' i moves one record length at a time, so a data size of n records runs n passes and
            ' fills elements 0 to n-1; byte_num is the record index, not a byte offset.
            For i = 1 To m_intTotalTableDataSize Step Len(MinMaxAvrageHistory_strct(0))

                Utilities.ElementConverter(conv_buf, MinMaxAvrageHistory_strct(byte_num).min, data_direction, ii, IsBigEndian)
                Utilities.ElementConverter(conv_buf, MinMaxAvrageHistory_strct(byte_num).Avg, data_direction, ii, IsBigEndian)
                Utilities.ElementConverter(conv_buf, MinMaxAvrageHistory_strct(byte_num).max, data_direction, ii, IsBigEndian)
                byte_num = byte_num + 1

            Next

        Catch ex As Exception
            ' Errors are shown to the user and not rethrown, unlike the Collect_ methods.
            MessageBox.Show(ex.Message, TableCaption & "::CopyDataVer1")
        End Try

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        ' For any other version the function ends without a Return, so it yields False.
        Select Case Table_Version
            Case 1
                Return DisplayDataGridVer1(dg_display)
        End Select

    End Function

    Protected Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        Dim i As Integer

        Try

            For i = 0 To m_intTableTotalColumns - 1

                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter

            Next

            dg_display.TheDataGrid.Columns(0).HeaderText = Language("PPE_His_Hum_Temp0")
            dg_display.TheDataGrid.Columns(1).HeaderText = Language("PPE_His_Hum_Temp1")
            dg_display.TheDataGrid.Columns(2).HeaderText = Language("PPE_His_Hum_Temp2")
            dg_display.TheDataGrid.Columns(3).HeaderText = Language("PPE_His_Hum_Temp3")

            dg_display.TheDataGrid.ReadOnly = True

            ' Columns 1 to 3 hold the values and get one decimal place; column 0 is the day
            ' number.
            For i = 1 To 3

                dg_display.ColumnFormat(i) = "{0:0.0}"

            Next

            Return True

        Catch ex As Exception
            MessageBox.Show(ex.Message, TableCaption & "::DisplayDataGridVer1")
            Return False
        End Try

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        Select Case Table_Version
            Case 1
                SetRowsAndColsNumVer1()
        End Select

    End Sub

    Protected Sub SetRowsAndColsNumVer1()

        Try

            m_intTableTotalRows = SetRowsNumber()
            ' Four columns: day, minimum, average, maximum.
            m_intTableTotalColumns = 4

        Catch ex As Exception
            MessageBox.Show(ex.Message, TableCaption & "::SetRowsAndColsNumVer1")
        End Try

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        Select Case Table_Version
            Case 1
                UpdateDataGridVer1(dg_table)
        End Select

    End Sub

    Protected Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)

        Dim i As Integer

        Try

            For i = 0 To m_intTableTotalRows - 1

                ' The day label counts from first_day plus one, so with first_day = 10 row 0 shows
                ' "11".
                dg_table(i, 0, -1) = CStr(i + 1 + first_day)
                dg_table(i, 1, -1) = TempToView(MinMaxAvrageHistory_strct(i).min)
                dg_table(i, 2, -1) = TempToView(MinMaxAvrageHistory_strct(i).Avg)
                dg_table(i, 3, -1) = TempToView(MinMaxAvrageHistory_strct(i).max)

            Next

        Catch ex As Exception
                MessageBox.Show(ex.Message, TableCaption & "::UpdateDataGridVer1")
        End Try

    End Sub

    ''' <summary>
    ''' Has no body, so grid edits are never copied back into the structures; DisplayDataGridVer1
    ''' makes the grid read-only.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)


    End Sub

    Public Overrides Sub ValueValidation(ByVal col_num As Integer, ByVal row_num As Integer, ByRef dg_table As datagridTable)


    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean

        Dim temp_table As New DataTable

        ' The chart gets a copy of the grid's DataTable rather than the grid's own table.
        temp_table = dg_table.GetDataTable.Copy

        ' MinMaxAvrage picks the chart settings, HistoryTemperature unless a subclass replaces it.
        m_objChart = New Chart(temp_table, form_title, file_path, TableCaption, MinMaxAvrage, 0)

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
            ' Any exception here is ignored, so UpdateDB goes on to the delete and inserts.
            m_objCollectDatabase.CreateTable(m_strTableNameForCollect, "_DAY", "_MINIMUM", "_AVERAGE", "_MAXIMUM")
        Catch ex As Exception

        End Try

    End Sub

    Public Overrides Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DataDirection)


        Dim i As Integer
        Dim ii As Integer = 1
        Dim byte_num As Integer

        Try

            ' ReDim without Preserve drops the previous records and sizes the array to exactly
            ' length records.
            ReDim MinMaxAvrageHistory_strct(length - 1)

            byte_num = 0

            For i = 0 To length - 1

                Utilities.ElementConverter(conv_buf, MinMaxAvrageHistory_strct(byte_num).min, data_direction, ii, IsBigEndian)
                Utilities.ElementConverter(conv_buf, MinMaxAvrageHistory_strct(byte_num).Avg, data_direction, ii, IsBigEndian)
                Utilities.ElementConverter(conv_buf, MinMaxAvrageHistory_strct(byte_num).max, data_direction, ii, IsBigEndian)
                byte_num = byte_num + 1
            Next

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Fills collect_table with one row per record, numbering days from start_number plus one and
    ''' storing raw values without TempToView.
    ''' </summary>
    Protected Overrides Sub Collect_UpdateValues(ByVal rows As Integer, ByVal cols As Integer, ByVal start_number As Integer)

        MyBase.Collect_UpdateValues(rows, cols, start_number)


        Dim i As Integer

        Try

            For i = 0 To MinMaxAvrageHistory_strct.Length - 1

                collect_table(i, 0) = CStr(i + 1 + start_number)
                collect_table(i, 1) = CStr(MinMaxAvrageHistory_strct(i).min)
                collect_table(i, 2) = CStr(MinMaxAvrageHistory_strct(i).Avg)
                collect_table(i, 3) = CStr(MinMaxAvrageHistory_strct(i).max)

            Next

        Catch ex As Exception
            Throw
        End Try

    End Sub

    Public Overrides Sub UpdateDB()

        Dim i As Integer
        ' Taken before MyBase.UpdateDB runs.
        Dim start_number As Integer = collect_last_index

        MyBase.UpdateDB()

        Try

            m_objCollectDatabase.OpenConnection()

            Call CreateTableInDB()

            ' delete last row added until last day, this row will be updated
            If collect_last_index = m_intGrowthDay Then

                ' Example: collect_last_index = 5 and m_intGrowthDay = 5 deletes the day-5 row;
                ' start_number becomes 4, so the first inserted row is labelled day 5 again. At
                ' index 0 no decrement happens and labels start at 1.
                DeleteRowByDay(m_strTableNameForCollect, collect_last_index)

                If collect_last_index > 0 Then
                    start_number = start_number - 1
                End If

            End If

            ' The connection is closed while collect_table is built and reopened for the inserts.
            m_objCollectDatabase.CloseConnection()

            Collect_UpdateValues(MinMaxAvrageHistory_strct.Length - 1, 3, start_number)

            m_objCollectDatabase.OpenConnection()

            ' One INSERT per record, from collect_table rows filled by Collect_UpdateValues.
            For i = 0 To MinMaxAvrageHistory_strct.Length - 1

                m_objCollectDatabase.InsertIntoDB(m_strTableNameForCollect, collect_table(i, 0), collect_table(i, 1), _
                                                  collect_table(i, 2), collect_table(i, 3))

            Next

            m_objCollectDatabase.CloseConnection()

        Catch ex As Exception
            ' Closes the connection before rethrowing, so a failed insert does not leave it open.
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try

    End Sub

    Public Overrides Sub ReadFromDB()

        Try
            m_objCollectDatabase.OpenConnection()
            ' Reads the whole collect table; Collect_UpdateGrid then builds its grid from
            ' m_objCollectDatabase.DataTable.
            m_objCollectDatabase.Read("SELECT * FROM " & m_strTableNameForCollect)
            m_objCollectDatabase.CloseConnection()

        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try

    End Sub

    Public Overrides Sub Collect_UpdateGrid(ByRef grid As DataGridView)

        Dim i, ii As Integer

        Try

            grid.Rows.Clear()
            grid.Columns.Clear()

            ' Builds one grid column per database column, named by its index, and one grid row per
            ' database row.
            For i = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1

                grid.Columns.Add(i.ToString, i.ToString)

            Next

            For i = 0 To m_objCollectDatabase.DataTable.Rows.Count - 1

                grid.Rows.Add()

            Next

            For i = 0 To m_objCollectDatabase.DataTable.Rows.Count - 1

                For ii = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1

                    If ii = 0 Then
                        grid(ii, i).Value = Trim$(CStr(m_objCollectDatabase.DataTable.Rows(i)(ii)))
                    Else
                        ' Stored values are raw, so they are parsed to Single and passed through
                        ' TempToView here; a cell that is not numeric throws and the exception is
                        ' rethrown.
                        grid(ii, i).Value = TempToView(CSng(Trim$(CStr(m_objCollectDatabase.DataTable.Rows(i)(ii)))))
                    End If

                Next

            Next

            ' These headers assume the database table has at least the four columns
            ' CreateTableInDB creates.
            grid.Columns(0).HeaderText = Language("PP_Day")
            grid.Columns(1).HeaderText = Language("PP_Min")
            grid.Columns(2).HeaderText = Language("PP_Avg")
            grid.Columns(3).HeaderText = Language("PP_Max")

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
    ''' Appends from_grid's value columns to the right of to_grid's existing columns, skipping
    ''' from_grid's day column and prefixing captions with the localized table name.
    ''' </summary>
    Public Overrides Sub Collect_CopyGridToFullGrid(ByRef from_grid As DataGridView, ByRef to_grid As DataGridView)

        MyBase.Collect_CopyGridToFullGrid(from_grid, to_grid)


        Dim i, ii As Integer
        Dim total_columns As Integer
        Dim total_rows As Integer


        Dim temp_grid As New DataGridView
        Dim shift As Integer
        Dim caption As String = Language(m_strTableName) + " "

        Try

            ' shift is to_grid's last column index before appending.
            shift = to_grid.Columns.Count - 1

            ' create columns
            For i = 1 To from_grid.Columns.Count - 1

                to_grid.Columns.Add("1", caption & from_grid.Columns(i).HeaderText)

            Next

            ' copy data
            total_columns = (from_grid.Columns.Count - 1) + shift

            For i = shift + 1 To total_columns

                total_rows = from_grid.Rows.Count - 1

                ' to_grid must already have at least as many rows as from_grid, or indexing
                ' throws.
                For ii = 0 To total_rows

                    to_grid(i, ii).Value = from_grid(i - shift, ii).Value

                Next

            Next

        Catch ex As Exception
            Throw
        End Try

    End Sub

End Class

''' <summary>
''' Temperature history: command 83, collect table tbl_TEMPERATURE, default temperature chart
''' settings.
''' </summary>
Public Class HistoryTemperature
    Inherits MinMaxAvrageHistoryClass

    Public Sub New()

        MyBase.New()

        m_intTableCommandID = 83
        m_strTableName = "Menu_5_1P"
        m_strTableNameForCollect = "tbl_TEMPERATURE"
    End Sub

End Class


''' <summary>
''' Humidity history: command 84, collect table tbl_HUMIDITY, and the only subclass that switches
''' the chart settings.
''' </summary>
Public Class HistoryHumidity
    Inherits MinMaxAvrageHistoryClass

    Public Sub New()

        MyBase.New()

        m_intTableCommandID = 84
        m_strTableName = "Menu_5_2P"
        m_strTableNameForCollect = "tbl_HUMIDITY"
        MinMaxAvrage = table_index.HistoryHumidity

    End Sub

End Class


''' <summary>
''' CO2 history: command 139, collect table tbl_CO2; MinMaxAvrage is not set, so the chart uses
''' table_index.HistoryTemperature.
''' </summary>
Public Class HistoryCO2
    Inherits MinMaxAvrageHistoryClass

    Public Sub New()

        MyBase.New()


        m_intTableCommandID = 139
        m_strTableName = "Menu_5_3P"
        m_strTableNameForCollect = "tbl_CO2"

    End Sub

End Class
