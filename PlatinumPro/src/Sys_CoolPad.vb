''' <summary>
''' Set points of the cool pads.
''' </summary>
Public Class Sys_CoolPad
    Inherits cPlatinumProTable

    Public CoolFlushDuration As Byte
    Public CoolMinLevel As Byte
    Public CoolMinLevelPad1 As Byte
    Public CoolMinLevelPad2 As Byte
    Public CoolMinLevelPad3 As Byte
    Public CoolMinLevelPad4 As Byte
    Public CoolFlushTime As Short
    Public CoolTempHyst As Single
    Public CoolHumHyst As Single
    Public CoolPadDiff As Single

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 106
        ' The six Byte fields (1 byte each), one Short (2) and three Singles (4 each) add up to 6
        ' + 2 + 12 = 20 bytes. This total must change whenever a field is added, removed or
        ' retyped.
        m_intTotalTableDataSize = 20
    End Sub

    ''' <summary>
    ''' The record follows the header byte, its fields in the order declared.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        ' The buffer is created only when none exists, with upper bound 20, so it has 21 slots:
        ' slot 0 for the header and slots 1 to 20 for the record.
        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)
        ElementConverterA(conv_buf, CoolFlushDuration, data_direction, index)
        ElementConverterA(conv_buf, CoolMinLevel, data_direction, index)
        ElementConverterA(conv_buf, CoolMinLevelPad1, data_direction, index)
        ElementConverterA(conv_buf, CoolMinLevelPad2, data_direction, index)
        ElementConverterA(conv_buf, CoolMinLevelPad3, data_direction, index)
        ElementConverterA(conv_buf, CoolMinLevelPad4, data_direction, index)
        ' CoolFlushTime, the only Short, comes right after the six Byte fields.
        ElementConverterA(conv_buf, CoolFlushTime, data_direction, index)
        ElementConverterA(conv_buf, CoolTempHyst, data_direction, index)
        ElementConverterA(conv_buf, CoolHumHyst, data_direction, index)
        ElementConverterA(conv_buf, CoolPadDiff, data_direction, index)
    End Sub

End Class
