''' <summary>
''' Scale types of a 4.09 scale channel (ScaleLayout). Codes 3 to 6 are the silo (feed bin) scales,
''' as the 4.09 tables test them; 1 and 2 carry no name in the tables.
''' </summary>
Public Enum Installed_Scales As Byte
    NONE = 0
    FEED_BIN_1 = 3
    FEED_BIN_2 = 4
    FEED_BIN_3 = 5
    FEED_BIN_4 = 6
    FEED_SCALE = 7
End Enum
