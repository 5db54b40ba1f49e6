Partial Public Class clsDeviceManager
    ''' <summary>
    ''' The device whose group AddDeviceGroup records.
    ''' </summary>
    Private m_objDevice As IDevice
End Class
