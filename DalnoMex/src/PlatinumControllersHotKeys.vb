''' <summary>
''' Integer hot key codes 0 to 15, where Scales shares 3 with ScalesAndFeed and ZoneInlet shares 10
''' with EggRoom.
''' </summary>
Public Enum PlatinumControllersHotKeys As Integer
    TemperatrueAndHumidity = 0
    CurveStatus = 1
    CurtainsPosition = 2
    ScalesAndFeed = 3
    Scales = 3
    LightStatus = 4
    AnalogOutputStatus = 5
    WaterAndFeedStatus = 6
    AirStatus = 7
    FeedBin = 8
    StirFan = 9
    EggRoom = 10
    ZoneInlet = 10
    FeedScale = 11
    Natural = 12
    EggRoomPro = 13
    EggCounter = 14
    WaterMeter = 15
End Enum
