Public Enum SmartType As Byte
    [Controller_Smart_4C] = 2
    [Controller_Smart_4CV] = 3
    [Controller_Smart_6C] = 4
    [Controller_Smart_6CV] = 5
    [Controller_Smart_8C] = 6
    [Controller_Smart_8CV] = 7
    [Controller_Smart_10D] = 8
    [Controller_Smart_10DV] = 9
    ' Names the Smart tables (Smart) use for these models: COND_n_KIND and LINE_(n+2) are the plain
    ' and V code of the model with 2n relays (Smart ReceiveOnce).
    COND_2_KIND = Controller_Smart_4C
    LINE_4 = Controller_Smart_4CV
    COND_3_KIND = Controller_Smart_6C
    LINE_5 = Controller_Smart_6CV
    COND_4_KIND = Controller_Smart_8C
    LINE_6 = Controller_Smart_8CV
    COND_5_KIND = Controller_Smart_10D
    LINE_7 = Controller_Smart_10DV
    HOOD_FLOOR_HOOD_4 = Controller_Smart_4C
    HOOD_FLOOR_HOOD_8 = Controller_Smart_8C
    SMART_10__SMART_14 = Controller_Smart_10D
    ' Other models the Smart tables test for; none shares a code with the models above.
    Smart_2 = 10
    Smart_5_2
    Smart_5_4
    ' The Smart settings table tests for the same three fan-by-speed models under three sets of
    ' names: reading the buffer (Snail, Snake, Italy), building the grid (Smart_2, Smart_5_2,
    ' Smart_5_4) and writing it back (Smart2, Smart2plus, SmartVariFan).
    Snail = Smart_2
    Snake = Smart_5_2
    Italy = Smart_5_4
    Smart2 = Smart_2
    Smart2plus = Smart_5_2
    SmartVariFan = Smart_5_4
    Smart_3
    SMART3
    Smart_3_Yaad
    Smart_4
    Smart_4_2
    Smart_4_Ver_3
    Smart_Agres
    Smart_C4
    Smart_I4
    Smart_Cooling
    Smart_Heating
    Smart_Valley
    SMART_16
    Cascade
    CL99
    SS_V3
    DC_Smart
    DiffSmart
    GENERAL
    GENERAL_P
    SOLAR
    SOLAR_P
    VENT
    VENT_P
    SHUTTERS
    SHUTTERS_CF
    SHUTTERS_NEW
    WATER_PAD
    WATER_PAD_NEW
    AIR_COOLED_NEW
    DUAL_Drive
    DUAL_Drive_NEW
    THREE_STEPS
    THREE_STEPS_NEW
    CONDENSER_SM16
    CONNDENSER_SM8PF
    CONDENSER_UNIT
    OPTIMA
    UNIT
    UNIT_CONTROL
    UNIT_CONTROL_PF
    INTERCOOLER
    SM1024WithCurtain
    SN3200
    SM4000
    Fmezzanin
    FmezzaninHybrid
    ''' <summary>
    ''' NONE takes 255, the highest Byte, well clear of the model values 2 to 9.
    ''' </summary>
    NONE = 255
End Enum
