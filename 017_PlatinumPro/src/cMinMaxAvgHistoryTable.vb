''' <summary>
''' Daily history of one measure: each record is the minimum, average and maximum of a day, and
''' the grid shows one row per day from the first day to display.
''' </summary>
Public Class cMinMaxAvgHistoryTable
    Inherits Ralsator.cHisTable

    Public Structure MinMaxAvg_Struct
        Dim Min As Single
        Dim Avg As Single
        Dim Max As Single
    End Structure

    Private Const RECORD_SIZE As Integer = 12
    Protected m_strColumnsKey As String

    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = True
        select_last_row = True
        struct_size = RECORD_SIZE
        m_intRecordSize = RECORD_SIZE
    End Sub

    Public ReadOnly Property DayRecord(ByVal index As Integer) As MinMaxAvg_Struct
        Get
            Return _historyData.Item(index)
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        For intByte As Integer = 1 To BytesToRead Step RECORD_SIZE
            Dim objRecord As New MinMaxAvg_Struct
            ElementConverterA(conv_buf, objRecord.Min, data_direction, index)
            ElementConverterA(conv_buf, objRecord.Avg, data_direction, index)
            ElementConverterA(conv_buf, objRecord.Max, data_direction, index)
            _historyData.Add(objRecord)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        For i As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(i).HeaderText = Language(m_strColumnsKey & i)
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        dg_display.TheDataGrid.ReadOnly = True
        dg_display.TheDataGrid.Columns(0).Frozen = True
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = _historyData.Count
        m_intTableTotalColumns = 4
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        For i As Integer = 0 To _historyData.Count - 1
            Dim objRecord As MinMaxAvg_Struct = _historyData.Item(i)
            dg_table.AddData(_firstDayToDisplay + i, i, 0)
            dg_table.AddData(objRecord.Min, i, 1)
            dg_table.AddData(objRecord.Avg, i, 2)
            dg_table.AddData(objRecord.Max, i, 3)
        Next
    End Sub

End Class
