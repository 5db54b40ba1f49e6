' Reuses the 403 temperature and humidity table as it is, except that wind chill display is
' switched on after base initialization.
Imports DalnoMex

Public Class HK_TempAndHumidity
    Inherits Controller_403_Tables.HK_TempAndHumidity

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Add Wind Chill to temperature
        m_boolShowWindChill = True

    End Sub


End Class
