' Decodes blocks of two-channel history records from the byte buffer conv_buf into
' m_objRecordsQueue, then turns each queued record into a row of the History DataTable and shows
' that table in a read-only grid. CopyData fills the queue, and each AddReceivedRecordToDB call
' takes exactly one record off it, so it must follow a CopyData that left records queued. The
' table keeps a RecordIndex column for tracking, and ConvertDataFromStructureToDataTable drops it
' from the copy given to the grid. Header texts come from language entries keyed by a prefix plus
' the column position.
Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio

Public Class HistoryRSC2Bre : Inherits cHistoryTable
    Public Structure RSC2_HistoryStruct
        Public RecordIndex As UInt16
        Public GrowthDay As Int16
        Public Weight1 As UInt16
        Public Count1 As UInt16
        Public SD1 As Int16
        Public CV1 As Byte
        Public Unif1 As Byte
        Public DailyGain1 As Int16
        Public Weight2 As UInt16
        Public Count2 As UInt16
        Public SD2 As Int16
        Public CV2 As Byte
        Public Unif2 As Byte
        Public DailyGain2 As Int16
    End Structure
    Private Const RECORD As Integer = 64
    Private LastWeightValue1 As Short, LastWeightValue2 As Short

    Public Sub New()

        _ShowColumnsHeader = True
        ' The position of each name here is the index SetLanguageColumns uses for the header text.
        ' For example, "GrowthDay" is position 0, so its header comes from the entry
        ' RSC2_His_Col_Bre0.
        m_strListDBTableColumnsNames.AddRange({"GrowthDay", "AverageWeights1", "Uniformity1", "Gain1",
                                              "SD1", "CV1", "NumOfWeight1", "AverageWeights2", "Uniformity2",
                                              "Gain2", "SD2", "CV2", "NumOfWeight2"})
        m_strTableName = "History"
        CreateHistoryDBTable()
        select_last_row = True
        m_intTableCommandID = 26

    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_objHistoryRecord = New RSC2_HistoryStruct
        ' The record size is measured from a fresh structure, so any field added to or removed
        ' from RSC2_HistoryStruct changes m_intRecordSize.
        struct_size = Utilities.sizeof(m_objHistoryRecord)
        Utilities.DisposeObject(m_objHistoryRecord)
        m_intRecordSize = struct_size
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' bytePos is set once before the loop and never reset, so each record's conversions carry
        ' on from where the previous record's ended.
        Dim bytePos As Int16 = 0

        Try
            For i As Int16 = 0 To (m_intNofRecordsInBlock - 1)
                m_objHistoryRecord = New RSC2_HistoryStruct
                m_objHistoryRecord.DailyGain1 = 0
                m_objHistoryRecord.DailyGain2 = 0

                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, bytePos, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, bytePos, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Weight1, data_direction, bytePos, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Count1, data_direction, bytePos, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.SD1, data_direction, bytePos, IsBigEndian)
                ' The buffer order differs from the structure's declaration order: DailyGain comes
                ' right after SD and before CV and Unif. Reordering these calls changes which
                ' bytes land in which field.
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.DailyGain1, data_direction, bytePos, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.CV1, data_direction, bytePos, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Unif1, data_direction, bytePos, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Weight2, data_direction, bytePos, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Count2, data_direction, bytePos, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.SD2, data_direction, bytePos, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.DailyGain2, data_direction, bytePos, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.CV2, data_direction, bytePos, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Unif2, data_direction, bytePos, IsBigEndian)
                ' After the loop, this holds the RecordIndex of the last record in the block.
                m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
                m_objRecordsQueue.Enqueue(m_objHistoryRecord)
                Utilities.DisposeObject(m_objHistoryRecord)
            Next
        Catch ex As Exception
            Utilities.DisposeObject(m_objHistoryRecord)
            Throw
        End Try
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        ' Headers and centring are set for indexes 0 through Count-3. With 13 names, that covers
        ' columns 0 to 10.
        For itCol As Integer = 0 To m_strListLanguageColumnsNames.Count - 3
            dg_display.TheDataGrid.Columns(itCol).HeaderText = m_strListLanguageColumnsNames.Item(itCol)
            dg_display.ColumnAlignment(itCol) = DataGridViewContentAlignment.MiddleCenter
        Next
        dg_display.TheDataGrid.ReadOnly = True
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 13
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        'Convert object to data table
        Dim RSC2_TempDT As DataTable = m_dtObjTableDB.Copy()
        ' The RecordIndex column stays in m_dtObjTableDB but is removed from the displayed copy.
        ' This leaves the grid with the 13 columns counted in SetRowsAndColsNum.
        RSC2_TempDT.Columns.Remove("RecordIndex")

        dg_table.Copy(RSC2_TempDT.Copy())
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)

        UpdateHelpArray(dg_table)
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()

        m_objQueueRecord = m_objRecordsQueue.Dequeue()
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        Dim str_format As String = "{0:0.000}"

        ' Pound values are shown with two decimals, and every other unit with three.
        If weight_unit = WeightUnits.Lb
            str_format = "{0:0.00}"
        End If

        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        ' The index is read back from the row with Val and recorded in m_intListAddedIndexes.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        ' Raw weights are divided by 1000 before unit conversion. For example, a raw Weight1 of
        ' 2345 is passed on as 2.345. The gain and SD values below are scaled the same way.
        m_objTableRecordToAdd("AverageWeights1") = String.Format(str_format, WeightToViewNoFormat(m_objQueueRecord.Weight1 / 1000))
        m_objTableRecordToAdd("Uniformity1") = m_objQueueRecord.Unif1
        m_objTableRecordToAdd("Gain1") = String.Format(str_format, WeightToViewNoFormat(m_objQueueRecord.DailyGain1 / 1000))
        m_objTableRecordToAdd("SD1") = String.Format(str_format, WeightToViewNoFormat(m_objQueueRecord.SD1 / 1000))
        m_objTableRecordToAdd("CV1") = m_objQueueRecord.CV1
        m_objTableRecordToAdd("NumOfWeight1") = m_objQueueRecord.Count1

        m_objTableRecordToAdd("AverageWeights2") = String.Format(str_format, WeightToViewNoFormat(m_objQueueRecord.Weight2 / 1000))
        m_objTableRecordToAdd("Uniformity2") = m_objQueueRecord.Unif2
        m_objTableRecordToAdd("Gain2") = String.Format(str_format, WeightToViewNoFormat(m_objQueueRecord.DailyGain2 / 1000))
        m_objTableRecordToAdd("SD2") = String.Format(str_format, WeightToViewNoFormat(m_objQueueRecord.SD2 / 1000))
        m_objTableRecordToAdd("CV2") = m_objQueueRecord.CV2
        m_objTableRecordToAdd("NumOfWeight2") = m_objQueueRecord.Count2
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)
    End Sub

    Protected Overrides Sub SetLanguageColumns()

        Dim strColPrefix As String = "RSC2_His_Col_Bre"
        Dim i As Integer

        ' Both collections are cleared first, so the History key is added only once per call.
        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()
        For i = 0 To m_strListDBTableColumnsNames.Count - 1
            m_strListLanguageColumnsNames.Add(Language.Item(strColPrefix & i).ToString)
        Next
        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)
    End Sub

End Class
