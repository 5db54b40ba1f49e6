''' <summary>
''' Byte yes or no flag, with NO 0 and YES 1.
''' </summary>
Public Enum IS_NATURAL As Byte
    NO = 0
    YES
End Enum
