''' <summary>
''' One device of a group. Its DeviceID keeps the number from zero, as the controller sends it,
''' while DeviceNumber counts from one, as the groups do. It is connected while its ConfigData
''' names a card.
''' </summary>
Public Class cDevice
    Private m_structDeviceID As DeviceID

    Public Sub New(GroupID As Short, DeviceNumber As Short, Optional IOType As DeviceIOType = DeviceIOType.None)
        m_structDeviceID.GroupID = CByte(GroupID)
        m_structDeviceID.DeviceNumber = DeviceNumber - 1
        m_structDeviceID.IOType = IOType
    End Sub

    Public Property ConfigData As DeviceConfigData

    Public Property DeviceGroupKeyName As String

    Public ReadOnly Property ConnectStatus As ConnectStatus
        Get
            Return If(ConfigData.CardKind = CARD_KIND.NONE_CARD, ConnectStatus.Disconnect, ConnectStatus.Connect)
        End Get
    End Property

    Public ReadOnly Property DeviceCardKind As CARD_KIND
        Get
            Return ConfigData.CardKind
        End Get
    End Property

    Public ReadOnly Property DeviceChannel As Short
        Get
            Return ConfigData.AbsChannel
        End Get
    End Property

    Public ReadOnly Property DeviceID As DeviceID
        Get
            Return m_structDeviceID
        End Get
    End Property

    Public Property DeviceIOType As DeviceIOType
        Get
            Return m_structDeviceID.IOType
        End Get
        Set(value As DeviceIOType)
            m_structDeviceID.IOType = value
        End Set
    End Property

    Public ReadOnly Property DeviceNumber As Short
        Get
            Return CShort(m_structDeviceID.DeviceNumber + 1)
        End Get
    End Property

    Public ReadOnly Property GroupID As Short
        Get
            Return m_structDeviceID.GroupID
        End Get
    End Property

    Public ReadOnly Property ID As Integer
        Get
            Return m_structDeviceID.DeviceID
        End Get
    End Property

    ''' <summary>
    ''' DeviceNumber gives the number from one. GroupTypeOfIO gives the TypeOfIO of the IO type
    ''' byte, the index of the group list the device belongs to.
    ''' </summary>
    Public Shared Function ParseDeviceID(DeviceID As Long, Part As DeviceIDParts) As Short
        Dim structID As DeviceID
        structID.DeviceID = CInt(DeviceID)
        If Part = DeviceIDParts.DeviceNumber Then Return CShort(structID.DeviceNumber + 1)
        Select Case structID.IOType
            Case DeviceIOType.AnalogOutput, DeviceIOType.Output, DeviceIOType.OutdoorActionAnalogOutput, DeviceIOType.OutsideSync
                Return TypeOfIO.Output
            Case Else
                Return TypeOfIO.Input
        End Select
    End Function
End Class

Public Enum DeviceIDParts
    DeviceNumber
    GroupTypeOfIO
End Enum

Public Enum ConnectStatus
    Disconnect
    Connect
End Enum

''' <summary>
''' A device on an emergency relay card, as EmergencyCardDevices lists it by slot.
''' </summary>
Public Structure EmergencyDevicesData
    Public Channel As Short
    Public DeviceNumber As Short
    Public GroupKeyName As String
    Public SlotNumber As Short
End Structure
