' Mirrors ten weather-station readings held in a WeatherStation_Struct, each with a read-write
' property, and converts all of them to or from the conversion buffer when the table version is 1.
' Setting a property only changes the structure; the buffer sees the new value only when CopyData
' runs toward the controller. ConvBuffer exposes the inherited buffer itself, so callers can read
' or replace the bytes that CopyData converts. The grid overrides are empty.
Imports SolnoLio
Imports DalnoMex
Imports DalnoMex.Utilities
Public Class WeatherStation
    Inherits cTable
    Public Sub New()
        m_intTableCommandID = 6

    End Sub
    Private weather_station As WeatherStation_Struct

    ''' <summary>
    ''' House number and rain are Bytes; the other eight readings are Shorts.
    ''' </summary>
    Public Property [HouseNumber]() As Byte
        Get
            Return weather_station.House_No
        End Get
        Set(ByVal Value As Byte)
            weather_station.House_No = Value
        End Set
    End Property

    Public Property [Rain]() As Byte
        Get
            Return weather_station.Rain
        End Get
        Set(ByVal Value As Byte)
            weather_station.Rain = Value
        End Set
    End Property

    Public Property [RainFlow]() As Short
        Get
            Return weather_station.Rain_Flow
        End Get
        Set(ByVal Value As Short)
            weather_station.Rain_Flow = Value
        End Set
    End Property

    Public Property [DailyRain]() As Short
        Get
            Return weather_station.Daily_Rain
        End Get
        Set(ByVal Value As Short)
            weather_station.Daily_Rain = Value
        End Set
    End Property


    Public Property [Pressure]() As Short
        Get
            Return weather_station.Pressure
        End Get
        Set(ByVal Value As Short)
            weather_station.Pressure = Value
        End Set
    End Property


    Public Property [Radiation]() As Short
        Get
            Return weather_station.Radiation
        End Get
        Set(ByVal Value As Short)
            weather_station.Radiation = Value
        End Set
    End Property

    ''' <summary>
    ''' Wind direction is a Short here, whereas WeatherOut's WindDirection property returns a
    ''' Single.
    ''' </summary>
    Public Property [WindDirection]() As Short
        Get
            Return weather_station.Wind_Dir
        End Get
        Set(ByVal Value As Short)
            weather_station.Wind_Dir = Value
        End Set
    End Property


    Public Property [WindSpeed]() As Short
        Get
            Return weather_station.Wind_Speed
        End Get
        Set(ByVal Value As Short)
            weather_station.Wind_Speed = Value
        End Set
    End Property


    Public Property [Humidity]() As Short
        Get
            Return weather_station.Humidity
        End Get
        Set(ByVal Value As Short)
            weather_station.Humidity = Value
        End Set
    End Property


    Public Property [Temperature]() As Short
        Get
            Return weather_station.temp
        End Get
        Set(ByVal Value As Short)
            weather_station.temp = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the buffer array itself, not a copy, so writing into it changes what the next
    ''' conversion reads, and assigning a new array replaces the buffer that CopyData uses.
    ''' </summary>
    Public Property [ConvBuffer]() As Byte()
        Get
            Return conv_buf
        End Get
        Set(ByVal Value As Byte())
            conv_buf = Value
        End Set
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        ' Other versions convert nothing and leave both the structure and the buffer unchanged.
        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If

    End Sub


    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        ' The buffer order is temperature, humidity, wind speed, wind direction, radiation,
        ' pressure, daily rain, rain flow, rain, then house number, which is the reverse of the
        ' property order; for example, house number is the tenth and last field converted.
        Dim index As Integer = 1
        ElementConverter(conv_buf, weather_station.temp, data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, weather_station.Humidity, data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, weather_station.Wind_Speed, data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, weather_station.Wind_Dir, data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, weather_station.Radiation, data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, weather_station.Pressure, data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, weather_station.Daily_Rain, data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, weather_station.Rain_Flow, data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, weather_station.Rain, data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, weather_station.House_No, data_direction, index, Me.IsBigEndian)


    End Sub
    ''' <summary>
    ''' With no Return, this reports the default False.
    ''' </summary>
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
