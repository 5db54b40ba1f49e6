''' <summary>
''' Daily minimum, average and maximum of the ammonia level.
''' </summary>
Public Class HistoryAmmonia
    Inherits cMinMaxAvgHistoryTable

    Public Sub New()
        MyBase.New()
        m_strColumnsKey = "PP_His_Ammonia"
        m_strTableName = "Ammonia"
    End Sub

End Class
