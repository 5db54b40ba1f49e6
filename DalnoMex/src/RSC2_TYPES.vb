''' <summary>
''' Byte production types 10 to 12, where the RSC2 names alias BROILER and BREEDER.
''' </summary>
Public Enum RSC2_TYPES As Byte
    BROILER = 10
    BREEDER = 11
    TURKEY = 12
    RSC2BROILER = BROILER
    RSC2BREEDER = BREEDER
End Enum
