' Runs the jobs for the house on show (mySite.current_node) from the main window. ShowHouseJobs
' enables the buttons. Saving and loading a settings file both go first through HouseSaveLoadSet,
' which brings the connection type's save/load settings up to date for the house. They then go
' through SettingFileDialog, which remembers the chosen folder per house. Collecting builds a
' HouseCollectSet of every collectable history table and hands it to one shared
' clsCollectExcelFilesManager. That manager's completion arrives in CollectComplete, possibly from
' another thread. The offline button tears down the live connection and opens the last saved house
' from its buffers instead.
Partial Class frmMain

    Private m_objCollectManager As clsCollectExcelFilesManager

    ''' <summary>
    ''' The jobs of a house on show: collect its history, save its settings file or load one into it.
    ''' </summary>
    Private Sub ShowHouseJobs(ByVal Controller As cController, ByVal SettingsTables() As SolnoLio.cTable)
        ' A null or empty table list disables both settings buttons; an offline house disables all
        ' three.
        Dim boolSettings As Boolean = SettingsTables IsNot Nothing AndAlso SettingsTables.Length > 0
        btnSaveSettingFile.Enabled = boolSettings AndAlso Not Controller.IsOffline
        btnLoadSettingFile.Enabled = boolSettings AndAlso Not Controller.IsOffline
        ' Collecting also needs at least one history table to collect.
        btnCollect.Enabled = Not Controller.IsOffline AndAlso Controller.GetCollectHistoryTablesList().Count > 0
    End Sub

    Private ReadOnly Property CurrentFarm() As String
        Get
            ' conn_type indexes the farm remembered per connection type; "" when none was chosen.
            Return config_set.global_set.Item(config_set.comm_set.conn_type)
        End Get
    End Property

    ''' <summary>
    ''' The farm's save/load settings with the house in them, one choice per settings table (a table
    ''' new to the house is chosen).
    ''' </summary>
    Friend Function HouseSaveLoadSet(ByVal Controller As cController) As SitesSaveAndLoad_Settings
        Dim objSet As SitesSaveAndLoad_Settings = config_set.save_load_set.Item(config_set.comm_set.conn_type)
        objSet.AddHouseToSite(CurrentFarm, Controller.ControllerInfo)
        Dim tables() As SolnoLio.cTable = Nothing
        Controller.DownloadControllerSettings_CreateTablesList(tables)
        Dim listSelected As List(Of Boolean) = objSet.GetHouseSelectedTables(CurrentFarm, Controller.ControllerInfo)
        ' New tables are selected by default: saved choice [True, False] with four tables becomes
        ' [1, 0, 1, 1]. A saved list as long as the table list or longer is left unchanged.
        If listSelected.Count < tables.Length Then
            Dim listChoice As List(Of Integer) = listSelected.Select(Function(value) If(value, 1, 0)).ToList
            listChoice.AddRange(Enumerable.Repeat(1, tables.Length - listSelected.Count))
            objSet.AddSelectedTablesToHouse(CurrentFarm, Controller.ControllerInfo, listChoice)
        End If
        Return objSet
    End Function

    Private Function SettingFileDialog(ByVal Dialog As FileDialog, ByVal Controller As cController, ByVal SaveLoadSet As SitesSaveAndLoad_Settings) As String
        Dim strFolder As String = SaveLoadSet.GetHouseTargetFolderForSettingFile(CurrentFarm, Controller.ControllerInfo)
        ' A house with no remembered folder starts in the settings folder.
        If String.IsNullOrEmpty(strFolder) Then strFolder = modConsts.SettingFolder
        Dialog.Filter = "XML (*.xml)|*.xml"
        Dialog.InitialDirectory = strFolder
        ' Suggested name is farm, the translated word for house and the house number, e.g.
        ' Farm_House3.xml.
        Dialog.FileName = CurrentFarm & "_" & Language("COMMON_house") & Controller.ControlNumber & ".xml"
        ' A cancelled dialog returns "", which both callers treat as "do nothing"; the remembered
        ' folder is then left unchanged.
        If Dialog.ShowDialog(Me) <> Windows.Forms.DialogResult.OK Then Return ""
        ' The folder is remembered as soon as the dialog is accepted, before the file is saved or
        ' loaded.
        SaveLoadSet.SetHouseTargetFolderForSettingFile(CurrentFarm, Controller.ControllerInfo, IO.Path.GetDirectoryName(Dialog.FileName))
        Return Dialog.FileName
    End Function

    Private Sub btnSaveSettingFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveSettingFile.Click
        If mySite.current_node Is Nothing Then Exit Sub
        Dim objController As cController = mySite.current_node.Value
        Dim objSet As SitesSaveAndLoad_Settings = HouseSaveLoadSet(objController)
        Dim strFile As String
        Using dlgSave As New SaveFileDialog
            strFile = SettingFileDialog(dlgSave, objController, objSet)
        End Using
        If strFile = "" Then Exit Sub
        ' The file name and the result are shown together.
        Dim boolDone As Boolean = objSet.SaveHouseSettingFile(CurrentFarm, objController, strFile)
        DisplayUserMessage(Language(If(boolDone, "COMMON_Setting_File_Saved", "COMMON_Setting_File_Failed")) & " " & strFile, objController.ControlNumber, True, True, True)
    End Sub

    ''' <summary>
    ''' Sends the chosen tables of a settings file (the first house it holds) to the house on show.
    ''' </summary>
    Private Sub btnLoadSettingFile_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLoadSettingFile.Click
        If mySite.current_node Is Nothing Then Exit Sub
        Dim objController As cController = mySite.current_node.Value
        Dim objSet As SitesSaveAndLoad_Settings = HouseSaveLoadSet(objController)
        Dim strFile As String
        Using dlgOpen As New OpenFileDialog
            strFile = SettingFileDialog(dlgOpen, objController, objSet)
        End Using
        If strFile = "" Then Exit Sub
        Dim boolDone As Boolean = False
        Try
            ' The first Controller element carrying a House attribute supplies the house number
            ' stored in the file. Without one, boolDone stays False and the failure message is
            ' shown.
            Dim objHouse As XElement = XDocument.Load(strFile).Descendants("Controller").FirstOrDefault(Function(el) el.Attribute("House") IsNot Nothing)
            ' A non-numeric House value makes CInt throw; it is logged below and reported as a
            ' failure.
            If objHouse IsNot Nothing Then boolDone = objSet.LoadHouseSettingFile(CurrentFarm, objController, strFile, CInt(objHouse.Attribute("House").Value))
        Catch ex As Exception
            Utilities.WriteErrorToFile("frmMain", "btnLoadSettingFile_Click", CByte(objController.ControlNumber), , ex.ToString)
        End Try
        DisplayUserMessage(Language(If(boolDone, "COMMON_Setting_File_Loaded", "COMMON_Setting_File_Failed")) & " " & strFile, objController.ControlNumber, True, True, True)
    End Sub

    ''' <summary>
    ''' Collects the house's history tables into its Excel file, beside its history database; the
    ''' manager tells the end through SavingEXCELComplete.
    ''' </summary>
    Private Sub btnCollect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCollect.Click
        If mySite.current_node Is Nothing Then Exit Sub
        Dim objController As cController = mySite.current_node.Value
        Dim objSet As New HouseCollectSet
        objSet.initialize()
        objSet.HouseData = objController.ControllerInfo
        objSet.HouseSelectedForCollect = True
        For Each objTable As Object In objController.GetCollectHistoryTablesList()
            objSet.SelectedTables.Add(New CollectTablesDefinition With {.TableName = CStr(objTable.TableName), .SelectedForCollect = True})
        Next
        Dim strFolder As String = IO.Path.Combine(objController.HistoryFolder, "EXCEL_Files")
        IO.Directory.CreateDirectory(strFolder)
        ' Created once, with the number of the first house collected, and reused for every later
        ' collect; the handler is attached only here, so CollectComplete is never subscribed
        ' twice.
        If m_objCollectManager Is Nothing Then
            m_objCollectManager = New clsCollectExcelFilesManager(objController.ControlNumber)
            AddHandler m_objCollectManager.SavingEXCELComplete, AddressOf CollectComplete
        End If
        DisplayUserMessage(Language("COMMON_Collect_Started"), objController.ControlNumber, True, True, True)
        Try
            ' Exceptions raised synchronously by CollectHouse are logged and passed as the status,
            ' so the user sees the same failure message as for a failed collect.
            m_objCollectManager.CollectHouse(objController, objSet, IO.Path.Combine(strFolder, "House" & objController.ControlNumber & ".xlsx"))
        Catch ex As Exception
            Utilities.WriteErrorToFile("frmMain", "btnCollect_Click", CByte(objController.ControlNumber), , ex.ToString)
            CollectComplete(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Raised on the collect task: the message is shown on the window's thread.
    ''' </summary>
    Private Sub CollectComplete(ByVal ComplitionStatus As String)
        If InvokeRequired Then
            ' BeginInvoke posts the call to the window's thread and returns at once; the
            ' re-entered call then takes the branch below.
            BeginInvoke(New Action(Of String)(AddressOf CollectComplete), ComplitionStatus)
            Exit Sub
        End If
        ' Only the exact text "OK" counts as success. Any other status is shown by its first
        ' non-empty line, e.g. "Disk full\r\nat ..." shows "Disk full".
        If ComplitionStatus = "OK" Then
            DisplayUserMessage(Language("COMMON_Collect_Saved"), 0, True, True, True)
        Else
            DisplayUserMessage(Language("COMMON_Collect_Failed") & " " & ComplitionStatus.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)(0), 0, True, True, True)
        End If
    End Sub

    ''' <summary>
    ''' Opens the house saved last for offline use (its template of saved table buffers) under its own
    ''' number: its controller reads every table from those buffers, with no farm connected.
    ''' </summary>
    Private Sub btnOffline_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOffline.Click
        ' The timer and live connection are stopped first so no scan or refresh touches the lists
        ' while the offline house replaces them.
        tmrMainScreen.Stop()
        lstHouses.Items.Clear()
        dgvMainScreen.Rows.Clear()
        modScan.Disconnect()
        IO.Directory.CreateDirectory(modConsts.OfflineFolder)
        Dim objOffline As New clsOfflineManager
        Dim objDevice As New DeviceProtocolPreferences
        Dim intHouse As Integer
        Try
            ' Fills objDevice with the saved house's device type and protocol. Failure means no
            ' saved house: the method leaves with the lists cleared and the timer stopped.
            objOffline.OfflinePing(1, objDevice)
            intHouse = objOffline.HouseNumber
        Catch ex As Exception
            DisplayUserMessage(Language("COMMON_Offline_No_House"), 0, True, True, True)
            Exit Sub
        End Try
        objOffline.SetWorkingTemplate()
        Dim objController As cController = modScan.CreateController(objDevice.DeviceType, Nothing)
        ' The controller gets the offline manager before its ping data and loading, so those steps
        ' are served from the saved buffers.
        objController.SetOffline(objOffline)
        objController.SetPingData(intHouse, objDevice.DeviceType, objDevice.ProtocolVersion, objDevice.IsBigEndian)
        ' Becomes the current house when no node is current.
        mySite.AddController(objController)
        ' The house loads as the scan loads it, from the buffers kept.
        objController.StartConfigurationLoadProcess()
        objController.GetControllerSignature(False, True)
        ' Platinum controllers take one more configuration load step beyond the common ones.
        If TypeOf objController Is BasePlatinumController Then CType(objController, BasePlatinumController).LoadConfiguration()
        HouseFound(objController)
        lstHouses.SelectedIndex = 0
        ' Restarted only on this successful path.
        tmrMainScreen.Start()
    End Sub

End Class
