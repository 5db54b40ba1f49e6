''' <summary>
''' Time reference points, with alias names sharing values, and hour/minute/second selectors.
''' </summary>
Public Enum REFERENCE_TIME
    Now
    Midnight
    Noon
    Customize
    LAST_COLLECTION_TIME = Customize
    NEXT_DAY = Midnight
    NEXT_NOON = Noon
End Enum

Public Enum Time_Part
    Hour
    Minute
    Seconds
End Enum
