''' <summary>
''' Reuses the feed-day light table layout under its own command ID.
''' </summary>
Public Class LightForNoFeedDays
    Inherits Controller_405_Tables.LightForFeedDays

    Sub New()
        m_intTableCommandID = &H26
    End Sub
End Class
