' Extends the 405 main-screen table for a 406 controller by adding static and target pressure, a
' circuit-breaker temperature and four humidity bytes, and shows them as display strings.
' InitializeTable must run before CopyData or any property, because it swaps the base record for
' the larger 406 struct that holds these fields. CopyData moves the whole record into or out of
' conv_buf in one fixed order, and a single running position is shared across the calls. Sentinel
' readings (&HFF for humidity, -10000 for the breaker) are shown as "- - -".
Imports DalnoMex

Public Class MainScreen
    Inherits Controller_405_Tables.MainScreen

    ''' <summary>
    ''' Holds the breaker reading as an Object between the read and the format in CircuitBreaker. It
    ''' is reused on every call rather than being a local.
    ''' </summary>
    Private tmpValue As Object

#Region "Properties"


#Region "Static Pressure"
    ''' <summary>
    ''' A failed pressure card wins over the unit check. Otherwise the raw Pressure is in
    ''' hundredths, so a stored 125 passes 1.25 to PressureToView.
    ''' </summary>
    Public Overrides ReadOnly Property StaticPressure(ByVal PressureCardFailed As Boolean, ByVal ZeroPressure As Single, ByVal FailString As String) As String
        Get
            If PressureCardFailed Then Return FailString
            If _PressureUnit = DalnoMex.PressureUnits.NotAvailable Then Return "- - -"
            Return Me.PressureToView(m_structMainScreen.Pressure / 100)
        End Get
    End Property

    ''' <summary>
    ''' Shows the same placeholder as StaticPressure when no unit is available. Otherwise it returns
    ''' Target_Pressure, whose Object result becomes a String on return.
    ''' </summary>
    Public ReadOnly Property TargetPressureAsString As String
        Get
            If _PressureUnit = DalnoMex.PressureUnits.NotAvailable Then Return "- - -"
            Return Target_Pressure
        End Get
    End Property

    ''' <summary>
    ''' Has no As clause, so the property returns Object. The raw value is scaled by 100 just like
    ''' Pressure, so a stored -50 becomes -0.5 before conversion.
    ''' </summary>
    Public Overrides ReadOnly Property Target_Pressure
        Get
            Return Me.PressureToView(m_structMainScreen.target_Pressure / 100)
        End Get

    End Property
#End Region 'Static Pressure

#Region "Circuit Breaker"
    Public ReadOnly Property CircuitBreaker As String
        Get
            tmpValue = m_structMainScreen.circuit_breaker_temp
            ' -10000 is the no-reading marker; any other value goes through the integer
            ' temperature formatter.
            If tmpValue = -10000 Then Return "- - -"
            Return Me.TempToView_Int(tmpValue)
        End Get
    End Property

#End Region

#Region "Humidity1"
    Public ReadOnly Property Humidity1() As String
        Get
            ' A Byte of &HFF (255) marks an absent sensor. Any other value prints as a whole
            ' number, so 62 gives "62".
            If m_structMainScreen.Humidity_1 = &HFF Then Return "- - -"
            Return String.Format("{0:0}", m_structMainScreen.Humidity_1)
        End Get
    End Property
#End Region

#Region "Humidity2"
    Public ReadOnly Property Humidity2() As String
        Get
            If m_structMainScreen.Humidity_2 = &HFF Then Return "- - -"
            Return String.Format("{0:0}", m_structMainScreen.Humidity_2)
        End Get
    End Property
#End Region

#Region "Humidity avg"
    Public ReadOnly Property Humidity_avg() As String
        Get
            If m_structMainScreen.Humidity_avg = &HFF Then Return "- - -"
            Return String.Format("{0:0}", m_structMainScreen.Humidity_avg)
        End Get
    End Property
#End Region

#Region "Humidity out"
    Public ReadOnly Property Humidity_out() As String
        Get
            If m_structMainScreen.Humidity_out = &HFF Then Return "- - -"
            Return String.Format("{0:0}", m_structMainScreen.Humidity_out)
        End Get
    End Property
#End Region

#Region "Humidity Sensor Status"
    ''' <summary>
    ''' Reports three slots: index 0 is Humidity_1, 1 is Humidity_2 and 2 is Humidity_out. The
    ''' average has no slot. Each slot starts as NotExists and flips only when its byte is not the
    ''' &amp;HFF marker.
    ''' </summary>
    Public Overrides ReadOnly Property HumiditySensorStatus As DalnoMex.EXIST_STATUS()
        Get
            Dim ret(2) As DalnoMex.EXIST_STATUS
            ret(0) = DalnoMex.EXIST_STATUS.NotExists
            ret(1) = DalnoMex.EXIST_STATUS.NotExists
            ret(2) = DalnoMex.EXIST_STATUS.NotExists
            If m_structMainScreen.Humidity_1 <> &HFF Then ret(0) = DalnoMex.EXIST_STATUS.Exists
            If m_structMainScreen.Humidity_2 <> &HFF Then ret(1) = DalnoMex.EXIST_STATUS.Exists
            If m_structMainScreen.Humidity_out <> &HFF Then ret(2) = DalnoMex.EXIST_STATUS.Exists
            Return ret
        End Get
    End Property
#End Region


#End Region

#Region "Initialization"
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Runs after the base initialization so that the base's record is replaced. Without this
        ' step the 406-only fields read by the properties and written by CopyData would not exist.
        ' The argument is one less than m_intNumberOfSilos.
        m_structMainScreen = New MainScreenFor406_Struct(m_intNumberOfSilos - 1)
    End Sub

#End Region

#Region "Handling Data"

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Every direction goes through the version 11 layout.
        CopyDataVer11(data_direction)
    End Sub
#End Region

#Region "Version 11"
    Private Sub CopyDataVer11(ByVal data_direction As DalnoMex.DataDirection)
        ' Ind is the buffer position handed to every converter call below, starting at 1. Each
        ' field's place therefore depends on all the fields before it.
        Dim Ind As Integer = 1
        ' The alarm block goes through a freshly initialized temporary struct: header first, then
        ' five alarm entries (0 to 4), and the result is handed to SetAlaramInfo.
        Dim tmp_NetAlarm As SolnoLio.NetAlarm_Struct = Nothing
        tmp_NetAlarm.Initialize()
        Utilities.ElementConverterA(conv_buf, tmp_NetAlarm.Alarm_Info, data_direction, Ind)
        For i = 0 To 4
            Utilities.ElementConverterA(conv_buf, tmp_NetAlarm.Alarm(i), data_direction, Ind)
        Next i
        m_structMainScreen.SetAlaramInfo(tmp_NetAlarm)

        ' From here on the order of calls is the wire layout. Inserting, removing or reordering a
        ' line shifts every later field.
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Status, data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Broodin_zone, data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Vent_Mode, data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Vent_Stage_Pre, data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Cycle, data_direction, Ind)
        For i = 0 To 3
            Utilities.ElementConverterA(conv_buf, m_structMainScreen.Light(i), data_direction, Ind)
        Next i
        ' Curtains, Temp_sensors and Feed_Inv follow their array lengths as sized by the struct
        ' constructor. Outputs and Light use fixed counts instead.
        For i = 0 To m_structMainScreen.Curtains.Length - 1
            Utilities.ElementConverterA(conv_buf, m_structMainScreen.Curtains(i), data_direction, Ind)
        Next i

        ' Outputs always takes 81 entries, 0 through 80.
        For i = 0 To 80
            Utilities.ElementConverterA(conv_buf, m_structMainScreen.Outputs(i), data_direction, Ind)
        Next i

        ' The four humidity bytes sit between the outputs and Flock in this layout.
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Humidity_1, data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Humidity_2, data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Humidity_avg, data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Humidity_out, data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Flock, data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Day, data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Time, data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Cycle_Time, data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Temp_Sensor, data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Number_Of_Weights, data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Temp_Offset, data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Set_Temp, data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Avg_Temp, data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.House_Temp, data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Tunnel_Temp, data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.OutTemp, data_direction, Ind)
        ' The breaker temperature comes right after OutTemp and before the per-sensor
        ' temperatures.
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.circuit_breaker_temp, data_direction, Ind)
        For i = 0 To m_structMainScreen.Temp_sensors.Length - 1
            Utilities.ElementConverterA(conv_buf, m_structMainScreen.Temp_sensors(i), data_direction, Ind)
        Next i
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Emrg_Temp(0), data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Emrg_Temp(1), data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Wind_Child_temp, data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.CO2, data_direction, Ind)

        Utilities.ElementConverterA(conv_buf, m_structMainScreen.AtticTemperature, data_direction, Ind)
        ' The pressure pair follows AtticTemperature and is stored raw in hundredths. Scaling
        ' happens only in the display properties.
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Pressure, data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.target_Pressure, data_direction, Ind)

        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Feed_Suplly, data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Water_Suplly, data_direction, Ind)
        Utilities.ElementConverterA(conv_buf, m_structMainScreen.Weight, data_direction, Ind)
        ' Feed inventory is the last block, so its length decides where the record ends.
        For i = 0 To m_structMainScreen.Feed_Inv.Length - 1
            Utilities.ElementConverterA(conv_buf, m_structMainScreen.Feed_Inv(i), data_direction, Ind)
        Next i

    End Sub
#End Region 'Version 11

    ''' <summary>
    ''' Extends the 405 record with the 406 readings. The constructor only forwards the silo
    ''' argument to the base record.
    ''' </summary>
    Protected Class MainScreenFor406_Struct
        Inherits Controller_405_Tables.MainScreen.MainScreenFor405_Struct

        ''' <summary>
        ''' Signed 16-bit values in hundredths of the display unit.
        ''' </summary>
        Public Pressure As Int16
        Public target_Pressure As Int16
        Public circuit_breaker_temp As Int16

        ''' <summary>
        ''' Each humidity byte uses 255 (&amp;HFF) to mean the sensor is not present, which both the
        ''' text properties and HumiditySensorStatus test for.
        ''' </summary>
        Public Humidity_1 As Byte
        Public Humidity_2 As Byte
        Public Humidity_avg As Byte
        Public Humidity_out As Byte

        Public Sub New(ByVal NumberOfSilos As Integer)
            MyBase.New(NumberOfSilos)
        End Sub
    End Class

End Class
