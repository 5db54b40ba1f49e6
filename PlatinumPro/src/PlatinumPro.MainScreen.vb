' Decodes one controller's main-screen table from the inherited conversion buffer into a
' MainScreen_Struct and exposes it as display-ready strings and flags. InitializeTable must run
' first: it fills the OFF/ON text list and creates the struct, whose status object class depends
' on the table version. CopyData then picks a version-specific copier. Each copier reads the alarm
' block, then a fixed run of status fields, then, from version 3, the silo records, and then the
' relay and sensor records when the signature byte matches the stored reference. The properties
' read the struct on demand. cDeviceValue fixes each device's display text once, when it is built.
Imports DalnoMex.Utilities
Imports SolnoLio
Imports DalnoMex
Imports DevicesGroupsManager
Public Class MainScreen
    Inherits cPlatinumProTable

#Region "Constants"
    ''' <summary>
    ''' Vent mode codes that Vent_Mode names specially; every other mode code shows the minimum-vent
    ''' text.
    ''' </summary>
    Private Const NATURAL_MODE As Short = 2
    Private Const TUNNEL_MODE As Short = 4
    Private Const NET_ALARM_SIZE As Byte = 12
    Private Const SIGNATURE_DATA_SIZE As Byte = 12
    Private Const TOTAL_EMERGENCY_CARD As Byte = 2
    ''' <summary>
    ''' Codes in m_intCycle that Cycle and CycleStatus test; any other code is shown as OFF.
    ''' </summary>
    Private Const CYCLE_STATUS_OFF As Byte = 1
    Private Const CYCLE_STATUS_ON As Byte = 2

#End Region

#Region "Variables"
    ''' <summary>
    ''' Holds everything decoded by the copiers. It stays Nothing until InitializeTable runs, so any
    ''' property read before that throws a null reference error.
    ''' </summary>
    Protected m_structMainScreen As MainScreen_Struct
    Private tmpValue As Object
    ''' <summary>
    ''' Shared by every cDeviceValue built in this class; SetValue looks converters up by the keys
    ''' "Temperature" and "Weight", so both keys must stay registered here.
    ''' </summary>
    Private m_objValueConverterFunc As New Dictionary(Of String, Func(Of Object, Object))
    ''' <summary>
    ''' Element 0 is the OFF text and element 1 the ON text; properties index it directly with a 0
    ''' or 1 bit or with an ON_OFF value.
    ''' </summary>
    Private ON_OFF_STRING As New List(Of String)
    Private m_arrayByteBufferForBlock() As Byte
    ''' <summary>
    ''' Record count for ReadSensorsPart, refreshed at the start of each call.
    ''' </summary>
    Private Count_Without_Scale_Card As Short
    Private _m_arraySngTotalFeedInventory As Short
#End Region

#Region "Properties"
    ' Constructor
    Public Sub New()
        MyBase.New()
        ' The command ID this table is requested with; the value is used as given.
        m_intTableCommandID = 121
        ' Value convertors
        m_objValueConverterFunc.Add("Temperature", Function(a0 As Object) TempToView_Int(CShort(a0)))
        ' Weight values are cast to Single before WeightToView formats them.
        m_objValueConverterFunc.Add("Weight", Function(a0 As Object) WeightToView(CSng(a0), False))
    End Sub

    ''' <summary>
    ''' Last signature byte accepted by SignaturesHasChange. The copiers read device records only
    ''' while the received signature byte equals this value. Example: the reference is 0 and a poll
    ''' brings 3. Device records are skipped and the old list is kept. The next read of
    ''' SignaturesHasChange returns True and stores 3, and from the next poll on the devices are
    ''' read again.
    ''' </summary>
    Protected m_intSignatureReference As Integer = 0
    ''' <summary>
    ''' Relay and sensor parse failures are counted across polls and reported once the count reaches
    ''' 10000, so one error log entry stands for many failures.
    ''' </summary>
    Private m_intRelayIDParserFailorCounter As Integer = 0
    Private m_intSensorIDParserFailorCounter As Integer = 0

    '--------------'
    '-Net - Alarm -'
    '--------------'
    Public ReadOnly Property Net_Alarm As cNetAlarm
        Get
            ' Returns the same cNetAlarm instance that GetAlarmsPart refills in place on every
            ' copy.
            Return m_structMainScreen.m_objNet_Alarm
        End Get
    End Property

    '-----------------------'
    '-StatusAndInformationData Part-'
    '-----------------------'
    Public ReadOnly Property Day As String
        Get
            Return m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intDay
        End Get
    End Property

    ''' <summary>
    ''' The bits of m_intStatus map to separate switches. Example: a status of &amp;H2D (binary
    ''' 101101) gives temperature curve ON, humidity treatment OFF, cool pad flush ON, nipple flush
    ''' ON and CO2 treatment ON. Bit 4 is not read by any property here.
    ''' </summary>
    Public ReadOnly Property TemperatureCurve As String
        Get
            Dim enumTemperatureCurve As ON_OFF
            ' Setting the enum to Nothing gives its default value, which stands for OFF unless bit
            ' 0 is set.
            enumTemperatureCurve = Nothing
            If m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intStatus And &H1 Then
                ' ON_OFF value is an enum value defined in the DalnoMex object
                enumTemperatureCurve = ON_OFF.ON
            End If
            ' The enum value is used as the list index, so ON_OFF.OFF and ON_OFF.ON must match
            ' positions 0 and 1 of ON_OFF_STRING.
            Return ON_OFF_STRING(enumTemperatureCurve)
        End Get
    End Property

    Public ReadOnly Property HumidityTreatment As String
        Get
            ' Shifting right by one and masking with &H1 isolates bit 1, giving 0 or 1 for the
            ' list index.
            Dim intHumidityTreatment As ON_OFF = CType((((m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intStatus >> 1) And &H1)), ON_OFF)
            Return ON_OFF_STRING(intHumidityTreatment)
        End Get
    End Property

    Public ReadOnly Property CoolPadFlush As String
        Get
            ' Bit 2 of the status byte.
            Dim CoolPadFlushState As Integer = CInt((((m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intStatus >> 2) And &H1)))
            Return ON_OFF_STRING(CoolPadFlushState)
        End Get
    End Property

    Public ReadOnly Property NippleFlush As String
        Get
            ' Bit 3 of the status byte.
            Dim NippleFlushState As Integer = CInt((((m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intStatus >> 3) And &H1)))
            Return ON_OFF_STRING(NippleFlushState)
        End Get
    End Property

    Public ReadOnly Property CO2Treatment As String
        Get
            ' Bit 5 of the status byte; bit 4 is skipped.
            Dim bitCO2Treatment As Integer = CInt((((m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intStatus >> 5) And &H1)))
            Return ON_OFF_STRING(bitCO2Treatment)
        End Get
    End Property

    Public ReadOnly Property HouseMode As String
        Get
            ' The zone number is appended to the language key. Zone 1 looks up "PP_Huose_Mode1",
            ' so each zone value the controller can send needs a matching key.
            Return Language("PP_Huose_Mode" & m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intBroodinZone)
        End Get
    End Property

    Public ReadOnly Property IsRain As String
        Get
            ' The status object is typed Object and read late-bound. The rain field exists only on
            ' the version 2 and later classes, so the version check keeps a version 1 table from a
            ' missing-member failure at run time.
            If Table_Version > 1 Then
                Return Language("PP_IsRain" & m_structMainScreen.m_objMainScreenStatusAndInfoData.m_IsRaining)
            Else
                Return ""
            End If
        End Get
    End Property

    Public ReadOnly Property WindDir As Short
        Get
            If Table_Version > 1 Then
                Return m_structMainScreen.m_objMainScreenStatusAndInfoData.m_WindDir
            Else
                ' Nothing in a Short property returns 0.
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property WindSpeed As Single
        Get
            ' m_WindSpeed exists only from the version 2 status class on. A stored -1 means no
            ' reading and is returned as -1; any other value shows one decimal after
            ' WindSpeedView.
            If Table_Version > 1 Then
                ' IIf evaluates both branches, so WindSpeedView runs even for -1. The formatted
                ' text, such as "3.5", is converted back to Single on return, so the value keeps
                ' only one decimal.
                Return IIf(m_structMainScreen.m_objMainScreenStatusAndInfoData.m_WindSpeed = -1, -1, String.Format("{0:0.0}", WindSpeedView(m_structMainScreen.m_objMainScreenStatusAndInfoData.m_WindSpeed)))
            Else
                Return Nothing
            End If
        End Get
    End Property

    Public ReadOnly Property Vent_Mode As String
        Get
            Dim Vent_Mode_Text As String
            ' VentMode_Minimum_Vent=מינימום אוורור
            ' In tunnel indicate minimum
            Vent_Mode_Text = Language.Item("VentMode_Minimum_Vent")
            ' Any mode code other than 2 or 4, for example 1 or 3, falls through and keeps the
            ' minimum-vent text set above.
            Select Case m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intVentMode
                Case NATURAL_MODE
                    ' VentMode_Natrual=טבעי
                    Vent_Mode_Text = Language.Item("VentMode_Natrual")
                Case TUNNEL_MODE
                    ' VentMode_Tunnel=מינהור
                    ' VentMode_Tunnel=Tunnel
                    Vent_Mode_Text = Language.Item("VentMode_Tunnel")
            End Select
            Return Vent_Mode_Text
        End Get
    End Property

    Public ReadOnly Property PrecisionLevel As Integer
        Get
            Return m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intVentStagePrecition
        End Get
    End Property

    Public ReadOnly Property Set_Temperature As String
        Get
            ' Assigning to the property name sets the return value.
            Set_Temperature = TempToView_Int(m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTargetTemperature)
        End Get
    End Property

    Public ReadOnly Property Set_Temperature_ForReminder As Short
        Get
            ' Returns the raw stored target, not the converted one, so callers can compare it
            ' numerically.
            Set_Temperature_ForReminder = m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTargetTemperature
        End Get
    End Property

    Public ReadOnly Property OffsetTemperature As String
        Get
            ' The offset is stored in hundredths. A stored 150 reaches DiffToView as 1.5.
            Return DiffToView(m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTemperatureOffset / 100)
        End Get
    End Property

    Public ReadOnly Property OutsideTemperature As String
        Get
            Return TempToView_Int(m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intOutsideTemperature)
        End Get
    End Property

    ''' <summary>
    ''' When the unit is Bit a fixed placeholder is shown. Otherwise the stored hundredths are
    ''' divided by 100 before PressureToView.
    ''' </summary>
    Public ReadOnly Property TargetPressureConverted(ZeroPressure As Single) As String
        Get
            If m_objProgramSetup.PressureUnit() = PressureUnits.Bit Then
                Return "- - -"
            Else
                Return PressureToView(m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTargetPressure / 100)
            End If
        End Get
    End Property

    Public ReadOnly Property Cycle As String
        Get
            ' Code 1 gives the OFF text and code 2 the ON text, each followed by ": " and the
            ' cycle time. Example: code 2 with a cycle time of 30 gives the ON text followed by ":
            ' 30". Any other code, such as 0, shows only the OFF text, with no time.
            If m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intCycle = CYCLE_STATUS_OFF Then
                Return ON_OFF_STRING(ON_OFF.OFF) & ": " & m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intCycleTime
            ElseIf m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intCycle = CYCLE_STATUS_ON Then
                Return ON_OFF_STRING(ON_OFF.ON) & ": " & m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intCycleTime
            Else
                Return ON_OFF_STRING(ON_OFF.OFF)
            End If
        End Get
    End Property

    Public ReadOnly Property CycleStatus As String
        Get
            ' Same mapping as Cycle but without the time. Only code 2 gives ON.
            If m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intCycle = CYCLE_STATUS_OFF Then
                Return ON_OFF_STRING(ON_OFF.OFF)
            ElseIf m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intCycle = CYCLE_STATUS_ON Then
                Return ON_OFF_STRING(ON_OFF.ON)
            Else
                Return ON_OFF_STRING(ON_OFF.OFF)
            End If
        End Get
    End Property

    Public ReadOnly Property CycleTime As String
        Get
            ' The Short cycle time is returned as text by implicit conversion.
            Return m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intCycleTime
        End Get
    End Property

    Public ReadOnly Property AvrageTemperature As String
        Get
            Return TempToView_Int(m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intAverageTemperature)
        End Get
    End Property

    '-----------------'
    '-DevicesType Part-'
    '-----------------'



    Public ReadOnly Property DeviceValue(DeviceGroupName As String, _
                    Optional DeviceNumber As Short = 1) As String
        Get
            ' An empty device list returns an empty string rather than failing the query.
            If m_structMainScreen.m_listObjDevicesValues.Count = 0 Then
                Return ""
            End If


            Dim tmp = From x In m_structMainScreen.m_listObjDevicesValues _
                      Where x.DeviceGroupName = DeviceGroupName

            ' If the group has no device at all, an empty string is returned. This is the same
            ' result as a missing device number below.
            If tmp.FirstOrDefault() Is Nothing Then
                Return ""
            End If

            ' The caller's DeviceNumber is one higher than the number stored in cDeviceValue. The
            ' default of 1 matches the device stored as 0.
            Dim tmpDeviceValueList = From x In m_structMainScreen.m_listObjDevicesValues _
                      Where x.DeviceGroupName = DeviceGroupName And x.DeviceNumber = DeviceNumber - 1


            If tmpDeviceValueList.FirstOrDefault() Is Nothing Then

                Return ""

            End If
            ' FirstOrDefault runs the query again; the match was checked for Nothing just above.
            Return tmpDeviceValueList.FirstOrDefault().Value
        End Get
    End Property

    Public ReadOnly Property SiloValue(Optional DeviceNumber As Short = 1) As String
        Get

            ' Returns "-1" when that silo has not been read. Keys start at 1 (see ReadSiloPart), so the
            ' default DeviceNumber of 1 is the first silo. The value is shown as a whole number
            ' after the weight conversion.
            If Not m_structMainScreen.m_IntSiloInventory.ContainsKey(DeviceNumber) Then

                Return "-1"

            End If


            ' The stored Short goes through WeightToViewNoFormat and is then shown with no
            ' decimals.
            Return String.Format("{0:0}", WeightToViewNoFormat(m_structMainScreen.m_IntSiloInventory(DeviceNumber)))

        End Get
    End Property


    Public ReadOnly Property TotalGroupActiveDevices(DeviceGroupName As String) As String
        Get

            ' Returns an empty string for an empty list or an unknown group, the OFF text when no
            ' device in the group is active, and otherwise the active count as text. Example:
            ' three active fans give "3".
            If m_structMainScreen.m_listObjDevicesValues.Count = 0 Then

                Return ""

            End If


            Dim tmp = From x In m_structMainScreen.m_listObjDevicesValues _
                      Where x.DeviceGroupName = DeviceGroupName

            If tmp.FirstOrDefault() Is Nothing Then

                Return ""

            End If


            ' Activity comes from cDeviceValue.IsActive, so only relay and triac card kinds can
            ' count; sensors never add to the total.
            Dim OnCount = (From x In m_structMainScreen.m_listObjDevicesValues _
                      Where x.DeviceGroupName = DeviceGroupName And x.IsActive).ToList.Count

            If OnCount = 0 Then
                Return ON_OFF_STRING(ON_OFF.OFF)
            Else
                Return OnCount
            End If


        End Get
    End Property

    ''' <summary>
    ''' Unlike DeviceValue, the device number here is compared as given, with no offset of one.
    ''' </summary>
    Public ReadOnly Property IsGroupDevicActive(DeviceGroupName As String,
                                                DeviceNumber As Short) As Boolean
        Get

            Dim tmpDeviceValueList = From x In m_structMainScreen.m_listObjDevicesValues _
                  Where x.DeviceGroupName = DeviceGroupName And x.DeviceNumber = DeviceNumber


            Dim firstDevice = tmpDeviceValueList.FirstOrDefault()
            ' An unknown group or number reports inactive rather than failing.
            If firstDevice Is Nothing Then
                Return False
            End If
            Return firstDevice.IsActive

        End Get
    End Property

    Public ReadOnly Property TunnelTemperature As String
        Get
            Return TempToView_Int(m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTunnelTemperature)
        End Get
    End Property

    Public ReadOnly Property WindChildTemperature As String
        Get
            Return TempToView_Int(m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intWindChillTemperature)
        End Get
    End Property

    Public ReadOnly Property EmergincyTemperature(SensorIndex As Integer) As String
        Get
            ' Index 0 selects the first emergency sensor; any other index, such as 1 or -1,
            ' selects the second.
            If (SensorIndex = 0) Then
                Return TempToView_Int(m_structMainScreen.m_objMainScreenStatusAndInfoData.m_listIntEmergencyTemperature1)
            Else
                Return TempToView_Int(m_structMainScreen.m_objMainScreenStatusAndInfoData.m_listIntEmergencyTemperature2)
            End If
        End Get
    End Property

    Public ReadOnly Property DailyWater As String
        Get
            ' Daily water is stored in tenths. The value is divided by 10, rounded to zero places
            ' by RoundNumber, and any fraction left is dropped by Fix. A stored 1230 shows as 123.
            Return Fix(RoundNumber((m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intDailyWater / 10), 0))
        End Get
    End Property

    Public ReadOnly Property DailyFeed As String
        Get
            ' Daily feed is also stored in tenths, but it goes through the weight conversion
            ' before rounding, so the shown number is in the display weight unit.
            Return Fix(RoundNumber(WeightToViewNoFormat(m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intDailyFeed / 10), 0))
        End Get
    End Property

    Public ReadOnly Property AvrageWeight As String
        Get
            ' Average weight is stored in thousandths. A stored 2350 is passed on as 2.35.
            Return WeightToView((m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intAverageWeight / 1000), False)
        End Get
    End Property

    Public ReadOnly Property NumberOfWeights As String
        Get
            Return m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intNumberOfWeights
        End Get
    End Property

    Public ReadOnly Property Time As String
        Get
            ' The stored time is a packed Short that FromDosTimeFormatToTime turns into display
            ' text.
            Return FromDosTimeFormatToTime(m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTime)
        End Get
    End Property
    Public ReadOnly Property SetTemp As String
        Get
            Return TempToView_Int(m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTargetTemperature)
        End Get
    End Property

    Public ReadOnly Property Global_Alarm_Status As Alarm_Status
        Get
            ' With no alarms counted the status is NO_Alarms. Otherwise the low five bits of
            ' Alarm_Info decide. Example: Alarm_Info &H0203 has count 2 and low bits 3, so it
            ' gives Controll_Priority1. &H0200 has count 2 and low bits 0, so it gives
            ' Alert_Alarms.
            If AlarmCount = 0 Then
                Global_Alarm_Status = Alarm_Status.NO_Alarms
            Else
                ' Does it contain net alarms (data is a bit not important...
                If (m_structMainScreen.m_objNet_Alarm.Alarm_Info And &H1F) = 0 Then
                    Return Alarm_Status.Alert_Alarms
                Else
                    Return Alarm_Status.Controll_Priority1
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property AlarmCount As Integer
        Get
            ' The alarm count sits in bits 8 to 15 of Alarm_Info. Shifting right by 8 and masking
            ' with &HFF extracts it, so &H0305 gives 3.
            AlarmCount = m_structMainScreen.m_objNet_Alarm.Alarm_Info >> 8
            AlarmCount = AlarmCount And &HFF
        End Get
    End Property

    Public ReadOnly Property Flock As Integer
        Get
            Dim test1 As Integer = m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intFlock
            Return test1
        End Get
    End Property

    Public ReadOnly Property TableVersion As TableVersion
        Get
            ' Exposes the inherited numeric version as the TableVersion enum.
            Return CType(Table_Version, TableVersion)
        End Get
    End Property


    Public ReadOnly Property AtticTemperature As String
        Get
            Return TempToView_Int(m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intAtticTemperature)
        End Get
    End Property

    Public ReadOnly Property StaticPressure(
                PressureCardFailed As Boolean,
                ZeroPressure As Single,
                FailString As String) As String
        Get
            ' Is pressure card fail ?
            If PressureCardFailed Then
                ' A failed pressure card takes priority over the unit check and shows the caller's
                ' failure text.
                Return FailString
            End If
            If m_objProgramSetup.PressureUnit() = PressureUnits.Bit Then
                Return "- - -"
            Else
                ' Stored pressure is in hundredths and is divided by 100 before conversion.
                Return PressureToView(m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intPressure / 100)
            End If

        End Get
    End Property

    Public ReadOnly Property TargetPressureAsString As String
        Get
            If m_objProgramSetup.PressureUnit() = PressureUnits.Bit Then
                Return "- - -"
            Else
                ' Target_Pressure returns an Object, which is converted to String here.
                Return Target_Pressure
            End If
        End Get
    End Property

    Public ReadOnly Property Target_Pressure As Object
        Get
            Return PressureToView(m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTargetPressure / 100)
        End Get
    End Property

    Public ReadOnly Property Wod_Pressure As Object
        Get
            ' The WOD pressure field exists only on the version 4 status class. Unlike the other
            ' pressures, it goes to PressureToView without being divided by 100.
            If (Table_Version >= 4) Then
                Return PressureToView(m_structMainScreen.m_objMainScreenStatusAndInfoData.m_WodPressure)
            Else
                Return ""
            End If

        End Get
    End Property

    ' If the return value is 255 show '- - -'
    Public ReadOnly Property Humidity_avg As String
        Get
            If (m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intHumidityAverage = 255) Then
                Humidity_avg = "- - -"
            Else
                ' Other values show as a whole number with no decimals.
                Humidity_avg = String.Format("{0:0}", m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intHumidityAverage)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reading this property changes state. The first read after the received signature byte
    ''' changes returns True and adopts the new byte, and later reads return False until it changes
    ''' again. Because the copiers read devices only when the byte matches the reference, this
    ''' property must be read to resume device updates after a change.
    ''' </summary>
    Public ReadOnly Property SignaturesHasChange As Boolean
        Get
            ' The Integer reference is compared with the Byte signature value received in the last
            ' copy.
            If m_intSignatureReference <> m_structMainScreen.m_objMainScreenStatusAndInfoData.m_boolSignatureHasChange Then
                m_intSignatureReference = m_structMainScreen.m_objMainScreenStatusAndInfoData.m_boolSignatureHasChange
                Return True
            End If
            Return False
        End Get
    End Property

#End Region

#Region "Initializations"

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        ' The base initialization runs first, and then the OFF and ON texts are appended in that
        ' order so that index 0 is OFF. The silo group size is queried from the devices groups
        ' manager. Last, the struct is created with the status class for m_enumTableVersion.
        ' Calling this again appends another pair to the OFF/ON list, but the first pair keeps
        ' positions 0 and 1.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' ONOFF
        ON_OFF_STRING.AddRange({Language("PP_OFF"), Language("PP_ONN")})

        ' The maximum silos group could be different from controller to controller. It is found according to the controller configuration file assigned to the member device.
        m_objDevicesGroupsManager.MaxDevicesInGroup("Silo", 0)

        ' Instanciate the table struct
        m_structMainScreen = New MainScreen_Struct(m_enumTableVersion)

    End Sub

#End Region

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Versions 4 and 5 share one layout. Any version not listed copies nothing, and the struct
        ' keeps its last values.
        Select Case Table_Version
            Case TableVersion.Table_V1
                CopyDataVer1(data_direction)
            Case TableVersion.Table_V2
                CopyDataVer2(data_direction)
            Case TableVersion.Table_V3
                CopyDataVer3(data_direction)
            Case TableVersion.Table_V4, TableVersion.Table_V5
                CopyDataVer4(data_direction)
        End Select
    End Sub

#Region "Copy Data"
    ''' <summary>
    ''' Reads the alarm block at index: Alarm_Info, then the five alarm entries, and moves index
    ''' past it.
    ''' </summary>
    Private Sub GetAlarmsPart(ByRef index As Integer, ByVal net_alarm As cNetAlarm)
        ' One Short is reused for every entry; being a value type, each Add stores the value it
        ' held at that moment.
        Dim alarm As Short
        ' The alarm block is always read from the buffer, whatever the direction passed to the
        ' copier.
        ElementConverterA(conv_buf, net_alarm.Alarm_Info, DataDirection.DATA_TO_PC, index)
        ' The list is cleared first, so after each call it holds exactly the five entries just
        ' read.
        net_alarm.Alarm.Clear()
        For i As Integer = 0 To 4
            ElementConverterA(conv_buf, alarm, DataDirection.DATA_TO_PC, index)
            net_alarm.Alarm.Add(alarm)
        Next
        net_alarm.SetAlarmID()
    End Sub

    Public Sub CopyDataVer1(ByVal data_direction As DataDirection)
        ' Reading starts at buffer position 1, and each ElementConverterA call reads one field at
        ' index and moves index past it. The order of the calls below is the version 1 layout and
        ' must not change. This layout has no wind, rain, silo or WOD fields.
        Dim index As Integer = 1
        GetAlarmsPart(index, m_structMainScreen.m_objNet_Alarm)

        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intDailyFeed, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intDailyWater, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intAverageWeight, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intPressure, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTargetPressure, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intFlock, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intDay, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTime, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intCycleTime, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intNumberOfWeights, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTemperatureOffset, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTargetTemperature, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intAverageTemperature, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intHouseTemperature, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTunnelTemperature, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intOutsideTemperature, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_listIntEmergencyTemperature1, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_listIntEmergencyTemperature2, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intWindChillTemperature, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intAtticTemperature, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intStatus, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intBroodinZone, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intVentMode, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intVentStagePrecition, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intCycle, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intHumidityAverage, _
                          data_direction, _
                          index)

        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_boolSignatureHasChange, _
                          data_direction, _
                          index)

        ' Device records follow the status fields only while the received signature matches the
        ' reference. Otherwise they are skipped and the previous device list stays in place.
        If m_intSignatureReference = m_structMainScreen.m_objMainScreenStatusAndInfoData.m_boolSignatureHasChange Then
            ReadDeviceData(index)
        End If

    End Sub

    Public Sub CopyDataVer2(ByVal data_direction As DataDirection)
        ' Same layout as version 1, with wind speed after the average weight, wind direction after
        ' the day, and the rain flag after the average humidity.
        Dim index As Integer = 1
        GetAlarmsPart(index, m_structMainScreen.m_objNet_Alarm)

        ElementConverterA(conv_buf, _
                         m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intDailyFeed, _
                         data_direction, _
                         index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intDailyWater, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intAverageWeight, _
                          data_direction, _
                          index)

        ' Inserting wind speed here shifts every later field, so this order must match the version
        ' 2 layout exactly.
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_WindSpeed, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intPressure, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTargetPressure, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intFlock, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intDay, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_WindDir, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTime, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intCycleTime, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intNumberOfWeights, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTemperatureOffset, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTargetTemperature, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intAverageTemperature, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intHouseTemperature, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTunnelTemperature, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intOutsideTemperature, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_listIntEmergencyTemperature1, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_listIntEmergencyTemperature2, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intWindChillTemperature, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intAtticTemperature, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intStatus, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intBroodinZone, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intVentMode, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intVentStagePrecition, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intCycle, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intHumidityAverage, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                          m_structMainScreen.m_objMainScreenStatusAndInfoData.m_IsRaining, _
                          data_direction, _
                          index)
        ElementConverterA(conv_buf, _
                         m_structMainScreen.m_objMainScreenStatusAndInfoData.m_boolSignatureHasChange, _
                         data_direction, _
                         index)

        ' The rain flag and signature end the static part, and device records, when read, start
        ' right after them.
        If m_intSignatureReference = m_structMainScreen.m_objMainScreenStatusAndInfoData.m_boolSignatureHasChange Then
            ReadDeviceData(index)
        End If

    End Sub

    Public Sub CopyDataVer3(ByVal data_direction As DataDirection)
        ' Same static layout as version 2. After the signature, the silo records come before any
        ' device records.
        Dim index As Integer = 1

        ' Get alarms part
        GetAlarmsPart(index, m_structMainScreen.m_objNet_Alarm)

        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intDailyFeed, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intDailyWater, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intAverageWeight, data_direction, index)

        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_WindSpeed, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intPressure, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTargetPressure, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intFlock, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intDay, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_WindDir, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTime, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intCycleTime, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intNumberOfWeights, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTemperatureOffset, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTargetTemperature, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intAverageTemperature, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intHouseTemperature, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTunnelTemperature, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intOutsideTemperature, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_listIntEmergencyTemperature1, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_listIntEmergencyTemperature2, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intWindChillTemperature, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intAtticTemperature, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intStatus, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intBroodinZone, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intVentMode, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intVentStagePrecition, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intCycle, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intHumidityAverage, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_IsRaining, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_boolSignatureHasChange, data_direction, index)

        ' If the signature hash changed - fill the devices
        m_structMainScreen.m_IntSiloInventory.Clear()
        ' The silo dictionary is cleared and refilled on every poll, whatever the signature.
        ' ReadSiloPart moves index past the silo block, so the device records read next start at
        ' the right place.
        ReadSiloPart(index)
        If m_intSignatureReference = m_structMainScreen.m_objMainScreenStatusAndInfoData.m_boolSignatureHasChange Then
            ' Read devices (change)
            ReadDeviceData(index)
        End If

    End Sub

    Public Sub CopyDataVer4(ByVal data_direction As DataDirection)
        ' Same as version 3, with the WOD pressure field inserted between wind speed and static
        ' pressure.
        Dim index As Integer = 1

        ' Get alarms part
        GetAlarmsPart(index, m_structMainScreen.m_objNet_Alarm)

        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intDailyFeed, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intDailyWater, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intAverageWeight, data_direction, index)

        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_WindSpeed, data_direction, index)
        ' The WOD pressure field sits between wind speed and static pressure and shifts all later
        ' fields.
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_WodPressure, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intPressure, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTargetPressure, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intFlock, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intDay, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_WindDir, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTime, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intCycleTime, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intNumberOfWeights, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTemperatureOffset, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTargetTemperature, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intAverageTemperature, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intHouseTemperature, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intTunnelTemperature, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intOutsideTemperature, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_listIntEmergencyTemperature1, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_listIntEmergencyTemperature2, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intWindChillTemperature, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intAtticTemperature, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intStatus, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intBroodinZone, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intVentMode, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intVentStagePrecition, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intCycle, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_intHumidityAverage, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_IsRaining, data_direction, index)
        ElementConverterA(conv_buf, m_structMainScreen.m_objMainScreenStatusAndInfoData.m_boolSignatureHasChange, data_direction, index)


        ' Logs the buffer position where the static part ends, which helps check the layout
        ' against what the controller sends.
        WriteLoggerFile("Main screen", "CopyDataVer4", , , "index at the end of static part: " + CStr(index))

        ' If the signature hash changed - fill the devices
        m_structMainScreen.m_IntSiloInventory.Clear()
        ' Silo records always come next in the buffer; device records follow only when the
        ' signature matches.
        ReadSiloPart(index)
        If m_intSignatureReference = m_structMainScreen.m_objMainScreenStatusAndInfoData.m_boolSignatureHasChange Then
            ' Read devices (change)
            ReadDeviceData(index)
        End If
    End Sub

    Private Sub ReadDeviceData(ByRef index As Integer)
        ' The list is rebuilt from scratch, so a device missing from this poll disappears from
        ' every lookup.
        m_structMainScreen.m_listObjDevicesValues.Clear()

        ' Relays come before sensors in the buffer, and index carries on from one reader to the
        ' next, so the order must stay.
        ReadRelaysPart(index)
        WriteLoggerFile("Main screen", "CopyDataVer4", , , "index at the end of ReadRelaysPart part: " + CStr(index))
        ' Memory version 4 and below use the layered sensor count; later versions use the count of
        ' devices without a scale card.
        If m_intMemoryVersion <= 4 Then

            ReadSensorsPartLayers(index)

        Else
            ReadSensorsPart(index)

        End If
    End Sub


    Private Sub ReadRelaysPart(ByRef index As Integer)

        Dim structControllerDevicesStatus As ControllerDevicesStatus
        Dim structDevicesValuesData As cDeviceValue
        Dim DeviceGroupName As String
        Dim cardKind As CARD_KIND
        Dim i As Integer

        ' One record is read for each output device the groups manager counts for display. Each
        ' record is the device ID followed by a Short status for memory version 13 and above, or a
        ' Byte status before that.
        For i = 0 To m_objDevicesGroupsManager.TotalOutputDevicesConnectedForDisplay - 1
            ' A failure inside a record is only counted. The loop goes on from wherever index was
            ' left, and that record is not added to the list.
            Try
                ' set to default data
                structControllerDevicesStatus = Nothing
                ' get data from buffer
                ElementConverterA(conv_buf, _
                    structControllerDevicesStatus.DeviceID, _
                    DataDirection.BufferFromCU, _
                    index)

                ' Explanation for the "status" variable in the old table version (~14):
                '*In old version of the table (< 13) the status bits definition is on index "1" to 6.
                '*In newer (>= 13) version from index "1" to "4" there is a number that represent the device condition
                '  ('MODE_EXTENDED_1' for example).
                '  *This is correct for deraining because the relay representation in the table not consaider to the "on/off"
                '  state of the relay, but represent the number of the ON ZONE cooling level!!!

                ' get data from buffer
                If (m_intMemoryVersion >= 13) Then
                    ElementConverterA(conv_buf, _
                        structControllerDevicesStatus.ShortStatus, _
                        DataDirection.BufferFromCU, _
                        index)

                Else
                    ElementConverterA(conv_buf, _
                       structControllerDevicesStatus.Status, _
                       DataDirection.BufferFromCU, _
                       index)

                End If


                ' The group name decides both the fan check below and how cDeviceValue formats the
                ' value.
                DeviceGroupName = m_objDevicesGroupsManager.GroupKeyName(structControllerDevicesStatus.DeviceID)

                cardKind = m_objDevicesGroupsManager.GetDeviceCardType(structControllerDevicesStatus.DeviceID)

                ' Check if fan in tunel , extract , stir 

                If (DeviceGroupName = "TunnelFan" Or DeviceGroupName = "ExhaustFan" Or DeviceGroupName = "StirFan") Then

                    ' For tunnel, exhaust and stir fans on a triac220V_4module card, any nonzero
                    ' Byte status is reduced to 1.
                    If (cardKind = CARD_KIND.triac220V_4module) Then

                        ' check if status is on
                        If structControllerDevicesStatus.Status <> 0 Then
                            ' set the status to 1 represing that the fan is off
                            structControllerDevicesStatus.Status = 1
                        End If
                    End If
                End If

                ' Sets device value
                If (m_intMemoryVersion >= 13) Then
                    ' For memory version 13 and above the Short status becomes the device value.
                    ' Relays pass 0 as the active-zone flag, and the group name is passed both as
                    ' the group and as the display name.
                    structDevicesValuesData = New cDeviceValue(
                        DeviceGroupName,
                        m_objDevicesGroupsManager.GroupKeyName(structControllerDevicesStatus.DeviceID),
                        structControllerDevicesStatus.DeviceID,
                        structControllerDevicesStatus.ShortStatus,
                        0,
                        cardKind,
                        Language("PP_ONN"),
                        Language("PP_OFF"),
                        m_objValueConverterFunc)
                Else
                    ' Before memory version 13 the Byte status is the device value.
                    structDevicesValuesData = New cDeviceValue(
                        DeviceGroupName,
                        m_objDevicesGroupsManager.GroupKeyName(structControllerDevicesStatus.DeviceID),
                        structControllerDevicesStatus.DeviceID,
                        structControllerDevicesStatus.Status,
                        0,
                        cardKind,
                        Language("PP_ONN"),
                        Language("PP_OFF"),
                        m_objValueConverterFunc)

                End If


                ' Add to the relay list
                m_structMainScreen.m_listObjDevicesValues.Add(structDevicesValuesData)
            Catch ex As Exception

                ' Counter on the error - in order to prevent error lost the error is activated every 10000 fails
                m_intRelayIDParserFailorCounter += 1

            End Try

        Next
        ' Write error in log file
        If (m_intRelayIDParserFailorCounter >= 10000) Then
            ' The failure counter persists across polls and is reset only when it reaches
            ' 10000 or more, so one log entry is written per 10000 or more failed records.
            WriteErrorToFile("MainScreen", "ReadRelaysPart", m_intControllerID, , "Failed To Parse Relay ID")
            m_intRelayIDParserFailorCounter = 0
        End If
    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Read sensors part but the sensors are in layers (old controller)
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub ReadSensorsPartLayers(ByRef index As Integer)

        Dim controlerSensorsStatus As ControllerSensorsStatus
        Dim structDevicesValuesData As cDeviceValue
        Dim DeviceGroupName As String
        Dim cardKind As CARD_KIND
        Dim i As Integer
        ' One record is read for each entry in the inout devices map. Every record's ID, value and
        ' active-zone byte are read even when the ID is 0, so index stays aligned with the buffer,
        ' but only IDs above 0 become list entries.
        For i = 0 To m_objDevicesGroupsManager.IOMap.InoutDevicesMap.Count - 1
            Try

                ' set to default data
                controlerSensorsStatus = Nothing
                ' get data from buffer
                ElementConverterA(conv_buf, _
                    controlerSensorsStatus.SensorID, _
                    DataDirection.BufferFromCU, _
                    index)
                ' get data from buffer
                ElementConverterA(conv_buf,
                    controlerSensorsStatus.Value,
                    DataDirection.BufferFromCU,
                    index)

                ' get data from buffer
                ElementConverterA(conv_buf, _
                    controlerSensorsStatus.IsActiveZone,
                    DataDirection.BufferFromCU,
                    index)

                If controlerSensorsStatus.SensorID > 0 Then

                    ' The inner Try catches lookup or build failures for a single sensor. The
                    ' outer Try catches read failures. Both add to the same sensor failure
                    ' counter.
                    Try
                        DeviceGroupName = m_objDevicesGroupsManager.GroupKeyName(controlerSensorsStatus.SensorID)

                        cardKind = m_objDevicesGroupsManager.GetDeviceCardType(controlerSensorsStatus.SensorID)
                        ' Set device status
                        structDevicesValuesData = New cDeviceValue(
                                                DeviceGroupName,
                                                m_objDevicesGroupsManager.GroupKeyName(controlerSensorsStatus.SensorID),
                                                controlerSensorsStatus.SensorID,
                                                controlerSensorsStatus.Value,
                                                controlerSensorsStatus.IsActiveZone,
                                                cardKind,
                                                Language("PP_ONN"),
                                                Language("PP_OFF"),
                                                m_objValueConverterFunc)


                        ' Add to the senseor list
                        m_structMainScreen.m_listObjDevicesValues.Add(structDevicesValuesData)
                    Catch ex As Exception

                        m_intSensorIDParserFailorCounter += 1

                    End Try

                End If
            Catch ex As Exception
                ' Counter on the error - in order to prevent error lost the error is activated every 10000 fails
                m_intSensorIDParserFailorCounter += 1

            End Try
        Next
        ' Write error in log file
        If (m_intSensorIDParserFailorCounter >= 10000) Then
            ' The sensor failure counter is reported and reset here, separately from the relay
            ' counter.
            WriteErrorToFile("MainScreen", "ReadRelaysPart", m_intControllerID, , "Failed To Parse Relay ID")
            m_intSensorIDParserFailorCounter = 0
        End If
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Read sensors part including elevator load cells
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub ReadSensorsPart(ByRef index As Integer)
        Dim controlerSensorsStatus As ControllerSensorsStatus
        Dim structDevicesValuesData As cDeviceValue
        Dim DeviceGroupName As String
        Dim cardKind As CARD_KIND
        Dim i As Integer
        ' The record count comes from the groups manager's count of devices without a card, called
        ' with 4, and is stored in the field before the loop uses it.
        Count_Without_Scale_Card = m_objDevicesGroupsManager.GetNumberOfDevicesWithoutCard(4)

        ' The record format matches the layered reader: ID, Short value, then the active-zone
        ' byte. IDs of 0 or less are read past but not listed.
        For i = 0 To Count_Without_Scale_Card - 1
            Try

                ' set to default data
                controlerSensorsStatus = Nothing
                ' get data from buffer
                ElementConverterA(conv_buf, _
                    controlerSensorsStatus.SensorID, _
                    DataDirection.BufferFromCU, _
                    index)
                ' get data from buffer
                ElementConverterA(conv_buf, _
                    controlerSensorsStatus.Value, _
                    DataDirection.BufferFromCU, _
                    index)

                ' get data from buffer
                ElementConverterA(conv_buf, _
                    controlerSensorsStatus.IsActiveZone, _
                    DataDirection.BufferFromCU, _
                    index)

                If controlerSensorsStatus.SensorID > 0 Then

                    Try
                        DeviceGroupName = m_objDevicesGroupsManager.GroupKeyName(controlerSensorsStatus.SensorID)

                        cardKind = m_objDevicesGroupsManager.GetDeviceCardType(controlerSensorsStatus.SensorID)
                        ' Set device status
                        structDevicesValuesData = New cDeviceValue(
                                             DeviceGroupName,
                                             m_objDevicesGroupsManager.GroupKeyName(controlerSensorsStatus.SensorID),
                                             controlerSensorsStatus.SensorID,
                                             controlerSensorsStatus.Value,
                                             controlerSensorsStatus.IsActiveZone,
                                             cardKind,
                                             Language("PP_ONN"),
                                             Language("PP_OFF"),
                                             m_objValueConverterFunc)


                        ' Add to the senseor list
                        m_structMainScreen.m_listObjDevicesValues.Add(structDevicesValuesData)
                    Catch ex As Exception

                        m_intSensorIDParserFailorCounter += 1

                    End Try

                End If
            Catch ex As Exception
                ' Counter on the error - in order to prevent error lost the error is activated every 10000 fails
                m_intSensorIDParserFailorCounter += 1

            End Try
        Next

        ' Write error in log file
        If (m_intSensorIDParserFailorCounter >= 10000) Then
            ' The counter is reset after logging, so the next report needs another 10000 failures.
            WriteErrorToFile("MainScreen", "ReadRelaysPart", m_intControllerID, , "Failed To Parse Relay ID")
            m_intSensorIDParserFailorCounter = 0
        End If
    End Sub

    Private Sub ReadSiloPart(ByRef index As Integer)
        Dim controlerSilosStatus As ControllerSiloStatus
        Dim PlaceHolderForValue As Short
        ' One record is read for each silo the group allows: the ID, a two-byte value and the
        ' active-zone byte.
        For i As Integer = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("Silo", 0) - 1
            ' Get the data
            Try
                controlerSilosStatus = Nothing
                ElementConverterA(conv_buf, controlerSilosStatus.SiloID, DataDirection.BufferFromCU, index)
                ' Changed for 2 bytes
                Try
                    ' A failed value read stores -100 and continues with the active-zone byte, so
                    ' one bad value does not skip the rest of the record.
                    ElementConverterA(conv_buf, PlaceHolderForValue, DataDirection.BufferFromCU, index)
                    controlerSilosStatus.Value = PlaceHolderForValue
                Catch ex As Exception
                    controlerSilosStatus.Value = -100
                End Try
                ' The ID and active-zone byte are read to keep index aligned but are not stored.
                ' The value is keyed by loop position plus one, so the third record becomes silo
                ' 3. If any read fails, the outer Catch skips the entry, and SiloValue then
                ' returns "-1" for that silo. The callers clear the dictionary first, so Add never
                ' meets a duplicate key.
                ElementConverterA(conv_buf, controlerSilosStatus.IsActiveZone, DataDirection.BufferFromCU, index)
                ' Read the value
                m_structMainScreen.m_IntSiloInventory.Add(i + 1, controlerSilosStatus.Value)

            Catch ex As Exception

            End Try
        Next

    End Sub

#End Region

#Region "Structures"
    ''' <summary>
    ''' Status holds the Byte status of memory versions before 13 and ShortStatus the wider status
    ''' of later ones; only the one matching the memory version is filled.
    ''' </summary>
    Private Structure ControllerDevicesStatus
        Public DeviceID As Integer
        Public Status As Byte
        Public ShortStatus As Short
    End Structure
    ''' <summary>
    ''' One sensor record as laid out in the buffer. IsActiveZone is passed to cDeviceValue, where
    ''' any nonzero byte counts as active.
    ''' </summary>
    Private Structure ControllerSensorsStatus
        Public SensorID As Integer
        Public Value As Short
        Public IsActiveZone As Byte
    End Structure
    ''' <summary>
    ''' Same shape as a sensor record; only Value is kept after reading.
    ''' </summary>
    Structure ControllerSiloStatus
        Public SiloID As Integer
        Public Value As Short
        Public IsActiveZone As Byte
    End Structure

    ''' <summary>
    ''' Version 1 status fields, filled in buffer order by the copiers. Feed and water are in
    ''' tenths, average weight in thousandths, and pressure and temperature offset in hundredths.
    ''' m_intStatus packs the switch bits, m_intHumidityAverage uses 255 for no reading, and
    ''' m_boolSignatureHasChange is a byte value compared with the stored reference, not a
    ''' true/false flag.
    ''' </summary>
    Public Class MainScreenStatusAndInfoData
        Public m_intDailyFeed As Single
        Public m_intDailyWater As Single
        Public m_intAverageWeight As Single
        Public m_intPressure As Short
        Public m_intTargetPressure As Short
        Public m_intFlock As Short
        Public m_intDay As Short
        Public m_intTime As Short
        Public m_intCycleTime As Short
        Public m_intNumberOfWeights As Short
        Public m_intTemperatureOffset As Short
        Public m_intTargetTemperature As Short
        Public m_intAverageTemperature As Short
        Public m_intHouseTemperature As Short
        Public m_intTunnelTemperature As Short
        Public m_intOutsideTemperature As Short

        Public m_listIntEmergencyTemperature1 As Short
        Public m_listIntEmergencyTemperature2 As Short

        Public m_intWindChillTemperature As Short

        Public m_intAtticTemperature As Short
        Public m_intStatus As Byte
        Public m_intBroodinZone As Byte
        Public m_intVentMode As Byte
        Public m_intVentStagePrecition As Byte
        Public m_intCycle As Byte
        Public m_intHumidityAverage As Byte
        Public m_boolSignatureHasChange As Byte

    End Class

    ''' <summary>
    ''' Used for table versions 2 and 3. It adds wind speed, where -1 means no reading, wind
    ''' direction, and the rain code that IsRain appends to its language key.
    ''' </summary>
    Public Class MainScreenStatusAndInfoData_Ver2
        Inherits MainScreenStatusAndInfoData

        Public m_WindSpeed As Single
        Public m_WindDir As Short
        Public m_IsRaining As Byte

    End Class

    Public Class MainScreenStatusAndInfoData_Ver4
        Inherits MainScreenStatusAndInfoData_Ver2

        ''' <summary>
        ''' Used for version 4 and later; this pressure is passed to PressureToView without scaling.
        ''' </summary>
        Public m_WodPressure As Integer

    End Class

#Region "alarmButton"
    ''' <summary>
    ''' Holds one relay or sensor reading. Its display text is worked out once, in the constructor,
    ''' from the group name, card kind and raw value, so a later change to the converters does not
    ''' affect entries already built.
    ''' </summary>
    Public Class cDeviceValue

#Region "Constants"
        ''' <summary>
        ''' Shown when the raw value equals the group's not-connected value.
        ''' </summary>
        Private Const NOT_CONNECTED As String = "- - -"
#End Region

#Region "Variables"
        Private mDeviceID As DeviceID
        Private mGroupName As String
        Private mGroupNameForDisplay As String
        Private mValue As Object
        Private mValueForDisplay As String
        Private mActiveZone As Boolean
        Private mCardKind As CARD_KIND
        ''' <summary>
        ''' Raw value that means no device is connected. It defaults to -999 and is set per group in
        ''' SetValue.
        ''' </summary>
        Private mNotConnectedValue As Integer
        ''' <summary>
        ''' Index 0 holds the OFF text and index 1 the ON text, so a raw 0 or 1 can index it
        ''' directly.
        ''' </summary>
        Private mOnOff As New List(Of String)
        Private mDevider As Short
        Private mValueConvertor As Dictionary(Of String, Func(Of Object, Object))

#End Region

#Region "Properties"
        Public Sub New(GroupName As String,
                       GroupNameForDisplay As String,
                       ID As Integer,
                       Value As Object,
                       ActiveZone As Byte,
                       CardKind As CARD_KIND,
                       OnString As String,
                       offString As String,
                       ValueConverterFunc As Dictionary(Of String, Func(Of Object, Object)))

            ' DeviceNumber is read back from this same DeviceID value.
            mDeviceID.DeviceID = ID
            mValue = Value
            mCardKind = CardKind
            mValueConvertor = ValueConverterFunc
            mOnOff.AddRange({offString, OnString})
            mGroupName = GroupName
            mGroupNameForDisplay = GroupNameForDisplay
            ' The byte becomes a Boolean, so any nonzero active-zone byte counts as active.
            mActiveZone = ActiveZone
            ' Runs last because it needs every field set above.
            SetValue()
        End Sub

        Public ReadOnly Property ID As Integer
            Get
                Return mDeviceID.DeviceID
            End Get
        End Property

        Public ReadOnly Property DeviceGroupName As String
            Get
                Return mGroupName
            End Get
        End Property

        Public ReadOnly Property DeviceNumber As Short
            Get
                Return mDeviceID.DeviceNumber
            End Get
        End Property

        Public ReadOnly Property Value As String
            Get
                Return mValueForDisplay
            End Get
        End Property
        Public ReadOnly Property IsActive As Boolean
            Get
                ' Only the three switched card kinds can be active. Display text "2" or the ON
                ' text is active, while "0" or "- - -" is not. Every other card kind always
                ' reports inactive.
                If (mCardKind = CARD_KIND.relay2module_on_off_plus_manual_1) Or (mCardKind = CARD_KIND.triac220V_4module) Or (mCardKind = CARD_KIND.relayV2_8module) Then
                    If (IsNumeric(mValueForDisplay) AndAlso mValueForDisplay > 0) Or mValueForDisplay = mOnOff(ON_OFF.ON) Then
                        Return True
                    End If
                End If
                Return False
            End Get
        End Property

        Private Sub SetValue()
            ' The raw value as text is the default display; the groups below replace it with
            ' converted text.
            mValueForDisplay = CStr(mValue)
            mNotConnectedValue = -999
            ' When more than one unit per group 
            ' There is no Group defined and therefore  mNotConnectedValue
            Select Case mGroupName
                ' For temperature and circuit breaker groups, 10000 means not connected. The value
                ' goes through the temperature converter and is put in parentheses when the zone
                ' is inactive, so text X shows as (X).
                Case "Temperature", "CircuitBreaker"
                    mNotConnectedValue = 10000
                    mValueForDisplay = CStr(mValueConvertor("Temperature")(mValue))
                    If (Not mActiveZone) Then
                        mValueForDisplay = "(" & mValueForDisplay & ")"
                    End If
                Case "CO2"
                    mNotConnectedValue = -1
                    mValueForDisplay = CStr(mValue)
                Case "HumidityIn", "HumidityOut"
                    mNotConnectedValue = 255
                    mValueForDisplay = CStr(mValue)
                Case "Silo"
                    mNotConnectedValue = 255
                    ' Silo weights are converted, read back as a number with Val and shown with no
                    ' decimals.
                    mValueForDisplay = String.Format("{0:0}", Val(mValueConvertor("Weight")(mValue)))
                Case "Scale"
                    mNotConnectedValue = 255
                    ' Scale weights keep the converter's own formatting.
                    mValueForDisplay = mValueConvertor("Weight")(mValue)
            End Select

            ' The raw value, not the display text, is compared with the group's not-connected
            ' value. A humidity value of 255 shows "- - -". A group not listed above with the raw
            ' value -999 also shows "- - -".
            If mValue = mNotConnectedValue Then
                mValueForDisplay = NOT_CONNECTED
            End If

            ' For these two card kinds, opening groups show the raw number. Other groups index the
            ' OFF/ON list by the value: 0 gives the OFF text and 1 the ON text. A value such as 3
            ' is out of range, so the Catch shows the raw value instead.
            If ((mCardKind = CARD_KIND.relay2module_on_off_plus_manual_1) Or (mCardKind = CARD_KIND.triac220V_4module)) And _
                    mValueForDisplay <> NOT_CONNECTED Then
                Try
                    Select Case mGroupName
                        Case "TunnelOpen",
                            "InletOpen",
                            "AtticOpen",
                            "ZoneInletOpen",
                            "CurtainOpen"
                            mValueForDisplay = mValue
                        Case Else
                            mValueForDisplay = mOnOff(mValue)
                    End Select
                Catch ex As Exception
                    mValueForDisplay = mValue
                End Try
            Else
                ' The eight-relay card always shows its raw value unless it is not connected.
                ' Other card kinds keep the text set above.
                If mCardKind = CARD_KIND.relayV2_8module And mValueForDisplay <> NOT_CONNECTED Then
                    mValueForDisplay = mValue
                End If
            End If

        End Sub

#End Region

    End Class
#End Region

    ''' <summary>
    ''' Holds all decoded data for one table, shared by the copiers and properties. The status
    ''' object is typed Object, so the properties reach its fields by late binding, and a field read
    ''' on a class that lacks it fails at run time.
    ''' </summary>
    Protected Class MainScreen_Struct

#Region "Properties"
        Public m_objNet_Alarm As New cNetAlarm
        Public m_objMainScreenStatusAndInfoData As Object

        Public m_listObjDevicesValues As New List(Of cDeviceValue)
        ''' <summary>
        ''' Silo values keyed by silo number starting at 1, as ReadSiloPart fills them.
        ''' </summary>
        Public m_IntSiloInventory As New Dictionary(Of Short, Short)
#End Region

#Region "Initialization"
        ' Constructor
        Public Sub New(Ver As TableVersion)
            ' Version 1 gets the base class, versions 2 and 3 get the version 2 class, and every
            ' other version, including 4 and 5, gets the version 4 class.
            Select Case Ver
                Case TableVersion.Table_V1
                    m_objMainScreenStatusAndInfoData = New MainScreenStatusAndInfoData
                Case TableVersion.Table_V2,
                    TableVersion.Table_V3
                    m_objMainScreenStatusAndInfoData = New MainScreenStatusAndInfoData_Ver2
                Case Else
                    m_objMainScreenStatusAndInfoData = New MainScreenStatusAndInfoData_Ver4
            End Select

        End Sub
#End Region

    End Class
#End Region

End Class
