' Holds one pointer integer per scale, read with command 78 and decoded from conv_buf.
' Last_100_Weights reads this table first and uses its two values to decide whether to request the
' weights and how many rows to show.
Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio
Public Class WeightPointer
    Inherits cAC2000Table
    Private weight_pointer_array(1) As Integer

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 78
    End Sub
    ''' <summary>
    ''' Default indexer over the two pointers; an index other than 0 or 1 shows a message box, and
    ''' Get then returns 0.
    ''' </summary>
    Default Public Property Item(ByVal i As Integer) As Integer
        Get
            Try
                Return weight_pointer_array(i)

            Catch ex As Exception
                MessageBox.Show(ex.Message, "WeightPointer::Property Item")
            End Try

        End Get
        Set(value As Integer)
            Try
                weight_pointer_array(i) = value

            Catch ex As Exception
                MessageBox.Show(ex.Message, "WeightPointer::Property Item")
            End Try
        End Set
    End Property
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        If Table_Version = 1 Then
            CopyDataVer1(data_direction)

        End If

    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim stm_index As Integer = 1
        Try


            Dim i As Integer
            ' Decodes scale 1's pointer and then scale 2's, starting at stm_index 1 like the
            ' weights table.
            For i = 0 To weight_pointer_array.Length - 1
                Utilities.ElementConverter(conv_buf, weight_pointer_array(i), data_direction, stm_index, IsBigEndian)
            Next


        Catch ex As Exception

            MessageBox.Show(ex.Message, "WeightPointer::CopyDataVer1")

        End Try


    End Sub
End Class
