' Keeps egg room temperature and humidity history for a controller. The record layout is fixed, so
' the constructor measures the record, defines six value columns and creates the database table at
' once. CopyData unpacks each block of received records from the conversion buffer into a queue
' and rejects a zero record index. AddReceivedRecordToDB takes one queued record per call, scales
' its readings and replaces marked values with a not-available text. PrepareGridForDisplay and
' LoadChart show the resulting table.
Imports DalnoMex
Public Class HistoryEggRoom
    Inherits SolnoLio.cHistoryTable


    Sub New()

        ' Inherited from 'cSolnoLio.cHistoryTable'
        _ShowColumnsHeader = True

        ' Inherited from 'cSolnoLio.cTableClass'
        m_objHistoryRecord = New EggRoomHistoryRecordData
        struct_size = Utilities.sizeof(m_objHistoryRecord)
        DisposeObject(m_objHistoryRecord)
        m_strTableName = "Egg Room"

        ' Defines table's columns.
        m_strListDBTableColumnsNames.AddRange({"TemperateMinimum", "TemperateAverage", "TemperateMaximum", "HumidityMinimum", "HumidityAverage", "HumidityMaximum"})

        CreateHistoryDBTable()

        ' Inherited from 'cHistoryTable'
        select_last_row = True

        m_intRecordSize = struct_size
        m_intTableCommandID = &H10F

    End Sub


    Private Structure EggRoomHistoryRecordData
        Dim GrowthDay As Short
        Dim RecordIndex As UShort

        ' According to old program.
        Dim TemperateAverage As Short
        Dim TemperateMinimum As Short
        Dim TemperateMaximum As Short
        Dim HumidityAverage As Short
        Dim HumidityMinimum As Short
        Dim HumidityMaximum As Short
    End Structure


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim bufferOffset As Integer = 0
        For HistoryEggRoomIndex = 0 To (m_intNofRecordsInBlock - 1)

            m_objHistoryRecord = New EggRoomHistoryRecordData
            ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, bufferOffset)
            ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, bufferOffset)

            ' The reads follow the structure's order, not the column order; swapping them would
            ' put values in the wrong cells.
            ElementConverterA(conv_buf, m_objHistoryRecord.TemperateAverage, data_direction, bufferOffset)
            ElementConverterA(conv_buf, m_objHistoryRecord.TemperateMinimum, data_direction, bufferOffset)
            ElementConverterA(conv_buf, m_objHistoryRecord.TemperateMaximum, data_direction, bufferOffset)

            ElementConverterA(conv_buf, m_objHistoryRecord.HumidityAverage, data_direction, bufferOffset)
            ElementConverterA(conv_buf, m_objHistoryRecord.HumidityMinimum, data_direction, bufferOffset)
            ElementConverterA(conv_buf, m_objHistoryRecord.HumidityMaximum, data_direction, bufferOffset)

            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
            ' A zero index aborts the block with an exception, and records already read from this
            ' block stay in the queue.
            If (m_intCurrentPCIndex = 0) Then Throw New Exception("Incorrect record index received from controller")

            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            DisposeObject(m_objHistoryRecord)
        Next

    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Try
            Dim j As Integer
            ' The loop starts at 1 because column 0, the day column, only gets its header set
            ' below and keeps its default alignment.
            For j = 1 To m_strListLanguageColumnsNames.Count - 1
                dg_display.TheDataGrid.Columns(j).HeaderText = m_strListLanguageColumnsNames(j)
                dg_display.ColumnAlignment(j) = DataGridViewContentAlignment.MiddleCenter
            Next

            dg_display.TheDataGrid.Columns(0).HeaderText = m_strListLanguageColumnsNames(0)
            dg_display.TheDataGrid.ReadOnly = True

            Return True

        Catch err As Exception
            ' Failures are logged to a file instead of shown to the user, so the caller sees only
            ' the False result.
            WriteErrorToFile("EggRoomHistory", "PrepareGridForDisplay", m_intControllerID, m_intTableCommandID, err.ToString)
            Return False
        End Try

    End Function


    Protected Overrides Sub SetLanguageColumns()

        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()

        m_strListLanguageColumnsNames.Add(Language("PP_Day"))
        For k = 0 To (m_strListDBTableColumnsNames.Count - 1)
            ' The key columns are skipped, so each value column looks up a text key built from its
            ' name, such as "EggRoomHistoryColumnsHeaderHumidityAverage".
            If ((m_strListDBTableColumnsNames(k) <> "GrowthDay") And (m_strListDBTableColumnsNames(k) <> "RecordIndex")) Then _
                m_strListLanguageColumnsNames.Add(Language("EggRoomHistoryColumnsHeader" & m_strListDBTableColumnsNames(k)))
        Next

        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)

    End Sub


    Protected Overrides Sub AddReceivedRecordToDB()

        Dim errString As String = ""

        m_objQueueRecord = m_objRecordsQueue.Dequeue()

        ' Any one of the marker values (minimum 10000 or 9000, maximum -4000) puts the
        ' not-available text in all three temperature cells, not just the marked one.
        If (m_objQueueRecord.TemperateMinimum = 10000) Then errString = Language("PP_na")

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex

        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        If (m_objQueueRecord.TemperateMinimum = 9000) Then errString = Language("PP_na")
        If (m_objQueueRecord.TemperateMaximum = -4000) Then errString = Language("PP_na")
        ' Temperatures are stored in hundredths, so 2350 becomes 23.5 before TempToView. IIf
        ' evaluates both arguments, so TempToView runs even when the cell gets the text.
        m_objTableRecordToAdd("TemperateMinimum") = IIf(errString <> "", errString, TempToView(m_objQueueRecord.TemperateMinimum / 100, False))
        m_objTableRecordToAdd("TemperateAverage") = IIf(errString <> "", errString, TempToView(m_objQueueRecord.TemperateAverage / 100, False))
        m_objTableRecordToAdd("TemperateMaximum") = IIf(errString <> "", errString, TempToView(m_objQueueRecord.TemperateMaximum / 100, False))

        ' The reset keeps a temperature marker from blanking the humidity cells.
        errString = ""
        If (m_objQueueRecord.HumidityMinimum = 1000) Then errString = Language("PP_na")
        ' Humidity is stored in tenths, so 655 becomes 65.5; a minimum of 1000 replaces all three
        ' humidity cells with the not-available text.
        m_objTableRecordToAdd("HumidityMinimum") = IIf(errString <> "", errString, m_objQueueRecord.HumidityMinimum / 10)
        m_objTableRecordToAdd("HumidityAverage") = IIf(errString <> "", errString, m_objQueueRecord.HumidityAverage / 10)
        m_objTableRecordToAdd("HumidityMaximum") = IIf(errString <> "", errString, m_objQueueRecord.HumidityMaximum / 10)

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)

    End Sub


    ' Modified 04.04.16
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean

        Dim ChartTable As DataTable = New DataTable()
        ' The chart gets its own copy of the grid's table, so chart work does not alter the
        ' displayed data.
        ChartTable = dg_table.GetDataTable.Copy()

        ' Initialize chart.
        m_objChart = New ZalviNo.Chart(ChartTable, form_title, file_path, TableCaption, 45, 0)
        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = False
        m_objChart.AxisYInterval = 0

        m_objChart.InitializeChart()
        m_objChart.ShowChart()

        Return True

    End Function


End Class
