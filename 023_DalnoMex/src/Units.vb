Public Enum LengthUnits
    METERIC
    NON_METRIC
    Feet = NON_METRIC
End Enum

Public Enum PressureUnits
    MILIBAR ' 1 mill bar ==> 0.400147452 inwc
    INWC    ' 1 inwc ==> 2.49089 mill bar
    PASCAL
    CMWC
    MMWC
    ''' <summary>
    ''' NONE is last (5), not 0, so an unset PressureUnits is MILIBAR.
    ''' </summary>
    NONE
End Enum

Public Enum RainUnits
    MM
    INCH
    Metric = MM
End Enum

Public Enum SpeedUnits
    KM_H
    MILE_H
    M_SEC
End Enum

Public Enum TempUnits
    C
    F
    Fahrenheit = F
End Enum

Public Enum WeightUnits
    KG
    LB
    Kilogram = KG
    Pounds = LB
    POUND = LB
    LBS = LB
End Enum
