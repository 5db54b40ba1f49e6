Imports CyroTix

''' <summary>
''' The relay status a devices table puts under its grid names the relay card's type in the language's text.
''' </summary>
Public Class PlatinumRelayStatusTests

    <Fact>
    Public Sub TheRelayLayoutNamesANormallyOpenRelayCardUnderItsGrid()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            ' The house file's cards, its relay card (slot 1, 8 relays) of sub type 1, normally open.
            PlatinumMenuTablesTests.ScanHouseFile(241, "230 03070100080100010200080000040300040000")
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "INSTALLATION", "Relay Layout")
            objMain.dgvTable.CurrentCell = objMain.dgvTable(1, 0)
            Assert.StartsWith("Normally Open", CStr(objMain.dgvDownGrid(0, 0).Value))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

End Class
