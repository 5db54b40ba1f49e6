Imports CyroTix

''' <summary>
''' Platinum menu tables of stubs/Controller/PlatinumHouse.txt that read related tables: each related
''' table takes the version and size the house's commands list gives its command, and is read with it.
''' </summary>
Public Class PlatinumRelatedTablesTests

    ''' <summary>
    ''' The value shown beside the grid row named Name.
    ''' </summary>
    Friend Shared Function Value(ByVal Main As frmMain, ByVal Name As String) As String
        Return Convert.ToString(Main.dgvTable.Rows.Cast(Of System.Windows.Forms.DataGridViewRow).First(Function(r) Convert.ToString(r.Cells(0).Value) = Name).Cells(1).FormattedValue)
    End Function

    Private Shared Function LoggedErrors() As String()
        Return File.ReadAllLines(Path.Combine(DalnoMex.modConsts.LogsFolder, "DalnoMex.Log")).Where(Function(l) l.StartsWith("[ERROR MSG:]") AndAlso Not l.Contains("[Module: MyCol]")).ToArray
    End Function

    <Fact>
    Public Sub TheSystemParametersShowTheirRelatedTablesAndSetChangesTheController()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(110)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "CONTROL", "System Parameters")
            Assert.Equal("5", Value(objMain, "Humidity Hyst"))
            Assert.Equal("10", Value(objMain, "Max levels"))
            Assert.Equal("None", Value(objMain, "Device Id"))
            ' A related table of the same class reads its own command (141).
            Assert.Equal("30", Value(objMain, "Inlet 2 Day"))
            ' The alarm setting has rows in the version its command has in the commands list (2).
            Assert.Equal("No", Value(objMain, "Advanced"))
            Assert.Empty(LoggedErrors())
            objMain.dgvTable.Rows.Cast(Of System.Windows.Forms.DataGridViewRow).First(Function(r) Convert.ToString(r.Cells(0).Value) = "Humidity Hyst").Cells(1).Value = "7"
            objMain.btnSet.PerformClick()
            PlatinumMenuTablesTests.OpenMenu(objMain, "CONTROL", "System Parameters")
            Assert.Equal("7", Value(objMain, "Humidity Hyst"))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheCommunicationShowsTheControllersAddressAndItsDimmerChannels()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(111)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "INSTALLATION", "Communication")
            Assert.Equal("9600", Value(objMain, "Communication 0"))
            Assert.Equal("4", Value(objMain, "Communication 1"))
            Assert.Equal("NONE", Value(objMain, "Channel 3"))
            Assert.Empty(LoggedErrors())
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

End Class
