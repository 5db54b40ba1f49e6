Public Class SmartTests

    ''' <summary>
    ''' Preferences as the program hands them to a table: the message assembly over the Internet
    ''' transport to the controller stand-in, which holds Bytes under the table's command.
    ''' </summary>
    Private Function Preferences(ByVal Command As Integer, ByVal Bytes() As Byte, ByVal Version As Integer) As SolnoLio.TablesPreferencesInitiator
        Dim strFile As String = Path.GetTempFileName()
        File.WriteAllLines(strFile, {"controller 21 2 2 1 little", "table 21 " & Command & " " & BitConverter.ToString(Bytes).Replace("-", "")})
        Controller.Program.LoadSettings(strFile)
        Dim intPort As Integer = CType(Controller.Program.StartListening(0).LocalEndpoint, Net.IPEndPoint).Port
        Dim enumError As Communication.CommunicationErrorCodes
        Dim objManager As New Communication.CommunicationManager(Communication.Protocols.CyroTixProtocol, Communication.TransportersType.Internet, 500,
                                                                 Sub(b)
                                                                 End Sub, Sub(b)
                                                                          End Sub, Sub(b)
                                                                                   End Sub, New DalnoMex.clsEventsManager, Path.GetTempPath(), enumError,
                                                                 _IChipSerialNumber:="TEST", _ServerURL:="127.0.0.1", _ServerAccessPortNumber:=intPort)
        Dim objPreferences As New SolnoLio.TablesPreferencesInitiator(objManager.MessageAssembly)
        objPreferences.DeviceID = 21
        objPreferences.EventManager = New DalnoMex.clsEventsManager
        objPreferences.LangCollection = New DalnoMex.LanguageCollection
        objPreferences.Table_Version = Version
        objPreferences.TableSize = Bytes.Length
        Return objPreferences
    End Function

    ''' <summary>
    ''' A settings table of a model with a variable fan and an air inlet on its analog outputs and
    ''' no device groups, read from the controller.
    ''' </summary>
    Private Function ReadSettings(ByVal objPreferences As SolnoLio.TablesPreferencesInitiator) As Smart.Settings
        Dim objSettings As New Smart.Settings
        objSettings.InitializeTable(objPreferences)
        objSettings.SmartType = DalnoMex.SmartType.Controller_Smart_8C
        objSettings.AnalogOutputsFunctions = New List(Of Smart.Analog_Outputs) From {Smart.Analog_Outputs.VAR_FAN, Smart.Analog_Outputs.INLET}
        objSettings.DeviceManager = New DeviceManager.clsDeviceManager(2, "OFF", "ON")
        Assert.True(objSettings.ReadData(21, 0, 0))
        objSettings.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Return objSettings
    End Function

    Friend Shared Function Grid(ByVal objSettings As Smart.Settings) As DalnoMex.datagridTable
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objSettings.SetRowsAndColsNum()
        objGrid.AddColumns(objSettings.TableTotalColumns)
        objSettings.ConvertDataFromStructureToDataTable(objGrid)
        Return objGrid
    End Function

    Private Function Values(ByVal objGrid As DalnoMex.datagridTable, ParamArray Names() As String) As String()
        Return Names.Select(Function(n) CStr(DalnoMex.Utilities.GetValueFromGridByName(objGrid, n))).ToArray
    End Function

    <Fact>
    Public Sub SettingsUnpackTheBufferAndPackAnEditBack()
        ' Table version 1 without a triac: the variable fan (speeds at 20 and 22), the triac block
        ' this model skips, the heater, fans, cooling, heat, curtains, natural ventilation and
        ' timers, the air inlet at 378 (openings at 386 and 388) and the lights: 432 bytes.
        Dim memory(431) As Byte
        BitConverter.GetBytes(20S).CopyTo(memory, 20)
        BitConverter.GetBytes(80S).CopyTo(memory, 22)
        BitConverter.GetBytes(15S).CopyTo(memory, 386)
        BitConverter.GetBytes(60S).CopyTo(memory, 388)
        Dim objPreferences = Preferences(26, memory, 1)
        Dim objSettings = ReadSettings(objPreferences)
        Dim objGrid = Grid(objSettings)
        Dim strNames() As String = {"VarFanSetting.min", "VarFanSetting.max", "InletSetting.Min_Open", "InletSetting.Max_Open"}
        Assert.Equal({"20", "80", "15", "60"}, Values(objGrid, strNames))

        ' A typed word is put back; a maximum speed of 90 is kept and sent to the controller.
        Dim intRow As Integer
        DalnoMex.Utilities.GetValueFromGridByName(objGrid, "VarFanSetting.max", 0, intRow)
        objGrid(intRow, 1) = "fast"
        objSettings.ValueValidation(intRow, 1, objGrid)
        Assert.Equal("80", CStr(objGrid(intRow, 1)))
        objGrid(intRow, 1) = "90"
        objSettings.ValueValidation(intRow, 1, objGrid)
        objSettings.UpdateStruct(objGrid, Nothing)
        objSettings.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        Assert.True(objSettings.TransmitData(21, 0, 0))

        Assert.Equal({"20", "90", "15", "60"}, Values(Grid(ReadSettings(objPreferences)), strNames))
    End Sub

    ''' <summary>
    ''' The relay rules SystemParameters registers for relays 2 and 4 of the 4 and 8 relay models.
    ''' </summary>
    Private Function RelayRules() As Smart.RelayOptionManager
        Dim objRules As New Smart.RelayOptionManager(Function(g As Byte) CType(g, Smart.DevicesGroups).ToString, "Relay")
        objRules.CreateRelayOptionForSmart(Smart.RelaysNames.Relay_2, DalnoMex.SmartType.HOOD_FLOOR_HOOD_4, {Smart.DevicesGroups.MV_FAN, Smart.DevicesGroups.ROOM_HEAT}, {"2", ""})
        objRules.CreateRelayOptionForSmart(Smart.RelaysNames.Relay_2, DalnoMex.SmartType.HOOD_FLOOR_HOOD_8, {Smart.DevicesGroups.MV_FAN, Smart.DevicesGroups.TIMER, Smart.DevicesGroups.LIGHT, Smart.DevicesGroups.ROOM_HEAT}, {"2", "1", "", ""})
        objRules.CreateRelayOptionForSmart(Smart.RelaysNames.Relay_4, DalnoMex.SmartType.HOOD_FLOOR_HOOD_4, {Smart.DevicesGroups.ALARM}, {""})
        objRules.CreateRelayOptionForSmart(Smart.RelaysNames.Relay_4, DalnoMex.SmartType.HOOD_FLOOR_HOOD_8, {Smart.DevicesGroups.ON_OFF_FAN, Smart.DevicesGroups.CURTAIN_OPEN}, {"6&7", "1"})
        Return objRules
    End Function

    <Fact>
    Public Sub RelayOptionManagerOffersTheOptionsItsRulesAllowForARelay()
        Dim objRules = RelayRules()
        Assert.Equal({"NONE", "MV_FAN 2", "TIMER 1", "LIGHT", "ROOM_HEAT"},
                     objRules.GetRelayOptionBYRelayNumber(Smart.RelaysNames.Relay_2, DalnoMex.SmartType.Controller_Smart_8C).Cast(Of String).Select(Function(s) s.TrimEnd))
        ' The V model of the 4 relay controller takes the plain model's rules; relay 6 has none.
        Assert.Equal(3, objRules.GetRelayOptionBYRelayNumber(Smart.RelaysNames.Relay_2, DalnoMex.SmartType.Controller_Smart_4CV).Count)
        Assert.Null(objRules.GetRelayOptionBYRelayNumber(Smart.RelaysNames.Relay_6, DalnoMex.SmartType.Controller_Smart_4C))
    End Sub

    <Fact>
    Public Sub RelayOptionsNameTheirDevicesAndHidePairedOnes()
        Dim objRules = RelayRules()
        ' Option 1 of relay 2 is MV fan 2, device number 1 of the MV fan group.
        Dim objFan As New DalnoMex.DeviceID
        objFan.GroupID = Smart.DevicesGroups.MV_FAN
        objFan.DeviceNumber = 1
        Assert.Equal(objFan.DeviceID, objRules.GetDeviceIDByIndex(Smart.RelaysNames.Relay_2, DalnoMex.SmartType.Controller_Smart_8C, 1))
        Assert.Equal("MV_FAN 2", objRules.GetDeviceIDString(Smart.RelaysNames.Relay_2, objFan, DalnoMex.SmartType.Controller_Smart_8C))

        ' "6&7" is on/off fan 6 (number 3, as on/off fans count from fan 3) driving fan 7 with it;
        ' curtain 1 open drives curtain 1 close.
        Dim objPair As New DalnoMex.DeviceID
        objPair.GroupID = Smart.DevicesGroups.ON_OFF_FAN
        objPair.DeviceNumber = 3
        Assert.Equal(objPair.DeviceID, objRules.GetDeviceIDByIndex(Smart.RelaysNames.Relay_4, DalnoMex.SmartType.Controller_Smart_8C, 1))
        objPair.DeviceNumber = 4
        Assert.Equal(objPair.DeviceID, objRules.GetHidenRelayDeviceID(objRules.GetDeviceIDByIndex(Smart.RelaysNames.Relay_4, DalnoMex.SmartType.Controller_Smart_8C, 1)))
        Dim objClose As New DalnoMex.DeviceID
        objClose.GroupID = Smart.DevicesGroups.CURTAIN_CLOSE
        objClose.DeviceNumber = 0
        Assert.Equal(objClose.DeviceID, objRules.GetHidenRelayDeviceID(objRules.GetDeviceIDByIndex(Smart.RelaysNames.Relay_4, DalnoMex.SmartType.Controller_Smart_8C, 2)))
    End Sub

End Class
