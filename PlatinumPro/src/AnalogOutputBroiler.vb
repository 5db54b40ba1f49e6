''' <summary>
''' Analog output installation of the broiler models: the 4.06 analog output table.
''' </summary>
Public Class AnalogOutputBroiler
    Inherits Controller_406_Tables.AnalogOutput
End Class
