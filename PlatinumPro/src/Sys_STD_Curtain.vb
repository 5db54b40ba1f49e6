''' <summary>
''' Set points of the curtains of the STD controllers.
''' </summary>
Public Class Sys_STD_Curtain
    Inherits cPlatinumProTable

    Public MinPosition As Byte
    Public StepSizePercent As Byte
    Public StepsDelay As Short

    Public Sub New()
        MyBase.New()
        m_intTotalTableDataSize = 4
    End Sub

    ''' <summary>
    ''' The record follows the header byte, its fields in the order declared.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)
        ElementConverterA(conv_buf, MinPosition, data_direction, index)
        ElementConverterA(conv_buf, StepSizePercent, data_direction, index)
        ElementConverterA(conv_buf, StepsDelay, data_direction, index)
    End Sub

End Class
