Imports CyroTix

''' <summary>
''' The device group check of a Platinum house (cControl_PlatinumPro.CheckRelayGroupExisiting): a DEVICE
''' item opens its table where the house connects the item's devices, and gives its message where it
''' connects none.
''' </summary>
Public Class PlatinumDeviceGroupTests

    <Fact>
    Public Sub TheLightOpensWhereALightIsConnectedAndGivesItsMessageWhereNoneIs()
        Dim objMain As New frmMain
        Dim listMessages As New List(Of String)
        Dim objTimer As System.Windows.Forms.Timer = PlatinumMenuTablesTests.CatchMessages(listMessages)
        Try
            objMain.Show()
            objTimer.Start()
            ' The house file connects Light 1 to relay 2 (its device map, command 233).
            PlatinumMenuTablesTests.ScanHouseFile(180)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "DEVICE", "Light")
            Assert.Equal("Light 1", objMain.dgvTable.Columns(2).HeaderText)
            modScan.Disconnect()
            ' A house with no device map connects nothing.
            Assert.Equal(1, PlatinumHouseTests.ScanPlatinumHouse(181, 0))
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "DEVICE", "Light")
            Assert.Equal({"Message Light"}, listMessages)
            Assert.Equal("", objMain.lblTable.Text)
        Finally
            objTimer.Dispose()
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ADeviceIDFromTheGroupIDCarriesTheDeviceIOTypeAsFromTheGroupName()
        Dim objManager = PlatinumProTests.GroupsManager("Light", 2, 0)
        Assert.Equal(objManager.ToDeviceID("Light", 2S, DalnoMex.DeviceIOType.Output), objManager.ToDeviceID(40S, 2S, DalnoMex.DeviceIOType.Output))
    End Sub

End Class
