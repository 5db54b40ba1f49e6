''' <summary>
''' Base device that keeps a DalnoMex.DeviceID built from the integer ID and derives its connection
''' status from the assigned IO number. The identity properties read through to the stored ID
''' struct. After construction, the IONumber setter is the only place that changes the status.
''' IOMODE, IOState and CardType are overridable auto-properties that clsRelay replaces with its own
''' storage.
''' </summary>
Public Class clsDevice
    Implements IDevice

    Friend Sub New(DeviceID As Integer)

        m_strcutDeviceID.DeviceID = DeviceID
        ' Set explicitly because Connected is 0 in DeviceStatus, so an unset field would read as
        ' connected.
        m_enumStatus = DeviceStatus.Disconnected
        ' -1 marks that no IO is assigned yet, which agrees with the Disconnected status set
        ' above.
        m_intIONumber = -1
    End Sub

    Private m_strcutDeviceID As DalnoMex.DeviceID
    Private m_enumStatus As DeviceStatus
    Private m_intIONumber As Integer
    ''' <summary>
    ''' Read Only Device ID Value
    ''' </summary>
    Friend ReadOnly Property ID As Integer Implements IDevice.ID
        Get
            Return m_strcutDeviceID.DeviceID
        End Get

    End Property
    Friend ReadOnly Property GroupID As Integer Implements IDevice.GroupID
        Get
            Return m_strcutDeviceID.GroupID
        End Get

    End Property
    Friend ReadOnly Property IOType As enumIOType Implements IDevice.IOType
        Get
            Return m_strcutDeviceID.IOType
        End Get

    End Property
    ''' <summary>
    ''' Read Only Device Connected Value
    ''' </summary>
    Friend ReadOnly Property IsConnected As Boolean Implements IDevice.IsConnected
        Get
            Return m_enumStatus = DeviceStatus.Connected
        End Get
    End Property
    Friend ReadOnly Property Number As Short Implements IDevice.Number
        Get
            Return m_strcutDeviceID.DeviceNumber
        End Get
    End Property
    ''' <summary>
    ''' Determines the current connected IO of the device
    ''' </summary>
    Friend Property IONumber As Integer Implements IDevice.IONumber
        Get
            Return m_intIONumber
        End Get
        Set(value As Integer)

            m_intIONumber = value
            ' Reset first so that any value not above zero leaves the device disconnected:
            ' IONumber = 3 gives Connected, while 0 or -1 gives Disconnected.
            m_enumStatus = DeviceStatus.Disconnected
            If value > 0 Then
                m_enumStatus = DeviceStatus.Connected
            End If
        End Set
    End Property
    Friend Overridable Property IOMODE As Byte Implements IDevice.IOMode

    Friend Overridable Property IOState As IO_STATE Implements IDevice.IOState

    Friend Overridable Property CardType As Byte Implements IDevice.CardType
End Class
