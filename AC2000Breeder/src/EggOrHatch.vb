''' <summary>
''' Two-way choice between eggs (Eggs, 0) and hatches (Hatches, 1).
''' </summary>
Public Enum EggOrHatch
    Eggs
    Hatches
End Enum
