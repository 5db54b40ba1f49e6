''' <summary>
''' Feed history of the breeder models from memory version 17.
''' </summary>
Public Class HistoryFeedBreeder
    Inherits Ralsator.HistoryFeed
End Class
