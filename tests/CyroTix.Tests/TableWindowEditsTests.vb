''' <summary>
''' The table window joins the tables' own cell checks and grid events: an edited cell is checked by its
''' table when its edit ends, a click on a fan cell of the levels steps its mode, and Graph waits for a
''' table of the house chosen.
''' </summary>
Public Class TableWindowEditsTests

    ''' <summary>
    ''' Types Text into the table grid's cell and ends the edit, as a user does.
    ''' </summary>
    Private Shared Sub EditCell(ByVal Main As frmMain, ByVal Column As Integer, ByVal Row As Integer, ByVal Text As String)
        Main.dgvTable.CurrentCell = Main.dgvTable(Column, Row)
        Main.dgvTable.BeginEdit(False)
        Main.dgvTable.EditingControl.Text = Text
        Main.dgvTable.EndEdit()
    End Sub

    <Fact>
    Public Sub LettersTypedIntoACO2TreatmentCellArePutBackWhenItsEditEnds()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(201)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "CONTROL", "CO2 Treatment")
            ' Day 1's Stop Value, 2500.
            EditCell(objMain, 2, 0, "abc")
            Assert.Equal("2500", CStr(objMain.dgvTable(2, 0).Value))
            ' Time And Date takes no time past 23:59.
            PlatinumMenuTablesTests.OpenMenu(objMain, "MANAGEMENT", "Time And Date")
            Dim strTime As String = CStr(objMain.dgvTable(1, 0).Value)
            EditCell(objMain, 1, 0, "25:99")
            Assert.Equal(strTime, CStr(objMain.dgvTable(1, 0).Value))
            ' A cell left in edit when a menu item opens another table is checked by its own table.
            objMain.dgvTable.BeginEdit(False)
            objMain.dgvTable.EditingControl.Text = "25:99"
            PlatinumMenuTablesTests.OpenMenu(objMain, "CONTROL", "CO2 Treatment")
            Assert.Equal("2500", CStr(objMain.dgvTable(2, 0).Value))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AClickOnAFanCellOfTheLevelsStepsItsModeAndSetSendsIt()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(202)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "DEVICE", "Levels Of Ventilation")
            Dim objPicture As Object = objMain.dgvTable(4, 0).Value
            ' Level 1's Exhaust Fan1 (Continues) is clicked, as the grid raises it.
            GetType(Windows.Forms.DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(objMain.dgvTable, {New Windows.Forms.DataGridViewCellEventArgs(4, 0)})
            Assert.NotSame(objPicture, objMain.dgvTable(4, 0).Value)
            objMain.btnSet.PerformClick()
            PlatinumMenuTablesTests.OpenMenu(objMain, "DEVICE", "Levels Of Ventilation")
            ' Level 1 (0.5, 60, 240), its fan now in Cycle (2).
            Assert.Contains("0000003F3C00F000" & "0500000202", CStr(modGlobals.TableObj.ConvertTableBufferToHexString))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AnRSC2FlockPutsLettersBackAndGraphIsDisabledAfterAnotherHouseIsChosen()
        Dim objMain As New frmMain
        Dim listMessages As New List(Of String)
        Dim objTimer As System.Windows.Forms.Timer = PlatinumMenuTablesTests.CatchMessages(listMessages)
        Try
            objMain.Show()
            RSC2HouseTests.ScanBreeder(204)
            objMain.lstHouses.SelectedIndex = 0
            ' The broiler's Flock puts letters in its growth day back.
            PlatinumMenuTablesTests.OpenMenu(objMain, "CONTROL", "Flock")
            Dim strDay As String = CStr(objMain.dgvTable(1, 0).Value)
            objTimer.Start()
            EditCell(objMain, 1, 0, "abc")
            objTimer.Stop()
            Assert.Empty(listMessages)
            Assert.Equal(strDay, CStr(objMain.dgvTable(1, 0).Value))
            ' A day past 999 gets the limits' message, and the cell is painted again with the day put back.
            Dim strPainted As String = Nothing
            AddHandler objMain.dgvTable.CellPainting, Sub(sender, e) If e.RowIndex = 0 AndAlso e.ColumnIndex = 1 Then strPainted = CStr(e.FormattedValue)
            objTimer.Start()
            EditCell(objMain, 1, 0, "1500")
            objTimer.Stop()
            objMain.dgvTable.Update()
            Assert.Single(listMessages)
            Assert.Equal(strDay, strPainted)
            PlatinumMenuTablesTests.OpenMenu(objMain, "HISTORY", "History")
            Assert.True(objMain.btnGraph.Enabled)
            objMain.lstHouses.SelectedIndex = 1
            Assert.False(objMain.btnGraph.Enabled)
        Finally
            objTimer.Dispose()
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheRelayLayoutShowsTheChosenRelaysCardAndNumberInItsLowerGrid()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(206)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "INSTALLATION", "Relay Layout")
            ' Relay 1's row, its Function cell; the relay card counts its relays from 1.
            objMain.dgvTable.CurrentCell = objMain.dgvTable(1, 0)
            Assert.EndsWith("Card:1 Relay:1", CStr(objMain.dgvDownGrid(0, 0).Value))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub FeedInventoryShowsItsTotalsAndActiveBinsInItsLowerGridAndLightShowsNone()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(207)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "MANAGEMENT", "Feed Inventory")
            Dim funcRow As Func(Of Integer, String) = Function(i) String.Join("|", objMain.dgvDownGrid.Rows(i).Cells.Cast(Of Windows.Forms.DataGridViewCell).Select(Function(c) Convert.ToString(c.Value)))
            Assert.True(objMain.dgvDownGrid.Visible)
            Assert.Equal("|Update Feed|1000|500|0|0", funcRow(0))
            Assert.Equal("|Active|V|V|V|V", funcRow(1))
            PlatinumMenuTablesTests.OpenMenu(objMain, "DEVICE", "Light")
            Assert.False(objMain.dgvDownGrid.Visible)
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AScrolledTableLeavesNeitherItsScrollToTheNextTableNorAnEmptyItemToPaintItsColumns()
        Dim objMain As New frmMain
        Dim enumFlags As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        ' A click on each scroll bar's track, right and down, as a user does; the current cell stays.
        Dim subScroll As Action = Sub()
                                      objMain.dgvTable.Refresh()
                                      For Each strBar As String In {"HorizontalScrollBar", "VerticalScrollBar"}
                                          GetType(Windows.Forms.ScrollBar).GetMethod("LargeIncrement", enumFlags).Invoke(GetType(Windows.Forms.DataGridView).GetProperty(strBar, enumFlags).GetValue(objMain.dgvTable), Nothing)
                                      Next
                                  End Sub
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(233)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "DEVICE", "Cool Pad")
            subScroll()
            PlatinumMenuTablesTests.OpenMenu(objMain, "MANAGEMENT", "Feed Inventory")
            Assert.Equal({0, 0}, {objMain.dgvTable.HorizontalScrollingOffset, objMain.dgvTable.VerticalScrollingOffset})
            subScroll()
            ' Timer Settings leaves the grid empty; it is painted.
            PlatinumMenuTablesTests.OpenMenu(objMain, "CONTROL", "Timer Settings")
            objMain.dgvTable.DrawToBitmap(New Drawing.Bitmap(objMain.dgvTable.Width, objMain.dgvTable.Height), objMain.dgvTable.ClientRectangle)
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

End Class
