''' <summary>
''' Set point of the egg room.
''' </summary>
Public Class Sys_EggRoomSetPoint
    Inherits EggRoom
End Class
