' Controller stand-in (stubs/Controller): one controller it plays - its type, versions and
' endianness, a byte memory per table command and the stored history records per command.
Public Class cPlayedController

    Public ControllerID As Byte
    Public ControllerType As Integer
    Public ProtocolVersion As Byte
    Public MemoryVersion As Byte
    Public BigEndian As Boolean
    Private m_dicTables As New Dictionary(Of Integer, Byte())
    Private m_dicHistory As New Dictionary(Of Integer, Byte())
    Private m_dicRecordSize As New Dictionary(Of Integer, Integer)

    ''' <summary>
    ''' The memory of a table command; with a version (not -1), the memory requests of that table
    ''' version read and write, the others keeping the command's own.
    ''' </summary>
    Public Sub LoadTable(ByVal Command As Integer, ByVal Data() As Byte, Optional ByVal Version As Integer = -1)
        SyncLock Me
            m_dicTables(Command Or ((Version + 1) << 16)) = Data
        End SyncLock
    End Sub

    Private Function MemoryKey(ByVal Command As Integer, ByVal Version As Byte) As Integer
        Dim intKey As Integer = Command Or ((Version + 1) << 16)
        Return If(m_dicTables.ContainsKey(intKey), intKey, Command)
    End Function

    Public Sub LoadBytes(ByVal Command As Integer, ByVal Offset As Integer, ByVal Data() As Byte)
        SyncLock Me
            Array.Copy(Data, 0, Table(Command, Offset + Data.Length), Offset, Data.Length)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Adds an entry (command, table version, size) to the commands list (command 250) and counts it.
    ''' </summary>
    Public Sub AddCommand(ByVal Command As Integer, ByVal Version As Byte, ByVal Size As Integer)
        SyncLock Me
            Dim byteArrayList() As Byte = Table(250, 2)
            Dim intCount As Integer = If(BigEndian, byteArrayList(0) * 256 + byteArrayList(1), byteArrayList(1) * 256 + byteArrayList(0))
            Dim byteArrayEntry() As Byte = {CByte(intCount + 1 And 255), CByte((intCount + 1) >> 8), CByte(Command And 255), CByte(Command >> 8), Version, CByte(Size And 255), CByte(Size >> 8)}
            If BigEndian Then
                Array.Reverse(byteArrayEntry, 0, 2) : Array.Reverse(byteArrayEntry, 2, 2) : Array.Reverse(byteArrayEntry, 5, 2)
            End If
            Array.Copy(byteArrayEntry, 0, Table(250, 2), 0, 2)
            Array.Copy(byteArrayEntry, 2, Table(250, 7 + intCount * 5), 2 + intCount * 5, 5)
        End SyncLock
    End Sub

    Public Sub LoadHistory(ByVal Command As Integer, ByVal RecordSize As Integer, ByVal Records() As Byte)
        m_dicRecordSize(Command) = RecordSize
        m_dicHistory(Command) = Records
    End Sub

    ''' <summary>
    ''' Answers one request frame (header, payload and CRC) addressed to this controller.
    ''' </summary>
    Public Function Answer(ByVal Frame() As Byte, ByVal PayloadSize As Integer) As Byte()
        Dim byteVersion As Byte = Frame(RNPFrame.RequestHeader.MessageVersion)
        Dim intCommand As Integer = RNPFrame.RequestCommand(Frame)
        Dim intOffset As Long = RNPFrame.RequestOffset(Frame)
        Dim intSize As Integer = RNPFrame.RequestSize(Frame)
        Dim data() As Byte = Nothing
        Dim enumAnswer As ProtocolError = ProtocolError.NackNoError

        SyncLock Me
            If Not CRC16.CheckCRC16(Frame, 0, RNPFrame.REQUEST_HEADER_SIZE + PayloadSize) Then
                enumAnswer = ProtocolError.NackChecksum
            Else
                Select Case CType(Frame(RNPFrame.RequestHeader.Operation), RNPFrame.Operations)
                    Case RNPFrame.Operations.Read
                        If intCommand = RNPFrame.FixCommands.Ping Then
                            data = New Byte() {ProtocolVersion}
                        ElseIf intCommand = RNPFrame.FixCommands.Version Then
                            data = New Byte() {MemoryVersion}
                        Else
                            data = New Byte(intSize - 1) {}
                            Array.Copy(Table(MemoryKey(intCommand, byteVersion), intOffset + intSize), intOffset, data, 0, intSize)
                        End If
                    Case RNPFrame.Operations.Write
                        If intCommand <= RNPFrame.FixCommands.Version Then
                            enumAnswer = ProtocolError.NackReadOnly
                        Else
                            Array.Copy(Frame, RNPFrame.REQUEST_HEADER_SIZE, Table(MemoryKey(intCommand, byteVersion), intOffset + intSize), intOffset, intSize)
                            Console.WriteLine("write {0} {1} {2} {3}", ControllerID, intCommand, intOffset, BitConverter.ToString(Frame, RNPFrame.REQUEST_HEADER_SIZE, intSize).Replace("-", ""))
                        End If
                    Case RNPFrame.Operations.ReadDB
                        If Not m_dicHistory.ContainsKey(intCommand) Then
                            enumAnswer = ProtocolError.NackBlock
                        Else
                            ' The request offset is the last record index the program holds; records count from 1.
                            Dim intStart As Long = intOffset * m_dicRecordSize(intCommand)
                            If intStart + intSize > m_dicHistory(intCommand).Length Then
                                enumAnswer = ProtocolError.NackRange
                            Else
                                data = New Byte(intSize - 1) {}
                                Array.Copy(m_dicHistory(intCommand), intStart, data, 0, intSize)
                            End If
                        End If
                    Case Else
                        enumAnswer = ProtocolError.NackIllegalReq
                End Select
            End If
        End SyncLock

        Return RNPFrame.BuildReply(ControllerID, RNPFrame.UnitType(ControllerType, BigEndian), byteVersion, CUShort(intCommand), enumAnswer, data)
    End Function

    ''' <summary>
    ''' The memory of a table command, grown with zeros to at least Length bytes.
    ''' </summary>
    Private Function Table(ByVal Command As Integer, ByVal Length As Long) As Byte()
        Dim byteArrayMemory() As Byte = Nothing
        If Not m_dicTables.TryGetValue(Command, byteArrayMemory) Then byteArrayMemory = New Byte() {}
        If byteArrayMemory.Length < Length Then
            ReDim Preserve byteArrayMemory(CInt(Length) - 1)
        End If
        m_dicTables(Command) = byteArrayMemory
        Return byteArrayMemory
    End Function

End Class
