Imports System.Timers
Imports System.Reflection
Imports System.Threading
Imports System.Management
Imports System.Threading.Thread
Imports System.IO
Public Class Modem
    Inherits BaseTransport

    Private WithEvents m_objSerialComm As System.IO.Ports.SerialPort
    Private m_objSax As Object
    Private m_intCommandTimeout As Integer = 1000
    Private m_objWaitForModemDCDrop As Threading.ManualResetEvent
    Private m_enumHandshake As Ports.Handshake
    Private m_intStopBit As Integer
    Private m_intDataBit As Integer
    Private m_boolRtsEnabled As Boolean
    Private m_boolDtrEnable As Boolean
    Private m_intReceivedBytesThreshold As Integer
    Private m_intCommandWriteTimeout As Integer
    Private m_enumModemStatus As Modem_Status = Modem_Status.DISCONNECTED
    Private m_strModemResponseForATCommand As String = ""
    Private m_strModemResponse As String = ""
    Private m_enumModemFramework As ModemFramework = ModemFramework.DOT_NET
    Private m_strConnectToRemoteModemError As String
    Private WithEvents m_timerCheckThat2ModemsAreSync As New Windows.Forms.Timer
    Private m_boolModemToModemSyncInProcess As Boolean = False
    Private m_boolAbortModemToModemSyncProcess As Boolean = False
    Private m_boolHangup As Boolean = False
    Private m_boolConnectionProcessStartTime As Long

    Private m_objSyncContext As SynchronizationContext

    Private Const THRESHOLD As Integer = 1
    ''' <summary>
    ''' VB array bounds are inclusive, so this holds THRESHOLD + 256 = 257 bytes.
    ''' </summary>
    Private m_tempBuffe(THRESHOLD + 255) As Byte
    Private m_BytesToRead As Integer
    'Declaration of AT Commands
    Private _PLUS_PLUS_PLUS As String = "+++"
    Private _HANG_UP As String = "ATH"
    Private _ECHO_OFF As String = "ATE0"
    Private _ECHO_ON As String = "ATE1"
    Private _UD As String = "AT#UD"
    Const _3_MINUTES As Integer = 180000
    Const _MINUTE_AND_HALF As Integer = 90000
    Const WAIT_TIME_FOR_CONNECTION_TO_ESTABLISH As Integer = _MINUTE_AND_HALF

    Public Sub New(ByVal _PortName As String, ByVal _LoggerPath As String, ByVal _BaudRate As Integer, ByVal _HandShake As System.IO.Ports.Handshake)
        MyBase.New()
        'Create a new instance of the Serial Communication class
        m_objSerialComm = New System.IO.Ports.SerialPort

        'Set Default Port settings
        m_objSerialComm.BaudRate = IIf(_BaudRate = 0, 115200, _BaudRate)
        m_objSerialComm.PortName = _PortName
        m_objSerialComm.Handshake = _HandShake
        m_enumHandshake = _HandShake
        m_objSerialComm.StopBits = Ports.StopBits.One
        m_objSerialComm.DataBits = 8
        ' A threshold of 1 raises DataReceived for every byte that arrives.
        m_objSerialComm.ReceivedBytesThreshold = THRESHOLD
        m_objSerialComm.WriteTimeout = 500
        m_objSerialComm.DtrEnable = True
        m_objSerialComm.RtsEnable = True

        m_timerCheckThat2ModemsAreSync.Stop()
        m_timerCheckThat2ModemsAreSync.Interval = 100
        m_strLoggerPath = _LoggerPath
        m_objSyncContext = System.ComponentModel.AsyncOperationManager.SynchronizationContext
    End Sub

    ''' <summary>
    ''' Check the status of the port
    ''' </summary>
    ''' <param name="PortName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Overrides ReadOnly Property PortStatus(ByVal PortName As String) As Integer
        Get
            Dim m_objPortStatus As BaseTransport.Port_Status = BaseTransport.Port_Status.PORT_CLOSE

            If m_objSerialComm.IsOpen Then
                ' An empty name counts any open port as open. Otherwise the port must be open
                ' under that exact name.
                If PortName <> "" Then
                    If PortName = m_objSerialComm.PortName Then
                        m_objPortStatus = BaseTransport.Port_Status.PORT_OPEN
                    End If
                Else
                    m_objPortStatus = BaseTransport.Port_Status.PORT_OPEN
                End If
            End If
            Return m_objPortStatus
        End Get
    End Property


    Public Overloads Overrides ReadOnly Property ConnectionStatus() As Integer
        Get
            ' CONNECTED is 0 and DISCONNECTED is 1 when read as Integer.
            Return m_enumModemStatus
        End Get
    End Property

    Private Function DialTORemoteModem(ByVal _PortName As String, ByVal _BaudRate As Integer, ByVal _PhoneNumber As String) As Boolean
        Try
            ' The in-process flag is set before preparing the modem so that a hangup during
            ' preparation aborts the sync.
            m_boolAbortModemToModemSyncProcess = False
            m_boolModemToModemSyncInProcess = True
            If PrepareModemForDialing(_PortName, _BaudRate) Then

                DialRemoteModem(_PhoneNumber)
                ' Windows.Forms.Timer ticks on the message loop of the creating thread, so
                ' connection polling needs that loop running.
                m_timerCheckThat2ModemsAreSync.Start()
                m_boolConnectionProcessStartTime = CurrentTimeInMilisecends()
            Else
                m_enumErrorCode = TransporterErrorsCodes.TE_ModemFailedToInit
                Return False
            End If


            Return True
        Catch ex As Exception
            m_enumErrorCode = TransporterErrorsCodes.TE_ModemGeneralError
            Log("[Modem],[ConnectToModem],[" & ex.ToString() & "]", True)
            Return False
        End Try
    End Function

    Private Function HangupModem() As Boolean
        Dim intHangupTries As Integer

        Try
            Log("[Modem],[HangupModem],[START]", False)
            ' m_boolHangup makes DataReceiveForCommandMode parse partial chunks while hanging up.
            m_boolHangup = True
            CleenCommunicationLine()
            ' The handlers are swapped back so that modem replies during hangup are parsed as
            ' command responses and do not go into m_objFifo.
            RemoveHandler m_objSerialComm.DataReceived, AddressOf DataReceive
            RemoveHandler m_objSerialComm.DataReceived, AddressOf DataReceiveForCommandMode
            AddHandler m_objSerialComm.DataReceived, AddressOf DataReceiveForCommandMode
            If m_boolModemToModemSyncInProcess Then
                m_boolAbortModemToModemSyncProcess = True
            End If
            If PortStatus("") = BaseTransport.Port_Status.PORT_CLOSE Then
                OpenPort()
            End If
            ' ATH is tried twice. Success needs both a reply and carrier dropping within 3 s.
            intHangupTries = 2
            If SetModemInCommandMode() Then

                While (intHangupTries)
                    m_strModemResponse = ""
                    If SendATHCommand() Then
                        m_boolHangup = False
                        m_enumModemStatus = Modem_Status.DISCONNECTED
                        ClosePort()
                        Log("[Modem],[HangupModem],[OK]", False)
                        Return True
                    Else
                        Log("[Modem],[HangupModem],[Write Hang up Failed" &
                            "->Modem response:]" & m_strModemResponse, True)
                        intHangupTries -= 1
                    End If
                End While
                ' Carrier is still present after both tries, so the port is closed and reopened
                ' before a last ATH.
                If Not DCDSignalHold() Then
                    Log("[Modem],[HangupModem],[Hang up Failed->Try with closing the port]", True)
                    HangupModemByClosingPort()
                End If
            Else
                Log("[Modem],[HangupModem],[Failed to set modem into command mode]", True)
            End If
            m_boolHangup = False
            m_enumErrorCode = TransporterErrorsCodes.TE_ModemHungupFailed
            Return False
        Catch ex As Exception
            m_enumErrorCode = TransporterErrorsCodes.TE_ModemGeneralError
            m_boolHangup = False
            Log("[Modem],[HangupModem],[" & ex.ToString() & "]", True)
            Return False
        End Try

    End Function

    Private Sub HangupModemByClosingPort()
        Try
            ClosePort()
            Sleep(100)
            OpenPort()
            SendATHCommand()
        Catch ex As Exception
            Log("[Modem],[HangupModemByClosingPort],[" & ex.ToString() & "]", True)
        End Try

    End Sub

    ''' <summary>
    ''' The 2 s of silence after the buffers are emptied give the idle time the "+++" escape needs
    ''' before it.
    ''' </summary>
    Private Sub CleenCommunicationLine()
        EmptyInputBuffer()
        EmptyOutputBuffer()
        Sleep(2000)
    End Sub

    ''' <summary>
    ''' Implemet the specific Transfer protocol for modem
    ''' </summary>
    ''' <param name="Data">This arry will content the data read from the Data FIFO</param>
    ''' <param name="NumberOfBytesToRead">Indicate the number of bytes to be read at the current read</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function ReceiveData(ByRef Data() As Byte,
                                                ByVal NumberOfBytesToRead As Integer) As Boolean

        Try

            If m_objSerialComm Is Nothing Then Return False

            ' Data must hold at least NumberOfBytesToRead elements. Any exception returns False,
            ' and asking for more than m_objFifo holds returns False without dequeuing.
            If m_objFifo.Count < NumberOfBytesToRead Then Return False
            For Reading As Integer = 0 To NumberOfBytesToRead - 1
                Data(Reading) = m_objFifo.Dequeue()
            Next

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Implemet the specific Transfer protocol for modem
    ''' </summary>
    ''' <param name="Data"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function SendData(ByVal Data() As Byte) As Boolean
        Try
            ' Unread bytes still in the port driver are discarded before each send. Bytes already
            ' in m_objFifo stay there.
            EmptyPortBuffers()
            m_objSerialComm.Write(Data, 0, Data.Length)
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Set Modem in Command ode in order to dial.After successful dilal 
    ''' the modem callback should give the event on connection along with 
    ''' the connection baud rate
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Overloads Function SetModemInCommandMode() As Boolean

        ' With handshaking off, the escape and ATH are written even when the flow control lines
        ' would hold them back.
        m_objSerialComm.Handshake = Ports.Handshake.None
        ' The escape may take up to 10 s to be answered. The 1 s pause afterwards gives the guard
        ' time after "+++" before "AT" is sent.
        If WriteCommandToModem(_PLUS_PLUS_PLUS, 10000) Then
            Sleep(1000)
            WriteCommandToModem("AT", 0, True)
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Send the command ATH to Moedm in order to hangup
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SendATHCommand() As Boolean
        Try
            If WriteCommandToModem(_HANG_UP, 10000) Then
                ' A fresh event is created so that only a CD change after ATH ends the 3 s wait.
                WaitForModemToHangedUp()
                Return DCDSignalHold()
            Else
                Log("[Modem],[SendATHCommand],[Failed writing ATH]" &
                    ", modem response:" & m_strModemResponse, True)
                Return False
            End If
        Catch ex As Exception
            Log("[Modem],[SendATHCommand],[" & ex.ToString() & "]", True)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' This returns True when carrier is NOT held, that is, when the line has dropped.
    ''' </summary>
    Private Function DCDSignalHold() As Boolean
        If m_objSerialComm.CDHolding = True Then
            Return False
        End If
        Return True
    End Function

    Private Sub WaitForModemToHangedUp()
        m_objWaitForModemDCDrop = New Threading.ManualResetEvent(False)
        m_objWaitForModemDCDrop.WaitOne(3000, False)
    End Sub


#Region "Modem Dialing functions"
#Region "Modem Initiate functions"
    Private Function ResetModem() As Boolean
        Dim strCommand As String

        strCommand = QuerySystemForModemCommand("Reset")

        Return WriteCommandToModem(strCommand)
    End Function

    ''' <summary>
    ''' Send the echo OFF command to the modem in order to turn its echo off
    ''' and receive the response from the modem at the data callback
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' </remarks>
    Private Function Send_ECHO_OFF_CommandToModem() As Boolean
        Return WriteCommandToModem(_ECHO_OFF)
    End Function

    ''' <summary>
    ''' Send the initiate commands to the modem without waiting for its response
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function InitiateModem() As Boolean

        Try
            Dim strCommand As String
            strCommand = CreateModemInitiateCommands()

            Return WriteCommandToModem(strCommand, 0, False)
        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region

#Region "Dial to remote Modem and test connection"
    ''' <summary>
    ''' Send the command ATDT + phone number to the modem.It is the command
    ''' which to able the modem to dial the remote modem
    ''' </summary>
    ''' <param name="PhoneNumber"></param>
    ''' <remarks></remarks>
    Private Sub DialRemoteModem(ByVal PhoneNumber As String)
        WriteCommandToModem("ATDT" & PhoneNumber, 0, False)
    End Sub

    Private Sub WaitForConnectionToEstablishedWithRemoteModem()
        m_objWaitForModemDCDrop = New Threading.ManualResetEvent(False)

        If m_objWaitForModemDCDrop.WaitOne(WAIT_TIME_FOR_CONNECTION_TO_ESTABLISH, False) = False Then
            m_strConnectToRemoteModemError = "Wait For Remote Modem timed out"
        End If
    End Sub
#End Region

#End Region

#Region "Port functions"
    Protected Overloads Overrides Function OpenPort(Optional ByVal PortName As String = "", Optional ByVal BaudRate As Integer = 0) As Boolean
        If m_objSerialComm Is Nothing Then
            Return False
        End If
        Try
            Log("[Modem],[OpenPort],[Port State:" & m_objSerialComm.IsOpen.ToString() &
                ", Port Name:" &
                m_objSerialComm.PortName & "]", False)
            If m_objSerialComm.IsOpen Then
                m_objSerialComm.Close()
            End If
            Log("[Modem],[OpenPort],[Port Baud rate:" & m_objSerialComm.BaudRate & "]", False)
            m_objSerialComm.Open()
            Return True
        Catch ex As IO.IOException
            m_enumErrorCode = TransporterErrorsCodes.TE_ComPortNotExist
            Log("[Modem],[OpenPort],[" & ex.ToString() & "]", True)
            Return False
        Catch ex As System.InvalidOperationException
            m_enumErrorCode = TransporterErrorsCodes.TE_ComPortAlreadyOpen
            Log("[Modem],[OpenPort],[" & ex.ToString() & "]", True)
            Return False
        Catch ex As Exception
            m_enumErrorCode = TransporterErrorsCodes.TE_General
            Log("[Modem],[OpenPort],[" & ex.ToString() & "]", True)
            Return False
        End Try
    End Function

    Public Overloads Overrides Sub ClosePort()

        Try

            If PortStatus("") = Port_Status.PORT_OPEN Then
                m_objSerialComm.Close()
            End If
        Catch ex As Exception
            Log("[Modem],[ClosePort],[" & ex.ToString() & "]", True)
        End Try

    End Sub

    Protected Overrides Sub EmptyPortBuffers()
        m_objSerialComm.DiscardInBuffer()
        m_objSerialComm.DiscardOutBuffer()
    End Sub


    ''' <summary>
    ''' Indicate if the bytes that were read changes from number of bytes the system wait
    ''' </summary>
    ''' <param name="ExpectedNumberOfByte"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function ReceiveExpectedByteComplete(ByVal ExpectedNumberOfByte As Integer) As Boolean

        Dim intNumberOfByte As Integer

        ' This counts bytes already moved into m_objFifo by the DataReceived handler.
        intNumberOfByte = m_objFifo.Count

        If intNumberOfByte >= ExpectedNumberOfByte Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region

#Region "Write to Modem"
    Private Overloads Function PrepareModemForDialing(ByVal _PortName As String, ByVal _BaudRate As Integer) As Boolean
        Dim boolWriteSucceed As Boolean = True
        Dim bollCTSSendDataTOModem As Boolean = False
        Try
            If m_objSerialComm.IsOpen Then
                ClosePort()
            End If
            m_objSerialComm.PortName = _PortName
            m_objSerialComm.BaudRate = _BaudRate
            m_objSerialComm.Handshake = m_enumHandshake
            If Not OpenPort() Then
                Return False
            End If
            ' The response text is cleared before and after each command. Without this, an "OK"
            ' already received would satisfy the wait for the next command at once.
            m_strModemResponseForATCommand = ""
            Sleep(1200)
            m_strModemResponseForATCommand = ""
            boolWriteSucceed = ResetModem()
            'This command  response was already send
            m_strModemResponseForATCommand = ""
            boolWriteSucceed = InitiateModem()

            m_strModemResponseForATCommand = ""
            boolWriteSucceed = Send_ECHO_OFF_CommandToModem()
            Sleep(1000)
            m_strModemResponseForATCommand = ""
            Return boolWriteSucceed
        Catch ex As Exception
            Log("[Modem],[PrepareModemForDialing],[" & ex.ToString() & "]", True)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Wait for modem to replay to AT command
    ''' </summary>
    ''' <param name="Command">AT Command to be sent to modem</param>
    ''' <returns>True/False</returns>
    Private Function WriteCommandToModem(ByVal Command As String, _
                                         Optional ByVal WaitTimeoutForResponse As Integer = 0,
                                         Optional ByVal _WaitForResponse As Boolean = True) As Boolean
        Dim boolWriteSucceed As Boolean = False
        Dim intCommandTimeOut As Integer = m_intCommandTimeout
        Dim strCommand As String = Command
        Try
            ' The "+++" escape is sent without CR/LF because a Hayes modem only takes it as an
            ' escape when nothing else follows within the guard time.
            If strCommand <> _PLUS_PLUS_PLUS Then
                strCommand = strCommand & vbCrLf
            End If

            ' A timeout of 0 means the default m_intCommandTimeout of 1000 ms. When
            ' _WaitForResponse is False the function returns True as soon as the write succeeds,
            ' whatever the modem answers.
            If WaitTimeoutForResponse <> 0 Then
                intCommandTimeOut = WaitTimeoutForResponse
            End If

            Log("[Modem],[WriteCommandToModem],[" &
               "Command:" & Command & ", " &
               "WaitTimeForModemAnswer:" & intCommandTimeOut &
               ",_WaitForResponse:" & _WaitForResponse.ToString() & "]", False)
            ' The event is replaced before the write so that a reply arriving right away sets this
            ' wait and not one left over from an earlier command.
            m_objManualResetEvent = New Threading.ManualResetEvent(False)
            m_objSerialComm.Write(strCommand)
            If _WaitForResponse Then
                boolWriteSucceed = m_objManualResetEvent.WaitOne(intCommandTimeOut, False)
                If Not boolWriteSucceed Then
                    Log("[Modem],[WriteCommandToModem],[" &
                        Command & " Timed out]", True)
                    If Not m_objManualResetEvent Is Nothing Then
                        m_objManualResetEvent.Close()
                    End If
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            Log("[Modem],[WriteCommandToModem],[" & ex.ToString() & "]", True)
            Return False
        End Try
    End Function


#End Region

#Region "PNP functions"
    ''' <summary>
    ''' Query the PC about the modem settings order to create 
    ''' the initiate modem command based on that
    ''' </summary>
    ''' <param name="CommandString">It is the command string we search
    ''' in the PC.It can be manufacture string response on
    ''' init status string response etc</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Use the search of the .NET classes
    ''' Win32_POTSModem have to with the installation of
    ''' modems.They can give more information than we need
    ''' </remarks>
    Private Function QuerySystemForModemCommand(ByVal CommandString As String) As String

        Dim ObjectVariant As Object
        Dim ManagementObjectCollectionVariant As ManagementObjectCollection = Nothing
        Dim ManagementObjectVariant As ManagementObject
        Dim objectCommand As ManagementObjectSearcher = Nothing

        Try
            objectCommand = New Management.ManagementObjectSearcher("Select * From Win32_POTSModem")
            ManagementObjectCollectionVariant = objectCommand.Get()
            ' The result is "" when there is no modem, no modem on this port, no such property, or
            ' an error. Callers then send the command with that part missing.
            If ManagementObjectCollectionVariant.Count <= 0 Then
                Return ""
            End If
            For Each ObjectVariant In ManagementObjectCollectionVariant
                ManagementObjectVariant = CType(ObjectVariant, Management.ManagementObject)
                ' String.Compare is case sensitive, so the modem's AttachedTo value must match the
                ' port name exactly, for example "COM1".
                If String.Compare(m_objSerialComm.PortName, ManagementObjectVariant("AttachedTo").ToString()) = 0 Then
                    If ManagementObjectVariant(CommandString) Is Nothing Then
                        Return ""
                    End If
                    Return ManagementObjectVariant(CommandString).ToString()
                End If
            Next
            Return ""
        Catch ex As Exception
            Log("[Modem],[QuerySystemForModemCommand],[" & ex.ToString() & "]", True)
            Return ""
        Finally
            If Not ManagementObjectCollectionVariant Is Nothing Then ManagementObjectCollectionVariant.Dispose()
            If Not objectCommand Is Nothing Then objectCommand.Dispose()
        End Try
    End Function

    Private Function CreateModemInitiateCommands() As String
        Dim listATCommands As New Generic.List(Of String)
        Dim strCommand As String
        Dim strATCommand As String

        'Controll the flow control (Hardware\Software\None)
        listATCommands.Add("AT" & QuerySystemForModemCommand("FlowControlHard"))

        'Error control
        listATCommands.Add(QuerySystemForModemCommand("ErrorControlOn"))

        'Compression
        listATCommands.Add(QuerySystemForModemCommand("CompressionOn"))

        'Set the Modem Speaker to dial mode
        listATCommands.Add(QuerySystemForModemCommand("SpeakerModeDial"))

        'Set the modem speaker volume high
        listATCommands.Add(QuerySystemForModemCommand("SpeakerVolumeHigh"))
        strCommand = ""
        For Each strATCommand In listATCommands
            strCommand = strCommand & strATCommand
        Next
        Return strCommand
    End Function

#End Region

#Region "Modem Sync To Modem functions"
    ''' <summary>
    ''' Give the next higher baud rate in which the modems can connect
    ''' </summary>
    ''' <param name="InputBaudRate">the Baud rate we want to raise</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' We raise the current baud rate by 1 step in the list of baud rates</remarks>
    Private Function GetNextHighBaudRate(ByVal InputBaudRate As Long) As Long

        Dim arr_Baud_Rate() As Long = {110, 300, 600, 1200, 2400, 4800, 9600, _
                                       19200, 38400, 56000, 115200}
        Dim intCounter As Long = 0
        Dim lngBaudRate As Long = InputBaudRate

        ' This early return also keeps intCounter + 1 inside the table, because no input at or
        ' above 115200 reaches the loop.
        If InputBaudRate >= 115200 Then
            lngBaudRate = 115200
            Return lngBaudRate
        End If

        ' The loop keeps the entry that follows the largest table rate below the input, so the
        ' result is the smallest table rate not below the input. For example, 14400 gives 19200,
        ' 9600 stays 9600, and 50000 gives 56000. Inputs at or below 110 come back unchanged.
        For intCounter = 0 To arr_Baud_Rate.Length - 1
            If InputBaudRate > arr_Baud_Rate(intCounter) Then
                lngBaudRate = arr_Baud_Rate(intCounter + 1)
            End If
        Next intCounter
        Return lngBaudRate
    End Function

    Private Sub AdjustPortBaudRateToModemSyncBaudRate()
        Dim strProcessName As String
        Dim intIndexConnect As Integer = 0
        Dim intCounter As Integer = 0
        Dim intIndexBaund As Integer = 0
        Dim strBaudRate As String = ""
        Dim lngConnectionBaud_Rate As Long = 9600
        Dim arrStr() As String
        Dim intLastArrayElementIndex As Integer
        Dim strLinefromArray As String
        Dim intIndexBaudSign As Integer

        'This method used for  debugging purposes
        strProcessName = System.Reflection.MethodInfo.GetCurrentMethod.Name

        'Since this function may be calld several times for the same modem answer
        'make sure intIndexConnect initiallized to 0.
        'Not only the ammount of times but we alo retrieve the largest baud rate from the second,and so on the
        'connection string
        intIndexConnect = 0

        intIndexConnect = InStr(m_strModemResponse, "CONNECT ")

        Try
            If intIndexConnect > 0 Then
                arrStr = m_strModemResponse.Split(vbCr)
                intLastArrayElementIndex = arrStr.Length - 1
                For intCounter = 0 To intLastArrayElementIndex
                    intIndexConnect = InStr(arrStr(intCounter), "CONNECT ")
                    intIndexBaudSign = InStr(arrStr(intCounter), "/")
                    If intIndexBaudSign = 0 Then
                        intIndexBaudSign = Len(arrStr(intCounter))
                    End If
                    ' Only the first line that holds "CONNECT " is used, with or without "/". Every digit
                    ' from CONNECT to the end of that line is joined together. For example,
                    ' "CONNECT 26400/ARQ" gives 26400, and the port is set to 38400.
                    If intIndexConnect > 0 And _
                        intIndexBaudSign > 0 Then
                        strLinefromArray = "Connect Baud rate: "
                        For intIndexBaund = intIndexConnect To arrStr(intCounter).Length
                            If IsNumeric(Mid(arrStr(intCounter), intIndexBaund, 1)) Then
                                strBaudRate = strBaudRate & Mid(arrStr(intCounter), intIndexBaund, 1)
                            End If
                        Next intIndexBaund
                        strLinefromArray = strLinefromArray & strBaudRate & vbCrLf
                        lngConnectionBaud_Rate = GetNextHighBaudRate(strBaudRate)
                        strLinefromArray = "Set the Baud Rate to: " & lngConnectionBaud_Rate.ToString() & vbCrLf
                        m_objSerialComm.BaudRate = lngConnectionBaud_Rate
                        strLinefromArray = "Baud rate changed to " & m_objSerialComm.BaudRate & vbCrLf
                        Exit For
                    End If
                Next intCounter
            End If
        Catch ex As Exception
           Log("[Modem],[AdjustPortBaudRateToModemSyncBaudRate],[" & ex.ToString() & "]", True)
        End Try

    End Sub


    Private Function ParseModemAnswer(ByVal ModemAnswer As String, ByRef return_str As String) As Boolean
        Dim ModemResponse As Boolean = False

        'IF modem returned "OK' we sucseed to read all the command, BUT the process is not over.
        'we still need to wait for the connect/erroe string.Therefore the event sent to
        'the transport user will return false
        If InStr(ModemAnswer, "OK") > 0 Then
            ModemResponse = True
            Return ModemResponse
        End If
        If InStr(ModemAnswer, "ERROR") > 0 Then
            return_str = "ERROR"
            m_enumErrorCode = TransporterErrorsCodes.TE_ModemGeneralError
            ' Every failure result sets the abort flag, so the next timer tick reports the failure
            ' and does not keep waiting.
            m_boolAbortModemToModemSyncProcess = True
            ModemResponse = True
            Return ModemResponse
        End If
        If InStr(ModemAnswer, "BUSY") > 0 Then
            return_str = "BUSY"
            m_enumErrorCode = TransporterErrorsCodes.TE_ModemConnectionFailedDueToBusy
            m_boolAbortModemToModemSyncProcess = True
            ModemResponse = True
            Return ModemResponse
        End If

        If InStr(ModemAnswer, "NO DIAL") > 0 Then
            return_str = "NO DIAL TONE"
            m_enumErrorCode = TransporterErrorsCodes.TE_ModemConnectionFailedDueToNoDialTone
            m_boolAbortModemToModemSyncProcess = True
            ModemResponse = True
            Return ModemResponse
        End If

        If InStr(ModemAnswer, "NO CARRIER") > 0 Then
            return_str = "NO CARRIER"
            m_enumErrorCode = TransporterErrorsCodes.TE_ModemConnectionFailedDueToNoCarriar
            m_boolAbortModemToModemSyncProcess = True
            ModemResponse = True
            Return ModemResponse
        End If

        If InStr(ModemAnswer, "NO ANSWER") > 0 Then
            return_str = "NO ANSWER"
            m_enumErrorCode = TransporterErrorsCodes.TE_ModemConnectionFailedDueToNoAnswer
            m_boolAbortModemToModemSyncProcess = True
            ModemResponse = True
            Return ModemResponse
        End If

        ' CONNECT only ends the wait for the command. The link counts as up only when PinChanged
        ' sees carrier detect.
        If InStr(ModemAnswer, "CONNECT") > 0 Then
            return_str = "CONNECT"
            ModemResponse = True
            Return ModemResponse
        End If
        Return ModemResponse
    End Function

#Region "Modem Sync timer"

    Private Sub BreakConnection()
        Try

            m_objSerialComm.BreakState = True
        Catch ex As Exception

        End Try
    End Sub

    Private Function ConnectionStateReadyToUse() As Boolean
        'Since the transport was connected with the modem ,make sure this modem is
        'the connected one 
        If m_enumModemStatus = Modem_Status.CONNECTED Then
            ' A port put in break state by BreakConnection blocks Send and Receive even while
            ' carrier is up.
            If m_objSerialComm.BreakState Then
                Return False
            End If
            Return True
        Else
            Return False
        End If

    End Function

    Private Sub ModemSyncProcessManager()

        Log("[Modem],[ModemSyncProcessManager],[Check IF modem connected]", False)
        If m_enumModemStatus = Modem_Status.CONNECTED Then
            ModemConnectionSyncProcessSucceed()
        ElseIf m_boolAbortModemToModemSyncProcess = False Then
            ModemConnectionSyncInProcess()
        Else
            ModemConnectionSyncProcessFailed()
        End If

    End Sub

    Private Sub ModemConnectionSyncProcessSucceed()

        m_boolModemToModemSyncInProcess = False

        Log("[Modem],[ModemConnectedStateHandler],[modem is connected,remove the handler and raise event]", False)

        'IF the modems connected the port won't sent a carrier event.
        'The first event the port will sent is data availble
        'First we remove the delegate from the exsist data reciver
        'And adding the correct Data reciver to the event
        'In order to continue the process
        RemoveHandler m_objSerialComm.DataReceived, AddressOf DataReceiveForCommandMode
        AddHandler m_objSerialComm.DataReceived, AddressOf DataReceive
        RaiseTransportEvent(0, True, 0, "")
    End Sub

    ''' <summary>
    ''' Process to monitor the connection process.
    ''' IF the connection succeed,IF Abort connection by the user so IF the Max_Wait_Time reached
    ''' we had to make sure we abort the timer and raisr the TransportEvent
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub ModemConnectionSyncInProcess()
        ' Elapsed time is measured from m_boolConnectionProcessStartTime, in milliseconds, against
        ' the timeout passed to Connect, which defaults to 90000.
        If CurrentTimeInMilisecends() - m_boolConnectionProcessStartTime < m_intWaitTimeForEstablishConnection Then
            If m_boolAbortModemToModemSyncProcess = False Then
                Log("[Modem],[ModemConnectionSyncInProcess],[m_boolAbortModemToModemSyncProcess = False , restart timer]", False)
                m_timerCheckThat2ModemsAreSync.Start()
            Else
                Log("[Modem],[ModemConnectionSyncInProcess],[Raise event on failure on the connect]", False)
                If m_enumErrorCode = TransporterErrorsCodes.TE_None Then
                    m_enumErrorCode = TransporterErrorsCodes.TE_ConnectionAbortedByUser
                End If
                RaiseTransportEvent(0, False, 0, "")
            End If
        Else
            'When the connection waiting time exceeds the allowed Max_Wait_Time
            Log("[Modem],[ModemConnectionSyncInProcess],[Raise event on failure DUE TO TIME OUT!!!!]", False)
            m_boolModemToModemSyncInProcess = False

            m_enumErrorCode = TransporterErrorsCodes.TE_ModemConnectionFailedDueToTimeout
            RaiseTransportEvent(0, False, 0, "Timeout")
        End If
    End Sub
    Private Sub ModemConnectionSyncProcessFailed()
        ' An empty response, or one that holds only the dial command's own text, means the modem
        ' has not answered the dial yet, so the timer keeps polling.
        If m_strModemResponseForATCommand <> "" And Not m_strModemResponseForATCommand.Contains("ATDT") Then
            m_boolModemToModemSyncInProcess = False

            Log("[Modem],[ModemSyncProcessManager],[Raise event on failure on the connect]", False)

            RaiseTransportEvent(0, False, 0, "")
        Else

            m_timerCheckThat2ModemsAreSync.Start()
        End If
    End Sub

    ''' <summary>
    ''' The timer is stopped first so that a slow check cannot overlap the next tick. Each path
    ''' decides whether to restart it, and paths that raise the transport event leave it stopped.
    ''' </summary>
    Private Sub m_timerCheckThat2ModemsAreSync_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles m_timerCheckThat2ModemsAreSync.Tick
        m_timerCheckThat2ModemsAreSync.Stop()
        ModemSyncProcessManager()
    End Sub

    Private Sub ReadDataFromBufer()

        Dim iterator As Integer
        m_BytesToRead = m_objSerialComm.BytesToRead
        If m_BytesToRead = 0 Then
            Return
        End If

        ' At most 257 bytes are moved per event, and the rest stay in the port buffer.
        If m_BytesToRead > m_tempBuffe.Length Then
            m_BytesToRead = m_tempBuffe.Length
        End If
        m_objSerialComm.Read(m_tempBuffe, 0, m_BytesToRead)
        For iterator = 0 To m_BytesToRead - 1
            m_objFifo.Enqueue(m_tempBuffe(iterator))
        Next

    End Sub

#End Region

#End Region

#Region "Base class functins"

    ''' <summary>
    ''' Only the timeout, port, baud rate and phone number are used here. True means the dial was
    ''' sent, and the connect result arrives later through RaiseTransportEvent with code 0.
    ''' </summary>
    Public Overloads Overrides Function Connect(Optional ByVal _WaitTimeForEstablishConnection As Integer = WAIT_TIME_FOR_CONNECTION_TO_ESTABLISH,
                                                Optional ByVal _PortName As String = "COM1",
                                                Optional ByVal _BaudRate As Integer = 9600,
                                                Optional ByVal _HandShake As Ports.Handshake = Ports.Handshake.None,
                                                Optional ByVal _PhoneNumber As String = "",
                                                Optional ByVal _IChipSerialNumber As String = "",
                                                Optional ByVal _TCPClientReceiveBufferSize As Integer = 1024,
                                                Optional ByVal _InternetAccountName As String = "",
                                                Optional ByVal _InternetAccountPassword As String = "",
                                                Optional ByVal _ServerURL As String = "",
                                                Optional ByVal _ServerAccessPortNumber As Integer = -1) As Boolean

        Try
            m_intWaitTimeForEstablishConnection = _WaitTimeForEstablishConnection
            Return DialTORemoteModem(_PortName, _BaudRate, _PhoneNumber)


        Catch ex As Exception
            Log("[Modem],[DialTORemoteModem],[" & ex.ToString() & "]", True)
            Return False
        End Try
    End Function

    Public Overloads Overrides Function Disconnect() As Boolean
        Dim blnDisconnectSucceed As Boolean

        blnDisconnectSucceed = HangupModem()

        ' Event code 1 reports the disconnect result, and code 0 reports the connect result.
        RaiseTransportEvent(1, blnDisconnectSucceed, 0, "")

        Return blnDisconnectSucceed
    End Function


    ''' <summary>
    ''' This function will be called when transport will try to read  of number Over loaded
    ''' of bytes from the FIFO
    ''' </summary>
    ''' <param name="Data">THe read data will be copy to this Array</param>
    ''' <param name="NumberOfBytesToRead">The ammount of bytes we want to read
    ''' from the FIFO</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Overrides Function Receive(ByRef Data() As Byte, _
                                                ByVal NumberOfBytesToRead As Integer) As Boolean
        If ConnectionStateReadyToUse() = False Then
            Return False
        End If

        Return ReceiveData(Data, NumberOfBytesToRead)

    End Function

    ''' <summary>
    ''' Send the data
    ''' </summary>
    ''' <param name="Data">A byte array we want to send</param>
    ''' <returns></returns>
    Public Overloads Overrides Function Send(ByVal Data As Byte()) As Boolean
        If ConnectionStateReadyToUse() = False Then
            Return False
        End If


        Return SendData(Data)

    End Function
    Public Overloads Overrides Function DoneReceiveMessage(ByVal MessageSize As Integer) As Boolean

        Return ReceiveExpectedByteComplete(MessageSize)

    End Function

    Public Overrides Function BytesToRead() As Integer
        'Customer Service Inforamtion position 2236 return this 
        'exception
        If m_objSerialComm.IsOpen = False Then
            Return 0
        End If

        If m_objSerialComm Is Nothing Then Return 0

        Return m_objFifo.Count
    End Function

    Public Overrides Function OutputBufferIsEmpty() As Boolean
        If m_objSerialComm.IsOpen = False Then
            Return False
        End If
        If m_objSerialComm.BytesToWrite > 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Overrides Sub EmptyInputBuffer()
        If m_objSerialComm.IsOpen = False Then Exit Sub
        If m_objSerialComm Is Nothing Then Exit Sub
        m_objFifo.Clear()

        'Empty the port inner buffer
        m_objSerialComm.DiscardInBuffer()
    End Sub

    Public Overrides Sub EmptyOutputBuffer()
        m_objSerialComm.DiscardOutBuffer()
    End Sub

#End Region

#Region "Modem Events"

    Private Sub DataReceiveForCommandMode(ByVal sender As Object, ByVal e As Ports.SerialDataReceivedEventArgs) Handles m_objSerialComm.DataReceived
        Dim strReceviedMessage As String = ""

        Try
            m_strModemResponse = m_objSerialComm.ReadExisting
            m_strModemResponseForATCommand &= m_strModemResponse
            Log("[Modem],[DataReceived],[ModemResponse:" & m_strModemResponse & "]", False)
            ' Parsing waits for a chunk that holds a line feed, which ends a modem result line.
            ' During hangup every chunk is parsed, because the reply to "+++" or ATH may arrive
            ' without one.
            If m_strModemResponse.Contains(vbLf) Or m_boolHangup Then
                ' On a recognised result the accumulated text is replaced by the short result
                ' word, such as "BUSY". For "OK" it becomes the last chunk instead. This way text
                ' from before the result cannot match again on the next chunk.
                strReceviedMessage = m_strModemResponse
                If ParseModemAnswer(m_strModemResponseForATCommand, strReceviedMessage) Then
                    m_strModemResponseForATCommand = strReceviedMessage
                    If Not m_objManualResetEvent Is Nothing Then
                        m_objManualResetEvent.Set()
                    End If
                End If
            End If
        Catch ex As Exception
            Log("[Modem],[DataReceived],[Error receive:" & e.EventType.ToString() & "]", True)
        End Try

    End Sub

    Private Sub DataReceive(ByVal sender As Object, ByVal e As Ports.SerialDataReceivedEventArgs)
        Try
            ReadDataFromBufer()
        Catch ex As Exception
            Log("[Modem],[DataReceived],[Error receive:" & e.EventType.ToString() & "]", True)
        End Try
    End Sub

    Private Sub Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles m_objSerialComm.Disposed

    End Sub

    Private Sub ErrorReceived(ByVal sender As Object, ByVal e As Ports.SerialErrorReceivedEventArgs) Handles m_objSerialComm.ErrorReceived
        Log("[Modem],[ErrorReceived],[Error receive:" & e.EventType.ToString() & "]", True)

    End Sub

    Private Sub PinChanged(ByVal sender As Object, ByVal e As Ports.SerialPinChangedEventArgs) Handles m_objSerialComm.PinChanged
        Log("[Modem],[PinChanged],[Event receive:" & e.EventType.ToString() & "]", False)
        Select Case e.EventType
            Case Ports.SerialPinChange.CDChanged
                ' Any CD change releases whoever waits on m_objWaitForModemDCDrop, whether a
                ' hangup or a connect wait, before the new state is checked.
                If Not (m_objWaitForModemDCDrop Is Nothing) Then
                    m_objWaitForModemDCDrop.Set()
                End If
                ' A CD change on a closed port is treated as a disconnect.
                If m_objSerialComm.IsOpen = False Then
                    m_enumModemStatus = Modem_Status.DISCONNECTED
                    Exit Sub
                End If
                ' Carrier up is the only place the status becomes CONNECTED. The port speed is
                ' then matched to the speed reported in the last modem text.
                If m_objSerialComm.CDHolding = True Then
                    Log("[Modem],[PinChanged],[m_objSerialComm.CDHolding=TRUE]", False)
                    m_enumModemStatus = Modem_Status.CONNECTED
                    'If The Modem modem connection identify the connection with the server
                    'caret detect event,set automaticly the port baud rate to new baud
                    'rate that solving the modem sync speed to the port speed

                    AdjustPortBaudRateToModemSyncBaudRate()
                    ' A non-empty value without "ATDT" lets ModemConnectionSyncProcessFailed
                    ' report a result and stop polling.
                    m_strModemResponseForATCommand = "Connection Succeeded"
                Else
                    Log("[Modem],[PinChanged],[m_objSerialComm.CDHolding=FALSE]", False)
                    If m_enumModemStatus = Modem_Status.CONNECTED Then
                        m_enumModemStatus = Modem_Status.DISCONNECTED
                    End If
                End If
            Case Ports.SerialPinChange.CtsChanged
            Case Ports.SerialPinChange.DsrChanged
        End Select

    End Sub
#End Region

#Region "Enumerators"


    Public Enum Modem_Status
        CONNECTED
        DISCONNECTED
    End Enum

    Public Enum ModemFramework
        DOT_NET = 0
        SAX = 1
    End Enum

#End Region

End Class
