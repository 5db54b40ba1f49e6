''' <summary>
''' Network_Failure_Detected is 0, so it is the default state.
''' </summary>
Public Enum NetworkRecoverState
    Network_Failure_Detected
    Try_To_Reconnect
    Connected
    Done
    Abort
End Enum

''' <summary>
''' Use in the RCP icons and other icons and UI!
''' </summary>
''' <remarks>In generic becuse uswd everythere</remarks>
Public Enum NetworkStateIcons
    ''' <summary>
    ''' Offline_icon is 0, so it is the value of an unset field.
    ''' </summary>
    Offline_icon
    Transmiting_icon
    Error_icon
    Connected_icon
    Reciving_icon
    Disconnected_icon
End Enum
