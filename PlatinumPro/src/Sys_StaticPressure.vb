''' <summary>
''' Set points of the static pressure control.
''' </summary>
Public Class Sys_StaticPressure
    Inherits cPlatinumProTable

    ''' <summary>
    ''' The fourteen Byte fields come first, then one Short and two Singles. That is 14 + 2 + 8,
    ''' which gives the 24 bytes set in the constructor, and that size must change with any field
    ''' added or resized.
    ''' </summary>
    Public Structure SysPressure_Struct
        Dim Wind_Gust As Byte
        Dim Tunnel_press As Byte
        Dim TransitionTunnel As Byte
        Dim SideVent As Byte
        Dim EmergecyOpen As Byte
        Dim Min_Level_Low_Press As Byte
        Dim Tunnel_Low_Press As Byte
        Dim Press_Produce_Time As Byte
        Dim AtticAdvanceOpen As Byte
        Dim STD_MinTunLevel As Byte
        Dim TR_Start_Fan As Byte
        Dim SecondPressureFan As Byte
        Dim SecondPressureFanVer2 As Byte
        Dim Motor As Byte
        Dim PressEmergencyDelay As Short
        Dim Pressure_Low_Temp As Single
        Dim Pressure_Hi_Temp As Single
    End Structure

    ''' <summary>
    ''' This field is public, so callers read and set any field directly. Only SideVent also has a
    ''' property, and that property is read-only.
    ''' </summary>
    Public m_structSysPressure As SysPressure_Struct

    Public ReadOnly Property SideVent() As Byte
        Get
            Return m_structSysPressure.SideVent
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 105
        ' With the header byte at index 0, ReDim conv_buf(24) in CopyData gives 25 elements,
        ' enough for the header and the whole record.
        m_intTotalTableDataSize = 24
    End Sub

    ''' <summary>
    ''' The record follows the header byte, its fields in the order declared.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        ' The buffer is only created when none exists yet, so a buffer set up beforehand is used
        ' with its own size.
        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)
        ' Each call reads or writes one field, depending on data_direction, so one sequence serves
        ' both receive and transmit. The order of these calls, not the structure's declaration
        ' order, sets where each field sits in the buffer.
        ElementConverterA(conv_buf, m_structSysPressure.Wind_Gust, data_direction, index)
        ElementConverterA(conv_buf, m_structSysPressure.Tunnel_press, data_direction, index)
        ElementConverterA(conv_buf, m_structSysPressure.TransitionTunnel, data_direction, index)
        ElementConverterA(conv_buf, m_structSysPressure.SideVent, data_direction, index)
        ElementConverterA(conv_buf, m_structSysPressure.EmergecyOpen, data_direction, index)
        ElementConverterA(conv_buf, m_structSysPressure.Min_Level_Low_Press, data_direction, index)
        ElementConverterA(conv_buf, m_structSysPressure.Tunnel_Low_Press, data_direction, index)
        ElementConverterA(conv_buf, m_structSysPressure.Press_Produce_Time, data_direction, index)
        ElementConverterA(conv_buf, m_structSysPressure.AtticAdvanceOpen, data_direction, index)
        ElementConverterA(conv_buf, m_structSysPressure.STD_MinTunLevel, data_direction, index)
        ElementConverterA(conv_buf, m_structSysPressure.TR_Start_Fan, data_direction, index)
        ElementConverterA(conv_buf, m_structSysPressure.SecondPressureFan, data_direction, index)
        ElementConverterA(conv_buf, m_structSysPressure.SecondPressureFanVer2, data_direction, index)
        ElementConverterA(conv_buf, m_structSysPressure.Motor, data_direction, index)
        ' PressEmergencyDelay is the first multi-byte field and comes right after the fourteen
        ' Byte fields.
        ElementConverterA(conv_buf, m_structSysPressure.PressEmergencyDelay, data_direction, index)
        ElementConverterA(conv_buf, m_structSysPressure.Pressure_Low_Temp, data_direction, index)
        ElementConverterA(conv_buf, m_structSysPressure.Pressure_Hi_Temp, data_direction, index)
    End Sub

End Class
