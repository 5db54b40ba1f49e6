' Wraps a System.IO.Ports SerialPort as a transport. Outgoing bytes are written straight to the
' port, while incoming bytes are copied by the DataReceived event into the base class queue
' m_objFifo; Receive, BytesToRead and DoneReceiveMessage read only that queue. Connect opens the
' port and raises ConnectionProcessComplete with the outcome, and Disconnect closes it and raises
' the disconnection event. Port name and baud rate given to the constructor fill in when OpenPort
' gets an empty name or a zero rate.
Imports System.IO.Ports
Public Class Serial
    Inherits BaseTransport

#Region "data member"
    Private WithEvents m_objSerialComm As SerialPort
    Private Const THRESHOLD As Integer = 1
    Private m_strPortName As String
    Private m_intBaudRate As Integer
    ''' <summary>
    ''' Upper bound 256 gives 257 elements, so one DataReceived event moves at most 257 bytes into
    ''' the queue.
    ''' </summary>
    Private m_tempBuffe(256) As Byte
    ''' <summary>
    ''' Holds the byte count of the latest ReadDataFromBufer pass; it ends as the number of bytes
    ''' actually read.
    ''' </summary>
    Private m_BytesToRead As Integer
#End Region

#Region "Constructors"
    Public Sub New()
        MyBase.New()
        m_objSerialComm = New SerialPort()
    End Sub


    ''' <summary>
    ''' The stored name and rate become the defaults that OpenPort uses when it is called with empty
    ''' or zero arguments.
    ''' </summary>
    Public Sub New(ByVal _PortName As String, ByVal _BaudRate As Integer, ByVal _LoggerPath As String)
        MyBase.New()
        m_strPortName = _PortName
        m_intBaudRate = _BaudRate
        m_strLoggerPath = _LoggerPath
        m_objSerialComm = New SerialPort()
    End Sub
#End Region

#Region "Properties"
    ''' <summary>
    ''' Reports PORT_OPEN only when the port is open and PortName is "" or equals the open port's
    ''' name. For example, with COM3 open, PortStatus("COM1") gives PORT_CLOSE.
    ''' </summary>
    Default Public Overrides ReadOnly Property PortStatus(ByVal PortName As String) As Integer
        Get
            Dim intRetVal As Port_Status

            intRetVal = Port_Status.PORT_CLOSE

            If m_objSerialComm.IsOpen Then
                Select Case PortName
                    Case ""
                        intRetVal = Port_Status.PORT_OPEN
                    Case m_objSerialComm.PortName
                        intRetVal = Port_Status.PORT_OPEN
                End Select
            End If

            Return intRetVal
        End Get
    End Property

    Private ReadOnly Property Device() As SerialPort
        Get
            Try
                Return m_objSerialComm
            Catch cex As Exception
                Return Nothing
            End Try
        End Get
    End Property

#End Region

#Region "Transport Methods"

    ''' <summary>
    ''' An open port is kept when no name is passed, or when both name and rate match. Otherwise it
    ''' is closed and reopened. For example, with COM1 open at 9600, OpenPort("COM1", 19200) reopens
    ''' at 19200, and so does OpenPort("COM1", 0), which reopens at the stored rate.
    ''' </summary>
    Protected Overrides Function OpenPort(Optional ByVal PortName As String = "", Optional ByVal BaudRate As Integer = 0) As Boolean
        If Device Is Nothing Then Return False

        If Device.IsOpen Then
            If PortName = "" Then Return True

            If PortName = Device.PortName And BaudRate = Device.BaudRate Then Return True

            Device.Close()
        End If

        If PortName = "" Then PortName = m_strPortName
        If PortName <> "" Then Device.PortName = PortName
        Device.BaudRate = IIf(BaudRate = 0, m_intBaudRate, BaudRate)

        ' Each failure kind sets its own m_enumErrorCode for the caller: IOException maps to a
        ' missing port, InvalidOperationException to an already open port, and anything else to a
        ' general error.
        Try
            Device.Open()
            Return True
        Catch ioEx As IO.IOException
            m_enumErrorCode = TransporterErrorsCodes.TE_ComPortNotExist
            Log("[Serial],[OpenPort],[" & ioEx.ToString & "]", True)
            Return False
        Catch oiEx As InvalidOperationException
            m_enumErrorCode = TransporterErrorsCodes.TE_ComPortAlreadyOpen
            Log("[Serial],[OpenPort],[" & oiEx.ToString & "]", True)
            Return False
        Catch ex As Exception
            m_enumErrorCode = TransporterErrorsCodes.TE_General
            Log("[Serial],[OpenPort],[" & ex.ToString & "]", True)
            Return False
        End Try
    End Function

    Public Overrides Sub ClosePort()
        Try
            If Device Is Nothing Then Return

            ' Closing only happens when PortStatus("") reports the port open.
            If PortStatus("") = Port_Status.PORT_OPEN Then Device.Close()
        Catch ex As Exception
            Log("[Serial],[ClosePort],[" & ex.ToString & "]", True)
        End Try
    End Sub

    Protected Overrides Sub EmptyPortBuffers()
        If Device Is Nothing Then Return

        Device.DiscardInBuffer()
        Device.DiscardOutBuffer()
    End Sub

    ''' <summary>
    ''' Only checks the queue count, so the bytes stay queued for Receive to take.
    ''' </summary>
    Protected Overrides Function ReceiveExpectedByteComplete(ByVal ExpectedNumberOfByte As Integer) As Boolean
        Dim intNumberOfBytes As Integer

        ' Bytes already moved into m_objFifo by the DataReceived handler, as in Modem.
        intNumberOfBytes = m_objFifo.Count

        If intNumberOfBytes < ExpectedNumberOfByte Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Reads from the driver directly, bypassing m_objFifo. Read may return fewer bytes than asked,
    ''' and then the result is False.
    ''' </summary>
    Protected Overrides Function ReceiveData(ByRef Data() As Byte, ByVal NumberOfBytesToRead As Integer) As Boolean
        Try
            If Device Is Nothing Then Return False

            Return Device.Read(Data, 0, NumberOfBytesToRead) = NumberOfBytesToRead
        Catch ex As Exception
            Log("[Serial],[ReceiveData],[" & ex.ToString & "]", True)
            Return False
        End Try
    End Function

    Protected Overrides Function SendData(ByVal Data() As Byte) As Boolean
        Try
            If Device Is Nothing Then Return False

            ' Discarding both driver buffers drops any inbound bytes not yet moved by
            ' DataReceived; bytes already in m_objFifo are kept.
            EmptyPortBuffers()
            Device.Write(Data, 0, Data.Length)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' SerialPort raises this event on a worker thread, not on the caller's thread.
    ''' </summary>
    Private Sub DataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles m_objSerialComm.DataReceived
        ReadDataFromBufer()

    End Sub
    Private Sub ReadDataFromBufer()

        m_BytesToRead = Device.BytesToRead

        If m_BytesToRead = 0 Then Exit Sub


        If m_BytesToRead > m_tempBuffe.Length Then 'check if data recieved is bigger than temp buffer
            m_BytesToRead = m_tempBuffe.Length
        End If

        Try
            ' The real count returned by Read replaces the requested one, so only bytes received
            ' are queued. After an exception the count is zero and nothing is queued.
            m_BytesToRead = Device.Read(m_tempBuffe, 0, m_BytesToRead)
        Catch ex As Exception
            m_BytesToRead = 0
            Log("[Serial],[ReadDataFromBufer],[" & ex.ToString & "]", True)
        End Try

        For i As Integer = 0 To m_BytesToRead - 1
            m_objFifo.Enqueue(m_tempBuffe(i))
        Next

    End Sub
#End Region

#Region "Implement Abstract Methods"

    ''' <summary>
    ''' Only _PortName and _BaudRate are used here, defaulting to COM1 at 9600.
    ''' </summary>
    Public Overrides Function Connect(Optional ByVal _WaitTimeForEstablishConnection As Integer = 90000, Optional ByVal _PortName As String = "COM1", Optional ByVal _BaudRate As Integer = 9600, _
                                      Optional ByVal _HandShake As Handshake = Handshake.None, Optional ByVal _PhoneNumber As String = "", Optional ByVal _IChipSerialNumber As String = "", Optional ByVal _TCPClientReceiveBufferSize As Integer = 1024, _
                                      Optional ByVal _InternetAccountName As String = "", Optional ByVal _InternetAccountPassword As String = "", Optional ByVal _ServerURL As String = "", Optional ByVal _ServerAccessPortNumber As Integer = -1) As Boolean

        OpenPort(_PortName, _BaudRate)

        If Me.PortStatus("") = BaseTransport.Port_Status.PORT_OPEN Then

            RaiseTransportEvent(TransportEvents.ConnectionProcessComplete, True, 0, "") 'Raising Status Event
            Return True
        End If

        RaiseTransportEvent(TransportEvents.ConnectionProcessComplete, False, 0, "") 'Raising Status Event

        Return False
    End Function

    Public Overrides Function Disconnect() As Boolean
        Dim blRes As Boolean
        If Device Is Nothing Then Return False
        blRes = True
        ClosePort()
        ' Success means PortStatus reports the port closed after ClosePort.
        blRes = (PortStatus("") = BaseTransport.Port_Status.PORT_CLOSE)
        RaiseTransportEvent(TransportEvents.DisonnectionProcessComplete, blRes, 0, "") 'Raising Status Event
        Return blRes
    End Function

    ''' <summary>
    ''' Takes bytes from m_objFifo. If fewer than NumberOfBytesToRead are queued, Dequeue throws and
    ''' the result is False, with Data partly filled and those bytes already removed. Callers check
    ''' DoneReceiveMessage first, and Data must hold at least NumberOfBytesToRead elements.
    ''' </summary>
    Public Overrides Function Receive(ByRef Data() As Byte, ByVal NumberOfBytesToRead As Integer) As Boolean
        Dim Index As Integer

        Try
            If Device Is Nothing Then Return False

            For Index = 0 To NumberOfBytesToRead - 1
                Data(Index) = m_objFifo.Dequeue
            Next
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Overrides Function Send(ByVal Data() As Byte) As Boolean
        Try
            If Device Is Nothing Then Return False

            ' As in SendData, unread driver input is discarded before writing. Writing to a closed
            ' port throws, so the result is then False.
            EmptyPortBuffers()
            Device.Write(Data, 0, Data.Length)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function


    Public Overrides Function DoneReceiveMessage(ByVal MessageSize As Integer) As Boolean
        Return ReceiveExpectedByteComplete(MessageSize)
    End Function

    ''' <summary>
    ''' Counts only bytes already moved into m_objFifo, not bytes still in the driver buffer.
    ''' </summary>
    Public Overrides Function BytesToRead() As Integer
        If Device Is Nothing Then Return 0

        Return m_objFifo.Count
    End Function
    ''' <summary>
    ''' Clears both the driver buffer and m_objFifo, so neither source yields stale bytes afterward.
    ''' </summary>
    Public Overrides Sub EmptyInputBuffer()
        If Device Is Nothing Then Return

        Device.DiscardInBuffer()
        m_objFifo.Clear()
    End Sub

    Public Overrides Sub EmptyOutputBuffer()
        If Device Is Nothing Then Return

        Device.DiscardOutBuffer()
    End Sub


#End Region

End Class
