' Holds 122 alarm status bytes that are converted to or from the conversion buffer only when the
' table version is 1, and reads them back through a one-based default indexer. Any other version
' leaves the array as it was, and the grid-display overrides do nothing.
Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio
Imports DalnoMex.Utilities
Public Class AlarmStatus
    Inherits cTable


    Private alarm_status(121) As Byte

    Public Sub New()


        m_intTableCommandID = 96

    End Sub
    Default Public ReadOnly Property [Status](ByVal index As Integer) As Object
        Get
            ' Valid indexes are 1 to 122 and map to array slot index-1, so 1 reads slot 0 and 122
            ' reads slot 121; 0 or 123 shows a message box and returns an Integer 0.
            If index > 0 And index < 123 Then
                Return alarm_status(index - 1)
            Else
                MessageBox.Show("No alarm status " & index)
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
        Dim index As Integer = 1
        ' Slots are converted in ascending order, 0 through 121, from one index variable that
        ' starts at 1.
        For i = 1 To 122
            ElementConverter(conv_buf, alarm_status(i - 1), data_direction, index, Me.IsBigEndian)
        Next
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
