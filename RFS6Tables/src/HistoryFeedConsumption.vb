' Unpacks feed consumption history records from a raw buffer into a queue, then turns them one at
' a time into rows of a history table shown in a grid or chart. InitializeTable picks the record
' layout by table version and takes the record size from it, and CopyData uses the same version
' test to read each record in a block field by field from conv_buf through one running offset.
' AddReceivedRecordToDB later dequeues each record, converts its weights and packed date, and adds
' a row. Column headers come from language keys built from the column names set in the
' constructor.
Option Strict Off
Imports SolnoLio
Imports DalnoMex
Imports ZalviNo
Imports System.Windows.Forms
Imports Dundas.Charting.WinControl


Public Class HistoryFeedConsumption
    Inherits cHistoryTable
    
    Protected m_intOffset As Integer
    ''' <summary>
    ''' Number of hopper values in a version 3 record; CopyDataVer3 reads indexes 0 to 3 one by one,
    ''' so the two must agree.
    ''' </summary>
    Const NUM_OF_HOPPER As Integer = 4
    Const FEED_LINE As Integer = 128
    ''' <summary>
    ''' Layout for versions up to 2: date, index, daily feed and total, all unsigned, in the same
    ''' order CopyDataVer2 reads them.
    ''' </summary>
    Public Structure FeedSupply_Struct
        Dim Ddate As UInt16
        Dim RecordIndex As UInt16
        Dim Daily_Feed As UInt32
        Dim Total_Qty As UInt32
    End Structure
    ''' <summary>
    ''' Version 3 layout: daily feed becomes signed 16-bit, and the hopper values sit between it and
    ''' the total.
    ''' </summary>
    Public Structure FeedSupply_Struct_New
        Dim Ddate As UInt16
        Dim RecordIndex As UInt16
        Dim Daily_Feed As Int16
        Dim Hopper() As Int16
        ''' <summary>
        ''' A structure can't size an array field where it is declared, and a default instance
        ''' leaves Hopper as Nothing, so every version 3 record must be made through this
        ''' constructor before Hopper(0) to Hopper(3) are touched.
        ''' </summary>
        Public Sub New(NUM_OF_HOPPER As Int16)
            ReDim Hopper(NUM_OF_HOPPER - 1)
        End Sub
        Dim Total_Qty As UInt32
    End Structure
    Public Sub New()
        Me._ShowColumnsHeader = True
        ' Order matters: SetLanguageColumns builds the key suffixes 0, 1 and 2 from these
        ' positions.
        m_strListDBTableColumnsNames.AddRange(New String() {"Daily", "Total", "Date"})
      
        m_strTableName = "Feed Consumption"
        CreateHistoryDBTable()
        Me.select_last_row = True
        m_intTableCommandID = 24
    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The record size is measured from an instance of the layout picked here, so it follows
        ' that version's field set.
        If Table_Version <= 2 Then
            m_objHistoryRecord = New FeedSupply_Struct
        ElseIf Table_Version = 3 Then
            m_objHistoryRecord = New FeedSupply_Struct_New(NUM_OF_HOPPER)
        End If
        struct_size = Utilities.sizeof(m_objHistoryRecord)
        Utilities.DisposeObject(m_objHistoryRecord)
        m_intRecordSize = struct_size

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version <= 2 Then
            CopyDataVer2(data_direction)
        ElseIf Table_Version = 3 Then
            CopyDataVer3(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer2(ByVal data_direction As DalnoMex.DataDirection)

        Dim intOffset As Short = 0
        Dim i As Short

        Try
            ' intOffset is not reset between records, so each record is read where the previous
            ' one ended.
            For i = 0 To (m_intNofRecordsInBlock - 1)
                m_objHistoryRecord = New FeedSupply_Struct
                ' Fields must be converted in wire order, with byte order set by IsBigEndian.
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Ddate, data_direction, intOffset, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, intOffset, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Daily_Feed, data_direction, intOffset, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Total_Qty, data_direction, intOffset, IsBigEndian)

                ' After the loop this holds the index of the block's last record.
                m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex

                m_objRecordsQueue.Enqueue(m_objHistoryRecord)
                Utilities.DisposeObject(m_objHistoryRecord)
            Next
          
        Catch ex As Exception
            Utilities.DisposeObject(m_objHistoryRecord)
            Throw
        End Try

    End Sub
    Private Sub CopyDataVer3(ByVal data_direction As DalnoMex.DataDirection)

        Dim intOffset As Short = 0
        Dim i As Short

        Try
            For i = 0 To (m_intNofRecordsInBlock - 1)
                m_objHistoryRecord = New FeedSupply_Struct_New(NUM_OF_HOPPER)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Ddate, data_direction, intOffset, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, intOffset, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Daily_Feed, data_direction, intOffset, IsBigEndian)
                ' Hopper values lie between the daily feed and the total in the buffer.
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Hopper(0), data_direction, intOffset, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Hopper(1), data_direction, intOffset, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Hopper(2), data_direction, intOffset, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Hopper(3), data_direction, intOffset, IsBigEndian)

               
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Total_Qty, data_direction, intOffset, IsBigEndian)

                m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
                m_objRecordsQueue.Enqueue(m_objHistoryRecord)
                Utilities.DisposeObject(m_objHistoryRecord)
            Next
        Catch ex As Exception
            Utilities.DisposeObject(m_objHistoryRecord)
            Throw
        End Try

    End Sub

    Public Overloads Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        ' Version 1 tables return True with the grid left as it is.
        If Table_Version >= 2 Then
            Return DisplayDataGridVer2(dg_display)
        Else
            Return True
        End If

    End Function
    Private Function DisplayDataGridVer2(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer

        ' The loop stops at Count - 2, so with the three names Daily, Total and Date only columns
        ' 0 and 1 get width, header and alignment here.
        For i = 0 To m_strListLanguageColumnsNames.Count - 2
            dg_display.ColumnWidth(i) = 100
            dg_display.TheDataGrid.Columns.Item(i).HeaderText = m_strListLanguageColumnsNames(i)
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter

        Next

        dg_display.TheDataGrid.ReadOnly = True

        Return True
    End Function
Public Overrides Sub SetRowsAndColsNum()
        ' Rows come from m_intCurrentControllerIndex, not from how many records were added.
        m_intTableTotalColumns = 4
        m_intTableTotalRows = m_intCurrentControllerIndex
    End Sub

    Private Sub UpdateDataGridVer2(ByRef dg_table As datagridTable)
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Takes the oldest queued record; its index fills both RecordIndex and GrowthDay and is also
    ''' added to m_intListAddedIndexes.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        m_objTableRecordToAdd.Item("RecordIndex") = m_objQueueRecord.RecordIndex
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd.Item("RecordIndex")))

        m_objTableRecordToAdd.Item("GrowthDay") = m_objQueueRecord.RecordIndex
        ' "{0:0}" drops the decimals, so a converted weight of 12.4 is stored as "12".
        m_objTableRecordToAdd.Item("Daily") = String.Format("{0:0}", WeightToViewNoFormat(m_objQueueRecord.Daily_Feed))
        m_objTableRecordToAdd.Item("Total") = String.Format("{0:0}", WeightToViewNoFormat(m_objQueueRecord.Total_Qty))
        ' The DOS-format packed date becomes a short date string in the current culture.
        m_objTableRecordToAdd.Item("Date") = Utilities.FromIntToDate_DosFormat(m_objQueueRecord.Ddate).ToShortDateString

          m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)
    End Sub

    ''' <summary>
    ''' Both lists are cleared first, so repeated calls don't add duplicate headers and the Add
    ''' under the table name meets no existing key.
    ''' </summary>
    Protected Overrides Sub SetLanguageColumns()
        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()
        Dim var_list_name_base As String = "RFS6_His_FeedConsumption_Col"
        Dim var_list_name As String

        ' One language key per DB column, from RFS6_His_FeedConsumption_Col0 to Col2 for the three
        ' columns.
        For i As Integer = 0 To (m_strListDBTableColumnsNames.Count() - 1)
            var_list_name = var_list_name_base & i
            m_strListLanguageColumnsNames.Add([Language](var_list_name).ToString)
        Next
        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)
    End Sub
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, file_path As String, form_title As String) As Boolean
        Dim dtChartTable = New DataTable

        ' The chart works on a copy, so changes it makes don't reach the grid's table.
        dtChartTable = dg_table.GetDataTable.Copy

        m_objChart = New ZalviNo.Chart(dtChartTable, form_title, file_path, Me.TableCaption, 27, 0)
        m_objChart.language = Me.LangCollection
        m_objChart.Y_ValueType = ChartValueTypes.Double
        ' Set before InitializeChart, so that the chart starts with updating turned off; the
        ' function returns True whatever happens to the chart.
        m_objChart.AllowUpdateChart = False
        m_objChart.InitializeChart()
        m_objChart.ShowChart()

        Return True
    End Function
End Class
