' Stores sixteen LPC bytes for table command 125 and exposes them by one-based number through the
' default Item property. CopyData copies all sixteen between the array and conv_buf, using
' positions 1 to 16, only while Table_Version is 1. Numbers outside 1 to 16 show a message box
' instead of reading the array.
Imports System.Windows.Forms

Public Class LpcVersion
    Inherits SolnoLio.cTable

#Region "Properties Section"
    Private lpc(15) As Byte
    ''' <summary>Returns the value of the LPC</summary>
    ''' <param name="index">LPC Number 1 to 16</param>
    ''' <remarks>Read only value
    ''' If index not between 1 to 16 the default message shown.</remarks>
    Default Public ReadOnly Property Item(ByVal index As Integer) As Byte
        Get
            ' The upper limit follows lpc.Length, so resizing the array moves it. For example,
            ' index 16 reads lpc(15), while 0 and 17 fall to the message.
            If index > 0 And index < lpc.Length + 1 Then
                Return lpc(index - 1)
            Else
                MessageBox.Show("No lpc " & index)
                ' False converts to the Byte 0, so callers cannot tell an out-of-range number from
                ' a stored 0.
                Return False
            End If
        End Get
    End Property
#End Region

    Public Sub New()
        m_intTableCommandID = 125
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)

        'for every lpc
        For i As Integer = 0 To 15
            'used by cInput
            DalnoMex.Utilities.ElementConverter(conv_buf, lpc(i), data_direction, i + 1)
        Next

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
    End Sub

    Public Overrides Sub UpdateStruct( _
        ByRef dg_table As DalnoMex.datagridTable, _
        ByRef dg_display As DalnoMex.datagridDisplay, _
        Optional ByRef AbortTransmit As Boolean = False)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub

End Class
