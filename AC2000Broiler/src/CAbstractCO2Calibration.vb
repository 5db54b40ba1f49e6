''' <summary>
''' Declares an abstract base with no members for the CO2 calibration classes.
''' </summary>
Public MustInherit Class CAbstractCO2Calibration
   
End Class
