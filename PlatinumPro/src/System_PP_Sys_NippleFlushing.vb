' Edits nipple flushing settings for table command 140: seven Day bytes and ten Order bytes, moved
' through conv_buf with Day first and Order second. The upper grid has two rows and eleven
' columns. Column 0 holds labels, and only the columns numbered by the water-line group show a
' line number and its Order value; the rest show "---" and are locked. A separate down-grid
' DataTable holds one row with a label and the seven Day values. UpdateDownGrid rebuilds it and
' hands it to the lower grid through m_objUpdateLowerGridMethod, and ValidateDownGrid keeps the
' local copy current after each cell change. UpdateStructVer reads Order from the displayed upper
' grid and Day from the down-grid table.
Imports DalnoMex

''' <summary>
''' Nipple Flushing
''' </summary>
Public Structure Sys_NippleFlushing_Struct
    ''' <summary>
    ''' VBFixedArray gives upper bounds, so Day has seven entries and Order has ten. The attribute
    ''' does not allocate them; Initialize does.
    ''' </summary>
    <VBFixedArray(6)> Public Day() As Byte
    <VBFixedArray(9)> Public Order() As Byte
    Public dummy As Byte

    ''' <summary>
    ''' ReDim allocates both arrays. The constructor calls this before CopyDataVer or the grids
    ''' index Day or Order.
    ''' </summary>
    Public Sub Initialize()
        ReDim Day(6)
        ReDim Order(9)
    End Sub

End Structure
Public Class Sys_NippleFlushing
    Inherits cPlatinumProTable

    Public m_structNippleFlush As Sys_NippleFlushing_Struct
    ''' <summary>
    ''' One properties object is reused for every down-grid update. DownGridProperties refreshes its
    ''' counts and data each time it is read.
    ''' </summary>
    Private m_objDownGridProperties As New GridProperties
    Private m_objMoreGridData As New List(Of GridProperties)
    ''' <summary>
    ''' Filled with seven day headers by InitializeTable; UpdateDownGrid turns each entry into a
    ''' down-grid column.
    ''' </summary>
    Private m_listStrDownGridColumnsHeaders As New List(Of String)


    Sub New()
        'ver 1 (order day 1)
        m_intTableCommandID = 140
        enable_send_to = True
        _ShowColumnsHeader = False

        m_structNippleFlush.Initialize()

        m_strTableName = "Menu_Set_Nipple_Flush"
        m_boolShowDownGrid = True
        ' Starts empty, so the first ConvertDataFromStructureToDataTable builds the down grid
        ' without pushing it to the lower grid.
        m_objDtForDownGrid = New DataTable
    End Sub

#Region "Override Properties"

    Public Overrides ReadOnly Property DownGridProperties() As GridProperties
        Get
            ' Counts are read from the table on each access, so they follow whichever DataTable
            ' ValidateDownGrid last stored.
            m_objDownGridProperties.TotalColumns = m_objDtForDownGrid.Columns.Count
            m_objDownGridProperties.TotalRows = m_objDtForDownGrid.Rows.Count
            m_objDownGridProperties.Data = m_objDtForDownGrid
            m_objDownGridProperties.IsReadOnly = False

            Return m_objDownGridProperties
        End Get
    End Property


#End Region

#Region "Override Methods"

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        Dim p As Integer

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Appends one header per day from the keys PP_Nipple_Day0 to PP_Nipple_Day6.
        For p = 0 To 6
            Me.m_listStrDownGridColumnsHeaders.Add(Language("PP_Nipple_Day" & p.ToString()))
        Next

    End Sub


    ''' <summary>
    '''  Registering the table for Down grid events
    ''' </summary>
    ''' <param name="TableGridEventListObject"></param>
    ''' <remarks></remarks>
    Public Overrides Sub RegisterForGridEvents(ByRef TableGridEventListObject As List(Of TableGridEventsHandlerDefinition))

        Dim GridEventDef As New TableGridEventsHandlerDefinition

        ' A CellValueChanged event in the down grid calls ValidateDownGrid, with no extra action
        ' at the upper level.
        GridEventDef.GridEvent = DataGridViewEvents.CellValueChanged
        GridEventDef.EventHandler = AddressOf ValidateDownGrid
        GridEventDef.PerformActionInUpperLevel = False
        GridEventDef.ActionToPerform = ActionToPerformInUpperLevel.Nothing

        TableGridEventListObject.Add(GridEventDef)

    End Sub

    ''' <summary>
    ''' Validating down grid cell value
    ''' </summary>
    ''' <param name="DownGridData"></param>
    ''' <remarks></remarks>
    Private Sub ValidateDownGrid(DownGridData As GridProperties)

        ' Keeping the edited cell coordinates in the cell of the object from the base class so that we can know he current cell and get it's value
        Me.m_objDownGridProperties.EditedCellColumn = DownGridData.EditedCellColumn
        Me.m_objDownGridProperties.EditedCellRow = DownGridData.EditedCellRow

        ' Keeping the down grid display data
        If Not (DownGridData.Data Is Nothing) Then
            ' The grid's DataTable replaces the local one, so UpdateStructVer reads the edited Day
            ' values from it. A Nothing table keeps the previous one.
            Me.m_objDtForDownGrid = DownGridData.Data
        End If

    End Sub
#End Region

#Region "Copy Data"
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        CopyDataVer(data_direction)
    End Sub

    Private Sub CopyDataVer(ByVal data_direction As DataDirection)

        ' v is the conv_buf position shared by both loops. The seven Day bytes come before the ten
        ' Order bytes, and this order fixes the buffer layout.
        Dim v As Integer = 1
        Dim i As Integer

        For i = 0 To 6
            ElementConverterA(conv_buf, m_structNippleFlush.Day(i), data_direction, v)
        Next i

        For i = 0 To 9
            ElementConverterA(conv_buf, m_structNippleFlush.Order(i), data_direction, v)
        Next i

    End Sub
#End Region

#Region "Display DB table"


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        Dim ok As Boolean

        ok = DisplayDataGridVer(dg_display)
        Return ok

    End Function

    Private Function DisplayDataGridVer(ByRef dg_display As datagridDisplay) As Boolean
        Try
            Dim i As Integer

            ' All columns are centered and formatted as whole numbers. Every cell of row 0 is
            ' locked because that row shows the line numbers.
            For i = 0 To m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
                dg_display.ColumnFormat(i) = "{0:0}"
                dg_display.TheDataGrid.Rows(0).Cells(i).ReadOnly = True
            Next

            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
            ' DataGridView's indexer takes the column first, so this locks the label cell of row
            ' 1.
            dg_display.TheDataGrid(0, 1).ReadOnly = True

            For i = 0 To m_intTableTotalColumns - 1
                ' Order cells that still show "---" belong to columns with no water line and are
                ' locked. TheDataGrid(i, 1) is the row 1 cell of column i.
                If dg_display(1, i) = "---" Then dg_display.TheDataGrid(i, 1).ReadOnly = True
            Next

            Return True
        Catch ex As Exception
            ' Any failure while styling is reported as False instead of being thrown.
            Return False
        End Try
    End Function

    Private Sub UpdateDownGrid(Optional ByVal UpdateGrid As Boolean = True)
        ' This Sub assumes the System is US and does not adapt itself to Metric system.
        m_objDtForDownGrid.Reset()
        ' Reset drops all columns and rows, and the cell-definition list is replaced, so each call
        ' rebuilds the down grid from scratch.
        Me.m_objDownGridProperties.GridCellsDefinition = New List(Of GridCellDefinition)


        ' The first column holds the row label, and the seven day columns follow it.
        m_objDtForDownGrid.Columns.Add(Language("PP_Nipple_Set2"))

        ' Make The Columns
        For i = 0 To Me.m_listStrDownGridColumnsHeaders.Count - 1
            m_objDtForDownGrid.Columns.Add(Me.m_listStrDownGridColumnsHeaders(i))
        Next


        Dim objRow As DataRow = Me.m_objDtForDownGrid.NewRow

        objRow(0) = Language("PP_Nipple_Set3")
        ' The label cell (0, 0) is read-only and keeps the default MaskedTextBox type.
        SetDownGridCellsDefinition(Me.m_objDownGridProperties.GridCellsDefinition, 0, 0, , True)


        ' Column j shows Day(j - 1), so columns 1 to 7 map to Day 0 to 6 as editable text boxes.
        ' This needs the seven headers from InitializeTable; otherwise objRow(j) runs past the
        ' columns.
        For j = 1 To 7
            objRow(j) = Me.m_structNippleFlush.Day(j - 1)
            SetDownGridCellsDefinition(Me.m_objDownGridProperties.GridCellsDefinition, 0, j, GridCellType.TextBox, False)
        Next


        Me.m_objDtForDownGrid.Rows.Add(objRow)

        m_objDtForDownGrid.TableName = Language("PP_Flushing_Order1")

        ' In order to get the full grid properties in each edit event in the down grid
        Me.m_objDownGridProperties.ShowColumnsHeaders = True

        Try
            Me.m_objDownGridProperties.Data = Me.m_objDtForDownGrid
            If UpdateGrid Then
                ' Skipped when UpdateGrid is False, as on the first build. Any exception here is
                ' logged rather than thrown.
                Me.m_objUpdateLowerGridMethod.Invoke(Me.m_objDownGridProperties)
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("System Parameters - Water And Feed", "UpdateDownGrid", Me.m_intControllerID,
                                       0, ex.ToString, 0, False, "", False)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the down grid definition of the table
    ''' </summary>
    ''' <param name="Cells">The collection in which the settings will be added to</param>
    ''' <param name="CellRow">Cell row</param>
    ''' <param name="cellColumn">Cell column</param>
    ''' <param name="CellType">Cell type</param>
    ''' <param name="IsReadOnly">Determines if the cell is Read Only</param>
    ''' <remarks></remarks>
    Private Sub SetDownGridCellsDefinition(ByRef Cells As List(Of GridCellDefinition), ByVal CellRow As Integer,
                                      ByVal cellColumn As Integer, Optional ByVal CellType As GridCellType = GridCellType.MaskedTextBox,
                                      Optional ByVal IsReadOnly As Boolean = True)
        Dim objCell As New GridCellDefinition

        objCell.CellColumn = cellColumn
        objCell.CellRow = CellRow
        objCell.CellType = CellType
        objCell.IsReadOnly = IsReadOnly

        Cells.Add(objCell)
    End Sub
#End Region

#Region "Grid From Structure"

    Public Overrides Sub SetRowsAndColsNum()
        ' One label column plus ten columns, one for each Order entry.
        m_intTableTotalRows = 2
        m_intTableTotalColumns = 11
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        UpdateDataGridVer(dg_table)

        ' The rebuilt down grid is pushed to the lower grid only when the table already had rows,
        ' meaning it was built before.
        UpdateDownGrid(m_objDtForDownGrid.Rows.Count > 0)

    End Sub

    Public Overridable Sub UpdateDataGridVer(ByRef dg_table As datagridTable)

        Dim i As Integer
        ' Every cell starts as "---", so columns without a water line stay marked.
        ' DisplayDataGridVer later locks those Order cells.
        For j = 0 To m_intTableTotalColumns - 1
            dg_table(0, j) = "---"
            dg_table(1, j) = "---"
        Next

        dg_table(0, 0) = Language("PP_Nipple_Set0")
        dg_table(1, 0) = Language("PP_Nipple_Set1")

        For Each i In m_objDevicesGroupsManager.GroupDevicesNumbers("WaterLine", CARD_KIND.IO_WATER, True)
            dg_table(0, i) = i
            dg_table(1, i) = Me.m_structNippleFlush.Order(i - 1)
        Next
        UpdateHelpArray(dg_table)
    End Sub
#End Region

#Region "Grid To Structure"
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        UpdateStructVer(dg_table, dg_display)
    End Sub

    Private Sub UpdateStructVer(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        ' Reading the Order Array
        For i = 1 To m_intTableTotalColumns - 1
            ' Column i maps to Order(i - 1). Cells showing "---" are not numeric, so their bytes
            ' keep their previous values.
            If IsNumeric(dg_display.TheDataGrid(i, 1).Value) Then Me.m_structNippleFlush.Order(i - 1) = dg_display.TheDataGrid(i, 1).Value
        Next

        ' Reading the Days for flushing
        Dim bytDay As Byte
        ' Down-grid columns 1 to 7 hold Day 0 to 6, matching the layout built in UpdateDownGrid.
        For i = 1 To 7
            ' Cell text that is not a whole number from 0 to 255 is skipped, and its Day byte keeps its previous value.
            If Byte.TryParse(Convert.ToString(Me.m_objDtForDownGrid.Rows(0)(i)), bytDay) Then Me.m_structNippleFlush.Day(i - 1) = bytDay
        Next
    End Sub
#End Region

#Region "TableSpecificFunctions"

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ' Validation is skipped while the grid has no DataTable behind it.
        If dg_table.GetDataTable Is Nothing Then Exit Sub

        ValueValidationVer(row_num, col_num, dg_table)
    End Sub

    Private Sub ValueValidationVer(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min As Object = 0
        ' Accepted values range from 0 to 10.
        Dim max As Object = 10

        Dim v As Object = dg_table(row_num, col_num)

        ' A cleared cell gets its last accepted value back without a message.
        If v.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' if negative or not number
        If Not Utilities.CheckMinus(v) Or Not IsNumeric(v) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Example: 11 fails, so the 0 to 10 message shows and the fallback returns. 4 passes and
        ' becomes the new fallback.
        If Not Utilities.CheckMinMaxValue(v, min, max) Then
            Utilities.ShowMinMaxMsg(Language("PB_Message5"), min, max)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        help_array(row_num, col_num) = v
    End Sub

#End Region
End Class
