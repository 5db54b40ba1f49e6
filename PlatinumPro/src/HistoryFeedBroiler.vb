''' <summary>
''' Feed history of the broiler models from memory version 17.
''' </summary>
Public Class HistoryFeedBroiler
    Inherits Ralsator.HistoryFeed
End Class
