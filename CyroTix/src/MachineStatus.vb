''' <summary>
''' What the controller reports of itself; its hot keys are the numbers of DalnoMex
''' PlatinumControllersHotKeys.
''' </summary>
Public Class MachineStatus

    Public Enum Controller_Hot_Key As Byte
        Temperature_And_humidity_Key = PlatinumControllersHotKeys.TemperatrueAndHumidity
        Temperature_Curve_Key = PlatinumControllersHotKeys.CurveStatus
        Curtains_Key = PlatinumControllersHotKeys.CurtainsPosition
        Bird_Scale_key = PlatinumControllersHotKeys.Scales
        Light_Key = PlatinumControllersHotKeys.LightStatus
        Analog_Output_Key = PlatinumControllersHotKeys.AnalogOutputStatus
        Water_Feed_key = PlatinumControllersHotKeys.WaterAndFeedStatus
        Vent_key = PlatinumControllersHotKeys.AirStatus
        Feed_Bin_key = PlatinumControllersHotKeys.FeedBin
        Stir_Key = PlatinumControllersHotKeys.StirFan
        Zone_Inlet_Key = PlatinumControllersHotKeys.ZoneInlet
        Feed_Scale = PlatinumControllersHotKeys.FeedScale
        Egg_Room = PlatinumControllersHotKeys.EggRoomPro
        Egg_Counters = PlatinumControllersHotKeys.EggCounter
        WaterMeter = PlatinumControllersHotKeys.WaterMeter
        ChickenChaseHotKey = PlatinumControllersHotKeys.Natural
        ''' <summary>
        ''' No hot key pressed (also what CreateRequestedHotKey leaves once a key is handled).
        ''' </summary>
        None = 255
    End Enum

End Class

''' <summary>
''' How serious a logged error is; NoError logs a note that is no error.
''' </summary>
Public Enum ErrorSeverity As Byte
    NoError = 0
End Enum

Namespace Global

    ''' <summary>
    ''' A device of a house as the Platinum family lists them (global: an Imports line names it).
    ''' </summary>
    Public Class BaseDevice
        Public Name As String
        Public Number As Integer
        Public TypeOfIO As DalnoMex.TypeOfIO
    End Class

End Namespace
