
''' <summary>
''' Main status table of the 4.03 controllers (command 121): alarms, vent state, lights, curtains,
''' the 80 relay outputs, temperatures, humidity, pressure, supplies and feed inventory. The struct
''' is held untyped, so each controller version can put its own (derived) record in its place.
''' </summary>
Public Class MainScreen
    Inherits SolnoLio.cPlatinumTable

    ''' <summary>
    ''' The record is a class, so it is shared by reference and SetAlaramInfo and CopyData change
    ''' the instance held in m_structMainScreen.
    ''' </summary>
    Protected Class MainScreen_Struct
        Public Net_Alarm As SolnoLio.NetAlarm_Struct
        Public Status As Byte
        Public Broodin_zone As Byte
        Public Vent_Mode As Byte
        Public Vent_Stage_Pre As Byte
        Public Cycle As Byte
        ''' <summary>
        ''' Array bounds are upper bounds: 4 lights, 7 curtains, 81 outputs (0 to 80), 9 temperature
        ''' sensors, 2 emergency temperatures and 2 humidity sensors.
        ''' </summary>
        Public Light(3) As Byte
        Public Curtains(6) As Byte
        Public Outputs(80) As Byte
        Public Flock As Short
        Public Day As Short
        Public Time As Short
        Public Cycle_Time As Short
        Public Temp_Sensor As Short
        Public Number_Of_Weights As Short
        Public Temp_Offset As Short
        Public Set_Temp As Short
        Public Avg_Temp As Short
        Public House_Temp As Short
        Public Tunnel_Temp As Short
        Public OutTemp As Short
        Public Temp_sensors(8) As Short
        Public Emrg_Temp(1) As Short
        Public Hum_Sensors(1) As Short
        Public Wind_Child_temp As Short
        Public CO2 As Short
        Public Pressure As Single
        Public target_Pressure As Single
        Public Feed_Suplly As Single
        Public Water_Suplly As Single
        Public Weight As Single
        Public Feed_Inv() As Single

        ''' <summary>NumberOfSilos is the upper bound of Feed_Inv.</summary>
        Public Sub New(ByVal NumberOfSilos As Integer)
            ' Example: NumberOfSilos 3 gives Feed_Inv(0 To 3), four entries.
            Net_Alarm.Initialize()
            ReDim Feed_Inv(NumberOfSilos)
        End Sub

        Public Sub SetAlaramInfo(ByVal alarm As SolnoLio.NetAlarm_Struct)
            Net_Alarm = alarm
        End Sub
    End Class

    ''' <summary>
    ''' Typed as Object, so every member access on it is late-bound and resolved by name at run
    ''' time. A derived table can therefore store its own record with other fields or sizes.
    ''' </summary>
    Protected m_structMainScreen As Object

    Public Sub New()
        m_intTableCommandID = 121
        m_strTableName = "MAIN SCREEN"
        ' A placeholder record with two feed entries serves until InitializeTable knows the silo
        ' count.
        m_structMainScreen = New MainScreen_Struct(1)
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The count minus 1 is passed as upper bound, giving one Feed_Inv entry per silo: 4 silos
        ' give Feed_Inv(3).
        m_structMainScreen = New MainScreen_Struct(m_intNumberOfSilos - 1)
    End Sub

    ''' <summary>The state of relay index (1 to 80).</summary>
    Public ReadOnly Property Output(ByVal index As Integer) As RelayStatus
        Get
            ' The raw byte is cast to RelayStatus; an index outside 0 to 80 throws.
            Return CType(m_structMainScreen.Outputs(index), RelayStatus)
        End Get
    End Property

    Public ReadOnly Property Net_Alarm As SolnoLio.NetAlarm_Struct
        Get
            Return m_structMainScreen.Net_Alarm
        End Get
    End Property

    ''' <summary>Hundredths of the pressure unit; a failed card shows FailString.</summary>
    Public Overridable ReadOnly Property StaticPressure(ByVal PressureCardFailed As Boolean, ByVal ZeroPressure As Single, ByVal FailString As String) As String
        Get
            If PressureCardFailed Then Return FailString
            ' Example: raw 1250 with ZeroPressure 0.5 gives 12.5 - 0.5 = 12.0 before
            ' PressureToView formats it.
            Return PressureToView(m_structMainScreen.Pressure / 100 - ZeroPressure)
        End Get
    End Property

    Public Overridable ReadOnly Property Target_Pressure As Object
        Get
            ' Same scale as StaticPressure but with no zero correction: raw 800 gives 8.0.
            Return PressureToView(m_structMainScreen.target_Pressure / 100)
        End Get
    End Property

    ''' <summary>Intake and exit duct humidity sensors; 255 is no sensor.</summary>
    Public Overridable ReadOnly Property HumiditySensorStatus As EXIST_STATUS()
        Get
            Dim ret(1) As EXIST_STATUS
            For i As Integer = 0 To 1
                ' Hum_Sensors is a Short compared with 255, so only exactly 255 counts as missing.
                ret(i) = IIf(m_structMainScreen.Hum_Sensors(i) = &HFF, EXIST_STATUS.NOT_EXIST, EXIST_STATUS.EXIST)
            Next
            Return ret
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        ' The alarm is read into a fresh local record and handed over through SetAlaramInfo, so
        ' the held record receives it through its own method. Its fields come first: Alarm_Info,
        ' then five Alarm entries.
        Dim objAlarm As New SolnoLio.NetAlarm_Struct
        objAlarm.Initialize()
        ElementConverterA(conv_buf, objAlarm.Alarm_Info, data_direction, index)
        For i As Integer = 0 To 4
            ElementConverterA(conv_buf, objAlarm.Alarm(i), data_direction, index)
        Next
        m_structMainScreen.SetAlaramInfo(objAlarm)
        ' From here the order of the calls is the byte order of the table, so moving, adding or
        ' dropping a field shifts every later one.
        ElementConverterA(conv_buf, m_structMainScreen.Status, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.Broodin_zone, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.Vent_Mode, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.Vent_Stage_Pre, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.Cycle, data_direction, index)
        For i As Integer = 0 To 3
            ElementConverterA(conv_buf, m_structMainScreen.Light(i), data_direction, index)
        Next
        ' Loops bounded by Length follow the size of whatever record is held. The loops with fixed
        ' bounds assume 4 lights, 81 outputs, 2 emergency temperatures and 2 humidity sensors.
        For i As Integer = 0 To m_structMainScreen.Curtains.Length - 1
            ElementConverterA(conv_buf, m_structMainScreen.Curtains(i), data_direction, index)
        Next
        For i As Integer = 0 To 80
            ElementConverterA(conv_buf, m_structMainScreen.Outputs(i), data_direction, index)
        Next
        ElementConverterA(conv_buf, m_structMainScreen.Flock, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.Day, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.Time, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.Cycle_Time, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.Temp_Sensor, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.Number_Of_Weights, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.Temp_Offset, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.Set_Temp, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.Avg_Temp, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.House_Temp, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.Tunnel_Temp, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.OutTemp, data_direction, index)
        For i As Integer = 0 To m_structMainScreen.Temp_sensors.Length - 1
            ElementConverterA(conv_buf, m_structMainScreen.Temp_sensors(i), data_direction, index)
        Next
        For i As Integer = 0 To 1
            ElementConverterA(conv_buf, m_structMainScreen.Emrg_Temp(i), data_direction, index)
        Next
        For i As Integer = 0 To 1
            ElementConverterA(conv_buf, m_structMainScreen.Hum_Sensors(i), data_direction, index)
        Next
        ElementConverterA(conv_buf, m_structMainScreen.Wind_Child_temp, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.CO2, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.Pressure, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.target_Pressure, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.Feed_Suplly, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.Water_Suplly, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.Weight, data_direction, index)
        ' Feed_Inv comes last and its length follows the silo count set in InitializeTable, so the
        ' table's size depends on m_intNumberOfSilos.
        For i As Integer = 0 To m_structMainScreen.Feed_Inv.Length - 1
            ElementConverterA(conv_buf, m_structMainScreen.Feed_Inv(i), data_direction, index)
        Next
    End Sub

    ''' <summary>
    ''' MainScreen builds no grid, and its data is read through the properties above, so the grid
    ''' overrides do nothing.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Return True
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
