''' <summary>
''' Byte line types starting at 1, with MULTI_LINE as 2.
''' </summary>
Public Enum RFS6_TYPES As Byte
    RFS6_SINGLE_LINE = 1
    RFS6_MULTI_LINE
End Enum
