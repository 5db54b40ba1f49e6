' Stores two Single totals that are read and written through a one-based default indexer. They are
' converted to or from the conversion buffer only when the table version is 6, and the grid
' overrides are empty.
Imports SolnoLio
Imports DalnoMex

Imports DalnoMex.Utilities
Public Class FeedCon
    Inherits cTable
    Private total_inv_silo(1) As Single
    Public Sub New()


        m_intTableCommandID = 131
    End Sub
    ''' <summary>
    ''' Index 1 maps to slot 0 and index 2 to slot 1; any other index falls outside the two-element
    ''' array and raises an index exception.
    ''' </summary>
    Default Public Property [TotalFeedInv](ByVal index As Integer) As Single
        Get
            Return total_inv_silo(index - 1)
        End Get
        Set(ByVal Value As Single)

            total_inv_silo(index - 1) = Value
        End Set
    End Property


    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        If Me.Table_Version = 6 Then

            CopyDataVer6(data_direction)
        End If

    End Sub

    Private Sub CopyDataVer6(ByVal data_direction As DalnoMex.DataDirection)
        ' Slot 0 is converted before slot 1, with one shared index that starts at 1.
        Dim index As Integer = 1
        ElementConverter(conv_buf, total_inv_silo(0), data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, total_inv_silo(1), data_direction, index, Me.IsBigEndian)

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
