''' <summary>
''' Drives the communication layer end to end over loopback TCP. Each test opens a
''' CommunicationManager against a listener: either Controller.Program, loaded from settings lines,
''' or a peer thread written in the test. It then checks what MessageAssembly returns. StandIn must
''' run before Connect, because it supplies the port. Connect asserts a clean error code, so later
''' calls can rely on MessageAssembly being set. Protocol errors and progress reach the tests only
''' through events on the clsEventsManager passed to Connect.
''' </summary>
Public Class CommunicationTests

    ''' <summary>
    ''' Builds the communication the way the program does: CommunicationManager over the Internet
    ''' transport to 127.0.0.1, which connects, sends the R_ line and creates clsRNP and MessageAssembly.
    ''' </summary>
    Private Function Connect(ByVal Port As Integer, ByVal Events As DalnoMex.clsEventsManager) As Communication.CommunicationManager
        ' Filled as an out argument by the constructor. It is how the constructor reports failure;
        ' the refused-connection test shows the constructor returns normally in that case.
        Dim enumError As Communication.CommunicationErrorCodes
        ' The three empty lambdas fill callback parameters these tests do not watch. A test that
        ' subscribes to ProtocolError or UpdateProgressBar must pass that same events manager
        ' here.
        Dim objManager As New Communication.CommunicationManager(Communication.Protocols.CyroTixProtocol, Communication.TransportersType.Internet, 500,
                                                                 Sub(b)
                                                                 End Sub, Sub(b)
                                                                          End Sub, Sub(b)
                                                                                   End Sub, Events, Path.GetTempPath(), enumError,
                                                                 _IChipSerialNumber:="TEST", _ServerURL:="127.0.0.1", _ServerAccessPortNumber:=Port)
        Assert.Equal(Communication.CommunicationErrorCodes.CE_None, enumError)
        Return objManager
    End Function

    ''' <summary>
    ''' Writes the lines to a temporary file, loads them into Controller.Program, and returns the
    ''' port it listens on. Passing 0 lets the operating system pick a free port, and LocalEndpoint
    ''' reads it back.
    ''' </summary>
    Private Function StandIn(ParamArray SettingsLines() As String) As Integer
        Dim strFile As String = Path.GetTempFileName()
        File.WriteAllLines(strFile, SettingsLines)
        Controller.Program.LoadSettings(strFile)
        Return CType(Controller.Program.StartListening(0).LocalEndpoint, Net.IPEndPoint).Port
    End Function

    <Fact>
    Public Sub PingAndTableOfSeveralBlocksRoundTripThroughTheControllerStandIn()
        Dim objManager = Connect(StandIn("controller 3 23 2 22 big"), New DalnoMex.clsEventsManager)
        Dim intProtocolVersion, intType As Integer
        Dim boolBigEndian As Boolean
        Assert.True(objManager.Ping(3, intProtocolVersion, intType, boolBigEndian))
        ' Controller 3's settings line gives version 2 and type 23, and its big flag sets
        ' boolBigEndian.
        Assert.Equal({2, 23}, {intProtocolVersion, intType})
        Assert.True(boolBigEndian)

        ' 600 bytes of 20 byte records go in blocks of 240, 240 and 120; the payload starts at index 1.
        Dim objAssembly As Communication.MessageAssembly = objManager.MessageAssembly
        ' Each array has upper bound 600, so it holds 601 bytes. Index 0 stays outside the
        ' transfer, and indexes 1 to 600 carry the payload.
        Dim written(600) As Byte
        Dim read(600) As Byte
        Assert.True(objAssembly.ReadMessage(read, 3, 50, 600, 0, 1, 20))
        ' A read before any write yields zeros. The equality check at the end therefore proves the
        ' write reached the controller.
        Assert.True(read.All(Function(b) b = 0))
        Call New Random(7).NextBytes(written)
        ' Index 0 is never transferred, so read(0) stays 0. Setting written(0) to 0 lets the
        ' whole-array comparison hold.
        written(0) = 0
        Assert.True(objAssembly.TransmitMessage(written, 3, 50, 600, 0, 1, 20))
        Assert.True(objAssembly.ReadMessage(read, 3, 50, 600, 0, 1, 20))
        Assert.Equal(written, read)
    End Sub

    <Fact>
    Public Sub HistoryReadReturnsTheRecordsAfterTheProgramsIndexAndAnOutOfRangeReadIsAProtocolError()
        Dim objEvents As New DalnoMex.clsEventsManager
        Dim objError As Object = Nothing
        AddHandler objEvents.ProtocolError, Sub(o) objError = o
        Dim objManager = Connect(StandIn("controller 4 5 1 9 little", "history 4 60 4 01000000 02000000 03000000"), objEvents)
        Dim objAssembly As Communication.MessageAssembly = objManager.MessageAssembly

        Dim buffer(8) As Byte
        ' From record index 1, the 8 bytes asked for are the second and third records of the
        ' history line.
        Assert.True(objAssembly.ReadDBMessage(buffer, 4, 60, 8UL, 1UL, 1))
        Assert.Equal(New Byte() {2, 0, 0, 0, 3, 0, 0, 0}, buffer.Take(8).ToArray)
        Assert.Null(objError)

        ' From index 2 only the third record remains, so 8 bytes are out of range. The call
        ' returns False, and NackRange arrives through ProtocolError rather than as an exception.
        Assert.False(objAssembly.ReadDBMessage(buffer, 4, 60, 8UL, 2UL, 1))
        Assert.Equal(Communication.ProtocolError.NackRange, objError)
    End Sub

    <Fact>
    Public Sub ConnectionRefusedIsTheConstructorsErrorCode()
        ' A listener started on port 0 and then stopped leaves a loopback port with nothing
        ' listening, so the connect is refused.
        Dim objListener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        objListener.Start()
        Dim intPort As Integer = CType(objListener.LocalEndpoint, Net.IPEndPoint).Port
        objListener.Stop()
        Dim enumError As Communication.CommunicationErrorCodes
        Dim objManager As New Communication.CommunicationManager(Communication.Protocols.CyroTixProtocol, Communication.TransportersType.Internet, 500,
                                                                 Sub(b)
                                                                 End Sub, Sub(b)
                                                                          End Sub, Sub(b)
                                                                                   End Sub, New DalnoMex.clsEventsManager, Path.GetTempPath(), enumError,
                                                                 _ServerURL:="127.0.0.1", _ServerAccessPortNumber:=intPort)
        ' The refusal shows only in the error code. The manager still exists, but it has no
        ' MessageAssembly.
        Assert.Equal(Communication.CommunicationErrorCodes.CE_InternetSocketClose, enumError)
        Assert.Null(objManager.MessageAssembly)
        ' Closing the port releases the client the refused connection left, though it never connected.
        objManager.CloseCommunicationPort()
        ' Reflection reads the non-public transporter and its m_objTcpClient field. The check is
        ' that the field is Nothing after CloseCommunicationPort.
        Dim objTransporter As Object = GetType(Communication.CommunicationManager).GetProperty("m_objTransporter", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(objManager)
        Assert.Null(GetType(Communication.Internet).GetField("m_objTcpClient", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(objTransporter))
    End Sub

    <Fact>
    Public Sub BrokenReplyCrcIsReportedThroughRNPError()
        Dim objListener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        objListener.Start()
        Dim objPeer As New Threading.Thread(
            Sub()
                Using objClient = objListener.AcceptTcpClient(), objStream = objClient.GetStream()
                    ' Discards the text R_ line up to its line feed (byte 10) before reading the
                    ' binary request.
                    Do Until objStream.ReadByte() = 10      ' the R_ line
                    Loop
                    ' The bound is inclusive, so the array holds REQUEST_HEADER_SIZE + 2 bytes.
                    ' That many bytes are read, one at a time.
                    Dim request(Communication.CyroTixProtocol.RNPFrame.REQUEST_HEADER_SIZE + 1) As Byte
                    For intIndex As Integer = 0 To request.Length - 1
                        request(intIndex) = CByte(objStream.ReadByte())
                    Next
                    ' Bytes 0, 2 and 3 of the request are echoed back. The reply has type 23, no
                    ' error and the 10-byte payload the read asks for.
                    Dim reply() As Byte = Communication.CyroTixProtocol.RNPFrame.BuildReply(request(0), 23, request(2), request(3), Communication.ProtocolError.NackNoError, New Byte(9) {})
                    ' Inverting the last byte breaks the reply's checksum, while the header bytes
                    ' stay as built.
                    reply(reply.Length - 1) = reply(reply.Length - 1) Xor CByte(&HFF)
                    objStream.Write(reply, 0, reply.Length)
                    ' Blocks until the client sends or closes, so the peer does not close the
                    ' socket before the reply is read.
                    objStream.ReadByte()
                End Using
            End Sub)
        objPeer.IsBackground = True
        objPeer.Start()

        Dim objEvents As New DalnoMex.clsEventsManager
        Dim objError As Object = Nothing
        AddHandler objEvents.ProtocolError, Sub(o) objError = o
        Dim objManager = Connect(CType(objListener.LocalEndpoint, Net.IPEndPoint).Port, objEvents)
        Dim buffer(10) As Byte
        Assert.False(DirectCast(objManager.MessageAssembly, Communication.MessageAssembly).ReadMessage(buffer, 1, 50, 10, 0, 1))
        Assert.Equal(Communication.ProtocolError.NackChecksum, objError)
        objListener.Stop()
    End Sub

    <Fact>
    Public Sub ASendAfterAReadOfMoreBlocksShowsItsProgress()
        Dim objEvents As New DalnoMex.clsEventsManager
        Dim listProgress As New List(Of Integer())
        AddHandler objEvents.UpdateProgressBar, Sub(o) listProgress.Add(CType(o, Integer()))
        Dim objAssembly As Communication.MessageAssembly = Connect(StandIn("controller 6 23 2 22 little"), objEvents).MessageAssembly
        ' A read of three blocks, then a send of one block of 20 bytes.
        Dim read(600) As Byte
        Assert.True(objAssembly.ReadMessage(read, 6, 50, 600, 0, 1, 20))
        ' Clearing the list drops the read's updates, so only the send's updates remain.
        listProgress.Clear()
        Dim written(20) As Byte
        Assert.True(objAssembly.TransmitMessage(written, 6, 50, 20, 0, 1))
        ' The last update carries the send's own 20 bytes, not a figure left over from the
        ' three-block read.
        Assert.Equal({0, 20}, listProgress.Last)
    End Sub

    <Fact>
    Public Sub AFirstReadWithRecordsLongerThanABlockFailsWithoutThrowing()
        Dim objAssembly As Communication.MessageAssembly = Connect(StandIn("controller 7 23 2 22 little"), New DalnoMex.clsEventsManager).MessageAssembly
        Dim read(600) As Byte
        ' A 300-byte record exceeds the 240-byte block. ReadMessage returns False instead of
        ' throwing.
        Assert.False(objAssembly.ReadMessage(read, 7, 50, 600, 0, 1, 300))
    End Sub

    <Fact>
    Public Sub ASendAtAnOffsetLandsWhereAReadAtThatOffsetFindsIt()
        Dim objAssembly As Communication.MessageAssembly = Connect(StandIn("controller 8 23 2 22 little"), New DalnoMex.clsEventsManager).MessageAssembly
        Dim written() As Byte = {0, 1, 2, 3, 4}
        Dim read(4) As Byte
        ' Bytes 1 to 4 of written go to offset 40 and are read back into the same indexes. Index 0
        ' is 0 in both arrays.
        Assert.True(objAssembly.TransmitMessage(written, 8, 50, 4, 40, 1))
        Assert.True(objAssembly.ReadMessage(read, 8, 50, 4, 40, 1))
        Assert.Equal(written, read)
    End Sub

End Class
