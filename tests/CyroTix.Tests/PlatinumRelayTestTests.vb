Imports CyroTix

''' <summary>
''' The relay test of a Platinum house, opened from its TEST menu: one relay picture per relay of the
''' house's relay card, on or off as the controller's main screen outputs say.
''' </summary>
Public Class PlatinumRelayTestTests

    ''' <summary>
    ''' The main screen in Ralsator's layout 8 with relays 1 and 3 on, or with relay 2 on: output n at byte 29 + n.
    ''' </summary>
    Private Shared ReadOnly RELAYS_1_3 As String = New String("0"c, 60) & "01000100"
    Private Shared ReadOnly RELAY_2 As String = New String("0"c, 60) & "00010000"

    Private Shared Function RelayPicture(ByVal Window As System.Windows.Forms.Form, ByVal Relay As Integer) As Integer
        Return CType(Window.Controls.Find("Relay" & Relay, True).Single, System.Windows.Forms.Label).ImageIndex
    End Function

    <Fact>
    Public Sub TheRelayTestShowsEachRelayOfTheCardAsTheControllerHasIt()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            modGlobals.g_objRelaysTest = Nothing
            Assert.Equal(1, PlatinumHouseTests.ScanPlatinumHouse(39, 0, "121/8 " & RELAYS_1_3))
            objMain.lstHouses.SelectedIndex = 0
            objMain.mnuController.Items.Cast(Of System.Windows.Forms.ToolStripMenuItem).Single(Function(m) m.Text = "TEST").DropDownItems.Cast(Of System.Windows.Forms.ToolStripMenuItem).Single(Function(m) m.Text = "Switches And Relays").PerformClick()
            Dim objHouse As BasePlatinumController = mySite.current_node.Value
            objHouse.ReadRelayTest()
            Dim objWindow As System.Windows.Forms.Form = System.Windows.Forms.Application.OpenForms.OfType(Of frmRelaysLayout).Single
            ' The house's relay card has 8 relays.
            Assert.Equal(8, Enumerable.Range(1, 9).Count(Function(i) objWindow.Controls.Find("Relay" & i, True).Length > 0))
            Assert.Equal({1, 0, 1, 0}, {RelayPicture(objWindow, 1), RelayPicture(objWindow, 2), RelayPicture(objWindow, 3), RelayPicture(objWindow, 8)})

            ' The controller switches relays: the next refresh shows it.
            Controller.Program.LoadSettingsLine("table 39 121/8 " & RELAY_2)
            objHouse.ReadRelayTest()
            Assert.Equal({0, 1, 0}, {RelayPicture(objWindow, 1), RelayPicture(objWindow, 2), RelayPicture(objWindow, 3)})
            objWindow.Close()
        Finally
            ApplicationTimersClassObj.relaysTableTimer.Stop()
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ClosingTheRelayTestWindowEndsTheRelayTest()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            Assert.Equal(1, PlatinumHouseTests.ScanPlatinumHouse(38, 0, "121/8 " & RELAYS_1_3))
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "TEST", "Switches And Relays")
            Assert.True(ApplicationTimersClassObj.relaysTableTimer.Enabled)
            System.Windows.Forms.Application.OpenForms.OfType(Of frmRelaysLayout).Single.Close()
            ' The relays are read no more, and the status line no longer says data is sent.
            Assert.False(ApplicationTimersClassObj.relaysTableTimer.Enabled)
            Assert.Equal("", objMain.lblMessage.Text)
        Finally
            ApplicationTimersClassObj.relaysTableTimer.Stop()
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheRelayTestReadsThroughTheNewLinkAfterConnectAgain()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            modGlobals.g_objRelaysTest = Nothing
            Assert.Equal(1, PlatinumHouseTests.ScanPlatinumHouse(49, 0, "121/8 " & RELAYS_1_3))
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "TEST", "Switches And Relays")
            Dim objOldWindow As System.Windows.Forms.Form = System.Windows.Forms.Application.OpenForms.OfType(Of frmRelaysLayout).Single
            ' The stand-in stops, which closes the link, and Connect again (as btnConnect does) makes a new link and new controllers.
            CType(GetType(Communication.CommunicationManager).GetProperty("m_objTransporter", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(modScan.CommunicationManagerObj), Communication.ITransport).Disconnect()
            objMain.lstHouses.Items.Clear()
            Assert.True(modScan.ConnectToFarm())
            ' The old house's relay test window, left open, goes with its house, and its relay test with it.
            Assert.True(objOldWindow.IsDisposed)
            Assert.False(ApplicationTimersClassObj.relaysTableTimer.Enabled)
            Assert.Equal(1, modScan.ScanHouses(49, 49))
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "TEST", "Switches And Relays")
            CType(mySite.current_node.Value, BasePlatinumController).ReadRelayTest()
            Dim objWindow As System.Windows.Forms.Form = System.Windows.Forms.Application.OpenForms.OfType(Of frmRelaysLayout).Single
            Assert.Equal({1, 0, 1}, {RelayPicture(objWindow, 1), RelayPicture(objWindow, 2), RelayPicture(objWindow, 3)})
            objWindow.Close()
        Finally
            ApplicationTimersClassObj.relaysTableTimer.Stop()
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

End Class
