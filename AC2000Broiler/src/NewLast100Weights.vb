' Turns a controller's buffer of recent scale readings into a four-column grid and chart, with two
' columns per scale. CopyData reads two blocks, each holding 128 raw weights followed by a
' write-position byte. For each scale whose position is nonzero, SortWeightsReads builds a
' newest-first list of positive readings, stores it under that scale and raises the shared row
' count. ConvertDataFromStructureToDataTable then writes each list into its scale's counter and
' weight columns. PrepareGridForDisplay labels and formats those columns, and LoadChart plots a
' copy of the filled table.
Imports DalnoMex
Imports SolnoLio
Imports ZalviNo

Public Class NewLast100Weights
    Inherits cAC2000Table

#Region "VARIABLES"

    ''' <summary>
    ''' Newest-first converted weights for each scale, filled by SortWeightsReads and read by
    ''' LoadScaleWeighsRadToGrid; a scale whose write position was zero gets no entry.
    ''' </summary>
    Private m_listIntWeightsReads As New SortedList(Of SCALES, List(Of Single))
    ''' <summary>
    ''' Write position of each scale's ring buffer as received; zero means no readings, and it gates
    ''' both list building and grid loading.
    ''' </summary>
    Private m_intScalesIndexes(1) As Byte

    ''' <summary>
    ''' Only this many slots are walked, so of the 128 buffered slots the 28 oldest relative to the
    ''' write position are not read.
    ''' </summary>
    Private Const NOF_READ As Byte = 100
    Private Const READ_BUFFER_SIZE As Byte = 128

    ''' <summary>
    ''' Grid columns for each scale: scale 1 uses columns 0 and 1, scale 2 uses columns 2 and 3,
    ''' matching the four columns set by SetRowsAndColsNum.
    ''' </summary>
    Private m_intWeightCounterColumn(1) As Byte
    Private m_intWeightReadsColumn(1) As Byte

#End Region

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 76
        struct_size = 2

        m_intRecordSize = struct_size
        m_boolUseGraph = True

        m_intWeightCounterColumn(SCALES.SCALE_1) = 0
        m_intWeightReadsColumn(SCALES.SCALE_1) = 1
        m_intWeightCounterColumn(SCALES.SCALE_2) = 2
        m_intWeightReadsColumn(SCALES.SCALE_2) = 3

    End Sub


    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' One buffer serves both scales; scale 1's readings are sorted into their list before the
        ' second loop overwrites them.
        Dim WeightsReads(READ_BUFFER_SIZE - 1) As Short
        Dim dummy As Int32 = 1
        Try

            For i As Integer = 0 To READ_BUFFER_SIZE - 1
                ElementConverter(conv_buf, WeightsReads(i), data_direction, dummy, IsBigEndian)
            Next

            ' The position byte follows its 128 readings in the stream, so the read order here is
            ' the wire layout.
            ElementConverter(conv_buf, m_intScalesIndexes(SCALES.SCALE_1), data_direction, dummy, IsBigEndian)
            If m_intScalesIndexes(SCALES.SCALE_1) > 0 Then
                SortWeightsReads(WeightsReads, SCALES.SCALE_1)
            End If

            For i As Integer = 0 To READ_BUFFER_SIZE - 1
                ElementConverter(conv_buf, WeightsReads(i), data_direction, dummy, IsBigEndian)
            Next
            ElementConverter(conv_buf, m_intScalesIndexes(SCALES.SCALE_2), data_direction, dummy, IsBigEndian)
            If m_intScalesIndexes(SCALES.SCALE_2) > 0 Then
                SortWeightsReads(WeightsReads, SCALES.SCALE_2)
            End If
        Catch ex As Exception
            ' Any conversion or sorting failure, including adding a scale key that is already
            ' stored, is rethrown with this table's name in front.
            Throw New Exception("Last 100 weight, CopyData:" & vbNewLine & ex.ToString)
        End Try
    End Sub

    Private Sub SortWeightsReads(WeightsReads() As Short, Scale As SCALES)
        Dim weights_list As New List(Of Single)
        Dim ind As Byte
        Dim counter As Byte
        ' The walk starts at the slot before the index and moves back toward slot 0, then
        ' wraps from there to 127. With index 3 and slots 2, 1, 0 holding 1500, 0, 1450,
        ' the list gets 1.5 and 1.45 before view conversion.
        ind = (m_intScalesIndexes(Scale) - 1)
        counter = 1
        Do While (counter <= NOF_READ)
            ' Masking with 127 keeps any start position inside the 128 slots: position 200 starts
            ' at slot 199 And 127 = 71. Zero or negative slots are skipped, so a list may hold
            ' fewer than 100 weights.
            If WeightsReads(ind And 127) > 0 Then
                ' Raw values are divided by 1000 before unit conversion, so 1500 becomes 1.5.
                weights_list.Add(WeightToViewNoFormat(WeightsReads(ind And 127) / 1000))
            End If
            If ind = 0 Then
                ind = READ_BUFFER_SIZE
            End If
            ind -= 1
            counter += 1
        Loop

        ' The row count becomes the longer of the two scales' lists, so the grid fits both.
        If weights_list.Count > m_intTableTotalRows Then
            m_intTableTotalRows = weights_list.Count
        End If
        ' SortedList.Add throws if this scale already has a list, and CopyData's catch rewraps
        ' that error.
        m_listIntWeightsReads.Add(Scale, weights_list)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        ' With no readings on either scale, the user is told and the grid is not set up.
        If m_intTableTotalRows = 0 Then
            MessageBox.Show(Language.Item("NoHistoryToView"), My.Application.Info.ProductName, _
                                        MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return False
        End If
        'set the grid
        dg_display.TheDataGrid.ReadOnly = True
        For i As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        dg_display.TheCaption.RightToLeft = Windows.Forms.RightToLeft.No
        If CType(Language, MyCol).CurrentSelectedLanguage = Lang.HE Then
            dg_display.TheCaption.RightToLeft = Windows.Forms.RightToLeft.Yes
        End If

        dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("AC2_Last_100_Weight_Count1").ToString
        dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("Scale") & " 1"
        dg_display.TheDataGrid.Columns(2).HeaderText = Language.Item("AC2_Last_100_Weight_Count2").ToString
        dg_display.TheDataGrid.Columns(3).HeaderText = Language.Item("Scale") & " 2"

        dg_display.TheDataGrid.ReadOnly = True
        ' Counters are shown as whole numbers and weights with three decimals.
        dg_display.ColumnFormat(0) = "{0:0}"
        dg_display.ColumnFormat(1) = "{0:0.000}"
        dg_display.ColumnFormat(2) = "{0:0}"
        dg_display.ColumnFormat(3) = "{0:0.000}"
        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If m_intTableTotalRows = 0 Then
            Exit Sub
        End If

        LoadScaleWeighsRadToGrid(dg_table, SCALES.SCALE_1)
        LoadScaleWeighsRadToGrid(dg_table, SCALES.SCALE_2)

    End Sub

    Private Sub LoadScaleWeighsRadToGrid(ByRef dg_table As datagridTable, _
                                         scale As SCALES)
        Dim cur_row As Short = 0, start_count As Short = 100
        ' Without this check the lookup below would throw, because no list is stored for a scale
        ' whose position was zero.
        If m_intScalesIndexes(scale) = 0 Then
            Return
        End If

        start_count = CShort(m_listIntWeightsReads(scale).Count)
        For cur_row = 0 To m_listIntWeightsReads(scale).Count - 1
            ' Row 0 holds the newest weight and the highest number: a list of 3 gets counters 3,
            ' 2, 1.
            dg_table(cur_row, m_intWeightCounterColumn(scale), -1) = start_count
            dg_table(cur_row, m_intWeightReadsColumn(scale), -1) = m_listIntWeightsReads(scale)(cur_row)
            start_count -= 1
        Next

    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, file_path As String, _
                           form_title As String) As Boolean
        Dim temp_table As New DataTable
        ' The chart works on a copy made by DataTable.Copy, so the grid's own table is left as it
        ' is.
        temp_table = CType(dg_table.GetDataTable.Copy(), DataTable)
        m_objChart = New ZalviNo.Chart(temp_table, form_title, file_path, TableCaption, _
                                           table_index.Last100Weight, 0)
        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = False
        m_objChart.ShowUpToMax = True
        m_objChart.InitializeChart()
        m_objChart.ShowChart()
        Return True
    End Function

End Class
