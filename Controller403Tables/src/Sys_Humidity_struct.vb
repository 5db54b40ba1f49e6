''' <summary>
''' Holds two byte-sized humidity settings: a hysteresis and a heating-related limit.
''' </summary>
Public Structure Sys_Humidity_struct

    Dim Humidity_Hyst As Byte
    Dim Humidity_Below_heat As Byte   'MIN_HUMIDITY_FOR_HEATING
End Structure
