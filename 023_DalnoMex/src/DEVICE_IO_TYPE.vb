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
