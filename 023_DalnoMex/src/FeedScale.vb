''' <summary>
''' Byte-backed; only 0 and 1 have named members.
''' </summary>
Public Enum FeedScale As Byte
    NO = 0
    YES = 1
End Enum
