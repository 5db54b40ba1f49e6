''' <summary>
''' Values are implicit from IDLE = 0, so inserting a member renumbers every later state.
''' </summary>
Public Enum MainScreenTableReadProcessStates As Integer
    IDLE
    'start the process
    SET_NEXT_CONTROLLER_TO_READ

    PREPARE_READ
    READ_MAIN_SCREEN
    READ_NEXT_BLOCK
    READ_OK

    RELOAD_CONTROLLER_DATA
    CHECK_ALARM_SIRAN
    AUTO_COLLECT_CHECK
    COLLECT_MAIN_SCREEN
    UPDATE_VISION

    '*** load controller state change and wait to user
    '5 sec*3
    TRY_RECONNECT
    'NUM_RECONNECT_STATES *** if failed user complete password
    RECONNECTING
    ''' <summary>
    ''' RECONNECT_OK and RECONNECT_FAILED are the two outcomes that follow RECONNECTING.
    ''' </summary>
    RECONNECT_OK
    RECONNECT_FAILED
    '***
    'load process has ended OK to continue
    '   wait to user response
    '       has no response in 4 minute guard and re read the controller

    READING
    READ_ERROR

    PARSING_MAIN_SCREEN_DATA_ERROR
    UNKNOWN_CONTROLLER_VERSION

    DONE
    '*** basic step done ok check to continue process
    CONTINUE_PROCESS
    STOP_READ
    '    wait for user and go to stop process
    '       user can press play and move to CONTINUE_PROCESS

    'wait for user hang up
    SAVE_LOAD_IN_PROCESS
    UNKNOWN_ERROR

    NETWORK_FAILURE
    WAIT_FOR_NETWORK_TO_RECOVER

    TERMINATE_CYROTIX

    ' What a controller of CyroTix gives back from ReadAndDisplayMainScreenData.
    DisplayTable = READ_OK
    ReadMainScreenSucceeded = READ_OK
    ReadTableFailed = READ_ERROR
    ReadMainScreenFailed = READ_ERROR
    ReadMainScreenDisplayFailed = PARSING_MAIN_SCREEN_DATA_ERROR
    DisplayCommunicationError = NETWORK_FAILURE
    ' Names the Platinum controller class (CyroTix cControl_PlatinumPro) uses.
    DataDisplayed = READ_OK
    WAITING = READ_ERROR
    EXCEPTIONError = UNKNOWN_ERROR
    DisplayDataException = PARSING_MAIN_SCREEN_DATA_ERROR
    DoneAndSignature_Changed = RELOAD_CONTROLLER_DATA
End Enum
