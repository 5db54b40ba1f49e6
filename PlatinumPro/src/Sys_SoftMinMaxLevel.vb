''' <summary>
''' Set points of the soft min/max level.
''' </summary>
Public Class Sys_SoftMinMaxLevel
    Inherits cPlatinumProTable

    Public Structure MinMaxLevel_Struct
        Dim Temp_Choice As Byte
        Dim Dummy As Byte
        Dim Soft_Diff As Single
    End Structure

    Public m_StructMinMaxLevel As MinMaxLevel_Struct

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 57
        m_intTotalTableDataSize = 6
    End Sub

    ''' <summary>
    ''' The record follows the header byte, its fields in the order declared.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)
        ElementConverterA(conv_buf, m_StructMinMaxLevel.Temp_Choice, data_direction, index)
        ElementConverterA(conv_buf, m_StructMinMaxLevel.Dummy, data_direction, index)
        ElementConverterA(conv_buf, m_StructMinMaxLevel.Soft_Diff, data_direction, index)
    End Sub

End Class
