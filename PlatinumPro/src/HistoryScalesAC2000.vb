' Decodes blocks of scale history records from a controller buffer, stores them as rows of a
' DataTable and shows them in a grid and a chart. The constructor fixes the record size and
' command number. InitializeTable builds the column names for Common, Scale1 and Scale2, creates
' the table and loads the header texts. CopyData reads each record from conv_buf and queues it,
' and AddReceivedRecordToDB dequeues records one at a time and writes each as a row with formatted
' weights. The column names built at startup must match the names AddReceivedRecordToDB writes
' into each row.
Imports DalnoMex
Imports ZalviNo

Public Class HistoryScalesAC2000
    Inherits cPlatinumProHistoryTable
    ''' <summary>
    ''' ControllerScaleData is indexed by the ScalesTypes value: 0 holds the common values, and 1
    ''' and 2 hold the two scales.
    ''' </summary>
    Private Structure ScaleHistoryRecordData
        Public GrowthDay As Short
        Public RecordIndex As UShort
        ''' <summary>
        ''' ControllerScaleHistoryData(ScalesTypes.Common) is common controller factors in ControllerScaleHistoryData structure
        ''' </summary>
        Public ControllerScaleData() As ControllerScaleHistoryData
        Public Sub New(ByVal NofScales As Integer)
            ' ReDim takes an upper bound, so New(TotalScales - 1) = New(2) gives three elements,
            ' indexes 0 to 2, one for each of Common, Scale1 and Scale2.
            ReDim ControllerScaleData(NofScales)
        End Sub
    End Structure
    ''' <summary>
    ''' Values stay as raw integers. Weight and DailyGain are divided by 1000 only when a row is
    ''' built.
    ''' </summary>
    Private Structure ControllerScaleHistoryData
        Public Uniformity As UShort
        Public NumOfWeights As UShort
        Public Weight As UShort
        Public DailyGain As Short
    End Structure
    ''' <summary>
    ''' TotalScales = 3 counts Common plus the two scales. It sets the array size (minus one) and
    ''' multiplies the column count.
    ''' </summary>
    Private Enum ScalesTypes
        Common = 0
        Scale1 = 1
        Scale2 = 2
        TotalScales = 3
    End Enum
    Private m_enumToScale As ScalesTypes
    ''' <summary>
    ''' Each suffix is appended to a ScalesTypes name to form a column name, such as
    ''' "Scale1_Weight". The same names are written in AddReceivedRecordToDB, so the two must stay
    ''' in step.
    ''' </summary>
    Private m_listStrScaleTableColumnsSuffix As New List(Of String)(New String() {"_Weight", "_DailyGain", "_Uniformity", "_NumOfWeights"})
    ''' <summary>
    ''' SetLanguageColumns appends 0, 1, 2 and so on to this key to look up each header text.
    ''' </summary>
    Private m_listStrMultiLanguageFileColumnsKey As New List(Of String)(New String() {"ScaleHistoryColumnsHeader_BroNew"})
    ''' <summary>
    ''' Holds one entry, the header count: 4 suffixes × 3 scale groups + 1 = 13.
    ''' </summary>
    Private m_listIntNOFColumnsPerScaleMode As New List(Of Integer)

    Public Sub New()
        Me._ShowColumnsHeader = True
        ' A record sized for three scale groups is built only so its byte size can be measured for
        ' the buffer layout.
        MyBase.m_objHistoryRecord = New ScaleHistoryRecordData(ScalesTypes.TotalScales - 1)
        MyBase.struct_size = Utilities.sizeof(MyBase.m_objHistoryRecord)
        MyBase.m_strTableName = "Scale History"
        MyBase.select_last_row = True
        m_listIntNOFColumnsPerScaleMode.Add(m_listStrScaleTableColumnsSuffix.Count * ScalesTypes.TotalScales + 1)
        MyBase.m_intRecordSize = MyBase.struct_size
        MyBase.m_intTableCommandID = 96
        Utilities.DisposeObject(m_objHistoryRecord)
    End Sub

    Public Overrides Property TableDB() As DataTable
        Get
            Return MyBase.TableDB
        End Get
        Set(ByVal value As DataTable)
            MyBase.TableDB = value
            If Not (value Is Nothing) Then
                Dim irows As Integer = value.Rows.Count
            End If
        End Set
    End Property


    ''' <summary>
    ''' Order matters here. Column names must be added before CreateHistoryDBTable, and the count
    ''' list must be refreshed before SetLanguageColumns reads it.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Dim LocalScale As ScalesTypes = ScalesTypes.Common
        ' Runs Common (0), Scale1 (1) and Scale2 (2), which gives 12 names from "Common_Weight" to
        ' "Scale2_NumOfWeights".
        Do Until LocalScale > ScalesTypes.Scale2
            For i As Integer = 0 To m_listStrScaleTableColumnsSuffix.Count - 1
                m_strListDBTableColumnsNames.Add(LocalScale.ToString & m_listStrScaleTableColumnsSuffix(i))
            Next
            LocalScale += 1
        Loop
        ' Clearing first keeps exactly one entry on repeated initialisation, since
        ' SetLanguageColumns reads only index 0.
        m_listIntNOFColumnsPerScaleMode.Clear()
        m_listIntNOFColumnsPerScaleMode.Add(m_listStrScaleTableColumnsSuffix.Count * ScalesTypes.TotalScales + 1)
        m_strListOrganiseColumnsToIgnore.AddRange(New String() {"GROWTHDAY"})
        CreateHistoryDBTable()
        SetLanguageColumns()
    End Sub


    ''' <summary>
    ''' Copies the data of the record read from the datalogger to the m_objHistoryRecord(of type ScaleHistoryRecordData)
    ''' declared in each history table and then queued to be written into DB
    ''' </summary>
    ''' <param name="data_direction">receipt/transmit</param>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Declared once, before the loop, so the read position carries on from one record to the
        ' next through the whole block.
        Dim index As Integer = 0
        For i As Integer = 0 To m_intNofRecordsInBlock - 1
            'read the record data from the m_objHistoryRecord and set it into the queue for writing into DB
            Try
                ' A fresh instance per record also gives a fresh ControllerScaleData array. Arrays
                ' are reference types, so without this, records already queued would share one
                ' array.
                m_objHistoryRecord = New ScaleHistoryRecordData(ScalesTypes.TotalScales - 1)
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, index)
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, index)
                ' The buffer holds Scale1 and then Scale2 before the common block, even though
                ' Common is index 0 of the array.
                For j As ScalesTypes = ScalesTypes.Scale1 To ScalesTypes.Scale2
                    GetScaleData(m_objHistoryRecord.ControllerScaleData(j), index)
                Next
                GetScaleData(m_objHistoryRecord.ControllerScaleData(ScalesTypes.Common), index)
            Catch ex As Exception
                Utilities.WriteErrorToFile("HistoryScale", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString)
            End Try

            Try
                ' Tracks the index of the last record handled in this block.
                m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
                m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            Catch ex As Exception
                Utilities.DisposeObject(m_objHistoryRecord)
                Utilities.WriteErrorToFile("HistoryScale", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString)
                ' Rethrows as a plain Exception that carries the original text but not the
                ' original type.
                Throw New Exception(ex.ToString)
            End Try

            Utilities.DisposeObject(m_objHistoryRecord)
        Next
    End Sub


    ''' <summary>
    ''' Always decodes with fromDevice, whatever direction CopyData was given. Fields are read in
    ''' the order Uniformity, NumOfWeights, Weight, DailyGain, and index advances past each one.
    ''' </summary>
    Private Sub GetScaleData(ByRef OutputRecordData As ControllerScaleHistoryData, ByRef index As Integer)
        Try
            Utilities.ElementConverterA(conv_buf, OutputRecordData.Uniformity, DataDirection.fromDevice, index)
            Utilities.ElementConverterA(conv_buf, OutputRecordData.NumOfWeights, DataDirection.fromDevice, index)
            Utilities.ElementConverterA(conv_buf, OutputRecordData.Weight, DataDirection.fromDevice, index)
            Utilities.ElementConverterA(conv_buf, OutputRecordData.DailyGain, DataDirection.fromDevice, index)
        Catch ex As Exception
            Utilities.WriteErrorToFile("HistoryScale", "GetScaleData", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' The column count comes from the header texts, not from the DataTable, so the grid shows
        ' only as many columns as there are headers.
        m_intTableTotalColumns = m_strListLanguageColumnsNames.Count
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' Works on a copy so that removing RecordIndex for display leaves the stored table whole.
        Dim dt As DataTable = m_dtObjTableDB.Copy()
        dt.Columns.Remove("RecordIndex")
        dg_table.Copy(dt.Copy)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Try
            ' Header i is applied to grid column i, so the header order must match the order of
            ' the table's columns.
            For i As Integer = 0 To m_intTableTotalColumns - 1
                dg_display.TheDataGrid.Columns(i).HeaderText = m_strListLanguageColumnsNames.Item(i)
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next
            dg_display.TheDataGrid.ReadOnly = True
            ' The first column stays in view while the other columns scroll.
            dg_display.TheDataGrid.Columns(0).Frozen = True
            dg_display.TheDataGrid.Columns(0).DividerWidth = 3
            Return True
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message, "Scale History::DisplayDataGridVer1")
            Return False
        End Try

    End Function

    Protected Overrides Sub SetLanguageColumns()
        m_strListLanguageColumnsNames.Clear()
        m_strKeyListLanguageColumnsNames.Clear()
        ' Looks up keys "ScaleHistoryColumnsHeader_BroNew0" through
        ' "ScaleHistoryColumnsHeader_BroNew12".
        For i As Integer = 0 To m_listIntNOFColumnsPerScaleMode(0) - 1
            m_strListLanguageColumnsNames.Add(CStr(Language.Item(m_listStrMultiLanguageFileColumnsKey(0) & i)))
        Next
        m_strKeyListLanguageColumnsNames.Add(m_strTableName, m_strListLanguageColumnsNames)
    End Sub

    Protected Overrides Sub AddReceivedRecordToDB()
        ' Takes exactly one queued record per call.
        m_objQueueRecord = m_objRecordsQueue.Dequeue
        'add record scale info to DB
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        m_objTableRecordToAdd("GrowthDay") = CType(m_objQueueRecord, ScaleHistoryRecordData).GrowthDay
        m_objTableRecordToAdd("RecordIndex") = CType(m_objQueueRecord, ScaleHistoryRecordData).RecordIndex
        ' Val turns the cell value back into a number for the list of added indexes.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        Dim ControllerScale As ControllerScaleHistoryData
        ' Three decimals by default and two for pounds.
        Dim weight_format As String = "{0:0.000}"
        If (weight_unit = WeightUnits.lb) Then
            weight_format = "{0:0.00}"
        End If
        ControllerScale = CType(m_objQueueRecord, ScaleHistoryRecordData).ControllerScaleData(ScalesTypes.Common)
        ' For example, a raw Weight of 1500 becomes 1.5 before the unit conversion, which shows as
        ' "1.500" if the value comes back unchanged. DailyGain is signed, so a raw -25 gives
        ' -0.025.
        m_objTableRecordToAdd(ScalesTypes.Common.ToString & "_Weight") = String.Format(weight_format, WeightToViewNoFormat(ControllerScale.Weight / 1000))
        m_objTableRecordToAdd(ScalesTypes.Common.ToString & "_DailyGain") = String.Format(weight_format, WeightToViewNoFormat(ControllerScale.DailyGain / 1000))
        m_objTableRecordToAdd(ScalesTypes.Common.ToString & "_Uniformity") = ControllerScale.Uniformity
        m_objTableRecordToAdd(ScalesTypes.Common.ToString & "_NumOfWeights") = ControllerScale.NumOfWeights

        Dim LocalScale As ScalesTypes = ScalesTypes.Scale1
        ' Same mapping as for Common, repeated for Scale1 and Scale2.
        Do Until LocalScale > ScalesTypes.Scale2
            ControllerScale = CType(m_objQueueRecord, ScaleHistoryRecordData).ControllerScaleData(LocalScale)
            m_objTableRecordToAdd(LocalScale.ToString & "_Weight") = String.Format(weight_format, WeightToViewNoFormat(ControllerScale.Weight / 1000))
            m_objTableRecordToAdd(LocalScale.ToString & "_DailyGain") = String.Format(weight_format, WeightToViewNoFormat(ControllerScale.DailyGain / 1000))
            m_objTableRecordToAdd(LocalScale.ToString & "_Uniformity") = ControllerScale.Uniformity
            m_objTableRecordToAdd(LocalScale.ToString & "_NumOfWeights") = ControllerScale.NumOfWeights
            LocalScale += 1
        Loop
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)
    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        'copy datagrid's datatable - for further changes specific to the Scale chart only
        Dim dt As New DataTable
        ' The chart works on its own copy of the grid's table, so chart-specific changes leave the
        ' grid untouched.
        dt = dg_table.GetDataTable.Copy

        m_objChart = New Chart(dt, form_title, file_path, Me.TableCaption, 15, 0)
        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = False   'don't display the red 'update' message on superimposed chart
        m_objChart.AxisYInterval = 0    'auto
        m_objChart.InitializeChart()
        m_objChart.ShowChart()
        ' Columns 1, 5 and 9 are moved to the secondary Y axis after the chart is shown.
        m_objChart.SetYAxisType(Dundas.Charting.WinControl.AxisType.Secondary, New Integer() {1, 5, 9}) 'secondary axe for the weight and daily gain
        Return True
    End Function

End Class
