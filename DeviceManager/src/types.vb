''' <summary>
''' Shared IO enumerations and records, where NONE equals Relay (0) and structIOAttribute is the
''' per-IO row returned by DeviceMap and IOMap.
''' </summary>
Public Enum RELAY_CARD
    Manual
    Auto
End Enum
Public Enum enumIOType As Byte
    Relay = 0
    AnalogOutput = 1
    ALL = 2
    NONE = Relay
End Enum

Public Structure structDeviceAttibute
    Public DeviceID As Integer
    Public IONumber As Integer
End Structure
Public Structure structIOAttribute
    Public DeviceGroupName As String
    Public DeviceID As DalnoMex.DeviceID
    Public IONumber As Integer
    Public IOState As IO_STATE
    Public IOMode As RELAY_MODE
    Public CardType As CARD_TYPE
    Public IOStatus As DeviceStatus
End Structure
