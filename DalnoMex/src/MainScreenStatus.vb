''' <summary>
''' OK ==> reading sucesfully and write in on controlelrs
''' FAILED==> cant read the main screen
''' </summary>
''' <remarks>in the future can be add more options</remarks>
Public Enum MainScreenTableStatus
    ''' <summary>
    ''' OK is 0, so an unset MainScreenTableStatus reads as success.
    ''' </summary>
    OK

    ErrorReadingRecieveOnce
    ErrorReadingMainScreen

    UnkonownError
End Enum

''' <summary>
''' semaphore automat that using in main screen and search controller process
''' </summary>
''' <remarks></remarks>
Public Enum MainScreenStatus
    ''' <summary>
    ''' IDLE is 0, the value of an unassigned MainScreenStatus field.
    ''' </summary>
    IDLE
    RUNNING
    DONE_OK
    DONE_FAILED
    VALIDATE_CONTROLLERS
    FREEZE

    ''' <summary>
    ''' The alarm states are consecutive: 6, 7 and 8, in step order.
    ''' </summary>
    START_READ_ALARMS
    READING_ALARMS
    READ_ALARMS_DONE

    NETWORK_FAILURE
    COMMUNICATION_FAILURE
    SEARCH_CONTROLLERS
    REQUEST_TO_DISCONNECT
    REQUEST_TO_DISCONNECT_BY_USER

End Enum
