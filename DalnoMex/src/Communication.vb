''' <summary>
''' Enumerations for request kinds, send-to-all checks, transport results and why a house joins or
''' leaves collection.
''' </summary>
Public Enum RequestType
    INSPECT_PASSWORD = 1
    SKIP_PASSWORD = 2
    ATTENTION_ALL = 254
End Enum

Public Enum SendToAllOptions
    DenySendToAll
    CheckSetup
    CheckRelays
    CheckProcesor
    SendToAll
End Enum

Public Enum TrasportDataStatus
    TrasportData_OK
    TrasportData_FAILED
End Enum

Public Enum ReasonsForChangingHouseCollectState
    ''' <summary>
    ''' NONE is 0, the default of an unset variable.
    ''' </summary>
    NONE
    Remove_ControllerNotFoundInScan
    Remove_ByUserFromCollectForm
    Add_ControllerReFoundInScan
    Add_ByUserFromCollectForm
    Add_NewConroller
    Add_ByDefault
End Enum
