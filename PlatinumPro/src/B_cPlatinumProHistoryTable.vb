''' <summary>
''' Columns the scale histories keep out of the column reordering (GROWTHDAY), and whether the
''' table is a history (False for the history-view item selection, which is no record list).
''' </summary>
Partial Public Class cPlatinumProHistoryTable
    Protected m_strListOrganiseColumnsToIgnore As New List(Of String)
    Public Property IsHistoryTable As Boolean = True
    Protected m_boolReadTableSizeFromController As Boolean
End Class
