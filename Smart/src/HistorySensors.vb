' Turns the controller's sensor history into rows of a DataTable and sets up a read-only grid to
' show them. CopyData reads m_intNofRecordsInBlock records of 13 two-byte fields from conv_buf
' into History_Struct values. AddReceivedRecordToDB takes one record from m_objRecordsQueue per
' call and converts its scaled integers into display strings. The grid headers come from the
' localized names that SetLanguageColumnsNames builds.
Imports System.Windows.Forms
Imports DalnoMex.Utilities
Imports SpecialTabled

Public Class HistorySensors
    Inherits HistoryBaseClass

#Region "History structures"

    ''' <summary>
    ''' CopyData reads the fields in this declaration order, so the order sets the byte layout of a
    ''' record. There are 13 fields of 2 bytes each, which gives the 26 bytes of struct_size.
    ''' </summary>
    Public Structure History_Struct
        Dim TTime As Short
        Dim Growth_Day As Short
        Dim Hum As Short
        Dim Avg As Short
        Dim Target As Short
        Dim Max_Temp As Short
        Dim Min_Temp As Short
        Dim Temp1 As Short
        Dim Temp2 As Short
        Dim Temp3 As Short
        Dim Out_Temp As Short
        Dim Water As UShort
        Dim Feed As UShort
    End Structure

#End Region



    Sub New()
        _ShowColumnsHeader = True
        ' 13 fields × 2 bytes = 26. Keep this in step with History_Struct.
        Me.struct_size = 26

        m_strTableName = "History"
        ' These twelve display columns must be listed before CreateHistoryDBTable runs. Their
        ' positions match the caption keys SM_His_Caption0 to SM_His_Caption11 that
        ' SetLanguageColumnsNames looks up by index.
        m_strListDBTableColumnsNames.AddRange(New String() {"Time", "Hum", "Avg Temp", "Target Temp", "Max Temp", "Min Temp", "Temp1", "Temp2", "Temp3", "Out Temp", "Water", "Feed"})
        CreateHistoryDBTable()

        select_last_row = True

        m_intRecordSize = Me.struct_size
        ' 75 records × 26 bytes = 1950 bytes for the controller's whole history buffer.
        m_intControllersHistoryBufferSizeInBytes = SM_HIS_SIZE * m_intRecordSize
        m_intTableCommandID = VelvonoCommandsSpecialTables.sm_His
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()

        m_objQueueRecord = m_objRecordsQueue.Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow

        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.Growth_Day
        m_objTableRecordToAdd("RecordIndex") = m_intRecordIndex
        ' The new row's index is recorded so later steps can tell which rows this pass added.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))
        ' The value shows as two digits plus ":00", so 7 becomes "07:00".
        m_objTableRecordToAdd("Time") = String.Format("{0:00}", m_objQueueRecord.TTime) + ":00"
        ' Humidity is in tenths, so 655 shows as "65.5". A raw -10 (SM_HUM_FAIL) gives -1 and
        ' shows the not-defined text. IIf evaluates both branches, so the formatted string is
        ' always built.
        m_objTableRecordToAdd("Hum") = IIf(m_objQueueRecord.Hum / 10 = -1, Language("SM_NOT_DEFINE"), String.Format("{0:0.0}", m_objQueueRecord.Hum / 10))
        ' Temperatures are in hundredths. A raw 10000 (SM_NONE) or 10100 (SM_FAIL) divides to 100
        ' or 101 and shows as not defined. Otherwise 2356 gives 23.56, which shows as "23.6".
        ' Lines through Out Temp follow the same rule.
        m_objTableRecordToAdd("Avg Temp") = IIf(((m_objQueueRecord.Avg / 100) = 100) Or ((m_objQueueRecord.Avg / 100) = 101), Language("SM_NOT_DEFINE"), String.Format("{0:0.0}", m_objQueueRecord.Avg / 100))
        m_objTableRecordToAdd("Target Temp") = IIf(((m_objQueueRecord.Target / 100) = 100) Or ((m_objQueueRecord.Target / 100) = 101), Language("SM_NOT_DEFINE"), String.Format("{0:0.0}", m_objQueueRecord.Target / 100))
        m_objTableRecordToAdd("Max Temp") = IIf(((m_objQueueRecord.Max_Temp / 100) = 100) Or ((m_objQueueRecord.Max_Temp / 100) = 101), Language("SM_NOT_DEFINE"), String.Format("{0:0.0}", m_objQueueRecord.Max_Temp / 100))
        m_objTableRecordToAdd("Min Temp") = IIf(((m_objQueueRecord.Min_Temp / 100) = 100) Or ((m_objQueueRecord.Min_Temp / 100) = 101), Language("SM_NOT_DEFINE"), String.Format("{0:0.0}", m_objQueueRecord.Min_Temp / 100))
        m_objTableRecordToAdd("Temp1") = IIf(((m_objQueueRecord.Temp1 / 100) = 100) Or ((m_objQueueRecord.Temp1 / 100) = 101), Language("SM_NOT_DEFINE"), String.Format("{0:0.0}", m_objQueueRecord.Temp1 / 100))
        m_objTableRecordToAdd("Temp2") = IIf(((m_objQueueRecord.Temp2 / 100) = 100) Or ((m_objQueueRecord.Temp2 / 100) = 101), Language("SM_NOT_DEFINE"), String.Format("{0:0.0}", m_objQueueRecord.Temp2 / 100))
        m_objTableRecordToAdd("Temp3") = IIf(((m_objQueueRecord.Temp3 / 100) = 100) Or ((m_objQueueRecord.Temp3 / 100) = 101), Language("SM_NOT_DEFINE"), String.Format("{0:0.0}", m_objQueueRecord.Temp3 / 100))
        m_objTableRecordToAdd("Out Temp") = IIf(((m_objQueueRecord.Out_Temp / 100) = 100) Or ((m_objQueueRecord.Out_Temp / 100) = 101), Language("SM_NOT_DEFINE"), String.Format("{0:0.0}", m_objQueueRecord.Out_Temp / 100))
        ' Water and Feed are stored as the raw unsigned values, with no scaling or sentinel check.
        m_objTableRecordToAdd("Water") = m_objQueueRecord.Water
        m_objTableRecordToAdd("Feed") = m_objQueueRecord.Feed

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

    End Sub

    Protected Overrides Sub SetLanguageColumnsNames()
        ' Both lists are cleared first, so that calling this again does not append a second set of
        ' names or re-add the table name to a list that already holds it.
        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()
        Dim currentColumnBasicName = "SM_His_Caption"

        For k = 0 To m_strListDBTableColumnsNames.Count - 1
            ' The column index k is appended to the key, so column 0 uses "SM_His_Caption0".
            m_strListLanguageColumnsNames.Add(Language(currentColumnBasicName & k).ToString())
        Next

        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim ii As Short
        Dim length As Integer = 9

        'current version created for read only
        Try
            ' This is decided once, before the loop, so every field of every record is converted
            ' with the same length argument.
            If m_intOffset <> 0 Then length = 1

            For ii = 0 To m_intNofRecordsInBlock - 1
                m_objHistoryRecord = New History_Struct

                ' The 13 fields are converted in struct order. AdvancedOffsetsAndGrowthDay then
                ' runs after each record, before the next one is read.
                ElementConverterA(conv_buf, m_objHistoryRecord.TTime, data_direction, length)
                ElementConverterA(conv_buf, m_objHistoryRecord.Growth_Day, data_direction, length)
                ElementConverterA(conv_buf, m_objHistoryRecord.Hum, data_direction, length)
                ElementConverterA(conv_buf, m_objHistoryRecord.Avg, data_direction, length)
                ElementConverterA(conv_buf, m_objHistoryRecord.Target, data_direction, length)
                ElementConverterA(conv_buf, m_objHistoryRecord.Max_Temp, data_direction, length)
                ElementConverterA(conv_buf, m_objHistoryRecord.Min_Temp, data_direction, length)
                ElementConverterA(conv_buf, m_objHistoryRecord.Temp1, data_direction, length)
                ElementConverterA(conv_buf, m_objHistoryRecord.Temp2, data_direction, length)
                ElementConverterA(conv_buf, m_objHistoryRecord.Temp3, data_direction, length)
                ElementConverterA(conv_buf, m_objHistoryRecord.Out_Temp, data_direction, length)
                ElementConverterA(conv_buf, m_objHistoryRecord.Water, data_direction, length)
                ElementConverterA(conv_buf, m_objHistoryRecord.Feed, data_direction, length)
                AdvancedOffsetsAndGrowthDay()

            Next

        Catch ex As Exception
            Debug.WriteLine(ex.ToString)
            ' The error is rethrown after the debug trace, so callers still see the failure.
            Throw
        End Try
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim i As Integer

        Try
            dg_display.TheDataGrid.ReadOnly = True
            For i = 0 To m_intTableTotalColumns - 1
                ' This assumes SetLanguageColumnsNames has filled at least m_intTableTotalColumns
                ' names. A short list throws here, and the error is logged and returns False.
                dg_display.TheDataGrid.Columns(i).HeaderText = m_strListLanguageColumnsNames(i)
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next
            Return True
        Catch ex As Exception
            WriteErrorToFile("History", "PrepareGridForDisplay", m_intControllerID, m_intTableCommandID, ex.ToString)
            Return False
        End Try
    End Function

End Class
