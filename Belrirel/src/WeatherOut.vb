' Converts six weather readings held in a WeatherOut_Struct to or from the conversion buffer for
' table version 1, but exposes only the wind direction. The grid overrides are empty, and
' PrepareGridForDisplay returns the default False.
Imports SolnoLio
Imports DalnoMex
Imports DalnoMex.Utilities
Public Class WeatherOut
    Inherits cTable
    Public Sub New()

        m_intTableCommandID = 128

    End Sub

    ''' <summary>
    ''' Its readings hold their default values until the first version 1 conversion.
    ''' </summary>
    Private weather As WeatherOut_Struct

    Public ReadOnly Property WindDirection() As Single
        Get
            Return weather.Wind_Direction
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        ' The buffer order is rain, humidity, temperature, wind speed, rain flow, then wind
        ' direction. This differs from WeatherStation's order, so each table's sequence stays as
        ' written here.
        Dim index As Integer = 1
        ElementConverter(conv_buf, weather.Rain, data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, weather.Humidity, data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, weather.temp, data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, weather.Wind_Speed, data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, weather.Rain_Flow, data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, weather.Wind_Direction, data_direction, index, Me.IsBigEndian)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

    End Function


    Public Overrides Sub SetRowsAndColsNum()

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)


    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)


    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)


    End Sub
End Class
