' Keeps the parent table's setup unchanged, because InitializeTable only passes both arguments to
' the base version.
Imports SolnoLio, DalnoMex
Imports DalnoMex.Utilities

Public Class GoldPlug
    Inherits Ralsator.GoldPlug

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    End Sub
End Class
