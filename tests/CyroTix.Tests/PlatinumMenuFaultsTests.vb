' Opens menu items of the house file, each test on a house scanned under its own number, and
' checks what each shows: grid rows and headers, lines of the DalnoMex log, message boxes caught
' by the CatchMessages timer, or a chart's title. All go through the shared helpers of
' PlatinumMenuTablesTests in the order show window, scan, select the first house, open the menu
' item. One test reads a history table through the current node instead of the grid. The last
' raises PlatinumHouseTests.MemoryVersion, reads the main screen through ShowMainScreen and sets
' that shared value back to 11 in Finally.
Imports CyroTix

''' <summary>
''' Menu items of the Platinum house of stubs/Controller/PlatinumHouse.txt that ended, hung or blanked
''' the program: each now shows its table.
''' </summary>
Public Class PlatinumMenuFaultsTests

    ''' <summary>
    ''' A grid row's cells as they show.
    ''' </summary>
    Private Shared Function Row(ByVal Main As frmMain, ByVal Index As Integer) As String
        Return String.Join("|", Main.dgvTable.Rows(Index).Cells.Cast(Of System.Windows.Forms.DataGridViewCell).Select(Function(c) Convert.ToString(c.FormattedValue)))
    End Function

    <Fact>
    Public Sub TheHistorySetupShowsTheItemsTheControllerLogsAndTheHistoryViewTheirRecords()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(130)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "HISTORY", "History Setup")
            ' The second cell holds True or False for each item: Growth Day true, Target
            ' Temperature false.
            Assert.StartsWith("Growth Day|True|", Row(objMain, 0))
            Assert.StartsWith("Target Temperature|False|", Row(objMain, 2))
            PlatinumMenuTablesTests.OpenMenu(objMain, "HISTORY", "History View")
            ' History View takes its columns from the items of History Setup, so its third column
            ' is named for the house temperature average.
            Assert.Equal("House Temperature Avg", objMain.dgvTable.Columns(2).HeaderText)
            Assert.Equal("21|08:30|24.0", Row(objMain, 1))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheCollectedHistoryViewReadsTheRecordsInTheColumnsOfTheHistorySetup()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(137)
            ' Single needs exactly one table named History View in the node's collect list; the
            ' table is read without the grid, ReadHistoryTable returning True and filling TableDB.
            Dim objView As SolnoLio.cHistoryTable = mySite.current_node.Value.GetCollectHistoryTablesList().Single(Function(t) t.TableName = "History View")
            Assert.True(mySite.current_node.Value.ReadHistoryTable(objView))
            Assert.Equal(2, objView.TableDB.Rows.Count)
            ' The cell is looked up by its field name, HOUSE_TEMP_AVG, not by the header the grid
            ' shows.
            Assert.Equal("23.5", CStr(objView.TableDB.Rows(0)("HOUSE_TEMP_AVG")))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AnAmmoniaHistoryTheControllerDoesNotGiveEndsAndIsLogged()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(131)
            objMain.lstHouses.SelectedIndex = 0
            ' Opened on a thread of its own, so that a read that never ends fails the test.
            Assert.True(System.Threading.Tasks.Task.Run(Sub() PlatinumMenuTablesTests.OpenMenu(objMain, "HISTORY", "Ammonia")).Wait(20000))
            ' The grid still gets its columns although the read ends without data, and that failed
            ' read must leave a line from ReadData of cMinMaxAvgHistoryTable in the log.
            Assert.Equal("Maximum ammonia", objMain.dgvTable.Columns(3).HeaderText)
            Assert.Contains(File.ReadAllLines(Path.Combine(DalnoMex.modConsts.LogsFolder, "DalnoMex.Log")), Function(l) l.Contains("[Module: cMinMaxAvgHistoryTable],,[Function: ReadData]"))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheStirFanLevelsShowTheirThirtyLevelsAndLeaveTheGridShown()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(132)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "DEVICE", "Stir Fan Levels")
            Assert.True(objMain.dgvTable.Visible)
            ' Thirty rows, the last with 30 in its first cell, so the first cell numbers the
            ' levels.
            Assert.Equal(30, objMain.dgvTable.Rows.Count)
            Assert.StartsWith("30|", Row(objMain, 29))
            Assert.Equal("Stir Fan1", objMain.dgvTable.Columns(1).HeaderText)
            ' Opening another table afterwards must leave the grid visible too.
            PlatinumMenuTablesTests.OpenMenu(objMain, "DEVICE", "Light")
            Assert.True(objMain.dgvTable.Visible)
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheVentAndCurtainLevelsAndTheCurtainSetupSayTheHouseHasNoVentMode()
        Dim objMain As New frmMain
        Dim listMessages As New List(Of String)
        ' The timer is made here but started only after the scan, so only the boxes of the two
        ' menu items are kept, in the order they showed.
        Dim objTimer As System.Windows.Forms.Timer = PlatinumMenuTablesTests.CatchMessages(listMessages)
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(133)
            objMain.lstHouses.SelectedIndex = 0
            objTimer.Start()
            PlatinumMenuTablesTests.OpenMenu(objMain, "DEVICE", "Vent And Curtain Levels")
            PlatinumMenuTablesTests.OpenMenu(objMain, "INSTALLATION", "Curtain Setup")
            objTimer.Stop()
            Assert.Equal({"No vent mode defined", "No vent mode defined Or Analog Output"}, listMessages)
        Finally
            ' Disposing stops the timer even when a menu item throws.
            objTimer.Dispose()
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheFeedHistoryOpensAndAHistoryOpenedAgainKeepsNothingForOffline()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(134)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "HISTORY", "Feed")
            Assert.Equal("Feed", objMain.lblTable.Text)
            PlatinumMenuTablesTests.OpenMenu(objMain, "HISTORY", "Temperature")
            ' The second time the controller has no record past those saved.
            PlatinumMenuTablesTests.OpenMenu(objMain, "HISTORY", "Temperature")
            ' Two rows: those of the first opening, with nothing added by the second.
            Assert.Equal(2, objMain.dgvTable.Rows.Count)
            ' AndAlso binds tighter than OrElse, so the error prefix applies only to
            ' SetReferenceToRequestedControllerTable; any line naming KeepTableForOffline or
            ' GetTableBufferAsHexString fails the test whatever its prefix.
            Assert.DoesNotContain(File.ReadAllLines(Path.Combine(DalnoMex.modConsts.LogsFolder, "DalnoMex.Log")), Function(l) l.StartsWith("[ERROR MSG:]") AndAlso l.Contains("[Function: SetReferenceToRequestedControllerTable]") OrElse l.Contains("[Function: KeepTableForOffline]") OrElse l.Contains("[Function: GetTableBufferAsHexString]"))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheWaterChartIsTitledWater()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(135)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "HISTORY", "Water")
            objMain.btnGraph.PerformClick()
            ' The chart is found among the top-level controls of every open form; Single fails if
            ' btnGraph opened none or several.
            Dim objChart As Dundas.Charting.WinControl.Chart = System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).SelectMany(Function(f) f.Controls.Cast(Of System.Windows.Forms.Control)).OfType(Of Dundas.Charting.WinControl.Chart).Single
            ' Closed before the assertion, so a wrong title leaves no chart window open.
            objChart.FindForm.Close()
            ' The title's text is read from its non-public Text field by reflection.
            Assert.Equal("Water", GetType(Dundas.Charting.WinControl.Title).GetField("Text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(objChart.Titles(0)))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the current house's main screen until it is shown, then lets its countdowns (a second) run out.
    ''' </summary>
    Private Shared Function ShowMainScreen() As DalnoMex.clsMainScreenParametersManager
        ' Each call moves the read on; the empty loop ends at the first state other than READING.
        Do While mySite.current_node.Value.ReadAndDisplayMainScreenData() = DalnoMex.MainScreenTableReadProcessStates.READING
        Loop
        ' Pumps window messages every 20 ms for 1.5 s, so the one-second countdowns run out on the
        ' UI thread before the parameters are taken.
        Dim dtEnd As Date = Now.AddSeconds(1.5)
        Do While Now < dtEnd
            System.Windows.Forms.Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return mySite.current_node.Value.MainScreenParametersManager
    End Function

    <Fact>
    Public Sub AtMemoryVersion15TheAlarmShowsItsTextAndItsMessageGoesWhenItIsCleared()
        Dim objMain As New frmMain
        ' Set before the scan, so the house scanned below is read at version 15. Its commands
        ' table is the shared COMMANDS with its first four characters replaced and one
        ' ten-character entry appended, the layout ScanHouseFile also builds.
        PlatinumHouseTests.MemoryVersion = 15
        Try
            objMain.Show()
            ' The active alarms (7): High temperature (code 1), active, day 21.
            Assert.Equal(1, PlatinumHouseTests.ScanPlatinumHouse(136, 0, "250 0F00" & PlatinumHouseTests.COMMANDS.Substring(4) & "0700005000", "7 0100010015000000"))
            ' The reminder flags are kept for house numbers up to 63 only.
            ReDim Preserve config_set.global_set.TempReminderFlag(136)
            objMain.lstHouses.SelectedIndex = 0
            ' The alarm's text shows in the main screen's Alarm_Status item once the read has
            ' ended.
            Assert.Equal("High temperature", CStr(ShowMainScreen().GetItemValueByKey(DalnoMex.MainScreenParametersKeys.Alarm_Status)))
            Assert.Equal("Alarm 136", objMain.lblMessage.Text)
            Dim strSettings As String = Path.GetTempFileName()
            ' The settings file rewrites bytes of house 136 in tables 7 and 121, and the main
            ' screen is then read again.
            File.WriteAllLines(strSettings, {"bytes 136 7 0 0000", "bytes 136 121 299 01"})
            Controller.Program.LoadSettings(strSettings)
            Assert.Equal("No alarm", CStr(ShowMainScreen().GetItemValueByKey(DalnoMex.MainScreenParametersKeys.Alarm_Status)))
            ' Clearing the alarm must also empty the message label.
            Assert.Equal("", objMain.lblMessage.Text)
        Finally
            PlatinumHouseTests.MemoryVersion = 11
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

End Class
