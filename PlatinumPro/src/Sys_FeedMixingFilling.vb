''' <summary>
''' Set point of the feed scale program with advanced feed: the feed mixing and filling table.
''' </summary>
Public Class Sys_FeedMixingFilling
    Inherits FeedMixingFilling
End Class
