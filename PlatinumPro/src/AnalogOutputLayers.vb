''' <summary>
''' Analog output installation of the layers models: the 4.06 analog output table.
''' </summary>
Public Class AnalogOutputLayers
    Inherits Controller_406_Tables.AnalogOutput
End Class
