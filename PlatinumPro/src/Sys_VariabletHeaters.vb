''' <summary>
''' Set points of the variable heaters.
''' </summary>
Public Class Sys_VariabletHeaters
    Inherits cPlatinumProTable

    ''' <summary>
    ''' These public fields are the record itself, with no enclosing structure. CopyData copies them
    ''' in this order, and 1 + 1 + 2 + 4 × 4 gives the 20 bytes set in the constructor.
    ''' </summary>
    Public VarHeatMode As Byte
    ''' <summary>
    ''' Dummy is copied like the other fields, which places ResponseTime after two single-byte
    ''' fields.
    ''' </summary>
    Public Dummy As Byte
    Public ResponseTime As Short
    Public LowOutputTemperatureDiff As Single
    Public HighOutputTemperatureDiff As Single
    Public DiffAboveHeat As Single
    Public DiffBelowHeat As Single

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 109
        m_intTotalTableDataSize = 20
    End Sub

    ''' <summary>
    ''' The record follows the header byte, its fields in the order declared.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        ' ReDim with upper bound 20 leaves index 0 for the header and indices 1 to 20 for the
        ' record.
        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)
        ElementConverterA(conv_buf, VarHeatMode, data_direction, index)
        ElementConverterA(conv_buf, Dummy, data_direction, index)
        ElementConverterA(conv_buf, ResponseTime, data_direction, index)
        ElementConverterA(conv_buf, LowOutputTemperatureDiff, data_direction, index)
        ElementConverterA(conv_buf, HighOutputTemperatureDiff, data_direction, index)
        ElementConverterA(conv_buf, DiffAboveHeat, data_direction, index)
        ElementConverterA(conv_buf, DiffBelowHeat, data_direction, index)
    End Sub

End Class
