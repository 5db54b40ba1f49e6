''' <summary>
''' Set points of the humidity treatment of the STD controllers.
''' </summary>
Public Class Sys_Humidity_STD
    Inherits cPlatinumProTable

    Public Structure Hum_Treatment_Struct
        Dim Band As Byte
        Dim MinOffTime As Byte
        Dim BelowHeat As Byte
        Dim Dummy As Byte
        Dim Delay As Short
    End Structure

    Public Sys_Hum_Treatment_Struct As Hum_Treatment_Struct

    Public Sub New()
        MyBase.New()
        m_intTotalTableDataSize = 6
    End Sub

    ''' <summary>
    ''' The record follows the header byte, its fields in the order declared.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)
        ElementConverterA(conv_buf, Sys_Hum_Treatment_Struct.Band, data_direction, index)
        ElementConverterA(conv_buf, Sys_Hum_Treatment_Struct.MinOffTime, data_direction, index)
        ElementConverterA(conv_buf, Sys_Hum_Treatment_Struct.BelowHeat, data_direction, index)
        ElementConverterA(conv_buf, Sys_Hum_Treatment_Struct.Dummy, data_direction, index)
        ElementConverterA(conv_buf, Sys_Hum_Treatment_Struct.Delay, data_direction, index)
    End Sub

End Class
