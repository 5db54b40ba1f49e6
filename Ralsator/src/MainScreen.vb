' Presents one live status table as display-ready values, keeping it in one of three record
' layouts chosen by Table_Version (6, 7 or 8). CopyData moves every field between conv_buf and the
' layout for the current version, in a fixed order. The read-only properties then read that
' record, either through q or through their own switch on Table_Version, and turn raw numbers into
' localized text, formatted temperatures, weights and pressures, or relay and alarm states.
' InitializeTable runs the base setup and then Initialize on the active layout, so it comes before
' any transfer or read. Values of 10000 for temperatures and -10 for humidity are shown as "- -
' -".
Imports DalnoMex
Imports SolnoLio

Public Class MainScreen : Inherits cPlatinumTable
    Sub New()
        ' Command ID and table name go into the base class fields, where the shared cPlatinumTable
        ' code can use them for this table.
        m_intTableCommandID = 121 : m_strTableName = "MAIN SCREEN"
    End Sub
    ''' <summary>
    ''' Only one of these three records is in use at a time, picked by Table_Version: 6 uses
    ''' main_screen, 7 uses main_screen_Ver_3 and 8 uses main_screen_Ver_8.
    ''' </summary>
    Private main_screen As MainScreen_Struct
    Private main_screen_Ver_3 As MainScreen_Ver_3_Struct
    Private main_screen_Ver_8 As MainScreen_Ver_8_Struct
    ''' <summary>
    ''' Returns the active record as an untyped value, so every member access through q is resolved
    ''' at run time against whichever layout is returned. Any version other than 6 or 7 falls
    ''' through to the version 8 record, including versions that CopyData never fills.
    ''' </summary>
    Private ReadOnly Property q()
        Get
            Select Case Table_Version
                Case 6
                    Return main_screen
                Case 7 'ver2
                    Return main_screen_Ver_3
                Case 8 'ver2
                    Return main_screen_Ver_8
            End Select
            Return main_screen_Ver_8
        End Get
    End Property
    ''' <summary>
    ''' Default indexer: obj(i) is True only when output i holds RELAY_ON or MANUAL_ON. An index of
    ''' -1 returns False without touching the array. For a version outside 6–8, relay_status keeps
    ''' its default value and is compared as-is.
    ''' </summary>
    Default ReadOnly Property is_relay_status_on(ByVal relay_index As Short) As Boolean
        Get
            If relay_index = -1 Then Return False
            Dim relay_status As RelayStatus
            Select Case Table_Version
                Case 6
                    relay_status = main_screen.outputs(relay_index)
                Case 7
                    relay_status = main_screen_Ver_3.outputs(relay_index)
                Case 8
                    relay_status = main_screen_Ver_8.outputs(relay_index)
            End Select
            If (relay_status = DalnoMex.RelayStatus.RELAY_ON) Or (relay_status = DalnoMex.RelayStatus.MANUAL_ON) Then Return True Else Return False
        End Get
    End Property
    ''' <summary>
    ''' Untyped scratch field shared by several getters. It holds only the value being formatted in
    ''' the current call, so no getter depends on what another one left in it.
    ''' </summary>
    Private tmpValue
    ReadOnly Property Net_Alarm() As NetAlarm_Struct
        Get
            ' The two-argument If returns q.Net_Alarm unless it is Nothing; in that case it
            ' returns a freshly constructed NetAlarm_Struct, so callers always get a value.
            Return If(q.Net_Alarm, New NetAlarm_Struct)
        End Get
    End Property
    Public ReadOnly Property Day() As String
        'used by : AvrageTemperature
        'used protocol : main screen
        Get
            Return CStr(q.Day)
        End Get
    End Property
    Public ReadOnly Property TemperatureCurve() As String
        'used by : AvrageTemperature
        'used protocol : main screen
        Get
            Dim Index As Integer = 0
            ' Bit 0 of Status picks the localized key: Status = 5 (binary 101) gives Index 1 and
            ' key "PP_On_Off1". This getter looks the key up in LangCollection, while the sibling
            ' getters use Language.
            If q.Status And 1 Then Index = 1
            Return CStr(LangCollection("PP_On_Off" & CStr(Index)))
        End Get
    End Property
    Public ReadOnly Property HumidityTreatment() As String
        'used by : AvrageTemperature
        'used protocol : main screen
        Get
            ' Bit 1 of Status: Status = 6 (binary 110) shifts to 3, and 3 And 1 = 1, giving
            ' "PP_On_Off1".
            Dim Index As Integer = (q.Status >> 1) And 1
            Return CStr(Language("PP_On_Off" & CStr(Index)))
        End Get
    End Property
    Public ReadOnly Property CoolPadFlush() As String
        'used by : AvrageTemperature
        'used protocol : main screen
        Get
            ' Bit 2 of Status: Status = 4 shifts to 1, giving "PP_On_Off1". Status = 3 shifts to
            ' 0, giving "PP_On_Off0".
            Dim Index As Integer = (q.Status >> 2) And 1
            Return CStr(Language("PP_On_Off" & CStr(Index)))
        End Get
    End Property
    Public ReadOnly Property NippleFlush() As String
        'used by : AvrageTemperature
        'used protocol : main screen
        Get
            ' Bit 3 of Status: Status = 8 shifts to 1, giving "PP_On_Off1".
            Dim Index As Integer = (q.Status >> 3) And 1
            Return CStr(Language("PP_On_Off" & CStr(Index)))
        End Get
    End Property
    Public ReadOnly Property HouseMode() As String
        'used by : AvrageTemperature
        'used protocol : main screen
        Get
            ' The raw Broodin_zone number is appended to the key, so zone 2 looks up
            ' "PP_Huose_Mode2"; no range check is made on the value.
            Return CStr(Language("PP_Huose_Mode" & q.Broodin_zone))
        End Get
    End Property
    Public ReadOnly Property Vent_Mode() As String
        'used by : AvrageTemperature
        'used protocol : main screen
        Get
            ' Starts from the minimum-vent text, and only values 2 and 4 replace it. Every other
            ' Vent_Mode value, including 0, 1 and 3, is shown as minimum vent.
            Dim HouseMode As String = Language("VentMode_Minimum_Vent")
            Select Case q.Vent_Mode
                Case 2
                    HouseMode = Language("VentMode_Natrual")

                Case 4
                    HouseMode = Language("VentMode_Tunnel")
            End Select
            Return HouseMode
        End Get
    End Property
    Public ReadOnly Property PrecisionLevel() As Integer
        'used by : AvrageTemperature
        'used protocol : main screen
        Get
            ' Returns the raw Vent_Stage_Pre value widened to Integer, with no formatting or
            ' lookup.
            Return CInt(q.Vent_Stage_Pre)
        End Get
    End Property
    Public ReadOnly Property Set_Temperature() As String
        'used by : AvrageTemperature
        'used protocol : main screen
        Get
            'return 10000 = disable	
            tmpValue = q.Set_Temp
            ' Set_Temp is narrowed to Short and formatted by TempToView_Int; unlike the outside
            ' and tunnel getters, this one does not check for 10000 first.
            Return TempToView_Int(CShort(tmpValue))
        End Get
    End Property
    Public ReadOnly Property Set_Temperature_ForReminder() As Short
        'used by : ShortCut
        'used protocol : Relay_Shortcut,main screen
        Get
            'return 10000 = disable	
            tmpValue = q.Set_Temp
            ' Returns the unformatted Short, so the caller can compare it against the 10000 marker
            ' itself.
            Return CShort(tmpValue)
        End Get
    End Property
    Public ReadOnly Property OffsetTemperature() As String
        'used by : AvrageTemperature
        'used protocol : main screen
        Get
            ' Temp_Offset is divided by 100 before DiffToView: a stored 250 becomes 2.5.
            tmpValue = q.Temp_Offset / 100
            Return DiffToView(CSng(tmpValue))
        End Get
    End Property
    ReadOnly Property TargetPressureConverted(ByVal ZeroPressure As Single) As String
        'used by : UniformityBare	
        'used protocol : Static Pressure
        Get
            ' With no pressure unit configured, this returns "---" with no spaces; StaticPressure
            ' returns "- - -" in the same case.
            If _PressureUnit = PressureUnits.NO_UNITS Then
                Return "---"
            End If
            Dim TargetPressureTemp = q.target_Pressure
            ' Converts the raw target against the caller's zero reference with the argument 2
            ' passed to Pressure_Convert, then returns the result as text.
            TargetPressureTemp = Pressure_Convert(CSng(TargetPressureTemp), ZeroPressure, 2)
            Return CStr(TargetPressureTemp)
        End Get
    End Property
    Public ReadOnly Property Target_Pressure() As Single
        'used by : AvrageTemperature, UniformityBare
        'used protocol : Static Pressure	,	main screen
        Get
            tmpValue = q.target_Pressure
            ' Raw target pressure, with no unit conversion and no NO_UNITS check, unlike
            ' TargetPressureConverted.
            Return CSng(tmpValue)
        End Get
    End Property
    Public ReadOnly Property Cycle() As String
        'used by : AvrageTemperature
        'used protocol : main screen
        Get
            Dim result As String
            ' Cycle 1 shows the off text with the cycle time, and Cycle 2 shows the on text with
            ' it. For example, Cycle = 2 and Cycle_Time = 15 gives "<on text>: 15". Any other
            ' value shows the off text with no time.
            If q.Cycle = 1 Then
                result = CStr(Language("PP_On_Off0") & ": " & q.Cycle_Time)
            ElseIf q.Cycle = 2 Then
                result = CStr(Language("PP_On_Off1") & ": " & q.Cycle_Time)
            Else
                result = Language("PP_On_Off0")
            End If
            Return result
        End Get
    End Property
    Public ReadOnly Property AvrageTemperature() As String
        'used by : Temperature_And_Feeder, AvrageTemperature
        'used protocol : main screen
        Get
            tmpValue = q.Avg_Temp
            ' The average temperature is formatted without a 10000 check, so a stored 10000 is
            ' passed on to TempToView_Int.
            Return TempToView_Int(CShort(tmpValue))
        End Get
    End Property
    Public ReadOnly Property OutsideTemperature() As String
        'used by : AvrageTemperature
        'used protocol : main screen
        Get
            Dim rslt = q.OutTemp
            ' The 10000 marker is tested on the raw value before it is narrowed to Short and
            ' formatted.
            If rslt = 10000 Then Return "- - -"  'return 10000 = disable			
            Return TempToView_Int(CShort(rslt))
        End Get
    End Property
    Public ReadOnly Property TunnelTemperature() As String
        'used by : AvrageTemperature
        'used protocol : main screen
        Get
            tmpValue = q.Tunnel_Temp
            ' Same 10000 test as the outside temperature, applied through the shared tmpValue
            ' field.
            If tmpValue = 10000 Then Return "- - -"
            Return TempToView_Int(CShort(tmpValue))
        End Get
    End Property
    Public ReadOnly Property WindChildTemperature() As String
        'used by : AvrageTemperature
        'used protocol : main screen
        Get
            tmpValue = q.Wind_Child_temp
            ' The wind-chill value follows the same 10000 rule as the tunnel temperature.
            If tmpValue = 10000 Then Return "- - -"
            Return TempToView_Int(CShort(tmpValue))
        End Get
    End Property
    ReadOnly Property EmergincyTemperature(ByVal SensorIndex As Integer) As String
        'used by : AvrageTemperature
        'used protocol : main screen
        Get
            ' SensorIndex indexes Emrg_Temp directly; CopyData transfers only entries 0 and 1.
            If q.Emrg_Temp(SensorIndex) = 10000 Then Return "- - -"
            Return TempToView_Int(q.Emrg_Temp(SensorIndex))
        End Get
    End Property
    ReadOnly Property HumiditySensorsValue(ByVal SensorIndex As Integer) As String
        'used by : AvrageTemperature
        'used protocol : main screen
        Get
            ' -10 marks an absent humidity sensor. Other readings are in tenths and shown with one
            ' decimal: 653 becomes "65.3".
            If q.Hum_Sensors(SensorIndex) = -10 Then Return "- - -"
            Return String.Format("{0:0.0}", q.Hum_Sensors(SensorIndex) / 10)
        End Get
    End Property
    Public ReadOnly Property DailyWater() As String
        'used by : WaterFeed
        'used protocol : main screen
        Get
            ' Water supply is rounded to zero decimals, then Fix drops any fraction that is left;
            ' the number becomes the String return value.
            Return Fix(RoundNumber(q.Water_Suplly, 0))
        End Get
    End Property
    Public ReadOnly Property DailyFeed() As String
        'used by : WaterFeed
        'used protocol : main screen
        Get
            ' Feed supply is first converted to display weight units, then rounded and truncated
            ' the same way as water.
            Return Fix(RoundNumber(WeightToViewNoFormat(q.Feed_Suplly), 0))
        End Get
    End Property
    Public ReadOnly Property AvrageWeight() As String
        'used by : WaterFeed
        'used protocol : main screen, Feeder_Weight, Feed Inventory, Feeder_Weight
        Get
            ' Weight goes through WeightToView with False as its second argument.
            Return WeightToView(q.Weight, False)
        End Get
    End Property
    Public ReadOnly Property NumberOfWeights() As String
        'used by : WaterFeed
        'used protocol : main screen, Feeder_Weight, Feed Inventory, Feeder_Weight
        Get
            Return CStr(q.Number_Of_Weights)
        End Get
    End Property
    ''' <summary>
    ''' Checks in order: a failed pressure card returns the caller's FailString, then no unit
    ''' returns "- - -", and only then is the live Pressure converted against ZeroPressure.
    ''' </summary>
    ReadOnly Property StaticPressure(ByVal PressureCardFailed As Boolean, ByVal ZeroPressure As Single, ByVal FailString As String) As String
        'used by : 	,Ventilation
        'used protocol : Static Pressure	,	main screen
        Get
            If PressureCardFailed = True Then
                Return FailString
            End If
            If _PressureUnit = PressureUnits.NO_UNITS Then
                Return "- - -"
            End If
            Dim _StaticPressure = Pressure_Convert(q.Pressure, ZeroPressure, 2)
            Return CStr(_StaticPressure)
        End Get
    End Property
    ReadOnly Property TemperatureSensorStatus(ByVal SensorIndex As Integer) As String
        'used by : Temperature_And_Feeder
        'used protocol : floor_setr,main screen
        Get
            ' TempSensor returns 10000 both for a stored 10000 and for an index past the array, so
            ' both cases show "- - -".
            If TempSensor(SensorIndex) = 10000 Then
                Return "- - -"
            End If
            ' Bit SensorIndex of the Temp_Sensor mask decides the style. With Temp_Sensor = 5
            ' (binary 101), sensor 0 shows plainly, while sensor 1 gives (5 >> 1) And 1 = 0 and is
            ' wrapped in parentheses.
            If ((q.Temp_Sensor >> SensorIndex) And 1) = 1 Then
                Return TempToView_Int(CShort(TempSensor(SensorIndex)))
            Else
                Return "(" & TempToView_Int(CShort(TempSensor(SensorIndex))) & ")"
            End If
        End Get
    End Property
    ''' <summary>
    ''' Returns the active record's Temp_sensors array. For a version outside 6–8 nothing is
    ''' assigned, so the result is Nothing.
    ''' </summary>
    ReadOnly Property TempSensors() As Short()
        'used by : HumidityOptimizer
        'used protocol : main screen
        Get
            Select Case Table_Version
                Case 6
                    TempSensors = main_screen.Temp_sensors
                Case 7
                    TempSensors = main_screen_Ver_3.Temp_sensors
                Case 8
                    TempSensors = main_screen_Ver_8.Temp_sensors
            End Select
        End Get
    End Property
    ''' <summary>
    ''' An index past the end of the active array returns 10000, which the display getters treat as
    ''' no reading. A version outside 6–8 returns 0.
    ''' </summary>
    ReadOnly Property TempSensor(ByVal index As Integer) As Short
        'used by : AvrageTemperature
        'used protocol : main screen
        Get
            Select Case Table_Version
                Case 6
                    If index > (main_screen.Temp_sensors.Length - 1) Then
                        TempSensor = 10000
                        Exit Property
                    End If
                    TempSensor = (main_screen.temp_sensors(index))

                Case 7
                    If index > (main_screen_Ver_3.Temp_sensors.Length - 1) Then
                        TempSensor = 10000
                        Exit Property
                    End If
                    TempSensor = main_screen_Ver_3.temp_sensors(index)

                Case 8
                    If index > (main_screen_Ver_8.Temp_sensors.Length - 1) Then
                        TempSensor = 10000
                        Exit Property
                    End If
                    TempSensor = main_screen_Ver_8.temp_sensors(index)
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Versions 6 and 7 turn the numeric Timer through FromNumToTime. Version 8 keeps the
    ''' DOS-format Time field and takes only its TIME part. Any other version shows "---".
    ''' </summary>
    Public ReadOnly Property Time() As String
        'used by : AvrageTemperature
        'used protocol : main screen
        Get
            Select Case Table_Version
                Case 6
                    Return Utilities.FromNumToTime(main_screen.Timer)
                Case 7
                    Return Utilities.FromNumToTime(main_screen_Ver_3.Timer)
                Case 8
                    Return CStr(Utilities.FromDosTimeFormatToTime(main_screen_Ver_8.Time, Date_Part.TIME))
                Case Else
                    Return "---"
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Builds a two-entry flag array, set to 1 where a humidity sensor is not -10. Only version 8
    ''' is inspected, so versions 6 and 7 always report both sensors as 0.
    ''' </summary>
    Public ReadOnly Property HumiditySensorStatus() As EXIST_STATUS()
        'used by : HumidityOptimizer
        'used protocol : main screen, humidity_sensor_read_update
        Get
            Dim rslt(1) As Byte
            rslt(0) = 0
            rslt(1) = 0
            Select Case Table_Version
                Case 8
                    If main_screen_Ver_8.Hum_Sensors(0) <> -10 Then
                        rslt(0) = 1
                    End If
                    If main_screen_Ver_8.Hum_Sensors(1) <> -10 Then
                        rslt(1) = 1
                    End If
            End Select
            Return rslt
        End Get
    End Property
    ''' <summary>
    ''' Casts the stored byte to RelayStatus. Unlike the default indexer, it has no -1 guard and no
    ''' on/off folding.
    ''' </summary>
    ReadOnly Property Output(ByVal index As Integer) As RelayStatus
        'used by :
        'used protocol : main screen
        Get
            Select Case Table_Version
                Case 6  'code
                    Return CType(main_screen.Outputs(index), RelayStatus)
                Case 7
                    Return CType(main_screen_Ver_3.Outputs(index), RelayStatus)
                Case 8  'code
                    Return CType(main_screen_Ver_8.Outputs(index), RelayStatus)
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Each branch copies the outputs into a new Byte array before casting, so callers receive an
    ''' array separate from the record's own.
    ''' </summary>
    Public ReadOnly Property Outputs() As RelayStatus()
        'used by : RelaySystem,relays_map
        'used protocol : main screen
        Get
            Select Case Table_Version
                Case 6  'code
                    Dim result(main_screen.Outputs.Length - 1) As Byte
                    Array.Copy(main_screen.Outputs, result, result.Length)
                    Return CType(result, RelayStatus())
                Case 7
                    Dim result(main_screen_Ver_3.Outputs.Length - 1) As Byte
                    Array.Copy(main_screen_Ver_3.Outputs, result, result.Length)
                    Return CType(result, RelayStatus())
                Case 8 'code
                    Dim result(main_screen_Ver_8.Outputs.Length - 1) As Byte
                    Array.Copy(main_screen_Ver_8.Outputs, result, result.Length)
                    Return CType(result, RelayStatus())
            End Select
        End Get
    End Property
    ''' <summary>
    ''' With a zero AlarmCount the result is ALL_ALARMS_ARE_OFF. Otherwise, when the low five bits
    ''' of Alarm_Info (mask 31) are clear, the result is NO_ACTIVE_ALARM, and when any is set it is
    ''' ATLEAST_ONE_ALARM_IS_ON. For example, Alarm_Info = &amp;H0300 has count 3 and low bits 0, so
    ''' it gives NO_ACTIVE_ALARM.
    ''' </summary>
    ReadOnly Property Global_Alarm_Status() As Alarm_Status
        'used by :AlarmList
        'used protocol : main screen
        Get
            If AlarmCount = 0 Then
                Return Alarm_Status.ALL_ALARMS_ARE_OFF
            Else
                Select Case Table_Version
                    Case 6
                        If (main_screen.Net_Alarm.Alarm_Info And 31) = 0 Then
                            Return Alarm_Status.NO_ACTIVE_ALARM	 'alarm state = no alarm
                        End If
                    Case 7
                        If (main_screen_Ver_3.Net_Alarm.Alarm_Info And 31) = 0 Then
                            Return Alarm_Status.NO_ACTIVE_ALARM	 'alarm state = no alarm
                        End If
                    Case 8
                        If (main_screen_Ver_8.Net_Alarm.Alarm_Info And 31) = 0 Then
                            Return Alarm_Status.NO_ACTIVE_ALARM	 'alarm state = no alarm
                        End If
                End Select
                Return Alarm_Status.ATLEAST_ONE_ALARM_IS_ON
            End If
        End Get
    End Property
    ''' <summary>
    ''' The count sits in bits 8–15 of Alarm_Info: &amp;H0512 &gt;&gt; 8 = 5, and 5 And 255 = 5. A
    ''' version outside 6–8 returns 0, which Global_Alarm_Status reads as all alarms off.
    ''' </summary>
    Public ReadOnly Property AlarmCount() As Integer
        'used by : AlarmList,AvrageTemperature
        'used protocol :  Alarm_List, main screen
        'return alarm counter
        Get
            Select Case Table_Version
                Case 6
                    Return (main_screen.Net_Alarm.Alarm_Info >> 8) And 255
                Case 7
                    Return (main_screen_Ver_3.Net_Alarm.Alarm_Info >> 8) And 255
                Case 8
                    Return (main_screen_Ver_8.Net_Alarm.Alarm_Info >> 8) And 255
            End Select
        End Get
    End Property
    ReadOnly Property Feeder(ByVal index As Integer) As String
        'used by : AvrageTemperature
        'used protocol : Feeder_Weight,Broiler Web,Feed Inventory ,main screen
        'Feed_Inv
        Get
            ' Feed inventory is converted to display weight units and formatted with "{0:0}", so
            ' the fraction is rounded away; CopyData transfers only entries 0 and 1.
            Return String.Format("{0:0}", WeightToViewNoFormat(q.Feed_Inv(index)))
        End Get
    End Property
    Public ReadOnly Property Flock() As Integer
        'used by : ShortCut
        'used protocol : main screen
        Get
            ' Only the version 8 layout carries a flock number; every other version returns -999.
            Select Case Table_Version
                Case 8
                    Return (main_screen_Ver_8.Flock)
                Case Else
                    Return -999
            End Select
        End Get
    End Property
    Public ReadOnly Property TableVersion() As TableVersion
        'used by : ShortCut
        'used protocol : main screen
        Get
            ' Casts the numeric Table_Version straight to the TableVersion enum, with no mapping
            ' between them.
            Return CType(Table_Version, TableVersion)
        End Get
    End Property
    ReadOnly Property CurtainPosition(ByVal CurtainIndex As Integer) As Byte
        'used by : 
        'used protocol : main screen		
        Get
            ' Returns the curtain position byte at CurtainIndex from the active record.
            Return q.Curtains(CurtainIndex)
        End Get
    End Property
    Public ReadOnly Property Curtains() As Byte()
        'used by : CurtainsDisplay
        'used protocol : main screen		
        Get
            ' Returns the active record's Curtains array, passed through tmpValue and cast back to
            ' Byte().
            tmpValue = q.Curtains
            Return CType(tmpValue, Byte())
        End Get
    End Property
    Public ReadOnly Property LightStatus(ByVal LightIndex As Integer) As Byte
        'used by : ShortCut
        'used protocol : main screen		
        Get
            ' CopyData transfers four light entries, indexes 0 to 3.
            Return q.Light(LightIndex)
        End Get
    End Property
    ''' <summary>
    ''' Base initialization runs first, then Initialize on the record that matches Table_Version;
    ''' for any other version no record is initialized.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Select Case Table_Version
            Case 6
                main_screen.Initialize()
            Case 7
                main_screen_Ver_3.Initialize()
            Case 8
                main_screen_Ver_8.Initialize()
        End Select
    End Sub

    ''' <summary>
    ''' Dispatches to the transfer routine for the current layout; for a version outside 6–8 nothing
    ''' is copied in either direction.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Select Case Table_Version
            Case 6
                CopyDataVer6(data_direction)
            Case 7
                CopyDataVer7(data_direction)
            Case 8
                CopyDataVer8(data_direction)
        End Select
    End Sub

    ''' <summary>
    ''' Every field is passed to ElementConverterA with conv_buf, the direction and the position n,
    ''' which starts at 1. The call sequence must match the buffer layout exactly, so inserting,
    ''' removing or reordering a call shifts every field after it.
    ''' </summary>
    Private Sub CopyDataVer6(ByVal data_direction As DataDirection)
        Dim sindx As Integer  ' subtable index
        Dim n As Integer = 1
        Utilities.ElementConverterA(conv_buf, main_screen.Net_Alarm.Alarm_Info, data_direction, n)   '1
        For sindx = 0 To 4
            Utilities.ElementConverterA(conv_buf, main_screen.Net_Alarm.Alarm(sindx), data_direction, n)   '1
        Next
        Utilities.ElementConverterA(conv_buf, main_screen.Status, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen.Broodin_zone, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen.Vent_Mode, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen.Vent_Stage_Pre, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen.Cycle, data_direction, n)   '1		
        For sindx = 0 To 3
            Utilities.ElementConverterA(conv_buf, main_screen.Light(sindx), data_direction, n)   '1
        Next
        ' The curtain count follows the array's own Length, while the lights and outputs loops use
        ' fixed upper bounds.
        For sindx = 0 To (main_screen.Curtains.Length - 1)
            Utilities.ElementConverterA(conv_buf, main_screen.Curtains(sindx), data_direction, n)   '12 * 80 = 960
        Next
        ' Outputs uses a fixed bound of 80, so the record's Outputs array must have at least 81
        ' entries for this loop.
        For sindx = 0 To 80
            Utilities.ElementConverterA(conv_buf, main_screen.Outputs(sindx), data_direction, n)   '81 = 80 + 1 for the 3 offset
        Next
        ' Dummy appears only in the version 6 layout, between the outputs and Day; it keeps the
        ' following fields at their positions in the buffer.
        Utilities.ElementConverterA(conv_buf, main_screen.Dummy, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen.Day, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen.Timer, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen.Cycle_Time, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen.Temp_Sensor, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen.Number_Of_Weights, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen.Temp_Offset, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen.Set_Temp, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen.Avg_Temp, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen.House_Temp, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen.Tunnel_Temp, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen.OutTemp, data_direction, n)   '1
        For sindx = 0 To (main_screen.Temp_sensors.Length - 1)
            Utilities.ElementConverterA(conv_buf, main_screen.Temp_sensors(sindx), data_direction, n)   '24				
        Next
        Utilities.ElementConverterA(conv_buf, main_screen.Emrg_Temp(0), data_direction, n)   '2
        Utilities.ElementConverterA(conv_buf, main_screen.Emrg_Temp(1), data_direction, n)   '2
        Utilities.ElementConverterA(conv_buf, main_screen.Hum_Sensors(0), data_direction, n)   '2
        Utilities.ElementConverterA(conv_buf, main_screen.Hum_Sensors(1), data_direction, n)   '2
        Utilities.ElementConverterA(conv_buf, main_screen.Wind_Child_temp, data_direction, n)   '2
        Utilities.ElementConverterA(conv_buf, main_screen.Pressure, data_direction, n)	'4
        Utilities.ElementConverterA(conv_buf, main_screen.target_Pressure, data_direction, n)   '4
        Utilities.ElementConverterA(conv_buf, main_screen.Feed_Suplly, data_direction, n)	'4	
        Utilities.ElementConverterA(conv_buf, main_screen.Water_Suplly, data_direction, n)   '4
        Utilities.ElementConverterA(conv_buf, main_screen.Weight, data_direction, n)	'4		
        Utilities.ElementConverterA(conv_buf, main_screen.Feed_Inv(0), data_direction, n)	'4
        Utilities.ElementConverterA(conv_buf, main_screen.Feed_Inv(1), data_direction, n)	'4
    End Sub
    ''' <summary>
    ''' Same field order as version 6 except that no Dummy is transferred, so Day follows the
    ''' outputs directly.
    ''' </summary>
    Private Sub CopyDataVer7(ByVal data_direction As DataDirection)
        Dim sindx As Integer  ' subtable index
        Dim n As Integer = 1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Net_Alarm.Alarm_Info, data_direction, n)   '1
        For sindx = 0 To 4
            Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Net_Alarm.Alarm(sindx), data_direction, n)   '1
        Next
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Status, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Broodin_zone, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Vent_Mode, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Vent_Stage_Pre, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Cycle, data_direction, n)   '1		
        For sindx = 0 To 3
            Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Light(sindx), data_direction, n)   '1
        Next
        For sindx = 0 To (main_screen_Ver_3.Curtains.Length - 1)
            Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Curtains(sindx), data_direction, n)   '12 * 80 = 960
        Next
        For sindx = 0 To 80
            Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Outputs(sindx), data_direction, n)   '81 = 80 + 1 for the 3 offset
        Next
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Day, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Timer, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Cycle_Time, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Temp_Sensor, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Number_Of_Weights, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Temp_Offset, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Set_Temp, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Avg_Temp, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.House_Temp, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Tunnel_Temp, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.OutTemp, data_direction, n)   '1
        For sindx = 0 To (main_screen_Ver_3.Temp_sensors.Length - 1)
            Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Temp_sensors(sindx), data_direction, n)   '24				
        Next
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Emrg_Temp(0), data_direction, n)   '2
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Emrg_Temp(1), data_direction, n)   '2
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Hum_Sensors(0), data_direction, n)   '2
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Hum_Sensors(1), data_direction, n)   '2
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Wind_Child_temp, data_direction, n)   '2
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Pressure, data_direction, n)	'4
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.target_Pressure, data_direction, n)   '4
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Feed_Suplly, data_direction, n)	'4	
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Water_Suplly, data_direction, n)   '4
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Weight, data_direction, n)	'4		
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Feed_Inv(0), data_direction, n)	'4
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_3.Feed_Inv(1), data_direction, n)	'4
    End Sub
    ''' <summary>
    ''' Differs from version 7 in two places: Flock is transferred after the outputs, and Time
    ''' replaces Timer. The Time field is what the Time property decodes with
    ''' FromDosTimeFormatToTime.
    ''' </summary>
    Private Sub CopyDataVer8(ByVal data_direction As DataDirection)
        Dim sindx As Integer  ' subtable index
        Dim n As Integer = 1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Net_Alarm.Alarm_Info, data_direction, n)   '1
        For sindx = 0 To 4
            Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Net_Alarm.Alarm(sindx), data_direction, n)   '1
        Next
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Status, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Broodin_zone, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Vent_Mode, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Vent_Stage_Pre, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Cycle, data_direction, n)   '1		
        For sindx = 0 To 3
            Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Light(sindx), data_direction, n)   '1
        Next
        For sindx = 0 To (main_screen_Ver_8.Curtains.Length - 1)
            Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Curtains(sindx), data_direction, n)   '12 * 80 = 960
        Next
        For sindx = 0 To 80
            Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Outputs(sindx), data_direction, n)   '81 = 80 + 1 for the 3 offset
        Next
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Flock, data_direction, n)   '2
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Day, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Time, data_direction, n)   '2
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Cycle_Time, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Temp_Sensor, data_direction, n)	'4

        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Number_Of_Weights, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Temp_Offset, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Set_Temp, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Avg_Temp, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.House_Temp, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Tunnel_Temp, data_direction, n)   '1
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.OutTemp, data_direction, n)   '1
        For sindx = 0 To (main_screen_Ver_8.Temp_sensors.Length - 1)
            Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Temp_sensors(sindx), data_direction, n)   '24				
        Next
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Emrg_Temp(0), data_direction, n)   '2
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Emrg_Temp(1), data_direction, n)   '2
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Hum_Sensors(0), data_direction, n)   '2
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Hum_Sensors(1), data_direction, n)   '2
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Wind_Child_temp, data_direction, n)   '2
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Pressure, data_direction, n)	'4
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.target_Pressure, data_direction, n)   '4
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Feed_Suplly, data_direction, n)	'4	
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Water_Suplly, data_direction, n)   '4
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Weight, data_direction, n)	'4		
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Feed_Inv(0), data_direction, n)	'4
        Utilities.ElementConverterA(conv_buf, main_screen_Ver_8.Feed_Inv(1), data_direction, n)	'4
    End Sub
#Region " DataGrid "
    ''' <summary>
    ''' The function has no body, so it returns the default Boolean value, False.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
    End Function

    Public Overrides Sub SetRowsAndColsNum()
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
    End Sub

#End Region

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub
End Class
