' Manages nipple-flushing settings for table version 7 across two grids: an upper grid of up to
' ten flushing order values and a lower one-row grid of seven day values. CopyData moves Day and
' then Order to or from conv_buf. ConvertDataFromStructureToDataTable fills the upper table and
' rebuilds the lower DataTable. Lower-grid edits come back through the CellValueChanged handler,
' and UpdateStruct reads Order from the visible upper grid and Day from the lower DataTable.
' InitializeTable must run before the lower grid is built so that its day headers exist.
Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio

Public Class Sys_NippleFlushing
    Inherits cPlatinumTable

    Protected m_structNippleFlush As Sys_NippleFlushing_Struct
    Private m_objDownGridProperties As GridProperties = New GridProperties
    Private m_objMoreGridData As List(Of GridProperties) = New List(Of GridProperties)()
    ''' <summary>
    ''' Day headers for the lower grid, filled in InitializeTable and read by UpdateDownGrid.
    ''' </summary>
    Private m_listStrDownGridColumnsHeaders As List(Of String) = New List(Of String)()

    Sub New()
        MyBase.New()
        m_intTableCommandID = 140
        _ShowColumnsHeader = False
        m_structNippleFlush.Initialize()
        m_strTableName = "Menu_Set_Nipple_Flush"
        m_boolShowDownGrid = True
        m_objDtForDownGrid = New DataTable
    End Sub

    Public Overrides ReadOnly Property DownGridProperties() As GridProperties
        Get
            ' Counts and data are re-read on every access, so callers see the current table even
            ' after ValidateDownGrid has swapped it.
            m_objDownGridProperties.TotalColumns = m_objDtForDownGrid.Columns.Count
            m_objDownGridProperties.TotalRows = m_objDtForDownGrid.Rows.Count
            m_objDownGridProperties.Data = m_objDtForDownGrid
            m_objDownGridProperties.IsReadOnly = False
            Return m_objDownGridProperties
        End Get
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Seven headers, keys PP_Nipple_Day0 to PP_Nipple_Day6, one for each Day entry.
        For i As Integer = 0 To 6
            m_listStrDownGridColumnsHeaders.Add(Language("PP_Nipple_Day" & i))
        Next

    End Sub

    ''' <summary>
    ''' Subscribes ValidateDownGrid to cell value changes, the path by which lower-grid edits reach
    ''' m_objDtForDownGrid.
    ''' </summary>
    Public Overrides Sub RegisterForGridEvents(ByRef TableGridEventListObject As List(Of TableGridEventsHandlerDefinition))
        Dim ObjCtrlDef As TableGridEventsHandlerDefinition = New TableGridEventsHandlerDefinition
        ObjCtrlDef.GridEvent = DataGridViewEvents.CellValueChanged
        ObjCtrlDef.EventHandler = AddressOf ValidateDownGrid
        ObjCtrlDef.PerformActionInUpperLevel = False
        ObjCtrlDef.ActionToPerform = ActionToPerformInUpperLevel.ValidateDownGrid
        TableGridEventListObject.Add(ObjCtrlDef)
    End Sub

    Private Sub ValidateDownGrid(ByVal DownGridData As GridProperties)
        m_objDownGridProperties.EditedCellColumn = DownGridData.EditedCellColumn
        m_objDownGridProperties.EditedCellRow = DownGridData.EditedCellRow
        ' A table carried by the event replaces the held one, so UpdateStructVer7 later reads the
        ' edited Day values; a Nothing table leaves the current one in place.
        If (Not DownGridData.Data Is Nothing) Then m_objDtForDownGrid = DownGridData.Data
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Select Case table_version
            Case 7
                CopyDataVer7(data_direction)
        End Select

    End Sub

    Private Sub CopyDataVer7(ByVal data_direction As DataDirection)
        ' Day 0...6
        Dim i As Integer

        ' i starts at 1 and is handed to each conversion in turn: seven Day entries and then ten
        ' Order entries, seventeen in all. Changing a loop's order or bounds shifts every element
        ' after it.
        i = 1
        For j As Integer = 0 To 6
            ElementConverterA(conv_buf, m_structNippleFlush.Day(j), data_direction, i)
        Next

        ' order
        For j As Integer = 0 To 9
            ElementConverterA(conv_buf, m_structNippleFlush.Order(j), data_direction, i)
        Next


    End Sub

    ' display data grid: update grid format (number of cols & rows, ...)
    ' return value: true = ok, false = error
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If (table_version >= 7) Then
            Return DisplayDataGridVer7(dg_display)
        Else
            ' no data grid for versions < 7
        End If
    End Function

    Private Function DisplayDataGridVer7(ByRef dg_display As datagridDisplay) As Boolean

        Dim i As Integer

        Try
            For i = 0 To (m_intTableTotalColumns - 1)
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
                dg_display.ColumnFormat(i) = "{0:0}"
                ' Row 0 holds relay indexes, so it is locked in every column.
                dg_display.TheDataGrid.Rows(0).Cells(i).ReadOnly = True
            Next

            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
            ' The DataGridView indexer takes the column first and then the row, so this locks the
            ' label cell in row 1.
            dg_display.TheDataGrid(0, 1).ReadOnly = True

            For i = 0 To (m_intTableTotalColumns - 1)
                ' A column still showing the --- placeholder was not filled by UpdateDataGridVer7,
                ' so its order cell is locked as well.
                If dg_display.Item(1, i) = "---" Then
                    dg_display.TheDataGrid(i, 1).ReadOnly = True
                End If
            Next

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    Private Sub UpdateDownGrid(Optional ByVal UpdateGrid As Boolean = True)
        Dim dr As DataRow
        Dim i As Integer
        ' Reset drops all columns and rows, so the table is rebuilt from scratch: one label column
        ' plus one column for each day header.
        m_objDtForDownGrid.Reset()
        m_objDownGridProperties.GridCellsDefinition = New List(Of GridCellDefinition)

        m_objDtForDownGrid.Columns.Add(Language("PP_Nipple_Set2"))
        For i = 0 To m_listStrDownGridColumnsHeaders.Count - 1
            m_objDtForDownGrid.Columns.Add(m_listStrDownGridColumnsHeaders(i))
        Next

        dr = m_objDtForDownGrid.NewRow()

        dr(0) = Language("PP_Nipple_Set3")
        ' The label cell takes the defaults and stays read-only; the seven day cells below are
        ' editable text boxes, with column i showing Day(i - 1).
        Me.SetDownGridCellsDefinition(m_objDownGridProperties.GridCellsDefinition, 0, 0)

        For i = 1 To 7
            dr(i) = m_structNippleFlush.Day(i - 1)
            Me.SetDownGridCellsDefinition(m_objDownGridProperties.GridCellsDefinition, 0, i, GridCellType.TextBox, False)
        Next

        m_objDtForDownGrid.Rows.Add(dr)
        m_objDtForDownGrid.TableName = Language("PP_Flushing_Order1")
        m_objDownGridProperties.ShowColumnsHeaders = True

        Try
            m_objDownGridProperties.Data = m_objDtForDownGrid

            ' When UpdateGrid is False the data is prepared but not pushed to the view.
            If UpdateGrid Then m_objUpdateLowerGridMethod.Invoke(m_objDownGridProperties)
        Catch ex As Exception
            Utilities.WriteErrorToFile("System Parameters - Water And Feed", "UpdateDownGrid", m_intControllerID, 0, ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' By default a new cell is read-only with type 0, so editable cells must pass IsReadOnly
    ''' False.
    ''' </summary>
    Private Sub SetDownGridCellsDefinition(ByRef Cells As List(Of GridCellDefinition), CellRow As Integer, cellColumn As Integer, Optional CellType As GridCellType = 0, Optional IsReadOnly As Boolean = True)
        Dim ObjCellDefinition As New GridCellDefinition
        ObjCellDefinition.CellColumn = cellColumn
        ObjCellDefinition.CellRow = CellRow
        ObjCellDefinition.CellType = CellType
        ObjCellDefinition.IsReadOnly = IsReadOnly
        Cells.Add(ObjCellDefinition)
    End Sub

    ' set table_total_rows & table_total_columns
    Public Overrides Sub SetRowsAndColsNum()
        Select Case table_version
            Case 7
                m_intTableTotalRows = 2
                m_intTableTotalColumns = 11

        End Select

    End Sub

    ' convert data stored in external memory to data table (used to fill the data grid)
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        Select Case table_version
            Case 7
                UpdateDataGridVer7(dg_table)

        End Select
        ' Rows.Count is taken before UpdateDownGrid resets the table. On the first call it is 0,
        ' so the lower grid is built without being pushed; later calls push it.
        Call UpdateDownGrid(m_objDtForDownGrid.Rows.Count > 0)

    End Sub

    Public Overridable Sub UpdateDataGridVer7(ByRef dg_table As datagridTable)
        Dim i As Integer
        For i = 0 To m_intTableTotalColumns - 1
            ' Every cell starts as the --- placeholder. DisplayDataGridVer7 locks cells that keep
            ' it, and UpdateStructVer7 skips them because they are not numeric.
            dg_table(0, i, -1) = "---"
            dg_table(1, i, -1) = "---"
        Next

        dg_table(0, 0, -1) = Language("PP_Nipple_Set0")
        dg_table(1, 0, -1) = Language("PP_Nipple_Set1")

        For i = 1 To 10
            ' SearchedValue is set before Array.Exists calls FindItemInArray on each _RelaysLayout
            ' element. For i = 3 it is 161, and when the check passes column 3 shows 3 in row 0
            ' and Order(2) in row 1.
            SearchedValue = (158 + i)
            If (Array.Exists(_RelaysLayout, AddressOf FindItemInArray)) Then
                dg_table(0, i, -1) = i
                dg_table(1, i, -1) = m_structNippleFlush.Order(i - 1)
            End If
        Next

        Me.UpdateHelpArray(dg_table)

    End Sub

    ' convert (modified) data stored in data table & data grid to structure (ready to transmit data)
    ' return value: true = data ok, false = there are fields with wrong values
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Select Case table_version
            Case 7
                UpdateStructVer7(dg_table, dg_display)

        End Select

    End Sub

    Private Sub UpdateStructVer7(dg_table As datagridTable, dg_display As datagridDisplay)

        ' set order downGrid
        For i = 1 To m_intTableTotalColumns - 1
            ' Order is read from the displayed grid at column i, row 1, not from dg_table; a ---
            ' cell keeps its previous Order entry.
            If IsNumeric(dg_display.TheDataGrid(i, 1).Value) Then m_structNippleFlush.Order(i - 1) = CByte(dg_display.TheDataGrid(i, 1).Value)
        Next

        Dim dayVal As Byte
        For i = 1 To 7
            ' Day values come from the lower-grid table, not from dg_table. ValueValidation does
            ' not check them. A value that is not a byte keeps the previous Day entry.
            If Byte.TryParse(Convert.ToString(m_objDtForDownGrid.Rows(0)(i)), dayVal) Then m_structNippleFlush.Day(i - 1) = dayVal
        Next

    End Sub

    ' value validation
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Select Case table_version
            Case 7
                ' Validation is skipped when no DataTable backs the grid table.
                If dg_table.GetDataTable IsNot Nothing Then
                    ValueValidationVer7(row_num, col_num, dg_table)
                Else
                    Exit Sub
                End If
        End Select

    End Sub

    Private Sub ValueValidationVer7(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim new_val As Object
        Dim min_val, max_val As Object
        min_val = 0
        max_val = 10

        new_val = dg_table(row_num, col_num, -1)

        ' Empty input, input failing CheckMinus and non-numeric input revert silently to
        ' help_array. Out-of-range input such as 12 first shows PB_Message5 with the limits 0 and
        ' 10, then reverts. Accepted input becomes the new help_array value.
        If (new_val.ToString() = "") Then
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)

        ElseIf (CheckMinus(new_val) = False) Or (Not IsNumeric(new_val)) Then
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)

        ElseIf (CheckMinMaxValue(new_val, min_val, max_val) = False) Then
            ShowMinMaxMsg(Language("PB_Message5"), min_val, max_val)
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)

        Else
            help_array(row_num, col_num) = new_val
        End If

    End Sub

End Class
