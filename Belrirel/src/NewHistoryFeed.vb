''' <summary>
''' Feed history from PlatinumHistoryFeed, using table command ID 86.
''' </summary>
Public Class NewHistoryFeed
    Inherits SolnoLio.PlatinumHistoryFeed

    Public Sub New()

        MyBase.New()

        m_intTableCommandID = 86

    End Sub

End Class
