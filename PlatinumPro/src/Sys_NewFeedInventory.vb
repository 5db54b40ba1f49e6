''' <summary>
''' Set point of the feed inventory: the quantity of each silo, as Singles after the header byte.
''' Entry 0 is kept apart from the silos 1 to NumberOfSilos, as SystemParameters reads them from 1.
''' </summary>
Public Class Sys_NewFeedInventory
    Inherits cPlatinumProTable

    Private m_sngArrayQuantity(4) As Single

    Public Sub New()
        m_intTableCommandID = 146
    End Sub

    Default Public Property Item(ByVal index As Integer) As Single
        Get
            Return m_sngArrayQuantity(index)
        End Get
        Set(value As Single)
            m_sngArrayQuantity(index) = value
        End Set
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        If m_intNumberOfSilos + 1 > m_sngArrayQuantity.Length Then ReDim Preserve m_sngArrayQuantity(m_intNumberOfSilos)
        m_intTotalTableDataSize = 4 * m_intNumberOfSilos
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)
        For intSilo As Integer = 1 To m_intNumberOfSilos
            ElementConverterA(conv_buf, m_sngArrayQuantity(intSilo), data_direction, index)
        Next
    End Sub

End Class
