Public Class RNMultiCommPortAdapterTests
    Implements IDisposable

    ' The protocol converter's side of the shared folders, answering from its own table memory:
    ' binary requests get a .resp then a .complete file, XML requests a .resp document.
    Private ReadOnly m_strRoot As String = Path.Combine(Path.GetTempPath(), "rnp_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly m_dictTables As New Dictionary(Of Integer, Byte()) From {{5, {1, 2, 3, 4, 5, 6}}, {9, {9, 8, 7}}}
    Private ReadOnly m_dictXmlTables As New Dictionary(Of String, XElement) From {{"Temperature", New XElement("Temperature", 21)}}
    Private m_intErrorCommand As Integer = -1
    Private m_boolStop As Boolean
    Private ReadOnly m_objAPI As RN_MultiCommPortAdapter.CyroTixAPI

    Public Sub New()
        For Each strDir In {"req", "resp", "complete", "dump"}
            Directory.CreateDirectory(Path.Combine(m_strRoot, strDir))
        Next
        Dim objConverter As New Threading.Thread(AddressOf RunConverter) With {.IsBackground = True}
        objConverter.Start()
        m_objAPI = New RN_MultiCommPortAdapter.CyroTixAPI(0, Folder("req"), Folder("resp"), Folder("complete"), Folder("dump"), 9600, 1, m_strRoot & "/")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        m_boolStop = True
    End Sub

    Private Function Folder(strName As String) As String
        Return Path.Combine(m_strRoot, strName)
    End Function

    Private Sub RunConverter()
        Do Until m_boolStop
            For Each strRequest In Directory.GetFiles(Folder("req"), "*.req")
                Try
                    Answer(strRequest)
                    File.Delete(strRequest)
                Catch ex As IOException
                Catch ex As Xml.XmlException ' still being written
                End Try
            Next
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    Private Sub Answer(strRequest As String)
        Dim strBase = Path.GetFileNameWithoutExtension(strRequest)
        Dim arrParts = strBase.Split("$"c)
        Dim intCommand = CInt(CULng(arrParts(4)) >> 24)
        Dim arrAnswer As Byte() = {}
        Select Case arrParts(2)
            Case "GET", "SET", "COMMAND_ACTION"
                Dim xRequest = XElement.Load(strRequest)
                Dim xAnswer As XElement
                If arrParts(2) = "SET" Then
                    m_dictXmlTables(CStr(xRequest.@name)) = xRequest.Elements().Single()
                    xAnswer = New XElement("Ack")
                ElseIf arrParts(2) = "GET" Then
                    xAnswer = m_dictXmlTables(CStr(xRequest.@name))
                ElseIf intCommand = 1 Then
                    xAnswer = <Controllers><Controller id="3"/></Controllers>
                Else
                    xAnswer = <Rooms controller=<%= xRequest.@controller %>><Room id="1"/><Room id="2"/></Rooms>
                End If
                xAnswer.Save(Path.Combine(Folder("resp"), strBase & ".tmp"))
                File.Move(Path.Combine(Folder("resp"), strBase & ".tmp"), Path.Combine(Folder("resp"), strBase & ".resp"))
                Return
            Case "mdt" ' type 7, subtype 1, id, status connected, serial
                arrAnswer = BitConverter.GetBytes(CUShort(7)).Concat(BitConverter.GetBytes(CUShort(1))).Concat(BitConverter.GetBytes(CUShort(arrParts(3)))).
                            Concat({CByte(3)}).Concat(BitConverter.GetBytes(12345UI)).ToArray()
            Case "attribute" ' size, time, crc, custom size, custom data
                arrAnswer = BitConverter.GetBytes(CUInt(m_dictTables(intCommand).Length)).Concat(New Byte(9) {}).ToArray()
            Case "get", "dbi"
                arrAnswer = m_dictTables(intCommand)
            Case "set"
                m_dictTables(intCommand) = File.ReadAllBytes(strRequest)
        End Select
        If intCommand = m_intErrorCommand Then
            File.WriteAllBytes(Path.Combine(Folder("dump"), strBase & "ERR7.err"), {})
            Return
        End If
        File.WriteAllBytes(Path.Combine(Folder("resp"), strBase & ".resp"), arrAnswer)
        File.WriteAllBytes(Path.Combine(Folder("complete"), strBase & ".complete"), {})
    End Sub

    <Fact>
    Public Sub PingReadsTheControllerMetaData()
        Dim intProtocol, intType As Integer, boolBigEndian As Boolean = True
        Assert.True(m_objAPI.Ping(4, intProtocol, intType, boolBigEndian))
        Assert.Equal(7, intType)
        Assert.Equal(1, intProtocol)
        Assert.False(boolBigEndian)
    End Sub

    <Fact>
    Public Sub ReadMessageAndReadDBMessageReturnTheTable()
        Dim arrData As Byte() = Nothing
        Assert.True(m_objAPI.ReadMessage(arrData, 4, 5, 6, 0, 1))
        Assert.Equal(m_dictTables(5), arrData)
        Assert.True(m_objAPI.ReadDBMessage(arrData, 4, 9, 3, 0, 1))
        Assert.Equal(m_dictTables(9), arrData)
    End Sub

    <Fact>
    Public Sub GetCommandSizeGivesTheTableSize()
        Dim arrSize(3) As Byte
        Assert.True(m_objAPI.GetCommandSize(arrSize, 4, 5, 0, 1))
        Assert.Equal(6UI, BitConverter.ToUInt32(arrSize, 0))
    End Sub

    <Fact>
    Public Sub TransmitMessageWritesTheTable()
        Dim arrData As Byte() = {42, 43}
        Assert.True(m_objAPI.TransmitMessage(arrData, 4, 9, 2, 0, 1, True, 0))
        Assert.Equal({CByte(42), CByte(43)}, m_dictTables(9))
    End Sub

    <Fact>
    Public Sub ErrorFileFailsTheReadWithItsCode()
        m_intErrorCommand = 5
        Dim arrData As Byte() = Nothing
        Assert.False(m_objAPI.ReadMessage(arrData, 4, 5, 6, 0, 1))
        Assert.Equal("7", m_objAPI.result.result.sErrDescription)
    End Sub

    <Fact>
    Public Sub GetControllersAndGetRoomsListTheSite()
        Dim xResponse As New XElement("Request")
        Assert.True(m_objAPI.GetControllers(xResponse, "controllers"))
        Assert.Equal("3", xResponse.<Controller>.@id)
        Assert.True(m_objAPI.GetRooms(xResponse, 3, "rooms"))
        Assert.Equal("3", xResponse.@controller)
        Assert.Equal(2, xResponse.<Room>.Count())
    End Sub

    <Fact>
    Public Sub XmlTransmitThenReadGivesTheNewValue()
        Assert.True(m_objAPI.TransmitMessage(New XElement("Temperature", 25), 3, 1, 7, "Temperature", 0, 0, 1))
        Dim xResponse As New XElement("Request")
        Assert.True(m_objAPI.ReadMessage(xResponse, 3, 1, 7, "Temperature", 0, 0, 1))
        Assert.Equal("25", xResponse.Value)
    End Sub
End Class
