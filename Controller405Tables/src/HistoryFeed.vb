' Decodes blocks of feed history records from a byte buffer and turns each record into a row of a
' history data table. The constructor sets the record size and the table's column names, then
' creates the table. CopyData reads every record in the block from conv_buf into the record
' structure and queues it. AddReceivedRecordToDB takes one queued record per call and adds it as a
' row, so it relies on CopyData having queued records first.
Imports DalnoMex

Public Class HistoryFeed
    Inherits SolnoLio.PlatinumHistoryFeed

    ''' <summary>
    ''' CopyData reads the fields in the same order they are declared here, so changing the field
    ''' order or types changes how buffer bytes map to fields.
    ''' </summary>
    Private Structure FeedHistoryRecordData
        Public GrowthDay As Short
        Public RecordIndex As UShort
        Public ChangeTotal As Short
        Public ChangeFeeder_1 As Short
        Public ChangeFeeder_2 As Short
        Public ChangeFeeder_3 As Short
        Public ChangeFeeder_4 As Short
        Public FeederTotal As UInt32
        Public Feeder_1 As UInt32
        Public Feeder_2 As UInt32
        Public Feeder_3 As UInt32
        Public Feeder_4 As UInt32
    End Structure

    Public Sub New()
        MyBase.New()

        m_objHistoryRecord = New FeedHistoryRecordData()
        ' The record size is measured from a fresh instance of the structure, so any field added
        ' or removed changes it.
        struct_size = Utilities.sizeof(m_objHistoryRecord)

        ' AddReceivedRecordToDB fills columns by name, so the order in this list does not have to
        ' match the structure's field order.
        m_strListDBTableColumnsNames.Clear()
        m_strListDBTableColumnsNames.AddRange(New String() _
                                             {
        "GrowthDay",
        "RecordIndex",
        "FeederTotal",
        "ChangeTotal",
        "Feeder_1",
        "ChangeFeeder_1",
        "Feeder_2",
        "ChangeFeeder_2",
        "Feeder_3",
        "ChangeFeeder_3",
        "Feeder_4",
        "ChangeFeeder_4"
                                              }
                                             )

        ' Runs only after the column list has been replaced.
        CreateHistoryDBTable()
        ' The record size is assigned after the table has been created.
        m_intRecordSize = struct_size
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' The offset is never reset inside the loop, so each record is read starting where the
        ' previous one ended.
        Dim offset As Integer = 0

        For i As Integer = 0 To m_intNofRecordsInBlock - 1
            ' Starts each record from zeroed fields.
            m_objHistoryRecord = New FeedHistoryRecordData

            ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, offset)
            ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, offset)
            ElementConverterA(conv_buf, m_objHistoryRecord.ChangeTotal, data_direction, offset)
            ElementConverterA(conv_buf, m_objHistoryRecord.ChangeFeeder_1, data_direction, offset)
            ElementConverterA(conv_buf, m_objHistoryRecord.ChangeFeeder_2, data_direction, offset)
            ElementConverterA(conv_buf, m_objHistoryRecord.ChangeFeeder_3, data_direction, offset)
            ElementConverterA(conv_buf, m_objHistoryRecord.ChangeFeeder_4, data_direction, offset)

            ElementConverterA(conv_buf, m_objHistoryRecord.FeederTotal, data_direction, offset)
            ElementConverterA(conv_buf, m_objHistoryRecord.Feeder_1, data_direction, offset)
            ElementConverterA(conv_buf, m_objHistoryRecord.Feeder_2, data_direction, offset)
            ElementConverterA(conv_buf, m_objHistoryRecord.Feeder_3, data_direction, offset)
            ElementConverterA(conv_buf, m_objHistoryRecord.Feeder_4, data_direction, offset)

            ' After the loop this holds the index of the last record in the block.
            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex

            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
        Next
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        Try
            m_objQueueRecord = m_objRecordsQueue.Dequeue()
            m_objTableRecordToAdd = m_dtObjTableDB.NewRow
            m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
            m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex

            m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

            ' A change value of -1 is shown as the localized "PP_na" text instead of a number; IIf
            ' evaluates both branches, so Language runs even when the value is valid.
            m_objTableRecordToAdd("ChangeTotal") = IIf(m_objQueueRecord.ChangeTotal = -1, Language("PP_na"), m_objQueueRecord.ChangeTotal)

            m_objTableRecordToAdd("ChangeFeeder_1") = IIf(m_objQueueRecord.ChangeFeeder_1 = -1, Language("PP_na"), m_objQueueRecord.ChangeFeeder_1)
            m_objTableRecordToAdd("ChangeFeeder_2") = IIf(m_objQueueRecord.ChangeFeeder_2 = -1, Language("PP_na"), m_objQueueRecord.ChangeFeeder_2)
            m_objTableRecordToAdd("ChangeFeeder_3") = IIf(m_objQueueRecord.ChangeFeeder_3 = -1, Language("PP_na"), m_objQueueRecord.ChangeFeeder_3)
            m_objTableRecordToAdd("ChangeFeeder_4") = IIf(m_objQueueRecord.ChangeFeeder_4 = -1, Language("PP_na"), m_objQueueRecord.ChangeFeeder_4)

            ' The raw value is divided by 10 before WeightToViewNoFormat; for example, 12345
            ' becomes 1234.5. The result is rounded to 0 digits, and Fix drops any fraction that
            ' remains.
            m_objTableRecordToAdd("FeederTotal") = Fix(RoundNumber(WeightToViewNoFormat(m_objQueueRecord.FeederTotal / 10), 0))
            m_objTableRecordToAdd("Feeder_1") = Fix(RoundNumber(WeightToViewNoFormat(m_objQueueRecord.Feeder_1 / 10), 0))
            m_objTableRecordToAdd("Feeder_2") = Fix(RoundNumber(WeightToViewNoFormat(m_objQueueRecord.Feeder_2 / 10), 0))
            m_objTableRecordToAdd("Feeder_3") = Fix(RoundNumber(WeightToViewNoFormat(m_objQueueRecord.Feeder_3 / 10), 0))
            m_objTableRecordToAdd("Feeder_4") = Fix(RoundNumber(WeightToViewNoFormat(m_objQueueRecord.Feeder_4 / 10), 0))

            m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        Catch ex As Exception
            ' If any step fails, including the dequeue, the error is logged with the controller
            ' and table command IDs, and no row is added.
            WriteErrorToFile("HistoryFeed", "AddReceivedRecordToDB", m_intControllerID, m_intTableCommandID, ex.ToString(), 0, False, "")
        End Try
    End Sub
End Class
