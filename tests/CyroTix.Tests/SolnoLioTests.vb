Public Class SolnoLioTests

    ''' <summary>
    ''' The program's message assembly, over the Internet transport, to the controller stand-in
    ''' playing the given settings.
    ''' </summary>
    Private Function Connect(ParamArray SettingsLines() As String) As Communication.MessageAssembly
        Dim strFile As String = Path.GetTempFileName()
        File.WriteAllLines(strFile, SettingsLines)
        Controller.Program.LoadSettings(strFile)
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
    ''' Reads a history table as the program does: blocks from the controller until the read is
    ''' done, while the records are saved on another thread.
    ''' </summary>
    Friend Shared Sub ReadAsTheProgramDoes(ByVal objTable As SolnoLio.cHistoryTable, ByVal Primary As Byte)
        objTable.StartReadProcess()
        Dim objSaver As New Threading.Thread(AddressOf objTable.DequeueData)
        objSaver.Start()
        Do
            Assert.True(objTable.ReadData(Primary, 0, 0))
            objTable.ProcessReceivedBlockOfData()
        Loop Until objTable.DoneReadProcess
        objSaver.Join()
    End Sub

    <Fact>
    Public Sub HistoryTableReadThroughTheMessageAssemblyFillsTheGridRows()
        ' Two 36-byte mortality records as the controller keeps them: total, male and female
        ' mortality first, the percentages in hundredths.
        Dim records(71) As Byte
        records(0) = 7 : records(2) = 3 : records(18) = 125
        records(36) = 9
        Dim objPreferences As New SolnoLio.TablesPreferencesInitiator(Connect("controller 21 23 2 22 little", "table 21 60 " & BitConverter.ToString(records).Replace("-", "")))
        objPreferences.DeviceID = 21
        objPreferences.EventManager = New DalnoMex.clsEventsManager
        objPreferences.LangCollection = New DalnoMex.LanguageCollection
        Dim objTable As New SolnoLio.PlatinumHistoryMortality
        objTable.TableCmd = 60
        objTable.InitializeTable(objPreferences)

        ' As the program reads a history table: the controller's index, then blocks until done
        ' while the records are saved on another thread.
        objTable.CurrentControllerTableIndex = 2
        SolnoLioTests.ReadAsTheProgramDoes(objTable, 21)

        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        Dim objRows As System.Data.DataTable = objGrid.GetDataTable
        Assert.Equal(2, objRows.Rows.Count)
        Assert.Equal({"1", "7", "3", "1.25"}, {objRows.Rows(0)("GrowthDay"), objRows.Rows(0)("TotalMortality"), objRows.Rows(0)("MaleMortality"), objRows.Rows(0)("TotalPercent")}.Select(Function(o) CStr(o)))
        Assert.Equal({"2", "9"}, {objRows.Rows(1)("GrowthDay"), objRows.Rows(1)("TotalMortality")}.Select(Function(o) CStr(o)))
    End Sub

    <Fact>
    Public Sub MenuBuiltFromTheShippedFileLeavesOutAnEntryOfOtherVersions()
        Dim strFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LanguageFiles", "PP_PIGS_PRO_MENU.CSV")

        Dim objMenu5 As New SolnoLio.clsControllerMenu(strFile)
        Assert.True(objMenu5.BuildMenu(DalnoMex.ControllerType.PLATINUM_PLUS, {5, 3, 0}, DalnoMex.VentMode.PRECISION.ToString))
        Assert.Equal({"CONTROL", "DEVICE", "MANAGEMENT", "SCALE", "HISTORY", "TEST", "SERVICE", "INSTALLATION"}, objMenu5(1))
        Assert.Contains("Emergency Setting", objMenu5.MenuItemsList("DEVICE", 1))

        ' The emergency screens end with major version 5.
        Dim objMenu6 As New SolnoLio.clsControllerMenu(strFile)
        Assert.True(objMenu6.BuildMenu(DalnoMex.ControllerType.PLATINUM_PLUS, {6, 0, 0}, DalnoMex.VentMode.STANDARD.ToString))
        Dim listDevice As List(Of String) = objMenu6.MenuItemsList("DEVICE", 1)
        Assert.DoesNotContain("Emergency Setting", listDevice)
        Assert.Equal("Foggers", listDevice(9))
        ' A language without captions falls back to English.
        Assert.Equal(listDevice, objMenu6.MenuItemsList("DEVICE", 3))
    End Sub

    <Fact>
    Public Sub ScaleHistoryReadThroughTheMessageAssemblyShowsTheFirstScaleDailyGain()
        ' Two 10-byte records of the first scale (CV, uniformity, number of weights, standard
        ' deviation, then the weight as a Single): 1.2 kg, then 1.5 kg.
        Dim records(19) As Byte
        BitConverter.GetBytes(1.2F).CopyTo(records, 6)
        BitConverter.GetBytes(1.5F).CopyTo(records, 16)
        Dim objPreferences As New SolnoLio.TablesPreferencesInitiator(Connect("controller 21 23 2 22 little", "table 21 61 " & BitConverter.ToString(records).Replace("-", "")))
        objPreferences.DeviceID = 21
        objPreferences.EventManager = New DalnoMex.clsEventsManager
        objPreferences.LangCollection = New DalnoMex.LanguageCollection
        Dim objTable As New SolnoLio.PlatinumScaleHistory(61)
        objTable.RelatedObjects = New List(Of Object)
        objTable.InitializeTable(objPreferences)

        objTable.CurrentControllerTableIndex = 2
        SolnoLioTests.ReadAsTheProgramDoes(objTable, 21)

        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        Dim objRows As System.Data.DataTable = objGrid.GetDataTable
        Assert.Equal({"1.200", "1.500"}, objRows.Rows.Cast(Of System.Data.DataRow).Select(Function(r) CStr(r("Sacel1Female1_Weight"))))
        ' Each day's gain is its weight less the day before.
        Assert.Equal({"1.200", "0.300"}, objRows.Rows.Cast(Of System.Data.DataRow).Select(Function(r) CStr(r("Sacel1Female1_DailyGain"))))
    End Sub

    <Fact>
    Public Sub MenuFileWithEnglishOnlyKeepsItemsOfVersionRangesOverSeveralMajors()
        ' Only the English caption column; the info columns start at column 26 as in the shipped files.
        Dim strHeader As String = "key,English" & New String(","c, 25) & "MenuID,ParentMenuID,MenuLevel,MenuOrder,OrderForVersion,OrderForMode,ControllerVersion,ControllerMode,IconID,AndUp"
        Dim strBlank As String = New String(","c, 25)
        Dim strFile As String = Path.GetTempFileName()
        File.WriteAllLines(strFile, {strHeader,
                                     "T_Menu_Item_1,DEVICE" & strBlank & "1,0,1,1,0,0,ALL,ALL,0,",
                                     "T_Menu_Item_2,Foggers" & strBlank & "2,1,2,1,0,0,2.3;3.5,P;P,0,",
                                     "T_Menu_Item_3,Heaters" & strBlank & "3,1,2,2,0,0,2.3;4.5,P;ALL,0,EMPTY;ALL"})

        ' 2.50 lies between 2.3 and 3.5.
        Dim objMenu2 As New SolnoLio.clsControllerMenu(strFile)
        Assert.True(objMenu2.BuildMenu(DalnoMex.ControllerType.PLATINUM_PLUS, {2, 50, 0}, ""))
        Assert.Equal({"Foggers", "Heaters"}, objMenu2.MenuItemsList("DEVICE", 1))
        ' A language the file lacks falls back to English.
        Assert.Equal({"Foggers", "Heaters"}, objMenu2.MenuItemsList("DEVICE", 3))

        ' The last version of Heaters holds for every later major.
        Dim objMenu5 As New SolnoLio.clsControllerMenu(strFile)
        Assert.True(objMenu5.BuildMenu(DalnoMex.ControllerType.PLATINUM_PLUS, {5, 0, 0}, ""))
        Assert.Equal({"Heaters"}, objMenu5.MenuItemsList("DEVICE", 1))
    End Sub

    <Fact>
    Public Sub ReadingRelatedTablesWithAStatusReportsAllReceived()
        Dim objTable As New SolnoLio.PlatinumHistoryMortality
        objTable.RelatedObjects = New List(Of Object)
        Dim objStatus As Object = Nothing
        objTable.ReadRelatedTables(objStatus)
        Assert.Equal(DalnoMex.CommunicationStatus.ReceivedAll, objStatus)
    End Sub

    <Fact>
    Public Sub ATableInitializedWithoutRelatedObjectsReadsItsRelatedTables()
        Dim objTable As New SolnoLio.Version
        objTable.InitializeTable(Nothing)
        Assert.True(objTable.ReadRelatedTables())
        Dim objStatus As Object = Nothing
        objTable.ReadRelatedTables(objStatus)
        Assert.Equal(DalnoMex.CommunicationStatus.ReceivedAll, objStatus)
    End Sub

    <Fact>
    Public Sub FeedHistoryShownInPoundsComparesANewDayWithTheStoredOne()
        ' Two 12-byte records (total, feeder 1, feeder 2 in kilograms): 110 kg, then an empty day.
        Dim records(23) As Byte
        BitConverter.GetBytes(110.0F).CopyTo(records, 0)
        BitConverter.GetBytes(110.0F).CopyTo(records, 4)
        Dim objPreferences As New SolnoLio.TablesPreferencesInitiator(Connect("controller 21 23 2 22 little", "table 21 62 " & BitConverter.ToString(records).Replace("-", "")))
        objPreferences.DeviceID = 21
        objPreferences.EventManager = New DalnoMex.clsEventsManager
        objPreferences.LangCollection = New DalnoMex.LanguageCollection
        objPreferences.WeightUnit = DalnoMex.WeightUnits.Pounds
        Dim objTable As New SolnoLio.PlatinumHistoryFeed
        objTable.TableCmd = 62
        objTable.RelatedObjects = New List(Of Object)
        objTable.InitializeTable(objPreferences)
        ' The stored day before: 220 lb (about 99.8 kg) from feeder 1.
        Dim dtStored As System.Data.DataTable = objTable.TableDB.Clone
        Dim drDay As System.Data.DataRow = dtStored.NewRow
        drDay("Feeder_1") = "220"
        drDay("Feeder_2") = "0"
        dtStored.Rows.Add(drDay)
        objTable.TableDB = dtStored

        objTable.CurrentControllerTableIndex = 2
        SolnoLioTests.ReadAsTheProgramDoes(objTable, 21)

        ' 110 kg against about 99.8 kg is a rise of 10 percent.
        Assert.Equal("10", CStr(objTable.TableDB.Rows(1)("ChangeFeeder_1")))
    End Sub

    <Fact>
    Public Sub ScaleHistoryShownInPoundsGainsFromTheStoredWeight()
        ' One 10-byte record of the first scale: 1.5 kg.
        Dim records(9) As Byte
        BitConverter.GetBytes(1.5F).CopyTo(records, 6)
        Dim objPreferences As New SolnoLio.TablesPreferencesInitiator(Connect("controller 21 23 2 22 little", "table 21 61 " & BitConverter.ToString(records).Replace("-", "")))
        objPreferences.DeviceID = 21
        objPreferences.EventManager = New DalnoMex.clsEventsManager
        objPreferences.LangCollection = New DalnoMex.LanguageCollection
        objPreferences.WeightUnit = DalnoMex.WeightUnits.Pounds
        Dim objTable As New SolnoLio.PlatinumScaleHistory(61)
        objTable.RelatedObjects = New List(Of Object)
        objTable.InitializeTable(objPreferences)
        ' The stored day before: 2.646 lb (1.2 kg).
        Dim dtStored As System.Data.DataTable = objTable.TableDB.Clone
        Dim drDay As System.Data.DataRow = dtStored.NewRow
        drDay("Sacel1Female1_Weight") = "2.646"
        dtStored.Rows.Add(drDay)
        objTable.TableDB = dtStored

        objTable.CurrentControllerTableIndex = 1
        SolnoLioTests.ReadAsTheProgramDoes(objTable, 21)

        ' A gain of 0.3 kg, shown in pounds.
        Assert.Equal("0.661", CStr(objTable.TableDB.Rows(1)("Sacel1Female1_DailyGain")))
    End Sub

End Class
