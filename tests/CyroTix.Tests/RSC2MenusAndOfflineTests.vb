' Checks through the main window that the menus follow each RSC2 house's type and that a scrolled
' history grid can still be drawn after the house changes. Also checks how offline mode lists and
' fills houses from the templates kept while connected. Items lists the texts in a top menu's
' drop-down, and the houses come from the ScanBreeder, CyroTixHouseTests and
' PlatinumMenuTablesTests helpers. Each offline test points OfflineFolder at its own temp folder,
' opens a table while connected, and only then clicks btnOffline; each test ends with Disconnect
' and Close in Finally.
Imports CyroTix

''' <summary>
''' RSC2 houses offer the menu items of their own type; a scrolled history grid stays drawable when
''' another house is chosen; a house opened offline comes under its own number with its own values,
''' and a table its template does not hold shows none.
''' </summary>
Public Class RSC2MenusAndOfflineTests

    ''' <summary>
    ''' Single throws on a missing or repeated top menu; item order is kept, so the asserts check
    ''' order as well as membership.
    ''' </summary>
    Private Shared Function Items(ByVal Main As frmMain, ByVal Menu As String) As String()
        Return Main.mnuController.Items.Cast(Of Windows.Forms.ToolStripMenuItem).Single(Function(m) m.Text = Menu).DropDownItems.Cast(Of Windows.Forms.ToolStripItem).Select(Function(m) m.Text).ToArray
    End Function

    <Fact>
    Public Sub BroilerAndBreederHousesOfferTheItemsOfTheirType()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            ' Scans broiler 160 and breeder 161, so index 0 is the broiler and index 1 the
            ' breeder.
            RSC2HouseTests.ScanBreeder(161, "36 68013804")
            objMain.lstHouses.SelectedIndex = 0
            Assert.Equal({"Flock", "System", "System Parameter", "Curve", "Reference", "Active Range", "Range Mode"}, Items(objMain, "CONTROL"))
            objMain.lstHouses.SelectedIndex = 1
            ' The breeder's two scales split Curve and Reference into one item per scale and add
            ' Weighting Time.
            Assert.Equal({"Flock", "System", "System Parameter", "Curve Scale 1", "Curve Scale 2", "Reference Scale1", "Reference Scale2", "Weighting Time", "Active Range", "Range Mode"}, Items(objMain, "CONTROL"))
            PlatinumMenuTablesTests.OpenMenu(objMain, "CONTROL", "Weighting Time")
            ' The bytes of command 36 come back unchanged after the leading empty byte.
            Assert.Equal("00" & "68013804", modGlobals.TableObj.ConvertTableBufferToHexString)
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ChoosingAnotherHouseAfterScrollingAHistoryLeavesTheGridDrawable()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            RSC2HouseTests.ScanBreeder(163)
            ' ScanBreeder(163) leaves broiler 162 at index 0; its command 24 and two 14-byte
            ' history records are added to Controller.Program afterwards.
            RSC2HouseTests.AddToStandIn("table 162 24 0200", "history 162 25 14 010013009E072800780064000855 0200140002082900780064000856")
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "HISTORY", "History")
            ' A narrow grid scrolled to its last column, as two clicks on its scroll bar leave it.
            objMain.dgvTable.Width = 120
            ' Making the last cell current scrolls the 120-pixel grid to its last column.
            objMain.dgvTable.CurrentCell = objMain.dgvTable.Rows(0).Cells(objMain.dgvTable.Columns.Count - 1)
            ' Switching to the breeder changes the grid while it is still scrolled.
            objMain.lstHouses.SelectedIndex = 1
            ' The empty grid paints as the window would.
            Using bmp As New Drawing.Bitmap(objMain.dgvTable.Width, objMain.dgvTable.Height)
                ' No assert follows, so the test fails only if painting throws.
                objMain.dgvTable.DrawToBitmap(bmp, New Drawing.Rectangle(0, 0, bmp.Width, bmp.Height))
            End Using
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AHouseOpenedOfflineComesUnderItsOwnNumberWithItsOwnValues()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            DalnoMex.modConsts.OfflineFolder = Path.Combine(Path.GetTempPath(), "RSC2Offline" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
            ' Two broilers of one type and version, growth days 21 and 22: the second is kept last.
            For Each intHouse As Integer In {164, 165}
                ' intHouse - 143 gives day 21 for house 164 and day 22 for house 165, written as
                ' 1500 and 1600.
                CyroTixHouseTests.ScanRSC2House(intHouse, String.Format("21 {0:X2}00", intHouse - 143))
                objMain.lstHouses.SelectedIndex = 0
                PlatinumMenuTablesTests.OpenMenu(objMain, "CONTROL", "Flock")
                modScan.Disconnect()
            Next
            ' Both houses share one type and version, so offline mode must tell them apart by
            ' number.
            objMain.btnOffline.PerformClick()
            Assert.Equal(Language("COMMON_house") & " 165", CStr(objMain.lstHouses.Items(0)))
            PlatinumMenuTablesTests.OpenMenu(objMain, "CONTROL", "Flock")
            ' Row 0 of Flock is the growth day: 22 for house 165, not house 164's 21.
            Assert.Equal("22", CStr(objMain.dgvTable.Rows(0).Cells(1).Value))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub APlatinumTableNotKeptForOfflineLeavesTheProgramRunning()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            DalnoMex.modConsts.OfflineFolder = Path.Combine(Path.GetTempPath(), "RSC2Offline" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
            ' A Platinum house, on which only Humidity Treatment is opened while connected.
            PlatinumMenuTablesTests.ScanHouseFile(166)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "CONTROL", "Humidity Treatment")
            objMain.btnOffline.PerformClick()
            Assert.Equal(Language("COMMON_house") & " 166", CStr(objMain.lstHouses.Items(0)))
            ' Temperature Curve was never opened while connected, so offline it gives the
            ' COMMON_Offline_No_Table message and a grid with no columns.
            PlatinumMenuTablesTests.OpenMenu(objMain, "CONTROL", "Temperature Curve")
            Assert.Equal(Language("COMMON_Offline_No_Table"), objMain.lblMessage.Text)
            Assert.Equal(0, objMain.dgvTable.Columns.Count)
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

End Class
