''' <summary>
''' Feed history of the AC2000 models.
''' </summary>
Public Class HistoryFeedAC20003G
    Inherits Ralsator.HistoryFeed
End Class
