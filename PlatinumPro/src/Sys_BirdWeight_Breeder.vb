''' <summary>
''' Set point of the breeder bird weights.
''' </summary>
Public Class Sys_BirdWeight_Breeder
    Inherits BirdWeightBreeder
End Class
