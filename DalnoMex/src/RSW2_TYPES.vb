''' <summary>
''' Byte production types running from GP 1 to BREEDER 4.
''' </summary>
Public Enum RSW2_TYPES As Byte
    GP = 1
    BROILER
    PIG
    BREEDER
End Enum
