''' <summary>
''' Combined kinds such as IS_RELAY_OR_ANALOG_OUT (5) are values of their own, not bit combinations.
''' </summary>
Public Enum OutputDeviceTypeIs As Byte
    NONE = 0
    IS_DEVICE
    IS_RELAY
    IS_ANALOG_OUT
    IS_TEMPERATURE_ZONE
    IS_RELAY_OR_ANALOG_OUT
    IS_ANALOG_OUT_OR_COMM
    IS_RELAY_ANALOG_OUT_OR_COMM
End Enum

Public Enum InputDeviceTypeIs As Byte
    NONE = 0
    IS_DIGITAL_IN
    IS_ANALOG_IN
    IS_SCALE
End Enum

''' <summary>
''' The IO kind held in byte 3 of a DeviceID. None (0) marks an ID with no device.
''' </summary>
Public Enum DeviceIOType As Byte
    None = 0
    AnalogOutput = 1
    Output = 2
    AnalogInput = 3
    DigitalInput = 4
    Dimmer = 5
    EventSensor = 6
    GroupDevice = 7
    IO = 8
    AOPower = 9
    DC = 10
    OutdoorActionAnalogOutput = 11
    OutsideSync = 12
    IO_TYPE_AI = AnalogInput
End Enum
