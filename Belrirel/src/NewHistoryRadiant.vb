''' <summary>
''' Heater history named "Radiant Heaters", using table command ID 72.
''' </summary>
Public Class NewHistoryRadiant
    Inherits SolnoLio.PlatinumHistoryHeaters

    Public Sub New()
        MyBase.New("Radiant Heaters", True)
        m_intTableCommandID = 72
    End Sub

End Class
