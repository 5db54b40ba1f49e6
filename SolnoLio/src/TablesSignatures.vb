''' <summary>
''' Allocates a byte buffer whose upper bound is the base table's total data size and returns it
''' unchanged through Data.
''' </summary>
Public Class TablesSignatures
    Inherits cEmptyTable

    Protected m_Signatures() As Byte

    Sub New()
        MyBase.New()
        ReDim m_Signatures(Me.m_intTotalTableDataSize)

    End Sub

    Public ReadOnly Property Data As Byte()
        Get
            Return Me.m_Signatures
        End Get
    End Property
End Class
