''' <summary>
''' Mortality history from PlatinumHistoryMortality, using table command ID 89.
''' </summary>
Public Class NewHistoryMortality
    Inherits SolnoLio.PlatinumHistoryMortality

    Public Sub New()

        MyBase.New()

        m_intTableCommandID = 89

    End Sub

End Class
