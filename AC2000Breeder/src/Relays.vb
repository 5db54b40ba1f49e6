''' <summary>
''' Numbers each relay function with a one-byte code. NONE through WATER_LINE10 run consecutively
''' from 0 to 84. They are written in hex up to AUGER1 (&amp;H46, 70) and in decimal from AUGER2
''' (71) onward, giving heaters, fans, coolers, foggers, curtain open/close pairs, extra systems,
''' tunnel, inlet, feeder, light, augers, an alarm and water lines each their own number. AS_RELAY_1
''' follows at &amp;H55 (85), and AS_RELAY_40 is set to &amp;HA2 (162) with no named codes between
''' them; every value must fit a Byte.
''' </summary>
Public Enum Relays As Byte
    NONE = &H0
    HEAT1 = &H1
    HEAT2 = &H2
    HEAT3 = &H3
    HEAT4 = &H4
    HEAT5 = &H5
    HEAT6 = &H6
    TUN_FAN1 = &H7
    TUN_FAN2 = &H8
    TUN_FAN3 = &H9
    TUN_FAN4 = &HA
    TUN_FAN5 = &HB
    TUN_FAN6 = &HC
    TUN_FAN7 = &HD
    TUN_FAN8 = &HE
    EXH_FAN1 = &HF
    EXH_FAN2 = &H10
    EXH_FAN3 = &H11
    EXH_FAN4 = &H12
    EXH_FAN5 = &H13
    EXH_FAN6 = &H14
    EXH_FAN7 = &H15
    EXH_FAN8 = &H16
    EXH_FAN9 = &H17
    EXH_FAN10 = &H18
    STIRFAN1 = &H19
    STIRFAN2 = &H1A
    STIRFAN3 = &H1B
    STIRFAN4 = &H1C
    STIRFAN5 = &H1D
    STIRFAN6 = &H1E
    STIRFAN7 = &H1F
    STIRFAN8 = &H20
    STIRFAN9 = &H21
    STIRFAN10 = &H22
    STIRFAN11 = &H23
    STIRFAN12 = &H24
    STIRFAN13 = &H25
    STIRFAN14 = &H26
    STIRFAN15 = &H27
    COOL1 = &H28
    COOL2 = &H29
    COOL3 = &H2A
    COOL4 = &H2B
    COOL_PAD1 = &H2C
    COOL_PAD2 = &H2D
    COOL_PAD3 = &H2E
    COOL_PAD4 = &H2F
    FOGGER1 = &H30
    FOGGER2 = &H31
    FOGGER3 = &H32
    FOGGER4 = &H33
    CURT1_Op = &H34
    CURT1_Cl = &H35
    CURT2_Op = &H36
    CURT2_Cl = &H37
    CURT3_Op = &H38
    CURT3_CL = &H39
    CURT4_OP = &H3A
    CURT4_CL = &H3B
    EXT_SYS1 = &H3C
    EXT_SYS2 = &H3D
    EXT_SYS3 = &H3E
    EXT_SYS4 = &H3F
    TUNNEL_OP = &H40
    TUNNEL_CL = &H41
    INLET_OP = &H42
    INLET_CL = &H43
    FEEDER = &H44
    LIGHT = &H45
    AUGER1 = &H46
    AUGER2 = 71
    ALARM_NC = 72
    WATER_MAIN = 73
    WATER_BYPASS = 74
    WATER_LINE1 = 75
    WATER_LINE2 = 76
    WATER_LINE3 = 77
    WATER_LINE4 = 78
    WATER_LINE5 = 79
    WATER_LINE6 = 80
    WATER_LINE7 = 81
    WATER_LINE8 = 82
    WATER_LINE9 = 83
    WATER_LINE10 = 84
    AS_RELAY_1 = &H55
    AS_RELAY_40 = &HA2
End Enum
