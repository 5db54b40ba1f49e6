''' <summary>
''' Daily minimum, average and maximum of the house temperature.
''' </summary>
Public Class HistoryTemperature
    Inherits cMinMaxAvgHistoryTable

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 83
        m_strColumnsKey = "PP_His_Temperature"
        m_strTableName = "Temperature"
    End Sub

End Class
