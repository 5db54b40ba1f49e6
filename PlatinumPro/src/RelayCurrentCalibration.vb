''' <summary>
''' Sets up a table with command ID 48 and visible column headers.
''' </summary>
Public Class RelayCurrentCalibration
    Inherits cPlatinumProTable
    Public Sub New()
        MyBase.new
        m_intTableCommandID = 48
        _ShowColumnsHeader = True

    End Sub

End Class
