' Reads a controller's history records in blocks and tracks how far the PC copy has caught up with
' the controller. The controller stores history in a fixed-size byte buffer that wraps around.
' Setting CurrentControllerTableIndex works out whether the buffer has wrapped and how many
' records are missing. CalculatedRecords then sets the block size and read offset, ReadData
' fetches the block, and AdvancedOffsetsAndGrowthDay moves the byte positions on by one record
' each time it runs. Derived classes must supply SetLanguageColumnsNames, which InitializeTable
' calls.
Imports SolnoLio
Imports DalnoMex
Public MustInherit Class HistoryBaseClass
    Inherits cHistoryTable
    Protected m_intOffset As Integer = 0
    Private m_boolCalculateOffset As Boolean = True
    Private m_boolCalculteTotalReords As Boolean = True
    ''' <summary>
    ''' Size of the controller's history buffer in bytes. With 22-byte records it holds 89 records.
    ''' </summary>
    Protected m_intControllersHistoryBufferSizeInBytes As Integer = 1958
    
    ''' <summary>
    ''' Byte position of the next record. It starts at the PC index and grows by one record size per
    ''' record.
    ''' </summary>
    Protected m_intCalcIndexA As Long
    Protected m_intControllerBufferIndex As Long
    Protected m_intRecordIndex As Long
    Protected MustOverride Sub SetLanguageColumnsNames()
    Public Overrides Property PCTableIndex() As Long
        Get
            Return m_intCurrentPCIndex
        End Get
        Set(ByVal value As Long)
            ' Stores the record just before the given position, so the next computed read starts
            ' at value itself.
            m_intCurrentPCIndex = value - m_intRecordSize
        End Set
    End Property

    Public Overrides Property CurrentControllerTableIndex() As Long
        Get
            Return m_intCurrentControllerIndex
        End Get
        Set(ByVal value As Long)
            m_intCurrentControllerIndex = value
            ' Runs while the controller index is still a record count. CalcTotalRecordsToRead then
            ' turns it into bytes, so these two calls must stay in this order.
            CalculateControllerIndexAtFirstBufferEntry()
            If m_intTotalNofRecordsToComplete <= 0 Then CalcTotalRecordsToRead()
        End Set
    End Property
    Protected Overridable Sub CalcTotalRecordsToRead()
        ' Converts the index from records to bytes. Every later comparison with the PC index and
        ' buffer size relies on this.
        m_intCurrentControllerIndex *= m_intRecordSize
        ' The gap is capped at one full buffer. For example, with 22-byte records, 200 records
        ' (4400 bytes) against PC 0 gives 89 records, while 100 records (2200 bytes) against PC
        ' 1100 gives 50.
        If m_intCurrentControllerIndex - m_intCurrentPCIndex > m_intControllersHistoryBufferSizeInBytes Then
            m_intTotalNofRecordsToComplete = m_intControllersHistoryBufferSizeInBytes / m_intRecordSize
        Else
            m_intTotalNofRecordsToComplete = (m_intCurrentControllerIndex - m_intCurrentPCIndex) / m_intRecordSize
        End If
        m_intCalcIndexA = m_intCurrentPCIndex
        If m_intTotalNofRecords <= 0 Then m_intTotalNofRecords = m_intTotalNofRecordsToComplete
    End Sub
    Protected Sub AdvancedOffsetsAndGrowthDay()
        'Calculate the indexes 
        m_intCalcIndexA += m_intRecordSize
        m_intTotalNofRecordsToComplete -= 1
        m_intControllerBufferIndex += m_intRecordSize
        m_intRecordIndex += 1

        'If finished, update the m_intCurrentPCIndex
        If m_intTotalNofRecordsToComplete = 0 Then m_intCurrentPCIndex = m_intCurrentControllerIndex
        m_objRecordsQueue.Enqueue(m_objHistoryRecord)
    End Sub
    Protected Overridable Sub CalculateControllerIndexAtFirstBufferEntry()
        ' Fix truncates the division, so a non-zero result means the buffer has filled at least
        ' once. For example, 100 records × 22 = 2200 bytes, and 2200 / 1958 gives 1.
        Dim intBufferCycles As Integer = Fix((m_intCurrentControllerIndex * m_intRecordSize) / m_intControllersHistoryBufferSizeInBytes)
        If intBufferCycles <> 0 Then
            m_boolControllerBufferSpin = True
            m_intControllerIndexAtFirstBufferEntry = m_intCurrentControllerIndex Mod SM_HIS_SIZE + SM_HIS_SIZE * (intBufferCycles - 1)
            m_intCalcGrowthDayAtControllerBufferFirstEntry = m_intControllerIndexAtFirstBufferEntry
            ' Takes the missing records away from the end of the buffer, clamped at zero. For
            ' example, (100 − 1100/22) × 22 = 1100 bytes, and 1958 − 1100 = 858.
            m_intControllerBufferIndex = m_intControllersHistoryBufferSizeInBytes - (m_intCurrentControllerIndex - m_intCurrentPCIndex / m_intRecordSize) * m_intRecordSize
            If m_intControllerBufferIndex < 0 Then m_intControllerBufferIndex = 0
        End If
    End Sub
    Protected Overrides Sub CalculatedRecords()
        CalculateOffsetAndByteToRead()
    End Sub
    Protected Overridable Sub CalculateOffsetAndByteToRead()
        If m_intTotalNofRecordsToComplete = 0 Then Exit Sub
        If m_intNofRecordsInBlock = 0 Then
            m_intNofRecordsInBlockSizeInBytes = CommunicationMessageAssembly.GetNumberOfRecoredsInBlock(m_intRecordSize, m_intNofRecordsInBlock, m_intTotalNofRecordsToComplete)
        End If
        ' The last block is shrunk so that it never asks for more records than remain.
        If m_intTotalNofRecordsToComplete <= m_intNofRecordsInBlock Then m_intNofRecordsInBlock = m_intTotalNofRecordsToComplete
        m_intNofRecordsInBlockSizeInBytes = m_intNofRecordsInBlock * m_intRecordSize
        'Calculate offset and update the parameters if necessary
        If m_intCurrentControllerIndex >= m_intControllersHistoryBufferSizeInBytes Then
            ' When a whole buffer or more is missing, reading restarts at buffer position 0 from
            ' the first stored entry, and the PC index jumps to the controller index.
            If m_intCurrentControllerIndex - m_intCurrentPCIndex >= m_intControllersHistoryBufferSizeInBytes Then
                m_intOffset = 0
                m_intControllerBufferIndex = 0
                m_intCalcIndexA = m_intControllerIndexAtFirstBufferEntry * m_intRecordSize
                m_intCurrentPCIndex = m_intCurrentControllerIndex
            Else
                ' Reads the tail of the buffer. For example, with 50 records left of 22 bytes,
                ' 1958 − 1100 = 858, and the shift below makes it 866.
                m_intOffset = m_intControllersHistoryBufferSizeInBytes - m_intTotalNofRecordsToComplete * m_intRecordSize
            End If
        Else
            m_intOffset = m_intCalcIndexA Mod m_intControllersHistoryBufferSizeInBytes
        End If


        ' The 8 bytes at the start are counted in one of two ways: a read from 0 is lengthened by
        ' 8, and any other offset is moved past them.
        If m_intOffset = 0 Then
            m_intNofRecordsInBlockSizeInBytes += 8
        Else
            m_intOffset += 8
        End If

    End Sub
    Protected Overrides Sub AddReceivedRecordToDB()

    End Sub
    Protected Overrides Sub SetLanguageColumns()

    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        ' The base initialization runs before the derived class sets its column names.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        
        SetLanguageColumnsNames()
    End Sub
    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal Secondery As Byte, ByVal offset As UShort) As Boolean
        Try
            ' Returns success without reading anything once every record has arrived.
            If AllRecordsReceived() Then
                m_boolReadingInProcess = False
                Return True
            End If

            Utilities.WriteLoggerFile("cHistoryTable", "ReadData - START", m_intControllerID, m_intTableCommandID, "Request for the next " & m_intNofRecordsInBlock & " records (total of bytes: " & m_intNofRecordsInBlockSizeInBytes & ")")
            ' ReDim with an upper bound gives one more element than the byte count.
            ReDim conv_buf(m_intNofRecordsInBlockSizeInBytes)
            If CommunicationMessageAssembly.ReadHistoryMessage(conv_buf, m_intControllerID, m_intTableCommandID, m_intNofRecordsInBlockSizeInBytes, m_intOffset, Me.Table_Version, m_intRecordSize, m_intRecordSize * m_intTotalNofRecords) = False Then
                Utilities.WriteErrorToFile("cHistoryTable", "ReadData", m_intControllerID, m_intTableCommandID, "FAILED TO READ NEXT BLOCK FROM CONTROLLER")
                m_boolReadingInProcess = False
                Return False
            End If
            Utilities.WriteLoggerFile("cHistoryTable", "ReadData - END", m_intControllerID, m_intTableCommandID, "Request for the next " & m_intNofRecordsInBlock & " records (total of bytes: " & m_intNofRecordsInBlockSizeInBytes & ")")
            Return True
        Catch Ex As Exception
            Utilities.WriteErrorToFile("cHistoryTable", "ReadData", m_intControllerID, m_intTableCommandID, Ex.ToString)
            Return False
        End Try
    End Function
End Class
