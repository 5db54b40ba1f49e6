''' <summary>
''' Set points of the CO2 treatment of the STD controllers.
''' </summary>
Public Class Sys_CO2_STD
    Inherits cPlatinumProTable

    Public MinOffTime As Byte
    Public BelowHeat As Byte
    Public Delay As Short

    Public Sub New()
        MyBase.New()
        m_intTotalTableDataSize = 4
    End Sub

    ''' <summary>The Platinum controller class (CyroTix) names the memory version on creation.</summary>
    Public Sub New(ByVal MemoryVersion As Integer)
        Me.New()
        m_intMemoryVersion = CShort(MemoryVersion)
    End Sub

    ''' <summary>
    ''' The record follows the header byte, its fields in the order declared.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)
        ElementConverterA(conv_buf, MinOffTime, data_direction, index)
        ElementConverterA(conv_buf, BelowHeat, data_direction, index)
        ElementConverterA(conv_buf, Delay, data_direction, index)
    End Sub

End Class
