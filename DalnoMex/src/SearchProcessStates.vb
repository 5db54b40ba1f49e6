''' <summary>
''' Integer search process states numbered from IDLE 0 through LOAD_CONTROLLER_FAILED 12 to DONE 13,
''' taking the values in declared order.
''' </summary>
Public Enum SearchProcessStates As Integer
    IDLE
    'start the process
    START

    PING_CONTROLLERS_PROCESS

    SET_NEXT_CONTROLER_TO_LOAD
    GET_VERSION
    READ_SIGNATURE
    READ_SYSTEM_PROPERTY
    INITIALIZE_CONTROLLER
    CHECK_PASSWORD
    ASK_PASSWORD_FROM_USER

    LOAD_CONTROLLER_CONFIGURATION
    LOAD_CONTROLLER_SUCCEDD
    LOAD_CONTROLLER_FAILED

    DONE

End Enum
