''' <summary>
''' Heater history named "Heaters", using table command ID 90.
''' </summary>
Public Class NewHistoryHeaters
    Inherits SolnoLio.PlatinumHistoryHeaters

    Public Sub New()
        MyBase.New("Heaters", True)
        m_intTableCommandID = 90
    End Sub

End Class
