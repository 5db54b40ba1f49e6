''' <summary>
''' Weather-station transmit progress states, valued 0 to 2 in declared order.
''' </summary>
Public Enum WeatherStationStatus
    TRANSMIT
    TRANMIT_IN_PROCESS
    TRANSMIT_DONE
End Enum
