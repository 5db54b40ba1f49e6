''' <summary>
''' Event history table; its table name makes AddReceivedRecordToDB use event message keys.
''' </summary>
Public Class HistoryEvents
    Inherits HistoryAlarms
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 91
        m_strTableName = "Table Of Events"
        m_dtObjTableDB.TableName = m_strTableName
    End Sub
End Class
