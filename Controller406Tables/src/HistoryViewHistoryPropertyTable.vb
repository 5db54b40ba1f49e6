' Defines the history-property table for the history view; its constructor only gives the base
' history-property table its command ID and table name.
Imports SolnoLio

Public Class HistoryViewHistoryPropertyTable
    Inherits HistoryPropertyBaseTable

    '=========================================================================================================
    Public Sub New()
        MyBase.new()

        Me.m_intTableCommandID = TableCommandID.REPORTS_HISTORY_VIEW_HISTORY_PROPERTY
        Me.m_strTableName = "HistoryViewTableProperty"

    End Sub
    '=========================================================================================================
End Class
