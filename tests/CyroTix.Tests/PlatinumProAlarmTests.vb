''' <summary>
''' Tests the Platinum Pro alarm setting tables and the main screen alarm and reminder of a stubbed
''' Platinum house. The factory picks an alarm class from memory version and from layers or broiler
''' type. Each class, given 16-byte records (4 + 4 + 4 + 2 + 2 bytes, little-endian, after a command
''' byte), shows only its displayed records as grid rows. It then writes an edited value back into
''' that record's own slot and sends every other record as it came. SentAfterEditingTheDelay drives
''' that read, show, edit and send cycle for any class. ShowMainScreen and ChangeController let the
''' main screen tests alter the stub between reads.
''' </summary>
Public Class PlatinumProAlarmTests

    ''' <summary>
    ''' The table preferences fields the alarm tables take by name.
    ''' </summary>
    Public Class AlarmPreferences
        ''' <summary>
        ''' Starts as an empty collection; InitializeTable receives it through this class.
        ''' </summary>
        Public LangCollection As New DalnoMex.LanguageCollection
    End Class

    <Theory>
    <InlineData(3, False, "AlarmSetting")>
    <InlineData(15, False, "AlarmSettingNew")>
    <InlineData(16, False, "AlarmSettingTableVer3")>
    <InlineData(17, False, "AlarmSettingTableVer4")>
    <InlineData(18, True, "AlarmSettingTableVer5Layers")>
    <InlineData(19, False, "AlarmSettingTableVer5")>
    <InlineData(20, True, "AlarmSettingTableVer6Layers")>
    <InlineData(21, False, "AlarmSettingTableVer6")>
    <InlineData(22, True, "AlarmSettingTableVer7Layers")>
    <InlineData(22, False, "AlarmSettingTableVer7")>
    <InlineData(23, True, "AlarmSettingTableVer8Layers")>
    <InlineData(23, False, "AlarmSettingTableVer8")>
    <InlineData(24, True, "AlarmSettingTableVer9Layers")>
    <InlineData(30, False, "AlarmSettingTableVer9")>
    Public Sub AlarmSettingIsTheClassOfTheMemoryVersion(ByVal intVersion As Integer, ByVal boolLayers As Boolean, ByVal strExpected As String)
        ' The flag picks the Layers controller type, otherwise Broiler, so versions 22 and 23 map
        ' to a different class per type.
        Dim enumType As DalnoMex.ControllerType = If(boolLayers, DalnoMex.ControllerType.Platinum_Pro_Layers, DalnoMex.ControllerType.Platinum_Broiler)
        ' The integer version is cast straight to TableVersion, so the cases can name versions
        ' with no member of their own, such as 30.
        Dim objFactory As New PlatinumPro.PlatinumProTableFactory(enumType, CType(intVersion, DalnoMex.TableVersion), New DalnoMex.cProgramConfigData)
        ' Only the class name is compared, for the table the factory makes for Management, Alarm
        ' Setting.
        Assert.Equal(strExpected, objFactory.CreateTable("Management", "Alarm Setting").GetType.Name)
    End Sub

    ''' <summary>
    ''' Shows an alarm setting table read with the given records (after the command byte), checks
    ''' that only the global delay is shown, as Shown (30), edits it to Value (45) and gives what
    ''' the table sends, and through AbortTransmit whether it refused to.
    ''' </summary>
    Private Shared Function SentAfterEditingTheDelay(ByVal objTable As Object, ByVal strRecords As String, Optional ByVal Value As Object = 45, Optional ByRef AbortTransmit As Boolean = False, Optional ByVal Shown As String = "30") As String
        ' The table is typed Object, so every member call here is late-bound and one helper drives
        ' every alarm class.
        objTable.InitializeTable(New AlarmPreferences)
        ' The size counts record bytes only, without the command byte: two records of 32 hex
        ' characters give 64 \ 2 = 32.
        objTable.TableSize = strRecords.Length \ 2
        objTable.ConvertSettingHexStringToByteBuffer("00" & strRecords)
        ' Fills the table's structure from the buffer; it must come before the grid is built from
        ' it.
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        ' Row and column counts are set before rows and columns are added and before values are
        ' copied in.
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        ' Exactly one row must show: hidden records, headers of other tests and records the layout
        ' leaves out must get none.
        Assert.Equal(1, objGrid.GetDataTable.Rows.Count)
        Assert.Equal(Shown, CStr(objGrid(0, 1)))
        objGrid(0, 1) = Value
        ' An empty display grid is passed, so the value comes from the data grid; AbortTransmit
        ' returns whether the table refused the edit.
        objTable.UpdateStruct(objGrid, New DalnoMex.datagridDisplay, AbortTransmit)
        ' The buffer is zeroed at the size of the read (command byte plus records), so any record
        ' the table does not write back shows as zeros in the result.
        objTable.ConvertSettingHexStringToByteBuffer(New String("0"c, strRecords.Length + 2))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        ' The whole buffer is returned as hex, command byte first.
        Return objTable.ConvertTableBufferToHexString
    End Function

    <Fact>
    Public Sub AlarmSettingVer8ShowsTheDisplayedRecordsAndSendsThemBackEdited()
        ' Byte 0 is the command. Records: Type (Int32), Num (Int32), Value (Single), Title (Int16),
        ' IsDisplay (Int16). The global delay (30) is shown; the alarm reminder (5) is hidden.
        Dim strShown As String = "01000000" & "00000000" & "0000F041" & "0000" & "0100"
        ' The hidden record holds 5 (0000A040) with display flag 0.
        Dim strHidden As String = "02000000" & "00000000" & "0000A040" & "0000" & "0000"
        Dim objTable As New PlatinumPro.AlarmSettingTableVer8
        ' The delay edited to 45 goes out in the record layout it came in; the hidden reminder goes
        ' back unchanged in its own slot.
        Assert.Equal("00" & "01000000" & "00000000" & "00003442" & "0000" & "0100" & strHidden, SentAfterEditingTheDelay(objTable, strShown & strHidden))
    End Sub

    <Theory>
    <InlineData("4A000000", "66", "99.207")>
    <InlineData("57000000", "435.114", "652.671")>
    <InlineData("91000000", "30", "45")>
    Public Sub AlarmSettingVer9SendsAValueShownInPoundsOrPsiBackInTheControllersUnit(ByVal strType As String, ByVal strShown As String, ByVal strEdited As String)
        ' A digital input weight (DIn_GWA, kg shown in pounds), a pressure (Min_Temp, bar shown in
        ' psi) and the GWA choice (shown as it is), each 30 and edited to what 45 shows as.
        Dim objTable As New PlatinumPro.AlarmSettingTableVer9
        ' Pounds and PSI make the table show kg and bar in those units.
        objTable.WeightUnit = DalnoMex.WeightUnits.Pounds
        objTable.LengthUnit = DalnoMex.LengthUnits.PSI
        ' 30 kg shows as 66 lb and 99.207 lb goes back as 45 kg (45 × 2.20462); 30 bar shows as
        ' 435.114 psi and 652.671 psi goes back as 45. The third type shows 30 as it is.
        Assert.Equal("00" & strType & "00000000" & "00003442" & "0000" & "0100", SentAfterEditingTheDelay(objTable, strType & "00000000" & "0000F041" & "0000" & "0100", strEdited, Shown:=strShown))
    End Sub

    <Fact>
    Public Sub AlarmSettingVer9LayersSendsHiddenAndRowlessRecordsBackInTheirSlots()
        ' A hidden reminder (5), a shown choice of a type that gets no row (7), then the shown
        ' global delay (30).
        Dim strHidden As String = "02000000" & "00000000" & "0000A040" & "0000" & "0000"
        ' Display flag 1 but Title 2 with type 1, which this class gives no row; its value 7 is
        ' 0000E040.
        Dim strNoRow As String = "01000000" & "00000000" & "0000E040" & "0200" & "0100"
        Dim strShown As String = "01000000" & "00000000" & "0000F041" & "0000" & "0100"
        Dim objTable As New PlatinumPro.AlarmSettingTableVer9Layers
        ' The helper checks that one row shows, so both records before the delay must be written
        ' back in place from the structure alone.
        Assert.Equal("00" & strHidden & strNoRow & "01000000" & "00000000" & "00003442" & "0000" & "0100", SentAfterEditingTheDelay(objTable, strHidden & strNoRow & strShown))
    End Sub

    <Theory>
    <InlineData("AlarmSettingTableVer3")>
    <InlineData("AlarmSettingTableVer4")>
    <InlineData("AlarmSettingTableVer5")>
    <InlineData("AlarmSettingTableVer6")>
    <InlineData("AlarmSettingTableVer7")>
    <InlineData("AlarmSettingTableVer8Layers")>
    <InlineData("AlarmSettingTableVer9")>
    <InlineData("AlarmSettingNew")>
    Public Sub AlarmSettingSendsAHiddenRecordBackInItsSlot(ByVal strClass As String)
        ' A hidden reminder (5), then the shown global delay (30).
        Dim strHidden As String = "02000000" & "00000000" & "0000A040" & "0000" & "0000"
        Dim strShown As String = "01000000" & "00000000" & "0000F041" & "0000" & "0100"
        ' The class is found by name in the assembly of AlarmSettingTableVer8, so each case needs
        ' only the class name.
        Dim objTable As Object = Activator.CreateInstance(GetType(PlatinumPro.AlarmSettingTableVer8).Assembly.GetType("PlatinumPro." & strClass))
        ' The hidden record gets no row, so the one row is the delay, and the hidden record comes
        ' back first as it was read.
        Assert.Equal("00" & strHidden & "01000000" & "00000000" & "00003442" & "0000" & "0100", SentAfterEditingTheDelay(objTable, strHidden & strShown))
    End Sub

    <Theory>
    <InlineData("AlarmSettingTableVer4", 260, "28000000", "0200", "01000000")>
    <InlineData("AlarmSettingTableVer5", 262, "14000000", "0200", "17000000")>
    <InlineData("AlarmSettingTableVer7", 267, "02000000", "0000", "0E000000")>
    <InlineData("AlarmSettingTableVer7Layers", 0, "05000000", "0300", "01000000")>
    <InlineData("AlarmSettingTableVer9", 279, "61000000", "0200", "01000000")>
    <InlineData("AlarmSettingTableVer9", 279, "80000000", "0000", "01000000")>
    <InlineData("AlarmSettingTableVer9", 280, "88000000", "0400", "01000000")>
    <InlineData("AlarmSettingNew", 256, "01000000", "0000", "0B000000")>
    <InlineData("AlarmSettingNew", 257, "02000000", "0200", "0B000000")>
    <InlineData("AlarmSettingNew", 256, "12000000", "0200", "0B000000")>
    Public Sub AlarmSettingSavesTheValuesAfterARecordItsControllerLeavesOut(ByVal strClass As String, ByVal intPlatinumType As Integer, ByVal strHiddenType As String, ByVal strHiddenTitle As String, ByVal strShownType As String)
        ' A shown record that the layout of this controller type gives no row, then a shown value
        ' (30).
        Dim strLeftOut As String = strHiddenType & "00000000" & "0000A040" & strHiddenTitle & "0100"
        ' Same lookup by name; each case pairs a class with a type that class gives a row, so the
        ' single row checked is that record.
        Dim objTable As Object = Activator.CreateInstance(GetType(PlatinumPro.AlarmSettingTableVer8).Assembly.GetType("PlatinumPro." & strClass))
        ' The integer is cast to ControllerType; the left-out record has display flag 1, yet this
        ' controller type's layout gives it no row.
        objTable.PlatinumType = CType(intPlatinumType, DalnoMex.ControllerType)
        Assert.Equal("00" & strLeftOut & strShownType & "00000000" & "00003442" & "0000" & "0100", SentAfterEditingTheDelay(objTable, strLeftOut & strShownType & "00000000" & "0000F041" & "0000" & "0100"))
    End Sub

    <Theory>
    <InlineData("AlarmSettingTableVer3", 0)>
    <InlineData("AlarmSettingTableVer3", 258)>
    <InlineData("AlarmSettingTableVer4", 0)>
    <InlineData("AlarmSettingTableVer4", 260)>
    <InlineData("AlarmSettingTableVer5", 0)>
    <InlineData("AlarmSettingTableVer6", 0)>
    <InlineData("AlarmSettingTableVer7", 0)>
    <InlineData("AlarmSettingTableVer7Layers", 0)>
    <InlineData("AlarmSettingTableVer8", 0)>
    <InlineData("AlarmSettingNew", 0)>
    Public Sub AlarmSettingSavesTheValuesAfterAChoiceOfAnUnlistedType(ByVal strClass As String, ByVal intPlatinumType As Integer)
        ' A shown choice (Title 2) of a type no choice row is listed for (2), then the shown
        ' global delay (30).
        Dim strChoice As String = "02000000" & "00000000" & "0000A040" & "0200" & "0100"
        Dim strShown As String = "01000000" & "00000000" & "0000F041" & "0000" & "0100"
        Dim objTable As Object = Activator.CreateInstance(GetType(PlatinumPro.AlarmSettingTableVer8).Assembly.GetType("PlatinumPro." & strClass))
        ' Cases with type 0 and with a controller type value both must keep the unlisted choice in
        ' its slot.
        objTable.PlatinumType = CType(intPlatinumType, DalnoMex.ControllerType)
        Assert.Equal("00" & strChoice & "01000000" & "00000000" & "00003442" & "0000" & "0100", SentAfterEditingTheDelay(objTable, strChoice & strShown))
    End Sub

    <Theory>
    <InlineData("AlarmSettingTableVer3")>
    <InlineData("AlarmSettingTableVer4")>
    <InlineData("AlarmSettingTableVer5")>
    <InlineData("AlarmSettingTableVer5Layers")>
    <InlineData("AlarmSettingTableVer6Layers")>
    <InlineData("AlarmSettingTableVer7")>
    <InlineData("AlarmSettingTableVer7Layers")>
    <InlineData("AlarmSettingTableVer8")>
    <InlineData("AlarmSettingTableVer9")>
    <InlineData("AlarmSettingTableVer9Layers")>
    <InlineData("AlarmSettingNew")>
    Public Sub AlarmSettingRefusesToSendAValueThatIsNoNumber(ByVal strClass As String)
        Dim objTable As Object = Activator.CreateInstance(GetType(PlatinumPro.AlarmSettingTableVer8).Assembly.GetType("PlatinumPro." & strClass))
        Dim blnAbortTransmit As Boolean
        ' Value is "abc"; the returned hex is ignored and only the refusal flag is checked.
        SentAfterEditingTheDelay(objTable, "01000000" & "00000000" & "0000F041" & "0000" & "0100", "abc", blnAbortTransmit)
        Assert.True(blnAbortTransmit)
    End Sub

    <Fact>
    Public Sub AlarmSettingVer9SavesTheValuesAfterAHeader()
        ' The sensor alarm header (Title 1), then the global delay (30).
        Dim strHeader As String = "03000000" & "00000000" & "00000000" & "0100" & "0100"
        Dim objTable As New PlatinumPro.AlarmSettingTableVer9
        objTable.InitializeTable(New AlarmPreferences)
        ' Two records of 16 bytes; the zeroed send buffer below is 66 hex characters, 33 bytes
        ' with the command byte.
        objTable.TableSize = 32
        objTable.ConvertSettingHexStringToByteBuffer("00" & strHeader & "01000000" & "00000000" & "0000F041" & "0000" & "0100")
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        ' The header takes row 0, so the delay is row 1.
        objGrid(1, 1) = 45
        objTable.UpdateStruct(objGrid, New DalnoMex.datagridDisplay)
        objTable.ConvertSettingHexStringToByteBuffer(New String("0"c, 66))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        Assert.Equal("00" & strHeader & "01000000" & "00000000" & "00003442" & "0000" & "0100", objTable.ConvertTableBufferToHexString)
    End Sub

    <Fact>
    Public Sub AlarmSettingVer9SavesAChoiceAsTheIndexShown()
        ' The injection method header and the disable on alarm choice (No) are dialog records
        ' (Title 2), then the global delay (30).
        Dim strHeader As String = "5E000000" & "00000000" & "00000000" & "0200" & "0100"
        Dim objTable As New PlatinumPro.AlarmSettingTableVer9
        objTable.InitializeTable(New AlarmPreferences)
        ' Three records of 16 bytes, so the send buffer below is 98 hex characters, 49 bytes.
        objTable.TableSize = 48
        objTable.ConvertSettingHexStringToByteBuffer("00" & strHeader & "61000000" & "00000000" & "00000000" & "0200" & "0100" & "01000000" & "00000000" & "0000F041" & "0000" & "0100")
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        ' The choice set to Yes (index 1 in the display grid), the delay to 45.
        objGrid(2, 1) = 45
        Dim objView As New System.Windows.Forms.DataGridView
        objView.ColumnCount = 2
        objView.Rows.Add("", "")
        ' The display grid's row 1 holds index 1, the choice as picked on screen.
        objView.Rows.Add("", 1)
        objView.Rows.Add("", 45)
        Dim objDisplay As New DalnoMex.datagridDisplay
        objDisplay.Initialize(objView)
        objTable.UpdateStruct(objGrid, objDisplay)
        objTable.ConvertSettingHexStringToByteBuffer(New String("0"c, 98))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        ' The chosen index 1 is sent as the Single 1.0 (0000803F) in the choice record's value
        ' field; the header goes back unchanged.
        Assert.Equal("00" & strHeader & "61000000" & "00000000" & "0000803F" & "0200" & "0100" & "01000000" & "00000000" & "00003442" & "0000" & "0100", objTable.ConvertTableBufferToHexString)
    End Sub

    ''' <summary>
    ''' Reads the current house's main screen block by block until it is shown, and gives its values.
    ''' </summary>
    Private Shared Function ShowMainScreen() As DalnoMex.clsMainScreenParametersManager
        ' Reads the house currently selected in the site.
        Dim objHouse As CyroTix.cController = CyroTix.modGlobals.mySite.current_node.Value
        Dim enumState As DalnoMex.MainScreenTableReadProcessStates
        Do
            ' Each call reads one protocol block, so the loop runs while the state is READING.
            enumState = objHouse.ReadAndDisplayMainScreenData()
        Loop While enumState = DalnoMex.MainScreenTableReadProcessStates.READING
        ' Any end state other than DataDisplayed fails the test here, before the values are used.
        Assert.Equal(DalnoMex.MainScreenTableReadProcessStates.DataDisplayed, enumState)
        Return objHouse.MainScreenParametersManager
    End Function

    Private Shared Sub ChangeController(ByVal Line As String)
        ' Each call gets a new temporary file holding the one settings line.
        Dim strSettings As String = Path.GetTempFileName()
        File.WriteAllLines(strSettings, {Line})
        ' Loads the line into the stub controller, so the next read sees the changed data.
        Controller.Program.LoadSettings(strSettings)
    End Sub

    <Fact>
    Public Sub AMainScreenAlarmShowsItsStatusAndTextUntilTheControllerClearsIt()
        Dim objMain As New CyroTix.frmMain
        Try
            ' Alarm info: one alarm, on; then the alarm High temperature (code 1).
            Assert.Equal(1, PlatinumHouseTests.ScanPlatinumHouse(40, 0, "121 0101" & "0100"))
            Dim objValues As DalnoMex.clsMainScreenParametersManager = ShowMainScreen()
            Assert.Equal("Alarm", CStr(objValues.GetItemValueByKey(DalnoMex.MainScreenParametersKeys.STATUS)))
            Assert.Equal("High temperature", CStr(objValues.GetItemValueByKey(DalnoMex.MainScreenParametersKeys.Alarm_Status)))

            ' After this line the stub's alarm is cleared, as the next assertions show.
            ChangeController("bytes 40 121 0 0000")
            objValues = ShowMainScreen()
            Assert.Equal("No alarm", CStr(objValues.GetItemValueByKey(DalnoMex.MainScreenParametersKeys.STATUS)))
            ' With no alarm the alarm text is ".....".
            Assert.Equal(".....", CStr(objValues.GetItemValueByKey(DalnoMex.MainScreenParametersKeys.Alarm_Status)))
        Finally
            CyroTix.modScan.Disconnect()
            objMain.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub AtMemoryVersion15TheDashboardShowsTheControllersValuesAndItsActiveAlarm()
        Dim objMain As New CyroTix.frmMain
        ' Set before the scan so the house is read at memory version 15; the Finally block puts
        ' back 11.
        PlatinumHouseTests.MemoryVersion = 15
        Try
            ' The active alarms (7): ten records of 8 bytes, the first High temperature, active, day 21.
            Assert.Equal(1, PlatinumHouseTests.ScanPlatinumHouse(41, 0, "250 0F00" & PlatinumHouseTests.COMMANDS.Substring(4) & "0700005000", "7 0100010015000000"))
            Dim objValues As DalnoMex.clsMainScreenParametersManager = ShowMainScreen()
            Assert.Equal("21", CStr(objValues.GetItemValueByKey(DalnoMex.MainScreenParametersKeys.Growth_Day)))
            Assert.Equal("High temperature", CStr(objValues.GetItemValueByKey(DalnoMex.MainScreenParametersKeys.Alarm_Status)))

            ' Cleared, the alarms are read again only once the dashboard's alarm flag (its last byte) changes.
            ChangeController("bytes 41 7 0 0000")
            ' The alarm table was cleared, yet the text stays because the dashboard's alarm flag
            ' has not changed, so the alarms are not read again.
            Assert.Equal("High temperature", CStr(ShowMainScreen().GetItemValueByKey(DalnoMex.MainScreenParametersKeys.Alarm_Status)))
            ' Changing byte 299 of command 121, the alarm flag, makes the next read fetch the
            ' cleared alarms.
            ChangeController("bytes 41 121 299 01")
            Assert.Equal("No alarm", CStr(ShowMainScreen().GetItemValueByKey(DalnoMex.MainScreenParametersKeys.Alarm_Status)))
        Finally
            PlatinumHouseTests.MemoryVersion = 11
            CyroTix.modScan.Disconnect()
            objMain.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub AtMemoryVersion15AReminderFlagChangeOpensTheReminderWhoseAnswerIsSentBack()
        Dim objMain As New CyroTix.frmMain
        PlatinumHouseTests.MemoryVersion = 15
        Try
            ' The reminder (265): previous 23.0, current 25.0, day 21.
            Assert.Equal(1, PlatinumHouseTests.ScanPlatinumHouse(62, 0, "250 0F00" & PlatinumHouseTests.COMMANDS.Substring(4) & "0901010A00", "265 0000B8410000C8411500"))
            ShowMainScreen()
            ' No reminder form opens while the reminder flag is unchanged.
            Assert.Empty(System.Windows.Forms.Application.OpenForms.OfType(Of CyroTix.frmTempReminder))

            ' The dashboard's temperature reminder flag (its last byte but one) changes.
            ChangeController("bytes 62 121 298 01")
            ShowMainScreen()
            ' Exactly one reminder form must be open; Single fails on none or more.
            Dim frmReminder As CyroTix.frmTempReminder = System.Windows.Forms.Application.OpenForms.OfType(Of CyroTix.frmTempReminder).Single
            Assert.Contains(" 25 (", frmReminder.lblMessage.Text)

            ' Answered, the reminder goes back to the controller on the next read.
            ChangeController("table 62 265 00000000000000000000")
            frmReminder.btnOK.PerformClick()
            ShowMainScreen()
            Dim byteArrayReminder(10) As Byte
            ' The array is 11 bytes, the command byte at 0, so the current value lands at 5 and
            ' the day at 9.
            Assert.True(CyroTix.modScan.CommunicationManagerObj.MessageAssembly.ReadMessage(byteArrayReminder, 62, 265, 10, 0, 0))
            Assert.Equal(25.0F, BitConverter.ToSingle(byteArrayReminder, 5))
            Assert.Equal(21, BitConverter.ToInt16(byteArrayReminder, 9))
            ' The reminder is closed here so no open form stays in Application.OpenForms for the
            ' next test.
            frmReminder.Close()
        Finally
            PlatinumHouseTests.MemoryVersion = 11
            CyroTix.modScan.Disconnect()
            objMain.Dispose()
        End Try
    End Sub
End Class
