Imports CyroTix

''' <summary>
''' Menu items of the Platinum house of stubs/Controller/PlatinumHouse.txt that ended the program
''' when opened from the main window: each now shows its table.
''' </summary>
Public Class PlatinumMenuSweepTests

    ''' <summary>
    ''' Scans house Number on a stand-in holding the tables of the house file (its password left
    ''' out), its commands list with the file's byte changes laid over it.
    ''' </summary>
    Private Shared Sub ScanHouseFile(ByVal Number As Integer)
        Dim strFolder As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until File.Exists(Path.Combine(strFolder, "stubs", "Controller", "PlatinumHouse.txt"))
            strFolder = Path.GetDirectoryName(strFolder.TrimEnd(Path.DirectorySeparatorChar))
        Loop
        Dim arrLines() As String = File.ReadAllLines(Path.Combine(strFolder, "stubs", "Controller", "PlatinumHouse.txt"))
        Dim listTables As List(Of String) = arrLines.Where(Function(l) l.StartsWith("table 4 ") AndAlso Not l.StartsWith("table 4 18 ")).Select(Function(l) l.Substring(8)).ToList
        Dim strCommands As String = listTables.Last(Function(t) t.StartsWith("250 ")).Substring(4)
        For Each strBytes As String In arrLines.Where(Function(l) l.StartsWith("bytes 4 250 "))
            Dim arrFields() As String = strBytes.Split(" "c)
            Dim intOffset As Integer = CInt(arrFields(3)) * 2
            strCommands = strCommands.PadRight(intOffset + arrFields(4).Length, "0"c).Remove(intOffset, arrFields(4).Length).Insert(intOffset, arrFields(4))
        Next
        listTables.Add("250 " & strCommands)
        Assert.Equal(1, PlatinumHouseTests.ScanPlatinumHouse(Number, 0, listTables.ToArray))
    End Sub

    Private Shared Sub OpenMenu(ByVal Main As frmMain, ByVal MenuName As String, ByVal TableName As String)
        Main.mnuController.Items.Cast(Of System.Windows.Forms.ToolStripMenuItem).Single(Function(m) m.Text = MenuName).DropDownItems.Cast(Of System.Windows.Forms.ToolStripMenuItem).Single(Function(m) m.Text = TableName).PerformClick()
    End Sub

    <Fact>
    Public Sub TheStirFanProgramShowsOneRowPerStirFanOfTheHouse()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            ScanHouseFile(80)
            objMain.lstHouses.SelectedIndex = 0
            OpenMenu(objMain, "DEVICE", "Stir Fan Program")
            ' The house connects no stir fan.
            Assert.Equal("Stir Fan Program", objMain.lblTable.Text)
            Assert.Equal(0, objMain.dgvTable.Rows.Count)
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
            ScanHouseFile(81)
            objMain.lstHouses.SelectedIndex = 0
            OpenMenu(objMain, "DEVICE", "Levels Of Ventilation")
            Assert.Equal(30, objMain.dgvTable.Rows.Count)
            Assert.Equal("Difference", objMain.dgvTable.Columns(1).HeaderText)
            Assert.Equal("1|0.5|60|240", String.Join("|", Enumerable.Range(0, 4).Select(Function(c) Convert.ToString(objMain.dgvTable.Rows(0).Cells(c).FormattedValue))))
            ' The fan columns it added to the grid leave with it.
            OpenMenu(objMain, "DEVICE", "Cool Pad")
            Assert.Equal(7, objMain.dgvTable.Columns.Count)
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheWaterOnDemandAndTheWaterAndFeedShowTheControllersDays()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            ScanHouseFile(82)
            objMain.lstHouses.SelectedIndex = 0
            OpenMenu(objMain, "DEVICE", "Water On Demand")
            Assert.Equal(50, objMain.dgvTable.Rows.Count)
            Assert.Equal("1|06:00", String.Join("|", Enumerable.Range(0, 2).Select(Function(c) Convert.ToString(objMain.dgvTable.Rows(0).Cells(c).FormattedValue))))
            OpenMenu(objMain, "DEVICE", "Water And Feed")
            Assert.StartsWith("1|06:00", Row(objMain, 0))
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
            ScanHouseFile(83)
            objMain.lstHouses.SelectedIndex = 0
            OpenMenu(objMain, "DEVICE", "Foggers")
            Assert.Equal("1|06:00|18:00|70|10|50", Row(objMain, 0))
            OpenMenu(objMain, "DEVICE", "Natural Program")
            Assert.StartsWith("To Day|40|", Row(objMain, 2))
            OpenMenu(objMain, "DEVICE", "Cool Pad")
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
            ScanHouseFile(84)
            objMain.lstHouses.SelectedIndex = 0
            OpenMenu(objMain, "SERVICE", "Feed Calibration")
            OpenMenu(objMain, "SERVICE", "Feeders And Drinkers")
            Assert.Equal("7", Row(objMain, 1))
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
            ScanHouseFile(85)
            objMain.lstHouses.SelectedIndex = 0
            OpenMenu(objMain, "MANAGEMENT", "Bird Inventory")
            ' Initial birds, and those left after the dead, culled and moved.
            Assert.EndsWith("|10000|9000|19000", Row(objMain, 3))
            Assert.EndsWith("|9994|8995|18989", Row(objMain, 8))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    Private Shared Function Row(ByVal Main As frmMain, ByVal Index As Integer) As String
        Return String.Join("|", Main.dgvTable.Rows(Index).Cells.Cast(Of System.Windows.Forms.DataGridViewCell).Select(Function(c) Convert.ToString(c.FormattedValue)))
    End Function

End Class
