''' <summary>
''' The relay devices, with their relay state and mode.
''' </summary>
Friend Class clsRelayDeviceManager
    Inherits clsIODeviceManager

    Sub New()
        MyBase.New(enumIOType.Relay)
    End Sub

    Protected Overrides Function NewDevice(DeviceID As Integer) As clsDevice
        Return New clsRelay(DeviceID)
    End Function

    Sub ConnectDeviceToRelay(DeviceID As Integer, RelayNumber As Integer, IOState As IO_STATE)
        Dim objDevice = Device(DeviceID)
        If objDevice Is Nothing Then Return
        objDevice.IONumber = RelayNumber
        objDevice.IOState = IOState
    End Sub

    Sub UpdateDeviceRelayState(DeviceID As Integer, Status As IO_STATE)
        Dim objDevice = Device(DeviceID)
        If objDevice IsNot Nothing Then objDevice.IOState = Status
    End Sub

    Sub UpdateDeviceRelayMode(DeviceID As Integer, Mode As RELAY_MODE)
        Dim objDevice = Device(DeviceID)
        If objDevice IsNot Nothing Then objDevice.IOMODE = Mode
    End Sub

    ''' <summary>
    ''' Connected relays of the group that are on.
    ''' </summary>
    Function NumberOfActiveRelays(GroupID As Integer) As Integer
        Return m_listDevices.Where(Function(x) x.GroupID = GroupID AndAlso x.IsConnected AndAlso x.IOState = IO_STATE.IO_On).Count
    End Function

    ''' <summary>
    ''' The relay state, or IO_NotConnect for a device not held here or not connected.
    ''' </summary>
    Default Overloads ReadOnly Property Item(DeviceID As Integer) As IO_STATE
        Get
            Dim objDevice = Device(DeviceID)
            If objDevice Is Nothing OrElse Not objDevice.IsConnected Then Return IO_STATE.IO_NotConnect
            Return objDevice.IOState
        End Get
    End Property
End Class
