' Another empty subclass of CAbstractCO2Calibration, with no fields or methods.
Option Explicit On
Imports SolnoLio
Imports DalnoMex

Public Class CCO2CalibrationVer2
    Inherits CAbstractCO2Calibration

End Class
