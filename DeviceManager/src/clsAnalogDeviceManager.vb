''' <summary>
''' The analog output devices.
''' </summary>
Friend Class clsAnalogDeviceManager
    Inherits clsIODeviceManager

    Sub New()
        MyBase.New(enumIOType.AnalogOutput)
    End Sub

    ''' <summary>
    ''' AddGroup calls this once for each device number of a newly added group.
    ''' </summary>
    Protected Overrides Function NewDevice(DeviceID As Integer) As clsDevice
        Return New clsAnalogOut(DeviceID)
    End Function

    ''' <summary>
    ''' Unlike the relay connect, no IO state is set here, and an ID this manager does not hold is
    ''' ignored.
    ''' </summary>
    Sub ConnectDeviceToIO(DeviceID As Integer, IONumber As Short)
        Dim objDevice = Device(DeviceID)
        If objDevice IsNot Nothing Then objDevice.IONumber = IONumber
    End Sub
End Class
