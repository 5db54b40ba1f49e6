''' <summary>
''' Set point of the nests.
''' </summary>
Public Class Sys_Nest
    Inherits NestsVer24
End Class
