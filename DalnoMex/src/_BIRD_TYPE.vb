''' <summary>
''' Bird sex as a byte: female is 0 and male is 1.
''' </summary>
Public Enum _BIRD_TYPE As Byte
    BirdType_Female = 0
    BirdType_Male
End Enum
