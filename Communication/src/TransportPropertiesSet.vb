' Holds one transport's settings as plain get/set properties over private fields: serial port,
' timing, server and logging. SetValues is the one place that assigns every field at once. New
' runs it with no arguments, so a fresh object starts from its defaults. Neither SetValues nor the
' property setters check any value, so ranges and consistency are left to whoever reads them.
' Compared with TransportConnectionParameters, it adds serial framing, modem timing, buffer and
' logging settings, and it keeps the server address as an IPAddress.
Imports System.Net
Imports System.IO.Ports
Imports System.Net.Sockets
''' <summary>
''' Holds connection settings. New applies the SetValues defaults, so any property left unset keeps
''' them.
''' </summary>
Public Class TransportPropertiesSet
    ''' <summary>
    ''' The default is "COM1". Nothing here checks that the port exists.
    ''' </summary>
    Private _PortName                       As String 'Port Name to Set this port
    Private _BaudRate                       As Integer
    ''' <summary>
    ''' The defaults are 1000 for modem commands, 2000 for a header and 500 for data. None of them
    ''' is range-checked.
    ''' </summary>
    Private _WaitTimeForModemCommand        As Integer
    Private _WaitTimeForReceiveHeader       As Integer
    Private _WaitTimeForReceiveData         As Integer
    ''' <summary>
    ''' The default 180000 equals BaseTransport.THREE_MINUTE and is twice the 90000 default of
    ''' ITransport.Connect.
    ''' </summary>
    Private _WaitTimeForEstablishConnection As Integer
    Private _Handshake                      As Handshake
    ''' <summary>
    ''' These are kept as Integer counts rather than the System.IO.Ports StopBits enum. The defaults
    ''' are 1 stop bit and 8 data bits.
    ''' </summary>
    Private _StopBit                        As Integer
    Private _DataBit                        As Integer
    ''' <summary>
    ''' Both default to True.
    ''' </summary>
    Private _RtsEnabled                     As Boolean
    Private _DtrEnabled                     As Boolean
    ''' <summary>
    ''' The default is 1. There is no lower-bound check, so 0 or negative values are stored as
    ''' given.
    ''' </summary>
    Private _ReceivedBytesThreshold         As Integer
    Private _CommandWriteTimeout            As Integer
    ''' <summary>
    ''' The default is Nothing, so ServerIPAddress reads Nothing until a caller supplies an address.
    ''' </summary>
    Private _ServerIPAddress                As System.Net.IPAddress
    ''' <summary>
    ''' The Nothing default on SetValues becomes 0 for an Integer, so an unset port reads 0.
    ''' </summary>
    Private _ServerAccessPortNumber         As Integer

    ''' <summary>
    ''' The default 1024 matches the _TCPClientReceiveBufferSize default on ITransport.Connect.
    ''' </summary>
    Private _ReceiveBufferSize              As Integer
    ''' <summary>
    ''' The default is True. Nothing in this class acts on it.
    ''' </summary>
    Private _LogAll                         As Boolean
    Private _LogPath                        As String

    Public Sub New()
        SetValues()
    End Sub

    ''' <summary>
    ''' Every field is overwritten on each call. Calling this again resets earlier property
    ''' assignments to the defaults for any argument left out.
    ''' </summary>
    Public Sub SetValues(Optional ByVal PortName As String = "COM1", Optional ByVal BaudRate As Integer = 9600,
                         Optional ByVal WaitTimeForEstablishConnection As Integer = 180000,
                         Optional ByVal WaitTimeForModemCommand As Integer = 1000,
                         Optional ByVal WaitTimeForReceiveHeader As Integer = 2000,
                         Optional ByVal WaitTimeForReceiveData As Integer = 500,
                         Optional ByVal Handshake As Handshake = Handshake.None,
                         Optional ByVal StopBit As Integer = 1,
                         Optional ByVal DataBit As Integer = 8,
                         Optional ByVal RtsEnabled As Boolean = True,
                         Optional ByVal DtrEnable As Boolean = True,
                         Optional ByVal ReceivedBytesThreshold As Integer = 1,
                         Optional ByVal CommandWriteTimeout As Integer = 500,
                         Optional ByVal ReceiveBufferSize As Integer = 1024,
                         Optional ByVal ServerIPAddress As System.Net.IPAddress = Nothing,
                         Optional ByVal ServerAccessPortNumber As Integer = Nothing,
                         Optional ByVal LogAll As Boolean = True,
                         Optional ByVal LogPath As String = "")


        _PortName = PortName
        _BaudRate = BaudRate
        _WaitTimeForModemCommand = WaitTimeForModemCommand
        _WaitTimeForEstablishConnection = WaitTimeForEstablishConnection
        _WaitTimeForReceiveHeader = WaitTimeForReceiveHeader
        _WaitTimeForReceiveData = WaitTimeForReceiveData
        _Handshake = Handshake
        _StopBit = StopBit
        _DataBit = DataBit
        _RtsEnabled = RtsEnabled
        ' The parameter is named DtrEnable, without the trailing "d" of the DtrEnabled property. A
        ' caller passing it by name must use DtrEnable.
        _DtrEnabled = DtrEnable
        _ReceivedBytesThreshold = ReceivedBytesThreshold
        _CommandWriteTimeout = CommandWriteTimeout
        ' The IPAddress object is stored as given, not parsed or validated here.
        _ServerIPAddress = ServerIPAddress
        _ServerAccessPortNumber = ServerAccessPortNumber

        _ReceiveBufferSize = ReceiveBufferSize
        _LogAll = LogAll
        ' _LogPath first takes the argument as given. The check below also catches Nothing,
        ' because Visual Basic string equality treats Nothing as equal to the empty string.
        _LogPath = LogPath
        ' Log joins this path directly to "Transporter.log", so the fallback application folder
        ' gets a trailing backslash. A typical result is "C:\App\Transporter.log".
        If LogPath = "" Then _LogPath = My.Application.Info.DirectoryPath + "\"

    End Sub

    Public Property PortName() As String
        Get
            Return _PortName
        End Get
        Set(value As String)
            _PortName = value
        End Set
    End Property

    Public Property BaudRate() As Integer
        Get
            Return _BaudRate
        End Get
        Set(value As Integer)
            _BaudRate = value
        End Set
    End Property

    Public Property WaitTimeForModemCommand() As Integer
        Get
            Return _WaitTimeForModemCommand
        End Get
        Set(value As Integer)
            _WaitTimeForModemCommand = value
        End Set
    End Property

    Public Property WaitTimeForReceiveHeader() As Integer
        Get
            Return _WaitTimeForReceiveHeader
        End Get
        Set(value As Integer)
            _WaitTimeForReceiveHeader = value
        End Set
    End Property

    Public Property WaitTimeForReceiveData() As Integer
        Get
            Return _WaitTimeForReceiveData
        End Get
        Set(value As Integer)
            _WaitTimeForReceiveData = value
        End Set
    End Property

    Public Property WaitTimeForEstablishConnection() As Integer
        Get
            Return _WaitTimeForEstablishConnection
        End Get
        Set(value As Integer)
            _WaitTimeForEstablishConnection = value
        End Set
    End Property

    Public Property Handshake() As Handshake
        Get
            Return _Handshake
        End Get
        Set(value As Handshake)
            _Handshake = value
        End Set
    End Property

    ''' <summary>
    ''' This returns the plain count, not a StopBits value.
    ''' </summary>
    Public Property StopBit() As Integer
        Get
            Return _StopBit
        End Get
        Set(value As Integer)
            _StopBit = value
        End Set
    End Property

    Public Property DataBit() As Integer
        Get
            Return _DataBit
        End Get
        Set(value As Integer)
            _DataBit = value
        End Set
    End Property


    Public Property RtsEnabled() As Boolean
        Get
            Return _RtsEnabled
        End Get
        Set(value As Boolean)
            _RtsEnabled = value
        End Set
    End Property
    Public Property DtrEnabled() As Boolean
        Get
            Return _DtrEnabled
        End Get
        Set(value As Boolean)
            _DtrEnabled = value
        End Set
    End Property

    Public Property ReceivedBytesThreshold() As Integer
        Get
            Return _ReceivedBytesThreshold
        End Get
        Set(value As Integer)
            _ReceivedBytesThreshold = value
        End Set
    End Property

    Public Property CommandWriteTimeout() As Integer
        Get
            Return _CommandWriteTimeout
        End Get
        Set(value As Integer)
            _CommandWriteTimeout = value
        End Set
    End Property

    ''' <summary>
    ''' This returns the stored reference as it is. It is Nothing unless an address was set through
    ''' SetValues or this setter.
    ''' </summary>
    Public Property ServerIPAddress() As System.Net.IPAddress
        Get
            Return _ServerIPAddress
        End Get
        Set(value As System.Net.IPAddress)
            _ServerIPAddress = value
        End Set
    End Property

    ''' <summary>
    ''' This reads 0 when no port was supplied, because of the Nothing default on SetValues.
    ''' </summary>
    Public Property ServerAccessPortNumber() As Integer
        Get
            Return _ServerAccessPortNumber
        End Get
        Set(value As Integer)
            _ServerAccessPortNumber = value
        End Set
    End Property

    ''' <summary>
    ''' This is stored as given, so 0 or a negative size is not rejected here.
    ''' </summary>
    Public Property ReceiveBufferSize() As Integer
        Get
            Return _ReceiveBufferSize
        End Get
        Set(value As Integer)
            _ReceiveBufferSize = value
        End Set
    End Property

    Public Property LogAll() As Boolean
        Get
            Return _LogAll
        End Get
        Set(value As Boolean)
            _LogAll = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike SetValues, this setter has no fallback. An empty value or a path without a trailing
    ''' backslash is stored and used as it is.
    ''' </summary>
    Public Property LogPath() As String
        Get
            Return _LogPath
        End Get
        Set(value As String)
            _LogPath = value
        End Set
    End Property

End Class
