Public Class LightForNoFeedDaysNew
    Inherits LightForFeedDaysNew
    Public Sub New()
        ' Set before InitializeTable runs, which reads it to pick the no-feed caption.
        m_intTableCommandID = 206 'not from feed

    End Sub
End Class
