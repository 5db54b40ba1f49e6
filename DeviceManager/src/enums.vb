''' <summary>
''' Enumerations for relay card kind, IO on/off state, connection status and relay operating mode.
''' </summary>
Public Enum CARD_TYPE
    NOT_AVIALBLE = 0
    NORMALY_OPEN
    NORMALY_CLOSE
    WINTCH
    EMERGENCY
    CURRENT_SENSE
End Enum
Public Enum IO_STATE
    IO_Off = 0
    IO_On = 1
    IO_NotConnect = 2
    ENABLE = IO_On
End Enum

Public Enum DeviceStatus
    Connected = 0
    Disconnected
End Enum

Public Enum RELAY_MODE As Byte
    Manual = 0
    Auto = 1

End Enum
