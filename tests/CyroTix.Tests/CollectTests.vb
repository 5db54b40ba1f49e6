' Checks three routes that take a house's data out of or into the program. The first is collecting
' history tables into one Excel workbook per house, with one sheet per chosen table. The second is
' saving a house's settings tables to a file and loading them into another house. The third is
' replaying a table buffer saved online when the program is offline. Connect starts an in-process
' controller program on a free local port and returns the message assembly that tables read
' through. HistoryHouse hands the collect prepared RecordsTable objects, and the Platinum tests
' drive the shared site, frmMain and modScan. These tests rely on shared module folders
' (SettingFolder, OfflineFolder, HistoryFolder) and on modGlobals.mySite, so each test that sets
' them does so before its first call.
Imports DalnoMex
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

''' <summary>
''' Collect of history into Excel and the offline house (CyroTix). The controllers that build their
''' history tables (cControl_PlatinumPro, cControl_RSC2) are not in the build, so a house here is a
''' cController whose history tables hold their records already.
''' </summary>
Public Class CollectTests

    ''' <summary>
    ''' The program's message assembly to the controller stand-in playing the given settings.
    ''' </summary>
    Friend Shared Function Connect(ParamArray SettingsLines() As String) As Communication.MessageAssembly
        ' The settings lines go to a temporary file because LoadSettings takes a path.
        Dim strFile As String = Path.GetTempFileName()
        File.WriteAllLines(strFile, SettingsLines)
        Controller.Program.LoadSettings(strFile)
        ' Port 0 lets the system choose a free port, and the port actually bound is read back from
        ' the endpoint.
        Dim intPort As Integer = CType(Controller.Program.StartListening(0).LocalEndpoint, Net.IPEndPoint).Port
        Dim enumError As Communication.CommunicationErrorCodes
        Dim objManager As New Communication.CommunicationManager(Communication.Protocols.CyroTixProtocol, Communication.TransportersType.Internet, 500,
                                                                 Sub(b)
                                                                 End Sub, Sub(b)
                                                                          End Sub, Sub(b)
                                                                                   End Sub, New DalnoMex.clsEventsManager, Path.GetTempPath(), enumError,
                                                                 _IChipSerialNumber:="TEST", _ServerURL:="127.0.0.1", _ServerAccessPortNumber:=intPort)
        Return objManager.MessageAssembly
    End Function

    ''' <summary>
    ''' Each entry of HistoryHouse's collect list is one of these: a table name and its records.
    ''' </summary>
    Public Class RecordsTable
        Public Property TableName As String
        Public Property TableDB As Data.DataTable
    End Class

    Private Class HistoryHouse
        Inherits CyroTix.cController
        Public Tables As New List(Of Object)
        Public Sub New()
            ' No message assembly is needed, because the history tables are given already filled.
            MyBase.New(Nothing)
        End Sub
        ''' <summary>
        ''' The collect takes its tables from this list, so a test sets exactly the history it wants
        ''' written.
        ''' </summary>
        Public Overrides Function GetCollectHistoryTablesList() As List(Of Object)
            Return Tables
        End Function
    End Class

    ''' <summary>
    ''' All three columns hold strings. Each row gives RecordIndex, GrowthDay and Value in that
    ''' order. The collect tests expect the sheets to leave RecordIndex out.
    ''' </summary>
    Private Shared Function Records(ByVal Name As String, ParamArray Rows()() As String) As RecordsTable
        Dim dt As New Data.DataTable
        For Each strColumn In {"RecordIndex", "GrowthDay", "Value"}
            dt.Columns.Add(strColumn)
        Next
        For Each row In Rows
            dt.Rows.Add(row)
        Next
        Return New RecordsTable With {.TableName = Name, .TableDB = dt}
    End Function

    ''' <summary>
    ''' A house folder as the collect leaves it: its history database beside EXCEL_Files.
    ''' </summary>
    Private Shared Function HouseFolder() As String
        ' A GUID folder name keeps every test's workbook and database apart.
        Dim dir = Path.Combine(Path.GetTempPath(), "collect_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "EXCEL_Files"))
        ' The database file is created before the connection opens.
        Dim db As New cVelvonoDB(dir, "House1.RDB")
        db.CreateDBFile()
        db.OpenConnection()
        db.CreateTable("TabelsColumnsLanguages", "TableName", "Headers")
        ' HouseGeneralInfo gets 14 columns, F0 to F13.
        db.CreateTable("HouseGeneralInfo", Enumerable.Range(0, 14).Select(Function(i) "F" & i).ToArray())
        ' One row whose 13 first fields are empty and whose last field holds "Mortality,Water".
        db.InsertIntoDB("HouseGeneralInfo", Enumerable.Range(0, 13).Select(Function(i) "").Concat({"Mortality,Water"}).ToArray())
        ' The connection is closed before the collect uses the database.
        db.CloseConnection()
        Return dir
    End Function

    ''' <summary>
    ''' All three names are always listed, and only those passed are marked for collect. HouseSet()
    ''' therefore marks none.
    ''' </summary>
    Private Shared Function HouseSet(ParamArray Chosen() As String) As CyroTix.HouseCollectSet
        Dim objSet As New CyroTix.HouseCollectSet
        ' Called before SelectedTables is filled.
        objSet.initialize()
        For Each strName In {"Mortality", "Water", "Feed"}
            objSet.SelectedTables.Add(New CyroTix.CollectTablesDefinition With {.TableName = strName, .SelectedForCollect = Chosen.Contains(strName)})
        Next
        Return objSet
    End Function

    <Fact>
    Public Sub CollectOfTwoTablesWritesTheirRecordsIntoTheExcelFile()
        Dim objHouse As New HistoryHouse
        objHouse.Tables.Add(Records("Mortality", {"1", "1", "7"}, {"2", "2", "9"}))
        objHouse.Tables.Add(Records("Water", {"1", "1", "120"}))
        ' Feed is held by the house but not chosen, so no Feed sheet may appear.
        objHouse.Tables.Add(Records("Feed", {"1", "1", "55"}))
        Dim strFile = Path.Combine(HouseFolder(), "EXCEL_Files", "House1.xlsx")

        Dim objManager As New CyroTix.clsCollectExcelFilesManager(1)
        Dim strStatus As String = Nothing
        ' SavingEXCELComplete brings the status, so the test waits on it for up to 20 seconds
        ' rather than treating the return of CollectHouse as the end of the work.
        Dim objDone As New Threading.ManualResetEvent(False)
        AddHandler objManager.SavingEXCELComplete, Sub(s)
                                                       strStatus = s
                                                       objDone.Set()
                                                   End Sub
        objManager.CollectHouse(objHouse, HouseSet("Mortality", "Water"), strFile)
        Assert.True(objDone.WaitOne(20000))
        Assert.Equal("OK", strStatus)

        ' Read back with OpenXml: one sheet per chosen table, the header then the records.
        Dim dicSheets As New Dictionary(Of String, List(Of String))
        Using objDocument = SpreadsheetDocument.Open(strFile, False)
            For Each objSheet As Sheet In objDocument.WorkbookPart.Workbook.Sheets
                Dim objPart = CType(objDocument.WorkbookPart.GetPartById(objSheet.Id), WorksheetPart)
                ' Each row becomes its cells' inner text joined by commas, for example "1,7".
                dicSheets(objSheet.Name) = objPart.Worksheet.Descendants(Of Row).Select(Function(r) String.Join(",", r.Elements(Of Cell).Select(Function(c) c.InnerText))).ToList
            Next
        End Using
        ' Sheets come in the order of the chosen tables, and Feed is absent.
        Assert.Equal({"Mortality", "Water"}, dicSheets.Keys.ToArray)
        Assert.Equal({"GrowthDay,Value", "1,7", "2,9"}, dicSheets("Mortality"))
        Assert.Equal({"GrowthDay,Value", "1,120"}, dicSheets("Water"))

        ' A later collect replaces the sheets it brings and keeps the others of the file.
        Dim objHouse2 As New HistoryHouse
        objHouse2.Tables.Add(Records("Water", {"2", "2", "130"}))
        ' Reset so that the wait below is released only by the second collect.
        objDone.Reset()
        objManager.CollectHouse(objHouse2, HouseSet("Water"), strFile)
        Assert.True(objDone.WaitOne(20000))
        Dim objBack As New SpreadsheetLight.SLDocument(strFile, "Water")
        Assert.Equal({"Mortality", "Water"}, objBack.GetSheetNames)
        Assert.Equal("130", objBack.GetCellValueAsString(2, 2))
        ' The header plus the one new record: the earlier Water record (120) is gone, while
        ' Mortality stays.
        Assert.Equal(2, objBack.GetWorksheetStatistics.NumberOfRows)
    End Sub

    <Fact>
    Public Sub CollectWithNoTableChosenWritesNothing()
        Dim objHouse As New HistoryHouse
        objHouse.Tables.Add(Records("Mortality", {"1", "1", "7"}))
        Dim strFile = Path.Combine(HouseFolder(), "EXCEL_Files", "House1.xlsx")
        Dim objManager As New CyroTix.clsCollectExcelFilesManager(1)
        Dim boolRaised As Boolean
        AddHandler objManager.SavingEXCELComplete, Sub(s) boolRaised = True
        objManager.CollectHouse(objHouse, HouseSet(), strFile)
        ' With nothing chosen there is no event to wait for, so the test can only sleep briefly
        ' and then check that nothing happened.
        Threading.Thread.Sleep(500)
        Assert.False(File.Exists(strFile))
        Assert.False(boolRaised)
    End Sub

    ''' <summary>
    ''' A house whose settings tables are one RangeMode table over the given message assembly.
    ''' </summary>
    Private Class SettingsHouse
        Inherits CyroTix.cController
        Private m_objAssembly As Communication.MessageAssembly
        Public Sub New(ByVal Number As Integer, ByVal Assembly As Communication.MessageAssembly)
            MyBase.New(Assembly)
            m_objAssembly = Assembly
            ' Registers the house under its number, which is also the controller number its tables
            ' read from.
            SetPingData(Number, ControllerType.PLATINUM_PLUS, 1, False)
        End Sub
        ''' <summary>
        ''' Each call builds one fresh RangeModeBroiler table over the shared assembly.
        ''' </summary>
        Public Overrides Sub DownloadControllerSettings_CreateTablesList(ByRef Tables() As SolnoLio.cTable)
            Dim objTable As New RSC2_Tables.RangeModeBroiler
            Dim objPreferences As New SolnoLio.TablesPreferencesInitiator(m_objAssembly)
            objPreferences.LangCollection = New LanguageCollection
            objTable.InitializeTable(objPreferences)
            ' Set after InitializeTable. 13 bytes is the length of the table payload in the
            ' settings (26 hex digits).
            objTable.TableSize = 13
            Tables = {objTable}
        End Sub
    End Class

    <Fact>
    Public Sub SettingsFileSavedFromOneHouseLoadedIntoAnotherGivesItsControllerTheSameTable()
        ' Both houses share one assembly, and each reaches its own controller by number.
        Dim objAssembly = Connect("controller 1 23 1 1 little", "controller 2 23 1 1 little", "table 1 37 0164003200C80096002C01FA00")
        Dim objHouse1 As New SettingsHouse(1, objAssembly), objHouse2 As New SettingsHouse(2, objAssembly)
        Dim objSettings As New CyroTix.SitesSaveAndLoad_Settings
        objSettings.Initialize()
        For Each objHouse In {objHouse1, objHouse2}
            objSettings.AddHouseToSite("Farm", objHouse.ControllerInfo)
            ' Table 1 is selected in each house.
            objSettings.AddSelectedTablesToHouse("Farm", objHouse.ControllerInfo, New List(Of Integer) From {1})
        Next
        Dim strFile = Path.Combine(Path.GetTempPath(), "settings_" & Guid.NewGuid().ToString("N") & ".xml")
        Assert.True(objSettings.SaveHouseSettingFile("Farm", objHouse1, strFile))
        ' The last argument is 1.
        Assert.True(objSettings.LoadHouseSettingFile("Farm", objHouse2, strFile, 1))

        Dim tables() As SolnoLio.cTable = Nothing
        objHouse2.DownloadControllerSettings_CreateTablesList(tables)
        ' Reads from controller 2. The pad byte and then the payload of the settings line must
        ' come back.
        Assert.True(tables(0).ReadData(2, 0))
        Assert.Equal("000164003200C80096002C01FA00", tables(0).ConvertTableBufferToHexString)
    End Sub

    <Fact>
    Public Sub HouseOpenedOfflineShowsTheBufferSavedFromTheController()
        ' OfflineFolder is a shared module field. A fresh folder means that only the templates
        ' this test saves can be found.
        DalnoMex.modConsts.OfflineFolder = Path.Combine(Path.GetTempPath(), "offline_" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(DalnoMex.modConsts.OfflineFolder)
        Dim objHouse As New ControllerInfoForDemo
        objHouse.ControllerData.ControllerID = 1
        objHouse.ControllerData.ControllerType = ControllerType.RFS6.ToString
        objHouse.ControllerData.ControllerVersionMajor = 1
        objHouse.VentMode = "STANDARD"
        objHouse.ProtocolVersion = 1

        ' Online: the table read from the controller stand-in, its buffer saved for the house.
        Dim objOnline As Object = New RSC2_Tables.ReciveOnce
        objOnline.InitializeTable(New SolnoLio.TablesPreferencesInitiator(Connect("controller 1 5 1 1 little", "table 1 20 0B01")))
        Assert.True(objOnline.ReadData(1, 0))
        Dim objSaving As New CyroTix.clsOfflineManager
        objSaving.AddController(objHouse)
        ' The buffer is stored as bytes converted from the table's own hex, with its command,
        ' version and scale mode.
        objSaving.AddTable("ReciveOnce", CByte(objOnline.TableCmd), CType(objOnline.Table_Version, TableVersion), Utilities.HexToBytes(objOnline.ConvertTableBufferToHexString), CStr(objOnline.ScaleMode))

        ' Offline, later: the house found in the saved templates, the table read with no controller.
        Dim objOffline As New CyroTix.clsOfflineManager
        Dim objDevice As New DeviceProtocolPreferences
        ' A new manager with no controller: OfflinePing fills the device type from the saved
        ' templates.
        objOffline.OfflinePing(1, objDevice)
        Assert.Equal(CInt(ControllerType.RFS6), objDevice.DeviceType)
        ' Selects the template found by the ping. This must happen before a table reads offline.
        objOffline.SetWorkingTemplate()
        ' There is no assembly, so ReadData can only be served by the offline manager.
        Dim objPreferences As New SolnoLio.TablesPreferencesInitiator(Nothing)
        objPreferences.OfflineMode = True
        objPreferences.OfflineManager = objOffline
        Dim objTable As Object = New RSC2_Tables.ReciveOnce
        objTable.InitializeTable(objPreferences)
        ' Reading twice checks that a second read from the saved buffer gives the same values.
        For i = 1 To 2
            Assert.True(objTable.ReadData(1, 0))
            objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
            Assert.Equal(CByte(DalnoMex.RSC2_TYPES.BREEDER), CByte(objTable.Type))
            Assert.Equal(CByte(DalnoMex.WeightUnits.LB), CByte(objTable.Unit))
        Next
    End Sub

    ''' <summary>
    ''' A Platinum house (memory version 11) whose controller holds two days of Temperature history
    ''' (command 83, counted by 248) and names Feed (85) in its commands list; the house's collect list.
    ''' </summary>
    Private Shared Function PlatinumCollectList(ByVal Number As Integer) As List(Of Object)
        ' Keeps COMMANDS after its first four hex digits, puts "1200" in their place and appends
        ' four entries. The replies given below use the command numbers named in the summary.
        Dim strCommands As String = "1200" & PlatinumHouseTests.COMMANDS.Substring(4) & "F800010C00" & "5300010C00" & "5500030C00" & "7E00011A00"
        ' ScanPlatinumHouse must report one house.
        Assert.Equal(1, PlatinumHouseTests.ScanPlatinumHouse(Number, 0, "250 " & strCommands, "248 000000000000000002000000",
                                                             "83 0000A0410000B4410000C8410000A8410000B8410000D041", "85 000020410000A0400000000000002841000080400000A040"))
        ' Built by appending to SettingFolder, which must already end with a separator.
        DalnoMex.modConsts.HistoryFolder = DalnoMex.modConsts.SettingFolder & "History" & Path.DirectorySeparatorChar
        ' The list comes from the site's current node, which is shared global state, so it belongs
        ' to the house just scanned.
        Return modGlobals.mySite.current_node.Value.GetCollectHistoryTablesList()
    End Function

    <Fact>
    Public Sub PlatinumCollectWritesTheTemperatureHistoryOfTheControllerIntoTheExcelFile()
        Dim objMain As New CyroTix.frmMain
        Try
            objMain.Show()
            PlatinumCollectList(95)
            ' Picks the first house in the form's list before the Collect click, which acts on the
            ' selection.
            objMain.lstHouses.SelectedIndex = 0
            objMain.btnCollect.PerformClick()
            Dim dtEnd As Date = Now.AddSeconds(30)
            ' The form reports the end of the collect only through lblMessage. DoEvents lets its
            ' messages run while the test polls for up to 30 seconds.
            Do Until objMain.lblMessage.Text.StartsWith(Language("COMMON_Collect_Saved")) OrElse Now > dtEnd
                Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(50)
            Loop
            Dim strFile As String = Path.Combine(modGlobals.mySite.current_node.Value.HistoryFolder, "EXCEL_Files", "House95.xlsx")
            ' Three rows: the header and the two days of Temperature history.
            Assert.Equal(3, New SpreadsheetLight.SLDocument(strFile, "Temperature").GetWorksheetStatistics.NumberOfRows)
        Finally
            ' Disconnects and closes the form even after a failure, so the shared scan state does
            ' not carry into the next test.
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub PlatinumCollectOfTheFeedHistoryEndsAfterItsRead()
        Dim objMain As New CyroTix.frmMain
        Try
            ' Single fails if the list holds no Feed table or more than one.
            Dim objFeed As Object = PlatinumCollectList(96).Single(Function(t) CStr(t.TableName) = "Feed")
            ' Runs on a task and ignores exceptions, because the test only checks that
            ' ReadHistoryTable returns within 20 seconds.
            Dim objRead = Threading.Tasks.Task.Run(Sub()
                                       Try
                                           modGlobals.mySite.current_node.Value.ReadHistoryTable(objFeed)
                                       Catch ex As Exception
                                       End Try
                                   End Sub)
            Assert.True(objRead.Wait(20000))
        Finally
            modScan.Disconnect()
            ' Dispose instead of Close, as this form is never shown.
            objMain.Dispose()
        End Try
    End Sub

End Class
