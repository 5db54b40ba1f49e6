' Holds eight bytes that are converted to or from the conversion buffer for table version 1 and
' read through a one-based default indexer. The grid overrides are empty, and
' PrepareGridForDisplay reports True.
Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio
Imports DalnoMex.Utilities
Public Class LpcVersion
    Inherits cTable
    Private lpc(7) As Byte

    Public Sub New()


        m_intTableCommandID = 127

    End Sub
    Default Public ReadOnly Property Item(ByVal index As Integer) As Byte
        Get
            ' Valid indexes are 1 to 8 and map to slots 0 to 7; for example, 8 reads slot 7, while
            ' 0 or 9 shows a message box and returns 0.
            If index > 0 And index < 9 Then
                Return lpc(index - 1)
            Else
                MessageBox.Show("No lpc " & index)
                Return 0
            End If
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If

    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        ' The eight bytes are converted in slot order, 0 to 7, from one index that starts at 1.
        Dim index As Integer = 1
        For i = 0 To 7
            ElementConverter(conv_buf, lpc(i), data_direction, index, Me.IsBigEndian)
        Next
    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Return True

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
