''' <summary>
''' Set points of the light: sunrise and sunset, the light spike and the signal before and during it.
''' </summary>
Public Class Sys_Light
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Six Byte fields and five Short fields make 6 + 10 = 16 bytes, the value given to
    ''' m_intTotalTableDataSize, so keep the two in step.
    ''' </summary>
    Public Structure SysLight_Struct
        Dim Sunrise As Byte
        Dim Sunset As Byte
        Dim SpikeAdd As Byte
        Dim Signal As Byte
        Dim Sensor As Byte
        Dim Dummy As Byte
        Dim SpikeDay As Short
        Dim SpikeCycle As Short
        Dim SpikeTime As Short
        Dim SignalBefore As Short
        Dim SignalDuring As Short
    End Structure

    Public m_structSysLight As SysLight_Struct

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 111
        ' ReDim takes an upper bound, so conv_buf(16) has 17 elements, indices 0 to 16, which
        ' holds the header byte plus the 16 record bytes.
        m_intTotalTableDataSize = 16
    End Sub

    ''' <summary>
    ''' The record follows the header byte, its fields in the order declared.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        ' The buffer is sized only when none exists; a buffer already present is reused at its
        ' current size.
        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)
        ElementConverterA(conv_buf, m_structSysLight.Sunrise, data_direction, index)
        ElementConverterA(conv_buf, m_structSysLight.Sunset, data_direction, index)
        ElementConverterA(conv_buf, m_structSysLight.SpikeAdd, data_direction, index)
        ElementConverterA(conv_buf, m_structSysLight.Signal, data_direction, index)
        ElementConverterA(conv_buf, m_structSysLight.Sensor, data_direction, index)
        ' Dummy is still copied so the Short fields after it keep their positions in the record.
        ElementConverterA(conv_buf, m_structSysLight.Dummy, data_direction, index)
        ElementConverterA(conv_buf, m_structSysLight.SpikeDay, data_direction, index)
        ElementConverterA(conv_buf, m_structSysLight.SpikeCycle, data_direction, index)
        ElementConverterA(conv_buf, m_structSysLight.SpikeTime, data_direction, index)
        ElementConverterA(conv_buf, m_structSysLight.SignalBefore, data_direction, index)
        ElementConverterA(conv_buf, m_structSysLight.SignalDuring, data_direction, index)
    End Sub

End Class
