' Opens the HISTORY, TEST and SERVICE items of scanned house files through the main window and
' checks their first grid rows, the charts drawn from the history tables, the Excel workbook
' written by Collect history, and that no new error lines reach the logs. Each test scans a house
' file, selects the first house, drives the menus through PlatinumMenuTablesTests.OpenMenu, then
' disconnects and closes the window in Finally. Row and LoggedFaults feed the assertions: Row
' gives a grid row as text, and LoggedFaults gives the log lines to count before the items open
' and check afterwards.
Imports CyroTix

''' <summary>
''' The HISTORY, TEST and SERVICE items of the Platinum house of stubs/Controller/PlatinumHouse.txt
''' read the house file's records and values, draw them and collect them.
''' </summary>
Public Class PlatinumHistoryAndServiceTests

    ''' <summary>
    ''' A grid row's cells as they show.
    ''' </summary>
    Private Shared Function Row(ByVal Main As frmMain, ByVal Index As Integer) As String
        ' Uses FormattedValue rather than Value, so numbers compare as the grid shows them (for
        ' example "0.060"), with the cells joined by "|" in column order.
        Return String.Join("|", Main.dgvTable.Rows(Index).Cells.Cast(Of System.Windows.Forms.DataGridViewCell).Select(Function(c) Convert.ToString(c.FormattedValue)))
    End Function

    ''' <summary>
    ''' The log lines of house Number, and the language keys looked up and missing.
    ''' </summary>
    Friend Shared Function LoggedFaults(ByVal Number As Integer) As String()
        ' Reads every file in the logs folder. A "Searched Key:" line is kept whatever house it
        ' names, but an "[ERROR" line is kept only when it carries "[House: Number]". Callers
        ' count the lines first and later Skip that many, so only lines logged in between are
        ' checked.
        Return Directory.GetFiles(DalnoMex.modConsts.LogsFolder).SelectMany(Function(f) File.ReadAllLines(f)).Where(Function(l) l.Contains("Searched Key:") OrElse (l.StartsWith("[ERROR") AndAlso l.Contains("[House: " & Number & "]"))).ToArray
    End Function

    <Fact>
    Public Sub EveryHistoryTestAndServiceItemShowsTheHousesValuesAndEachGraphDrawsThem()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(150)
            objMain.lstHouses.SelectedIndex = 0
            ' The baseline is taken after the scan, so lines logged by the scan itself are not
            ' held against the items below.
            Dim intFaults As Integer = LoggedFaults(150).Length
            ' Each key is the menu and the item joined by "|" and split again below. Each value is
            ' only a prefix of the first row, checked with StartsWith, so later cells of the row
            ' are not compared.
            Dim dicFirstRows As New Dictionary(Of String, String) From {
                {"HISTORY|Feed Conversion", "1|0.060|12|0.90"}, {"HISTORY|Heaters", "1"}, {"HISTORY|Radiant Heaters", "1"},
                {"HISTORY|Table Of Events", "1|Power on|1|14\12\2026 8:30:0"}, {"HISTORY|Scale History", "1|0.060|0.015|85|120|0.060|0.015|85|120|"},
                {"HISTORY|Power Consumption", "1|10|5|2|1|18|0"}, {"HISTORY|CO2", "0|800|1000|1200"},
                {"TEST|Analog Sensors", "1|Temperature 1|512|23.5"}, {"TEST|Digital Sensors", "1|0|1|0|0|0|0|0"}}
            For Each objItem In dicFirstRows
                PlatinumMenuTablesTests.OpenMenu(objMain, objItem.Key.Split("|"c)(0), objItem.Key.Split("|"c)(1))
                Assert.StartsWith(objItem.Value, Row(objMain, 0))
                ' Only HISTORY items are drawn, and only when the open table leaves the graph
                ' button enabled.
                If objItem.Key.StartsWith("HISTORY") AndAlso objMain.btnGraph.Enabled Then
                    objMain.btnGraph.PerformClick()
                    ' The chart is looked for among the top-level controls of every open form.
                    ' Single fails when none or more than one is found, so each chart window is
                    ' closed before the next item opens.
                    Dim objChart As Dundas.Charting.WinControl.Chart = System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToList.SelectMany(Function(f) f.Controls.Cast(Of System.Windows.Forms.Control)).OfType(Of Dundas.Charting.WinControl.Chart).Single
                    objChart.FindForm.Close()
                    ' The house connects no radiant heater: its chart has no series.
                    If Not objItem.Key.Contains("Radiant") Then Assert.NotEmpty(objChart.Series(0).Points)
                End If
            Next
            ' The SERVICE tables of command 48 with no layout of their own open empty; the water calibration shows its command 48.
            For Each strItem As String In {"Temperature Calibration", "Humidity Calibration", "Feed Calibration", "Feeders And Drinkers", "CO2 Calibration", "Static Pressure Calibration", "Light Sensor Calibration", "Potentiometer Calibration", "Relay Current Calibration", "Save Settings", "Load Settings"}
                PlatinumMenuTablesTests.OpenMenu(objMain, "SERVICE", strItem)
                ' For these items only the label, which takes the item's name, is checked.
                Assert.Equal(strItem, objMain.lblTable.Text)
            Next
            PlatinumMenuTablesTests.OpenMenu(objMain, "SERVICE", "Water Calibration")
            ' Only the end of the first row is compared.
            Assert.EndsWith("|0.500", Row(objMain, 0))
            ' Any matching line logged since the baseline, by any of the items above, fails the
            ' test.
            Assert.Empty(LoggedFaults(150).Skip(intFaults))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheMortalityHistoryFillsTheGridWithItsDays()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(151)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "HISTORY", "Mortality")
            ' Index 1 is the grid's second row, whose sixteen cells are compared in column order.
            Assert.Equal("1|4|0|10|0.10|0|2|1|8|0.09|0|6|1|18|0.09|0", Row(objMain, 1))
            Assert.Equal("Culled 1", objMain.dgvTable.Columns(2).HeaderText)
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheWaterHistoryLaysOutItsColumnsByTheControllersTableVersion()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(152)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "HISTORY", "Water")
            ' Table version 1 has no per bird column: the total drink (tenths) is the first value.
            Assert.Equal("Total drink daily", objMain.dgvTable.Columns(1).HeaderText)
            Assert.Equal("2|2|0|15|15|0|0", Row(objMain, 1))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub CollectHistoryWritesEachHistorySheetWithItsRecords()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(153)
            objMain.lstHouses.SelectedIndex = 0
            objMain.btnCollect.PerformClick()
            Dim dtEnd As Date = Now.AddSeconds(60)
            ' Collect reports its end through lblMessage. The loop pumps window messages with
            ' DoEvents and polls every 50 ms for up to 60 seconds, and the assertion after it
            ' fails if the saved message never came.
            Do Until objMain.lblMessage.Text.StartsWith(Language("COMMON_Collect_Saved")) OrElse Now > dtEnd
                System.Windows.Forms.Application.DoEvents()
                Threading.Thread.Sleep(50)
            Loop
            Assert.StartsWith(Language("COMMON_Collect_Saved"), objMain.lblMessage.Text)
            ' The workbook lies in the current house's history folder under EXCEL_Files and is
            ' named after the house number.
            Dim strFile As String = Path.Combine(modGlobals.mySite.current_node.Value.HistoryFolder, "EXCEL_Files", "House153.xlsx")
            Dim listSheets As List(Of String) = New SpreadsheetLight.SLDocument(strFile).GetSheetNames
            For Each strSheet As String In {"CO2", "Mortality", "Heaters", "Radiant Heaters", "Scale History", "Power Consumption"}
                Assert.Contains(strSheet, listSheets)
                ' A new SLDocument opens the workbook at each named sheet, so each row count is
                ' taken from that sheet alone.
                Assert.Equal(3, New SpreadsheetLight.SLDocument(strFile, strSheet).GetWorksheetStatistics.NumberOfRows)
            Next
            Assert.Contains("Table Of Events", listSheets)
            Assert.Equal(2, New SpreadsheetLight.SLDocument(strFile, "Table Of Events").GetWorksheetStatistics.NumberOfRows)
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

End Class
