' Reads scale-history records for up to four scales plus a combined "Common" group from a
' controller byte buffer and shows them as a grid and a chart. CopyData decodes each record in a
' block into a ScaleHistoryRecordData and queues it. AddReceivedRecordToDB takes records off that
' queue one at a time, scales and formats them, and adds them as DataTable rows. InitializeTable
' must run first: it builds the column names, the table and the header texts that the later grid
' and chart steps index into.
Imports DalnoMex
Imports ZalviNo
Imports System.Windows.Forms
Imports Dundas.Charting.WinControl
Imports Dundas.Charting.WinControl.Annotation

Public Class HistoryScalesBroNew
    Inherits cPlatinumProHistoryTable

    ''' <summary>
    ''' One decoded record. Its array is indexed by ScalesTypes, so Common data sits at slot 0 and
    ''' Scale1 to Scale4 at slots 1 to 4.
    ''' </summary>
    Private Structure ScaleHistoryRecordData
        Dim GrowthDay As Int16                             'the day in the growth cycle
        Dim RecordIndex As UInt16             'index for the record row in DataTable

        Dim ControllerScaleData() As ControllerScaleHistoryData    'one object for each scale and object for common for all scales
        ''' <summary>
        ''' ReDim takes an upper bound, so NofScales = 4 gives five elements (0..4), enough for
        ''' Common plus four scales.
        ''' </summary>
        Public Sub New(ByVal NofScales As Integer)
            ReDim ControllerScaleData(NofScales)
        End Sub
    End Structure

    Private Structure ControllerScaleHistoryData
        Dim Uniformity As UInt16
        Dim NumOfWeights As UInt16
        Dim Weight As UInt16
        Dim DailyGain As Int16
    End Structure

    Private Enum ScalesTypes
        Common = 0
        Scale1 = 1
        Scale2 = 2
        Scale3 = 3
        Scale4 = 4
        TotalScales
    End Enum

    Private m_enumToScale As ScalesTypes
    ''' <summary>
    ''' Column suffixes in table order. They differ from the order in which GetScaleData reads the
    ''' fields from the buffer.
    ''' </summary>
    Private m_listStrScaleTableColumnsSuffix As New List(Of String)(New String() {"_Weight", "_DailyGain", "_Uniformity", "_NumOfWeights"})
    Private m_listStrMultiLanguageFileColumnsKey As New List(Of String)(New String() {"ScaleHistoryColumnsHeader_BroNew"})
    Private m_listIntNOFColumnsPerScaleMode As New List(Of Integer)

    Public Sub New()

        _ShowColumnsHeader = True
        m_objHistoryRecord = New ScaleHistoryRecordData(4)
        struct_size = sizeof(m_objHistoryRecord)

        m_strTableName = "Scale History"
        select_last_row = True

        ' 4 suffixes × 5 groups (TotalScales) + 1 = 21 header texts, one more than the 20 scale
        ' columns.
        m_listIntNOFColumnsPerScaleMode.Add(m_listStrScaleTableColumnsSuffix.Count * ScalesTypes.TotalScales + 1)


        ' The record size comes from sizeof of a record built with four scales, so the byte layout
        ' must stay matched to ScaleHistoryRecordData.
        m_intRecordSize = struct_size
        m_intTableCommandID = &H60

        DisposeObject(m_objHistoryRecord)
    End Sub

    ''' <summary>
    ''' The setter only forwards the table to the base class.
    ''' </summary>
    Public Overrides Property TableDB() As DataTable
        Get
            Return MyBase.TableDB
        End Get

        Set(ByVal dt_value As DataTable)

            Dim num_of_rows_in_table As Integer

            MyBase.TableDB = dt_value

            If (dt_value IsNot Nothing) Then
                num_of_rows_in_table = dt_value.Rows.Count
            End If

        End Set
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        Dim scale_type As ScalesTypes

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        scale_type = ScalesTypes.Common
        ' Adds names for Common through Scale4, five groups of four, for example
        ' "Scale2_DailyGain". That gives 20 names.
        Do
            For i = 0 To m_listStrScaleTableColumnsSuffix.Count - 1
                m_strListDBTableColumnsNames.Add(scale_type.ToString + m_listStrScaleTableColumnsSuffix(i))
            Next

            scale_type += 1
        Loop While scale_type <= ScalesTypes.Scale4


        ' Clearing first keeps exactly one entry after the constructor already added one, and
        ' SetLanguageColumns reads index 0.
        m_listIntNOFColumnsPerScaleMode.Clear()
        m_listIntNOFColumnsPerScaleMode.Add(m_listStrScaleTableColumnsSuffix.Count * ScalesTypes.TotalScales + 1)


        m_strListOrganiseColumnsToIgnore.AddRange(New String() {"GROWTHDAY"})

        ' CreateHistoryDBTable runs after the column names are filled, and SetLanguageColumns runs
        ' after the count list is reset.
        Call CreateHistoryDBTable()

        Call SetLanguageColumns()
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim byte_index As Integer = 0
        Dim scale_ind As ScalesTypes
        Dim cont_data As ControllerScaleHistoryData

        ' If the first Try fails, the error is logged and the record, possibly only partly filled,
        ' is still queued. If queuing fails, the error is logged and rethrown, which ends the
        ' whole block.
        For i = 0 To m_intNofRecordsInBlock - 1
            Try
                m_objHistoryRecord = New ScaleHistoryRecordData(4)
                ' Buffer layout per record: GrowthDay, RecordIndex, then the Scale1–Scale4 blocks,
                ' with the Common block last. byte_index advances through each call.
                ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, byte_index)
                ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, byte_index)

                scale_ind = ScalesTypes.Scale1
                Do

                    GetScaleData(m_objHistoryRecord.ControllerScaleData(scale_ind), byte_index)
                    scale_ind += 1
                Loop While scale_ind <= ScalesTypes.Scale4

                GetScaleData(m_objHistoryRecord.ControllerScaleData(ScalesTypes.Common), byte_index)

            Catch ex As Exception
                Utilities.WriteErrorToFile("HistoryScale", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString)
            End Try

            Try
                ' Keeps the index of the last record handled.
                m_intCurrentPCIndex = CLng(m_objHistoryRecord.RecordIndex)
                m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            Catch ex As Exception
                DisposeObject(m_objHistoryRecord)
                Utilities.WriteErrorToFile("HistoryScale", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString)
                Throw New Exception(ex.ToString)
            End Try

            DisposeObject(m_objHistoryRecord)
        Next
    End Sub

    ''' <summary>
    ''' Reads the four fields in buffer order: Uniformity, NumOfWeights, Weight, DailyGain. The
    ''' ByRef index is advanced so the next block starts where this one ends.
    ''' </summary>
    Private Sub GetScaleData(ByRef OutputRecordData As ControllerScaleHistoryData, ByRef index As Integer)
        Try

            ElementConverterA(conv_buf, OutputRecordData.Uniformity, DataDirection.FromDevice, index)
            ElementConverterA(conv_buf, OutputRecordData.NumOfWeights, DataDirection.FromDevice, index)
            ElementConverterA(conv_buf, OutputRecordData.Weight, DataDirection.FromDevice, index)
            ElementConverterA(conv_buf, OutputRecordData.DailyGain, DataDirection.FromDevice, index)
        Catch ex As Exception
            Utilities.WriteErrorToFile("HistoryScale", "GetScaleData", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' The column count comes from the header-text list, so PrepareGridForDisplay labels
        ' exactly those columns.
        m_intTableTotalColumns = m_strListLanguageColumnsNames.Count
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim dt_temp As DataTable

        ' Works on a copy so the stored table keeps RecordIndex, which is only removed for
        ' display.
        dt_temp = m_dtObjTableDB.Copy
        dt_temp.Columns.Remove("RecordIndex")

        dg_table.Copy(dt_temp.Copy)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer

        Try

            For i = 0 To m_intTableTotalColumns - 1
                dg_display.TheDataGrid.Columns(i).HeaderText = m_strListLanguageColumnsNames(i)
                dg_display.TheDataGrid.Columns(i).HeaderCell.Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next

            dg_display.TheDataGrid.ReadOnly = True
            ' Freezing column 0 keeps it in view when the grid scrolls sideways.
            dg_display.TheDataGrid.Columns(0).Frozen = True
            dg_display.TheDataGrid.Columns(0).DividerWidth = 3

            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Scale History::DisplayDataGridVer1")
            Return False
        End Try
    End Function

    Protected Overrides Sub SetLanguageColumns()
        Dim num_of_columns As Integer = 0
        Dim i As Integer

        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()


        ' Header keys are the base key plus a number, 0 through 20 for the 21 columns.
        For i = 0 To m_listIntNOFColumnsPerScaleMode(0) - 1
            m_strListLanguageColumnsNames.Add(Language(m_listStrMultiLanguageFileColumnsKey(0) & i))
        Next


        ' Stores the header list under the table name "Scale History".
        m_strKeyListLanguageColumnsNames.Add(Me.m_strTableName, m_strListLanguageColumnsNames)

    End Sub

    ''' <summary>
    ''' Each call removes one queued record from CopyData and adds one row.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()
        Dim cont_scale As ControllerScaleHistoryData
        Dim format_str As String = "{0:0.000}"

        m_objQueueRecord = m_objRecordsQueue.Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()

        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        ' Records each added RecordIndex in m_intListAddedIndexes.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        ' Kilogram values use three decimals and pound values two. A raw Weight of 2345 becomes
        ' 2.345 before WeightToViewNoFormat converts it, then it is formatted.
        If weight_unit = WeightUnits.LB Then
            format_str = "{0:0.00}"
        End If

        cont_scale = m_objQueueRecord.ControllerScaleData(ScalesTypes.Common)
        m_objTableRecordToAdd(ScalesTypes.Common.ToString + "_Weight") = String.Format(format_str, WeightToViewNoFormat(cont_scale.Weight / 1000))
        ' DailyGain is signed, so a raw -50 gives -0.05 before conversion.
        m_objTableRecordToAdd(ScalesTypes.Common.ToString + "_DailyGain") = String.Format(format_str, WeightToViewNoFormat(cont_scale.DailyGain / 1000))
        m_objTableRecordToAdd(ScalesTypes.Common.ToString + "_Uniformity") = cont_scale.Uniformity
        m_objTableRecordToAdd(ScalesTypes.Common.ToString + "_NumOfWeights") = cont_scale.NumOfWeights

        ' Fills the same four columns for each physical scale, using the enum names as column
        ' prefixes.
        For scale_index = ScalesTypes.Scale1 To ScalesTypes.Scale4
            cont_scale = m_objQueueRecord.ControllerScaleData(scale_index)
            m_objTableRecordToAdd(scale_index.ToString + "_Weight") = String.Format(format_str, WeightToViewNoFormat(cont_scale.Weight / 1000))
            m_objTableRecordToAdd(scale_index.ToString + "_DailyGain") = String.Format(format_str, WeightToViewNoFormat(cont_scale.DailyGain / 1000))
            m_objTableRecordToAdd(scale_index.ToString + "_Uniformity") = cont_scale.Uniformity
            m_objTableRecordToAdd(scale_index.ToString + "_NumOfWeights") = cont_scale.NumOfWeights
        Next

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)

    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim dt_temp_table As New DataTable

        dt_temp_table = dg_table.GetDataTable.Copy

        ' Charts a copy of the grid's current table rather than the stored DataTable.
        m_objChart = New ZalviNo.Chart(dt_temp_table, form_title, file_path, TableCaption, table_index.ScaleHistory, 0)


        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = False
        m_objChart.AxisYInterval = 0
        m_objChart.InitializeChart()
        m_objChart.ShowChart()

        ' Puts columns 1, 5, 9, 13 and 17 on the secondary Y axis, one every four columns, in step
        ' with each group's four-column stride.
        Call m_objChart.SetYAxisType(Dundas.Charting.WinControl.AxisType.Secondary, New Integer() {1, 5, 9, 13, 17})

        Return True

    End Function


End Class
