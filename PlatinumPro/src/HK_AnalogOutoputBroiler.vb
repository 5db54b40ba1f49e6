''' <summary>
''' Hot key status of the analog outputs: the 4.06 table.
''' </summary>
Public Class HK_AnalogOutoputBroiler
    Inherits Controller_406_Tables.HK_AnalogOutoput
End Class
