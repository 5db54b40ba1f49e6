' Reuses WaterAndFeedNew's table layout unchanged, changing only the command ID to 216.
Imports System.Runtime.CompilerServices
Imports DalnoMex

Public Class WaterAndFeedQuantityNew
    Inherits WaterAndFeedNew

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 216
    End Sub
End Class
