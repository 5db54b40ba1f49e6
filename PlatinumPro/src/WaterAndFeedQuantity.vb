''' <summary>
''' Water and feed quantities of memory versions up to 3, as WaterAndFeedQuantityNew.
''' </summary>
Public Class WaterAndFeedQuantity
    Inherits WaterAndFeedQuantityNew
End Class
