''' <summary>
''' Contract for relay and analog-output devices: their identity is read-only, while IO number,
''' state, mode and card type can be set.
''' </summary>
Public Interface IDevice
    ReadOnly Property GroupID As Integer
    ReadOnly Property IOType As enumIOType
    ReadOnly Property Number As Short
    ReadOnly Property ID As Integer
    Property IONumber As Integer

    ReadOnly Property IsConnected As Boolean
    Property IOState As IO_STATE

    Property IOMode As Byte

    Property CardType As Byte


End Interface
