''' <summary>
''' Role choices for relays six to eight and for the third temperature sensor.
''' </summary>
Public Enum Smart8Relay6Function
    AsCurtain2Open = 1
    AsFan3 = 2
    AsTimer2 = 3
End Enum
Public Enum Smart8Relay7Function
    AsCurtain2Close = 1
    AsFan4 = 2
    AsTimer3 = 3
End Enum
Public Enum Smart8Relay8Function
    AsAlarm = 1
End Enum
Public Enum TemperatureSensor3Function
    ''' <summary>
    ''' Implicit numbering makes this member zero, the default value of the enum.
    ''' </summary>
    AsTemperatureSensor3
    AsOutTemperatureSensor
End Enum
