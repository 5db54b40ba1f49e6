' Keeps egg belt history for a controller. The belt count, read from the device group manager when
' the header columns are built, sizes every record. InitializeTable builds a sample record to
' measure its size and create the database table. CopyData unpacks each block of received records
' from the conversion buffer into a queue, and AddReceivedRecordToDB takes one queued record per
' call and writes it as a table row. PrepareGridForDisplay and LoadChart then show the table as a
' grid or a chart.
Imports DalnoMex
Public Class HistoryEggBelt
    Inherits cPlatinumProHistoryTable

    ''' <summary>
    ''' Number of egg belt devices. It is assigned only in SetLanguageColumns, so it stays 0 until
    ''' that runs, and every record array and belt loop depends on it.
    ''' </summary>
    Private TOTAL_EGG_BELT As Integer

    Sub New()

        ' Inherited from 'cSolnoLio.cHistoryTable'
        _ShowColumnsHeader = True

        m_strTableName = "Egg Belt"

        ' Inherited from 'cHistoryTable'
        select_last_row = True

        m_intTableCommandID = &H114

    End Sub


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        ' SolnoLio.InitializeTable()
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Passing TOTAL_EGG_BELT - 1 as the ReDim upper bound gives exactly TOTAL_EGG_BELT
        ' elements, so 4 belts give EggBelt(0..3); with a count of 0 the bound is -1 and the array
        ' is empty.
        m_objHistoryRecord = New EggBeltHistoryRecordData(TOTAL_EGG_BELT - 1)
        struct_size = Utilities.sizeof(m_objHistoryRecord)
        CreateHistoryDBTable()
        m_intRecordSize = struct_size

        DisposeObject(m_objHistoryRecord)

    End Sub


    Private Structure EggBeltHistoryRecordData
        Dim GrowthDay As Short
        Dim RecordIndex As UShort

        Dim EggBelt() As Integer

        Public Sub New(ByVal NofEggBelt As Integer)
            ReDim EggBelt(NofEggBelt)
        End Sub
    End Structure


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim bufferOffset As Integer = 0
        For HistoryEggBeltIndex = 0 To (m_intNofRecordsInBlock - 1)

            ' Each entry gets a fresh record, and the same bufferOffset goes to every call in the
            ' order GrowthDay, RecordIndex, then one Integer per belt, so this order and the belt
            ' count must match the buffer's layout.
            m_objHistoryRecord = New EggBeltHistoryRecordData(TOTAL_EGG_BELT - 1)
            ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, bufferOffset)
            ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, bufferOffset)

            For i = 0 To (TOTAL_EGG_BELT - 1)
                ElementConverterA(conv_buf, m_objHistoryRecord.EggBelt(i), data_direction, bufferOffset)
            Next

            ' This is overwritten on each pass, so after the loop it holds the RecordIndex of the
            ' last record in the block.
            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            DisposeObject(m_objHistoryRecord)

        Next

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Try
            Dim j As Integer
            For j = 0 To (m_intTableTotalColumns - 1)
                dg_display.TheDataGrid.Columns(j).HeaderText = m_strListLanguageColumnsNames(j)
                dg_display.ColumnAlignment(j) = DataGridViewContentAlignment.MiddleCenter
            Next

            dg_display.TheDataGrid.ReadOnly = True
            ' Freezing column 0 keeps the day column in view while scrolling across the belt
            ' columns.
            dg_display.TheDataGrid.Columns(0).Frozen = True

            Return True

        Catch ex As Exception
            MessageBox.Show(ex.Message, "HistoryEggBelt::DisplayDataGridVer1")
            Return False
        End Try

    End Function


    Protected Overrides Sub SetLanguageColumns()

        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()

        TOTAL_EGG_BELT = m_objDevicesGroupsManager.MaxDevicesInGroup("EggBelt", TypeOfIO.None)
        For i = 1 To TOTAL_EGG_BELT
            m_strListDBTableColumnsNames.Add(i)
        Next

        m_strListLanguageColumnsNames.Add(Language("PP_Day"))
        ' The numeric headers run to Count - 2 of the database column list; a list of 6 entries
        ' yields headers 1 to 4 after the day label.
        For i = 1 To (m_strListDBTableColumnsNames.Count - 2)
            m_strListLanguageColumnsNames.Add(i.ToString())
        Next

        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)

    End Sub


    Protected Overrides Sub AddReceivedRecordToDB()

        m_objQueueRecord = m_objRecordsQueue.Dequeue()
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        For i = 0 To TOTAL_EGG_BELT - 1
            ' The column names "1" to "N" match the numbers added to the database column list in
            ' SetLanguageColumns.
            m_objTableRecordToAdd((i + 1).ToString()) = FromNumToTime(m_objQueueRecord.EggBelt(i))
        Next

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)

    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean

        Dim ChartTable As DataTable = New DataTable()
        ' The chart works on its own copy of the grid's table, so chart changes do not reach the
        ' displayed rows.
        ChartTable = dg_table.GetDataTable.Copy()

        ' Initialize chart.
        m_objChart = New ZalviNo.Chart(ChartTable, form_title, file_path, TableCaption, 28, 0)
        m_objChart.Language = LangCollection
        m_objChart.Y_ValueType = Dundas.Charting.WinControl.ChartValueTypes.Double
        m_objChart.AllowUpdateChart = False
        m_objChart.InitializeChart()
        m_objChart.ShowChart()

        Return True

    End Function

End Class
