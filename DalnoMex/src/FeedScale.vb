''' <summary>
''' Byte-backed; only 0 and 1 have named members.
''' </summary>
Public Enum FeedScale As Byte
    NO = 0
    YES = 1
    ' Names the 4.09 ScaleLayout (Controller409Tables) uses.
    NONE = NO
    FEEDSCALE = YES
End Enum
