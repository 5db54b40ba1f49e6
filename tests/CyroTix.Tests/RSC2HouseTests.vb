' Drives RSC2 broiler and breeder houses through cController and the main window against
' Controller.Program, checking the bytes each table returns and what its grid shows. AddToStandIn
' feeds extra settings lines to Controller.Program. ScanBreeder builds a breeder beside a broiler
' scanned one number below it. Opened reaches a table directly, and MenuItem reaches one by a menu
' click. Each test scans before it selects a house or clicks a menu, and ends with
' modScan.Disconnect in Finally so the next test starts unconnected.
Imports CyroTix

''' <summary>
''' The tables of RSC2 houses (broiler, breeder) as cControl_RSC2 and the main window open them from
''' the menu on the controller stand-in: the control tables, Flock Set, the table after the curve,
''' the history and its graph, and Set while offline.
''' </summary>
Public Class RSC2HouseTests

    ''' <summary>
    ''' Lines use the settings syntax of Controller.Program, such as controller N ..., table N
    ''' command hex and history N command size records. They go through a temp file because
    ''' LoadSettings takes a path.
    ''' </summary>
    Friend Shared Sub AddToStandIn(ParamArray Lines() As String)
        Dim strSettings As String = Path.GetTempFileName()
        File.WriteAllLines(strSettings, Lines)
        Controller.Program.LoadSettings(strSettings)
    End Sub

    ''' <summary>
    ''' A breeder beside the broiler the house tests play: its scales follow curves 2 and 3.
    ''' </summary>
    Friend Shared Function ScanBreeder(ByVal Number As Integer, ParamArray Tables() As String) As cController
        ' The broiler one number below is scanned first, so in lstHouses the broiler sits at index
        ' 0 and the breeder at index 1, which the menu tests rely on.
        Assert.Equal(1, CyroTixHouseTests.ScanRSC2House(Number - 1))
        ' MAIN_SCREEN loses its last six hex digits (three bytes) and ends in 00 02 03 instead:
        ' the bytes that give the scale curves 2 and 3 named in the summary.
        Dim strMainScreen As String = CyroTixHouseTests.MAIN_SCREEN.Substring(0, CyroTixHouseTests.MAIN_SCREEN.Length - 6) & "000203"
        ' Command 20 is the type and weight unit table a house must read to load, and command 10
        ' carries the altered main screen. Each extra table string is prefixed with this house's
        ' number.
        AddToStandIn({String.Format("controller {0} 11 1 1 little", Number), String.Format("table {0} 20 0B00", Number), String.Format("table {0} 10 {1}", Number, strMainScreen)}.Concat(Tables.Select(Function(t) String.Format("table {0} {1}", Number, t))).ToArray)
        ' Scanning from Number to Number must find exactly this one house.
        Assert.Equal(1, modScan.ScanHouses(Number, Number))
        ' Setting current_node here makes later calls on mySite.current_node act on the breeder
        ' that is returned.
        mySite.current_node = mySite.Node(Number)
        Return mySite.current_node.Value
    End Function

    Private Shared Function MenuItem(ByVal Main As frmMain, ByVal Menu As String, ByVal Item As String) As Windows.Forms.ToolStripItem
        ' Single throws if the top menu or the item is missing or repeated, so a changed menu
        ' fails the test instead of clicking the wrong item.
        Return Main.mnuController.Items.Cast(Of Windows.Forms.ToolStripMenuItem).Single(Function(m) m.Text = Menu).DropDownItems.Cast(Of Windows.Forms.ToolStripItem).Single(Function(m) m.Text = Item)
    End Function

    ''' <summary>
    ''' The table cControl_RSC2 opens for a CONTROL entry, as read from the controller.
    ''' </summary>
    Private Shared Function Opened(ByVal House As cController, ByVal Key As String) As String
        ' Clearing TableObj first means that a key which opens nothing leaves Nothing, and the
        ' next line then throws instead of returning an earlier call's table.
        modGlobals.TableObj = Nothing
        ' The key is passed as both the menu item and the table name, with no grid event handlers.
        House.SetReferenceToRequestedControllerTable("CONTROL", Key, Key, New List(Of DalnoMex.TableGridEventsHandlerDefinition))
        Return modGlobals.TableObj.ConvertTableBufferToHexString
    End Function

    ''' <summary>
    ''' Manual range mode, then broiler, scale 1 and scale 2 upper and lower limits.
    ''' </summary>
    Private Const RANGES As String = "01" & "6400" & "3200" & "C800" & "9600" & "2C01" & "FA00"

    <Fact>
    Public Sub TheCurveReferenceRangeAndWeighingTablesReadWhatTheControllerHolds()
        ' Holds 450 UShort values in the machine's byte order (little-endian on usual hardware),
        ' 40 rising by 20 a day. Day 0 gives 40, 2800, and day 1 gives 60, 3C00, so the string is
        ' 1800 hex digits.
        Dim strCurve As String = String.Concat(Enumerable.Range(0, 450).Select(Function(d) BitConverter.ToString(BitConverter.GetBytes(CUShort(40 + d * 20))).Replace("-", "")))
        ' Each entry is a command number followed by the hex returned for it. Both curve commands
        ' carry the same curve, so either can be checked against strCurve.
        Dim strTables() As String = {"29 00600645", "32 " & strCurve, "33 " & strCurve, "35 0A14", "36 68013804", "37 " & RANGES}
        Dim objMain As New frmMain
        Try
            Assert.Equal(1, CyroTixHouseTests.ScanRSC2House(51, strTables))
            Dim objBroiler As cController = mySite.current_node.Value
            ' The main screen is read first; it holds the curve numbers, which Reference and the
            ' curve items follow.
            objBroiler.ReadAndDisplayMainScreenData()
            ' The broiler follows curve 1 (Cobb 500): Reference opens the curve reference.
            Assert.Equal("00" & "00600645", Opened(objBroiler, "Reference"))
            ' Every expected buffer starts with 00, the byte the message assembly leaves empty,
            ' followed by the returned hex unchanged.
            Assert.Equal("00" & strCurve, Opened(objBroiler, "Curve"))
            Assert.Equal("00" & "0A14", Opened(objBroiler, "Active Range"))
            Assert.Equal("00" & RANGES, Opened(objBroiler, "Range Mode"))

            ' Breeder 53 also scans broiler 52 with the same tables, so only items specific to the
            ' breeder are checked on it.
            Dim objBreeder As cController = ScanBreeder(53, strTables)
            objBreeder.ReadAndDisplayMainScreenData()
            Assert.Equal("00" & "68013804", Opened(objBreeder, "Weighting Time"))
            Assert.Equal("00" & strCurve, Opened(objBreeder, "Curve Scale 2"))
        Finally
            modScan.Disconnect()
            ' The window is never shown in this test, and Dispose releases it.
            objMain.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub FlockSetOnABreederChangesOnlyTheGrowthDay()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            ' Day 21, scale 1 female, scale 2 male.
            Dim objHouse As cController = ScanBreeder(55, "21 15000102")
            ' Index 1 is the breeder, listed after the broiler that ScanBreeder scans first.
            objMain.lstHouses.SelectedIndex = 1
            MenuItem(objMain, "CONTROL", "Flock").PerformClick()
            ' Rows 1 and 2 name the two scales' sexes, read from the bytes after the day.
            Assert.Equal({"Female", "Male"}, {CStr(objMain.dgvTable.Rows(1).Cells(1).Value), CStr(objMain.dgvTable.Rows(2).Cells(1).Value)})
            ' Row 0 is the growth day; 40 goes out as 0x0028, which is 2800 little-endian.
            objMain.dgvTable.Rows(0).Cells(1).Value = "40"
            objMain.btnSet.PerformClick()
            ' What Set hands to the controller after the send (the curves of system parameters only).
            objHouse.UpdateVariables()

            ' Reopening reads Flock again, showing what Set stored: day 21 (1500) became 40
            ' (2800), while the sex bytes 0102 stay unchanged.
            MenuItem(objMain, "CONTROL", "Flock").PerformClick()
            Assert.Equal("00" & "2800" & "0102", modGlobals.TableObj.ConvertTableBufferToHexString)
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ATableOpenedAfterTheCurveCanBeEdited()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            Assert.Equal(1, CyroTixHouseTests.ScanRSC2House(57, "22 D00201"))
            objMain.lstHouses.SelectedIndex = 0
            MenuItem(objMain, "CONTROL", "Curve").PerformClick()
            ' Curve opens read-only; System, opened straight after, must not keep that state, as
            ' the next assert checks.
            Assert.True(objMain.dgvTable.ReadOnly)
            MenuItem(objMain, "CONTROL", "System").PerformClick()
            Assert.False(objMain.dgvTable.ReadOnly)
            Assert.Equal("lb", CStr(objMain.dgvTable.Rows(1).Cells(1).Value))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub HistoryMenuShowsTheControllersRecordsAndGraphDrawsThem()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            ' A unique folder under the temp path keeps this run's history apart from any other
            ' run's.
            DalnoMex.modConsts.HistoryFolder = Path.Combine(Path.GetTempPath(), "RSC2House" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
            ' Two records of 14 bytes: index, day, weight (g), count, SD, gain, CV, uniformity.
            Assert.Equal(1, CyroTixHouseTests.ScanRSC2House(58, "24 0200"))
            ' Each record is 14 bytes. The first reads day 0x0013 = 19, weight 0x079E = 1950
            ' (shown as 1.950) and uniformity 0x55 = 85. The second record's weight is 0x0802 =
            ' 2050, shown as 2.050.
            AddToStandIn("history 58 25 14 010013009E072800780064000855 0200140002082900780064000856")
            objMain.lstHouses.SelectedIndex = 0
            MenuItem(objMain, "HISTORY", "History").PerformClick()
            Assert.Equal(2, objMain.dgvTable.Rows.Count)
            Assert.Equal({"19", "1.950", "85"}, {0, 1, 2}.Select(Function(c) CStr(objMain.dgvTable.Rows(0).Cells(c).Value)))
            Assert.Equal("2.050", CStr(objMain.dgvTable.Rows(1).Cells(1).Value))

            ' Graph is enabled once the history holds records; clicking it opens frmChart, found
            ' by its type name among the open forms.
            Assert.True(objMain.btnGraph.Enabled)
            objMain.btnGraph.PerformClick()
            Dim frmChart As Windows.Forms.Form = Windows.Forms.Application.OpenForms.Cast(Of Windows.Forms.Form).Single(Function(f) f.GetType.Name = "frmChart")
            Try
                Dim objChart As Object = frmChart.Controls.Cast(Of Windows.Forms.Control).Single(Function(c) c.GetType.Name = "Chart")
                ' The chart and its series are reached late-bound, with one point per history
                ' record.
                Assert.Equal(2, CInt(objChart.Series("AverageWeights").Points.Count))
            Finally
                ' Closed in its own Finally, so a failed count does not leave the chart open for
                ' later tests.
                frmChart.Close()
            End Try
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub SetOnAHouseOpenedOfflineSendsNothingAndSaysSo()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            ' Offline templates go to a fresh temp folder, so only this test's house is found
            ' offline.
            DalnoMex.modConsts.OfflineFolder = Path.Combine(Path.GetTempPath(), "RSC2House" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
            Assert.Equal(1, CyroTixHouseTests.ScanRSC2House(59, "21 1600"))
            objMain.lstHouses.SelectedIndex = 0
            ' Flock is opened while connected so that it can be opened again from the offline
            ' template.
            MenuItem(objMain, "CONTROL", "Flock").PerformClick()
            objMain.btnOffline.PerformClick()
            MenuItem(objMain, "CONTROL", "Flock").PerformClick()
            objMain.btnSet.PerformClick()
            ' The expected text comes from Language, so the check holds in any language.
            Assert.Equal(Language("COMMON_Offline_Not_Sent"), objMain.lblMessage.Text)
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

End Class
