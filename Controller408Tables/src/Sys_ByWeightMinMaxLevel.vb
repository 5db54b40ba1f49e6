' Reuses the inherited by-weight min/max level table, changing only the fifth parameter name,
' after base setup, to a new cycle-time name.
Imports DalnoMex
Public Class Sys_ByWeightMinMaxLevel
    Inherits Controller_403_Tables.Sys_ByWeightMinMaxLevel
    Public Sub New()
        MyBase.New()

    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_listStrParamsNames.RemoveAt(4)
        m_listStrParamsNames.Insert(4, "MinMaxLevelByWeightSetPointCycleTimeNew")
    End Sub
End Class
