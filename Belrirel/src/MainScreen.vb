''' <summary>
''' Holds one snapshot of a controller's main screen in a MainScreen_Struct and converts it to or
''' from the shared byte buffer conv_buf, under table command 126. The constructor sizes the
''' struct's arrays. CopyData then fills or drains every field in one fixed byte order for table
''' versions 6 and 7. The read-only properties decode the stored raw values: relay states from
''' Outputs, alarm state and count from bits of Alarm_Info, and sensor, temperature, CO2 and feed
''' inventory readings. The grid display overrides have empty bodies, so this table adds nothing to
''' a grid.
''' </summary>
Public Class MainScreen
    Inherits SolnoLio.cTable

    Public Sub New()
        m_intTableCommandID = 126
        ' Initialize must run before CopyData, because the struct's array fields are Nothing until
        ' ReDim allocates them, and the transfer loops index into them.
        main_screen.Initialize()
    End Sub
    Private main_screen As MainScreen_Struct
    ''' <summary>
    ''' relay_index is a 0-based position in Outputs (0 to 40 after Initialize). A value of -1 means
    ''' no relay and gives False, while any other value outside that range throws. Only manual_on
    ''' and workIn_On count as on, so every other status byte, including one with no enum name,
    ''' yields False.
    ''' </summary>
    Default ReadOnly Property RelayStatusOn(ByVal relay_index As Int16) As Boolean
        Get
            If relay_index = -1 Then
                Return False
            End If
            Select Case CType(main_screen.Outputs(relay_index), DalnoMex.RelayStatus)
                Case DalnoMex.RelayStatus.manual_on, DalnoMex.RelayStatus.workIn_On
                    Return True
            End Select
            Return False
        End Get
    End Property
    ''' <summary>
    ''' MainScreen_Struct is a structure, so callers get a copy of its scalar fields, but its array
    ''' fields still point at the same arrays this object holds.
    ''' </summary>
    ReadOnly Property k As MainScreen_Struct
        Get
            Return main_screen

        End Get
    End Property

    ReadOnly Property TempSensor(ByVal index As Integer) As Int16
        Get
            Return main_screen.Temp_Sensors(index)
        End Get
    End Property
    ReadOnly Property HumiditySensor(ByVal index As Integer) As Int16
        Get
            Return main_screen.Hum_Sensors(index)
        End Get
    End Property
    ReadOnly Property SetTemp As String
        Get
            Return TempToView_Int(main_screen.Set_Temp)
        End Get
    End Property
    ''' <summary>
    ''' index is a 0-based position in Outputs. The raw byte is cast to RelayStatus without a range
    ''' check, so a byte with no enum member comes back as that bare number.
    ''' </summary>
    ReadOnly Property Output(ByVal index As Integer, ByVal primery As Byte) As DalnoMex.RelayStatus
        Get
            Return CType(main_screen.Outputs(index), DalnoMex.RelayStatus)
        End Get
    End Property
    ''' <summary>
    ''' The checks run in order. If no alarms are counted, the result is no_alarm; otherwise the low
    ''' five bits of Alarm_Info (mask 31) decide. For example, 0x0200 has count 2 and low bits 0,
    ''' giving ack_alarm, while 0x0203 has low bits 3, giving new_alarm.
    ''' </summary>
    ReadOnly Property Global_Alarm_Status As DalnoMex.Alarm_Status
        Get
            If AlarmCount = 0 Then
                Return DalnoMex.Alarm_Status.no_alarm
            End If
            If (main_screen.Net_Alarm.Alarm_Info And 31) = 0 Then
                Return DalnoMex.Alarm_Status.ack_alarm
            End If
            Return DalnoMex.Alarm_Status.new_alarm
        End Get
    End Property
    ''' <summary>
    ''' The count sits in bits 8 to 15 of Alarm_Info: shift right by eight and keep one byte, so
    ''' 0x0305 gives 3.
    ''' </summary>
    ReadOnly Property AlarmCount As Integer
        Get
            Return (main_screen.Net_Alarm.Alarm_Info >> 8) And 255
        End Get
    End Property
    ''' <summary>
    ''' index is 1-based: 1 reads Feed_Inv(0) and 2 reads Feed_Inv(1). The stored Integer is widened
    ''' to Single, and an index of 0 or 3 throws.
    ''' </summary>
    ReadOnly Property FeevInventory(ByVal index As Integer) As Single
        Get
            Return main_screen.Feed_Inv(index - 1)
        End Get
    End Property
    ReadOnly Property CO2 As Int16
        Get
            Return main_screen.CO2
        End Get
    End Property
    ''' <summary>
    ''' Only versions 6 and 7 are handled here; any other Table_Version leaves both conv_buf and
    ''' main_screen untouched.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        If Table_Version = 6 Or Table_Version = 7 Then
            CopyDataVer6(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer6(data_direction As DalnoMex.DataDirection)

        ' A single running byte_index, starting at 1, is shared by every converter call, so the
        ' order of the calls below is the byte layout. Moving, adding or dropping one call shifts
        ' every later field.
        Dim byte_index As Integer = 1
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Net_Alarm.Alarm_Info, data_direction, byte_index)
        For j As Integer = 0 To 4
            DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Net_Alarm.Alarm(j), data_direction, byte_index)
        Next
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Rain, data_direction, byte_index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Status, data_direction, byte_index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Broodin_zone, data_direction, byte_index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Vent_Mode, data_direction, byte_index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Vent_Stage_Pre, data_direction, byte_index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Cycle, data_direction, byte_index)
        For j As Integer = 0 To 1
            DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Light(j), data_direction, byte_index)
        Next
        For j As Integer = 0 To 11
            DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Curtains(j), data_direction, byte_index)
        Next
        ' All 41 relay bytes, indices 0 to 40, which RelayStatusOn and Output read back.
        For j As Integer = 0 To 40
            DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Outputs(j), data_direction, byte_index)
        Next
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.dummy, data_direction, byte_index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Day, data_direction, byte_index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Timer, data_direction, byte_index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Cycle_Time, data_direction, byte_index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Number_Of_Weights, data_direction, byte_index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Set_Temp, data_direction, byte_index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Temp_Sensor, data_direction, byte_index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Avg_Temp, data_direction, byte_index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.House_Temp, data_direction, byte_index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Tunnel_Temp, data_direction, byte_index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.OutTemp, data_direction, byte_index)
        For j As Integer = 0 To 12
            DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Temp_Sensors(j), data_direction, byte_index)
        Next
        For j As Integer = 0 To 1
            DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Emrg_Temp(j), data_direction, byte_index)
        Next
        For j As Integer = 0 To 1
            DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Hum_Sensors(j), data_direction, byte_index)
        Next
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Wind_Child_temp, data_direction, byte_index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Rain_Flow, data_direction, byte_index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Wind_Dir, data_direction, byte_index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Wind_Speed, data_direction, byte_index)
        ' Version 7 inserts CO2 between Wind_Speed and Pressure. Under version 6 this field is
        ' skipped, so CO2 keeps its prior value (0 until first set) and Pressure starts right
        ' after Wind_Speed.
        If Table_Version = 7 Then
            DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.CO2, data_direction, byte_index)
        End If
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Pressure, data_direction, byte_index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.target_Pressure, data_direction, byte_index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Feed_Suplly, data_direction, byte_index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Water_Suplly, data_direction, byte_index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Weight, data_direction, byte_index)
        For j As Integer = 0 To 1
            DalnoMex.Utilities.ElementConverterA(conv_buf, main_screen.Feed_Inv(j), data_direction, byte_index)
        Next
    End Sub
    ''' <summary>
    ''' With an empty body, this function returns False, the default for Boolean.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

    End Function

    Public Overrides Sub SetRowsAndColsNum()

    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

    End Sub
    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub
End Class

Public Structure MainScreen_Struct
    Public Net_Alarm As SolnoLio.NetAlarm_Struct
    Public Rain As Byte
    Public Status As Byte
    Public Broodin_zone As Byte
    Public Vent_Mode As Byte
    Public Vent_Stage_Pre As Byte
    Public Cycle As Byte

    <VBFixedArray(1)> Public Light() As Byte
    <VBFixedArray(11)> Public Curtains() As Byte
    <VBFixedArray(40)> Public Outputs() As Byte
    Public dummy As Byte
    Public Day As Int16
    Public Timer As Int16
    Public Cycle_Time As Int16
    Public Number_Of_Weights As Int16
    Public Set_Temp As Int16
    Public Temp_Sensor As Int16
    Public Avg_Temp As Int16
    Public House_Temp As Int16
    Public Tunnel_Temp As Int16
    Public OutTemp As Int16
    <VBFixedArray(12)> Public Temp_Sensors() As Int16
    <VBFixedArray(1)> Public Emrg_Temp() As Int16
    <VBFixedArray(1)> Public Hum_Sensors() As Int16
    Public Wind_Child_temp As Int16
    Public Rain_Flow As Int16
    Public Wind_Dir As Int16
    Public Wind_Speed As Int16
    Public CO2 As Int16
    Public Pressure As Single
    Public target_Pressure As Single
    Public Feed_Suplly As Single
    Public Water_Suplly As Single
    Public Weight As Single
    <VBFixedArray(1)> Public Feed_Inv() As Integer

    ''' <summary>
    ''' ReDim takes upper bounds, so Outputs(40) yields 41 bytes. Curtains gets 14 slots, although
    ''' CopyDataVer6 transfers only the first 12.
    ''' </summary>
    Public Sub Initialize()
        Net_Alarm.Initialize()
        ReDim Light(1)
        ReDim Curtains(13)
        ReDim Outputs(40)
        ReDim Temp_Sensors(12)
        ReDim Emrg_Temp(1)
        ReDim Hum_Sensors(1)
        ReDim Feed_Inv(1)
    End Sub
End Structure
