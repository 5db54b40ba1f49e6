' Reports a fixed controller index of 24 instead of a value read from the controller.
Imports DalnoMex
Imports SolnoLio

Public Class HistoryLast24Index
    Inherits DayHistoryTablesIndex


    Public Overrides ReadOnly Property CurrentControllerTableIndex As Long
        Get
            Return 24
        End Get


    End Property

End Class
