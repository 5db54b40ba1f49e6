' Stores two Single scale references that are read and written through a zero-based default
' indexer and converted to or from the conversion buffer for table version 1. The constructor also
' sets the inherited header and send flags, and the grid overrides are empty.
Imports DalnoMex
Imports SolnoLio
Imports DalnoMex.Utilities
Public Class ScaleReference
    Inherits cTable


    Private scale_reference(1) As Single

    Public Sub New()
        m_intTableCommandID = 79

        _ShowColumnsHeader = False
        enable_send_to = True

    End Sub
    ''' <summary>
    ''' Zero-based, so only 0 and 1 are valid, and 2 raises an index exception; this differs from
    ''' the one-based FeedCon indexer.
    ''' </summary>
    Default Public Property Item(ByVal index As Integer) As Single
        Get
            Return scale_reference(index)
        End Get
        Set(ByVal value As Single)
            scale_reference(index) = value
        End Set
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        ' Element 0 is converted before element 1, from one shared index that starts at 1.
        Dim index As Integer = 1
        ElementConverter(conv_buf, scale_reference(0), data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, scale_reference(1), data_direction, index, Me.IsBigEndian)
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
