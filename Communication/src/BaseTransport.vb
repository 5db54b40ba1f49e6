' Defines the shared base for every transport medium, plus two small data types used when
' connecting. Subclasses must supply Connect, Disconnect, Send, Receive and DoneReceiveMessage.
' The base holds the state they share: a synchronized FIFO, an input buffer, a reset event, and an
' error code that ErrorCode reports as an Integer. Consumers register callbacks through
' TransportEventsRegisterRequest, and subclasses notify them with RaiseTransportEvent. Log sends
' every message to debug output and appends error messages to a file under m_strLoggerPath, which
' it rotates into an Archive folder.
Imports System.Threading
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.IO

''' <summary>
''' Abstract class - by nature, to be inherited by transport objects with changing transmission media such as Modem, Wireless, BlueTooth, Internet, etc.
''' </summary>
''' <remarks>Base class for all transmit layers.</remarks>
Public MustInherit Class BaseTransport
    Implements ITransport
    ''' <summary>
    ''' CONNECTED is 0, the same value as PORT_OPEN. So when ConnectionStatus simply passes through
    ''' PortStatus, an open port reads as CONNECTED.
    ''' </summary>
    Public Enum Connection_Status
        CONNECTED = &H0
        DISCONNECTED
    End Enum

    Public Enum Port_Status
        PORT_OPEN = &H0
        PORT_CLOSE         ' Port does not exist or device not plugged in
    End Enum

    ''' <summary>
    ''' Pairs one event with one callback. RaiseTransportEvent scans a list of these pairs to decide
    ''' whose callback to run.
    ''' </summary>
    Protected Structure ConsumersEventsHandlers
        Dim EventRequested As TransportEvents
        Dim EventsHandler As Action(Of Boolean)
    End Structure

    ''' <summary>
    ''' The four values 0 to 3 follow the same order as the first four CommunicationEvents. An
    ''' Integer event number from a consumer therefore means the same event in both enums.
    ''' </summary>
    Protected Enum TransportEvents
        ConnectionProcessComplete
        DisonnectionProcessComplete
        RequestToDisconnectCommunication
        CennectionShutDown
    End Enum

    Protected Enum TransporterErrorsCodes
        TE_None
        TE_ComPortNotExist
        TE_ComPortAlreadyOpen
        TE_ModemFailedToInit
        TE_ModemConnectionFailedDueToNoCarriar
        TE_ModemConnectionFailedDueToBusy
        TE_ModemConnectionFailedDueToNoDialTone
        TE_ModemConnectionFailedDueToNoAnswer
        TE_ModemConnectionFailedDueToTimeout
        TE_ModemHungupFailed
        TE_ModemGeneralError
        TE_InternetTimeOut
        TE_InternetSocketClose
        TE_InvalidConnectionSetupParameters
        TE_ConnectionAbortedByUser
        TE_General
    End Enum

    Protected m_objManualResetEvent As ManualResetEvent
    Protected m_byteArrayInputBuffer As Byte()
    ''' <summary>
    ''' TransportEventsRegisterRequest adds to this registry and RaiseTransportEvent reads it.
    ''' Nothing here ever removes an entry.
    ''' </summary>
    Protected m_objConsumersEventsHandlers As New List(Of ConsumersEventsHandlers)
    ''' <summary>
    ''' File names are appended to this prefix directly, so it must end with a path separator. An
    ''' empty prefix resolves against the current directory.
    ''' </summary>
    Protected m_strLoggerPath As String
    ''' <summary>
    ''' Subclasses set this value, and the ErrorCode property exposes it as its Integer value.
    ''' </summary>
    Protected m_enumErrorCode As TransporterErrorsCodes

    ''' <summary>
    ''' Values are in milliseconds. CurrentTimeInMilisecends uses ONE_MINUTE to scale minutes and
    ''' hours.
    ''' </summary>
    Public Const ONE_MINUTE = 60000
    Public Const TWO_MINUTE = 120000
    Public Const THREE_MINUTE = 180000

    Public MustOverride Function Connect(Optional ByVal _WaitTimeForEstablishConnection As Integer = 90000, Optional ByVal _PortName As String = "COM1", Optional ByVal _BaudRate As Integer = 9600, Optional ByVal _HandShake As System.IO.Ports.Handshake = IO.Ports.Handshake.None, Optional ByVal _PhoneNumber As String = "", Optional _IChipSerialNumber As String = "", Optional ByVal _TCPClientReceiveBufferSize As Integer = 1024, Optional ByVal _InternetAccountName As String = "", Optional _InternetAccountPassword As String = "", Optional ByVal _ServerURL As String = "", Optional ByVal _ServerAccessPortNumber As Integer = -1) As Boolean Implements ITransport.Connect
    Public MustOverride Function Disconnect() As Boolean Implements ITransport.Disconnect
    Public MustOverride Function Receive(ByRef Data() As Byte, ByVal NumberOfBytesToRead As Integer) As Boolean Implements ITransport.Receive
    Public MustOverride Function Send(ByVal Data() As Byte) As Boolean Implements ITransport.Send
    Public MustOverride Function DoneReceiveMessage(ByVal MessageSize As Integer) As Boolean Implements ITransport.DoneReceiveMessage

    ''' <summary>
    ''' Untyped Queue, so items are Objects and must be cast when dequeued. It is filled on the
    ''' port's or poll timer's thread and emptied on the reader's, so each call is synchronized.
    ''' </summary>
    Protected m_objFifo As Queue = Queue.Synchronized(New Queue)
    ''' <summary>
    ''' The 90000 ms default matches the default of Connect's _WaitTimeForEstablishConnection
    ''' parameter.
    ''' </summary>
    Protected m_intWaitTimeForEstablishConnection As Integer = 90000

#Region " Abstract Methods "

    ''' <summary>
    ''' The base getter has no Return, so it yields the Integer default 0, which is PORT_OPEN.
    ''' Subclasses override it to report a real state.
    ''' </summary>
    Overridable ReadOnly Property PortStatus(ByVal PortName As String) As Integer Implements ITransport.PortStatus
        Get
            Dim intPortStatus As Port_Status = Port_Status.PORT_OPEN
        End Get
    End Property

    Overridable ReadOnly Property ConnectionStatus As Integer Implements ITransport.ConnectionStatus
        Get
            ' Passes an empty port name, so an override of PortStatus must decide for itself which
            ' port an empty name refers to.
            Return PortStatus("")
        End Get
    End Property

    ReadOnly Property ErrorCode As Integer Implements ITransport.ErrorCode
        Get
            Return m_enumErrorCode
        End Get
    End Property

    ''' <summary>
    ''' Only EventParam1 reaches the handlers. Matching handlers run synchronously on the caller's
    ''' thread in registration order, and an exception thrown by a handler propagates to the
    ''' subclass that raised the event. If no entry matches, nothing happens.
    ''' </summary>
    Protected Sub RaiseTransportEvent(ByVal TransportEvent As Integer, Optional EventParam1 As Boolean = True, Optional ByVal EventParam2 As Integer = 0, Optional eventParam3 As String = "")
        For Each objEventHandler In m_objConsumersEventsHandlers
            If objEventHandler.EventRequested = TransportEvent Then
                objEventHandler.EventsHandler.Invoke(EventParam1)
            End If
        Next
    End Sub

    ''' <summary>
    ''' These overridable hooks default to success or to doing nothing, so a subclass overrides only
    ''' the ones its medium needs.
    ''' </summary>
    Protected Overridable Function OpenPort(Optional ByVal PortName As String = "", Optional ByVal BaudRate As Integer = 0) As Boolean
        Return True
    End Function

    Protected Overridable Sub EmptyPortBuffers()
    End Sub

    Protected Overridable Function ReceiveExpectedByteComplete(ByVal ExpectedNumberOfByte As Integer) As Boolean
        Return True
    End Function

    Protected Overridable Function ReceiveData(ByRef Data() As Byte, ByVal NumberOfBytesToRead As Integer) As Boolean
        Return True
    End Function


    Protected Overridable Function SendData(ByVal Data() As Byte) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returns milliseconds since local midnight. For example, 01:02:03.004 gives 4 + 3×1000 +
    ''' 2×60000 + 1×3600000 = 3,723,004. The range is 0 to 86,399,999, and the count restarts at 0
    ''' at midnight, so a difference taken across midnight is negative.
    ''' </summary>
    Protected Function CurrentTimeInMilisecends() As Long
        Dim dtNow As DateTime = Now
        Dim Milisecondes As Integer = dtNow.Millisecond() 'milisecond
        Dim CurrentTime As Long = Milisecondes + dtNow.Second() * 1000 + dtNow.Minute() * ONE_MINUTE + dtNow.Hour() * 60 * ONE_MINUTE
        Return CurrentTime
    End Function

    Protected Sub Log(ByVal msg As String, Optional ByVal IsError As Boolean = True)
        Try
            ' Rotation runs before the write, so the new line starts a fresh file. A file can grow
            ' slightly past the limit by the one message written after the check.
            If LoggerFileToBig() Then MoveLoggerFileToArchive()
            Dim currentTime As String = DateTime.Now.ToLongTimeString() & ":" & DateTime.Now.Millisecond
            If IsError Then msg = "[ERROR]," + msg Else msg = "[INFO]," + msg
            ' The timestamp is appended with no separator, e.g. "[ERROR],Port closed" followed
            ' directly by the long time string, a colon and the millisecond.
            msg += currentTime
            ' Debug.WriteLine is conditional on the DEBUG symbol, so INFO messages appear only in
            ' debug builds.
            Debug.WriteLine(msg)
            If IsError Then
                ' Only error messages are written to the file. Any failure, including a rotation
                ' or write exception, is swallowed so that logging never interrupts the caller.
                My.Computer.FileSystem.WriteAllText(m_strLoggerPath + "Transporter.log", msg + vbNewLine, True)
            End If
        Catch ex As Exception
        End Try
    End Sub


#End Region

#Region " Logger Handling "
    Private Function LoggerFileToBig() As Boolean
        If Not My.Computer.FileSystem.FileExists(m_strLoggerPath + "Transporter.log") Then Return False
        Dim file As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(m_strLoggerPath + "Transporter.log")
        ' The rotation threshold is 5,000,000 bytes.
        If file.Length >= 5000000 Then
            Return True
        End If
        Return False
    End Function

    Private Function MoveLoggerFileToArchive() As Boolean
        Try
            'First find the Max File with the Diffrent Number on Archive Folder (In Order to Switch Between 4 Log files)
            Dim file As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(m_strLoggerPath + "Transporter.log")
            Dim filesCollection As System.Collections.ObjectModel.ReadOnlyCollection(Of String) = My.Computer.FileSystem.GetFiles(m_strLoggerPath + "Archive")
            ' Trace: with an empty Archive folder the number stays 1, giving Transporter_1.Log.
            ' With only Transporter_2.Log present, the loop raises the number to 2, finds that
            ' name already exists and raises it to 3, giving Transporter_3.Log.
            Dim maxFileNumber As Integer = 1
            For Each f As String In filesCollection
                file = My.Computer.FileSystem.GetFileInfo(f)
                If file.Name.Contains("Transporter") Then
                    maxFileNumber += 1
                    If My.Computer.FileSystem.FileExists(m_strLoggerPath + "Archive\Transporter_" & maxFileNumber & ".Log") Then maxFileNumber += 1
                End If
            Next
            'Move The File
            My.Computer.FileSystem.MoveFile(My.Computer.FileSystem.GetFileInfo(m_strLoggerPath + "Transporter.log").FullName, m_strLoggerPath + "Archive\Transporter_" & maxFileNumber & ".Log")
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region " Interface ITransporte Methods "
    Overridable Sub ClosePort() Implements ITransport.ClosePort
    End Sub

    Overridable Sub GetPropertiesOfPortInUse(ByRef PortName As String, ByRef PortBaudRate As Integer) Implements ITransport.GetPropertiesOfPortInUse
    End Sub

    Overridable Function OutputBufferIsEmpty() As Boolean Implements ITransport.OutputBufferIsEmpty
        Return True
    End Function

    Overridable Function BytesToRead() As Integer Implements ITransport.BytesToRead
        ' Nothing in an Integer function yields 0.
        Return Nothing
    End Function

    Overridable Sub EmptyInputBuffer() Implements ITransport.EmptyInputBuffer

    End Sub

    Overridable Sub EmptyOutputBuffer() Implements ITransport.EmptyOutputBuffer

    End Sub

    ''' <summary>
    ''' RequestedEvent is stored as a TransportEvents value. No duplicate check is made, so
    ''' registering the same callback twice makes it run twice per event.
    ''' </summary>
    Sub TransportEventsRegisterRequest(ByVal ConsumerEventHandler As System.Action(Of Boolean), ByVal RequestedEvent As Integer) Implements ITransport.TransportEventsRegisterRequest
        Dim objConsumer As New ConsumersEventsHandlers
        objConsumer.EventRequested = RequestedEvent
        objConsumer.EventsHandler = ConsumerEventHandler
        m_objConsumersEventsHandlers.Add(objConsumer)
    End Sub
#End Region

End Class

Public Structure CommunicarionErrorInfo
    Public ErrorCode As CommunicationErrorCodes
    Public ConnectionType As TransportersType
    Public PhoneNumber As String
    Public InternetDeviceSN As String
    Public Account As String
    Public PWD As String
    Public ErrorDescription As String
    Public ModuleName As String
    Public FunctionName As String
    Public URL As String

    ''' <summary>
    ''' Sets only ErrorCode and ModuleName. Every string field stays Nothing until the caller fills
    ''' it.
    ''' </summary>
    Public Sub New(ByVal ModuleName As String)
        ErrorCode = CommunicationErrorCodes.CE_None
        Me.ModuleName = ModuleName
    End Sub
End Structure
Public Class TransportConnectionParameters
    Private _PortName As String
    Private _PhoneNumber As String
    Private _BaudRate As Integer
    Private _WaitTimeForEstablishConnection As Integer
    Private _ServerIPAddress As String
    Private _ServerAccessPortNumber As Integer

    ''' <summary>
    ''' Starts from SetValues' defaults: COM1 at 9600 baud, a 180000 ms (three-minute) wait and
    ''' server port 0. Connect uses different defaults: 90000 ms and port -1.
    ''' </summary>
    Public Sub New()

        SetValues()


    End Sub

    Public Sub SetValues(Optional ByVal PortName As String = "COM1", Optional ByVal BaudRate As Integer = 9600, Optional ByVal PhoneNumber As String = "", Optional ByVal WaitTimeForEstablishConnection As Integer = 180000, Optional ByVal ServerIPAddress As String = "", Optional ByVal ServerAccessPortNumber As Integer = 0)
        _PortName = PortName
        _PhoneNumber = PhoneNumber
        _BaudRate = BaudRate
        _ServerIPAddress = ServerIPAddress
        _ServerAccessPortNumber = ServerAccessPortNumber
        _WaitTimeForEstablishConnection = WaitTimeForEstablishConnection
    End Sub


    Public Property PortName() As String
        Get
            Return _PortName
        End Get
        Set(value As String)
            _PortName = value
        End Set
    End Property

    Public Property PhoneNumber() As String
        Get
            Return _PhoneNumber
        End Get
        Set(value As String)
            _PhoneNumber = value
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


    Public Property WaitTimeForEstablishConnection() As Integer
        Get
            Return _WaitTimeForEstablishConnection
        End Get
        Set(value As Integer)
            _WaitTimeForEstablishConnection = value
        End Set
    End Property

    Public Property ServerIPAddress() As String
        Get
            Return _ServerIPAddress
        End Get
        Set(value As String)
            _ServerIPAddress = value
        End Set
    End Property

    Public Property ServerAccessPortNumber() As Integer
        Get
            Return _ServerAccessPortNumber
        End Get
        Set(value As Integer)
            _ServerAccessPortNumber = value
        End Set
    End Property
End Class
