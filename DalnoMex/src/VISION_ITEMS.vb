''' <summary>
''' Use as index to KeyDic in control_frame.ini file only!!
''' </summary>
''' <remarks>Do  not falow the same order as in other tables</remarks>
Public Enum VISION_ITEMS
    ''' <summary>
    ''' do not change this order with the order in the excisting table pleas.
    ''' </summary>
    ''' <remarks></remarks>
    TunFan1
    ''' <summary>
    ''' TunFan1 is 0, so TunFanN is N - 1 and TunFan20 is 19.
    ''' </summary>
    TunFan2
    TunFan3
    TunFan4
    TunFan5
    TunFan6
    TunFan7
    TunFan8
    TunFan9
    TunFan10
    TunFan11
    TunFan12
    TunFan13
    TunFan14
    TunFan15
    TunFan16
    TunFan17
    TunFan18
    TunFan19
    TunFan20

    ''' <summary>
    ''' ExsFanN is N + 19: ExsFan1 = 20 and ExsFan20 = 39.
    ''' </summary>
    ExsFan1
    ExsFan2
    ExsFan3
    ExsFan4
    ExsFan5
    ExsFan6
    ExsFan7
    ExsFan8
    ExsFan9
    ExsFan10
    ExsFan11
    ExsFan12
    ExsFan13
    ExsFan14
    ExsFan15
    ExsFan16
    ExsFan17
    ExsFan18
    ExsFan19
    ExsFan20

    StirFan

    ''' <summary>
    ''' HeatN is N + 40: Heat1 = 41 and Heat16 = 56.
    ''' </summary>
    Heat1
    Heat2
    Heat3
    Heat4
    Heat5
    Heat6
    Heat7
    Heat8
    Heat9
    Heat10
    Heat11
    Heat12
    Heat13
    Heat14
    Heat15
    Heat16

    Fogger1
    Fogger2
    Fogger3
    Fogger4

    RadHeat1
    RadHeat2

    CoolPad1
    CoolPad2

    ''' <summary>
    ''' Curtain1 is 65 here, while MainScreenParametersKeys.Curtain_1_Position is 87, so these
    ''' indices cannot be used as keys there.
    ''' </summary>
    Curtain1
    Curtain2
    Curtain3
    Curtain4
    Curtain5
    Curtain6
    Curtain7
    Curtain8
    Curtain9
    Curtain10
    Curtain11
    Curtain12

    TunCurtain1
    TunCurtain2

    Inlet1
    Inlet2

    Feed
    Water
    weight_f
    weight_m

    Silo1
    Silo2
    Silo3

    Alarm
    WindDir
    WindSpeed
    InTemp
    OutTemp
    InHum
    OutHum
    Press
    WindChill
    TargetPress
    TargetTemp
    Light1
    Light2
    Light3
    Light4
    Light5
    Light6
    ''' <summary>
    ''' Flush is 105, the last index. An item appended after it leaves every existing index
    ''' unchanged.
    ''' </summary>
    Flush
End Enum
