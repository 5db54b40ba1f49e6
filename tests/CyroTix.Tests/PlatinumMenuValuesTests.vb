' Checks that menu items of a Platinum house, read from a stubbed controller, fill the main form's
' grid with the house file's values. Each test shows a new frmMain and scans the house through
' PlatinumMenuTablesTests under a number of its own. It then selects the first entry of lstHouses
' before opening any item by its menu and item text, and compares grid rows. Row flattens a grid
' row into one pipe-joined string of the shown text so a whole row can be compared at once.
' LoggedSince reads the program log so a step can be checked for error lines it added.
Imports CyroTix

''' <summary>
''' Menu items of the Platinum house of stubs/Controller/PlatinumHouse.txt that showed a gray panel,
''' an empty grid or zeros: each now shows the house file's values.
''' </summary>
Public Class PlatinumMenuValuesTests

    ''' <summary>
    ''' The lines the program logged since it had logged Count lines.
    ''' </summary>
    Private Shared Function LoggedSince(ByVal Count As Integer) As String()
        ' The log sits in the program's logs folder under a fixed name; a step's own lines are
        ' those written after a count taken before the step.
        Dim strLog As String = Path.Combine(DalnoMex.modConsts.LogsFolder, "DalnoMex.Log")
        ' Skip(Count) drops the lines already counted: with 40 lines before a step and 43 after
        ' it, the step gets its last 3. A missing file gives an empty array, so a count of 0 and
        ' later an empty result instead of an exception.
        Return If(File.Exists(strLog), File.ReadAllLines(strLog).Skip(Count).ToArray, New String() {})
    End Function

    ''' <summary>
    ''' Cells are joined by FormattedValue, the text the grid shows (such as "06:00" or "Celsius"),
    ''' not the bound value, so a StartsWith check can test the leading columns of a row and ignore
    ''' the rest.
    ''' </summary>
    Private Shared Function Row(ByVal Main As frmMain, ByVal Index As Integer) As String
        Return String.Join("|", Main.dgvTable.Rows(Index).Cells.Cast(Of System.Windows.Forms.DataGridViewCell).Select(Function(c) Convert.ToString(c.FormattedValue)))
    End Function

    <Fact>
    Public Sub EachTableOfTheHouseShowsItsValuesWithNoErrorAndNoMissingKey()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(140)
            ' The first house is chosen before any menu is opened, as in every test here.
            objMain.lstHouses.SelectedIndex = 0
            ' Menu, item, a row and how it starts.
            For Each arrItem As String() In {({"DEVICE", "Extra Systems", "0", "Start Time|06:00|00:00"}), ({"DEVICE", "Variable Speed Fan Levels", "29", "30"}),
                                             ({"MANAGEMENT", "Alarm Setting", "1", "Tilt Off|2.5"}), ({"SCALE", "Scale Layout", "2", "3|Feed Bin 1"}),
                                             ({"SCALE", "Scale Test", "1", "A2D|1234|2345"}), ({"INSTALLATION", "Setup", "1", "Temperature Unit|Celsius"}),
                                             ({"INSTALLATION", "Analog Sensors", "0", "1|Temperature|1"})}
                ' The count is taken again for each item, so an error line is charged to the item
                ' whose opening wrote it.
                Dim intLogged As Integer = LoggedSince(0).Length
                PlatinumMenuTablesTests.OpenMenu(objMain, arrItem(0), arrItem(1))
                ' Each entry holds menu, item, a row index as text and the expected start of that
                ' row: for Variable Speed Fan Levels, row 29 must start with "30".
                Assert.StartsWith(arrItem(3), Row(objMain, CInt(arrItem(2))))
                Assert.DoesNotContain(LoggedSince(intLogged), Function(l) l.StartsWith("[ERROR MSG:]"))
            Next
            ' Checked after the loop, so this is the first header of the last item opened, Analog
            ' Sensors.
            Assert.Equal("In", objMain.dgvTable.Columns(0).HeaderText)
        Finally
            ' Runs even when an assertion fails, so the scan is disconnected and the form closed
            ' before the next test shows its own.
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheTablesSizedByTheHousesDeviceGroupsShowTheirRecords()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(170)
            objMain.lstHouses.SelectedIndex = 0
            ' One count before all three items, so the final check covers every line logged while
            ' any of them opened.
            Dim intLogged As Integer = LoggedSince(0).Length
            ' One row per stir fan of the group, per device the controller lists, per day of feed.
            PlatinumMenuTablesTests.OpenMenu(objMain, "DEVICE", "Stir Fan Program")
            ' Row 1 starts with the value 2 and then five cells shown as True or False.
            Assert.StartsWith("2|False|True|False|False|False", Row(objMain, 1))
            PlatinumMenuTablesTests.OpenMenu(objMain, "INSTALLATION", "Temp Definition")
            ' Three rows, with "Sensor 4" as the header of column 4.
            Assert.Equal(3, objMain.dgvTable.Rows.Count)
            Assert.StartsWith("Heat 1|True|True|False|False", Row(objMain, 0))
            Assert.Equal("Sensor 4", objMain.dgvTable.Columns(4).HeaderText)
            PlatinumMenuTablesTests.OpenMenu(objMain, "MANAGEMENT", "Feed Inventory")
            ' Full equality, not StartsWith: the whole first feed record, date included, must
            ' match with no further cells.
            Assert.Equal("1|14-Dec-2026|1000|2000|500|0", Row(objMain, 0))
            Assert.DoesNotContain(LoggedSince(intLogged), Function(l) l.StartsWith("[ERROR MSG:]"))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TempDefinitionOfAHouseWithNoTemperatureSensorShowsItsRecords()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            ' No device groups (as PlatinumHouse15.txt): a record of Temp Definition is a device id alone.
            Assert.Equal(1, PlatinumHouseTests.ScanPlatinumHouse(171, 0, "53 000000000000000000000000"))
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "INSTALLATION", "Temp Definition")
            ' Three records of one device id each give three rows and a single column.
            Assert.Equal(3, objMain.dgvTable.Rows.Count)
            Assert.Equal(1, objMain.dgvTable.Columns.Count)
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheAmmoniaTreatmentShowsEachDayFromItsOwnRecord()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(141)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "CONTROL", "Ammonia Treatment")
            ' The two rows differ in every cell, so each day is filled from its own record and not
            ' from one record repeated.
            Assert.Equal("1|25|15|10|5", Row(objMain, 0))
            Assert.Equal("20|30|20|20|10", Row(objMain, 1))
            Assert.True(objMain.dgvTable.ColumnHeadersVisible)
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheAlarmSettingShowsOnlyItsNameAndValueColumns()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(143)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "MANAGEMENT", "Alarm Setting")
            ' Only the columns at index 0 and 1 are visible; the others still exist but are
            ' hidden.
            Assert.Equal({0, 1}, objMain.dgvTable.Columns.Cast(Of System.Windows.Forms.DataGridViewColumn).Where(Function(c) c.Visible).Select(Function(c) c.Index))
            ' The next table shows all its columns again.
            PlatinumMenuTablesTests.OpenMenu(objMain, "DEVICE", "Extra Systems")
            Assert.All(objMain.dgvTable.Columns.Cast(Of System.Windows.Forms.DataGridViewColumn), Sub(c) Assert.True(c.Visible))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheScaleCalibrationReadsItsCommandAndShowsEachChannel()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(142)
            objMain.lstHouses.SelectedIndex = 0
            Dim intLogged As Integer = LoggedSince(0).Length
            PlatinumMenuTablesTests.OpenMenu(objMain, "SCALE", "Scale Calibration")
            ' Eight analog input channels; the factor 1.5 (lb) shows in kg.
            Assert.Equal(8, objMain.dgvTable.Rows.Count)
            ' The factor 1.5 lb shows as 1.5 × 0.45359237 = 0.6804 kg, shown with three decimals
            ' as 0.680.
            Assert.EndsWith("|0.680|100", Row(objMain, 7))
            Assert.True(objMain.dgvTable.ColumnHeadersVisible)
            Assert.DoesNotContain(LoggedSince(intLogged), Function(l) l.StartsWith("[ERROR MSG:]"))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub FeedInventoryShowsItsSetPointsAgainAfterSet()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(147)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "MANAGEMENT", "Feed Inventory")
            ' Set is clicked before the down grid is read, so the check is on what the down grid
            ' holds after the Set.
            objMain.btnSet.PerformClick()
            ' The set points of command 146 and the active bins, as when the table showed.
            Dim funcRow As Func(Of Integer, String) = Function(i) String.Join("|", objMain.dgvDownGrid.Rows(i).Cells.Cast(Of System.Windows.Forms.DataGridViewCell).Select(Function(c) Convert.ToString(c.Value)))
            ' Row 0 holds the set points of command 146 after an empty first cell; row 1 marks
            ' each of the four bins V.
            Assert.Equal({"|Update Feed|1000|500|0|0", "|Active|V|V|V|V"}, {funcRow(0), funcRow(1)})
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SetOfAGrowthDayLeftUnchangedSendsNothing()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(148)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "MANAGEMENT", "Growth Day And Flock")
            ' The controller's day moves on to 30 while the table shows 21; a Set of the table left
            ' unchanged is refused by the table (AbortTransmit) and sends no 21 back.
            Controller.Program.LoadSettingsLine("table 148 11 1E00")
            ' Set is clicked with nothing in the table edited.
            objMain.btnSet.PerformClick()
            PlatinumMenuTablesTests.OpenMenu(objMain, "MANAGEMENT", "Growth Day And Flock")
            ' Reopening reads the stub again; a last cell of 30 shows that the Set sent no 21 over
            ' it.
            Assert.EndsWith("|30", Row(objMain, 0))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

End Class
