''' <summary>
''' The main window: connection type and farm, connect and scan, the houses found and the main
''' screen values of the chosen one, and the way to the settings, sensors database and log windows.
''' </summary>
Public Class frmMain

    ''' <summary>
    ''' The connection types that have farms (frmConnectToFarm lists farms of these).
    ''' </summary>
    Private ReadOnly m_arrConnectionTypes() As TransportersType = {TransportersType.IPType, TransportersType.ChipType, TransportersType.ModemType}

    Public Sub New()
        InitializeComponent()
        g_frmMainForm = Me
        ' The table grid's events the tables register for (RaiseGridEvent), each with its cell.
        AddHandler dgvTable.CellClick, Sub(s, e) RaiseGridEvent(DataGridViewEvents.CellClick, e.RowIndex, e.ColumnIndex)
        AddHandler dgvTable.CellEnter, Sub(s, e) RaiseGridEvent(DataGridViewEvents.CellEnter, e.RowIndex, e.ColumnIndex)
        AddHandler dgvTable.CellContentClick, Sub(s, e) RaiseGridEvent(DataGridViewEvents.CellContentClick, e.RowIndex, e.ColumnIndex)
        AddHandler dgvTable.CellValueChanged, Sub(s, e) RaiseGridEvent(DataGridViewEvents.CellValueChanged, e.RowIndex, e.ColumnIndex)
        AddHandler dgvTable.CellMouseClick, Sub(s, e) RaiseGridEvent(DataGridViewEvents.CellMouseClick, e.RowIndex, e.ColumnIndex)
        AddHandler dgvTable.CellValidating, Sub(s, e) RaiseGridEvent(DataGridViewEvents.CellValidating, e.RowIndex, e.ColumnIndex)
        AddHandler dgvTable.SelectionChanged, Sub() RaiseGridEvent(DataGridViewEvents.SelectionChanged, dgvTable.CurrentCellAddress.Y, dgvTable.CurrentCellAddress.X)
        AddHandler dgvTable.CurrentCellDirtyStateChanged, Sub() RaiseGridEvent(DataGridViewEvents.CurrentCellDirtyStateChanged, dgvTable.CurrentCellAddress.Y, dgvTable.CurrentCellAddress.X)
        ' The lower grid's, with its own data and cell.
        AddHandler dgvDownGrid.SelectionChanged, Sub() RaiseGridEvent(DataGridViewEvents.DownGridSelectionChanged, dgvDownGrid.CurrentCellAddress.Y, dgvDownGrid.CurrentCellAddress.X, m_objDownGrid)
        AddHandler dgvDownGrid.CellValueChanged, Sub(s, e) RaiseGridEvent(DataGridViewEvents.DownGridTextChanged, e.RowIndex, e.ColumnIndex, m_objDownGrid)
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If config_set Is Nothing Then InitGlobals()
        Me.Text = My.Application.Info.ProductName
        ' The relay test's relay pictures: off (image 0) and on (image 1), from the skin.
        ImgListRelay.Images.Add(New Icon(modConsts.SkinFolder & "\CommonIcons\Relay Off.ico"))
        ImgListRelay.Images.Add(New Icon(modConsts.SkinFolder & "\CommonIcons\Relay On.ico"))
        lblConnectionType.Text = Language("ConnectTo")
        For Each enumType As TransportersType In m_arrConnectionTypes
            cmbConnectionType.Items.Add(enumType.ToString)
        Next
        cmbConnectionType.SelectedIndex = Math.Max(0, Array.IndexOf(m_arrConnectionTypes, config_set.comm_set.conn_type))
        AddHandler modScan.HouseFound, AddressOf HouseFound
    End Sub

    Private Sub frmMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        tmrMainScreen.Stop()
        RemoveHandler modScan.HouseFound, AddressOf HouseFound
        modScan.Disconnect()
        config_set.Save()
        Utilities.LogApplicationExit("Main window")
    End Sub

    Private Sub cmbConnectionType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbConnectionType.SelectedIndexChanged
        config_set.comm_set.conn_type = m_arrConnectionTypes(cmbConnectionType.SelectedIndex)
        mySite.CurrentConnectionType = config_set.comm_set.conn_type
        ShowFarm()
    End Sub

    Private Sub ShowFarm()
        lblFarm.Text = Language("Farm") & ": " & config_set.global_set(config_set.comm_set.conn_type)
    End Sub

    ''' <summary>
    ''' Chooses the farm of the current connection type; OK stores it in the settings.
    ''' </summary>
    Public Function SelectFarm() As Boolean
        Using frmFarm As New frmConnectToFarm
            ' The dialog hides itself while frmAddListLocal is open; Mono leaves a modal dialog
            ' that was hidden under another one disabled when it shows again.
            AddHandler frmFarm.VisibleChanged, Sub() If frmFarm.Visible Then frmFarm.Enabled = True
            If frmFarm.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Return False
        End Using
        config_set.Save()
        ShowFarm()
        Return True
    End Function

    Private Sub btnSelectFarm_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSelectFarm.Click
        SelectFarm()
    End Sub

    Private Sub btnConnect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        If config_set.global_set(config_set.comm_set.conn_type) = "" AndAlso Not SelectFarm() Then Exit Sub
        tmrMainScreen.Stop()
        lstHouses.Items.Clear()
        dgvMainScreen.Rows.Clear()
        frmConnecting.DefInstance.show_abort()
        AddHandler frmConnecting.DefInstance.AbortConnection_Event, AddressOf AbortConnection
        Application.DoEvents()
        Try
            If Not modScan.ConnectToFarm() Then
                DisplayUserMessage(Language("COMMON_Connection_Failed"), 0, True, True, True)
                Exit Sub
            End If
            Dim intFound As Integer = modScan.ScanHouses(1, config_set.comm_set.LastControllerToScan)
            DisplayUserMessage(Language("COMMON_Houses_Found") & " " & intFound, 0, True, True, True)
        Finally
            RemoveHandler frmConnecting.DefInstance.AbortConnection_Event, AddressOf AbortConnection
            frmConnecting.DefInstance.Close()
        End Try
        If mySite.current_node IsNot Nothing Then
            lstHouses.SelectedIndex = 0
            tmrMainScreen.Start()
        End If
    End Sub

    Private Sub AbortConnection()
        modScan.AbortScan = True
    End Sub

    Private Sub HouseFound(ByVal Controller As cController)
        lstHouses.Items.Add(Language("COMMON_house") & " " & Controller.ControlNumber)
        Application.DoEvents()
    End Sub

    Private Sub lstHouses_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstHouses.SelectedIndexChanged
        If lstHouses.SelectedIndex < 0 Then Exit Sub
        Dim objNode As LinkedListNode(Of cController) = mySite.Controllers.First
        For i As Integer = 1 To lstHouses.SelectedIndex
            objNode = objNode.Next
        Next
        mySite.current_node = objNode
        ' The settings tables form lists the tables of the house; a family without any has none.
        Dim tables() As SolnoLio.cTable = Nothing
        objNode.Value.DownloadControllerSettings_CreateTablesList(tables)
        btnLoadSettings.Enabled = tables IsNot Nothing AndAlso tables.Length > 0
        ShowHouseJobs(objNode.Value, tables)
        ShowControllerMenu(objNode.Value)
        ShowHotKeys(objNode.Value)
        PollMainScreen()
    End Sub

    ''' <summary>
    ''' The menu the house's controller built: one menu per main menu item, one entry per table. The
    ''' English captions are the keys the controller opens its tables by.
    ''' </summary>
    Private Sub ShowControllerMenu(ByVal Controller As cController)
        mnuController.Items.Clear()
        ClearTableGrid()
        ShowDownGrid(False)
        lblTable.Text = ""
        btnSet.Enabled = False
        btnGraph.Enabled = False
        Dim objMenus As SolnoLio.clsControllerMenu = Controller.ControllerMenus
        If objMenus Is Nothing Then Exit Sub
        Dim intLanguage As Integer = config_set.global_set.languageIndex
        Dim listMainKeys As List(Of String) = objMenus.MenuItemsList("Main Menu", Lang.ENGLISH)
        Dim listMainNames As List(Of String) = objMenus.MenuItemsList("Main Menu", intLanguage)
        For i As Integer = 0 To listMainKeys.Count - 1
            Dim strMenu As String = listMainKeys(i)
            Dim objMenuItem As New ToolStripMenuItem(listMainNames(i))
            Dim listKeys As List(Of String) = objMenus.MenuItemsList(strMenu, Lang.ENGLISH)
            Dim listNames As List(Of String) = objMenus.MenuItemsList(strMenu, intLanguage)
            For j As Integer = 0 To listKeys.Count - 1
                Dim strKey As String = listKeys(j), strName As String = listNames(j)
                objMenuItem.DropDownItems.Add(strName, Nothing, Sub() OpenTable(strMenu, strKey, strName))
            Next
            mnuController.Items.Add(objMenuItem)
        Next
    End Sub

    ''' <summary>
    ''' The current house's controller makes, reads and prepares the table of a menu entry; the
    ''' window then shows it.
    ''' </summary>
    Public Sub OpenTable(ByVal MenuName As String, ByVal TableKey As String, ByVal TableName As String)
        If mySite.current_node Is Nothing Then Exit Sub
        ' A cell still in edit (a menu item takes no focus) is checked by its own table before the next one comes.
        dgvTable.EndEdit()
        Dim listGridEvents As New List(Of TableGridEventsHandlerDefinition)
        mySite.current_node.Value.SetReferenceToRequestedControllerTable(MenuName, TableKey, TableName, listGridEvents)
        ShowTable(TableName)
        ' The grid's events go to the table once it is on show (see RaiseGridEvent), the cell chosen as it
        ' showed first (a devices table's relay status in its lower grid).
        m_listGridEvents = listGridEvents
        RaiseGridEvent(DataGridViewEvents.SelectionChanged, dgvTable.CurrentCellAddress.Y, dgvTable.CurrentCellAddress.X)
        mySite.current_node.Value.KeepTableForOffline(TableObj)
    End Sub

    ''' <summary>
    ''' The hot keys panel of a Platinum house: one entry per hot key (MachineStatus.Controller_Hot_Key),
    ''' each opening its table as a menu entry does; a hot key the house can't show gives its message.
    ''' </summary>
    Private Sub ShowHotKeys(ByVal Controller As cController)
        HotKeysPanel.Controls.Clear()
        If Not TypeOf Controller Is BasePlatinumController Then Exit Sub
        For Each enumHotKey As MachineStatus.Controller_Hot_Key In [Enum].GetValues(GetType(MachineStatus.Controller_Hot_Key))
            If enumHotKey = MachineStatus.Controller_Hot_Key.None Then Continue For
            Dim enumKey As MachineStatus.Controller_Hot_Key = enumHotKey
            Dim strName As String = Language("COMMON_HotKey" & CInt(enumKey))
            Dim btnHotKey As New Button With {.Name = "HotKey" & CInt(enumKey), .Text = strName, .AutoSize = True}
            AddHandler btnHotKey.Click, Sub() OpenHotKey(enumKey, strName)
            HotKeysPanel.Controls.Add(btnHotKey)
        Next
    End Sub

    Public Sub OpenHotKey(ByVal HotKey As MachineStatus.Controller_Hot_Key, ByVal HotKeyName As String)
        If mySite.current_node Is Nothing Then Exit Sub
        ' A hot key that gave its message instead of a table leaves none on show, as a menu item's message does;
        ' a hot key table the controller didn't give is logged and none is on show.
        If Not CType(mySite.current_node.Value, BasePlatinumController).SetReferenceToRequestedHotKey(HotKey) Then TableObj = Nothing
        Try
            ShowTable(HotKeyName)
        Catch ex As Exception
            Utilities.WriteErrorToFile("frmMain", "OpenHotKey", CByte(mySite.current_node.Value.ControlNumber), , ex.ToString)
            TableObj = Nothing
            ShowTable("")
        End Try
    End Sub

    Private m_objTableGrid As datagridTable
    Private m_objTableDisplay As datagridDisplay
    ''' <summary>
    ''' The grid events the table on show registered for (its RegisterForGridEvents); a table shown
    ''' after it, or another house, drops them.
    ''' </summary>
    Private m_listGridEvents As New List(Of TableGridEventsHandlerDefinition)
    ''' <summary>
    ''' The lower grid on show, as its table described it (DownGridProperties).
    ''' </summary>
    Private m_objDownGrid As GridProperties

    ''' <summary>
    ''' Empties the table grid and its grid events. The grid scrolls back to its first cell
    ''' before its columns go: Mono's grid keeps the first column it shows when they go, and would paint the
    ''' columns before it in an empty grid; the next table opens at its first cell.
    ''' </summary>
    Private Sub ClearTableGrid()
        m_listGridEvents = New List(Of TableGridEventsHandlerDefinition)
        If dgvTable.RowCount > 0 AndAlso dgvTable.ColumnCount > 0 Then dgvTable.CurrentCell = dgvTable(0, 0)
        dgvTable.DataSource = Nothing
    End Sub

    ''' <summary>
    ''' Shows TableObj in the table grid, as the table lays itself out.
    ''' </summary>
    Private Sub ShowTable(ByVal TableName As String)
        ClearTableGrid()
        ' Columns a table added to the grid itself (the levels' fan columns) go with it.
        dgvTable.Columns.Clear()
        ShowDownGrid(False)
        btnSet.Enabled = TableObj IsNot Nothing AndAlso Not TypeOf TableObj Is SolnoLio.cHistoryTable
        btnGraph.Enabled = TableObj IsNot Nothing AndAlso TableObj.EnableDisableGraph
        lblTable.Text = If(TableObj Is Nothing, "", TableName)
        If TableObj Is Nothing Then Exit Sub
        ' The lower grid the table fills again (a relay's status, feed set points) is read anew from the table.
        TableObj.UpdateLowerGridMethod = New Action(Of GridProperties)(Sub(objGrid) ShowDownGrid(True))
        Dim dtTable As New DataTable
        m_objTableGrid = New datagridTable
        m_objTableGrid.Initialize(dtTable)
        TableObj.SetRowsAndColsNum()
        ' A history table with a table of records brings its own columns and records
        ' (ConvertDataFromStructureToDataTable); one without (Mortality) fills the grid's cells, and the
        ' Platinum history setup holds no records: both are laid out as other tables are.
        If Not TypeOf TableObj Is SolnoLio.cHistoryTable OrElse CType(TableObj, SolnoLio.cHistoryTable).TableDB Is Nothing OrElse (TypeOf TableObj Is PlatinumPro.cPlatinumProHistoryTable AndAlso Not TableObj.IsHistoryTable) Then TableObj.AddRowsAndColumnsToDatatable(m_objTableGrid)
        TableObj.ConvertDataFromStructureToDataTable(m_objTableGrid)
        dgvTable.DataSource = dtTable
        dgvTable.ColumnHeadersVisible = TableObj.ShowColumnsHeader
        m_objTableDisplay = New datagridDisplay
        Dim objFormat As New datagridFormat
        objFormat.Initialize(dtTable)
        m_objTableDisplay.Initialize(dgvTable, lblTable, objFormat, lblTable.Font)
        ' A table shown read-only (a curve, a history) leaves the grid so; the next one decides anew.
        dgvTable.ReadOnly = False
        ' So does a table that hid the grid while it laid it out and failed (Stir Fan Levels).
        dgvTable.Visible = True
        TableObj.PrepareGridForDisplay(m_objTableDisplay)
        ' A table that shows fewer columns than it holds (lookup keys, row numbers) keeps the rest hidden.
        For Each objColumn As DataGridViewColumn In dgvTable.Columns
            objColumn.Visible = TableObj.ColumnsToDisplay <= 0 OrElse objColumn.Index < TableObj.ColumnsToDisplay
        Next
        ShowDownGrid(True)
    End Sub

    ''' <summary>
    ''' Shows the lower grid of the table on show while the table has one (ShowDownGrid), as its
    ''' DownGridProperties describe it, under a table grid that makes room for it; Show False, or a table
    ''' without one, hides it. One alignment given serves the columns after it too.
    ''' </summary>
    Private Sub ShowDownGrid(ByVal Show As Boolean)
        If Show AndAlso TableObj IsNot Nothing AndAlso TableObj.ShowDownGrid Then m_objDownGrid = TableObj.DownGridProperties Else m_objDownGrid = Nothing
        ' A table that gives no lower grid's data (the Feed bin hot key) shows none.
        Dim boolShow As Boolean = m_objDownGrid.Data IsNot Nothing
        dgvTable.Height = If(boolShow, lblDownGrid.Top, dgvDownGrid.Bottom) - dgvTable.Top
        lblDownGrid.Visible = boolShow AndAlso m_objDownGrid.ShowCaption
        dgvDownGrid.Visible = boolShow
        If Not boolShow Then dgvDownGrid.DataSource = Nothing : Exit Sub
        dgvDownGrid.DataSource = m_objDownGrid.Data
        ' A lower grid whose cells the table doesn't define (a status line, totals) has none to edit.
        dgvDownGrid.ReadOnly = m_objDownGrid.IsReadOnly OrElse m_objDownGrid.GridCellsDefinition Is Nothing
        dgvDownGrid.ColumnHeadersVisible = m_objDownGrid.ShowColumnsHeaders
        lblDownGrid.Text = If(m_objDownGrid.ShowCaption, m_objDownGrid.Data.TableName, "")
        For Each objColumn As DataGridViewColumn In dgvDownGrid.Columns
            If m_objDownGrid.ColumnsAlignment IsNot Nothing Then objColumn.DefaultCellStyle.Alignment = m_objDownGrid.ColumnsAlignment(Math.Min(objColumn.Index, m_objDownGrid.ColumnsAlignment.Count - 1))
        Next
        If m_objDownGrid.GridCellsDefinition Is Nothing Then Exit Sub
        Dim objDisplay As New datagridDisplay
        objDisplay.Initialize(dgvDownGrid)
        For Each objCell As GridCellDefinition In m_objDownGrid.GridCellsDefinition
            If objCell.CellType = GridCellType.ComboBox Then objDisplay.CellPresentation(objCell.CellRow, objCell.CellColumn) = New DataGridViewComboBoxCell
            If objCell.CellType = GridCellType.CheckBox Then objDisplay.CellPresentation(objCell.CellRow, objCell.CellColumn) = New DataGridViewCheckBoxCell
            dgvDownGrid(objCell.CellColumn, objCell.CellRow).ReadOnly = objCell.IsReadOnly OrElse m_objDownGrid.IsReadOnly
        Next
    End Sub

    ''' <summary>
    ''' An edited cell is checked by the table on show when its edit ends: the table puts back its last
    ''' good value (help_array) or keeps the number within its limits, in the grid's data.
    ''' </summary>
    Private Sub dgvTable_CellEndEdit(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvTable.CellEndEdit
        If TableObj Is Nothing Then Exit Sub
        TableObj.ValueValidation(e.RowIndex, e.ColumnIndex, m_objTableGrid)
        ' A message the check gave (its limits) let the grid paint the typed value, which the check put back.
        dgvTable.InvalidateCell(e.ColumnIndex, e.RowIndex)
        RaiseGridEvent(DataGridViewEvents.CellEndEdit, e.RowIndex, e.ColumnIndex)
    End Sub

    ''' <summary>
    ''' Calls the handler of each definition the table on show registered for GridEvent with the grid's
    ''' data (the table grid's, or Grid, the lower grid's) and the cell. One that asks the window to act
    ''' (PerformActionInUpperLevel) with ActionData (a fan's new mode picture, its level's capacity) has
    ''' each ActionData item put into the cell of ActionRows/ActionColumns; of a picture cell, its picture
    ''' (Mono's grid inserts a cell set in a row's place rather than replace the one there). UpdateLowerGrid
    ''' shows the table's lower grid anew; the other actions the tables ask are no one's here (Validation
    ''' is the end of an edit's check, dgvTable_CellEndEdit).
    ''' </summary>
    Private Sub RaiseGridEvent(ByVal GridEvent As DataGridViewEvents, ByVal Row As Integer, ByVal Column As Integer, Optional ByVal Grid As GridProperties = Nothing)
        If Row < 0 OrElse Column < 0 Then Exit Sub
        If Grid.Data Is Nothing Then Grid.Data = m_objTableGrid.GetDataTable
        Grid.EditedCellRow = Row
        Grid.EditedCellColumn = Column
        For Each objEvent As TableGridEventsHandlerDefinition In m_listGridEvents.Where(Function(d) d.GridEvent = GridEvent).ToList
            Dim boolPutData As Boolean = objEvent.PerformActionInUpperLevel AndAlso objEvent.ActionData IsNot Nothing
            ' The lists hand back what this event's handler gives (they hold placeholders before).
            If boolPutData Then objEvent.ActionRows.Clear() : objEvent.ActionColumns.Clear() : objEvent.ActionData.Clear()
            If objEvent.EventHandler IsNot Nothing Then objEvent.EventHandler(Grid)
            If objEvent.ActionToPerform = ActionToPerformInUpperLevel.UpdateLowerGrid Then ShowDownGrid(True)
            If Not boolPutData Then Continue For
            For i As Integer = 0 To objEvent.ActionData.Count - 1
                Dim objData As Object = objEvent.ActionData(i)
                dgvTable(objEvent.ActionColumns(i), objEvent.ActionRows(i)).Value = If(TypeOf objData Is DataGridViewCell, CType(objData, DataGridViewCell).Value, objData)
            Next
        Next
    End Sub

    Private Sub tmrMainScreen_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrMainScreen.Tick
        PollMainScreen()
    End Sub

    ''' <summary>
    ''' Reads the current house's main screen; the controller shows it through ShowMainScreen.
    ''' </summary>
    Public Sub PollMainScreen()
        If mySite.current_node Is Nothing Then Exit Sub
        Dim enumState As MainScreenTableReadProcessStates = mySite.current_node.Value.ReadAndDisplayMainScreenData()
        If enumState = MainScreenTableReadProcessStates.ReadTableFailed OrElse enumState = MainScreenTableReadProcessStates.DisplayCommunicationError Then
            DisplayUserMessage(Language("COMMON_Communication_Error"), 0, True, True, True)
        End If
    End Sub

    ''' <summary>
    ''' Shows a house's main screen values (those its parameters manager displays).
    ''' </summary>
    Public Sub ShowMainScreen(ByVal Controller As cController)
        If mySite.current_node Is Nothing OrElse mySite.current_node.Value IsNot Controller Then Exit Sub
        Dim objParameters As clsMainScreenParametersManager = Controller.MainScreenParametersManager
        If dgvMainScreen.Columns.Count = 0 Then
            dgvMainScreen.Columns.Add("Name", "")
            dgvMainScreen.Columns.Add("Value", "")
        End If
        dgvMainScreen.Rows.Clear()
        For i As Integer = 0 To objParameters.NumberOfItems - 1
            If objParameters.GetItemDisplayStatusByIndex(i) Then
                dgvMainScreen.Rows.Add(objParameters.GetItemNameByIndex(i), objParameters.GetItemValueByIndex(i))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sends the values of the table on show to the current house.
    ''' </summary>
    Private Sub btnSet_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSet.Click
        If SetTableObj Is Nothing OrElse mySite.current_node Is Nothing Then Exit Sub
        dgvTable.EndEdit()
        dgvDownGrid.EndEdit()
        ' A table that refuses its edits (or finds none) sets AbortTransmit, and nothing is sent;
        ' so it is when its copy stops partway and throws.
        Dim blnAbortTransmit As Boolean
        Try
            SetTableObj.UpdateStruct(m_objTableGrid, m_objTableDisplay, blnAbortTransmit)
        Catch ex As Exception
            Utilities.WriteErrorToFile("frmMain", "btnSet_Click", CByte(mySite.current_node.Value.ControlNumber), , ex.ToString)
            Exit Sub
        End Try
        If blnAbortTransmit Then Exit Sub
        SetTableObj.CopyData(DataDirection.ViewToTransmit)
        ' A table whose copy cleared its lower grid for its next UpdateDownGrid (Feed Inventory's set
        ' points) has that refresh, as when it showed.
        If TableObj.GetType.GetMethod("UpdateDownGrid") IsNot Nothing Then TableObj.UpdateDownGrid()
        ' Offline there is no controller to send to.
        If mySite.current_node.Value.IsOffline Then
            DisplayUserMessage(Language("COMMON_Offline_Not_Sent"), 0, True, True, True)
            Exit Sub
        End If
        If Not SetTableObj.TransmitData(CByte(mySite.current_node.Value.ControlNumber), 0) Then
            DisplayUserMessage(Language("COMMON_Communication_Error"), 0, True, True, True)
            Exit Sub
        End If
        ' The controller keeps what the sent table changes (the RSC2 curves come from its system
        ' parameters only).
        Try
            mySite.current_node.Value.UpdateVariables()
        Catch ex As Exception
            Utilities.WriteErrorToFile("frmMain", "btnSet_Click", CByte(mySite.current_node.Value.ControlNumber), , ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The table on show draws its values in a chart window titled after the table and the house.
    ''' </summary>
    Private Sub btnGraph_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGraph.Click
        If TableObj Is Nothing OrElse mySite.current_node Is Nothing Then Exit Sub
        TableObj.LoadChart(m_objTableGrid, mySite.current_node.Value.HistoryFolder, lblTable.Text & " - " & Language("COMMON_house") & ":" & mySite.current_node.Value.ControlNumber)
    End Sub

    ''' <summary>
    ''' The calendar a table lays over its date cell (it finds MonthCalendar1 by name): the date
    ''' chosen goes into that cell, in the table's date format.
    ''' </summary>
    Private Sub MonthCalendar1_DateSelected(ByVal sender As Object, ByVal e As DateRangeEventArgs) Handles MonthCalendar1.DateSelected
        MonthCalendar1.Visible = False
        dgvTable.CurrentCell.Value = String.Format(TableObj.DateFormat, e.Start)
    End Sub

    Private Sub btnLoadSettings_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLoadSettings.Click
        ' The form shows the house's choice of tables, which must be there first.
        HouseSaveLoadSet(mySite.current_node.Value)
        Using frmTables As New frmLoadSettingTables
            frmTables.ShowDialog(Me)
        End Using
    End Sub

    Private Sub btnLogger_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogger.Click
        Utilities.ShowLoggerWindow()
    End Sub

    Public Sub ShowCommunicationInfoForm(ByVal Direction As DataDirection)
        If Direction = DataDirection.DATA_TO_CONTROLLER Then
            DisplayUserMessage(Language("COMMON_MSG_SendControllerData"), 0, True, True, True)
        Else
            DisplayUserMessage(Language("COMMON_MSG_ReceiveControllerData"), 0, True, True, True)
        End If
    End Sub

    ''' <summary>
    ''' Shows a message in the window's message line and writes it to the log.
    ''' </summary>
    Public Sub DisplayUserMessage(ByVal Message As String, ByVal ControllerNumber As Integer, ByVal ShowMessage As Boolean, ByVal WriteToLog As Boolean, ByVal Refresh As Boolean)
        If ShowMessage Then lblMessage.Text = Message
        If WriteToLog Then WriteLoggerFile("frmMain", "DisplayUserMessage", CByte(ControllerNumber), , Message)
        If Refresh Then lblMessage.Refresh()
    End Sub

End Class
