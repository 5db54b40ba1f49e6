Imports CyroTix

''' <summary>
''' Menu items of the Platinum house of stubs/Controller/PlatinumHouse.txt that ended the program
''' when opened from the main window: each now shows its table.
''' </summary>
Public Class PlatinumMenuSweepTests

    <Fact>
    Public Sub TheStirFanProgramShowsOneRowPerStirFanOfTheHouse()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(80)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "DEVICE", "Stir Fan Program")
            ' The house's stir fan group holds 2 stir fans.
            Assert.Equal("Stir Fan Program", objMain.lblTable.Text)
            Assert.Equal(2, objMain.dgvTable.Rows.Count)
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheLevelsOfVentilationShowTheControllersThirtyLevels()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(81)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "DEVICE", "Levels Of Ventilation")
            Assert.Equal(30, objMain.dgvTable.Rows.Count)
            Assert.Equal("Difference", objMain.dgvTable.Columns(1).HeaderText)
            Assert.Equal("1|0.5|60|240", String.Join("|", Enumerable.Range(0, 4).Select(Function(c) Convert.ToString(objMain.dgvTable.Rows(0).Cells(c).FormattedValue))))
            ' The fan columns it added to the grid leave with it.
            PlatinumMenuTablesTests.OpenMenu(objMain, "DEVICE", "Cool Pad")
            Assert.Equal(7, objMain.dgvTable.Columns.Count)
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheWaterAndFeedShowsTheControllersDays()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(82)
            objMain.lstHouses.SelectedIndex = 0
            ' Water On Demand gives its message: the house connects no water on demand valve (the sweep below).
            PlatinumMenuTablesTests.OpenMenu(objMain, "DEVICE", "Water And Feed")
            Assert.StartsWith("1|06:00|True|True", Row(objMain, 0))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheFoggersTheNaturalProgramAndTheCoolPadShowTheControllersValues()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(83)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "DEVICE", "Foggers")
            Assert.Equal("1|06:00|18:00|70|10|50", Row(objMain, 0))
            PlatinumMenuTablesTests.OpenMenu(objMain, "DEVICE", "Natural Program")
            Assert.StartsWith("To Day|40|", Row(objMain, 2))
            PlatinumMenuTablesTests.OpenMenu(objMain, "DEVICE", "Cool Pad")
            Assert.StartsWith("1|", Row(objMain, 0))
            Assert.Contains("|70|", Row(objMain, 0))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheFeedCalibrationAndTheFeedersAndDrinkersOpenWithoutAnError()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(84)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "SERVICE", "Feed Calibration")
            PlatinumMenuTablesTests.OpenMenu(objMain, "SERVICE", "Feeders And Drinkers")
            Assert.Equal("7|0.0", Row(objMain, 1))
            Assert.DoesNotContain(File.ReadAllLines(Path.Combine(DalnoMex.modConsts.LogsFolder, "DalnoMex.Log")), Function(l) l.StartsWith("[ERROR MSG:]") AndAlso l.Contains("SetReferenceToRequestedControllerTable"))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheBirdInventoryShowsTheControllersBirds()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(85)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "MANAGEMENT", "Bird Inventory")
            ' Initial birds, and those left after the dead, culled and moved.
            Assert.EndsWith("|10000|9000|19000", Row(objMain, 3))
            Assert.EndsWith("|9994|8995|18989", Row(objMain, 8))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A grid row's cells as they show.
    ''' </summary>
    Private Shared Function Row(ByVal Main As frmMain, ByVal Index As Integer) As String
        Return String.Join("|", Main.dgvTable.Rows(Index).Cells.Cast(Of System.Windows.Forms.DataGridViewCell).Select(Function(c) Convert.ToString(c.FormattedValue)))
    End Function

    <Fact>
    Public Sub EveryMenuItemOfTheHouseShowsItsValuesOrItsMessage()
        ' No file of the repository gives these a layout, or a table for this model.
        Dim setEmpty As New HashSet(Of String) From {"TEST|Alarm", "TEST|Analog Output", "TEST|Communication", "TEST|Version",
            "CONTROL|Minimum Vent Timer", "CONTROL|Timer Settings", "DEVICE|Temp And Timer Settings", "DEVICE|Variable Speed Fans Setting", "SCALE|Last 100 Weights", ' the factory builds no table for this model (type 23)
            "SERVICE|CO2 Calibration", "SERVICE|Static Pressure Calibration", "SERVICE|Light Sensor Calibration", "SERVICE|Potentiometer Calibration", "SERVICE|Relay Current Calibration", "SERVICE|Save Settings", "SERVICE|Load Settings", ' command 48 with no layout of their own
            "HISTORY|Ammonia", ' no ammonia history before memory version 18 (this house is 11): the failed read is logged, as meant
            "TEST|Switches And Relays"} ' opens the relays' own window, not the grid
        Dim listMessages As New List(Of String)
        Dim objMain As New frmMain
        Dim objTimer As System.Windows.Forms.Timer = PlatinumMenuTablesTests.CatchMessages(listMessages)
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(91)
            objMain.lstHouses.SelectedIndex = 0
            objTimer.Start()
            Dim intFaults As Integer = PlatinumHistoryAndServiceTests.LoggedFaults(91).Length
            Dim listEmpty As New List(Of String)
            For Each objMenu As System.Windows.Forms.ToolStripMenuItem In objMain.mnuController.Items
                For Each objItem As System.Windows.Forms.ToolStripMenuItem In objMenu.DropDownItems.Cast(Of System.Windows.Forms.ToolStripMenuItem).ToList
                    Dim intMessages As Integer = listMessages.Count
                    Dim intItemFaults As Integer = PlatinumHistoryAndServiceTests.LoggedFaults(91).Length
                    objItem.PerformClick()
                    ' An item listed as empty may log its empty read; its faults are not counted.
                    If setEmpty.Contains(objMenu.Text & "|" & objItem.Text) Then intFaults += PlatinumHistoryAndServiceTests.LoggedFaults(91).Length - intItemFaults
                    If Not setEmpty.Contains(objMenu.Text & "|" & objItem.Text) AndAlso listMessages.Count = intMessages AndAlso objMain.dgvTable.Rows.Count = 0 Then listEmpty.Add(objMenu.Text & "|" & objItem.Text)
                Next
            Next
            Assert.Empty(listEmpty)
            Assert.Empty(PlatinumHistoryAndServiceTests.LoggedFaults(91).Skip(intFaults))
        Finally
            objTimer.Dispose()
            ' The relays' window draws with the main window's relay pictures, which go with it.
            For Each frmRelays As frmRelaysLayout In System.Windows.Forms.Application.OpenForms.OfType(Of frmRelaysLayout).ToList
                frmRelays.Close()
            Next
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

End Class
