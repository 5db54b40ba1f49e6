Imports CyroTix

''' <summary>
''' SCALE > Silo/Auger Layout of the Platinum house of stubs/Controller/PlatinumHouse.txt.
''' </summary>
Public Class PlatinumSiloAugerTests

    <Fact>
    Public Sub TheSiloAugerLayoutShowsARowPerSiloOfTheHouse()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(190)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "SCALE", "Silo/Auger Layout")
            ' The house's Silo group (an output group) holds 4 silos; command 215 links none to an auger.
            Assert.Equal({"Silo1|None|0", "Silo2|None|0", "Silo3|None|0", "Silo4|None|0"}, objMain.dgvTable.Rows.Cast(Of System.Windows.Forms.DataGridViewRow).Select(Function(r) String.Join("|", Enumerable.Range(0, 3).Select(Function(c) Convert.ToString(r.Cells(c).FormattedValue)))))
            Assert.Empty(PlatinumHistoryAndServiceTests.LoggedFaults(190))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

End Class
