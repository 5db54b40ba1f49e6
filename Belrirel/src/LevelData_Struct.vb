''' <summary>
''' Groups settings for one level, including temperature difference, on and off seconds, mode
''' totals, capacities, chill range limits and tunnel or natural flags, with three per-device arrays
''' that the constructor sizes to the same length numOfDevice; with the default structure
''' initialization those arrays stay Nothing.
''' </summary>
Friend Structure LevelData_Struct
    Public LevelDiffTemperature As Single
    Public LevelOnSeconds, LevelOffSeconds As Int16

    Public LevelExhaustTotalMode As Integer
    Public LevelTunnelTotalMode As Integer
    Public LevelContainsDevicesInRotateMode As Boolean
    Public LevelTotalRotatesCapacity As Single
    Public LevelTotalCapacity As Single
    Public LevelTotalDeviceInRotateMode As Integer

    Public LevelChillRangeMin, LevelChillRangeMax As Single

    Public DeviceID() As Int32
    Public DeviceFanModes() As FanWorkingMode
    Public DevicesAirCapacity() As Single

    Public IsTunnelLevel, IsNaturalLevel As Boolean

    Public Sub New(ByVal numOfDevice As Int32)
        ReDim DeviceFanModes(numOfDevice - 1)
        ReDim DevicesAirCapacity(numOfDevice - 1)
        ReDim DeviceID(numOfDevice - 1)
    End Sub
End Structure
