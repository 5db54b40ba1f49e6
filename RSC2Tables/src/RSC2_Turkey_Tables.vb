Namespace Global.RSC2_Turkey_Tables.Control

    ''' <summary>
    ''' Flock table of the turkey model: the breeder flock table whose scales weigh poults, female
    ''' (PulF) or male (PulM).
    ''' </summary>
    Public Class Flock
        Inherits RSC2_Tables.FlockBreeder

        Public Sub New()
            m_byteFirstScaleType = RSC2_Tables.MainScreen.eScaleType.PulF
        End Sub
    End Class

End Namespace
