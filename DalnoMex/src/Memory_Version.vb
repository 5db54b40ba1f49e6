''' <summary>
''' Integer memory versions, where each VERn equals n and VER0, though declared last, is 0. The
''' later names are aliases, so several names share one number: R22B, PRE_R31, Ver_22 and VER22 are
''' all 22, and PRE_R20 is 0. Because duplicates compare equal, a check such as version &gt;= R25
''' acts as version &gt;= 25. Turning a value back into text may give any of its names. The
''' Broiler_864 entries, 38 to 41, lie above VER30 and have no VERn twin.
''' </summary>
Public Enum Memory_Version As Integer
    VER1 = 1
    VER2 = 2
    VER3 = 3
    VER4 = 4
    VER5 = 5
    VER6 = 6
    VER7 = 7
    VER8 = 8
    VER9 = 9
    VER10 = 10
    VER11 = 11
    VER12 = 12
    VER13 = 13
    VER14 = 14
    VER15 = 15
    VER16 = 16
    VER17 = 17
    VER18 = 18
    VER19 = 19
    VER20 = 20
    VER21 = 21
    VER22 = 22
    VER23 = 23
    VER24 = 24
    VER25 = 25
    VER26 = 26
    VER27 = 27
    VER28 = 28
    VER29 = 29
    VER30 = 30
    VER0 = 0
    ' Names the PlatinumPro tables use.
    v6_50 = VER6
    ' Release names the PlatinumPro hot keys use.
    PRE_R20 = VER0
    R22B = VER22
    R23 = VER23
    R25 = VER25
    PRE_R31 = VER22
    Ver_22 = VER22
    Ver_18 = VER18
    ' Names the Platinum controller class (CyroTix cControl_PlatinumPro) uses.
    PlatinumPro_Ver_3 = VER3
    PlatinumPro_Ver_4 = VER4
    PlatinumPro_Ver_5 = VER5
    PlatinumPro_Ver_6 = VER6
    PlatinumPro_Ver_7 = VER7
    PlatinumPro_Ver_8 = VER8
    PlatinumPro_Ver_11 = VER11
    PlatinumPro_Ver_15 = VER15
    PlatinumPro_Ver_16 = VER16
    PlatinumPro_Ver_17 = VER17
    PlatinumPro_Ver_18 = VER18
    PlatinumPro_Ver_19 = VER19
    PlatinumPro_Ver_20 = VER20
    PlatinumPro_Ver_21 = VER21
    PlatinumPro_Ver_22 = VER22
    PlatinumPro_Ver_23 = VER23
    PlatinumPro_Ver_24 = VER24
    PlatinumPro_Ver_25 = VER25
    VER4X = VER4
    Ver_1 = VER1
    Ver_11 = VER11
    Ver_16 = VER16
    Ver_17 = VER17
    Ver_23 = VER23
    Version_010 = VER10
    Version_17_parameter = VER17
    Version_25 = VER25
    Version_7 = VER7
    Broiler_864_038_SetpointsMinimum = 38
    Broiler_864_039_NoCo2InBroilers = 39
    ' Names the Platinum controller class (CyroTix cControl_PlatinumPro) uses.
    Broiler_864_040_AmoniaOnTempSensor_P3 = 40
    Broiler_864_041_FeedAreaOnTempSensor_P3 = 41
End Enum
