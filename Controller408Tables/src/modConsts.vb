Public Module modConsts
    ''' <summary>
    ''' Analog sensor codes of the 4.08 controllers: the 4.06 codes with the egg room humidity after
    ''' the outside humidity, in the order the card lists of AnalogSensors offer them.
    ''' </summary>
    Public Enum AnalogSensorsCodes
        None
        Temperature1
        Temperature2
        Temperature3
        Temperature4
        Temperature5
        Temperature6
        Temperature7
        Temperature8
        Temperature9
        Temperature10
        Temperature11
        Temperature12
        Temperature13
        Temperature14
        Temperature15
        Temperature16
        Temperature17
        Temperature18
        HumidityIn1
        HumidityIn2
        HumidityOut
        EggRoomHumidity
        CO2
        Light
        CircuitBreaker
        VentPosition1
        VentPosition2
        Power
        NumberOfSensors
    End Enum
End Module
