' Holds a controller table's main-screen values and moves them between this object and the
' conversion buffer, in a layout chosen by the table version. InitializeTable reads the version
' and creates the matching structure class, each newer class inheriting every field of the older
' one. CopyData later picks the copy routine for the same version and casts the structure to reach
' the added fields, so InitializeTable must run first and the version must not change in between.
' The read-only properties then present the copied values, such as the vent mode, relay bytes or
' the six temperature sensors.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class MainScreen
    Inherits SolnoLio.cAC2000Table

#Region " Types "
    ''' <summary>
    ''' Layout for table versions 0 to 2. weight has three entries (0 to 2) and Outputs twenty-eight
    ''' (0 to 27), the latter fixed in size by VBFixedArray.
    ''' </summary>
    Public Class MainScreen_Struct
        Public foggers As Byte
        Public vent_level As Byte
        Public heater As Byte
        Public cooling As Byte
        Public alarm As Byte
        Public pressure_unit As Byte
        Public growth_day As Int16
        Public static_pressure As Int16
        Public target_pressure As Int16
        Public inside_temp As Int16
        Public target As Int16
        Public heat_temp As Int16
        Public cool_temp As Int16
        Public temp_out As Int16
        Public humidity As Int16               '*Version 1.
        Public humidity_out As Int16           '*Version 1.
        Public target_humidity As Int16        '*Version 1.
        Public daily_feed As Int16
        Public weight(2) As Int16
        Public daily_water As UInt16
        <VBFixedArray(27)> Public Outputs(27) As Byte

    End Class
    ''' <summary>
    ''' Layout for version 3, whose only addition, WindChill, CopyDataVer copies after daily_water
    ''' when the version is 3.
    ''' </summary>
    Public Class MainScreen_StructForWindChill
        Inherits MainScreen_Struct
        Public WindChill As UInt16
    End Class
    ''' <summary>
    ''' Layout for version 4, adding the two CO2 values that follow WindChill in CopyDataVer4 and
    ''' CopyDataVer5.
    ''' </summary>
    Public Class MainScreen_Version4
        Inherits MainScreen_StructForWindChill
        Public CO2Sensor As Int16
        Public CO2Target As Int16
    End Class
    Public Class MainScreen_Version5
        Inherits MainScreen_Version4
        Public Const TOTAL_TEMP_SENSOR As Int16 = 6
        ''' <summary>
        ''' Raw readings in hundredths. The constructor sizes this array from TOTAL_TEMP_SENSOR, and
        ''' CopyDataVer5 copies every element, while the six properties below stay fixed at indexes
        ''' 0 to 5.
        ''' </summary>
        Public TemperatureSensorsRead() As Int16
#Region "Temperature"
        ''' <summary>
        ''' Declared without a type, so it returns Object: a Double rounded to one decimal from the
        ''' hundredths, or the text "- - -" when the raw value is 25500 or more. For example 2367
        ''' becomes 23.67 and then 23.7; -150 passes the check and gives -1.5.
        ''' </summary>
        Public ReadOnly Property TemperatureSensor_1
            Get

                If (Me.TemperatureSensorsRead(0) < 25500 = True) Then
                    Return Math.Round(Me.TemperatureSensorsRead(0) / 100, 1, MidpointRounding.AwayFromZero)
                Else
                    Return "- - -"
                End If
            End Get
        End Property
        ''' <summary>
        ''' Same rule as TemperatureSensor_1, applied to element 1.
        ''' </summary>
        Public ReadOnly Property TemperatureSensor_2
            Get

                If (Me.TemperatureSensorsRead(1) < 25500 = True) Then
                    Return Math.Round(Me.TemperatureSensorsRead(1) / 100, 1, MidpointRounding.AwayFromZero)
                Else
                    Return "- - -"
                End If
            End Get
        End Property
        ''' <summary>
        ''' Same rule as TemperatureSensor_1, applied to element 2.
        ''' </summary>
        Public ReadOnly Property TemperatureSensor_3
            Get

                If (Me.TemperatureSensorsRead(2) < 25500 = True) Then
                    Return Math.Round(Me.TemperatureSensorsRead(2) / 100, 1, MidpointRounding.AwayFromZero)
                Else
                    Return "- - -"
                End If
            End Get
        End Property
        ''' <summary>
        ''' Same rule as TemperatureSensor_1, applied to element 3.
        ''' </summary>
        Public ReadOnly Property TemperatureSensor_4
            Get

                If (Me.TemperatureSensorsRead(3) < 25500 = True) Then
                    Return Math.Round(Me.TemperatureSensorsRead(3) / 100, 1, MidpointRounding.AwayFromZero)
                Else
                    Return "- - -"
                End If
            End Get
        End Property

        ''' <summary>
        ''' Same rule as TemperatureSensor_1, applied to element 4.
        ''' </summary>
        Public ReadOnly Property TemperatureSensor_5
            Get

                If (Me.TemperatureSensorsRead(4) < 25500 = True) Then
                    Return Math.Round(Me.TemperatureSensorsRead(4) / 100, 1, MidpointRounding.AwayFromZero)
                Else
                    Return "- - -"
                End If

            End Get
        End Property
        ''' <summary>
        ''' Same rule as TemperatureSensor_1, applied to element 5, the last one the array holds.
        ''' </summary>
        Public ReadOnly Property TemperatureSensor_6
            Get

                If (Me.TemperatureSensorsRead(5) < 25500 = True) Then
                    Return Math.Round(Me.TemperatureSensorsRead(5) / 100, 1, MidpointRounding.AwayFromZero)
                Else
                    Return "- - -"
                End If

            End Get
        End Property
#End Region

        Public Sub New()
            ' The upper bound is TOTAL_TEMP_SENSOR - 1, giving six elements, 0 to 5. Without this
            ' the array is Nothing, and both the properties and CopyDataVer5 would raise an error.
            ReDim TemperatureSensorsRead(TOTAL_TEMP_SENSOR - 1)

        End Sub
    End Class

#End Region

#Region " Interface "
    ''' <summary>
    ''' Default property returning the relay byte at index, which must be 0 to 27. The second
    ''' argument plays no part in the result.
    ''' </summary>
    Default ReadOnly Property Output(ByVal index As Integer, ByVal primery As Byte) As RelayStatus
        Get
            Return Me.main_screen.Outputs(index)
        End Get
    End Property

    ''' <summary>
    ''' Returns the live structure object, not a copy, so changes made through it reach the data
    ''' CopyData sends. A reference taken before InitializeTable keeps pointing at the replaced
    ''' object.
    ''' </summary>
    Public ReadOnly Property l() As MainScreen_Struct
        Get
            Return Me.main_screen
        End Get
    End Property

    Public ReadOnly Property VentMode() As String
        Get
            Dim p_str_VentMode As String = CStr(Language(Vent_Mode.MinimumVent.ToString))
            ' Tunnel is chosen only when TunnelLevel is above zero and vent_level has reached it.
            ' With TunnelLevel 5, vent_level 6 gives Tunnel and 4 gives minimum vent; with
            ' TunnelLevel 0 the result is always minimum vent.
            If Me.main_screen.vent_level >= Me.TunnelLevel And Me.TunnelLevel > 0 Then
                p_str_VentMode = CStr(Language(Vent_Mode.Tunnel.ToString))
            End If
            Return p_str_VentMode
        End Get
    End Property

    ''' <summary>
    ''' Controller time text, kept apart from the copy routines and set only through this property.
    ''' </summary>
    Public Property Time() As String
        Get
            Return Me.m_strControllerTime
        End Get
        Set(ByVal Value As String)
            Me.m_strControllerTime = Value
        End Set
    End Property
#End Region

#Region " Data Flow "
    ''' <summary>
    ''' Starts as the base layout so the object is usable before InitializeTable. Every property and
    ''' copy routine reads through this one field.
    ''' </summary>
    Private main_screen As New MainScreen_Struct
    Private m_strControllerTime As String

    Public Sub New()
        ' Command ID for this table, kept in the base class and fixed when the object is built.
        MyBase.m_intTableCommandID = 50
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The version is read only after the base initialization. Version 4 gives
        ' MainScreen_Version4, and 5 or any higher value falls to Case Else. Every case makes a
        ' new object, so values held before are dropped.
        Select Case MyBase.m_enumTableVersion
            Case 0 To 2
                main_screen = New MainScreen_Struct
            Case 3
                main_screen = New MainScreen_StructForWindChill
            Case 4
                main_screen = New MainScreen_Version4
            Case Else
                main_screen = New MainScreen_Version5
        End Select
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Same version ranges as InitializeTable, except that version 3 shares CopyDataVer with 0
        ' to 2.
        Select Case MyBase.m_enumTableVersion
            Case 0 To 3
                CopyDataVer(data_direction)
            Case 4
                CopyDataVer4(data_direction)
            Case Else
                CopyDataVer5(data_direction)
        End Select
    End Sub

    ''' <summary>
    ''' Exchanges the fields in the order written, one call each, with the same n handed to every
    ''' call. Inserting, dropping or moving a call changes where every later field falls.
    ''' </summary>
    Public Sub CopyDataVer(ByVal data_direction As DalnoMex.DataDirection)
        Dim i As Integer = 0
        Dim n As Integer = 1
        ElementConverter(conv_buf, Me.main_screen.foggers, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.vent_level, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.heater, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.cooling, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.alarm, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.pressure_unit, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.growth_day, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.static_pressure, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.target_pressure, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.inside_temp, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.target, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.heat_temp, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.cool_temp, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.temp_out, data_direction, n, MyBase.IsBigEndian)
        'Add 3 Rows
        ElementConverter(conv_buf, Me.main_screen.humidity, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.humidity_out, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.target_humidity, data_direction, n, MyBase.IsBigEndian)

        ElementConverter(conv_buf, Me.main_screen.daily_feed, data_direction, n, MyBase.IsBigEndian)
        ' Three weight entries, copied in index order.
        For i = 0 To Me.main_screen.weight.Length - 1
            ElementConverter(conv_buf, Me.main_screen.weight(i), data_direction, n, MyBase.IsBigEndian)
        Next
        ElementConverter(conv_buf, Me.main_screen.daily_water, data_direction, n, IsBigEndian)
        ' Versions 0 to 2 end after daily_water. The cast works only because InitializeTable made
        ' a MainScreen_StructForWindChill for version 3.
        If (MyBase.m_enumTableVersion = 3) Then
            ElementConverter(conv_buf, CType(Main_Screen, MainScreen_StructForWindChill).WindChill, data_direction, n, IsBigEndian)
        End If
    End Sub

    ''' <summary>
    ''' Same order as CopyDataVer, but WindChill is always copied, followed by CO2Sensor and
    ''' CO2Target. The casts need the MainScreen_Version4 object that InitializeTable creates for
    ''' version 4.
    ''' </summary>
    Public Sub CopyDataVer4(ByVal data_direction As DalnoMex.DataDirection)
        Dim i As Integer = 0
        Dim n As Integer = 1
        ElementConverter(conv_buf, Me.main_screen.foggers, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.vent_level, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.heater, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.cooling, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.alarm, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.pressure_unit, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.growth_day, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.static_pressure, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.target_pressure, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.inside_temp, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.target, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.heat_temp, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.cool_temp, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.temp_out, data_direction, n, MyBase.IsBigEndian)
        'Add 3 Rows
        ElementConverter(conv_buf, Me.main_screen.humidity, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.humidity_out, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.target_humidity, data_direction, n, MyBase.IsBigEndian)

        ElementConverter(conv_buf, Me.main_screen.daily_feed, data_direction, n, MyBase.IsBigEndian)
        For i = 0 To Me.main_screen.weight.Length - 1
            ElementConverter(conv_buf, Me.main_screen.weight(i), data_direction, n, MyBase.IsBigEndian)
        Next
        ElementConverter(conv_buf, Me.main_screen.daily_water, data_direction, n, IsBigEndian)
        ElementConverter(conv_buf, CType(Main_Screen, MainScreen_StructForWindChill).WindChill, data_direction, n, IsBigEndian)
        ElementConverter(conv_buf, CType(Main_Screen, MainScreen_Version4).CO2Sensor, data_direction, n, IsBigEndian)
        ElementConverter(conv_buf, CType(Main_Screen, MainScreen_Version4).CO2Target, data_direction, n, IsBigEndian)
    End Sub

    ''' <summary>
    ''' Unlike the older routines, this moves the three humidity values up to follow pressure_unit
    ''' and copies each as a single byte. After the version 4 fields, it ends with every sensor
    ''' reading.
    ''' </summary>
    Public Sub CopyDataVer5(ByVal data_direction As DalnoMex.DataDirection)
        Dim i As Integer = 0
        Dim value As Byte
        Dim n As Integer = 1
        ElementConverter(conv_buf, Me.main_screen.foggers, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.vent_level, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.heater, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.cooling, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.alarm, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.pressure_unit, data_direction, n, MyBase.IsBigEndian)
        ' The humidity fields are Int16, so each field is narrowed into the Byte local, copied,
        ' and then widened back into the field.
        value = CByte(Me.main_screen.humidity And &HFF)
        ' Masking keeps only the low byte, so a humidity of 300 goes out as 44 and -1 as 255.
        ' Values 0 to 255 pass unchanged.
        ElementConverter(conv_buf, value, data_direction, n, MyBase.IsBigEndian)
        ' Assigning the local back runs in both directions: after a read the field holds the
        ' received byte, and after a write a humidity of 300 is left as 44.
        Me.main_screen.humidity = value
        value = CByte(Me.main_screen.humidity_out And &HFF)
        ElementConverter(conv_buf, value, data_direction, n, MyBase.IsBigEndian)
        Me.main_screen.humidity_out = value
        value = CByte(Me.main_screen.target_humidity And &HFF)
        ElementConverter(conv_buf, value, data_direction, n, MyBase.IsBigEndian)
        Me.main_screen.target_humidity = value
        ElementConverter(conv_buf, Me.main_screen.growth_day, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.static_pressure, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.target_pressure, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.inside_temp, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.target, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.heat_temp, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.cool_temp, data_direction, n, MyBase.IsBigEndian)
        ElementConverter(conv_buf, Me.main_screen.temp_out, data_direction, n, MyBase.IsBigEndian)

        ElementConverter(conv_buf, Me.main_screen.daily_feed, data_direction, n, MyBase.IsBigEndian)
        For i = 0 To Me.main_screen.weight.Length - 1
            ElementConverter(conv_buf, Me.main_screen.weight(i), data_direction, n, MyBase.IsBigEndian)
        Next
        ElementConverter(conv_buf, Me.main_screen.daily_water, data_direction, n, IsBigEndian)
        ' These casts assume InitializeTable built a MainScreen_Version5, which also carries the
        ' WindChill and CO2 fields.
        ElementConverter(conv_buf, CType(Main_Screen, MainScreen_StructForWindChill).WindChill, data_direction, n, IsBigEndian)
        ElementConverter(conv_buf, CType(Main_Screen, MainScreen_Version4).CO2Sensor, data_direction, n, IsBigEndian)
        ElementConverter(conv_buf, CType(Main_Screen, MainScreen_Version4).CO2Target, data_direction, n, IsBigEndian)
        ' Copies the sensor readings last, in index order, six of them with TOTAL_TEMP_SENSOR at
        ' 6.
        For i = 0 To CType(Main_Screen, MainScreen_Version5).TemperatureSensorsRead.Length - 1
            ElementConverter(conv_buf, CType(Main_Screen, MainScreen_Version5).TemperatureSensorsRead(i), data_direction, n, IsBigEndian)
        Next
    End Sub
#End Region

End Class
