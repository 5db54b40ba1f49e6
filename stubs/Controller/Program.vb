' Controller stand-in (stubs/Controller): plays one or more controllers for the program on
' 127.0.0.1, as a network chip or an IP controller would, answering the program's own protocol
' through the framing and CRC of Communication (Communication.CyroTixProtocol.RNPFrame, Communication.CRC16).
' Start: Controller.exe <port> [<settings file>] [-] [<id>:<type>:<protocol version>:<memory version>:<little|big> ...]
' Settings file lines (# starts a comment); given the argument "-", it takes the same lines from its
' standard input while it runs (memory changes so):
'   controller <id> <type> <protocol version> <memory version> <little|big>
'   table <id> <command>[/<version>] <hex bytes>        - memory a table command starts with; with a
'                                                         version, the memory that version reads
'   bytes <id> <command> <offset> <hex bytes>           - bytes put into a command's memory at offset
'   history <id> <command> <record size> <hex bytes>    - stored history records of a command
' Each table write the program sends is printed as "write <id> <command> <offset> <hex bytes>".
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Module Program

    Private m_dicControllers As New Dictionary(Of Byte, cPlayedController)

    Function Main(ByVal args() As String) As Integer
        If args.Length < 1 Then
            Console.WriteLine("Controller <port> [<settings file>] [-] [<id>:<type>:<protocol version>:<memory version>:<little|big> ...]")
            Return 1
        End If
        For Each strArg As String In args.Skip(1)
            If strArg = "-" Then
                Continue For
            ElseIf strArg.Contains(":") Then
                AddController(strArg.Split(":"c))
            Else
                LoadSettings(strArg)
            End If
        Next
        Dim objListener As TcpListener = StartListening(CInt(args(0)))
        Console.WriteLine("Controllers " & String.Join(",", m_dicControllers.Keys) & " listening on 127.0.0.1:" & CType(objListener.LocalEndpoint, IPEndPoint).Port)
        Dim strLine As String = If(args.Contains("-"), Console.ReadLine(), Nothing)
        While strLine IsNot Nothing
            LoadSettingsLine(strLine)
            strLine = Console.ReadLine()
        End While
        Thread.Sleep(Timeout.Infinite)
        Return 0
    End Function

    ''' <summary>
    ''' Listens on 127.0.0.1 (port 0 takes a free one) and serves every connection on its own thread.
    ''' </summary>
    Public Function StartListening(ByVal Port As Integer) As TcpListener
        Dim objListener As New TcpListener(IPAddress.Loopback, Port)
        objListener.Start()
        Dim objThread As New Thread(Sub()
                                        Try
                                            Do
                                                Dim objClient As TcpClient = objListener.AcceptTcpClient()
                                                Dim objServeThread As New Thread(Sub() Serve(objClient))
                                                objServeThread.IsBackground = True
                                                objServeThread.Start()
                                            Loop
                                        Catch ex As SocketException
                                        End Try
                                    End Sub)
        objThread.IsBackground = True
        objThread.Start()
        Return objListener
    End Function

    Public Sub AddController(ByVal Fields() As String)
        Dim objController As New cPlayedController
        objController.ControllerID = CByte(Fields(0))
        objController.ControllerType = CInt(Fields(1))
        objController.ProtocolVersion = CByte(Fields(2))
        objController.MemoryVersion = CByte(Fields(3))
        objController.BigEndian = Fields(4).ToLower = "big"
        m_dicControllers(objController.ControllerID) = objController
    End Sub

    Public Sub LoadSettings(ByVal FileName As String)
        For Each strLine As String In File.ReadAllLines(FileName)
            LoadSettingsLine(strLine)
        Next
    End Sub

    Public Sub LoadSettingsLine(ByVal Line As String)
        Dim fields() As String = Line.Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
        If fields.Length = 0 OrElse fields(0).StartsWith("#") Then Exit Sub
        Select Case fields(0).ToLower
            Case "controller"
                AddController(fields.Skip(1).ToArray)
            Case "table"
                Dim strCommand() As String = fields(2).Split("/"c)
                m_dicControllers(CByte(fields(1))).LoadTable(CInt(strCommand(0)), HexToBytes(fields.Skip(3)), If(strCommand.Length > 1, CInt(strCommand(1)), -1))
            Case "bytes"
                m_dicControllers(CByte(fields(1))).LoadBytes(CInt(fields(2)), CInt(fields(3)), HexToBytes(fields.Skip(4)))
            Case "command"
                m_dicControllers(CByte(fields(1))).AddCommand(CInt(fields(2)), CByte(fields(3)), CInt(fields(4)))
            Case "history"
                m_dicControllers(CByte(fields(1))).LoadHistory(CInt(fields(2)), CInt(fields(3)), HexToBytes(fields.Skip(4)))
        End Select
    End Sub

    Private Function HexToBytes(ByVal Parts As IEnumerable(Of String)) As Byte()
        Dim strHex As String = String.Concat(Parts)
        Return Enumerable.Range(0, strHex.Length \ 2).Select(Function(i) Convert.ToByte(strHex.Substring(i * 2, 2), 16)).ToArray
    End Function

    ''' <summary>
    ''' Swallows the R_[SN]_1 line the program sends after connecting, then answers request after
    ''' request; a request for a controller it does not play gets no answer, as on a real line.
    ''' </summary>
    Private Sub Serve(ByVal Client As TcpClient)
        Using Client
            Dim objStream As NetworkStream = Client.GetStream()
            Dim header(RNPFrame.REQUEST_HEADER_SIZE - 1) As Byte
            If Not ReadExact(objStream, header, 0, 2) Then Return
            If header(0) = AscW("R"c) AndAlso header(1) = AscW("_"c) Then
                Do
                    If Not ReadExact(objStream, header, 0, 1) Then Return
                Loop Until header(0) = 10
                If Not ReadExact(objStream, header, 0, 2) Then Return
            End If
            Do
                If Not ReadExact(objStream, header, 2, RNPFrame.REQUEST_HEADER_SIZE - 2) Then Return
                Dim intPayloadSize As Integer = RNPFrame.RequestPayloadSize(header)
                Dim frame(RNPFrame.REQUEST_HEADER_SIZE + intPayloadSize + RNPFrame.CRC_SIZE - 1) As Byte
                Array.Copy(header, frame, header.Length)
                If Not ReadExact(objStream, frame, header.Length, intPayloadSize + RNPFrame.CRC_SIZE) Then Return
                Dim objController As cPlayedController = Nothing
                If m_dicControllers.TryGetValue(header(RNPFrame.RequestHeader.Unit), objController) Then
                    Dim reply() As Byte = objController.Answer(frame, intPayloadSize)
                    objStream.Write(reply, 0, reply.Length)
                End If
                If Not ReadExact(objStream, header, 0, 2) Then Return
            Loop
        End Using
    End Sub

    Private Function ReadExact(ByVal Stream As Stream, ByVal Buffer() As Byte, ByVal Offset As Integer, ByVal Count As Integer) As Boolean
        While Count > 0
            Dim intRead As Integer
            Try
                intRead = Stream.Read(Buffer, Offset, Count)
            Catch ex As IOException
                Return False
            End Try
            If intRead = 0 Then Return False
            Offset += intRead
            Count -= intRead
        End While
        Return True
    End Function

End Module
