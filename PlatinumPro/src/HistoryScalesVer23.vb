''' <summary>
''' Scale history of the Pro and AC2000 models at memory version 23, as HistoryScalesBroNew.
''' </summary>
Public Class HistoryScalesVer23
    Inherits HistoryScalesBroNew
End Class
