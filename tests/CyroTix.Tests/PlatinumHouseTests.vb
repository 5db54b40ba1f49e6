' Scans a Platinum house from the Controller program and checks what the program makes of it: the
' controller type and memory version, the main screen values, the signatures saved for a second
' scan, the password prompt, a curve sent with Set, a command above 255 and a history chart. Each
' test starts the Controller program on a settings file that names the house, its commands list,
' its password and its tables. ScanPlatinumHouse does this setup for every scan here and for other
' test classes. It reads the shared fields m_strRoot and MemoryVersion, so tests that change them
' put them back in Finally.
Imports CyroTix
Imports Communication

''' <summary>
''' A connected Platinum house: the scan finds it on the controller stand-in, asks and checks its
''' password, loads its configuration, shows its main screen, and a table sent with Set changes it.
''' </summary>
Public Class PlatinumHouseTests

    ''' <summary>
    ''' The controller's commands list: count, then command, version and size of each.
    ''' </summary>
    Friend Const COMMANDS As String = "0E00" & "9000052C01" & "6900011800" & "5C00010400" & "04000" & "10C00" & "1200010E00" & "EC00012C01" & "E600018201" & "E70001C200" & "E80001C200" &
                                       "E900010202" & "EA00010202" & "7900012C01" & "1D00016001" & "4200057800"
    ''' <summary>
    ''' Main screen (version 1): no alarm, day 21, average temperature 23.5.
    ''' </summary>
    Private Shared ReadOnly MAIN_SCREEN As String = New String("0"c, 60) & "1500" & New String("0"c, 20) & "2E09"
    ''' <summary>
    ''' Temperature curve (version 1): the leading record, then day 1 at 25, heat 23, cool 28, alarms 20 and 32.
    ''' </summary>
    Friend Shared ReadOnly CURVE As String = New String("0"c, 44) & "0100" & "0000C841" & "0000B841" & "0000E041" & "0000A041" & "00000042"
    ''' <summary>
    ''' When set, the folder the next scans run in (a new one otherwise).
    ''' </summary>
    Friend Shared m_strRoot As String
    ''' <summary>
    ''' The memory version the next scanned house plays.
    ''' </summary>
    Friend Shared MemoryVersion As Integer = 11

    ''' <summary>
    ''' Starts the program's globals over folders of their own, points the farm at a stand-in playing a
    ''' Platinum house as number Number with master password Password, connects and scans that house.
    ''' </summary>
    Friend Shared Function ScanPlatinumHouse(ByVal Number As Integer, ByVal Password As Short, ParamArray Tables() As String) As Integer
        ' With m_strRoot left Nothing, each scan gets a new folder named by a fresh GUID. A test
        ' that sets m_strRoot makes its scans share one folder, so the settings, signatures and
        ' history written by the first scan are found by the next.
        Dim strRoot As String = If(m_strRoot, Path.Combine(Path.GetTempPath(), "PlatinumHouse" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar)
        ' All four folders are set before InitGlobals runs and mySite is cleared, so the scan
        ' starts with no house left from an earlier test.
        DalnoMex.modConsts.SettingFolder = strRoot & "Setting" & Path.DirectorySeparatorChar
        DalnoMex.modConsts.DBFolder = strRoot & "DB" & Path.DirectorySeparatorChar
        DalnoMex.modConsts.LanguageFolder = strRoot & "LanguageFiles" & Path.DirectorySeparatorChar
        DalnoMex.modConsts.LogsFolder = strRoot & "Logs" & Path.DirectorySeparatorChar
        modGlobals.InitGlobals()
        modGlobals.mySite.Clear()
        ' Controller.Program.LoadSettings reads this file line by line. The controller line gives
        ' the house number and MemoryVersion, then "table Number command data" lines give the
        ' commands list, the password, command 230 and the main screen, plus one more line per
        ' entry of Tables, each entry given as "command data".
        Dim strSettings As String = Path.GetTempFileName()
        ' The password is written low byte first: 1234 is &H04D2, so Password And &HFF gives D2
        ' and Password >> 8 gives 04, the "D204" used by the password test.
        File.WriteAllLines(strSettings, {String.Format("controller {0} 23 5 {1} little", Number, MemoryVersion), String.Format("table {0} 250 {1}", Number, COMMANDS),
                                         String.Format("table {0} 18 {1:X2}{2:X2}", Number, Password And &HFF, Password >> 8),
                                         String.Format("table {0} 230 02070100080000010200080000", Number),
                                         String.Format("table {0} 121 {1}", Number, MAIN_SCREEN)}.Concat(Tables.Select(Function(t) String.Format("table {0} {1}", Number, t))))
        ' The settings are loaded before listening starts. StartListening(0) lets the system
        ' choose the port, and the port actually bound is read back from LocalEndpoint into the IP
        ' connection settings the scan uses.
        Controller.Program.LoadSettings(strSettings)
        config_set.comm_set.conn_type = TransportersType.IPType
        config_set.comm_set.IPPort = CType(Controller.Program.StartListening(0).LocalEndpoint, Net.IPEndPoint).Port
        ' The scan runs from Number to Number, so only this house is looked for; callers compare
        ' the returned value with 1.
        Assert.True(modScan.ConnectToFarm())
        Return modScan.ScanHouses(Number, Number)
    End Function

    <Fact>
    Public Sub TheScanMakesAPlatinumHouseWhoseMainScreenShowsTheControllersValues()
        Dim objMain As New frmMain
        Try
            Assert.Equal(1, ScanPlatinumHouse(31, 0))
            Dim objHouse As cController = mySite.current_node.Value
            Assert.Equal("cControl_PlatinumPro", objHouse.GetType.Name)
            Assert.Equal(11, CType(objHouse, BasePlatinumController).CtrlMemoryVersion)
            Assert.NotNull(objHouse.ControllerMenus)
            ' The main screen comes in protocol blocks, one per call.
            Dim enumState As DalnoMex.MainScreenTableReadProcessStates = objHouse.ReadAndDisplayMainScreenData()
            ' One extra call is allowed when the first call returns READING; a main screen that
            ' needs more calls fails the next assertion.
            If enumState = DalnoMex.MainScreenTableReadProcessStates.READING Then enumState = objHouse.ReadAndDisplayMainScreenData()
            Assert.Equal(DalnoMex.MainScreenTableReadProcessStates.DataDisplayed, enumState)
            Dim objValues As DalnoMex.clsMainScreenParametersManager = objHouse.MainScreenParametersManager
            ' Values come from the parameters manager by key and are compared as strings.
            Assert.Equal("21", CStr(objValues.GetItemValueByKey(DalnoMex.MainScreenParametersKeys.Growth_Day)))
            Assert.Equal("23.5", CStr(objValues.GetItemValueByKey(DalnoMex.MainScreenParametersKeys.AVERAGE_TEMP)))
        Finally
            modScan.Disconnect()
            objMain.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ASecondScanOfTheSameHouseLoadsItFromTheSavedSignatures()
        Dim objMain As New frmMain
        ' The root is set before the first scan so both scans below use the same settings folder.
        ' It goes back to Nothing in Finally so that later tests get fresh folders.
        m_strRoot = Path.Combine(Path.GetTempPath(), "PlatinumHouse" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
        Try
            Assert.Equal(1, ScanPlatinumHouse(37, 0))
            modScan.Disconnect()
            ' The first scan must have written a signatures file carrying house number 37 for the
            ' second scan to load from.
            Assert.NotEmpty(Directory.GetFiles(DalnoMex.modConsts.SettingFolder, "*_37_Signatures.txt"))
            Assert.Equal(1, ScanPlatinumHouse(37, 0))
            Assert.NotNull(mySite.current_node.Value.ControllerMenus)
        Finally
            m_strRoot = Nothing
            modScan.Disconnect()
            objMain.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub TheHeatersHistoryShowsItsValuesAfterAStartWithNoHeaters()
        Dim objMain As New frmMain
        ' A shared root gives the three starts below one history database.
        m_strRoot = Path.Combine(Path.GetTempPath(), "PlatinumHouse" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(229)
            objMain.lstHouses.SelectedIndex = 0
            ' This first opening reads the heaters history into the shared database before the
            ' house is started again without heaters.
            PlatinumMenuTablesTests.OpenMenu(objMain, "HISTORY", "Heaters")
            modScan.Disconnect()
            ' The same house, on the same history database, with no device groups (no heaters), then the house file again.
            Assert.Equal(1, ScanPlatinumHouse(229, 0))
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "HISTORY", "Heaters")
            modScan.Disconnect()
            PlatinumMenuTablesTests.ScanHouseFile(229)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "HISTORY", "Heaters")
            ' The cells are joined by Value rather than FormattedValue, so the times are checked
            ' as the cells hold them.
            Assert.Equal("1|01:00|00:30", String.Join("|", objMain.dgvTable.Rows(0).Cells.Cast(Of System.Windows.Forms.DataGridViewCell).Select(Function(c) Convert.ToString(c.Value))))
        Finally
            m_strRoot = Nothing
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ALaterStartOfTheHouseReadsItsDeviceMapAnew()
        Dim objMain As New frmMain
        Dim listMessages As New List(Of String)
        Dim objTimer As System.Windows.Forms.Timer = PlatinumMenuTablesTests.CatchMessages(listMessages)
        m_strRoot = Path.Combine(Path.GetTempPath(), "PlatinumHouse" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
        Try
            objMain.Show()
            ' The house file started twice on one settings folder: the second start finds its signatures saved.
            PlatinumMenuTablesTests.ScanHouseFile(227)
            modScan.Disconnect()
            PlatinumMenuTablesTests.ScanHouseFile(227)
            objMain.lstHouses.SelectedIndex = 0
            ' Messages are caught only while Light opens, so anything raised by the two scans does
            ' not count.
            objTimer.Start()
            PlatinumMenuTablesTests.OpenMenu(objMain, "DEVICE", "Light")
            objTimer.Stop()
            Assert.Empty(listMessages)
            ' The Light 1 column shows that the second start, which found its signatures saved,
            ' still had the device map.
            Assert.Equal("Light 1", objMain.dgvTable.Columns(2).HeaderText)
        Finally
            m_strRoot = Nothing
            objTimer.Dispose()
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub BelowMemoryVersion8AnInputDevicesMapThatIsNotReadLeavesTheIOMapUnsigned()
        Dim objMain As New frmMain
        ' MemoryVersion is shared and read by ScanPlatinumHouse, so it is set before the scan and
        ' put back to 11 in Finally.
        MemoryVersion = 7
        Try
            ' The commands list lacks the input devices map (command 234), so its read fails.
            Assert.Equal(1, ScanPlatinumHouse(50, 0, "250 " & COMMANDS.Replace("EA00010202", "EB00010202")))
            Dim strSignatures As String = Directory.GetFiles(DalnoMex.modConsts.SettingFolder, "*_50_Signatures.txt").Single
            ' Signature lines begin with the numeric SignatureType followed by "=", so no line may
            ' start with the IoMap value.
            Assert.DoesNotContain(File.ReadAllLines(strSignatures), Function(l) l.StartsWith(CInt(DalnoMex.SignatureType.IoMap) & "="))
        Finally
            MemoryVersion = 11
            modScan.Disconnect()
            objMain.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub TheHousePasswordIsAskedAndOnlyTheControllersOneOpensIt()
        Dim objMain As New frmMain
        Try
            Assert.Equal(1, ScanPlatinumHouse(32, 0))
            Dim objHouse As cController = mySite.current_node.Value
            ' The controller now holds a master password: the house asks for it.
            Dim strSettings As String = Path.GetTempFileName()
            ' A later LoadSettings changes the password table of the running controller, so
            ' CheckPassword now finds a password where the scan found 0.
            File.WriteAllLines(strSettings, {"table 32 18 D204"})
            Controller.Program.LoadSettings(strSettings)
            objHouse.CheckPassword()
            Assert.True(objHouse.AskUserForPWD)
            ' MainPassword is cleared so that the value checked after OK can come only from the
            ' login form.
            objHouse.MainPassword = 0
            Using frmPassword As New frmLoginPassword
                frmPassword.controller_to_load = 32
                frmPassword.Show()
                ' The house's user-level access value is already 1234 before anything is typed.
                Assert.Equal(1234, objHouse(GenericAccess_GFM.ACCESS_LEVEL_USER))
                frmPassword.txtPassword.Text = "1234"
                frmPassword.btnOK.PerformClick()
            End Using
            Assert.Equal(1234, objHouse.MainPassword)
            ' Password_Cancel stays False because the login was confirmed rather than cancelled.
            Assert.False(mySite.Password_Cancel)
        Finally
            modScan.Disconnect()
            objMain.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ATemperatureCurveOpenedFromTheMenuAndSentWithSetChangesTheController()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            Assert.Equal(1, ScanPlatinumHouse(33, 0, "29 " & CURVE))
            objMain.lstHouses.SelectedIndex = 0
            Dim objCurve As System.Windows.Forms.ToolStripMenuItem = objMain.mnuController.Items.Cast(Of System.Windows.Forms.ToolStripMenuItem).Single(Function(m) m.Text = "CONTROL").DropDownItems.Cast(Of System.Windows.Forms.ToolStripMenuItem).Single(Function(m) m.Text = "Temperature Curve")
            objCurve.PerformClick()
            ' The curve shows one decimal, so the table's 25 reads "25.0" and the typed "26" comes
            ' back as "26.0".
            Assert.Equal("25.0", CStr(objMain.dgvTable.Rows(0).Cells(1).Value))
            objMain.dgvTable.Rows(0).Cells(1).Value = "26"
            ' Set sends the edited grid to the controller, and the second opening below reads the
            ' value back instead of reusing the grid.
            objMain.btnSet.PerformClick()

            ' Opened again, the table is read from the controller anew.
            objCurve.PerformClick()
            Assert.Equal("26.0", CStr(objMain.dgvTable.Rows(0).Cells(1).Value))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ATableWhoseCommandIsAbove255IsSentUnderItsOwnCommand()
        Dim objMain As New frmMain
        Try
            Assert.Equal(1, ScanPlatinumHouse(34, 0))
            Dim objHouse As cControl_PlatinumPro = CType(mySite.current_node.Value, cControl_PlatinumPro)
            ' The temperature reminder is command 265.
            Assert.True(objHouse.UpdateControllerReminderDataNew(21, 24.5, 23))
            Dim byteArrayReminder(10) As Byte, byteArrayLowCommand(10) As Byte
            ' Both buffers are read from the messages held for house 34. Because 265 And &HFF is
            ' 9, an all-zero message under command 9 shows that the reminder was not sent under
            ' its low byte.
            Assert.True(modScan.CommunicationManagerObj.MessageAssembly.ReadMessage(byteArrayReminder, 34, 265, 10, 0, 0))
            Assert.True(modScan.CommunicationManagerObj.MessageAssembly.ReadMessage(byteArrayLowCommand, 34, 9, 10, 0, 0))
            ' In the 11-byte buffer, day 21 is read as a 16-bit value at offset 9 and 24.5 as a
            ' Single at offset 5.
            Assert.Equal(21, BitConverter.ToInt16(byteArrayReminder, 9))
            Assert.Equal(24.5F, BitConverter.ToSingle(byteArrayReminder, 5))
            Assert.All(byteArrayLowCommand, Sub(b) Assert.Equal(0, b))
        Finally
            modScan.Disconnect()
            objMain.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub AHistoryOpenedFromTheMenuReadsTheControllersRecordsAndItsChartDrawsThem()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            ' Water history (command 126, version 1, records of 26 bytes): days 1 and 2; its property table (248) counts 2.
            Assert.Equal(1, ScanPlatinumHouse(35, 0, "250 1000" & COMMANDS.Substring(4) & "7E00011A00" & "F800010C00", "248 000000000000000002000000"))
            Dim strSettings As String = Path.GetTempFileName()
            ' The history records go in a second settings file loaded after the scan, under the
            ' house number and command 126 with records of 26 bytes.
            File.WriteAllLines(strSettings, {"history 35 126 26 " &
                                             "0100010000000A00000064000000000000000000000064000000" & "0200020000001400000096000000000000000000000096000000"})
            Controller.Program.LoadSettings(strSettings)
            ' HistoryFolder is pointed under this test's settings folder before the Water history
            ' is opened.
            DalnoMex.modConsts.HistoryFolder = DalnoMex.modConsts.SettingFolder & "History" & Path.DirectorySeparatorChar
            objMain.lstHouses.SelectedIndex = 0
            objMain.mnuController.Items.Cast(Of System.Windows.Forms.ToolStripMenuItem).Single(Function(m) m.Text = "HISTORY").DropDownItems.Cast(Of System.Windows.Forms.ToolStripMenuItem).Single(Function(m) m.Text = "Water").PerformClick()
            ' Graph builds the chart held by TableObj.ChartObj, and the chart's window is closed
            ' after the check.
            objMain.btnGraph.PerformClick()
            Dim objChart As ZalviNo.Chart = TableObj.ChartObj
            ' The cooling water of the two days (the controller counts tenths).
            Assert.Contains("10,15", objChart.ActiveChart.Series.Cast(Of Dundas.Charting.WinControl.Series).Select(Function(series) String.Join(",", series.Points.Select(Function(p) p.YValues(0)))))
            objChart.ActiveChart.FindForm.Close()
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

End Class
