''' <summary>
''' The devices of one IO kind. AddGroup makes each group's devices, numbered from 0, and they are
''' found by their packed DeviceID. A device is connected while its IONumber is above 0.
''' </summary>
Friend MustInherit Class clsIODeviceManager
    Private m_listGroupIds As New List(Of Byte)
    Private m_enumIOType As enumIOType
    Protected m_listDevices As New List(Of clsDevice)

    Property DevicesGroupIDsTranslator As Func(Of Byte, String)

    Protected Sub New(IOType As enumIOType)
        m_enumIOType = IOType
    End Sub

    Protected MustOverride Function NewDevice(DeviceID As Integer) As clsDevice

    ''' <summary>
    ''' Throws when the group was added before, leaving its devices as they were.
    ''' </summary>
    Sub AddGroup(GroupInfo As structDeviceGroupAttribute)
        If m_listGroupIds.Contains(GroupInfo.GroupID) Then Throw New ArgumentException("Group " & GroupInfo.GroupID & " exists")
        m_listGroupIds.Add(GroupInfo.GroupID)
        For intNumber As Short = 0 To CShort(GroupInfo.TotalDevicesInGroup - 1)
            m_listDevices.Add(NewDevice(DeviceIDBuilder(GroupInfo.GroupID, intNumber, m_enumIOType).DeviceID))
        Next
    End Sub

    Protected Function Device(DeviceID As Integer) As clsDevice
        Return m_listDevices.FirstOrDefault(Function(x) x.ID = DeviceID)
    End Function

    ''' <summary>
    ''' True when the group holds at least one device.
    ''' </summary>
    Function GroupExist(GroupID As Byte) As Boolean
        Return m_listDevices.Exists(Function(x) x.GroupID = GroupID)
    End Function

    Default ReadOnly Property Item(GroupID As Byte, DeviceNumber As Short) As Boolean
        Get
            Return Device(DeviceIDBuilder(GroupID, DeviceNumber, m_enumIOType).DeviceID) IsNot Nothing
        End Get
    End Property

    Sub DisconnectDeviceFromIO(DeviceID As Integer)
        Dim objDevice = Device(DeviceID)
        If objDevice IsNot Nothing Then objDevice.IONumber = -1
    End Sub

    Sub DisconnectIOFromDevice(IONumber As Short)
        For Each objDevice In m_listDevices.Where(Function(x) x.IsConnected AndAlso x.IONumber = IONumber)
            objDevice.IONumber = -1
        Next
    End Sub

    ''' <summary>
    ''' 0 for a device not held here or not connected, so the answers of both managers can be added.
    ''' </summary>
    Function GetDeviceIONumber(DeviceID As Integer) As Integer
        Dim objDevice = Device(DeviceID)
        If objDevice Is Nothing OrElse Not objDevice.IsConnected Then Return 0
        Return objDevice.IONumber
    End Function

    ''' <summary>
    ''' One row per device, connected or not, in the order the groups were added.
    ''' </summary>
    Function DeviceMap() As List(Of structIOAttribute)
        Return m_listDevices.Select(Function(x) IOAttribute(x)).ToList
    End Function

    ''' <summary>
    ''' Puts a row for each connected device into Map under its IO number.
    ''' </summary>
    Sub IOMap(Map As SortedList(Of Integer, structIOAttribute))
        For Each objDevice In m_listDevices.Where(Function(x) x.IsConnected)
            Map(objDevice.IONumber) = IOAttribute(objDevice)
        Next
    End Sub

    Private Function IOAttribute(objDevice As clsDevice) As structIOAttribute
        Dim structRow As structIOAttribute
        structRow.DeviceID = DeviceIDParser(objDevice.ID)
        If DevicesGroupIDsTranslator IsNot Nothing Then structRow.DeviceGroupName = DevicesGroupIDsTranslator(CByte(objDevice.GroupID))
        structRow.IONumber = objDevice.IONumber
        structRow.IOState = objDevice.IOState
        structRow.IOMode = objDevice.IOMODE
        structRow.CardType = objDevice.CardType
        structRow.IOStatus = If(objDevice.IsConnected, DeviceStatus.Connected, DeviceStatus.Disconnected)
        Return structRow
    End Function
End Class
