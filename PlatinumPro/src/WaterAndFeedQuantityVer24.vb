''' <summary>
''' Reuses the WaterAndFeedVer24 table unchanged, setting only its command ID, 216.
''' </summary>
Public Class WaterAndFeedQuantityVer24
Inherits PlatinumPro.WaterAndFeedVer24
    Sub New()
        m_intTableCommandID =216
    End Sub

End Class
