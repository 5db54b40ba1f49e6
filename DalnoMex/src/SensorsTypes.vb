''' <summary>
''' Sensor kinds, numbered upward from None at 0. The marker members split them into ranges: analog
''' kinds 2 to 9 follow ANALOG_SENSORS_START at 1, digital kinds 11 to 17 follow
''' DIGITAL_SENSORS_START at 10, and weight kinds 19 to 20 follow WEIGHT_SENSORS_START at 18, so
''' comparing a value with the markers gives its range. TotalSensors is 21, one past the last kind.
''' </summary>
Public Enum SensorsTypes
    None = 0
    ANALOG_SENSORS_START

    Temperature
    HumidityIn
    HumidityOut
    Co2
    Light
    CircuitBreaker
    Potentiometer
    PowerSense

    DIGITAL_SENSORS_START

    WaterMeter
    CoolPadWaterMeter
    FoggerWaterMeter
    FeedCount
    Auger
    AuxAlarm
    LowWaterPressure

    WEIGHT_SENSORS_START
    Scale
    FeedBin

    TotalSensors
End Enum
