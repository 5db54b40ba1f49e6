''' <summary>
''' Relay current settings: the 4.06 table.
''' </summary>
Public Class RelayCurrentBase
    Inherits Controller_406_Tables.RelayCurrent
End Class
