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
End Enum
