''' <summary>
''' Daily history of one measure: each record is the minimum, average and maximum of a day, and
''' the grid shows one row per day from the first day to display.
''' </summary>
Public Class cMinMaxAvgHistoryTable
    Inherits Ralsator.cHisTable

    Public Structure MinMaxAvg_Struct
        Dim Min As Single
        Dim Avg As Single
        Dim Max As Single
    End Structure

    Private Const RECORD_SIZE As Integer = 12
    Protected m_strColumnsKey As String

    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = True
        select_last_row = True
        struct_size = RECORD_SIZE
        m_intRecordSize = RECORD_SIZE
        m_strListDBTableColumnsNames.AddRange({"Min", "Avg", "Max"})
    End Sub

    Public ReadOnly Property DayRecord(ByVal index As Integer) As MinMaxAvg_Struct
        Get
            Return _historyData.Item(index)
        End Get
    End Property

    ''' <summary>
    ''' The history read process fills the table of days (GrowthDay, RecordIndex, Min, Avg, Max).
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        CreateHistoryDBTable()
    End Sub

    ''' <summary>
    ''' The history read process asks for the records past the last one read, block by block, as a
    ''' window of the controller's table of days; the last block ends it.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal Secondery As Byte, ByVal offset As UInt16) As Boolean
        If AllRecordsReceived() Then
            m_boolReadingInProcess = False
            Return True
        End If
        _Offset = CInt(m_intCurrentPCIndex)
        _BytesToRead = m_intNofRecordsInBlockSizeInBytes
        If MyBase.ReadData(Primery, Secondery, offset) Then Return True
        ' A block that fails ends the read, as in the other history tables, so the saving task stops.
        Utilities.WriteErrorToFile("cMinMaxAvgHistoryTable", "ReadData", CByte(m_intControllerID), m_intTableCommandID, "FAILED TO READ NEXT BLOCK FROM CONTROLLER", 0, False, "")
        m_boolReadingInProcess = False
        Return False
    End Function

    ''' <summary>
    ''' The records of a block follow the last one read; each is queued with its index for the table.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        For intRecord As Integer = 1 To m_intNofRecordsInBlock
            Dim objRecord As New MinMaxAvg_Struct
            ElementConverterA(conv_buf, objRecord.Min, data_direction, index)
            ElementConverterA(conv_buf, objRecord.Avg, data_direction, index)
            ElementConverterA(conv_buf, objRecord.Max, data_direction, index)
            _historyData.Add(objRecord)
            m_intCurrentPCIndex += 1
            m_objRecordsQueue.Enqueue(New KeyValuePair(Of Long, MinMaxAvg_Struct)(m_intCurrentPCIndex, objRecord))
        Next
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        Dim objRecord As KeyValuePair(Of Long, MinMaxAvg_Struct) = m_objRecordsQueue.Dequeue()
        m_dtObjTableDB.Rows.Add(_firstDayToDisplay + objRecord.Key - 1, objRecord.Key, objRecord.Value.Min, objRecord.Value.Avg, objRecord.Value.Max)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        For i As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(i).HeaderText = Language(m_strColumnsKey & i)
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.Columns(0).Frozen = True
        Return True
    End Function

End Class
