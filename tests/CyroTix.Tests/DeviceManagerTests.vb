' Checks two device layers. clsDeviceManager maps device IDs built by DeviceIDBuilder onto relay
' and analog output IO numbers and turns relay states into display text. cDevicesGroupsManager
' counts and tracks the devices of a named group as IO maps are loaded and devices connect or
' disconnect. The group manager reads its group template from the global DBFolder, so
' NewGroupsManager points that global and SettingFolder at a fresh temp folder first. IDs hold
' zero-based device numbers while the group manager reports them one-based, and the Relay helper
' bridges the two.
Imports DalnoMex
Imports DeviceManager
Imports DevicesGroupsManager

Public Class DeviceManagerTests
    Private Function NewRelayManager() As clsDeviceManager
        ' OFF and ON are the texts later shown for relay state.
        Dim objManager As New clsDeviceManager(0, "OFF", "ON")
        ' Group 3 gets two relays and group 4 one analog output, paired by position across the
        ' three lists; device numbers start at 0, so group 4's only device is 0.
        objManager.CreateDevicesDB(New List(Of Byte) From {3, 4}, New List(Of Integer) From {2, 1}, New List(Of enumIOType) From {enumIOType.Relay, enumIOType.AnalogOutput})
        Return objManager
    End Function

    <Fact>
    Public Sub DeviceConnectedToRelayIsFoundThereUntilDisconnected()
        Dim objManager = NewRelayManager()
        Dim intID = DeviceIDBuilder(3, 1, enumIOType.Relay).DeviceID
        ' The relay joins IO 5 already on, so no separate state update is needed.
        objManager.ConnectDeviceToIO(intID, 5, IO_STATE.IO_On)
        Assert.Equal(intID, objManager.IOMap(enumIOType.Relay)(5).DeviceID.DeviceID)
        Assert.Equal(5, objManager.GetIONumberByDeviceID(intID))
        Assert.Equal(IO_STATE.IO_On, objManager.GetRelayStatusByDeviceID(intID))

        ' After disconnecting, IO 5 is gone from the map and the IO lookup gives 0.
        objManager.DisconnectDeviceFromIO(intID)
        Assert.False(objManager.IOMap().ContainsKey(5))
        Assert.Equal(0, objManager.GetIONumberByDeviceID(intID))
    End Sub

    <Fact>
    Public Sub AnalogOutputGoesToItsOwnMapAndIOIsFreedFromEitherKind()
        Dim objManager = NewRelayManager()
        Dim intAnalogID = DeviceIDBuilder(4, 0, enumIOType.AnalogOutput).DeviceID
        ' The device's IO type, not the call, decides the map: IO 2 lands only in the analog
        ' output map.
        objManager.ConnectDeviceToIO(intAnalogID, 2)
        Assert.True(objManager.IOMap(enumIOType.AnalogOutput).ContainsKey(2))
        Assert.False(objManager.IOMap(enumIOType.Relay).ContainsKey(2))
        ' Group 4 has one device, number 0, so device 1 does not exist.
        Assert.True(objManager.DeviceGroupExist(4, 0))
        Assert.False(objManager.DeviceGroupExist(4, 1))

        ' Freeing by IO number also works for an analog output, clearing the device's IO.
        objManager.DisconnectIOFromDevice(2)
        Assert.Equal(0, objManager.GetIONumberByDeviceID(intAnalogID))
    End Sub

    <Fact>
    Public Sub ActiveDevicesTextCountsRelaysThatAreOn()
        Dim objManager = NewRelayManager()
        ' Group 9 was never created, so no count can be shown.
        Assert.Equal("- - -", objManager.NumberOFActiveDevicesString(9))
        ' Both relays of group 3 are connected by ID alone, with none on yet.
        objManager.ConnectDevicesToIOs(New List(Of Integer) From {DeviceIDBuilder(3, 0, enumIOType.Relay).DeviceID, DeviceIDBuilder(3, 1, enumIOType.Relay).DeviceID})
        ' With no relay on, the count shows the off text given to the constructor rather than 0.
        Assert.Equal("OFF", objManager.NumberOFActiveDevicesString(3))
        objManager.UpdateDeviceRelayState(DeviceIDBuilder(3, 1, enumIOType.Relay).DeviceID, IO_STATE.IO_On)
        Assert.Equal("1", objManager.NumberOFActiveDevicesString(3))
    End Sub

    <Fact>
    Public Sub RelayTextShowsNoStateForARelayThatIsNotConnected()
        Dim objManager = NewRelayManager()
        Dim intID = DeviceIDBuilder(3, 1, enumIOType.Relay).DeviceID
        Assert.Equal("- - -", objManager.GetRelayStrStatusByDeviceID(intID))
        objManager.ConnectDeviceToIO(intID, 5, IO_STATE.IO_On)
        Assert.Equal("ON", objManager.GetRelayStrStatusByDeviceID(intID))
        ' IO_NotConnect shows the same no-state text as a relay that was never connected.
        objManager.UpdateDeviceRelayState(intID, IO_STATE.IO_NotConnect)
        Assert.Equal("- - -", objManager.GetRelayStrStatusByDeviceID(intID))
    End Sub

    <Fact>
    Public Sub DeviceIDBuiltParsesBackIntoItsParts()
        ' 300 does not fit a byte, so it survives only if the ID keeps the device number in more
        ' than eight bits; the parser returns DeviceIOType, while the builder took enumIOType.
        Dim structID = DeviceIDParser(DeviceIDBuilder(7, 300, enumIOType.AnalogOutput).DeviceID)
        Assert.Equal(CByte(7), structID.GroupID)
        Assert.Equal(CShort(300), structID.DeviceNumber)
        Assert.Equal(DeviceIOType.AnalogOutput, structID.IOType)
    End Sub

    ''' <summary>
    ''' A manager over a template with one output group, FloorHeat (ID 4), of three devices.
    ''' </summary>
    Private Function NewGroupsManager() As cDevicesGroupsManager
        Dim strRoot = Path.Combine(Path.GetTempPath(), "DeviceManagerTests_" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
        ' DBFolder and SettingFolder are globals and must point at this folder before the manager
        ' is built.
        DBFolder = strRoot
        SettingFolder = strRoot
        Directory.CreateDirectory(strRoot)
        ' The template defines one output group, FloorHeat with ID 4, and no input groups.
        File.WriteAllText(strRoot & "ControllersDevicesGroups.db",
            "<Groups><OutputDevicesGroups><Group><GroupName>FloorHeat</GroupName><DisplayOutsideLayoutScreen>true</DisplayOutsideLayoutScreen><GroupID>4</GroupID></Group></OutputDevicesGroups><InputDevicesGroups /></Groups>")
        Dim structHouse As ControllerInfo
        structHouse.ControllerID = 1
        Dim objManager As New cDevicesGroupsManager(ControllerType.NONE, "A", structHouse, DBFolder, "ControllersDevicesGroups.db", "S1")
        Dim objDefinition As New DevicesGroup
        ' Up to three relay devices for group 4, loaded together with an empty list.
        objDefinition.OutputDevicesGroupMap.Add(New DeviceGroupDefinition With {.GroupID = 4, .MaxDevicesForGroup = 3, .DeviceTypeForOutputIs = OutputDeviceTypeIs.IS_RELAY})
        Assert.True(objManager.LoadDevicesGroupsDefinition(objDefinition, New List(Of List(Of String))))
        Return objManager
    End Function

    Private Function Relay(DeviceNumber As Short, Channel As Short) As DeviceConfigData
        Dim structConfig As New DeviceConfigData With {.CardKind = CARD_KIND.RELAY_CARD, .AbsChannel = Channel}
        structConfig.DeviceID.GroupID = 4
        ' Callers count devices from 1 but the ID stores them from 0, so Relay(3, 11) stores 2.
        structConfig.DeviceID.DeviceNumber = DeviceNumber - 1
        structConfig.DeviceID.IOType = DeviceIOType.Output
        Return structConfig
    End Function

    <Fact>
    Public Sub GroupConnectedCountFollowsConnectsAndDisconnects()
        Dim objManager = NewGroupsManager()
        Dim objMap As New IOMap
        objMap.OutputDevicesMap = New List(Of DeviceConfigData) From {Relay(1, 10), Relay(3, 11)}
        ' Loading the map connects devices 1 and 3 on channels 10 and 11.
        Assert.True(objManager.LoadIOMap(objMap))
        Assert.Equal(2S, objManager.NumberOfDevicesConnectedInGroup("FloorHeat", TypeOfIO.Output))
        ' With devices 1 and 3 connected, index 1 gives 3.
        Assert.Equal(3S, objManager.ConnectedDeviceNumber("FloorHeat", 1))
        ' The relay number is the AbsChannel of the device's config, 11.
        Assert.Equal(11S, objManager.RelayNumberByDeviceID(CUInt(Relay(3, 11).DeviceID.DeviceID)))

        objManager.DisconnectDevice(CUInt(Relay(3, 11).DeviceID.DeviceID), New CardAttribute With {.CardKind = CARD_KIND.RELAY_CARD})
        Assert.Equal(1S, objManager.NumberOfDevicesConnectedInGroup("FloorHeat", TypeOfIO.Output))
        Assert.False(objManager.IsDeviceConnected("FloorHeat", 3, TypeOfIO.Output))
        Assert.True(objManager.IsDeviceConnected("FloorHeat", 1, TypeOfIO.Output))

        objManager.ConnectDevice("FloorHeat", 2, Relay(2, 12))
        ' Counting by group ID 4 matches counting by its name.
        Assert.Equal(2S, objManager.NumberOfDevicesConnectedInGroup(4S, TypeOfIO.Output))
        objMap.OutputDevicesMap = New List(Of DeviceConfigData) From {Relay(2, 12)}
        ' Loading a new map replaces the connections rather than adding to them: only device 2
        ' remains, so the count is 1.
        objManager.LoadIOMap(objMap)
        Assert.Equal(1S, objManager.NumberOfDevicesConnectedInGroup("FloorHeat", TypeOfIO.Output))
    End Sub
End Class
