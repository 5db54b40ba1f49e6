' Turns heater history blocks received as raw buffers into rows of a "Heaters" data table, then
' shows them in a grid and charts them. SetLanguageColumns reads the heater count from the device
' group manager and builds the Heater_n column names and headers. InitializeTable then sizes a
' record from that count. CopyData unpacks every record of a block into a queue, and each call to
' AddReceivedRecordToDB takes one record off that queue and turns it into a table row, storing
' each heater value as a time.
Imports DalnoMex
Imports ZalviNo

Public Class HistoryHeaters
    Inherits cPlatinumProHistoryTable

    ''' <summary>
    ''' Heater columns per record. It is zero until SetLanguageColumns sets it, and every array size
    ''' and loop in this class depends on it.
    ''' </summary>
    Private TOTAL_HEATERS As Integer

    ''' <summary>
    ''' One unpacked history record: growth day, record index and one raw value per heater.
    ''' </summary>
    Private Structure HeatersHistoryRecordData
        Public GrowthDay As Short
        Public RecordIndex As UShort
        Public Heaters() As Integer
        Public Sub New(NofHeaters As Integer)
            ' ReDim takes an upper bound, so callers pass the count minus one; passing 3 gives
            ' four elements, 0 to 3.
            ReDim Heaters(NofHeaters)
        End Sub
    End Structure

    Sub New()
        Me._ShowColumnsHeader = True
        Me.m_strTableName = "Heaters"
        select_last_row = True
        m_intTableCommandID = 89
    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' This sample record exists only to be measured. TOTAL_HEATERS must already be set, or the
        ' heater array comes out empty.
        m_objHistoryRecord = New HeatersHistoryRecordData(TOTAL_HEATERS - 1)
        struct_size = Utilities.sizeof(m_objHistoryRecord)
        CreateHistoryDBTable()
        m_intRecordSize = struct_size
        Utilities.DisposeObject(m_objHistoryRecord)
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' Declared outside the record loop, so one running value is shared by every field of every
        ' record in the block.
        Dim HEADER_SIZE As Integer = 0
        For i As Integer = 0 To m_intNofRecordsInBlock - 1
            m_objHistoryRecord = New HeatersHistoryRecordData(TOTAL_HEATERS - 1)
            ' The order of these calls fixes the buffer layout of a record: day, index, then
            ' heaters 1 to N.
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, HEADER_SIZE)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, HEADER_SIZE)
            For j = 0 To TOTAL_HEATERS - 1
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.Heaters(j), data_direction, HEADER_SIZE)
            Next
            ' After the loop, this holds the index of the block's last record.
            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            Utilities.DisposeObject(m_objHistoryRecord)
        Next

    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Try
            For i = 0 To m_intTableTotalColumns - 1
                ' Headers are taken by position, so the language list needs at least
                ' m_intTableTotalColumns entries; a shorter list throws, a message is shown and
                ' False is returned.
                dg_display.TheDataGrid.Columns(i).HeaderText = m_strListLanguageColumnsNames(i)
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next
            dg_display.TheDataGrid.ReadOnly = True
            ' Keeps the day column in view while scrolling sideways.
            dg_display.TheDataGrid.Columns(0).Frozen = True
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryHeaters::DisplayDataGridVer1")
            Return False
        End Try

    End Function

    Protected Overrides Sub SetLanguageColumns()
        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()


        TOTAL_HEATERS = m_objDevicesGroupsManager.MaxDevicesInGroup("Heat", TypeOfIO.OUTPUT)
        For Heater = 1 To TOTAL_HEATERS
            ' The DB column list is not cleared here, so these names are appended to whatever it
            ' already holds.
            m_strListDBTableColumnsNames.Add("Heater_" & Heater)
        Next

        m_strListLanguageColumnsNames.Add(Language("PP_Day"))

        ' Heater headers are plain numbers: with 6 names in the DB list, this adds labels 1 to 4
        ' after the day label.
        For column_index = 1 To m_strListDBTableColumnsNames.Count - 2
            m_strListLanguageColumnsNames.Add(column_index.ToString())
        Next

        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue()
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        For j As Integer = 0 To TOTAL_HEATERS - 1
            ' Keys must match the Heater_n names from SetLanguageColumns. Values are stored as
            ' times, which fits LoadChart charting Y as time.
            m_objTableRecordToAdd("Heater_" & (j + 1).ToString()) = Utilities.FromNumToTime(m_objQueueRecord.Heaters(j))
        Next

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)
    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, file_path As String, form_title As String) As Boolean
        Dim local_dt As New DataTable
        ' The chart gets a copy, so later changes to the grid's table do not reach it.
        local_dt = dg_table.GetDataTable.Copy

        m_objChart = New Chart(local_dt, form_title, file_path, TableCaption, table_index.HistoryHeaters, 0)
        m_objChart.Language = LangCollection
        m_objChart.Y_ValueType = Dundas.Charting.WinControl.ChartValueTypes.Time
        m_objChart.AllowUpdateChart = False
        m_objChart.InitializeChart()
        m_objChart.ShowChart()

        Return True
    End Function
End Class
