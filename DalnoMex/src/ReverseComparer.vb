''' <summary>
''' Reverses the order of a wrapped IComparer by swapping its arguments. With no comparer, it
''' negates x.CompareTo(y), or uses y.CompareTo(x) when only y is IComparable, and throws
''' ArgumentException when neither argument is.
''' </summary>
Public Class ReverseComparer
    Implements IComparer

    Private comparer As IComparer

    Public Sub New()
    End Sub

    Public Sub New(ByVal comparer As IComparer)
        Me.comparer = comparer
    End Sub

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
        If comparer Is Nothing Then
            If TypeOf x Is IComparable Then
                Return -DirectCast(x, IComparable).CompareTo(y)
            ElseIf TypeOf y Is IComparable Then
                Return DirectCast(y, IComparable).CompareTo(x)
            Else
                Throw New ArgumentException("Neither argument supports the IComparable interface")
            End If
        Else
            Return comparer.Compare(y, x)
        End If
    End Function
End Class
