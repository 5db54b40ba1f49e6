''' <summary>
''' Values 0 to 4 match SWITCHED_CARD_TYPE, which adds CURRENT_SENSE = 5.
''' </summary>
Public Enum RelayCardType As Byte
    NONE = 0
    NO = 1
    NC = 2
    WINCH = 3
    EMERGENCY = 4
    Relay8 = EMERGENCY
    ' Names the Ralsator tables use.
    NoCard = NONE
    ResetCard = NO
    DateTimeCard = NC
    NA = WINCH
    GeneralCard = EMERGENCY
    OFF_ON = NO
    ON_OFF = NC
    OPEN_CLOSE = WINCH
    BoosterCard_Emer_2DIFF = EMERGENCY
    RelayCard = NO
    OFF_ON_auto = 5
    ON_OFF_auto = 6
    ' Names the Belrirel tables use: card type codes 1 to 5, and the emergency card of slots 7 and 8.
    CARD_1 = NO
    CARD_2 = NC
    CARD_3 = WINCH
    CARD_4 = EMERGENCY
    CARD_5 = OFF_ON_auto
    PH4_AirLFNR = EMERGENCY
    BI_2_8_25_IN_3 = EMERGENCY
End Enum

''' <summary>
''' OFF and _ON are 0 and 1, AUTO_OFF and AUTO_ON are 2 and 3.
''' </summary>
Public Enum RelayStatus As Byte
    OFF = 0
    _ON = 1
    AUTO_OFF = 2
    AUTO_ON = 3
    FAULT = 4
    NOT_EXIST = 5
    ' Names the Ralsator tables use.
    ON_ = _ON
    RELAY_ON = _ON
    Manual = 6
    ON_Manual = 7
    MANUAL_ON = ON_Manual
    OVER_CURRENT = 8
    On_OVER_CURRENT = 9
    Manual_OVER_CURRENT = 10
    PULSE_OFF = 11
    RESERVE_3 = 12
    ' Names the Belrirel tables use.
    AUTO = AUTO_ON
    workIn_On = AUTO_ON
    CLOSE = _ON
    MANUAL_CLOSE = ON_Manual
    MANUAL_OPEN = Manual
    NOT_USED = NOT_EXIST
    ERROR_STATE = FAULT
End Enum

Public Enum RelayTestStaus
    IDLE
    FINISH
    READ_OK
    READ_FAILED
    READ_TABLE
End Enum

Public Enum SWITCHED_CARD_TYPE As Byte
    NOT_AVIALBLE = 0
    NORMALY_OPEN = 1
    NORMALY_CLOSE = 2
    WINTCH = 3
    EMERGENCY = 4
    CURRENT_SENSE = 5
    ' Names the Ralsator tables use.
    No_Card = NOT_AVIALBLE
    EMERGENCY_CARD = EMERGENCY
    HIGH_CURRENT_CARD = CURRENT_SENSE
    MISC_CARD = 6
    LOW_CURRENT_CARD = 7
    ' Name the 4.06 relay current table (Controller406Tables) uses for the current sensing card.
    EXPANDED_RELAY_SWITCH = CURRENT_SENSE
End Enum
