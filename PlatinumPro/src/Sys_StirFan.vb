''' <summary>
''' Set points of the stir fans.
''' </summary>
Public Class Sys_StirFan
    Inherits cPlatinumProTable

    ''' <summary>
    ''' The widths 1 + 1 + 2 + 2 + 2 add up to the 8 bytes set in the constructor. The three Short
    ''' fields follow the two single-byte fields.
    ''' </summary>
    Public Structure SetStirFan_Struct
        Dim StopContFlag As Byte
        ''' <summary>
        ''' Dummy is carried through CopyData like the other fields, so it keeps its place in the
        ''' record.
        ''' </summary>
        Dim Dummy As Byte
        Dim Output As Short
        Dim DelayTime As Short
        Dim Duration As Short
    End Structure

    Public m_structSetStirFan As SetStirFan_Struct

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 104
        m_intTotalTableDataSize = 8
    End Sub

    ''' <summary>
    ''' The record follows the header byte, its fields in the order declared.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        ' ReDim conv_buf(8) gives indices 0 to 8: the header byte plus the 8 record bytes.
        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)
        ElementConverterA(conv_buf, m_structSetStirFan.StopContFlag, data_direction, index)
        ElementConverterA(conv_buf, m_structSetStirFan.Dummy, data_direction, index)
        ElementConverterA(conv_buf, m_structSetStirFan.Output, data_direction, index)
        ElementConverterA(conv_buf, m_structSetStirFan.DelayTime, data_direction, index)
        ElementConverterA(conv_buf, m_structSetStirFan.Duration, data_direction, index)
    End Sub

End Class
