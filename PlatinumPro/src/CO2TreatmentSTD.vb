''' <summary>
''' CO2 treatment (STD models). No file of the repository gives its buffer layout, so the table keeps
''' the empty grid of cPlatinumTable.
''' </summary>
Public Class CO2TreatmentSTD
    Inherits cPlatinumProTable
End Class
