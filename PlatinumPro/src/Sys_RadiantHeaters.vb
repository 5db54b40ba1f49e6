''' <summary>
''' Set points of the radiant heaters. Sys_TempAndTimerSetting shows and edits them.
''' </summary>
Public Class Sys_RadiantHeaters
    Inherits cPlatinumProTable

    ''' <summary>
    ''' CopyData serializes these fields in the listed order. Their widths of 1 + 1 + 4 + 4 give the
    ''' 10 bytes set in m_intTotalTableDataSize, so adding, removing or resizing a field means
    ''' changing both.
    ''' </summary>
    Public Structure RadiantHeaters_Struct
        Dim Ignition_Rad_Time As Byte
        ''' <summary>
        ''' Dummy has no property but is still copied, which keeps Rad_Diff after two single-byte
        ''' fields in the record.
        ''' </summary>
        Dim Dummy As Byte
        Dim Rad_Diff As Single
        Dim High_Rad_Diff As Single
    End Structure

    Public m_structRadiantHeaters As RadiantHeaters_Struct

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 102
        m_intTotalTableDataSize = 10
    End Sub

    Public Property Ignition_Rad_Time() As Byte
        Get
            Return m_structRadiantHeaters.Ignition_Rad_Time
        End Get
        Set(value As Byte)
            m_structRadiantHeaters.Ignition_Rad_Time = value
        End Set
    End Property

    Public Property Rad_Diff() As Single
        Get
            Return m_structRadiantHeaters.Rad_Diff
        End Get
        Set(value As Single)
            m_structRadiantHeaters.Rad_Diff = value
        End Set
    End Property

    Public Property High_Rad_Diff() As Single
        Get
            Return m_structRadiantHeaters.High_Rad_Diff
        End Get
        Set(value As Single)
            m_structRadiantHeaters.High_Rad_Diff = value
        End Set
    End Property

    ''' <summary>
    ''' The record follows the header byte, its fields in the order declared.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        ' ReDim takes an upper bound, so the new buffer has 11 elements: index 0 for the header
        ' byte and 1 to 10 for the record. A buffer that already exists is reused as it is.
        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)
        ElementConverterA(conv_buf, m_structRadiantHeaters.Ignition_Rad_Time, data_direction, index)
        ElementConverterA(conv_buf, m_structRadiantHeaters.Dummy, data_direction, index)
        ElementConverterA(conv_buf, m_structRadiantHeaters.Rad_Diff, data_direction, index)
        ElementConverterA(conv_buf, m_structRadiantHeaters.High_Rad_Diff, data_direction, index)
    End Sub

End Class
