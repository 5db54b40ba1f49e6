''' <summary>
''' Scale history of memory versions up to 23, as HistoryScalesBroNew.
''' </summary>
Public Class HistoryScales
    Inherits HistoryScalesBroNew
End Class
