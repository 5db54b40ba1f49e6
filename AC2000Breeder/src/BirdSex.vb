''' <summary>
''' Two-way choice between birds of the male sex (0) and the female sex (1).
''' </summary>
Public Enum BirdSex
    Male
    Female
End Enum
