' Reads blocks of egg counter history records, queues them, and later writes them as rows of a
' history data table shown in a grid and chart. Every method takes the number of counters per
' record from MaxDevicesInGroup("EggCounter", TypeOfIO.Input), so record size, conversion, column
' names and row filling agree only while that count stays the same. CopyData enqueues one record
' per entry in the block. AddReceivedRecordToDB dequeues one record per call and writes its
' counters into columns named "1" up to the counter count.
Imports DalnoMex
Imports ZalviNo

Public Class HistoryEggCounter
    Inherits cPlatinumProHistoryTable
    Private TOTAL_EGG_COUNTER As Integer

    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = True
        m_strTableName = "Egg Counter"
        select_last_row = True
        m_intTableCommandID = 279
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Passing the count minus 1 gives one slot per counter, since ReDim takes an upper bound:
        ' with 4 counters the array spans indices 0 to 3. The record is built here only to measure
        ' struct_size.
        m_objHistoryRecord = New EggBeltHistoryRecordData(m_objDevicesGroupsManager.MaxDevicesInGroup("EggCounter", TypeOfIO.Input) - 1)
        struct_size = sizeof(m_objHistoryRecord)
        CreateHistoryDBTable()
        m_intRecordSize = struct_size
        DisposeObject(m_objHistoryRecord)
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim i As Integer = 0
        ' i is declared outside the record loop, so it is not reset between records of the block.
        For j As Integer = 0 To m_intNofRecordsInBlock - 1
            ' A fresh record each iteration gives every queued entry its own EggCounter array.
            ' Reusing one record would leave the queued copies sharing a single array.
            m_objHistoryRecord = New EggBeltHistoryRecordData(m_objDevicesGroupsManager.MaxDevicesInGroup("EggCounter", TypeOfIO.Input) - 1)
            ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, i)
            ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, i)
            For loop_1 = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("EggCounter", TypeOfIO.Input) - 1
                ElementConverterA(conv_buf, m_objHistoryRecord.EggCounter(loop_1), data_direction, i)
            Next
            ' After the loop this holds the RecordIndex of the last record in the block.
            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            DisposeObject(m_objHistoryRecord)
        Next
    End Sub

    Private Structure EggBeltHistoryRecordData
        Dim GrowthDay As Int16
        Dim RecordIndex As UInt16
        Dim EggCounter() As UInt32

        Public Sub New(NofEggCounter As Int32)
            ReDim EggCounter(NofEggCounter)
        End Sub
    End Structure

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Try
            For col_num As Integer = 0 To m_intTableTotalColumns - 1
                dg_display.TheDataGrid.Columns(col_num).HeaderText = m_strListLanguageColumnsNames(col_num)
                dg_display.ColumnAlignment(col_num) = DataGridViewContentAlignment.MiddleCenter
            Next
            dg_display.TheDataGrid.ReadOnly = True
            ' Freezing the Day column keeps it visible while the counter columns scroll sideways.
            dg_display.TheDataGrid.Columns(0).Frozen = True
            Return True
        Catch ex As Exception
            ' Any failure while setting headers, for example having fewer names than
            ' m_intTableTotalColumns, is shown to the user, and the method returns False.
            MessageBox.Show(ex.Message, "HistoryEggCounter::DisplayDataGridVer1")
            Return False
        End Try
    End Function

    Protected Overrides Sub SetLanguageColumns()
        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()
        ' Adds 1 up to the counter count as database column names; AddReceivedRecordToDB writes
        ' the counters to these same names.
        For i As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("EggCounter", TypeOfIO.Input)
            m_strListDBTableColumnsNames.Add(i)
        Next

        m_strListLanguageColumnsNames.Add(CStr(Language("PP_Day")))
        ' Headers are Day followed by numbers up to two less than the database column count. For
        ' example, six database names give Day, 1, 2, 3, 4.
        For i As Integer = 1 To m_strListDBTableColumnsNames.Count - 2
            m_strListLanguageColumnsNames.Add(i.ToString())
        Next
        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()

        m_objQueueRecord = m_objRecordsQueue.Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        ' Val turns the stored record index back into a number for the added-index list.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        For loop1 = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("EggCounter", TypeOfIO.Input) - 1
            ' Counter loop1 goes to column loop1 + 1, so EggCounter(0) fills column "1".
            m_objTableRecordToAdd((loop1 + 1).ToString()) = m_objQueueRecord.EggCounter(loop1)
        Next
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)
    End Sub
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, file_path As String, form_title As String) As Boolean
        Dim dt_mystable As New DataTable
        ' The chart gets a copy of the grid's table, so changes on the chart side leave the grid
        ' data untouched. The empty table created on the line above is discarded.
        dt_mystable = dg_table.GetDataTable.Copy

        m_objChart = New Chart(dt_mystable, form_title, file_path, Me.TableCaption, 29, 0)
        m_objChart.Language = LangCollection
        ' Y values are plotted as Double, and chart updates are turned off before InitializeChart
        ' and ShowChart run.
        m_objChart.Y_ValueType = Dundas.Charting.WinControl.ChartValueTypes.Double
        m_objChart.AllowUpdateChart = False
        m_objChart.InitializeChart()
        m_objChart.ShowChart()
        Return True
    End Function

End Class
