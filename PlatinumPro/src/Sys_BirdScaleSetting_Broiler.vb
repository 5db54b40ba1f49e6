''' <summary>
''' Set point of the broiler bird scale settings.
''' </summary>
Public Class Sys_BirdScaleSetting_Broiler
    Inherits BirdScaleSettingBroiler
End Class
