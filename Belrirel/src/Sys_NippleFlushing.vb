' Edits the flushing setup held by a related NippleFlush object, in two grids. The upper grid has
' two rows and eleven columns and holds one flush order per relay number from 136 to 145. The
' lower grid is a DataTable with one row of seven day values. InitializeTable must run first,
' because it finds the NippleFlush object and builds the day headers. CopyData reads from the
' controller into that object. ConvertDataFromStructureToDataTable fills both grids. Lower-grid
' edits return through ValidateDownGrid. UpdateStruct writes the orders and days back, and
' TransmitData hands sending to NippleFlush. Only version 1 fills the upper grid or writes back.
Imports DalnoMex
Imports SolnoLio

Public Class Sys_NippleFlushing
    Inherits cPlatinumTable

#Region "Class Members"
    ''' <summary>
    ''' Set only in InitializeTable; if no related object has the type name "NippleFlush", it stays
    ''' Nothing and every call through it throws.
    ''' </summary>
    Dim m_objNippleFlush As NippleFlush

    Dim relays_size As Integer = 9
    Dim m_objDownGridProperties As New GridProperties
    Dim m_objMoreGridData As New List(Of GridProperties)
    ''' <summary>
    ''' Filled with seven day headers in InitializeTable, one per lower-grid day column.
    ''' </summary>
    Dim m_listStrDownGridColumnsHeaders As New List(Of String)
#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 58
        _ShowColumnsHeader = False
        m_boolShowDownGrid = True
        ' An empty table exists from the start, so DownGridProperties and the Rows.Count test in
        ' ConvertDataFromStructureToDataTable work before the first build.
        m_objDtForDownGrid = New DataTable
        
    End Sub
#End Region
Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Objects are matched by runtime type name; if several match, the last one is kept.
        For i = 0 To _RelatedObjects.Count - 1

            Select Case _RelatedObjects(i).GetType.Name
                Case "NippleFlush"
                    m_objNippleFlush = _RelatedObjects(i)
            End Select
        Next
        Dim j As Integer = 0
        ' The loop runs for j = 0 to 6, giving seven headers that line up with Day_N(0) to
        ' Day_N(6).
        Do
            m_listStrDownGridColumnsHeaders.Add(Language("PPE_Nipple_Day" & j))
            j += 1
        Loop While j <= 6
    End Sub
#Region "Grid Details"
    Public Overrides ReadOnly Property DownGridProperties As GridProperties
        Get
            ' Counts and data are read from the current DataTable on each get, so they follow any
            ' table swapped in by ValidateDownGrid.
            With m_objDownGridProperties
                .TotalColumns = m_objDtForDownGrid.Columns.Count
                .TotalRows = m_objDtForDownGrid.Rows.Count
                .Data = m_objDtForDownGrid
                .IsReadOnly = False

            End With
            Return m_objDownGridProperties
        End Get
    End Property


    Public Overrides Sub RegisterForGridEvents(ByRef TableGridEventListObject As List(Of TableGridEventsHandlerDefinition))
        Dim TableGridEvent As New TableGridEventsHandlerDefinition
        TableGridEvent.GridEvent = DataGridViewEvents.DownGridCellValueChanged
        ' Lower-grid cell changes are routed to ValidateDownGrid, which keeps m_objDtForDownGrid
        ' in step with the edits.
        TableGridEvent.EventHandler = AddressOf ValidateDownGrid
        TableGridEvent.PerformActionInUpperLevel = False
        TableGridEvent.ActionToPerform = ActionToPerformInUpperLevel.[Nothing]
        TableGridEventListObject.Add(TableGridEvent)
    End Sub
    Private Sub ValidateDownGrid(DownGridData As GridProperties)

        m_objDownGridProperties.EditedCellColumn = DownGridData.EditedCellColumn
        m_objDownGridProperties.EditedCellRow = DownGridData.EditedCellRow
        ' Taking the grid's table lets UpdateStructVer1 read the edited day values; a Nothing
        ' table keeps the previous one.
        If Not DownGridData.Data Is Nothing Then m_objDtForDownGrid = DownGridData.Data
    End Sub
#End Region
    

#Region "I/O Functions"
#Region "Read/Transmit Override"
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        ' Sending is done entirely by the NippleFlush object with the given indexes.
        Return m_objNippleFlush.TransmitData(Primery, Secondery, offset)
    End Function
#End Region
#Region "Copy Values Override"
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then CopyDataVer1(data_direction)
    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        ' Each copy first reads from the controller into NippleFlush, using secondary
        ' curr_secondery and offset 0, and only then copies in the requested direction.
        m_objNippleFlush.ReadData(CByte(m_intControllerID), curr_secondery, 0)

        m_objNippleFlush.CopyData(data_direction)

    End Sub
#End Region
#Region "DataGrid Display Override"
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else
            Return False
        End If
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        ' Any exception while styling the grid makes the method return False instead of
        ' propagating.
        Try

        
        Dim ii As Integer

        'set columns properties
        'for best view
        For ii = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(ii) = DataGridViewContentAlignment.MiddleCenter ' all cells aligment
            dg_display.ColumnFormat(ii) = "{0:0}" 'set the character in the cell
            ' Row 0 holds relay column numbers, so it is locked in every column.
            dg_display.TheDataGrid.Rows(0).Cells(ii).ReadOnly = True
        Next
        'set all row headers in ReadOnly Style
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        ' The DataGridView indexer takes the column first, so this locks the label cell of the
        ' order row.
        dg_display.TheDataGrid(0, 1).ReadOnly = True
        'set the unused relay cells read only
        For ii = 0 To m_intTableTotalColumns - 1
            ' Columns left as "---" by UpdateDataGridVer1 belong to relays missing from the
            ' layout, and their order cell is locked.
            If dg_display(1, ii) = "---" Then
                dg_display.TheDataGrid(ii, 1).ReadOnly = True
            End If
        Next


        Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the lower table from NippleFlush: one label column plus seven day columns, a single
    ''' row, and matching cell definitions. The lower grid is refreshed only when UpdateGrid is
    ''' True.
    ''' </summary>
    Private Sub UpdateDownGrid(Optional ByVal UpdateGrid As Boolean = True)
        ' Update the days value
        m_objDtForDownGrid.Reset()
        m_objDownGridProperties.GridCellsDefinition = New List(Of GridCellDefinition)

        m_objDtForDownGrid.Columns.Add(Language("PPE_Set_Nipple2"))

        For yy = 0 To m_listStrDownGridColumnsHeaders.Count - 1
            m_objDtForDownGrid.Columns.Add(m_listStrDownGridColumnsHeaders(yy))

        Next

        Dim row As DataRow
        row = m_objDtForDownGrid.NewRow

        row(0) = Language("PPE_Set_Nipple3")
        SetDownGridCellsDefinition(m_objDownGridProperties.GridCellsDefinition, 0, 0)
        ' Columns 1 to 7 map to Day_N(0) to Day_N(6); for example, column 3 shows Day_N(2), and
        ' each of these cells is an editable numeric cell.
        For i As Integer = 1 To 7
            row(i) = m_objNippleFlush.nipple_flush.Day_N(i - 1)
            SetDownGridCellsDefinition(m_objDownGridProperties.GridCellsDefinition, 0, i, GridCellType.Numeric_Cell, False)
        Next i

        m_objDtForDownGrid.Rows.Add(row)
        m_objDtForDownGrid.TableName = Language("PP_Flushing_Order1")
        m_objDownGridProperties.ShowColumnsHeaders = True
        Try


        m_objDownGridProperties.Data = m_objDtForDownGrid
        ' Errors while handing the table to the lower grid are written to the error file instead
        ' of being raised.
        If UpdateGrid Then m_objUpdateLowerGridMethod.Invoke(m_objDownGridProperties)
        Catch ex As Exception
            DalnoMex.Utilities.WriteErrorToFile("System Parameters - Water And Feed", "UpdateDownGrid", m_intControllerID, 0, ex.ToString)

        End Try
    End Sub
    ''' <summary>
    ''' Adds one definition per call; by default the cell is a read-only cell.
    ''' </summary>
    Private Sub SetDownGridCellsDefinition(ByRef Cells As List(Of GridCellDefinition), CellRow As Integer, cellColumn As Integer, Optional ByVal CellType As GridCellType = GridCellType.ReadOnly_Cell, Optional ByVal IsReadOnly As Boolean = True)
        Dim cell As New GridCellDefinition
        cell.CellColumn = cellColumn
        cell.CellRow = CellRow
        cell.CellType = CellType
    cell.IsReadOnly = IsReadOnly
        Cells.Add(cell)
    End Sub
#End Region

#Region "Set total rows and cols"
    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            m_intTableTotalRows = 2
            ' Eleven columns are the label column plus ten relay columns, one for each relay
            ' number from 136 to 145.
            m_intTableTotalColumns = 11
        End If
    End Sub
#End Region
#Region "Update Data From Structure To DataGrid"
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If Table_Version = 1 Then UpdateDataGridVer1(dg_table)

        ' On the first call the table is still empty, so the lower grid is built but not pushed;
        ' later calls also refresh it. This runs for any version.
        UpdateDownGrid(m_objDtForDownGrid.Rows.Count > 0)
    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)


        Dim ii, jj As Integer
        ' Every cell starts as "---", so relays missing from the layout keep that marker, which
        ' DisplayDataGridVer1 then locks.
        For ii = 0 To m_intTableTotalColumns - 1
            dg_table(0, ii) = "---"
            dg_table(1, ii) = "---"
        Next ii

        dg_table(0, 0) = Language("PPE_Set_Nipple0")
        dg_table(1, 0) = Language("PPE_Set_Nipple1")

        ii = 1
        ' Relay numbers 136 to 145 map to columns 1 to 10, and ii advances even when there is no
        ' match. For example, relay 138 is always column 3 and Order(2). Utilities.SearchedValue
        ' must be set before each Array.Exists call that uses FindItemInArray.
        For jj = 136 To 145
            Utilities.SearchedValue = jj
            If Array.Exists(_RelaysLayout, AddressOf Utilities.FindItemInArray) Then
                dg_table(0, ii) = ii
                dg_table(1, ii) = m_objNippleFlush.nipple_flush.Order(ii - 1)
            End If
            ii += 1
        Next

        UpdateHelpArray(dg_table)

    End Sub
#End Region
#Region "Update Data From DataGrid To Structure"
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then UpdateStructVer1(dg_table, dg_display)
    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        Dim ii As Integer

        ' Columns 1 to 10 map to Order(0) to Order(9); non-numeric cells such as "---" are skipped
        ' and keep the stored order.
        For ii = 1 To m_intTableTotalColumns - 1
            If IsNumeric(dg_display.TheDataGrid(ii, 1).Value) Then m_objNippleFlush.nipple_flush.Order(ii - 1) = dg_display.TheDataGrid(ii, 1).Value
        Next ii

        Dim day_val As Byte
        For ii = 1 To 7
            ' Needs the lower grid row built by UpdateDownGrid. Text that is not a whole number
            ' from 0 to 255 is skipped and keeps the stored day value.
            If Byte.TryParse(Convert.ToString(m_objDtForDownGrid.Rows(0).Item(ii)), day_val) Then m_objNippleFlush.nipple_flush.Day_N(ii - 1) = day_val
        Next

    End Sub
#End Region
#Region "Validate Values"
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            ' Validation is skipped when the grid has no underlying DataTable.
            If Not dg_table.GetDataTable Is Nothing Then
                ValueValidationVer1(row_num, col_num, dg_table)
            End If
        End If
    End Sub

    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_val
        Dim max_val

        min_val = 0
        ' Every validated cell uses the range 0 to 10. For example, 11 shows the message with 0
        ' and 10 and reverts, while 4 is kept and becomes the restore point.
        max_val = 10

        Dim data = dg_table(row_num, col_num)

        If data.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        If Not Utilities.CheckMinus(data) Or Not IsNumeric(data) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If


        If Not Utilities.CheckMinMaxValue(data, min_val, max_val) Then
            Utilities.ShowMinMaxMsg(Language("PPE_Message3"), min_val, max_val)
            dg_table(row_num, col_num) = help_array(row_num, col_num)

        Else
            help_array(row_num, col_num) = data
        End If
    End Sub
#End Region
#End Region

End Class
