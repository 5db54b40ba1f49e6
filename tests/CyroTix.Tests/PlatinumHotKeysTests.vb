Imports CyroTix

''' <summary>
''' The main window of a Platinum house: its menu bar at the window's default size, and its hot keys
''' panel, whose entries open the hot key tables or show the hot key's message.
''' </summary>
Public Class PlatinumHotKeysTests

    ''' <summary>
    ''' The commands list with hot keys Temperature and humidity (80) and Temperature curve (82) added, 26 bytes each.
    ''' </summary>
    Private Shared ReadOnly COMMANDS As String = "250 1000" & PlatinumHouseTests.COMMANDS.Substring(4) & "5000011A00" & "5200011A00"
    ''' <summary>
    ''' Temperature and humidity: average 23.5, outside 12.0; Temperature curve: target 25.0 ... high alarm 32.0.
    ''' </summary>
    Private Const TEMPERATURE_AND_HUMIDITY As String = "80 2E09B0041027102710272E09000000000000DC0564199CFF401F0000"
    Private Const CURVE As String = "82 C409D007800CDC05FC08102701053C00F000000064009209 2E09"

    Private Shared Sub ClickHotKey(ByVal Main As frmMain, ByVal HotKey As MachineStatus.Controller_Hot_Key)
        CType(Main.HotKeysPanel.Controls("HotKey" & CInt(HotKey)), Button).PerformClick()
    End Sub

    <Fact>
    Public Sub EveryMenuOfTheHouseShowsWholeInTheWindowAtItsDefaultSize()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            Assert.Equal(1, PlatinumHouseTests.ScanPlatinumHouse(46, 0))
            objMain.lstHouses.SelectedIndex = 0
            Dim listMenus As List(Of ToolStripItem) = objMain.mnuController.Items.Cast(Of ToolStripItem).ToList
            Assert.Contains("INSTALLATION", listMenus.Select(Function(m) m.Text))
            For Each objMenu As ToolStripItem In listMenus
                Assert.True(objMenu.Bounds.Bottom <= objMain.mnuController.Height AndAlso objMain.mnuController.Left + objMenu.Bounds.Right <= objMain.ClientSize.Width, objMenu.Text)
            Next
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheBirdScalesAndLightHotKeysShowTheControllersValues()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(57)
            objMain.lstHouses.SelectedIndex = 0
            ' Bird scales (command 81), female: average 1.950, reference 2.000, last 1.980, 120 weighed; Light (130): on, 50 %, 45 %.
            ClickHotKey(objMain, MachineStatus.Controller_Hot_Key.Bird_Scale_key)
            Assert.Equal("Bird scales", objMain.lblTable.Text)
            Assert.Equal({"1.950", "2.000", "1.980", "120"}, objMain.dgvTable.Rows(0).Cells.Cast(Of DataGridViewCell).Skip(1).Select(Function(c) CStr(c.Value)))
            ClickHotKey(objMain, MachineStatus.Controller_Hot_Key.Light_Key)
            Assert.Equal({"LIGHT 1", "On", "50%", "45%"}, objMain.dgvTable.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(c) CStr(c.Value)))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheHotKeysOpenTheirTablesWithTheControllersValues()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            Assert.Equal(1, PlatinumHouseTests.ScanPlatinumHouse(47, 0, COMMANDS, TEMPERATURE_AND_HUMIDITY, CURVE))
            objMain.lstHouses.SelectedIndex = 0
            ' One entry per hot key.
            Assert.Equal([Enum].GetValues(GetType(MachineStatus.Controller_Hot_Key)).Length - 1, objMain.HotKeysPanel.Controls.Count)
            ClickHotKey(objMain, MachineStatus.Controller_Hot_Key.Temperature_And_humidity_Key)
            Assert.Equal("Temperature and humidity", objMain.lblTable.Text)
            Assert.Equal({"Average temperature", "23.5", "12.0"}, {CStr(objMain.dgvTable.Rows(0).Cells(0).Value), CStr(objMain.dgvTable.Rows(0).Cells(1).Value), CStr(objMain.dgvTable.Rows(1).Cells(1).Value)})
            ClickHotKey(objMain, MachineStatus.Controller_Hot_Key.Temperature_Curve_Key)
            Assert.Equal({"Target temperature", "25.0", "32.0"}, {CStr(objMain.dgvTable.Rows(0).Cells(0).Value), CStr(objMain.dgvTable.Rows(0).Cells(1).Value), CStr(objMain.dgvTable.Rows(4).Cells(1).Value)})
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AHotKeyTheHouseCantShowGivesItsMessageAndLeavesNoTableToSet()
        Dim objMain As New frmMain
        Dim listMessages As New List(Of String)
        Dim objTimer As System.Windows.Forms.Timer = PlatinumMenuTablesTests.CatchMessages(listMessages)
        Try
            objMain.Show()
            Assert.Equal(1, PlatinumHouseTests.ScanPlatinumHouse(48, 0, COMMANDS, TEMPERATURE_AND_HUMIDITY))
            objMain.lstHouses.SelectedIndex = 0
            ClickHotKey(objMain, MachineStatus.Controller_Hot_Key.Temperature_And_humidity_Key)
            objTimer.Start()
            ' The house has no analog card.
            ClickHotKey(objMain, MachineStatus.Controller_Hot_Key.Analog_Output_Key)
            objTimer.Stop()
            Assert.Equal({"The Analog output card is not installed"}, listMessages)
            ' As after a menu item's message: the last table is no longer on show, nor sent by Set.
            Assert.Equal({"", "0", "False"}, {objMain.lblTable.Text, CStr(objMain.dgvTable.ColumnCount), CStr(objMain.btnSet.Enabled)})
        Finally
            objTimer.Dispose()
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheCurtainsFeedAndWaterMeterHotKeysShowTheControllersValues()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(171)
            objMain.lstHouses.SelectedIndex = 0
            Dim intFaults As Integer = PlatinumHistoryAndServiceTests.LoggedFaults(171).Length
            ' Curtains (command 86, 90 bytes): tunnel 1 at step 3, the attic at 10 %.
            ClickHotKey(objMain, MachineStatus.Controller_Hot_Key.Curtains_Key)
            Assert.Equal({"Tunnel 1", "3", "10"}, {CStr(objMain.dgvTable.Rows(4).Cells(0).Value), CStr(objMain.dgvTable.Rows(4).Cells(3).Value), CStr(objMain.dgvTable.Rows(11).Cells(2).Value)})
            ClickHotKey(objMain, MachineStatus.Controller_Hot_Key.Feed_Bin_key)
            Assert.Equal({"Feeding", "1250"}, {CStr(objMain.dgvTable.Rows(0).Cells(1).Value), CStr(objMain.dgvTable.Rows(0).Cells(2).Value)})
            ClickHotKey(objMain, MachineStatus.Controller_Hot_Key.Egg_Room)
            ' Water meter (command 258): meters 1 and 11 side by side, of the house's 20.
            ClickHotKey(objMain, MachineStatus.Controller_Hot_Key.WaterMeter)
            Assert.Equal({"1500", "700"}, {CStr(objMain.dgvTable.Rows(0).Cells(1).Value), CStr(objMain.dgvTable.Rows(0).Cells(3).Value)})
            ' Egg counters (command 166): a count per egg counter of the house's 4.
            ClickHotKey(objMain, MachineStatus.Controller_Hot_Key.Egg_Counters)
            Assert.Equal({"Egg counters", "Egg Counter 1", "12500", "11980", "9875", "0"}, {objMain.lblTable.Text, CStr(objMain.dgvTable.Rows(0).Cells(0).Value)}.Concat(objMain.dgvTable.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(1).Value))))
            Assert.Empty(PlatinumHistoryAndServiceTests.LoggedFaults(171).Skip(intFaults))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheAdvancedFeedScaleHotKeyShowsEachOfAnOddNumberOfLineHoppersOnceAndTheFirstValveFillingAs1()
        ' Five line hopper valves: hoppers 1 to 3 in the left pair of columns, 4 and 5 in the right.
        Dim objTable As New PlatinumPro.HK_FeedScaleBre_Advance
        objTable.InitializeTable(New PlatinumProTests.PlatinumPreferences With {.DevicesGroupsManager = PlatinumProTests.GroupsManager("LineHopperValve", 5, 0)})
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        Assert.Equal({"1|4", "2|5", "3|"}, Enumerable.Range(6, 3).Select(Function(r) Convert.ToString(objGrid(r, 0)).Split(" "c).Last & "|" & Convert.ToString(objGrid(r, 2)).Split(" "c).Last))
        ' Line, silo auger and line hopper valve filling all at 0, the first of each: each shows as 1.
        Assert.Equal({"1", "1", "1"}, {Convert.ToString(objGrid(0, 1)), Convert.ToString(objGrid(0, 3)), Convert.ToString(objGrid(2, 3))})
    End Sub

    <Fact>
    Public Sub TheBirdScalesAndNaturalHotKeysShowTheirLowerGrids()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(215)
            objMain.lstHouses.SelectedIndex = 0
            ' Bird scales (command 81): feed allowed; Natural (127): from day 1 to 40, 06:00 to 18:00.
            ClickHotKey(objMain, MachineStatus.Controller_Hot_Key.Bird_Scale_key)
            Assert.Equal({"True", "Active : Yes"}, {CStr(objMain.dgvDownGrid.Visible), CStr(objMain.dgvDownGrid(0, 0).Value)})
            ClickHotKey(objMain, MachineStatus.Controller_Hot_Key.ChickenChaseHotKey)
            Assert.Equal({"True", "1 -- 40", "06:00 -- 18:00"}, {CStr(objMain.dgvDownGrid.Visible), CStr(objMain.dgvDownGrid(1, 0).Value), CStr(objMain.dgvDownGrid(1, 1).Value)})
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheNaturalHotKeyLaysItsLowerGridOutAnewWhenTheHouseEntersNaturalMode()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(216)
            objMain.lstHouses.SelectedIndex = 0
            ClickHotKey(objMain, MachineStatus.Controller_Hot_Key.ChickenChaseHotKey)
            ' The table on show reads the house again (command 127 of the house file), now in natural mode.
            Dim objTable As Object = modGlobals.TableObj
            objTable.ConvertSettingHexStringToByteBuffer(("00 0000803F 00004040 000000C0 00000040 0000803F 00002041 0100 2800 6801 3804 B4000000 41000000 50000000 00006040 00009041 0000C441 0000C841 00 01 00").Replace(" ", ""))
            objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
            Dim objGrid As New DalnoMex.datagridTable
            objGrid.Initialize(New System.Data.DataTable)
            objTable.SetRowsAndColsNum()
            objTable.AddRowsAndColumnsToDatatable(objGrid)
            objTable.ConvertDataFromStructureToDataTable(objGrid)
            ' A row of names, then the ten rows of each curtain's readings.
            Assert.Equal(11, objMain.dgvDownGrid.RowCount)
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

End Class
