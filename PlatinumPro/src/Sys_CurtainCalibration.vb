''' <summary>
''' Set points of the curtain calibration.
''' </summary>
Public Class Sys_CurtainCalibration
    Inherits cPlatinumProTable

    Public Curtain_Step As Byte
    Public Power_Up_Calib As Byte
    Public Prox2_Edge As Byte
    Public Dummy As Byte
    Public From_Time As Short
    Public To_Time As Short
    Public Close_Below_Out_Temp As Single

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 148
        ' Four Bytes, two Shorts and one Single give 4 + 4 + 4 = 12 bytes, so this total has to
        ' follow the field list.
        m_intTotalTableDataSize = 12
    End Sub

    ''' <summary>
    ''' The record follows the header byte, its fields in the order declared.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        ' An existing buffer is reused as it is. A new one gets upper bound 12.
        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)
        ElementConverterA(conv_buf, Curtain_Step, data_direction, index)
        ElementConverterA(conv_buf, Power_Up_Calib, data_direction, index)
        ElementConverterA(conv_buf, Prox2_Edge, data_direction, index)
        ' Dummy holds no setting but is still copied, so it keeps its byte in the record and the
        ' two Short times and the Single after it stay in place.
        ElementConverterA(conv_buf, Dummy, data_direction, index)
        ElementConverterA(conv_buf, From_Time, data_direction, index)
        ElementConverterA(conv_buf, To_Time, data_direction, index)
        ElementConverterA(conv_buf, Close_Below_Out_Temp, data_direction, index)
    End Sub

End Class
