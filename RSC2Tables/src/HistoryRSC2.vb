' Turns blocks of history records into rows of a history grid. CopyData reads each record of a
' block field by field from conv_buf into an RSC2_HistoryStruct and queues it.
' AddReceivedRecordToDB later takes one queued record at a time, scales and formats its values,
' and adds it as a DataTable row. For display, the RecordIndex column is dropped, headers come
' from language strings built by SetLanguageColumns, and the grid is made read-only.
' InitializeTable sets the record size from the struct layout.
Imports System.Windows.Forms

Imports DalnoMex
Imports SolnoLio
Public Class HistoryRSC2
    Inherits cHistoryTable

#Region "Constants"
    Private Const RECORD As Integer = 64
#End Region


#Region "Variables"
    Private LastWeightValue As Short
#End Region


#Region "Methods"
    Sub New()
        MyBase.New()
        _ShowColumnsHeader = True
        ' Order matters: SetLanguageColumns builds each language key from a name's position in
        ' this list, and AddReceivedRecordToDB writes to columns by these same names.
        m_strListDBTableColumnsNames.AddRange(New String() {"GrowthDay", "AverageWeights", "Uniformity", "Gain", "SD", "CV", "NumOfWeight"})

        m_strTableName = "History"
        CreateHistoryDBTable()
        select_last_row = True
        m_intTableCommandID = 25
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_objHistoryRecord = New RSC2_HistoryStruct
        ' Record size is the struct's byte size, so adding or resizing a field changes how many
        ' bytes each record takes.
        struct_size = Utilities.sizeof(m_objHistoryRecord)
        Utilities.DisposeObject(m_objHistoryRecord)
        m_intRecordSize = struct_size
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' count is the buffer position passed to every ElementConverter call. It is set to 0 once
        ' before the loop, not per record, so the block's records are read back to back.
        Dim count As Short = 0
        Try
            For j As Short = 0 To m_intNofRecordsInBlock - 1
                m_objHistoryRecord = New RSC2_HistoryStruct
                m_objHistoryRecord.DailyGain = 0
                ' Fields are converted in buffer order, which differs from the struct's
                ' declaration order: DailyGain comes before CV and Unif here. Reordering these
                ' calls would shift every later field.
                Utilities.ElementConverter(Me.conv_buf, m_objHistoryRecord.RecordIndex, data_direction, count, IsBigEndian)
                Utilities.ElementConverter(Me.conv_buf, m_objHistoryRecord.GrowthDay, data_direction, count, IsBigEndian)
                Utilities.ElementConverter(Me.conv_buf, m_objHistoryRecord.Weight, data_direction, count, IsBigEndian)
                Utilities.ElementConverter(Me.conv_buf, m_objHistoryRecord.Count, data_direction, count, IsBigEndian)

                Utilities.ElementConverter(Me.conv_buf, m_objHistoryRecord.SD, data_direction, count, IsBigEndian)
                Utilities.ElementConverter(Me.conv_buf, m_objHistoryRecord.DailyGain, data_direction, count, IsBigEndian)
                Utilities.ElementConverter(Me.conv_buf, m_objHistoryRecord.CV, data_direction, count, IsBigEndian)
                Utilities.ElementConverter(Me.conv_buf, m_objHistoryRecord.Unif, data_direction, count, IsBigEndian)


                ' After the loop this holds the RecordIndex of the block's last record.
                Me.m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex

                m_objRecordsQueue.Enqueue(m_objHistoryRecord)
                Utilities.DisposeObject(m_objHistoryRecord)
            Next
        Catch ex As Exception
            Utilities.DisposeObject(m_objHistoryRecord)
            Throw
        End Try
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim success As Boolean = True

        success = DisplayDataGridVer2(dg_display)

        Return success
    End Function
    Public Structure RSC2_HistoryStruct
        Dim RecordIndex As UShort
        Dim GrowthDay As Short
        Dim Weight As UShort
        Dim Count As UShort
        Dim SD As Short 'out of order in order to make pc user friendly rather than sorting by MB
        Dim CV As Byte
        Dim Unif As Byte
        Dim DailyGain As Short
    End Structure
    Private Function DisplayDataGridVer2(ByRef dg_display As datagridDisplay) As Boolean
        ' The loop stops at Count - 3, so the last two names in the language list get no header
        ' text or centring here.
        For i = 0 To m_strListLanguageColumnsNames.Count - 3
            dg_display.TheDataGrid.Columns(i).HeaderText = m_strListLanguageColumnsNames(i)
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next

        dg_display.TheDataGrid.ReadOnly = True
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        ' Seven matches the seven display names added in the constructor.
        MyBase.m_intTableTotalColumns = 7
        MyBase.m_intTableTotalRows = MyBase.m_dtObjTableDB.Rows.Count
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' Works on a copy, so the stored table keeps the RecordIndex column that
        ' AddReceivedRecordToDB fills, while the grid gets the table without it.
        Dim TempTable As DataTable = m_dtObjTableDB.Copy
        TempTable.Columns.Remove("RecordIndex")
        dg_table.Copy(TempTable.Copy)
    End Sub
    Private Sub UpdateDataGridVer2(ByRef dg_table As datagridTable)
        MyBase.UpdateHelpArray(dg_table)
    End Sub
    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow

        ' Weight values show three decimals, or two when the unit is lb.
        Dim string_val As String = "{0:0.000}"
        If weight_unit = WeightUnits.lb Then
            string_val = "{0:0.00}"
        End If


        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        ' Raw values are divided by 1000 before conversion. A Weight of 2350 becomes 2.35; if
        ' WeightToViewNoFormat returns it unchanged, it shows as 2.350, or 2.35 in lb. Gain and SD
        ' use the same scaling.
        m_objTableRecordToAdd("AverageWeights") = String.Format(string_val, WeightToViewNoFormat(m_objQueueRecord.Weight / 1000))
        m_objTableRecordToAdd("Uniformity") = m_objQueueRecord.Unif
        m_objTableRecordToAdd("Gain") = String.Format(string_val, WeightToViewNoFormat(m_objQueueRecord.DailyGain / 1000))
        m_objTableRecordToAdd("SD") = String.Format(string_val, WeightToViewNoFormat(m_objQueueRecord.SD / 1000))
        m_objTableRecordToAdd("CV") = m_objQueueRecord.CV
        m_objTableRecordToAdd("NumOfWeight") = m_objQueueRecord.Count
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        '---------dispose-----------
        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)
        ' ---------------------------
    End Sub

    Protected Overrides Sub SetLanguageColumns()
        ' Both lists are cleared first, so calling this again rebuilds the one entry under the
        ' table name instead of adding a second.
        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()

        Dim FixedColumnName As String = "RSC2_His_Col"
        For i As Integer = 0 To m_strListDBTableColumnsNames.Count - 1
            ' Keys are RSC2_His_Col followed by the column's position in the list, starting at
            ' RSC2_His_Col0.
            m_strListLanguageColumnsNames.Add(Language(FixedColumnName & i).ToString)
        Next

        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)
    End Sub
#End Region


End Class
