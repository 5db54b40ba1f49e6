' Reuses all of HistoryAlarmIndex's initialisation and index reading and changes only the command
' ID.
Imports DalnoMex
Imports SolnoLio
Imports DalnoMex.Utilities
Public Class HistoryEventIndex
    Inherits HistoryAlarmIndex
    Public Sub New()


        m_intTableCommandID = 92

    End Sub
End Class
