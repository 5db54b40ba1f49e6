''' <summary>
''' Daily minimum, average and maximum of the CO2 level.
''' </summary>
Public Class HistoryCO2
    Inherits cMinMaxAvgHistoryTable

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 139
        m_strColumnsKey = "PP_His_CO2"
        m_strTableName = "CO2"
    End Sub

End Class
