''' <summary>
''' The members of BasePlatinumController that name 017 PlatinumPro types; built with
''' cControl_PlatinumPro once 017 compiles.
''' </summary>
Partial Public Class BasePlatinumController

    ''' <summary>
    ''' Reads the controller's active alarms into activeAlarms (the family overrides it).
    ''' </summary>
    Public Overridable Function ReadActiveAlarms(ByRef activeAlarms As PlatinumPro.ActiveAlarm)
        Return False
    End Function

End Class
