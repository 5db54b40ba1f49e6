''' <summary>
''' Daily minimum, average and maximum of the humidity.
''' </summary>
Public Class HistoryHumidity
    Inherits cMinMaxAvgHistoryTable

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 84
        m_strColumnsKey = "PP_His_Humidity"
        m_strTableName = "Humidity"
    End Sub

End Class
