''' <summary>
''' This interface is used as interface for Serial Transmit Layer (Via Com on Desktop, or Direct IO on Handheld device.)
''' </summary>
''' <remarks> Interface Transport Layer </remarks>
Public Interface ITransport
    ''' <summary>
    ''' Optional defaults are taken from the declaration the call is bound to. A caller holding an
    ''' ITransport gets these values, so keep them the same as the defaults on
    ''' BaseTransport.Connect.
    ''' </summary>
    Function Connect(Optional ByVal _WaitTimeForEstablishConnection As Integer = 90000,
                     Optional ByVal _PortName As String = "COM1",
                     Optional ByVal _BaudRate As Integer = 9600,
                     Optional ByVal _HandShake As System.IO.Ports.Handshake = IO.Ports.Handshake.None,
                     Optional ByVal _PhoneNumber As String = "",
                     Optional ByVal _IChipSerialNumber As String = "",
                     Optional ByVal _TCPClientReceiveBufferSize As Integer = 1024,
                     Optional ByVal _InternetAccountName As String = "",
                     Optional ByVal _InternetAccountPassword As String = "",
                     Optional ByVal _ServerURL As String = "",
                     Optional ByVal _ServerAccessPortNumber As Integer = -1) As Boolean

    Function Disconnect() As Boolean
    Function Send(ByVal Data() As Byte) As Boolean
    Function Receive(ByRef Data() As Byte, ByVal NumberOfBytesToRead As Integer) As Boolean
    Function BytesToRead() As Integer
    Function OutputBufferIsEmpty() As Boolean
    Sub EmptyInputBuffer()
    Sub EmptyOutputBuffer()

    ''' <summary>
    ''' In BaseTransport this is an integer form of the Port_Status or Connection_Status values,
    ''' where 0 means open or connected.
    ''' </summary>
    ReadOnly Property ConnectionStatus As Integer
    ReadOnly Property PortStatus(ByVal PortName As String) As Integer
    Sub GetPropertiesOfPortInUse(ByRef PortName As String, ByRef PortBaudRate As Integer)
    Function DoneReceiveMessage(ByVal MessageSize As Integer) As Boolean   '-> Was added to allow synch dequeuing of BigBufferFifo.
    ''' <summary>
    ''' RequestedEvent is compared as an integer with BaseTransport.TransportEvents. The handler
    ''' gets only the Boolean argument of the raised event.
    ''' </summary>
    Sub TransportEventsRegisterRequest(ByVal ConsumerEventHandler As Action(Of Boolean), ByVal RequestedEvent As Integer)
    ''' <summary>
    ''' Integer value of BaseTransport.TransporterErrorsCodes, where 0 means no error.
    ''' </summary>
    ReadOnly Property ErrorCode As Integer

    Sub ClosePort()
End Interface
