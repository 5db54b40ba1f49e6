''' <summary>
''' Byte-backed; NO is 0, the default value.
''' </summary>
Public Enum NaturalVent As Byte
    NO = 0
    LEVEL = 1
    PROG = 2
    ' Names the PlatinumPro tables use.
    NORMAL = NO
    [STATIC] = PROG
End Enum
