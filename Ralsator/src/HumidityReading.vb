''' <summary>
''' Keeps two humidity readings as Single values for table command 76, read by zero-based index
''' through the default HumidityRead property. InitializeTable must run before CopyData or
''' HumidityRead, because only it allocates the array. Until then, both would fail on a Nothing
''' array.
''' </summary>
Public Class HumidityReading
    Inherits SolnoLio.cPlatinumTable

#Region "Properties Section"
    Protected m_arrayIntHumidityRead() As Single
    ''' <summary>Array of humidity data</summary>
    ''' <value>Index 0 to 1</value>
    ''' <returns>Humidity data value</returns>
    ''' <remarks> value is read only</remarks>
    Default Public ReadOnly Property HumidityRead(ByVal index As Integer) As Single
        Get
            Return m_arrayIntHumidityRead(index)
        End Get
    End Property
#End Region

    Public Sub New()
        m_intTableCommandID = 76
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Upper bound 1 gives indices 0 and 1. Calling InitializeTable again replaces the array
        ' with a fresh one of zeros, since ReDim has no Preserve.
        ReDim m_arrayIntHumidityRead(1)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        For i As Integer = 0 To m_arrayIntHumidityRead.Length - 1
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_arrayIntHumidityRead(i), data_direction, 1)
        Next
    End Sub

End Class
