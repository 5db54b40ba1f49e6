' Protocol converter stand-in (stubs/ProtocolConverter): one converter. It watches the request
' folder and answers each request of RNMultiCommPortAdapter (MultiPortAPI) through Communication's CommunicationManager and clsRNP:
' - binary requests, named RNBL$<guid>$<type>$<controller>$<command<<24 | version<<16>$<offset>$<size>.req,
'   get <name>.resp then <name>.complete; a failed one gets <name>ERR<protocol error code>.err in dump.
'   mdt/device_type ping the controller; attribute gives the size its commands list (command 250)
'   holds for the command; get, dbi and set read, read records and write the table.
' - XML requests (GET, SET, COMMAND_ACTION) get a <name>.resp document, a failed one <name>.err in
'   dump. A table's bytes are written in XML as decimal numbers separated by spaces; command 1 of
'   COMMAND_ACTION lists the controllers that answer, another command the rooms of one controller
'   (a controller of the controller stand-in has one room).

Public Class cConverter

    Private Const COMMANDS_LIST As UShort = 250
    Private Const COMMANDS_LIST_RECORD As Integer = 5
    Private Const GET_CONTROLLERS As Integer = 1
    Private Const DS_CONNECTED As Byte = 3

    Private ReadOnly m_strFolder As String
    Private ReadOnly m_intPort As Integer
    Private ReadOnly m_arrControllers() As Integer
    Private m_objManager As CommunicationManager
    Private m_objRNP As clsRNP
    Private m_enumLastError As ProtocolError
    Private m_boolStop As Boolean

    Public Sub New(ByVal Folder As String, ByVal ControllerPort As Integer, ByVal Controllers() As Integer)
        m_strFolder = Folder
        m_intPort = ControllerPort
        m_arrControllers = Controllers
    End Sub

    Public Function SubFolder(ByVal Name As String) As String
        Return Path.Combine(m_strFolder, Name)
    End Function

    ''' <summary>
    ''' Makes the req, resp, complete, dump and logs folders, connects to the controllers and starts answering.
    ''' </summary>
    Public Sub Start()
        For Each strName As String In {"req", "resp", "complete", "dump", "logs"}
            Directory.CreateDirectory(SubFolder(strName))
        Next
        Dim enumError As CommunicationErrorCodes
        m_objManager = New CommunicationManager(Protocols.CyroTixProtocol, TransportersType.Internet, 500,
                                                Sub(b)
                                                End Sub, Sub(b)
                                                         End Sub, Sub(b)
                                                                  End Sub, New DalnoMex.clsEventsManager, SubFolder("logs") & Path.DirectorySeparatorChar, enumError,
                                                _ServerURL:="127.0.0.1", _ServerAccessPortNumber:=m_intPort)
        If enumError <> CommunicationErrorCodes.CE_None Then Throw New IOException("No controllers at 127.0.0.1:" & m_intPort & " (" & enumError.ToString & ")")
        m_objRNP = DirectCast(m_objManager.MessageAssembly.ProtocolObj, clsRNP)
        AddHandler m_objRNP.RNPError, Sub(objError) m_enumLastError = CType(objError, ProtocolError)
        Dim objThread As New Thread(AddressOf Run) With {.IsBackground = True}
        objThread.Start()
    End Sub

    Public Sub [Stop]()
        m_boolStop = True
    End Sub

    Private Sub Run()
        Do Until m_boolStop
            For Each strRequest As String In Directory.GetFiles(SubFolder("req"), "*.req")
                Try
                    If Answer(strRequest) Then File.Delete(strRequest)
                Catch ex As IOException
                Catch ex As Xml.XmlException ' still being written
                End Try
            Next
            Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>
    ''' Answers one request file; False while it is still being written.
    ''' </summary>
    Private Function Answer(ByVal Request As String) As Boolean
        Dim strBase As String = Path.GetFileNameWithoutExtension(Request)
        Dim arrParts() As String = strBase.Split("$"c)
        m_enumLastError = ProtocolError.NackUnknown
        If {"GET", "SET", "COMMAND_ACTION"}.Contains(arrParts(2)) Then
            Dim xAnswer As XElement = AnswerXml(XElement.Load(Request))
            If xAnswer Is Nothing Then
                File.WriteAllText(Path.Combine(SubFolder("dump"), strBase & ".err"), m_enumLastError.ToString)
            Else
                xAnswer.Save(Path.Combine(SubFolder("resp"), strBase & ".tmp"))
                File.Move(Path.Combine(SubFolder("resp"), strBase & ".tmp"), Path.Combine(SubFolder("resp"), strBase & ".resp"))
            End If
            Return True
        End If

        Dim intController As Integer = CInt(arrParts(3))
        Dim ulngCommandData As ULong = CULng(arrParts(4))
        Dim intCommand As UShort = CUShort(ulngCommandData >> 24)
        Dim byteVersion As Byte = CByte((ulngCommandData >> 16) And &HFFUL)
        Dim intOffset As Integer = CInt(arrParts(5))
        Dim intSize As Integer = CInt(arrParts(6))
        Dim data() As Byte = New Byte(Math.Max(intSize, 0) - 1) {}
        Dim boolDone As Boolean
        Select Case arrParts(2)
            Case "mdt", "device_type" ' type, subtype (the protocol version), controller, status, serial number
                Dim intProtocol, intType As Integer, boolBigEndian As Boolean
                boolDone = m_objManager.Ping(intController, intProtocol, intType, boolBigEndian)
                data = BitConverter.GetBytes(CUShort(intType)).Concat(BitConverter.GetBytes(CUShort(intProtocol))).
                       Concat(BitConverter.GetBytes(CUShort(intController))).Concat({DS_CONNECTED}).Concat(BitConverter.GetBytes(0UI)).ToArray
            Case "attribute" ' size, time, CRC, custom size, custom data
                Dim intTableSize As Integer = CommandSize(intController, intCommand)
                boolDone = intTableSize > 0
                data = BitConverter.GetBytes(CUInt(Math.Max(intTableSize, 0))).Concat(New Byte(9) {}).ToArray
            Case "get"
                boolDone = m_objRNP.ReadMessage(data, intController, intCommand, intSize, intOffset, byteVersion)
            Case "dbi"
                boolDone = m_objRNP.ReadDBMessage(data, intController, intCommand, CULng(intSize), CULng(intOffset), byteVersion)
            Case "set"
                data = File.ReadAllBytes(Request)
                If data.Length < intSize Then Return False
                boolDone = m_objRNP.TransmitMessage(data, intController, intCommand, intSize, intOffset, byteVersion, True)
                data = {}
            Case Else
                m_enumLastError = ProtocolError.NackIllegalReq
        End Select
        If Not boolDone Then
            File.WriteAllBytes(Path.Combine(SubFolder("dump"), strBase & "ERR" & CInt(m_enumLastError) & ".err"), {})
            Return True
        End If
        File.WriteAllBytes(Path.Combine(SubFolder("resp"), strBase & ".resp"), data)
        File.WriteAllBytes(Path.Combine(SubFolder("complete"), strBase & ".complete"), {})
        Return True
    End Function

    ''' <summary>
    ''' The answer document of an XML request (GWCommAPI's Request element), Nothing when it fails.
    ''' </summary>
    Private Function AnswerXml(ByVal Request As XElement) As XElement
        Dim intController As Integer = CInt(Request.@controller)
        Dim intCommand As UShort = CUShort(Request.@command)
        Dim intOffset As Integer = CInt(Request.@offset)
        Dim byteVersion As Byte = CByte(Request.@version)
        Select Case CStr(Request.@type)
            Case "COMMAND_ACTION"
                If intCommand = GET_CONTROLLERS Then
                    Return New XElement("Controllers", From intID In m_arrControllers Where Ping(intID)
                                                       Select <Controller id=<%= intID %>/>)
                End If
                If Not Ping(intController) Then Return Nothing
                Return <Rooms controller=<%= intController %>><Room id="1"/></Rooms>
            Case "GET"
                Dim data(CInt(Request.@size) - 1) As Byte
                If Not m_objRNP.ReadMessage(data, intController, intCommand, data.Length, intOffset, byteVersion) Then Return Nothing
                Return New XElement(CStr(Request.@name), String.Join(" ", data))
            Case Else ' SET
                Dim data() As Byte = Request.Elements().Single().Value.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(s) CByte(s)).ToArray
                If Not m_objRNP.TransmitMessage(data, intController, intCommand, data.Length, intOffset, byteVersion, True) Then Return Nothing
                Return New XElement("Ack")
        End Select
    End Function

    Private Function Ping(ByVal Controller As Integer) As Boolean
        Dim intProtocol, intType As Integer, boolBigEndian As Boolean
        Return m_objManager.Ping(Controller, intProtocol, intType, boolBigEndian)
    End Function

    ''' <summary>
    ''' The size of a command in the controller's commands list (command 250: a count of 2 bytes, then
    ''' per command its number (2 bytes), table version (1 byte) and size (2 bytes), low byte first);
    ''' 0 when the list does not name it.
    ''' </summary>
    Private Function CommandSize(ByVal Controller As Integer, ByVal Command As UShort) As Integer
        Dim arrCount(1) As Byte
        If Not m_objRNP.ReadMessage(arrCount, Controller, COMMANDS_LIST, 2, 0, 0) Then Return 0
        Dim arrList(BitConverter.ToUInt16(arrCount, 0) * COMMANDS_LIST_RECORD - 1) As Byte
        If arrList.Length > 0 AndAlso Not m_objRNP.ReadMessage(arrList, Controller, COMMANDS_LIST, arrList.Length, 2, 0) Then Return 0
        For i As Integer = 0 To arrList.Length - 1 Step COMMANDS_LIST_RECORD
            If BitConverter.ToUInt16(arrList, i) = Command Then Return BitConverter.ToUInt16(arrList, i + 3)
        Next
        m_enumLastError = ProtocolError.NackID
        Return 0
    End Function

End Class
