''' <summary>
''' A default combo_def has grid_row 0, a real grid row rather than the -1 command-line marker,
''' and type Nothing.
''' </summary>
Public Structure combo_def
    Public grid_row As Integer      'if grid_row is -1 that means its the cmd line combo!
    Public nof_combo_rows As Integer
    Public type As System.Type
    Public name As String
    ''' <summary>
    ''' The combo's own item list (a List or SortedList), when the items are not language keys.
    ''' </summary>
    Public ItemList As Object
    ''' <summary>
    ''' Set once the combo cell is in the grid (PlatinumPro/Controller409Tables SystemParameters skip such rows).
    ''' </summary>
    Public ComboAlreadyAddedToGrid As Boolean
End Structure

''' <summary>
''' Main_Screen is 0 and None is last, at 41. An unset table_index is therefore Main_Screen, and
''' inserting before None shifts None's value.
''' </summary>
Public Enum table_index
    Main_Screen
    General
    TemperatureCurve
    HumidityTreatment
    MinMaxLevelDay
    MinMaxLevelByTime
    MinMaxLevelByWieght
    HistoryTemperature
    HistoryHumidity
    HistoryMortality
    HistoryHeaters
    HistoryRadiantHeaters
    HistoryWater
    HistoryFeed
    HistoryDigitalCounters
    ScaleHistory
    HistoryView
    BirdCurve
    FeedConversion
    AnalogSensorTest
    DigitalSensorTest
    PressureTest
    RelayTest
    MinimumVentTimer
    TemperatureAndHumidity
    EggRoomTemperature
    EggRoomHumidity
    HistoryPowerConsumption
    CalibrationTemperature
    CalibrationHumidity
    CalibrationScalesFactor
    CalibrationScalesRef
    CalibrationFeedPulseRatio
    CalibrationWaterPulseRatio
    ControlTemperature
    TemperatureTest
    HumidityTest
    PulseTest
    ScaleTest
    Last100Weight
    Last24
    None
    ' Names the chart settings (ZalviNo) use: no table yet, and the four live test charts.
    table_undef = None
    table_input_chart = AnalogSensorTest
    table_int_device_chart = DigitalSensorTest
    table_int_safe_chart = PressureTest
    table_output_chart = RelayTest
End Enum
