
''' <summary>
''' House dimensions (installation), in the order of DalnoMex.HouseDimention: center height,
''' second height, base length and total area. LevelsOfVentilation takes it as a related table
''' and divides the air capacity by GetArea for the chill range.
''' </summary>
Public Class HouseDimensions
    Inherits cPlatinumTable

    Private m_sngDimensions(HouseDimention.TotalArea) As Single

    Public Sub New()
        ' No file fixes the house dimensions' command: 120 is a choice (README).
        m_intTableCommandID = 120
        _ShowColumnsHeader = False
    End Sub

    Public ReadOnly Property GetArea() As Single
        Get
            Return m_sngDimensions(HouseDimention.TotalArea)
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        For i As Integer = 0 To m_sngDimensions.Length - 1
            ElementConverterA(conv_buf, m_sngDimensions(i), data_direction, index)
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = m_sngDimensions.Length
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        For i As Integer = 0 To m_sngDimensions.Length - 1
            dg_table.AddData(Language("HouseDimention_" & CType(i, HouseDimention).ToString), i, 0)
            dg_table.AddData(m_sngDimensions(i), i, 1)
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        Return True
    End Function

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        For i As Integer = 0 To m_sngDimensions.Length - 1
            m_sngDimensions(i) = CSng(dg_table(i, 1))
        Next
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
    End Sub
End Class
