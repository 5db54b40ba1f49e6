' Holds two Single humidity values that are exposed read-only by a zero-based default indexer and
' converted to or from the conversion buffer when the table version is 1. The grid overrides are
' empty, and PrepareGridForDisplay returns the default False.
Imports SolnoLio
Imports DalnoMex
Imports DalnoMex.Utilities
Public Class ServiceHumidity
    Inherits cTable
    Private hum(1) As Single
    Public Sub New()
        m_intTableCommandID = 76

    End Sub

    ''' <summary>
    ''' Valid indexes are 0 and 1; any other index raises an index exception.
    ''' </summary>
    Default Public ReadOnly Property HumidityService(ByVal index As Integer) As Single
        Get
            Return hum(index)

        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If

    End Sub


    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        ' hum(0) is converted first, then hum(1), from one index that starts at 1.
        Dim index As Integer = 1
        ElementConverter(conv_buf, hum(0), data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, hum(1), data_direction, index, Me.IsBigEndian)
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

    End Function

    Public Overrides Sub SetRowsAndColsNum()

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)


    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)


    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)


    End Sub
End Class
