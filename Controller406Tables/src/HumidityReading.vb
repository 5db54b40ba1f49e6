''' <summary>
''' Runs the inherited table setup, then gives the humidity reading array a fresh, zeroed three-slot
''' Single array.
''' </summary>
Public Class HumidityReading
    Inherits Ralsator.HumidityReading

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        ' The base setup runs first, so the new array assigned below is the one left in place
        ' after setup.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Single(2) gives three readings, at indexes 0 to 2.
        m_arrayIntHumidityRead = New Single(2) {}
    End Sub

End Class
