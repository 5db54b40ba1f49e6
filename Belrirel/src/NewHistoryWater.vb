''' <summary>
''' Water history on table command ID 85; builds its table after setting the ID.
''' </summary>
Public Class NewHistoryWater
    Inherits SolnoLio.PlatinumHistoryWater

    Public Sub New()

        MyBase.New()

        m_intTableCommandID = 85

        CreateHistoryDBTable()

    End Sub

End Class
