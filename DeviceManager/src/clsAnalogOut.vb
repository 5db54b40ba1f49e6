''' <summary>
''' Analog-output device that adds nothing to clsDevice beyond passing its ID to the base
''' constructor.
''' </summary>
Public Class clsAnalogOut
    Inherits clsDevice


    Public Sub New(DeviceID As Integer)
        MyBase.New(DeviceID)


    End Sub


End Class
