' Holds three one-byte settings received under command 49: the default min/max units, the default
' sensor limit units and the AC controller subtype. CopyData picks a byte layout by table version.
' The read-only properties hand the raw bytes out as enum values.
Imports DalnoMex
Imports SolnoLio

Public Class CommSetting
    Inherits cEmptyTable

    Public Structure Comm_Setting_Struct
        Dim def_min_max As Byte
        Dim def_sensor_limit As Byte
        Dim type As Byte
    End Structure

    ''' <summary>
    ''' Filled only by CopyDataVer3, so until a version 3 table is converted all three bytes stay 0.
    ''' </summary>
    Dim CommSetting_Struct As Comm_Setting_Struct

    Public ReadOnly Property DefMinMax As MinMaxDefinition
        Get
            Return CommSetting_Struct.def_min_max
        End Get
    End Property


    Public ReadOnly Property DefSensorTemperatureLimit As SensorsTemperatureLimits
        Get
            Return CommSetting_Struct.def_sensor_limit
        End Get
    End Property


    Public ReadOnly Property AC_ControllerType As ACControllerSubType
        Get
            Return CommSetting_Struct.type
        End Get
    End Property


    Public Sub New()

        m_intTableCommandID = 49
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Only version 3 has a layout; any other version leaves the structure as it was.
        Select Case MyBase.Table_Version
            Case 3
                CopyDataVer3(data_direction)
        End Select
    End Sub

    Private Sub CopyDataVer3(ByVal data_direction As DataDirection)
        ' Conversion starts at buffer position 1 and takes the fields in the commented order, so
        ' the order of the calls below is the byte order.
        Dim index As Integer = 1

        '   protected :-byte def_min_max,   // 1  =(0=English 1=Metric)
        '             -byte def_sensor_limit,// 1  =(0=English, 1=Metric)
        '             -byte type;            // 1  enum ACControllerSubType

        ElementConverter(conv_buf, CommSetting_Struct.def_min_max, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, CommSetting_Struct.def_sensor_limit, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, CommSetting_Struct.type, data_direction, index, IsBigEndian)

    End Sub

End Class
