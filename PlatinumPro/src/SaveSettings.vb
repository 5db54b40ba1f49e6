' Sets up a table with command ID 48 and hidden column headers.
Imports DalnoMex
Public Class SaveSettings
    Inherits cPlatinumProTable
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 48
        _ShowColumnsHeader = False

    End Sub

End Class
