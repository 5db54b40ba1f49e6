' Keeps a per-day history of heater values: this table's own values plus one column for each
' related heater table. The related tables are passed in through InitializeTable and kept in
' m_objHeatersHistory, and that order sets their column order. During a collect,
' Collect_CalculateOffset sets a flag so that ReadRelatedTables reads every related table from the
' controller, using this table's offset and byte count. UpdateDB then replaces the last stored day
' in tbl_Heaters and inserts one row per day, built by Collect_UpdateValues. Heater2History and
' its subclasses only store values and expose them through the Heater property; the subclasses
' change nothing but the command ID.
Imports DalnoMex
Imports SolnoLio
Public Class HistoryHeaters
    Inherits cHisTable

#Region "Class members"
    ''' <summary>
    ''' Upper bound 500 gives 501 elements, matching the 501-day cap in cHisTable. Collect_CopyData
    ''' replaces it with an array of exactly the length read, and UpdateDB uses that length as its
    ''' row count.
    ''' </summary>
    Private m_intHeater(500) As Short
    ''' <summary>
    ''' Filled in InitializeTable from _RelatedObjects; entry h becomes grid and database column h +
    ''' 2.
    ''' </summary>
    Private m_objHeatersHistory() As Heater2History
    ''' <summary>
    ''' Set only by Collect_CalculateOffset; while true, ReadRelatedTables reads the related tables
    ''' from the controller instead of taking the base behaviour.
    ''' </summary>
    Private m_boolInCollect As Boolean = False

#End Region

    Public Sub New()
        ' Each heater table has its own command ID: 70 here, 71 for Heater2History, and 72, 81, 82
        ' and 83 for its subclasses.
        m_intTableCommandID = 70
        ' Two bytes per day, one Short. It converts between days and bytes in ReadRelatedTables,
        ' for example an offset of 99 days is byte 198.
        struct_size = 2

        m_intRecordSize = struct_size

        m_strTableName = "AC_Menu_3_8"
        ' The base constructor runs first and sets m_boolUseGraph to False, so this assignment
        ' turns the chart back on for this table.
        m_boolUseGraph = True
        _ShowColumnsHeader = True
    End Sub

#Region "Private Methods"


#End Region
#Region "Public Methods"
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' An empty related list gives an upper bound of -1, which makes an empty array, so no
        ' heater columns are filled.
        ReDim m_objHeatersHistory(_RelatedObjects.Count - 1)
        For i As Integer = 0 To _RelatedObjects.Count - 1
            ' Each related object is assigned to a Heater2History slot, so every entry must be a
            ' Heater2History or one of its subclasses.
            m_objHeatersHistory(i) = _RelatedObjects(i)
        Next
    End Sub
#Region "Copying data"
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Tables with a version below 1 copy nothing.
        If (Table_Version >= 1) Then CopyDataVer2(data_direction)
    End Sub
    Private Sub CopyDataVer2(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        For j As Integer = 0 To m_intGrowthDay - 1
            Utilities.ElementConverter(conv_buf, m_intHeater(j), data_direction, index, IsBigEndian)
        Next
    End Sub
#End Region
#Region "Populating grid"
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' For a version below 1 the function returns the Boolean default, False.
        If Table_Version >= 1 Then Return DisplayDataGridVer2(dg_display)
    End Function

    Private Function DisplayDataGridVer2(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.ReadOnly = True

        For CurrentColumn As Integer = 0 To m_intTableTotalColumns - 1
            ' Header keys run from Ac2_HeatersHistory_Col0 to Ac2_HeatersHistory_Col6, the same
            ' keys Collect_UpdateGrid uses.
            dg_display.TheDataGrid.Columns(CurrentColumn).HeaderText = Language.Item("Ac2_HeatersHistory_Col" & CurrentColumn).ToString
            dg_display.ColumnAlignment(CurrentColumn) = DataGridViewContentAlignment.MiddleCenter
        Next
        ' Column 0 is the day number and is shown unformatted; columns 1 to 6 hold heater values
        ' shown as whole numbers.
        dg_display.ColumnFormat(0) = "{0}"
        For j As Integer = 1 To 6
            dg_display.ColumnFormat(j) = "{0:0}"
        Next

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

        ' Seven columns are the day, this table's value, and columns 2 to 6, which five related
        ' tables fill.
        m_intTableTotalColumns = 7

        m_intTableTotalRows = SetRowsNumber()
    End Sub
#End Region
#Region "Copy Table to DataGrid"
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version >= 1 Then UpdateDataGridVer2(dg_table)
    End Sub
    Private Sub UpdateDataGridVer2(ByRef dg_table As datagridTable)
        Dim col_num As Integer
        For row_num As Integer = 0 To m_intTableTotalRows - 1
            col_num = 2
            ' With a growth day of 600, m_intFirst_day is 100, so row 0 shows day 100.
            dg_table(row_num, 0) = row_num + m_intFirst_day
            dg_table(row_num, 1) = m_intHeater(row_num)
            For h As Integer = 0 To m_objHeatersHistory.Length - 1
                ' Reads element row_num of related table h through its default Heater property.
                dg_table(row_num, col_num) = m_objHeatersHistory(h).Heater(row_num)
                col_num = col_num + 1
            Next
        Next
        UpdateHelpArray(dg_table)
    End Sub
#End Region

#Region "Save to Struct"
    ''' <summary>
    ''' Left empty: the grid is set read-only, so no values come back from it.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

    End Sub

#End Region


    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub

#Region "Collect Data"
    ''' <summary>
    ''' The flag must be set before collection reads start, so ReadRelatedTables takes the
    ''' controller path.
    ''' </summary>
    Public Overrides Function Collect_CalculateOffset(ByVal last_index As Integer) As Integer
        m_boolInCollect = True
        Return MyBase.Collect_CalculateOffset(last_index)
    End Function

    Public Overrides Function ReadRelatedTables() As Boolean
        If Not m_boolInCollect Then
            Return MyBase.ReadRelatedTables()
        End If

        Dim bSucc As Boolean = True
        If bSucc Then
            For hist_index As Integer = 0 To _RelatedObjects.Count - 1
                ' Every related table is read with this table's controller ID and byte count, and
                ' its last argument is m_intOffset converted to bytes.
                bSucc = (DirectCast(_RelatedObjects(hist_index), cTable).ReadData(m_intControllerID, 0, _BytesToRead, m_intOffset * struct_size))
                If bSucc Then
                    ' Bytes become elements here, for example 200 bytes / 2 = 100 days copied into
                    ' that table's array.
                    m_objHeatersHistory(hist_index).Collect_CopyData(_BytesToRead / struct_size, DataDirection.FromBufferToData)
                Else
                    ' The first failed read stops the loop: tables after it are not read, and
                    ' tables before it keep their new data.
                    Return False
                End If
            Next
        End If
        Return bSucc
    End Function
    Public Overrides Sub CreateTableInDB()
        MyBase.CreateTableInDB()
        Try
            ' Creates the day column plus six value columns, one per grid column. Any exception is
            ' swallowed, so UpdateDB goes on with the insert.
            m_objCollectDatabase.CreateTable("tbl_Heaters", _
            New String() {"_Day", "_a", "_b", "_c", "_d", "_e", "_f"})
        Catch ex As Exception

        End Try
    End Sub
    Public Overrides Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DalnoMex.DataDirection)
        Dim i As Integer
        Dim index As Integer = 1
        Try
            ' ReDim to exactly the received length; a length of 0 gives an empty array, and
            ' UpdateDB then inserts no rows.
            ReDim m_intHeater(0 To length - 1)
            For i = 0 To length - 1
                Utilities.ElementConverter(conv_buf, m_intHeater(i), data_direction, index, IsBigEndian)
            Next
        Catch ex As Exception
            ' Logs the error with the controller and command IDs, then rethrows so the caller
            ' still sees the failure.
            Utilities.WriteErrorToFile("HistoryHeaters", "Collect_CopyData", m_intControllerID, m_intTableCommandID, ex.ToString)
            Throw
        End Try

    End Sub
    Protected Overrides Sub Collect_UpdateValues(ByVal rows As Integer, ByVal cols As Integer, ByVal start_number As Integer)
        ' The base call sizes collect_table by upper bounds, so rows = Length - 1 and cols = 6
        ' give Length rows of 7 cells.
        MyBase.Collect_UpdateValues(rows, cols, start_number)
        Dim j As Integer
        Try
            For i As Integer = 0 To m_intHeater.Length - 1
                ' Day numbers continue from start_number: with start_number 99, row 0 is day 100.
                collect_table(i, 0) = CStr((i + 1) + start_number)
                collect_table(i, 1) = m_intHeater(i)
                j = 2
                For hist_index As Integer = 0 To m_objHeatersHistory.Length - 1
                    collect_table(i, Utilities.increase(j)) = m_objHeatersHistory(hist_index).Heater(i)
                Next
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Overrides Sub UpdateDB()
        ' collect_last_index is a string and is read into an Integer before the base call runs.
        Dim last_index As Integer = collect_last_index
        MyBase.UpdateDB()
        Try
            m_objCollectDatabase.OpenConnection()
            CreateTableInDB()
            If collect_last_index <> 0 Then
                ' The last stored day is deleted and collected again. For a last index of 100, the
                ' day-100 row is removed, last_index becomes 99, and the rebuilt rows start at day
                ' 100. Collect_CalculateOffset read from offset 99 for the same reason.
                DeleteRowByDay("tbl_Heaters", collect_last_index)
                If CDbl(collect_last_index) > 0 Then last_index -= 1
            End If


            ' The upper bounds Length - 1 and 6 match the seven values inserted per row below.
            Collect_UpdateValues(m_intHeater.Length - 1, 6, last_index)

            For i As Integer = 0 To m_intHeater.Length - 1
                m_objCollectDatabase.InsertIntoDB("tbl_Heaters", New String() {collect_table(i, 0), collect_table(i, 1), collect_table(i, 2), collect_table(i, 3), collect_table(i, 4), collect_table(i, 5), collect_table(i, 6)})
            Next
            ' The connection is closed on both the success path and the failure path, and failures
            ' are rethrown.
            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub
    Public Overrides Sub ReadFromDB()
        Try
            m_objCollectDatabase.OpenConnection()
            ' Loads the whole table into m_objCollectDatabase.DataTable, which Collect_UpdateGrid
            ' then reads.
            m_objCollectDatabase.Read("SELECT * FROM tbl_Heaters")
            m_objCollectDatabase.CloseConnection()
        Catch ex As Exception
            m_objCollectDatabase.CloseConnection()
            Throw
        End Try
    End Sub
    Public Overrides Sub Collect_UpdateGrid(ByRef grid As System.Windows.Forms.DataGridView)

        Try
            grid.Rows.Clear()
            grid.Columns.Clear()

            For i As Integer = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1
                grid.Columns.Add(i, i)
            Next
            For i As Integer = 0 To m_objCollectDatabase.DataTable.Rows.Count - 1
                grid.Rows.Add()
            Next
            For j As Integer = 0 To m_objCollectDatabase.DataTable.Rows.Count - 1
                For i As Integer = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1
                    If i = 0 Then
                        grid.Item(i, j).Value = Trim(CStr(m_objCollectDatabase.DataTable.Rows.Item(j)(i)))
                    Else
                        grid.Item(i, j).Value = Trim(CStr(m_objCollectDatabase.DataTable.Rows.Item(j)(i)))
                        Format(grid.Item(i, j).Value, "{0:0}")
                    End If
                Next
            Next
            For j As Integer = 0 To m_objCollectDatabase.DataTable.Columns.Count - 1
                grid.Columns.Item(j).HeaderText = Language.Item("Ac2_HeatersHistory_Col" & j)
                grid.Columns(j).Width = 80
            Next
            ' Column 0 holds the day number and gets a narrower width than the value columns.
            grid.Columns(0).Width = 40
            grid.ReadOnly = True
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overloads Overrides Sub Collect_CopyGridToFullGrid(ByRef from_grid As System.Windows.Forms.DataGridView, ByRef to_grid As System.Windows.Forms.DataGridView)
        ' The base call adds the day column and its rows only when to_grid is still empty.
        MyBase.Collect_CopyGridToFullGrid(from_grid, to_grid)
        Dim temp_grid = New DataGridView
        Dim str As String
        Dim num_col_copied As Integer
        Dim i, j, str_col As Integer
        str = Language("Heaters") + " "
        Try
            ' The new columns start after the ones already in to_grid. With 1 existing column and
            ' 7 in from_grid, target columns 1 to 6 take source columns 1 to 6.
            num_col_copied = to_grid.Columns.Count
            For i = 1 To from_grid.Columns.Count - 1
                ' from_grid's day column is skipped; each value header gets the language prefix
                ' for heaters.
                to_grid.Columns.Add(1, str & from_grid.Columns(i).HeaderText)
            Next

            For str_col = num_col_copied To from_grid.Columns.Count - 1 + num_col_copied - 1
                For j = 0 To from_grid.Rows.Count - 1
                    to_grid.Item(str_col, j).Value = from_grid.Item(str_col - num_col_copied + 1, j).Value
                Next
            Next

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean

        Dim tempTable As DataTable = New DataTable
        'temptable contains all table
        tempTable = dg_table.GetDataTable.Copy

        m_objChart = New ZalviNo.Chart(tempTable, form_title, file_path, TableCaption, 10)
        m_objChart.Language = LangCollection

        ' These chart settings are applied before InitializeChart and ShowChart are called.
        m_objChart.AllowUpdateChart = False
        m_objChart.ShowUpToMax = True
        m_objChart.InitializeChart()
        m_objChart.ShowChart()


        Return True
    End Function


#End Region


#Region "Properties"
#End Region
#End Region

End Class

''' <summary>
''' Holds one heater's per-day values for HistoryHeaters, which reads it and renders its column. Its
''' display, edit and validation members are empty.
''' </summary>
Public Class Heater2History
    Inherits cHisTable


#Region "Class members"
    ''' <summary>
    ''' Protected so the Heater3History to Heater6History subclasses share the same storage.
    ''' </summary>
    Protected m_intHeater(500) As Short
#End Region

    Public Sub New()
        ' Subclasses replace only this command ID in their own constructors.
        m_intTableCommandID = 71
        struct_size = 2

        m_intRecordSize = struct_size
    End Sub

#Region "Private Methods"


#End Region
#Region "Public Methods"
#Region "Properties"
    ''' <summary>
    ''' Returns the Short boxed as Object; an index past the current array bound throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Default Public ReadOnly Property Heater(ByVal i As Integer) As Object
        Get
            Return m_intHeater(i)
        End Get
    End Property
#End Region
#Region "Copying data"
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If (Table_Version >= 1) Then CopyDataVer2(data_direction)
    End Sub
    Private Sub CopyDataVer2(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        For j As Integer = 0 To m_intGrowthDay - 1
            Utilities.ElementConverter(conv_buf, m_intHeater(j), data_direction, index, IsBigEndian)
        Next
    End Sub
#End Region
#Region "Populating grid"
    ''' <summary>
    ''' Left empty, so it returns False.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

    End Function
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

    End Function
    Public Overrides Sub SetRowsAndColsNum()

    End Sub
#End Region


#Region "Copy Table to DataGrid"
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)

    End Sub

#End Region

#Region "Save to Struct"
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

    End Sub

#End Region

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub
    ''' <summary>
    ''' Same conversion as HistoryHeaters.Collect_CopyData, run for each related table by
    ''' HistoryHeaters.ReadRelatedTables.
    ''' </summary>
    Public Overrides Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DalnoMex.DataDirection)
        Dim i As Integer
        Dim index As Integer = 1
        Try
            ReDim m_intHeater(0 To length - 1)
            For i = 0 To length - 1
                Utilities.ElementConverter(conv_buf, m_intHeater(i), data_direction, index, IsBigEndian)
            Next
        Catch ex As Exception
            ' Logged under the class name HistoryHeaters, but with this table's own command ID.
            Utilities.WriteErrorToFile("HistoryHeaters", "Collect_CopyData", m_intControllerID, m_intTableCommandID, ex.ToString)
            Throw
        End Try

    End Sub
#End Region
End Class
''' <summary>
''' Differs from Heater2History only in the command ID.
''' </summary>
Public Class Heater3History
    Inherits Heater2History

    Public Sub New()
        m_intTableCommandID = 72
    End Sub


End Class
Public Class Heater4History
    Inherits Heater2History

    Public Sub New()
        m_intTableCommandID = 81
    End Sub

End Class
Public Class Heater5History
    Inherits Heater2History

    Public Sub New()
        m_intTableCommandID = 82
    End Sub

End Class
Public Class Heater6History
    Inherits Heater2History

    Public Sub New()
        m_intTableCommandID = 83
    End Sub

End Class
