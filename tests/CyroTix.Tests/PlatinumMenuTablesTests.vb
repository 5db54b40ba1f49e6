' Holds the helpers the other Platinum test classes share, plus tests of single tables.
' ScanHouseFile builds the controller's tables from the house file, scans the house, then loads
' the file's history under the given house number. OpenMenu clicks a menu item found by its texts,
' and CatchMessages returns a timer that records and closes message boxes. Callers show the main
' window, call ScanHouseFile, select the first house and only then call OpenMenu; a CatchMessages
' timer is started after the scan and disposed in Finally. The tests here read rows by each cell's
' raw Value, and some write a changed cell back with Set and reopen the table.
Imports CyroTix

''' <summary>
''' The Platinum house of stubs/Controller/PlatinumHouse.txt opened from the main window's menus:
''' each table reads the stand-in's values, and what the house sends changes the stand-in.
''' </summary>
Public Class PlatinumMenuTablesTests

    ''' <summary>
    ''' Scans house Number on a stand-in holding the tables and history of the house file (its password
    ''' left out), its commands list with the file's byte changes laid over it, and Tables (command and bytes) over the file's.
    ''' </summary>
    Friend Shared Sub ScanHouseFile(ByVal Number As Integer, ParamArray Tables() As String)
        ' Walks up from the test's base folder until one holds stubs/Controller/PlatinumHouse.txt;
        ' TrimEnd drops a trailing separator so GetDirectoryName gives the parent rather than the
        ' same folder.
        Dim strFolder As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(strFolder, "stubs", "Controller", "PlatinumHouse.txt"))
            strFolder = Path.GetDirectoryName(strFolder.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Dim arrLines() As String = File.ReadAllLines(Path.Combine(strFolder, "stubs", "Controller", "PlatinumHouse.txt"))
        ' Keeps the table lines of house 4 except table 18, each cut to "command bytes" by
        ' dropping the eight characters of "table 4 ".
        Dim listTables As List(Of String) = arrLines.Where(Function(l) l.StartsWith("table 4 ") AndAlso Not l.StartsWith("table 4 18 ")).Select(Function(l) l.Substring(8)).ToList
        ' The last table 250 of the file gives the commands, without its "250 " prefix; Last fails
        ' if the file has none.
        Dim strCommands As String = listTables.Last(Function(t) t.StartsWith("250 ")).Substring(4)
        For Each strBytes As String In arrLines.Where(Function(l) l.StartsWith("bytes 4 250 "))
            Dim arrFields() As String = strBytes.Split(" "c)
            ' Offsets count bytes, two hex characters each: a line "bytes 4 250 3 01" overwrites
            ' characters 6 and 7 with "01".
            Dim intOffset As Integer = CInt(arrFields(3)) * 2
            ' PadRight with zeros comes first, so a change past the end lengthens the table
            ' instead of failing in Remove.
            strCommands = strCommands.PadRight(intOffset + arrFields(4).Length, "0"c).Remove(intOffset, arrFields(4).Length).Insert(intOffset, arrFields(4))
        Next
        For Each strEntry As String() In arrLines.Where(Function(l) l.StartsWith("command 4 ")).Select(Function(l) l.Split(" "c))
            ' The entry count is the first two bytes, low byte first: "0300" reads as hex 0003, so
            ' 3 entries and intCount 4.
            Dim intCount As Integer = Convert.ToInt32(strCommands.Substring(2, 2) & strCommands.Substring(0, 2), 16) + 1
            ' Rewrites the count (4 as "0400"), keeps the first intCount - 1 entries of ten hex
            ' characters each and appends the new entry: fields 2 and 4 as two bytes, low byte
            ' first, field 3 as one byte. Characters after the kept entries are dropped.
            strCommands = (intCount And 255).ToString("X2") & (intCount >> 8).ToString("X2") & strCommands.Substring(4, (intCount - 1) * 10) &
                (CInt(strEntry(2)) And 255).ToString("X2") & (CInt(strEntry(2)) >> 8).ToString("X2") & CInt(strEntry(3)).ToString("X2") & (CInt(strEntry(4)) And 255).ToString("X2") & (CInt(strEntry(4)) >> 8).ToString("X2")
        Next
        ' The file's own 250 line stays in the list; the rebuilt one and then Tables come after
        ' it.
        listTables.Add("250 " & strCommands)
        listTables.AddRange(Tables)
        ' The scan must report exactly one house, which callers rely on when they select index 0.
        Assert.Equal(1, PlatinumHouseTests.ScanPlatinumHouse(Number, 0, listTables.ToArray))
        Dim strHistory As String = Path.GetTempFileName()
        ' Substring(9) keeps everything from the space after the 4, so a "history 4 ..." line
        ' becomes "history 101 ..." for house 101.
        File.WriteAllLines(strHistory, arrLines.Where(Function(l) l.StartsWith("history 4 ")).Select(Function(l) "history " & Number & l.Substring(9)))
        Controller.Program.LoadSettings(strHistory)
        ' Set after LoadSettings, to the History folder under SettingFolder.
        DalnoMex.modConsts.HistoryFolder = DalnoMex.modConsts.SettingFolder & "History" & Path.DirectorySeparatorChar
    End Sub

    Friend Shared Sub OpenMenu(ByVal Main As frmMain, ByVal MenuName As String, ByVal TableName As String)
        ' Single fails unless exactly one menu and one item in it carry the given texts;
        ' PerformClick runs the item's handler on the calling thread.
        Main.mnuController.Items.Cast(Of System.Windows.Forms.ToolStripMenuItem).Single(Function(m) m.Text = MenuName).DropDownItems.Cast(Of System.Windows.Forms.ToolStripMenuItem).Single(Function(m) m.Text = TableName).PerformClick()
    End Sub

    ''' <summary>
    ''' A timer that keeps the text of each message box (a modal box) in Messages and closes it as soon as it shows.
    ''' </summary>
    Friend Shared Function CatchMessages(ByVal Messages As List(Of String)) As System.Windows.Forms.Timer
        ' A Forms timer ticks on the UI thread, and a modal message box keeps a message loop
        ' running, so ticks reach the box while the code that showed it waits.
        Dim objTimer As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler objTimer.Tick, Sub()
                                      ' OpenForms is copied with ToList because closing a form
                                      ' changes it.
                                      For Each objForm As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToList
                                          If objForm.GetType.Name.Contains("MessageBox") Then
                                              ' A box is known by its type name, and its text is
                                              ' read from the non-public field msgbox_text.
                                              Messages.Add(CStr(objForm.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(objForm)))
                                              objForm.Close()
                                          End If
                                      Next
                                  End Sub
        Return objTimer
    End Function

    Private Shared Function Row(ByVal Main As frmMain, ByVal Index As Integer) As String
        ' Unlike the Row of the other test classes, this joins each cell's Value, not its
        ' formatted text, so a flag reads as "False".
        Return String.Join("|", Main.dgvTable.Rows(Index).Cells.Cast(Of System.Windows.Forms.DataGridViewCell).Select(Function(c) Convert.ToString(c.Value)))
    End Function

    <Fact>
    Public Sub ATemperatureHistoryOfTheDaysTableReadsItsRecordsAndItsChartDrawsThem()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            ScanHouseFile(101)
            objMain.lstHouses.SelectedIndex = 0
            OpenMenu(objMain, "HISTORY", "Temperature")
            ' Day 2: minimum 21, average 23, maximum 26.
            Assert.Equal("1|21|23|26", Row(objMain, 1))
            ' The header names come from the table, not from the grid's defaults.
            Assert.Equal("Maximum temperature", objMain.dgvTable.Columns(3).HeaderText)
            ' The chart form is found among all open forms; Contains needs one series whose Y
            ' values join as "25,26".
            objMain.btnGraph.PerformClick()
            Dim objChart As Dundas.Charting.WinControl.Chart = System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).SelectMany(Function(f) f.Controls.Cast(Of System.Windows.Forms.Control)).OfType(Of Dundas.Charting.WinControl.Chart).Single
            Assert.Contains("25,26", objChart.Series.Cast(Of Dundas.Charting.WinControl.Series).Select(Function(series) String.Join(",", series.Points.Select(Function(p) p.YValues(0)))))
            objChart.FindForm.Close()
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheLightTableShowsItsDaysAndSetChangesTheController()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            ScanHouseFile(102)
            objMain.lstHouses.SelectedIndex = 0
            OpenMenu(objMain, "DEVICE", "Light")
            Assert.StartsWith("10|18:00|False", Row(objMain, 1))
            Assert.Equal("From", objMain.dgvTable.Columns(1).HeaderText)
            ' Day 10 of row 1 becomes 12; reopening reads it back from the controller.
            objMain.dgvTable.Rows(1).Cells(0).Value = "12"
            objMain.btnSet.PerformClick()
            OpenMenu(objMain, "DEVICE", "Light")
            Assert.StartsWith("12|18:00|False", Row(objMain, 1))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheAlarmsHistoryShowsTheControllersAlarmWithItsText()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            ScanHouseFile(103)
            objMain.lstHouses.SelectedIndex = 0
            OpenMenu(objMain, "HISTORY", "Alarms")
            ' The message keeps its trailing space, as the grid holds it.
            Assert.Equal("1|Low temperature |1|14\12\2026 8:30:0", Row(objMain, 0))
            Assert.Equal("Message", objMain.dgvTable.Columns(1).HeaderText)
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ATableTakesTheHousesPreferencesAsTheyWereSet()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            ScanHouseFile(104)
            objMain.lstHouses.SelectedIndex = 0
            ' Polled first, so the house's preferences are set from the main screen before the
            ' table takes them.
            objMain.PollMainScreen()
            OpenMenu(objMain, "DEVICE", "Light")
            ' The growth day and the silo inventory reach the table under the types it reads them in.
            Assert.DoesNotContain("SetPreferencesValues", File.ReadAllText(Path.Combine(DalnoMex.modConsts.LogsFolder, "DalnoMex.Log")))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheHumidityTreatmentShowsTheControllersDays()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            ScanHouseFile(105)
            objMain.lstHouses.SelectedIndex = 0
            OpenMenu(objMain, "CONTROL", "Humidity Treatment")
            Assert.Equal("7|65|15|5", Row(objMain, 1))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheClockShowsTheControllersDateAndSetChangesItsTime()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            ScanHouseFile(106)
            objMain.lstHouses.SelectedIndex = 0
            OpenMenu(objMain, "MANAGEMENT", "Time And Date")
            Assert.Equal("Date|14-Dec-2026", Row(objMain, 1))
            ' Row 0, cell 1 holds the current time; Set sends the new one and the reopened table
            ' must show it.
            objMain.dgvTable.Rows(0).Cells(1).Value = "09:15"
            objMain.btnSet.PerformClick()
            OpenMenu(objMain, "MANAGEMENT", "Time And Date")
            Assert.Equal("Current time|09:15", Row(objMain, 0))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub EveryMenuOfTheHouseShowsInTheMainWindowAtItsDefaultSize()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            ScanHouseFile(107)
            objMain.lstHouses.SelectedIndex = 0
            ' PerformLayout brings each item's Bounds up to date before they are checked against
            ' the strip's client area.
            objMain.mnuController.PerformLayout()
            Assert.Equal(8, objMain.mnuController.Items.Count)
            ' Passing m.Text names the item that does not fit.
            Assert.All(objMain.mnuController.Items.Cast(Of System.Windows.Forms.ToolStripItem), Sub(m) Assert.True(objMain.mnuController.ClientRectangle.Contains(m.Bounds), m.Text))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

End Class
