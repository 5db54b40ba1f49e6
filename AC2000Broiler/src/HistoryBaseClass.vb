' Shared base for history tables that fetch records from the controller's circular history buffer
' one block at a time. InitializeTable sizes that buffer from the record size and the table
' version. CalculatedRecords works out how many records remain and where the next block sits.
' ReadData then requests that block at m_intOffset into conv_buf. PC and controller indexes are
' byte positions, so record counts and block sizes come from dividing by m_intRecordSize.
Imports DalnoMex
Imports SolnoLio
Imports ZalviNo

Partial Public MustInherit Class HistoryBaseClass
    Inherits cHistoryTable

    Protected m_intOffset As Integer = 0
    ''' <summary>
    ''' One-shot flags: the total record count and the block size are each worked out only on the
    ''' first pass, and nothing here sets the flags back.
    ''' </summary>
    Private m_boolCalculateOffset As Boolean = True
    Private m_boolCalculteTotalReords As Boolean = True

    ''' <summary>
    ''' Stays 0 until InitializeTable sets it, and while it is 0 CalculateOffsetAndByteToRead does
    ''' nothing.
    ''' </summary>
    Protected m_intControllersHistoryBufferSizeInBytes As Integer

    Protected MustOverride Sub SetLanguageColumnsNames()

    Public Overrides Property PCTableIndex() As Long
        Get
            Return Me.m_intCurrentPCIndex
        End Get
        Set(value As Long)
            ' Stores one record before the given position, and the getter returns that stored
            ' value: setting 1000 with 20-byte records reads back as 980.
            m_intCurrentPCIndex = value - Me.m_intRecordSize
        End Set
    End Property

    Protected Overrides Sub CalculatedRecords()
        Me.CalculateOffsetAndByteToRead()
    End Sub

    ''' <summary>
    ''' PC and controller indexes are byte positions in the controller's circular buffer; only the
    ''' last buffer's worth still stands there. Sets the records left (once), the block and its offset.
    ''' </summary>
    Protected Overridable Sub CalculateOffsetAndByteToRead()
        If m_intRecordSize <= 0 Or m_intControllersHistoryBufferSizeInBytes <= 0 Then Exit Sub
        If m_boolCalculteTotalReords Then
            m_boolCalculteTotalReords = False
            ' Example: buffer 3000, controller 10000, PC 5000; the gap of 5000 is larger than the
            ' buffer, so PC moves to 7000, giving 3000 \ 10 = 300 records of 10 bytes.
            If m_intCurrentControllerIndex - m_intCurrentPCIndex > m_intControllersHistoryBufferSizeInBytes Then
                m_intCurrentPCIndex = m_intCurrentControllerIndex - m_intControllersHistoryBufferSizeInBytes
            End If
            m_intTotalNofRecordsToComplete = CInt(Math.Max(0, (m_intCurrentControllerIndex - m_intCurrentPCIndex) \ m_intRecordSize))
            m_intTotalNofRecords = m_intTotalNofRecordsToComplete
        End If
        If m_intTotalNofRecordsToComplete <= 0 Then Exit Sub
        If m_boolCalculateOffset Then
            m_boolCalculateOffset = False
            ' The helper's result is divided by the record size, so it is taken as a byte count;
            ' integer division drops any partial record.
            m_intBlockRecords = CInt(CommunicationMessageAssembly.GetNumberOfRecoredsInBlock(m_intRecordSize, 0, m_intTotalNofRecordsToComplete)) \ m_intRecordSize
        End If
        m_intOffset = CInt(m_intCurrentPCIndex Mod m_intControllersHistoryBufferSizeInBytes)
        ' A block stops at the buffer's end; the next one starts again at offset 0.
        m_intNofRecordsInBlock = Math.Min(Math.Max(m_intBlockRecords, 1), m_intTotalNofRecordsToComplete)
        ' Continuing the example, 7000 Mod 3000 gives offset 1000, so only (3000 - 1000) \ 10 =
        ' 200 records fit before the end; at offset 2980 just 2 would. The Max(...,1) above keeps
        ' at least one record.
        m_intNofRecordsInBlock = Math.Min(m_intNofRecordsInBlock, (m_intControllersHistoryBufferSizeInBytes - m_intOffset) \ m_intRecordSize)
        m_intNofRecordsInBlockSizeInBytes = m_intNofRecordsInBlock * m_intRecordSize
    End Sub
    Private m_intBlockRecords As Integer

    Protected Overrides Sub AddReceivedRecordToDB()

    End Sub

    Protected Overrides Sub SetLanguageColumns()

    End Sub

  
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        SetLanguageColumnsNames()


        ' NewHistoryAlarm keeps whatever size it sets itself; here it stays 0. The size uses
        ' m_intRecordSize as it stands after the base call, so version 2 with 20-byte records
        ' gives 359 * 20 = 7180 bytes.
        If Not TypeOf Me Is NewHistoryAlarm Then

        Select Case MyBase.Table_Version
            Case 1
                m_intControllersHistoryBufferSizeInBytes = 500 * m_intRecordSize
            Case 2
                m_intControllersHistoryBufferSizeInBytes = 359 * m_intRecordSize
            Case Else
                m_intControllersHistoryBufferSizeInBytes = 299 * m_intRecordSize
            End Select

        End If

    End Sub

    Public Overrides Function ReadData(ByRef buffer() As Byte, Primary As Byte, TableCommand As Byte, TableSize As UShort, Offset As UShort, TableVersion As TableVersion) As Boolean

    End Function

    ''' <summary>
    ''' Reads the next block of records at m_intOffset, the place in the controller's buffer that
    ''' CalculateOffsetAndByteToRead (and the tables overriding it) set.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        If AllRecordsReceived() Then
            m_boolReadingInProcess = False
            Return True
        End If
        m_intControllerID = Primary
        ' ReDim takes an upper bound, so the buffer has one byte more than the block.
        ReDim conv_buf(m_intNofRecordsInBlockSizeInBytes)
        ' The offset argument is not used. The last argument is the whole transfer in bytes:
        ' record size times the total records found.
        If Not CommunicationMessageAssembly.ReadHistoryMessage(conv_buf, Primary, m_intTableCommandID, m_intNofRecordsInBlockSizeInBytes, m_intOffset, Table_Version, m_intRecordSize, m_intRecordSize * m_intTotalNofRecords) Then
            Utilities.WriteErrorToFile(Me.GetType.Name, "ReadData", Primary, m_intTableCommandID, "FAILED TO READ NEXT BLOCK FROM CONTROLLER")
            m_boolReadingInProcess = False
            Return False
        End If
        Return True
    End Function

    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal bytes_to_read As UShort, ByVal offset As UShort) As Boolean

        Return MyBase.ReadData(Primary, bytes_to_read, offset)

    End Function

End Class
