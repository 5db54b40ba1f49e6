''' <summary>
''' FeedType_Both (3) equals FeedType_Female Or FeedType_Male numerically.
''' </summary>
Public Enum MIXING_FEED_TYPE As Byte
    FeedType_None = 0
    FeedType_Female = 1
    FeedType_Male = 2
    FeedType_Both = 3
    FeedType_Erase = 4
    ' Auger directions of the Platinum Pro mixing table (PlatinumPro), in the order of its Mixing_Feed_Type combo.
    None = FeedType_None
    Forward = FeedType_Female
    Reverse = FeedType_Male
    Recovery = FeedType_Both
End Enum
