''' <summary>
''' Set points of water on demand: the flush pressure and the device that flushes.
''' </summary>
Public Class Sys_WaterOnDemand
    Inherits cPlatinumProTable

    Public Device_Id As UInteger
    Public Flush_Pressure As Single

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 150
        m_intTotalTableDataSize = 8
    End Sub

    ''' <summary>
    ''' The record follows the header byte, its fields in the order declared.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)
        ElementConverterA(conv_buf, Device_Id, data_direction, index)
        ElementConverterA(conv_buf, Flush_Pressure, data_direction, index)
    End Sub

End Class
