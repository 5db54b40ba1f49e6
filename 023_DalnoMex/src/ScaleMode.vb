Public Enum ScaleMode
    ''' <summary>
    ''' SEXED is 0, so an unset ScaleMode is SEXED, not UN_KNOWN.
    ''' </summary>
    SEXED
    MIXED
    UN_KNOWN
End Enum
