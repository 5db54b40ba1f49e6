''' <summary>
''' Set point of the feed scale program.
''' </summary>
Public Class Sys_FeedScale
    Inherits FeedScaleProgram
End Class
