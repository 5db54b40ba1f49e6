Imports CyroTix

''' <summary>
''' The jobs of a connected RSC2 house as the main window runs them: collect its history into
''' Excel, its settings file from one house into another, and the house opened offline.
''' </summary>
Public Class CyroTixJobsTests

    Private Shared Sub AddToStandIn(ParamArray Lines() As String)
        Dim strSettings As String = Path.GetTempFileName()
        File.WriteAllLines(strSettings, Lines)
        Controller.Program.LoadSettings(strSettings)
    End Sub

    Private Shared Function TempFolder() As String
        ' A new folder per call keeps runs apart. The trailing separator lets callers append a
        ' file name directly, as the settings test does.
        Dim strFolder As String = Path.Combine(Path.GetTempPath(), "CyroTixJobs" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(strFolder)
        Return strFolder
    End Function

    <Fact>
    Public Sub CollectHistoryReadsTheHousesRecordsIntoItsExcelFileAndHistoryDatabase()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            Assert.Equal(1, CyroTixHouseTests.ScanRSC2House(41))
            ' Two records of 14 bytes: index, day, weight (g), count, SD, gain, CV, uniformity.
            AddToStandIn("table 41 24 0200", "history 41 25 14 010001002C0114001E0000000850 020002005E0114001E0032000851")
            DalnoMex.modConsts.HistoryFolder = TempFolder()
            objMain.lstHouses.SelectedIndex = 0
            objMain.btnCollect.PerformClick()
            ' The collect ends while the window keeps pumping messages, so the test pumps them
            ' itself and polls the status label. The 20-second limit makes a stalled collect fail
            ' the asserts below instead of hanging the test.
            Dim dtEnd As Date = Now.AddSeconds(20)
            Do Until objMain.lblMessage.Text = Language("COMMON_Collect_Saved") OrElse Now > dtEnd
                Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(50)
            Loop
            Dim strHouse As String = mySite.current_node.Value.HistoryFolder
            Dim objExcel As New SpreadsheetLight.SLDocument(Path.Combine(strHouse, "EXCEL_Files", "House41.xlsx"), "History")
            ' A header row plus one row per history record, so the two records give 3 rows and row
            ' 2 is the first record.
            Assert.Equal(3, objExcel.GetWorksheetStatistics.NumberOfRows)
            Assert.Equal({"1", "0.300", "80"}, {objExcel.GetCellValueAsString(2, 1), objExcel.GetCellValueAsString(2, 2), objExcel.GetCellValueAsString(2, 3)})
            Assert.Equal("0.350", objExcel.GetCellValueAsString(3, 2))
            ' The same two records also land in the house's history database.
            Assert.Equal(2, New DalnoMex.cVelvonoDB(strHouse, "House41.RDB").GetTable("History").Rows.Count)
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SettingsFileOfOneRSC2HouseLoadedIntoAnotherGivesItTheSameTables()
        Dim objMain As New frmMain
        Try
            Assert.Equal(1, CyroTixHouseTests.ScanRSC2House(43, "21 1500", "22 0A0B0C"))
            ' House 44 starts with its own Flock value and no code 22 table, so the reads below
            ' can only match house 43's tables if loading the file sent them to controller 44.
            AddToStandIn("controller 44 10 1 1 little", "table 44 20 0A00", "table 44 10 " & CyroTixHouseTests.MAIN_SCREEN, "table 44 21 0900")
            Assert.Equal(1, modScan.ScanHouses(44, 44))
            Dim objHouse3 As cController = mySite.Node(43).Value, objHouse4 As cController = mySite.Node(44).Value
            Dim strFile As String = TempFolder() & "Settings.xml"
            Assert.True(objMain.HouseSaveLoadSet(objHouse3).SaveHouseSettingFile("", objHouse3, strFile))
            Assert.True(objMain.HouseSaveLoadSet(objHouse4).LoadHouseSettingFile("", objHouse4, strFile, 43))

            Dim tables() As SolnoLio.cTable = Nothing
            ' The list is built from house 44, and each ReadData below asks controller 44.
            objHouse4.DownloadControllerSettings_CreateTablesList(tables)
            Assert.Equal({"Flock", "System", "System Parameter"}, tables.Select(Function(t) t.TableName).ToArray)
            Assert.True(tables(0).ReadData(44, 0))
            Assert.Equal("001500", tables(0).ConvertTableBufferToHexString)
            Assert.True(tables(1).ReadData(44, 0))
            Assert.Equal("000A0B0C", tables(1).ConvertTableBufferToHexString)
        Finally
            modScan.Disconnect()
            objMain.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub AHouseShownOnlineOpensOfflineWithItsValues()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            ' Set before anything is read, so any offline data of this house goes under the test's
            ' own folder.
            DalnoMex.modConsts.OfflineFolder = TempFolder()
            Assert.Equal(1, CyroTixHouseTests.ScanRSC2House(45, "21 1600"))
            objMain.lstHouses.SelectedIndex = 0
            Dim objFlock As Windows.Forms.ToolStripMenuItem = objMain.mnuController.Items.Cast(Of Windows.Forms.ToolStripMenuItem).Single(Function(m) m.Text = "CONTROL").DropDownItems.Cast(Of Windows.Forms.ToolStripMenuItem).Single(Function(m) m.Text = "Flock")
            ' Flock is read while online and before going offline; the offline house is then
            ' expected to show that table's value.
            objFlock.PerformClick()

            objMain.btnOffline.PerformClick()
            Dim objHouse As cController = mySite.current_node.Value
            Assert.True(objHouse.IsOffline)
            Assert.Equal(DalnoMex.ControllerType.RSC2B, objHouse.ControllerType)
            Assert.Equal("21", CStr(objHouse.MainScreenParametersManager.GetItemValueByKey(DalnoMex.MainScreenParametersKeys.Day)))
            ' The menu is searched again after switching offline, so the click reaches the offline
            ' house's Flock item.
            objMain.mnuController.Items.Cast(Of Windows.Forms.ToolStripMenuItem).Single(Function(m) m.Text = "CONTROL").DropDownItems.Cast(Of Windows.Forms.ToolStripMenuItem).Single(Function(m) m.Text = "Flock").PerformClick()
            Assert.Equal("22", CStr(objMain.dgvTable.Rows(0).Cells(1).Value))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

End Class
