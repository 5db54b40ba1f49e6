Public Class RNMultiCommPortAdapterTests

    ' The protocol converter stand-in serves the request folders, asking controller 34 of the
    ' controller stand-in; command 250 lists commands 5 (6 bytes) and 9 (3 bytes).
    Private Shared ReadOnly m_strRoot As String = StartConverter()
    ''' <summary>
    ''' An instance field, so each xUnit test instance gets its own adapter, while all of them share
    ''' the converter root set once by the shared initializer.
    ''' </summary>
    Private ReadOnly m_objAPI As New RN_MultiCommPortAdapter.CyroTixAPI(0, Folder("req"), Folder("resp"), Folder("complete"), Folder("dump"), 9600, 1, m_strRoot & "/")

    Private Shared Function StartConverter() As String
        Dim strSettings As String = Path.GetTempFileName()
        ' The controller line gives type 23 and little-endian order, which Ping reports. The 250
        ' entries carry sizes as little-endian words (0600 = 6, 0300 = 3), and tables 5 and 9 hold
        ' the bytes the reads return.
        File.WriteAllLines(strSettings, {"controller 34 23 5 11 little", "table 34 250 0200 050001 0600 090001 0300",
                                         "table 34 5 010203040506", "table 34 9 090807", "history 34 9 3 090807"})
        Controller.Program.LoadSettings(strSettings)
        ' A new GUID per run keeps the root apart from folders left by earlier runs.
        Dim strRoot As String = Path.Combine(Path.GetTempPath(), "rnp_" & Guid.NewGuid().ToString("N"))
        ' Port 0 lets the system pick a free port; the converter is given that port and serves
        ' only controller 34.
        Call New ProtocolConverter.cConverter(strRoot, CType(Controller.Program.StartListening(0).LocalEndpoint, Net.IPEndPoint).Port, {34}).Start()
        Return strRoot
    End Function

    Private Shared Function Folder(strName As String) As String
        Return Path.Combine(m_strRoot, strName)
    End Function

    <Fact>
    Public Sub PingReadsTheControllerMetaData()
        ' boolBigEndian starts True, so the False check below proves Ping set it.
        Dim intProtocol, intType As Integer, boolBigEndian As Boolean = True
        Assert.True(m_objAPI.Ping(34, intProtocol, intType, boolBigEndian))
        Assert.Equal(23, intType)
        Assert.Equal(1, intProtocol)
        Assert.False(boolBigEndian)
    End Sub

    <Fact>
    Public Sub ReadMessageAndReadDBMessageReturnTheTable()
        Dim arrData As Byte() = Nothing
        Assert.True(m_objAPI.ReadMessage(arrData, 34, 5, 6, 0, 1))
        Assert.Equal({CByte(1), CByte(2), CByte(3), CByte(4), CByte(5), CByte(6)}, arrData)
        Assert.True(m_objAPI.ReadDBMessage(arrData, 34, 9, 3, 0, 1))
        Assert.Equal({CByte(9), CByte(8), CByte(7)}, arrData)
    End Sub

    <Fact>
    Public Sub GetCommandSizeGivesTheTableSize()
        ' Four bytes, read back below as one UInt32.
        Dim arrSize(3) As Byte
        Assert.True(m_objAPI.GetCommandSize(arrSize, 34, 5, 0, 1))
        Assert.Equal(6UI, BitConverter.ToUInt32(arrSize, 0))
    End Sub

    <Fact>
    Public Sub TransmitMessageWritesTheTable()
        Dim arrData As Byte() = {42, 43}
        ' Command 12 has no table in the settings, so the read below can only return what this
        ' write stored.
        Assert.True(m_objAPI.TransmitMessage(arrData, 34, 12, 2, 0, 1, True, 0))
        Assert.True(m_objAPI.ReadMessage(arrData, 34, 12, 2, 0, 1))
        Assert.Equal({CByte(42), CByte(43)}, arrData)
    End Sub

    <Fact>
    Public Sub ErrorFileFailsTheReadWithItsCode()
        ' A second adapter's read is waiting for its reply while this read fails; the error file
        ' fails this read only.
        Dim objOther As New RN_MultiCommPortAdapter.CyroTixAPI(0, Folder("req"), Folder("resp"), Folder("complete"), Folder("dump"), 9600, 1, m_strRoot & "/")
        Dim arrOther As Byte() = Nothing
        ' The other adapter shares the same folders; the sleep lets its read be waiting before
        ' this one fails.
        Dim objOtherRead = Threading.Tasks.Task.Run(Function() objOther.ReadMessage(arrOther, 34, 5, 6, 0, 1))
        Threading.Thread.Sleep(300)
        Dim arrData As Byte() = Nothing
        ' Asks for 6 bytes of command 9, whose history record holds 3; the failure's description
        ' is the NackRange code as a number.
        Assert.False(m_objAPI.ReadDBMessage(arrData, 34, 9, 6, 0, 1))
        Assert.Equal(CInt(Communication.ProtocolError.NackRange).ToString, m_objAPI.result.result.sErrDescription)
        ' The waiting read still completes with table 5's six bytes.
        Assert.True(objOtherRead.Result)
        Assert.Equal({CByte(1), CByte(2), CByte(3), CByte(4), CByte(5), CByte(6)}, arrOther)
    End Sub

    <Fact>
    Public Sub GetControllersAndGetRoomsListTheSite()
        Dim xResponse As New XElement("Request")
        Assert.True(m_objAPI.GetControllers(xResponse, "controllers"))
        ' Only controller 34 is served, so it is the listed controller's id.
        Assert.Equal("34", xResponse.<Controller>.@id)
        Assert.True(m_objAPI.GetRooms(xResponse, 34, "rooms"))
        Assert.Equal("34", xResponse.@controller)
        Assert.Equal(1, xResponse.<Room>.Count())
    End Sub

    <Fact>
    Public Sub XmlTransmitThenReadGivesTheNewValue()
        ' Writes 25 as the Temperature value; the read below with the same arguments returns it as
        ' text.
        Assert.True(m_objAPI.TransmitMessage(New XElement("Temperature", 25), 34, 1, 7, "Temperature", 1, 0, 1))
        Dim xResponse As New XElement("Request")
        Assert.True(m_objAPI.ReadMessage(xResponse, 34, 1, 7, "Temperature", 1, 0, 1))
        Assert.Equal("25", xResponse.Value)
    End Sub
End Class
