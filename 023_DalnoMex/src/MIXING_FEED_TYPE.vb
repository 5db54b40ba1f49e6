''' <summary>
''' FeedType_Both (3) equals FeedType_Female Or FeedType_Male numerically.
''' </summary>
Public Enum MIXING_FEED_TYPE As Byte
    FeedType_None = 0
    FeedType_Female = 1
    FeedType_Male = 2
    FeedType_Both = 3
    FeedType_Erase = 4
End Enum
