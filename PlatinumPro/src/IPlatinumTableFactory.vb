' Contract for building a cTable from a table preferences object.
#Region " Imports "
Imports SolnoLio

#End Region

Public Interface IPlatinumTableFactory
    Function CreateTable(ByVal TablePreferncesSet As Object) As cTable

End Interface
