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
        ' The message is a modal box: keep its text and close it as soon as it shows.
        Dim objTimer As New System.Windows.Forms.Timer With {.Interval = 200}
        AddHandler objTimer.Tick, Sub()
                                      For Each objForm As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToList
                                          If objForm.GetType.Name.Contains("MessageBox") Then
                                              listMessages.Add(CStr(objForm.GetType.GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(objForm)))
                                              objForm.Close()
                                          End If
                                      Next
                                  End Sub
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

End Class
