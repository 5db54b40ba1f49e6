' Turns radiant heater history blocks into rows of a "Radiant Heaters" data table, where each
' heater has a Low and a High value, and shows them in a grid and a chart. SetLanguageColumns
' takes the heater count from the "RadiantLow" output group and builds interleaved Low_n/High_n
' column names with paired headers. InitializeTable sizes a record from that count. CopyData
' unpacks each record of a block into a queue, and each call to AddReceivedRecordToDB turns one
' queued record into a row, storing both values as times.
Imports DalnoMex
Imports ZalviNo

Public Class HistoryRadiantHeaters
    Inherits cPlatinumProHistoryTable

    ''' <summary>
    ''' Radiant heaters per record. It is zero until SetLanguageColumns sets it, and it sizes both
    ''' arrays and every per-heater loop.
    ''' </summary>
    Private TOTAL_RADIANT_HEATERS As Integer

    ''' <summary>
    ''' One unpacked record. Low(j) and High(j) belong to the same heater j+1.
    ''' </summary>
    Private Structure RadiantHeatersHistoryRecordData
        Public GrowthDay As Short
        Public RecordIndex As UShort
        Public Low As Integer()
        Public High As Integer()
        Public Sub New(NofHeaters As Integer)
            ' Upper bound, not count: passing 2 gives three elements in each array.
            ReDim Low(NofHeaters)
            ReDim High(NofHeaters)
        End Sub
    End Structure

    Sub New()
        Me._ShowColumnsHeader = True
        Me.m_strTableName = "Radiant Heaters"
        select_last_row = True
        m_intTableCommandID = 71
    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' This sample record is built only to be measured. The heater count must already be set,
        ' or both arrays come out empty.
        m_objHistoryRecord = New RadiantHeatersHistoryRecordData(TOTAL_RADIANT_HEATERS - 1)
        struct_size = Utilities.sizeof(m_objHistoryRecord)
        CreateHistoryDBTable()
        m_intRecordSize = struct_size
        Utilities.DisposeObject(m_objHistoryRecord)
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' Shared across all records and fields of the block, because it is declared outside the
        ' record loop.
        Dim HEADER_SIZE As Integer = 0
        For i As Integer = 0 To m_intNofRecordsInBlock - 1
            m_objHistoryRecord = New RadiantHeatersHistoryRecordData(TOTAL_RADIANT_HEATERS - 1)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, HEADER_SIZE)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, HEADER_SIZE)

            ' The buffer interleaves the values per heater: Low then High for heater 1, then
            ' heater 2, and so on, after day and index.
            For j As Integer = 0 To TOTAL_RADIANT_HEATERS - 1
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.Low(j), data_direction, HEADER_SIZE)
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.high(j), data_direction, HEADER_SIZE)
            Next

            ' After the loop, this holds the last record's index.
            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            Utilities.DisposeObject(m_objHistoryRecord)
        Next

    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Try
            For i = 0 To m_intTableTotalColumns - 1
                dg_display.TheDataGrid.Columns(i).HeaderText = m_strListLanguageColumnsNames(i)
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next
            ' Column 0 is relabelled with the day text after the loop, whatever the language list
            ' held at position 0.
            dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Day")
            dg_display.TheDataGrid.ReadOnly = True
            dg_display.TheDataGrid.Columns(0).Frozen = True
            ' The wider divider sets the frozen day column apart from the heater pairs.
            dg_display.TheDataGrid.Columns(0).DividerWidth = 3

            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryRadiantHeaters::DisplayDataGridVer1")
            Return False
        End Try

    End Function

    Protected Overrides Sub SetLanguageColumns()
        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()
        ' Only the Low group's size is read; the same count is used for the High columns.
        TOTAL_RADIANT_HEATERS = m_objDevicesGroupsManager.MaxDevicesInGroup("RadiantLow", TypeOfIO.OUTPUT)

        For Heater = 1 To TOTAL_RADIANT_HEATERS
            ' Names alternate per heater, Low_1, High_1, Low_2, High_2, matching the keys
            ' AddReceivedRecordToDB writes.
            m_strListDBTableColumnsNames.Add("Low_" & Heater)
            m_strListDBTableColumnsNames.Add("High_" & Heater)

        Next

        Dim heater_index As Integer = 1
        m_strListLanguageColumnsNames.Add(Language("PP_Day"))

        For column_index = 1 To m_strListDBTableColumnsNames.Count - 2
            ' Each odd index adds a Low/High header pair. If Count-2 is 4, indexes 1 and 3 add
            ' Low1, High1, Low2, High2, and the even indexes add nothing.
            If column_index Mod 2 <> 0 Then
                m_strListLanguageColumnsNames.Add(Language("RadHeatersColumnHeaderLow") & heater_index)
                m_strListLanguageColumnsNames.Add(Language("RadHeatersColumnHeaderHigh") & heater_index)

                heater_index += 1
            End If
        Next

        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue()
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        ' The index is also kept in m_intListAddedIndexes, converted with Val.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        For j As Integer = 0 To TOTAL_RADIANT_HEATERS - 1
            ' Both columns of a heater are filled from the same j, so Low_n and High_n always come
            ' from one record slot.
            m_objTableRecordToAdd("Low_" & (j + 1).ToString()) = Utilities.FromNumToTime(m_objQueueRecord.Low(j))
            m_objTableRecordToAdd("High_" & (j + 1).ToString()) = Utilities.FromNumToTime(m_objQueueRecord.high(j))
        Next

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)
    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, file_path As String, form_title As String) As Boolean
        Dim local_dt As New DataTable
        local_dt = dg_table.GetDataTable.Copy

        ' The chart is built on a copied table, so grid edits made afterwards are not reflected;
        ' live updates are switched off as well.
        m_objChart = New Chart(local_dt, form_title, file_path, TableCaption, table_index.HistoryRadiantHeaters, 0)
        m_objChart.Language = LangCollection
        m_objChart.Y_ValueType = Dundas.Charting.WinControl.ChartValueTypes.Time
        m_objChart.AllowUpdateChart = False
        m_objChart.InitializeChart()
        m_objChart.ShowChart()

        Return True
    End Function

End Class
