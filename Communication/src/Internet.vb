' Writes timestamped log lines to a file and moves bytes between a caller and a TCP server. Logger
' appends one bracketed line per call and moves the file into an Archive folder once it reaches
' its size limit. Internet opens a TcpClient with an asynchronous connect bounded by a wait event.
' A 100 ms timer then polls the NetworkStream and copies arriving bytes into the inherited FIFO,
' and Receive dequeues from that FIFO. Send clears the FIFO before writing, and Send and Receive
' both fail until Connect has opened a stream.
Option Explicit On

Imports System.Net.Sockets
Imports System.IO
Imports System.Threading
Imports System.Net
Imports System.IO.Directory
Imports System.IO.Ports
Imports System.Threading.Thread
Imports System.Reflection

Imports NetStreamClient = System.Net.Sockets.NetworkStream
Imports VelvonoGeneric


''' <summary>
''' Appends log lines to LoggerFileName and archives that file once it grows past LoggerMaxSize
''' bytes.
''' </summary>
Public Class Logger

    Property LoggerFileName As String = "Communication.log"
    Property m_strLoggerPath As String = My.Application.Info.DirectoryPath
    ''' <summary>
    ''' Size limit in bytes, compared with the log file's length before each write.
    ''' </summary>
    Property LoggerMaxSize As Integer = 5000000

    Private m_objTextEncoding As System.Text.Encoding = System.Text.Encoding.Default
    ''' <summary>
    ''' Computed once when the object is built, from the path at that moment, so later changes to
    ''' LoggerPath do not move the archive folder.
    ''' </summary>
    Private m_strLoggerArchive As String = m_strLoggerPath & "\Archive"

    ''' <summary>
    ''' While the file name is still the default, Value is prefixed to it as given, so Value must
    ''' already end with a backslash. After that, a missing backslash is added and the name is reset
    ''' to Value plus Communication.log. For example, Value Logs\ gives Logs\Communication.log.
    ''' </summary>
    Property LoggerPath() As String
        Get
            Return (m_strLoggerPath)
        End Get

        Set(ByVal Value As String)
            If LoggerFileName = "Communication.log" Then
                LoggerFileName = Value & LoggerFileName
            Else
                If Value.LastIndexOf("\"c) <> (Value.Length - 1) Then
                    Value &= "\"
                End If

                LoggerFileName = Value & "Communication.log"
            End If

            m_strLoggerPath = Value
        End Set
    End Property

    ''' <summary>
    ''' Builds one line from the ERROR tag and a local timestamp. Module, Function, House, Table and
    ''' Attempt are added only when non-empty or above zero, and log_str is always added. The line
    ''' plus CRLF goes to the log file and to the debug output. The size check runs before the
    ''' write, so the line that crosses the limit stays in the old file and the next call archives
    ''' it.
    ''' </summary>
    Friend Sub WriteErrorToLog(Optional ByVal module_nm As String = "", Optional ByVal func_nm As String = "",
                               Optional ByVal control_num As Byte = 0, Optional ByVal table_number As Integer = 0,
                               Optional ByVal log_str As String = "", Optional ByVal attempt As Integer = 0)
        Dim str_msecList As String
        Dim str_dta As String
        If LoggerFileToBig() Then
            MoveLoggerFileToArchive()
        End If

        str_dta = ""
        ' Milliseconds are not padded, so 7 ms is written as ":7".
        str_msecList = ":" & Now.Millisecond.ToString
        Try
            str_dta = "[ERROR MSG:]," & "[Date: " & My.Computer.Clock.LocalTime & str_msecList & "]"

            If module_nm <> "" Then
                str_dta &= ",[Module: " & module_nm & "],"
            End If

            If func_nm <> "" Then
                str_dta &= ",[Function: " & func_nm & "],"
            End If

            If control_num > 0 Then
                str_dta &= ",[House: " & control_num & "],"
            End If

            If table_number > 0 Then
                str_dta &= ",[Table: " & table_number & "],"
            End If

            str_dta &= ",[" & log_str & "],"

            If attempt > 0 Then
                str_dta &= ",[Attempt: " & attempt & "],"
            End If

            ' Any failure from here on is swallowed, so a missing folder or a locked file silently
            ' drops the line.
            My.Computer.FileSystem.WriteAllText(LoggerFileName, str_dta & vbCrLf, True, m_objTextEncoding)

            Debug.WriteLine(str_dta)
        Catch ex As Exception
            'do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same layout as WriteErrorToLog but with the INFO tag, fields without trailing
    ''' commas, and log_str after a comma and space. Write failures are swallowed here as well.
    ''' </summary>
    Friend Sub WriteInfoToLog(Optional ByVal module_nm As String = "", Optional ByVal func_nm As String = "",
                                   Optional ByVal control_num As Byte = 0, Optional ByVal table_number As Integer = 0,
                                   Optional ByVal log_str As String = "", Optional ByVal attempt As Integer = 0,
                                   Optional ByVal write_anyway As Boolean = False,
                                   Optional ByVal WriteToDebugModuleOnly As Boolean = False,
                                   Optional ByVal EmphasisMsg As Boolean = False)

        Dim str_msecList As String
        Dim str_dta As String
        If LoggerFileToBig() Then
            MoveLoggerFileToArchive()
        End If

        str_dta = "[INFO MSG:] "
        str_msecList = ":" & Now.Millisecond.ToString

        Try
            ' Puts log_str between two rows of stars on their own lines, so the entry spans
            ' several lines in the file.
            If EmphasisMsg Then
                log_str = vbCrLf & "**************************************************************************************" & vbCrLf _
                          & "************              " & log_str & "              ************" & vbCrLf _
                          & "**************************************************************************************" & vbCrLf
            End If


            str_dta &= "[Date: " & My.Computer.Clock.LocalTime & str_msecList & "]"

            If module_nm <> "" Then
                str_dta &= ",[Module: " & module_nm & "]"
            End If

            If func_nm <> "" Then
                str_dta &= ",[Function: " & func_nm & "]"
            End If

            If control_num > 0 Then
                str_dta &= ",[House: " & control_num & "]"
            End If

            If table_number > 0 Then
                str_dta += ",[Table: " & IIf(table_number = 0, "", table_number) & "]"
            End If

            str_dta &= ", " & log_str

            If attempt > 0 Then
                str_dta &= ",[Attempt: " & attempt & "]"
            End If

            My.Computer.FileSystem.WriteAllText(LoggerFileName, str_dta & vbCrLf, True, m_objTextEncoding)

            Debug.WriteLine(str_dta)
        Catch ex As Exception
            'do nothing
        End Try

    End Sub

    ''' <summary>
    ''' A missing file counts as not too big, so the first write creates it instead of trying to
    ''' archive it.
    ''' </summary>
    Private Function LoggerFileToBig() As Boolean
        Dim lfileerrorLog As IO.FileInfo

        ' In case the file not exist.
        If Not My.Computer.FileSystem.FileExists(LoggerFileName) Then
            Return False
        End If

        lfileerrorLog = My.Computer.FileSystem.GetFileInfo(LoggerFileName)

        If lfileerrorLog.Length >= LoggerMaxSize Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Moves the current log into the archive folder and creates that folder if needed. The new
    ''' name is Communication_N.Log, where N is one more than the number of files whose path
    ''' contains Communication_. With two such files present, the log becomes Communication_3.Log.
    ''' Callers ignore the False result and keep appending to the current file.
    ''' </summary>
    Private Function MoveLoggerFileToArchive() As Boolean
        Dim lFileLog As IO.FileInfo
        Dim archived_filesStr As System.Collections.ObjectModel.ReadOnlyCollection(Of String)
        Dim new_file_num As Integer

        Try
            lFileLog = My.Computer.FileSystem.GetFileInfo(LoggerFileName)

            If Not My.Computer.FileSystem.DirectoryExists(m_strLoggerArchive) Then
                My.Computer.FileSystem.CreateDirectory(m_strLoggerArchive)
            End If

            archived_filesStr = My.Computer.FileSystem.GetFiles(m_strLoggerArchive)

            new_file_num = 1
            For Each archievedfileStr As String In archived_filesStr
                If archievedfileStr.Contains("Communication_") Then
                    new_file_num += 1
                End If
            Next

            lFileLog.MoveTo(m_strLoggerArchive & "\Communication_" & new_file_num & ".Log")

            Return True
        Catch ex As Exception
            'do nothing
            Return False
        End Try
    End Function

End Class

''' <summary>
''' A TCP transport that connects to a fixed server address and port and buffers received bytes in
''' the inherited FIFO through timer polling.
''' </summary>
Public Class Internet
    Inherits BaseTransport

#Region "Variables"

    Private m_objTcpClient As System.Net.Sockets.TcpClient
    Private m_objStreem As NetStreamClient

    Private m_mreConnectComplete As ManualResetEvent
    Private m_mreReadDone As ManualResetEvent
    Private m_mreWriteDone As ManualResetEvent

    Private m_boolReadCompleted As Boolean = False
    Private m_boolWriteCompleted As Boolean = False

    Private m_objAsyncResult As IAsyncResult
    ''' <summary>
    ''' Number of bytes placed in the input buffer by the last timer read; SendData resets it to
    ''' zero.
    ''' </summary>
    Private m_intInternalBufferNextPosition As Integer = 0

#End Region

    ''' <summary>
    ''' Stores the connection settings used later by Connect and ConnectTCPClient. The timer is
    ''' stopped here so polling starts only after a successful connect.
    ''' </summary>
    Sub New(_TCPClientReceiveBufferSize As Integer, _ServerIPAddress As IPAddress, _ServerAccessPortNumber As Integer, _WaitTimeForEstablishConnection As Integer, _LoggerPath As String)

        m_intTCPClientReceiveBufferSize = _TCPClientReceiveBufferSize
        m_objServerIPAddress = _ServerIPAddress
        m_intServerAccessPortNumber = _ServerAccessPortNumber
        m_intWaitTimeForEstablishConnection = _WaitTimeForEstablishConnection
        m_strLoggerPath = _LoggerPath
        ' ReDim with size N gives N+1 elements (0 to N), so a read of N bytes always fits.
        ReDim m_byteArrayInputBuffer(_TCPClientReceiveBufferSize)
        m_timer.Stop()

    End Sub

#Region "Properties"
    ''' <summary>
    ''' Connected only when a client exists, the machine reports a network, and the client's
    ''' Connected flag is set. That flag reflects the last socket operation, not a live check.
    ''' </summary>
    Overrides ReadOnly Property ConnectionStatus() As Integer
        Get
            If m_objTcpClient Is Nothing Then
                Return Connection_Status.DISCONNECTED
            End If

            If My.Computer.Network.IsAvailable = True Then
                If m_objTcpClient.Connected() = True Then
                    Return Connection_Status.CONNECTED
                End If
            End If
            Return (Connection_Status.DISCONNECTED)
        End Get
    End Property

#End Region

#Region "Methodes"

    Private Sub ConnectTCPClient()
        'Connect an internet tcp client to a server
        Try

            Log("[Internet],[ConnectTCPClient]", False)
            m_objTcpClient = New System.Net.Sockets.TcpClient()
            m_mreConnectComplete = New ManualResetEvent(False)
            m_objTcpClient.ReceiveBufferSize = m_intTCPClientReceiveBufferSize

            ' The callback only signals the event, and success is judged after the wait. A refused
            ' connect also completes and signals. GetStream then throws because the client is not
            ' connected, and the catch reports TE_InternetSocketClose.
            m_objTcpClient.BeginConnect(m_objServerIPAddress, m_intServerAccessPortNumber, AddressOf ConnectResultCallback, Nothing)

            ' Waits up to m_intWaitTimeForEstablishConnection milliseconds. If no signal arrives
            ' in time, the result is TE_InternetTimeOut and a failed ConnectionProcessComplete.
            If m_mreConnectComplete.WaitOne(m_intWaitTimeForEstablishConnection, False) Then
                Log("[Internet],[ConnectTCPClient],[Connect Succeeded]", False)
                m_objStreem = m_objTcpClient.GetStream()
                ' Polling starts only once a stream exists, because the timer handler reads
                ' m_objStreem directly.
                m_timer.Start()
                m_timer.Interval = 100
                RaiseTransportEvent(TransportEvents.ConnectionProcessComplete, True, 0, "")
            Else
                m_enumErrorCode = TransporterErrorsCodes.TE_InternetTimeOut
                Log("[Internet],[ConnectTCPClient],[Connect Failed: Timeout]", True)
                RaiseTransportEvent(TransportEvents.ConnectionProcessComplete, False, 0, "")
            End If

        Catch ex As Exception
            m_enumErrorCode = TransporterErrorsCodes.TE_InternetSocketClose
            Log("[Internet],[ConnectTCPClient],[Connect Failed: " & ex.ToString & "]", True)
            RaiseTransportEvent(TransportEvents.ConnectionProcessComplete, False, 0, "")
        End Try
    End Sub

    Private Function DisconnectTCPClient() As Boolean
        Try
            If (Not m_objTcpClient Is Nothing) Then
                ' The client and stream are closed whether or not the client is still Connected;
                ' only the shutdown needs a live connection.
                Log("[Internet],[DisconnectTCPClient]", False)
                If m_objTcpClient.Connected Then
                    m_objTcpClient.Client.Shutdown(SocketShutdown.Both)
                End If
                m_objTcpClient.Client.Close()
                If (Not m_objStreem Is Nothing) Then m_objStreem.Close()
                m_objTcpClient.Close()
                m_objStreem = Nothing
                m_objTcpClient = Nothing
            End If

            Return True

        Catch ex As Exception
            Log("[Internet],[DisconnectTCPClient],[Connect Failed: " & ex.ToString & "]", True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Takes bytes from the FIFO filled by the timer, not from the socket. The caller should check
    ''' BytesToRead first, and Data must hold at least NumberOfBytesToRead elements.
    ''' </summary>
    Protected Overrides Function ReceiveData(ByRef Data() As Byte, NumberOfBytesToRead As Integer) As Boolean
        Try
            If m_objStreem Is Nothing Then
                Log("[Internet],[SendData],[Connection is close]", True)
                RaiseTransportEvent(TransportEvents.CennectionShutDown, True, 0, "")
                Return False
            End If

            Dim intCntr As Integer
            For intCntr = 0 To NumberOfBytesToRead - 1

                Data(intCntr) = CByte(m_objFifo.Dequeue())
            Next

            Return True

        Catch ex As System.IO.IOException
            Disconnect()
            Log("[Internet],[ReceiveData],[" & ex.ToString & "]", True)
            RaiseTransportEvent(TransportEvents.CennectionShutDown, True, 0, "")
            Return False
        End Try
    End Function

    Protected Overrides Function SendData(ByVal Data() As Byte) As Boolean
        Try
            If m_objStreem Is Nothing Then
                Log("[Internet],[SendData],[Connection is close", True)
                RaiseTransportEvent(TransportEvents.CennectionShutDown, True, 0, "")
                Return False
            End If

            ' Discarding unread bytes before the write means that what the timer queues afterwards
            ' belongs to the reply to this message.
            m_objFifo.Clear()
            m_intInternalBufferNextPosition = 0
            m_boolWriteCompleted = False
            ' The write is synchronous, which is why OutputBufferIsEmpty can always return True.
            m_objStreem.Write(Data, 0, Data.Length)

            Return True

        Catch ex As System.IO.IOException
            Disconnect()
            Log("[Internet],[SendData],[" & ex.ToString & "],[", True)
            RaiseTransportEvent(TransportEvents.CennectionShutDown, True, 0, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Completes on both success and failure. The null check covers a callback that arrives when no
    ''' wait event has been created.
    ''' </summary>
    Private Sub ConnectResultCallback(result As IAsyncResult)
        If (Not m_mreConnectComplete Is Nothing) Then
            m_mreConnectComplete.Set()
        End If
    End Sub

    Private Sub ReadCallback(result As IAsyncResult)
        m_boolReadCompleted = False
    End Sub

    Private Sub WriteCallback(result As IAsyncResult)
        m_boolWriteCompleted = True
        m_objStreem.EndWrite(m_objAsyncResult)
    End Sub

    ''' <summary>
    ''' Drains bytes still waiting in the socket and then empties the FIFO, so the next exchange
    ''' starts with nothing queued. With no stream open, only the FIFO is cleared.
    ''' </summary>
    Private Sub EmptyStreamBuffer()
        'clear the remaining bytes from the NetworkStream and the associated Socket
        Dim aryDummy(1024) As Byte
        Dim intNumberOfBytesReadFromSocketReceiveBuffer As Integer = 0
        Dim intWaitTime As Integer = 250
        Dim strMethodeName As String = MethodBase.GetCurrentMethod.Name
        Dim mter As New ManualResetEvent(False)

        Try
            If (m_objStreem Is Nothing) Then
                m_objFifo.Clear()
                Return
            End If

            Do While (m_objStreem.DataAvailable) ' Have some data to read.
                intNumberOfBytesReadFromSocketReceiveBuffer = m_objStreem.Read(aryDummy, 0, aryDummy.Length)
                ' The 250 ms pause after each read lets bytes still in transit arrive before
                ' DataAvailable is checked again. The loop ends at the first check that finds
                ' nothing pending.
                mter.WaitOne(intWaitTime, False)
            Loop

            ' Cleared after the drain so that bytes the timer had already queued are dropped too.
            m_objFifo.Clear()

        Catch ex As SocketException
            ' Do nothing.
        End Try

    End Sub
#End Region

#Region "Timer Event"
    Private WithEvents m_timer As New System.Timers.Timer
    Private m_intTCPClientReceiveBufferSize As Integer
    Private m_objServerIPAddress As System.Net.IPAddress
    Private m_intServerAccessPortNumber As Integer

    ''' <summary>
    ''' The timer stops itself so that ticks do not overlap while reading. It restarts only after a
    ''' successful pass, so an exception ends polling until the next connect starts it again.
    ''' </summary>
    Private Sub m_timer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles m_timer.Elapsed
        m_timer.Stop()

        Try
            If (m_objStreem.DataAvailable) Then
                ' Read returns at most the buffer size, and that count bounds the copy. With 300
                ' bytes pending and a size of 1024, 300 bytes are queued.
                m_intInternalBufferNextPosition = m_objStreem.Read(m_byteArrayInputBuffer, 0, m_intTCPClientReceiveBufferSize)

                For intCntr As Integer = 0 To m_intInternalBufferNextPosition - 1
                    m_objFifo.Enqueue(m_byteArrayInputBuffer(intCntr))
                Next
            End If
        Catch ex As Exception
            Log("[Internet],[m_timer_Elapsed],[" & ex.ToString & "]", True)
            RaiseTransportEvent(TransportEvents.CennectionShutDown, True, 0, "")
            Return
        End Try

        m_timer.Start()
    End Sub
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Only _ServerURL and _ServerAccessPortNumber are read here, and only when the constructor
    ''' left the address empty or the port at zero or below. _ServerURL must be a numeric IP address
    ''' for IPAddress.Parse to accept it. The connect wait comes from the constructor's value, not
    ''' from this parameter.
    ''' </summary>
    Overrides Function Connect(Optional ByVal _WaitTimeForEstablishConnection As Integer = 90000,
                               Optional ByVal _PortName As String = "COM1",
                               Optional ByVal _BaudRate As Integer = 9600,
                               Optional ByVal _HandShake As Handshake = Handshake.None,
                               Optional ByVal _PhoneNumber As String = "",
                               Optional ByVal _IChipSerialNumber As String = "",
                               Optional ByVal _TCPClientReceiveBufferSize As Integer = 1024,
                               Optional ByVal _InternetAccountName As String = "",
                               Optional ByVal _InternetAccountPassword As String = "",
                               Optional ByVal _ServerURL As String = "",
                               Optional ByVal _ServerAccessPortNumber As Integer = -1) As Boolean

        If (m_objServerIPAddress Is Nothing) Then
            m_objServerIPAddress = IPAddress.Parse(_ServerURL)
        End If

        If (m_intServerAccessPortNumber <= 0) Then
            m_intServerAccessPortNumber = _ServerAccessPortNumber
        End If

        ConnectTCPClient()

        ' Always True; whether the connection opened is reported only through the ConnectionProcessComplete
        ' event.
        Return True
    End Function

    Overrides Function Disconnect() As Boolean
        ' The timer stops first so that polling does not touch a stream that is being closed.
        m_timer.Stop()
        Dim x As Boolean = DisconnectTCPClient()
        ' Reports the result of DisconnectTCPClient through the event as well as through the
        ' return value.
        RaiseTransportEvent(TransportEvents.DisonnectionProcessComplete, x, 0, "")
        Return x
    End Function

    ''' <summary>
    ''' Closes the link to the server, as the serial transports close their port.
    ''' </summary>
    Overrides Sub ClosePort()
        ' Same teardown as Disconnect, but without raising DisonnectionProcessComplete.
        m_timer.Stop()
        DisconnectTCPClient()
    End Sub

    ''' <summary>
    ''' Always True; this transport has nothing to release after a message.
    ''' </summary>
    Overrides Function DoneReceiveMessage(ByVal MessageSize As Integer) As Boolean
        Return True
    End Function

    Overrides Function Receive(ByRef Data() As Byte, NumberOfBytesToRead As Integer) As Boolean

        Return ReceiveData(Data, NumberOfBytesToRead)
    End Function

    Overrides Function Send(ByVal Data() As Byte) As Boolean

        Return SendData(Data)

    End Function

    ''' <summary>
    ''' Counts only bytes the timer has already moved into the FIFO. Bytes still in the socket
    ''' appear after the next tick.
    ''' </summary>
    Overrides Function BytesToRead() As Integer
        Return m_objFifo.Count
    End Function

    Overrides Sub EmptyInputBuffer()
        EmptyStreamBuffer()
    End Sub

    ''' <summary>
    ''' Always True, because SendData writes synchronously and holds nothing back for output.
    ''' </summary>
    Overrides Function OutputBufferIsEmpty() As Boolean
        Return True
    End Function

#End Region


End Class
