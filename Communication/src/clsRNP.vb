' Builds and parses the frames of a request/reply controller protocol and runs one exchange per
' call over an ITransport. RNPFrame holds the byte layout and builds request and reply frames with
' a trailing CRC16. ping, ReadMessage, TransmitMessage and ReadDBMessage all go through Exchange.
' Exchange builds the request, clears the input and sends, then waits for the fixed reply header
' and sizes the rest from its Answer byte. It checks the CRC first and the Answer second. Exchange
' holds m_objSyncLock for the whole round trip, so calls on one instance never interleave on the
' shared transport, and every failure is logged, raised as RNPError with a ProtocolError code and
' returned as False.
Imports System.Threading

Namespace CyroTixProtocol

    ''' <summary>
    ''' Frame layout of the controller protocol, used by clsRNP and by whatever answers it.
    ''' Request: Unit, Operation, MessageVersion, MessageCommand(2), Offset(4), Size(2), Flags,
    ''' the payload of a write, CRC16(2). Reply: Unit, UnitType (bit 7 set for a big endian
    ''' controller), MessageVersion, MessageCommand(2), Answer (a ProtocolError code), the data of a
    ''' read answered with NackNoError, CRC16(2). Fields of more than one byte are little endian.
    ''' </summary>
    Public Class RNPFrame

        Public Enum Operations As Byte
            Read = &H1
            Write = &H2
            ReadDB = &H3
        End Enum

        ''' <summary>
        ''' Commands every controller answers outside its tables, each with one byte of data: the
        ''' protocol version for Ping and the memory version for Version.
        ''' </summary>
        Public Enum FixCommands As Byte
            Ping = &H0
            Version = &H1
        End Enum

        ''' <summary>
        ''' Each value is the byte index of its field in a request. Fields of two or four bytes take
        ''' the following indexes, so MessageCommand is bytes 3-4, Offset 5-8, Size 9-10 and Flags
        ''' 11, which gives REQUEST_HEADER_SIZE 12.
        ''' </summary>
        Public Enum RequestHeader
            Unit
            Operation
            MessageVersion
            MessageCommand
            Offset = 5
            Size = 9
            Flags = 11
        End Enum

        ''' <summary>
        ''' Byte indexes within a reply: MessageCommand fills bytes 3-4, so Answer sits at 5 and
        ''' REPLY_HEADER_SIZE is 6.
        ''' </summary>
        Public Enum ReplyHeader
            Unit
            UnitType
            MessageVersion
            MessageCommand
            Answer = 5
        End Enum

        Public Const REQUEST_HEADER_SIZE As Integer = 12
        Public Const REPLY_HEADER_SIZE As Integer = 6
        Public Const CRC_SIZE As Integer = 2
        Public Const FIX_COMMAND_SIZE As Integer = 1
        ''' <summary>
        ''' The UnitType byte packs the controller type in its low seven bits and the endian flag in
        ''' bit 7; UnitType builds it and ping splits it with these masks.
        ''' </summary>
        Public Const ENDIAN_MASK As Byte = &H80
        Public Const UNIT_TYPE_MASK As Byte = &H7F
        Public Const FLAG_END_OF_DATA As Byte = &H1

        ''' <summary>
        ''' Size is the byte count to read for Read and ReadDB. For Write it is both the Size field
        ''' and the payload length, and Payload must hold at least Size bytes or Array.Copy throws.
        ''' Only a Write carries payload, so Payload may be Nothing otherwise. Example: a Read of 20
        ''' bytes gives a 14-byte frame (12 header + 2 CRC), a Write of 20 bytes a 34-byte frame.
        ''' </summary>
        Public Shared Function BuildRequest(ByVal Unit As Byte, ByVal Operation As Operations, ByVal MessageVersion As Byte, ByVal MessageCommand As UShort,
                                            ByVal Offset As UInt32, ByVal Size As UInt16, ByVal EndOfData As Boolean, ByVal Payload() As Byte) As Byte()
            Dim intPayloadSize As Integer = If(Operation = Operations.Write, CInt(Size), 0)
            Dim frame(REQUEST_HEADER_SIZE + intPayloadSize + CRC_SIZE - 1) As Byte
            frame(RequestHeader.Unit) = Unit
            frame(RequestHeader.Operation) = Operation
            frame(RequestHeader.MessageVersion) = MessageVersion
            frame(RequestHeader.MessageCommand) = CByte(MessageCommand And &HFF)
            frame(RequestHeader.MessageCommand + 1) = CByte(MessageCommand >> 8)
            For intIndex As Integer = 0 To 3
                ' Offset is written low byte first: 0x01020304 goes out as 04 03 02 01 at bytes 5
                ' to 8.
                frame(RequestHeader.Offset + intIndex) = CByte((Offset >> (8 * intIndex)) And &HFFUI)
            Next
            frame(RequestHeader.Size) = CByte(Size And &HFF)
            frame(RequestHeader.Size + 1) = CByte(Size >> 8)
            frame(RequestHeader.Flags) = If(EndOfData, FLAG_END_OF_DATA, CByte(0))
            If intPayloadSize > 0 Then Array.Copy(Payload, 0, frame, REQUEST_HEADER_SIZE, intPayloadSize)
            ' The CRC covers every byte before it, header and payload, and fills the last two
            ' slots the frame length reserved, low byte first.
            AppendCRC(frame, REQUEST_HEADER_SIZE + intPayloadSize)
            Return frame
        End Function

        Public Shared Function RequestOffset(ByVal Header() As Byte) As UInt32
            ' Reassembles the four Offset bytes in frame order through BitConverter, which reads
            ' them in the host's byte order.
            Return BitConverter.ToUInt32(New Byte() {Header(RequestHeader.Offset), Header(RequestHeader.Offset + 1), Header(RequestHeader.Offset + 2), Header(RequestHeader.Offset + 3)}, 0)
        End Function

        ''' <summary>
        ''' Table commands run above 255 (the Platinum tables), so a command takes two bytes.
        ''' </summary>
        Public Shared Function RequestCommand(ByVal Header() As Byte) As Integer
            ' Example: bytes 0x2C then 0x01 give command 300.
            Return Header(RequestHeader.MessageCommand) Or (CInt(Header(RequestHeader.MessageCommand + 1)) << 8)
        End Function

        Public Shared Function RequestSize(ByVal Header() As Byte) As Integer
            Return Header(RequestHeader.Size) Or (CInt(Header(RequestHeader.Size + 1)) << 8)
        End Function

        ''' <summary>
        ''' Bytes that follow a request header before its CRC.
        ''' </summary>
        Public Shared Function RequestPayloadSize(ByVal Header() As Byte) As Integer
            ' Read and ReadDB requests carry no payload whatever their Size, so only a Write's
            ' Size counts here, matching BuildRequest.
            Return If(Header(RequestHeader.Operation) = Operations.Write, RequestSize(Header), 0)
        End Function

        ''' <summary>
        ''' With Data Nothing or empty the frame is 8 bytes (6 header + 2 CRC); Answer is stored as
        ''' a single byte.
        ''' </summary>
        Public Shared Function BuildReply(ByVal Unit As Byte, ByVal UnitType As Byte, ByVal MessageVersion As Byte, ByVal MessageCommand As UShort,
                                          ByVal Answer As ProtocolError, ByVal Data() As Byte) As Byte()
            Dim intDataSize As Integer = If(Data Is Nothing, 0, Data.Length)
            Dim frame(REPLY_HEADER_SIZE + intDataSize + CRC_SIZE - 1) As Byte
            frame(ReplyHeader.Unit) = Unit
            frame(ReplyHeader.UnitType) = UnitType
            frame(ReplyHeader.MessageVersion) = MessageVersion
            frame(ReplyHeader.MessageCommand) = CByte(MessageCommand And &HFF)
            frame(ReplyHeader.MessageCommand + 1) = CByte(MessageCommand >> 8)
            frame(ReplyHeader.Answer) = CByte(Answer)
            If intDataSize > 0 Then Array.Copy(Data, 0, frame, REPLY_HEADER_SIZE, intDataSize)
            AppendCRC(frame, REPLY_HEADER_SIZE + intDataSize)
            Return frame
        End Function

        ''' <summary>
        ''' Bytes of data that follow a reply header: only a read answered with no error carries
        ''' the requested size.
        ''' </summary>
        Public Shared Function ReplyDataSize(ByVal Header() As Byte, ByVal Operation As Operations, ByVal Size As Integer) As Integer
            ' An error Answer means the reply ends right after its CRC, and a Write never gets
            ' data back; ReadDB expects Size bytes like Read. Example: a Read of 20 answered
            ' NackNoError gives 20, the same read answered with an error gives 0.
            If Header(ReplyHeader.Answer) <> ProtocolError.NackNoError OrElse Operation = Operations.Write Then Return 0
            Return Size
        End Function

        Public Shared Function UnitType(ByVal ControllerType As Integer, ByVal BigEndian As Boolean) As Byte
            ' Example: type 5 on a big endian controller gives 0x85; a type above 127 loses its
            ' high bit, so 200 becomes 72.
            Return CByte((ControllerType And UNIT_TYPE_MASK) Or If(BigEndian, ENDIAN_MASK, 0))
        End Function

        Private Shared Sub AppendCRC(ByVal Frame() As Byte, ByVal Count As Integer)
            ' Count is the number of bytes covered; the frame must have two free bytes at Count
            ' and Count + 1.
            Dim intCRC As UInt16 = CRC16.CalculateCRC16(Frame, 0, Count)
            Frame(Count) = CByte(intCRC And &HFF)
            Frame(Count + 1) = CByte(intCRC >> 8)
        End Sub
    End Class

    ''' <summary>
    ''' The controller protocol: one request and one reply per call over the transport, used
    ''' late-bound by MessageAssembly and CommunicationManager.
    ''' </summary>
    Public Class clsRNP

        Public Event BytesReceived(ByVal BytesReceived As Integer)
        Public Event RNPError(ByVal objProtocolError As Object)

        ''' <summary>
        ''' Milliseconds a reply may take on a line with no delay; the transporter delay is added.
        ''' </summary>
        Private Const REPLY_TIMEOUT As Integer = 1000
        ''' <summary>
        ''' ReceiveBytes rechecks the transport's byte count at this interval, in milliseconds,
        ''' while it waits.
        ''' </summary>
        Private Const POLL_INTERVAL As Integer = 5

        Private m_intBlockSize As Integer
        Private m_objTransport As ITransport
        Private m_intDelayTime As Integer
        Private m_strTransportName As String
        Private m_strPortName As String
        Private m_intBaudRate As Integer
        Private m_boolWriteInfoToLog As Boolean
        Private m_objLogger As New Logger
        ''' <summary>
        ''' Guards Exchange so one request and its reply finish before another call on this instance
        ''' can send.
        ''' </summary>
        Private m_objSyncLock As New Object

        Public Sub New(ByVal _BlockSize As Integer, ByVal _Transport As ITransport, ByVal _DelayTime As Integer, ByVal _TransportName As String,
                       ByVal _PortName As String, ByVal _BaudRate As Integer, ByVal _LoggerPath As String, ByVal _WriteInfoToLog As Boolean)
            m_intBlockSize = _BlockSize
            m_objTransport = _Transport
            m_intDelayTime = _DelayTime
            m_strTransportName = _TransportName
            m_strPortName = _PortName
            m_intBaudRate = _BaudRate
            m_boolWriteInfoToLog = _WriteInfoToLog
            ' The logger path and the logging flag are set before the first WriteInfo, which
            ' writes only when _WriteInfoToLog is True.
            m_objLogger.LoggerPath = _LoggerPath
            WriteInfo(0, 0, "RNP over " & m_strTransportName & " (" & m_strPortName & ", " & m_intBaudRate & "), block size " & m_intBlockSize)
        End Sub

        ''' <summary>
        ''' Sends a one-byte Read of the fixed Ping command with both the command and the version
        ''' byte set to Ping. The ByRef results are set only when True is returned: ProtocolVersion
        ''' comes from the data byte, ControllerType and BigEndian from the reply's UnitType byte.
        ''' </summary>
        Public Function ping(ByVal ControllerID As Integer, ByRef ProtocolVersion As Integer, ByRef ControllerType As Integer, ByRef BigEndian As Boolean) As Boolean
            Dim header() As Byte = Nothing
            Dim data(RNPFrame.FIX_COMMAND_SIZE - 1) As Byte
            If Not Exchange(header, data, ControllerID, RNPFrame.Operations.Read, RNPFrame.FixCommands.Ping, RNPFrame.FixCommands.Ping, 0, RNPFrame.FIX_COMMAND_SIZE, False, Nothing) Then
                Return False
            End If
            ProtocolVersion = data(0)
            ' Example: UnitType 0x85 gives type 5 and BigEndian True.
            ControllerType = header(RNPFrame.ReplyHeader.UnitType) And RNPFrame.UNIT_TYPE_MASK
            BigEndian = (header(RNPFrame.ReplyHeader.UnitType) And RNPFrame.ENDIAN_MASK) <> 0
            Return True
        End Function

        ''' <summary>
        ''' MessageBuffer must already hold at least MessageSize bytes, since Exchange copies into
        ''' it rather than allocating. CUInt of MessageOffset runs before Exchange's Try, so a
        ''' negative offset throws to the caller instead of raising RNPError.
        ''' </summary>
        Public Function ReadMessage(ByRef MessageBuffer() As Byte, ByVal ControllerID As Integer, ByVal MessageCommand As UShort, ByVal MessageSize As Integer,
                                    ByVal MessageOffset As Integer, ByVal MessageVersion As Byte, Optional ByVal ReloadProtocolConfig As Boolean = False) As Boolean
            If Not Exchange(Nothing, MessageBuffer, ControllerID, RNPFrame.Operations.Read, MessageVersion, MessageCommand, CUInt(MessageOffset), MessageSize, False, Nothing) Then
                Return False
            End If
            ' BytesReceived fires only after the reply passed both the CRC and the Answer check.
            RaiseEvent BytesReceived(MessageSize)
            Return True
        End Function

        Public Function TransmitMessage(ByRef MessageBuffer() As Byte, ByVal ControllerID As Integer, ByVal MessageCommand As UShort, ByVal MessageSize As Integer,
                                        ByVal MessageOffset As Integer, ByVal MessageVersion As Byte, ByVal EndOfDataToSend As Boolean) As Boolean
            ' The Size field and the count of payload bytes sent are both MessageSize, taken from
            ' the start of MessageBuffer; EndOfDataToSend sets FLAG_END_OF_DATA in the request.
            Return Exchange(Nothing, Nothing, ControllerID, RNPFrame.Operations.Write, MessageVersion, MessageCommand, CUInt(MessageOffset), MessageSize, EndOfDataToSend, MessageBuffer)
        End Function

        ''' <summary>
        ''' Reads BytesToRead bytes of history records following record MasterDBIndex.
        ''' </summary>
        Public Function ReadDBMessage(ByRef MessageBuffer() As Byte, ByVal ControllerID As Integer, ByVal MessageCommand As UShort, ByVal BytesToRead As ULong,
                                      ByVal MasterDBIndex As ULong, ByVal MessageVersion As Byte) As Boolean
            ' MasterDBIndex travels in the Offset field and BytesToRead in the Size field. Both
            ' are converted before Exchange's Try, so values beyond UInt32 or Integer range throw
            ' to the caller.
            Return Exchange(Nothing, MessageBuffer, ControllerID, RNPFrame.Operations.ReadDB, MessageVersion, MessageCommand, CUInt(MasterDBIndex), CInt(BytesToRead), False, Nothing)
        End Function

        ''' <summary>
        ''' ReplyHeader is assigned only on success; for a Read or ReadDB, ReplyData must hold the
        ''' reply's data size.
        ''' </summary>
        Private Function Exchange(ByRef ReplyHeader() As Byte, ByVal ReplyData() As Byte, ByVal ControllerID As Integer, ByVal Operation As RNPFrame.Operations,
                                  ByVal MessageVersion As Byte, ByVal MessageCommand As UShort, ByVal Offset As UInt32, ByVal Size As Integer,
                                  ByVal EndOfData As Boolean, ByVal Payload() As Byte) As Boolean
            SyncLock m_objSyncLock
                Try
                    ' CByte of ControllerID throws above 255 and CUShort of Size above 65535; the
                    ' Catch below turns either into a NackUnknown report.
                    Dim request() As Byte = RNPFrame.BuildRequest(CByte(ControllerID), Operation, MessageVersion, MessageCommand, Offset, CUShort(Size), EndOfData, Payload)
                    WriteInfo(ControllerID, MessageCommand, Operation.ToString & " offset " & Offset & " size " & Size)
                    ' Leftover bytes are cleared first, so the byte count ReceiveBytes waits on
                    ' belongs to this reply only.
                    m_objTransport.EmptyInputBuffer()
                    If Not m_objTransport.Send(request) Then
                        Return ReportError(ProtocolError.NackHardware, ControllerID, MessageCommand, "Send failed")
                    End If

                    Dim header(RNPFrame.REPLY_HEADER_SIZE - 1) As Byte
                    ' The header is read on its own because its Answer byte decides how long the
                    ' rest of the reply is.
                    If Not ReceiveBytes(header, RNPFrame.REPLY_HEADER_SIZE) Then
                        Return ReportError(ProtocolError.NackTimeout, ControllerID, MessageCommand, "No reply")
                    End If
                    ' Example: a Read of 20 answered with no error waits for 20 + 2 more bytes and
                    ' builds a 28-byte reply; an error answer leaves only the 2 CRC bytes to wait
                    ' for.
                    Dim intDataSize As Integer = RNPFrame.ReplyDataSize(header, Operation, Size)
                    Dim reply(RNPFrame.REPLY_HEADER_SIZE + intDataSize + RNPFrame.CRC_SIZE - 1) As Byte
                    Dim rest(intDataSize + RNPFrame.CRC_SIZE - 1) As Byte
                    If Not ReceiveBytes(rest, rest.Length) Then
                        Return ReportError(ProtocolError.NackTimeout, ControllerID, MessageCommand, "Reply incomplete")
                    End If
                    Array.Copy(header, reply, header.Length)
                    Array.Copy(rest, 0, reply, header.Length, rest.Length)

                    ' The CRC is checked before the Answer, so a corrupted reply is reported as
                    ' NackChecksum even if its Answer byte shows an error.
                    If Not CRC16.CheckCRC16(reply, 0, RNPFrame.REPLY_HEADER_SIZE + intDataSize) Then
                        Return ReportError(ProtocolError.NackChecksum, ControllerID, MessageCommand, "CRC error")
                    End If
                    If header(RNPFrame.ReplyHeader.Answer) <> ProtocolError.NackNoError Then
                        Return ReportError(CType(header(RNPFrame.ReplyHeader.Answer), ProtocolError), ControllerID, MessageCommand, "Controller answered")
                    End If
                    ' Data is copied only after both checks, so a failed exchange leaves ReplyData
                    ' untouched.
                    If intDataSize > 0 Then Array.Copy(reply, RNPFrame.REPLY_HEADER_SIZE, ReplyData, 0, intDataSize)
                    ReplyHeader = header
                    Return True
                Catch ex As Exception
                    ' Any exception, whether from a conversion, a short buffer or the transport,
                    ' is logged with its full text and reported as NackUnknown.
                    Return ReportError(ProtocolError.NackUnknown, ControllerID, MessageCommand, ex.ToString)
                End Try
            End SyncLock
        End Function

        ''' <summary>
        ''' Waits until the transport holds Count bytes, then takes them.
        ''' </summary>
        Private Function ReceiveBytes(ByVal Data() As Byte, ByVal Count As Integer) As Boolean
            ' Each call starts its own deadline, so the header and the rest of a reply each get
            ' the full wait. Example: with a delay time of 500 the wait is 1500 ms.
            Dim intDeadline As Long = Environment.TickCount + REPLY_TIMEOUT + m_intDelayTime
            While m_objTransport.BytesToRead < Count
                If Environment.TickCount > intDeadline Then Return False
                Thread.Sleep(POLL_INTERVAL)
            End While
            ' Takes exactly Count bytes once they are there; any surplus stays in the transport
            ' until the next EmptyInputBuffer.
            Return m_objTransport.Receive(Data, Count)
        End Function

        ''' <summary>
        ''' Always returns False so Exchange can report and return in one statement; RNPError
        ''' carries the ProtocolError boxed as Object.
        ''' </summary>
        Private Function ReportError(ByVal ErrorCode As ProtocolError, ByVal ControllerID As Integer, ByVal MessageCommand As UShort, ByVal Description As String) As Boolean
            ' Only the low byte of ControllerID goes into the log.
            m_objLogger.WriteErrorToLog("clsRNP", "Exchange", CByte(ControllerID And &HFF), MessageCommand, ErrorCode.ToString & ": " & Description, 0)
            RaiseEvent RNPError(ErrorCode)
            Return False
        End Function

        Private Sub WriteInfo(ByVal ControllerID As Integer, ByVal MessageCommand As UShort, ByVal Text As String)
            If m_boolWriteInfoToLog Then m_objLogger.WriteInfoToLog("clsRNP", "", CByte(ControllerID And &HFF), MessageCommand, Text, 0)
        End Sub
    End Class

End Namespace
