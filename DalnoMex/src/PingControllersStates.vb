''' <summary>
''' Integer ping process states numbered from IDLE 0 to DONE 6.
''' </summary>
Public Enum PingControllersStates As Integer
    IDLE = 0
    START
    SET_NEXT_CONTROLER_PING_TARGET
    PING_CONTROLLER
    PING_CONTROLLER_OK
    PING_CONTROLLER_FAILED
    DONE
End Enum
