''' <summary>
''' Set point of the breeder bird scale settings.
''' </summary>
Public Class Sys_BirdScaleSetting_Breeder
    Inherits BirdScaleSettingBreeder
End Class
