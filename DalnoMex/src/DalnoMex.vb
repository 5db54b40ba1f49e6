' Defines the shared data types for controller configuration. The enums name card kinds, curves,
' units, alarm states and validation codes, and many of their later members are aliases that
' repeat an earlier value. CardID and DeviceID overlay their fields on one Integer. DevicesGroup,
' IOMap and CardsConfigData own their lists and copy items in when a list is assigned.
' cProgramConfigData stores program settings in a nested object and derives record sizes and the
' speed unit from MemoryVersion, so MemoryVersion must be set before those are read.
Imports System.Runtime.InteropServices

''' <summary>
''' Keeps two lists of group definitions, one for output groups and one for input groups. Both are
''' created with the object and stay the same instances for its lifetime, because the setters refill
''' them rather than adopting the caller's list.
''' </summary>
Public Class DevicesGroup

    Private m_listObjOutputDevicesGroupsMap As New List(Of DeviceGroupDefinition)
    Private m_listObjInputDevicesGroupsMap As New List(Of DeviceGroupDefinition)


    Public Sub New()

    End Sub

    Public Sub New(ConfigFile As String)
        IO.File.Exists(ConfigFile)
    End Sub

    ''' <summary>
    ''' The getter hands out the owned list itself, so edits made through it change this object. The
    ''' setter clears, then copies the items of value, so later edits to value do not show here. A
    ''' Nothing value throws from AddRange after the list has already been emptied.
    ''' </summary>
    Public Property OutputDevicesGroupMap() As List(Of DeviceGroupDefinition)
        Get
            Return m_listObjOutputDevicesGroupsMap
        End Get
        Set(value As List(Of DeviceGroupDefinition))
            m_listObjOutputDevicesGroupsMap.Clear()
            m_listObjOutputDevicesGroupsMap.AddRange(value)
        End Set
    End Property
    ''' <summary>
    ''' Same copy-in rule as OutputDevicesGroupMap, applied to the input group list.
    ''' </summary>
    Public Property InoutDevicesGroupMap() As List(Of DeviceGroupDefinition)
        Get
            Return m_listObjInputDevicesGroupsMap
        End Get
        Set(value As List(Of DeviceGroupDefinition))
            m_listObjInputDevicesGroupsMap.Clear()
            m_listObjInputDevicesGroupsMap.AddRange(value)
        End Set
    End Property

    Private Sub Load()

    End Sub

End Class
''' <summary>
''' Holds the device configuration records in two owned lists, one for outputs and one read and
''' written through InoutDevicesMap. Dispose passes both lists to Utilities.DisposeObject.
''' </summary>
Public Class IOMap

    Implements IDisposable

    Private m_listObjOutputsMap As New List(Of DeviceConfigData)
    Private m_listObjSensorsMap As New List(Of DeviceConfigData)

    Public Sub New()

    End Sub

    Public Property OutputDevicesMap() As List(Of DeviceConfigData)
        Get
            Return m_listObjOutputsMap
        End Get
        Set(value As List(Of DeviceConfigData))

            ' Clearing and copying keeps this object's own list, so callers holding the getter's
            ' list still see the new contents. Assigning that same list back empties it, because
            ' Clear runs before AddRange reads it.
            m_listObjOutputsMap.Clear()
            m_listObjOutputsMap.AddRange(value)


        End Set
    End Property
    ''' <summary>
    ''' This name reads and writes m_listObjSensorsMap, the second list, and its setter copies in
    ''' the same way as OutputDevicesMap.
    ''' </summary>
    Public Property InoutDevicesMap() As List(Of DeviceConfigData)
        Get
            Return m_listObjSensorsMap
        End Get
        Set(value As List(Of DeviceConfigData))

            m_listObjSensorsMap.Clear()
            m_listObjSensorsMap.AddRange(value)


        End Set
    End Property

#Region "Old_code"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The lists are handed off only on the first call and only when disposing is True. The
        ' flag is set on every path, so a second call does nothing.
        If Not Me.disposedValue Then
            If disposing Then
                Utilities.DisposeObject(m_listObjOutputsMap)
                Utilities.DisposeObject(m_listObjSensorsMap)

            End If

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Tells the runtime not to run a finalizer for this instance once the lists have been
        ' handed off.
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
''' <summary>
''' Hardware is 0, Program 1, IOMap 2, System_Config 3 and TunnelFan 4. Each later name repeats one
''' of these values, so ControllerInstall and ProgramConfiguration are both 1 and a Select Case
''' cannot tell them apart.
''' </summary>
Public Enum ConfigurationType
    Hardware
    Program
    IOMap
    System_Config
    TunnelFan
    ' Names of the Platinum Pro configurator (PlatinumPro/CyroTix).
    HardwareConfiguration = Hardware
    ProgramConfiguration = Program
    ControllerInstall = Program
    IOMapping = IOMap
    IO_Map = IOMap
End Enum
''' <summary>
''' MainScreen is 0 and SiloEvents is 1.
''' </summary>
Public Enum DataToCollect
    MainScreen
    SiloEvents
End Enum


''' <summary>
''' Stored in one Byte. Unnumbered members count on from the previous one, giving NONE_CARD 0,
''' ANALOG_IN_CARD 1 and so on up to RELAY_CARD 7 and END_OF_CARDS 11. Later names either repeat one
''' of these values or take their own number, so RELAY, Silo and AUGER are all 7. Converting such a
''' value back to text yields only one of its names, so compare kinds by value.
''' </summary>
Public Enum CARD_KIND As Byte
    NONE_CARD
    ANALOG_IN_CARD
    DIGITAL_IN_CARD
    ANALOG_OUT_CARD
    SCALE_CARD
    PRESSURE_CARD
    ALARM_CARD
    RELAY_CARD
    VIRTUAL_CARD
    RDT5_CARD
    RLED_CARD
    END_OF_CARDS
    ''' <summary>
    ''' Each alias here takes the value of the member it names; for example, ZONES_EMERGENCY_CARD is
    ''' 7 and Analog_8_output_Card is 3.
    ''' </summary>
    ZONES_EMERGENCY_CARD = RELAY_CARD
    Analog_8_output_Card = ANALOG_OUT_CARD
    SYNC_CARD = VIRTUAL_CARD
    Add_8Dry_Contact_Card = DIGITAL_IN_CARD
    ''' <summary>
    ''' The analog input card: the devices groups manager lists the input groups of analog inputs
    ''' (IS_ANALOG_IN) for it. Outdoor_Analog no controller here reports, kept apart so a card kind
    ''' never lists a group type twice.
    ''' </summary>
    NORMAL_RELAY_CARD = ANALOG_IN_CARD
    Outdoor_Analog = 13
    ' Names the PlatinumPro tables use.
    RELAY = RELAY_CARD
    TypeAlarm_Format = RELAY_CARD
    TYPE_T = RELAY_CARD
    INPUT_GENERAL = RELAY_CARD
    IOFeeder = RELAY_CARD
    MOTOR_LOOPX = RELAY_CARD
    Silo = RELAY_CARD
    FeederCard = RELAY_CARD
    AUGER = RELAY_CARD
    TYPE_CPL_NESTS = RELAY_CARD
    IO_WATER = RELAY_CARD
    IN_16 = ANALOG_OUT_CARD
    TypeCycle = ANALOG_OUT_CARD
    TYPE_KS = ANALOG_OUT_CARD
    ANALOG_OUT = ANALOG_OUT_CARD
    ANALOG_Card = ANALOG_OUT_CARD
    Light_Dimmer8 = ANALOG_OUT_CARD
    DIMER_CARD = ANALOG_OUT_CARD
    VirtualCard = VIRTUAL_CARD
    VIRTUAL = VIRTUAL_CARD
    IO_16_9 = VIRTUAL_CARD
    TypeOutputFeedback = VIRTUAL_CARD
    TYPE_PS = VIRTUAL_CARD
    Card = NONE_CARD
    WATER = NONE_CARD
    ccScales = SCALE_CARD
    AI = ANALOG_IN_CARD
    PRESSURE_TRANSDUCER = PRESSURE_CARD
    ' Names the PlatinumPro tables before M use; JALBERA_DRIVE is its own card kind.
    JALBERA_DRIVE = 14
    ANALOG = ANALOG_IN_CARD
    AnalogCard = ANALOG_IN_CARD
    [IN] = DIGITAL_IN_CARD
    auger_card = RELAY_CARD
    kindPOTENCIOMETER = ANALOG_IN_CARD
    DigitalInput = DIGITAL_IN_CARD
    EMM = ZONES_EMERGENCY_CARD
    REL = RELAY_CARD
    RLED = RLED_CARD
    IN1 = ANALOG_IN_CARD
    DIN = DIGITAL_IN_CARD
    OUT = ANALOG_OUT_CARD
    SCL = SCALE_CARD
    PRF = PRESSURE_CARD
    ALRM = ALARM_CARD
    ''' <summary>
    ''' ANLG and INPUT_OUTPUT_CARD both equal JALBERA_DRIVE, 14, not ANALOG_IN_CARD.
    ''' </summary>
    ANLG = JALBERA_DRIVE
    INPUT_OUTPUT_CARD = JALBERA_DRIVE
    ANALOG_CONTROL_CARD = ANALOG_OUT_CARD
    ' Names of the Platinum Pro tables (PlatinumPro).
    SCALE = SCALE_CARD
    INPUT = ANALOG_IN_CARD
    VARIABLE_HEATER = ANALOG_OUT_CARD
    ''' <summary>
    ''' DB438 through triac220V_4module are given 15 to 18 explicitly, each its own kind.
    ''' </summary>
    DB438 = 15
    relay2module_on_off_plus_manual_1 = 16
    relayV2_8module = 17
    triac220V_4module = 18
    ' Names the Platinum controller class (CyroTix cControl_PlatinumPro) uses.
    Analog_Output = ANALOG_OUT_CARD
    CARD_ANALOG = ANALOG_IN_CARD
    CARD_AO = ANALOG_OUT_CARD
    CARD_AS = ANALOG_IN_CARD
    CARD_DS = DIGITAL_IN_CARD
    CARD_LIGHT_DIMMER = ANALOG_OUT_CARD
    CARD_RELAY_OUT = RELAY_CARD
    ScaleCard = SCALE_CARD
    ''' <summary>
    ''' HighSpeedRelayCard is 30 and HighSpeedFansCard shares that value, while InletsOnly is 31.
    ''' Like 13 to 18, these lie above END_OF_CARDS, 11, so a loop that stops at END_OF_CARDS never
    ''' reaches them.
    ''' </summary>
    HighSpeedRelayCard = 30
    HighSpeedFansCard = HighSpeedRelayCard
    InletsOnly = 31
End Enum
''' <summary>
''' Byte values BROILER 0, TURKEY 1 and BREEDER 2, stored by cProgramConfigData.CurveSelector.
''' </summary>
Public Enum CurveSelector As Byte
    BROILER
    TURKEY
    BREEDER
End Enum

''' <summary>
''' ViewOnlyFemaleViewOnlyMale is 0 and the next four count up to Auto, 4. Each later name repeats
''' one of those five values; for example, Write_Male is 0 and Copy_Female is 3.
''' </summary>
Public Enum CurveSelectorBre As Byte
    ViewOnlyFemaleViewOnlyMale
    ViewOnlyFemaleEditNale
    EditFemaleViewOnlyMale
    EditFemaleEditMale
    Auto
    ' Names the PlatinumPro breeder weight table uses, by the columns each leaves editable (female, male).
    Full_Auto = Auto
    Write_Female = ViewOnlyFemaleEditNale
    Write_Male = ViewOnlyFemaleViewOnlyMale
    Copy_Male = EditFemaleViewOnlyMale
    Copy_Female = EditFemaleEditMale
End Enum

''' <summary>
''' Only 2 and 3 have names. A field of this type that has never been assigned holds 0, which
''' matches no member, so cProgramConfigData.CurvePoint reads 0 until it is set.
''' </summary>
Public Enum CurvePoint As Byte
    CURVEPOINT_2 = 2
    CURVEPOINT_3 = 3
    ' Names the PlatinumPro tables use.
    Pre_Mid_Post_Shift = CURVEPOINT_3
    TCurvePoint_3 = CURVEPOINT_3
    TwoPoint = CURVEPOINT_2
    Two = CURVEPOINT_2
    TmpSP = CURVEPOINT_2
End Enum

''' <summary>
''' Byte values from One_Minute, 0, through OnceADay, 12, in the order listed.
''' ControllerSetupTableData.m_enumHistoryResolution holds one of them.
''' </summary>
Public Enum CONTROLLER_HISTORY_RESULOTION As Byte
    One_Minute
    Five_Minutes
    Ten_Minutes
    Fifteen_Minutes
    Thirty_Minutes
    One_Hour
    Two_Hours
    Three_Hours
    Four_Hours
    Six_Hours
    Eight_Hours
    Twelve_Hours
    OnceADay
End Enum

''' <summary>
''' BROILER is 0, BREEDER 1 and PIGS 2. AC_Alfa is set to 2 as well, so a value of 2 is both PIGS
''' and AC_Alfa. The names after it continue from 2: AC200DTH_TnH 3, AC2000_Eggs 4, FC 5 and AC2 6.
''' </summary>
Public Enum AC2000Type As Byte
    BROILER
    BREEDER
    PIGS
    ' Hardware sub-types the AC2000 tables (AC2000Broiler) test; TestHumidity compares the Alfa as 2.
    AC_Alfa = 2
    AC200DTH_TnH
    AC2000_Eggs
    FC
    AC2
End Enum

''' <summary>
''' Stored as Short, with values from OFF, 0, through MSG_ONLY, 5.
''' </summary>
Public Enum AlarmState As Short
    OFF
    ACTIVE
    RESET
    WAITING
    IMMIDIATE
    MSG_ONLY
End Enum
''' <summary>
''' Carries one validation outcome: a private copy of the table under check, an error code, a
''' message key and the allowed range. Reset starts a check and SetError records a failure. SetError
''' leaves the table copy untouched, so call Reset for each new table first.
''' </summary>
Public Class CheckValidationResult
    Public CheckValidationChanges As DataTable
    Public ErrorMsg As String
    Public ErrorCode As CheckValidErrorCodes
    ''' <summary>
    ''' Declared with no type, so both fields are Object and take whatever SetError passes. Reset
    ''' puts an Integer 0 back into each.
    ''' </summary>
    Public MinValue, MaxValue
    Public Sub Reset(ByVal DataTable As DataTable)
        ' DataTable.Copy clones both the structure and the rows, so edits to
        ' CheckValidationChanges leave the caller's table unchanged. A Nothing argument throws
        ' here, before any other field is reset.
        CheckValidationChanges = DataTable.Copy
        ErrorCode = CheckValidErrorCodes.EC_NoError
        ErrorMsg = ""
        MinValue = 0
        MaxValue = 0
    End Sub
    ''' <summary>
    ''' Stores a lookup key in ErrorMsg, not finished text. Called with only the range, it records
    ''' EC_NotInRange together with the default key.
    ''' </summary>
    Public Sub SetError(_MinValue As Object, _MaxValue As Object, Optional ByVal _ErrorCode As CheckValidErrorCodes = CheckValidErrorCodes.EC_NotInRange, Optional ByVal _ErrorMsgKey As String = "LangKey_CheckValidMsg")
        ErrorCode = _ErrorCode
        ErrorMsg = _ErrorMsgKey
        MinValue = _MinValue
        MaxValue = _MaxValue
    End Sub
End Class
''' <summary>
''' EC_Start is -10000 and each following code adds one, so EC_EmptyCell is -9999 and EC_NotDefined
''' is -9993. EC_NoError is the only zero value, so every error code is negative and ErrorCode below
''' 0 signals a failure.
''' </summary>
Public Enum CheckValidErrorCodes As Integer
    EC_Start = -10000
    EC_EmptyCell
    EC_NotNumeric
    EC_NotInRange
    EC_Negative
    EC_NotInteger
    EC_DeviceAssigned
    EC_NotDefined
    EC_NoError = 0
End Enum
''' <summary>
''' Cobb500 is 0 through Cobb700, 3, in the order listed.
''' </summary>
Public Enum BREED_TYPE As Integer
    Cobb500
    Ross308
    Ross708
    Cobb700
End Enum
''' <summary>
''' Dim inside a Structure declares public fields, so all three fields are as open as Public ones.
''' </summary>
Public Structure CommunicationBlockAttribute
    Dim BlockNumber As Integer
    Dim BlockSize As Integer
    Dim BlockOffset As Integer
End Structure
''' <summary>
''' One fan's air capacity keyed by DeviceID; cProgramConfigData.FanCapacity looks records up by
''' that key.
''' </summary>
Public Structure ControllerFanAirCapacityData
    Public DeviceID As Integer
    Public AirCapacity As Single
End Structure
''' <summary>
''' Most properties pass straight through to a field of the nested structConfigData object or its
''' ControllerSetupTableData. SideVentSelection, BroodinZone and MemoryVersion live on the class
''' itself. MemoryVersion decides what DataSize, ControllerSetupTableSize and SpeedUnit return.
''' </summary>
Public Class cProgramConfigData
    ''' <summary>
    ''' This is a class, not a structure, so m_stuctConfigData is one shared reference per object,
    ''' and being Protected it can be reached by derived classes.
    ''' </summary>
    Protected Class structConfigData
        Public m_objControllerSetupTableData As New cProgramConfigData.ControllerSetupTableData
        Public m_enumVentMode As VentMode
        Public m_boolFeedCycleInCycle As Boolean
        Public m_enumCurveSelector As CurveSelector
        Public m_enumCurveSelectorBre As CurveSelectorBre
        Public m_enumScaleMode As ScaleMode
        Public m_enumScaleModeBro As ScaleModeBro
        Public m_enumFeedByQuantity As Byte
        Public m_enumLevelControl As LevelControl
        Public m_intThermostatTemperature As Short
        Public m_enumZoneInletOpMode As ZoneInletOperationMode
        Public m_enumEmptyHouse As YES_NO
        Public m_intZeroPressure As Single
        Public m_intReminder As Single
        Public m_intExtensionFirstCardNumber As Byte
        Public m_intFirstTunnelLevel As Byte
        Public m_intFeedByQuantity As Byte
        ''' <summary>
        ''' Starts empty, and FanCapacityRecordSize needs at least one entry in it.
        ''' </summary>
        Public m_listObjFanCapacity As New List(Of ControllerFanAirCapacityData)
        Public m_enumByWeightCurvePoint As CurvePoint
        Public m_enumWinSpeedUnit As SpeedUnits
        Public m_enumHeatMode As VarHeatMode
        Public m_enumHeatCycle As YES_NO
        Public m_intExtDev As Byte
        Public m_sngWODReduce As Single
        Public m_initBirds As Single

        Public m_intSwitchChangeFlag As Byte
        Public m_intTempReminderFlag As Byte

        Public m_enumFeedScaleFlag As Boolean
        Public m_enumFeedArea As YES_NO
        Public m_enumEnableChill As Boolean
        Public m_enumAdvanceFeed As Boolean

    End Class

    ''' <summary>
    ''' Groups the unit, zone, ventilation and history settings; ControllerSetupTableSize starts
    ''' from Utilities.sizeof of this object.
    ''' </summary>
    Public Class ControllerSetupTableData
        Public m_enumTemperatureUnit As TempUnits
        Public m_enumPressureUnit As PressureUnits

        Public m_intGrowingZone As Byte

        Public m_enumMinimumVentilation As YES_NO
        Public m_enumNaturalVentilation As YES_NO
        Public m_enumTunnelVentilation As YES_NO

        Public m_enumHistoryResolution As CONTROLLER_HISTORY_RESULOTION

        Public m_enumLengthUnit As LengthUnits
        Public m_enumCapcityUnit As CapcityUnits
        Public m_enumWeightUnit As WeightUnits
    End Class

    ''' <summary>
    ''' Created with the object, and every pass-through property reads and writes through this one
    ''' instance.
    ''' </summary>
    Protected m_stuctConfigData As New structConfigData
    ''' <summary>
    ''' Scratch field that both size getters overwrite on every read, so it holds whichever size was
    ''' computed last.
    ''' </summary>
    Private m_intDataSize As Short
    Private m_enumSideVentSelection As SIDE_VENT
    Protected ConrollerMainVersion As TableVersion
    Protected m_enumMemoryVersion As Memory_Version
    Protected m_intBroodinZone As Byte

    Public Sub New()

    End Sub
    ''' <summary>
    ''' The parameterless constructor leaves MemoryVersion at the enum's zero value; this one sets
    ''' it before any size is read.
    ''' </summary>
    Public Sub New(ByVal memory_version As Memory_Version)
        MemoryVersion = memory_version
    End Sub

    Public ReadOnly Property FanCapacityRecordSize() As Short
        Get
            ' Len measures the first record, so the fan list must hold at least one entry. On an
            ' empty list the index throws ArgumentOutOfRangeException.
            Return Len(m_stuctConfigData.m_listObjFanCapacity(0))
        End Get
    End Property
    Public ReadOnly Property ControllerSetupTableSize() As Short
        Get
            ' Starts from the size of the setup table object, then adds extras chosen by
            ' MemoryVersion. VER6 and VER8 to VER10 add the size of m_enumWinSpeedUnit, and VER11
            ' to VER19 add m_intExtDev. Any version that matches no case, such as VER20, adds both
            ' m_intExtDev and m_enumFeedArea.
            m_intDataSize = Utilities.sizeof(m_stuctConfigData.m_objControllerSetupTableData)
            Select Case MemoryVersion
                ' VER1 to VER5 and VER7 keep the base size unchanged.
                Case Memory_Version.VER1 To Memory_Version.VER4
                    m_intDataSize = m_intDataSize
                Case Memory_Version.VER5
                    m_intDataSize = m_intDataSize
                Case Memory_Version.VER6
                    m_intDataSize += Utilities.sizeof(m_stuctConfigData.m_enumWinSpeedUnit)
                Case Memory_Version.VER7
                    m_intDataSize = m_intDataSize
                Case Memory_Version.VER8 To Memory_Version.VER10
                    'it is Empty only the number of cards
                    m_intDataSize += Utilities.sizeof(m_stuctConfigData.m_enumWinSpeedUnit)
                Case Memory_Version.VER11 To Memory_Version.VER14
                    m_intDataSize += Utilities.sizeof(m_stuctConfigData.m_intExtDev)
                Case Memory_Version.VER15 To Memory_Version.VER19
                    m_intDataSize += Utilities.sizeof(m_stuctConfigData.m_intExtDev)
                Case Else
                    m_intDataSize += Utilities.sizeof(m_stuctConfigData.m_intExtDev) + Utilities.sizeof(m_stuctConfigData.m_enumFeedArea)
            End Select
            Return m_intDataSize
        End Get
    End Property

    Public ReadOnly Property DataSize() As Short
        Get
            ' Every branch replaces the sizeof result, so the value depends only on MemoryVersion.
            ' VER1 to VER4 give 31, VER6 gives 33, VER18 or VER19 give 40, VER20 or VER21 give 42,
            ' and any version matching no case gives 43.
            m_intDataSize = Utilities.sizeof(m_stuctConfigData)
            Select Case MemoryVersion
                Case Memory_Version.VER1 To Memory_Version.VER4
                    m_intDataSize = 31
                Case Memory_Version.VER5
                    m_intDataSize = 32
                Case Memory_Version.VER6
                    m_intDataSize = 33
                Case Memory_Version.VER7
                    m_intDataSize = 32
                Case Memory_Version.VER8 To Memory_Version.VER10
                    'it is Empty only the number of cards
                    m_intDataSize = 33
                Case Memory_Version.VER11 To Memory_Version.VER14
                    m_intDataSize = 39
                Case Memory_Version.VER15 To Memory_Version.VER17
                    m_intDataSize = 39
                Case Memory_Version.VER18, Memory_Version.VER19
                    m_intDataSize = 40
                Case Memory_Version.VER20 To Memory_Version.VER21
                    m_intDataSize = 42
                Case Else
                    m_intDataSize = 43
            End Select
            Return m_intDataSize
        End Get
    End Property
    Public Property SideVentSelection() As SIDE_VENT
        Get
            Return m_enumSideVentSelection
        End Get
        Set(value As SIDE_VENT)
            m_enumSideVentSelection = value
        End Set
    End Property

    Public Property TemperatureUnit() As TempUnits
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.m_enumTemperatureUnit
        End Get
        Set(value As TempUnits)
            m_stuctConfigData.m_objControllerSetupTableData.m_enumTemperatureUnit = value
        End Set
    End Property

    Public Property PressureUnit() As PressureUnits
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.m_enumPressureUnit
        End Get
        Set(value As PressureUnits)
            m_stuctConfigData.m_objControllerSetupTableData.m_enumPressureUnit = value
        End Set
    End Property

    Public Property WeightUnit() As WeightUnits
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.m_enumWeightUnit
        End Get
        Set(value As WeightUnits)
            m_stuctConfigData.m_objControllerSetupTableData.m_enumWeightUnit = value
        End Set
    End Property

    Public Property CapacityUnit() As CapcityUnits
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.m_enumCapcityUnit
        End Get
        Set(value As CapcityUnits)
            m_stuctConfigData.m_objControllerSetupTableData.m_enumCapcityUnit = value
        End Set
    End Property

    Public Property LengthUnit() As LengthUnits
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.m_enumLengthUnit
        End Get
        Set(value As LengthUnits)
            m_stuctConfigData.m_objControllerSetupTableData.m_enumLengthUnit = value
        End Set
    End Property

    Public Property GrowingZone() As Byte
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.m_intGrowingZone
        End Get
        Set(value As Byte)
            m_stuctConfigData.m_objControllerSetupTableData.m_intGrowingZone = value
        End Set
    End Property

    Public Property TunnelVentilation() As YES_NO
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.m_enumTunnelVentilation
        End Get
        Set(value As YES_NO)
            m_stuctConfigData.m_objControllerSetupTableData.m_enumTunnelVentilation = value
        End Set
    End Property

    Public Property FeedArea() As YES_NO
        Get
            Return m_stuctConfigData.m_enumFeedArea
        End Get
        Set(value As YES_NO)
            m_stuctConfigData.m_enumFeedArea = value
        End Set
    End Property

    Public Property EnableChill() As YES_NO
        Get
            ' The field is Boolean; True reads back as YES_NO.YES and False as YES_NO.No.
            Return If(m_stuctConfigData.m_enumEnableChill, YES_NO.YES, YES_NO.No)
        End Get
        Set(value As YES_NO)
            m_stuctConfigData.m_enumEnableChill = value
        End Set
    End Property

    Public Property AdvanceFeed() As Boolean
        Get
            Return m_stuctConfigData.m_enumAdvanceFeed
        End Get
        Set(value As Boolean)
            m_stuctConfigData.m_enumAdvanceFeed = value
        End Set
    End Property

    Public Property NaturalVentilation() As YES_NO
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.m_enumNaturalVentilation
        End Get
        Set(value As YES_NO)
            m_stuctConfigData.m_objControllerSetupTableData.m_enumNaturalVentilation = value
        End Set
    End Property

    Public Property MinimumVentilation() As YES_NO
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.m_enumMinimumVentilation
        End Get
        Set(value As YES_NO)
            m_stuctConfigData.m_objControllerSetupTableData.m_enumMinimumVentilation = value
        End Set
    End Property

    Public Property EmptyHouseMode() As YES_NO
        Get
            Return m_stuctConfigData.m_enumEmptyHouse
        End Get
        Set(value As YES_NO)
            m_stuctConfigData.m_enumEmptyHouse = value
        End Set
    End Property

    Public Property ZeroPressure() As Single
        Get
            Return m_stuctConfigData.m_intZeroPressure
        End Get
        Set(value As Single)
            m_stuctConfigData.m_intZeroPressure = value
        End Set
    End Property

    Public Property Reminder() As Single
        Get
            Return m_stuctConfigData.m_intReminder
        End Get
        Set(value As Single)
            m_stuctConfigData.m_intReminder = value
        End Set
    End Property

    Public Property WodReduce() As Single
        Get
            Return m_stuctConfigData.m_sngWODReduce
        End Get
        Set(value As Single)
            m_stuctConfigData.m_sngWODReduce = value
        End Set
    End Property

    Public Property ThermostatTemperature() As Short
        Get
            Return m_stuctConfigData.m_intThermostatTemperature
        End Get
        Set(value As Short)
            m_stuctConfigData.m_intThermostatTemperature = value
        End Set
    End Property

    Public Property VentMode() As VentMode
        Get
            Return m_stuctConfigData.m_enumVentMode
        End Get
        Set(value As VentMode)
            m_stuctConfigData.m_enumVentMode = value
        End Set
    End Property

    Public Property FeedCycleInCycle() As Boolean
        Get
            Return m_stuctConfigData.m_boolFeedCycleInCycle
        End Get
        Set(value As Boolean)
            m_stuctConfigData.m_boolFeedCycleInCycle = value
        End Set
    End Property

    Public Property CurveSelector() As CurveSelector
        Get
            Return m_stuctConfigData.m_enumCurveSelector
        End Get
        Set(value As CurveSelector)
            m_stuctConfigData.m_enumCurveSelector = value
        End Set
    End Property
    Public Property CurveSelectorBre() As CurveSelectorBre
        Get
            Return m_stuctConfigData.m_enumCurveSelectorBre
        End Get
        Set(value As CurveSelectorBre)
            m_stuctConfigData.m_enumCurveSelectorBre = value
        End Set
    End Property

    Public Property ScaleMode() As ScaleMode
        Get
            Return m_stuctConfigData.m_enumScaleMode
        End Get
        Set(value As ScaleMode)
            m_stuctConfigData.m_enumScaleMode = value
        End Set
    End Property
    Public Property ScaleModeBro() As ScaleModeBro
        Get
            Return m_stuctConfigData.m_enumScaleModeBro
        End Get
        Set(value As ScaleModeBro)
            m_stuctConfigData.m_enumScaleModeBro = value
        End Set
    End Property
    Public Property CurvePoint() As CurvePoint
        Get
            Return m_stuctConfigData.m_enumByWeightCurvePoint
        End Get
        Set(value As CurvePoint)
            m_stuctConfigData.m_enumByWeightCurvePoint = value
        End Set
    End Property

    Public Property HeatCycle() As YES_NO
        Get
            Return m_stuctConfigData.m_enumHeatCycle
        End Get
        Set(value As YES_NO)
            m_stuctConfigData.m_enumHeatCycle = value
        End Set
    End Property

    Public Property HeatMode() As VarHeatMode
        Get
            Return m_stuctConfigData.m_enumHeatMode
        End Get
        Set(value As VarHeatMode)
            m_stuctConfigData.m_enumHeatMode = value
        End Set
    End Property

    Public Property ExternalDevice() As Byte
        Get
            Return m_stuctConfigData.m_intExtDev
        End Get
        Set(value As Byte)
            m_stuctConfigData.m_intExtDev = value
        End Set
    End Property

    Public Property SpeedUnit() As SpeedUnits
        Get
            ' From VER0 through VER5 the getter ignores the stored unit and returns 255 cast to
            ' SpeedUnits. The setter stores the value in every version, so a unit set earlier
            ' reappears once MemoryVersion moves past VER5.
            Select Case MemoryVersion
                Case Memory_Version.VER0 To Memory_Version.VER5
                    Return CType(255, SpeedUnits)
                Case Else
                    Return m_stuctConfigData.m_enumWinSpeedUnit
            End Select

        End Get
        Set(value As SpeedUnits)
            m_stuctConfigData.m_enumWinSpeedUnit = value
        End Set
    End Property
    Public Property LevelControl() As LevelControl
        Get
            Return m_stuctConfigData.m_enumLevelControl
        End Get
        Set(value As LevelControl)
            m_stuctConfigData.m_enumLevelControl = value
        End Set
    End Property

    Public Property ZoneInletOpMode() As ZoneInletOperationMode
        Get
            Return m_stuctConfigData.m_enumZoneInletOpMode
        End Get
        Set(value As ZoneInletOperationMode)
            m_stuctConfigData.m_enumZoneInletOpMode = value
        End Set
    End Property

    Public Property ExtensionFirstCardNumber() As Byte
        Get
            Return m_stuctConfigData.m_intExtensionFirstCardNumber
        End Get
        Set(value As Byte)
            m_stuctConfigData.m_intExtensionFirstCardNumber = value
        End Set
    End Property
    Public Property HistoryResolution() As CONTROLLER_HISTORY_RESULOTION
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.m_enumHistoryResolution
        End Get
        Set(value As CONTROLLER_HISTORY_RESULOTION)
            m_stuctConfigData.m_objControllerSetupTableData.m_enumHistoryResolution = value
        End Set
    End Property

    Public Property FirstTunnelLevel() As Byte
        Get
            Return m_stuctConfigData.m_intFirstTunnelLevel
        End Get
        Set(value As Byte)
            m_stuctConfigData.m_intFirstTunnelLevel = value
        End Set
    End Property

    Public Property FeedByQuantity() As Byte
        Get
            Return m_stuctConfigData.m_intFeedByQuantity
        End Get
        Set(value As Byte)
            m_stuctConfigData.m_intFeedByQuantity = value
        End Set
    End Property

    Public Property FansCapacity() As List(Of ControllerFanAirCapacityData)
        Get
            Return m_stuctConfigData.m_listObjFanCapacity
        End Get
        Set(value As List(Of ControllerFanAirCapacityData))
            ' Replaces the reference rather than copying, so the caller's list becomes this
            ' object's list and later edits to it show here. A Nothing value makes FanCapacity and
            ' FanCapacityRecordSize throw.
            m_stuctConfigData.m_listObjFanCapacity = value
        End Set
    End Property
    Default Public ReadOnly Property FanCapacity(ByVal FanID As Integer) As Single
        Get
            ' Records are structures, so with no match FirstOrDefault returns a record whose
            ' fields are all zero, and an unknown FanID yields 0. With duplicate DeviceIDs the
            ' first record wins; for example, records (3, 1200) then (3, 900) give 1200 for FanID
            ' 3 and 0 for FanID 4.
            If IsNothing(m_stuctConfigData.m_listObjFanCapacity.FirstOrDefault(Function(x) x.DeviceID = FanID)) Then
                Return 0
            Else
                Return m_stuctConfigData.m_listObjFanCapacity.FirstOrDefault(Function(x) x.DeviceID = FanID).AirCapacity
            End If
        End Get
    End Property

    Public Property initBirds() As Single
        Get
            Return m_stuctConfigData.m_initBirds
        End Get
        Set(value As Single)
            m_stuctConfigData.m_initBirds = value
        End Set
    End Property
    Public Property SwitchChangeFlag() As Byte
        Get
            Return m_stuctConfigData.m_intSwitchChangeFlag
        End Get
        Set(value As Byte)
            m_stuctConfigData.m_intSwitchChangeFlag = value
        End Set
    End Property

    Public Property TempReminderFlag() As Byte
        Get
            Return m_stuctConfigData.m_intTempReminderFlag
        End Get
        Set(value As Byte)
            m_stuctConfigData.m_intTempReminderFlag = value
        End Set
    End Property
    ''' <summary>
    ''' Kept on the class rather than in m_stuctConfigData, so it does not change the object that
    ''' Utilities.sizeof measures in DataSize.
    ''' </summary>
    Public Property BroodinZone() As Byte
        Get
            Return m_intBroodinZone
        End Get
        Set(value As Byte)
            m_intBroodinZone = value
        End Set
    End Property

    Public Property FeedScaleFlag() As Boolean
        Get
            Return m_stuctConfigData.m_enumFeedScaleFlag
        End Get
        Set(value As Boolean)
            m_stuctConfigData.m_enumFeedScaleFlag = value
        End Set
    End Property


    ''' <summary>
    ''' Plain storage. A change alters what the size getters and SpeedUnit return on their next
    ''' read, but converts no stored setting.
    ''' </summary>
    Public Property MemoryVersion() As Memory_Version
        Get
            Return m_enumMemoryVersion
        End Get
        Set(value As Memory_Version)
            m_enumMemoryVersion = value
        End Set
    End Property

End Class
''' <summary>
''' Plain data holder for one group. Both lists are created empty with the object and the other
''' fields start at their defaults.
''' </summary>
Public Class GroupDataForDisplay
    Public GroupKeyName As String
    Public GroupLangaugeNames As New List(Of String)
    Public GroupID As Byte
    Public GroupMaxDevices As Short
    Public GroupAvialableNumbersForConnect As New List(Of Short)
End Class
Public Class clsTempReminderStatus
    Public TempReminderMsg, ReferenceTemperatureMsg, PreviousTemperatureMsg, ReminderDayMsg As String
    ''' <summary>
    ''' These two values are held as String, not as numbers.
    ''' </summary>
    Public ReferenceTemperature, PreviousTemperature As String
    Public ReminderDay As Integer
End Class
''' <summary>
''' Day, Month and Year each fit in a Byte, with Year counted from 2000 as Init shows. Neither the
''' constructor nor Init sets Day_Of_Week, so it keeps its last value, 0 by default.
''' </summary>
Public Structure ControllerDate
    Public Day As Byte
    Public Month As Byte
    Public Year As Byte
    Public Day_Of_Week As Byte

    Public Sub New(day As Byte, month As Byte, year As Byte)
        Me.Day = day
        Me.Month = month
        Me.Year = year
    End Sub
    Public Function IsEmpty() As Boolean
        ' Empty when any one of Day, Month or Year is 0, not only when all three are; for example,
        ' Day 5, Month 0, Year 20 counts as empty.
        If (Day > 0 And Month > 0 And Year > 0) = True Then
            Return False
        Else
            Return True
        End If
    End Function

    Public Sub Init()
        Day = Now.Day
        Month = Now.Month
        ' Converting the Integer to Byte throws OverflowException when Now.Year - 2000 falls
        ' outside 0 to 255.
        Year = Now.Year - 2000
    End Sub
End Structure
''' <summary>
''' One group's device limit and the output and input device types tied to it; DevicesGroup keeps
''' lists of these.
''' </summary>
Public Structure DeviceGroupDefinition
    Public GroupID As Short
    Public MaxDevicesForGroup As Short
    Public DeviceTypeForOutputIs As OutputDeviceTypeIs
    Public DeviceTypeForInputIs As InputDeviceTypeIs
End Structure
''' <summary>
''' CardKind occupies bytes 0 to 1 and CardNumber bytes 2 to 3, and CARD_ID reads all four. On a
''' little-endian machine CARD_ID = CardKind + CardNumber × 65536; for example, CardKind 7 and
''' CardNumber 2 give 131079.
''' </summary>
<StructLayout(LayoutKind.Explicit)>
Public Structure CardID
    <FieldOffset(0)> Public CardKind As Short
    <FieldOffset(2)> Public CardNumber As Short
    <FieldOffset(0)> Public CARD_ID As Integer
End Structure
''' <summary>
''' GroupID is byte 0, DeviceNumber is bytes 1–2 and IOType starts at byte 3, so DeviceID = GroupID +
''' DeviceNumber × 256 + (byte 3) × 16777216. Example: GroupID 5, DeviceNumber 1 and a zero byte 3
''' give DeviceID 261.
''' </summary>
<StructLayout(LayoutKind.Explicit)>
Public Structure DeviceID
    <FieldOffset(0)> Public GroupID As Byte
    <FieldOffset(1)> Public DeviceNumber As Short
    <FieldOffset(3)> Public IOType As DeviceIOType
    ''' <summary>
    ''' DeviceID reads all four bytes, so two IDs compare equal by DeviceID only when group, number and
    ''' the IOType byte all match.
    ''' </summary>
    <FieldOffset(0)> Public DeviceID As Integer

    ''' <summary>The ID as an Integer laid out as above whatever this machine's byte order.</summary>
    Public Function GetDeviceIDByMyEndianess() As Integer
        ' Builds the value with shifts rather than the memory overlay, so the result does not
        ' depend on byte order. The mask keeps only the low 16 bits of DeviceNumber, so -1
        ' contributes 65535 × 256. Example: GroupID 3, DeviceNumber 2 and IOType 1 give 3 + 512 +
        ' 16777216 = 16777731. An IOType of 128 or more sets the sign bit and makes the ID
        ' negative.
        Return GroupID Or (CInt(DeviceNumber And &HFFFF) << 8) Or (CInt(IOType) << 24)
    End Function
End Structure
''' <summary>
''' One device's configuration: its packed DeviceID, channel, card, slot and box placement, the kind
''' of card it sits on, and the voltage range used on analog output cards.
''' </summary>
Public Structure DeviceConfigData
    Public DeviceID As DeviceID
    Public ReadOnly Property InputOrOutput() As TypeOfIO
        Get
            ' Only ANALOG_OUT_CARD and RELAY_CARD, and aliases sharing their values such as
            ' DIMER_CARD, count as Output. VIRTUAL_CARD counts as Input here, unlike
            ' CardAttribute.InputOrOutput.
            If CardKind = CARD_KIND.ANALOG_OUT_CARD Or CardKind = CARD_KIND.RELAY_CARD Then
                Return TypeOfIO.Output
            Else
                Return TypeOfIO.Input
            End If
        End Get
    End Property

    Public ReadOnly Property Number() As Short
        Get
            ' Converts the zero-based DeviceNumber to a one-based number, so 0 gives 1. CShort
            ' throws OverflowException when DeviceNumber is 32767.
            Return CShort(DeviceID.DeviceNumber + 1)
        End Get
    End Property
    Public AbsChannel As Short
    Public CardSlotNumber As Short
    Public CardNumber As Short
    Public BoxNumber As Short
    Public CardType As RelayCardType
    Public NormalyClose As Byte
    Public CardKind As CARD_KIND
    Public MinimumVolt_Out As Single 'minimum volt Output cards (Analog output card)
    Public MaximumVolt_Out As Single 'maximum volt Output cards (Analog output card)
End Structure

Public Structure ConnectedSensors
    Public SensorID As DeviceID
    Public AbsChannel As Short
    Public CardSlotNumber As Short
    Public CardNumber As Short
    Public BoxNumber As Short
End Structure
''' <summary>
''' One card's place and shape in the card map: first absolute channel, kind, box, slot, channel
''' count, sub-type and error byte.
''' </summary>
Public Structure CardAttribute
    Public CardFirstAbsChannel As Integer
    Public CardKind As CARD_KIND
    Public CardEnumNum As Byte

    Public CardBox As Byte
    Public CardSlotNumber As Byte
    Public CardTotalChannels As Byte
    Public CardSubType As RelayCardType
    Public CardError As Byte

    Public ReadOnly Property InputOrOutput() As TypeOfIO
        Get
            ' Here VIRTUAL_CARD counts as Output along with ANALOG_OUT_CARD and RELAY_CARD; every
            ' other kind, including 0 and any unnamed value, counts as Input.
            If CardKind = CARD_KIND.ANALOG_OUT_CARD Or CardKind = CARD_KIND.RELAY_CARD Or CardKind = CARD_KIND.VIRTUAL_CARD Then
                Return TypeOfIO.Output
            Else
                Return TypeOfIO.Input
            End If
        End Get
    End Property
End Structure
''' <summary>
''' Owns the list of cards and looks cards up by position, by kind, or by kind and slot. Each kind
''' lookup returns the first match and throws InvalidOperationException when there is none.
''' </summary>
Public Class CardsConfigData
    Private m_listObjCardMap As New List(Of CardAttribute)
    Public Sub New()

    End Sub
    Public Property CardsMap() As List(Of CardAttribute)
        Get
            Return m_listObjCardMap
        End Get
        Set(value As List(Of CardAttribute))
            ' Copies in, as the other map setters do. Assigning the getter's own list back empties
            ' the map, because Clear runs before AddRange reads it.
            m_listObjCardMap.Clear()
            m_listObjCardMap.AddRange(value)
        End Set
    End Property
    Public ReadOnly Property TotalCards() As Short
        Get
            ' Returns the last index, not the count: three cards give 2 and an empty map gives -1.
            Return CShort(m_listObjCardMap.Count - 1)
        End Get
    End Property

    Default Public Property CardAttribute(ByVal index As Short) As CardAttribute
        Get
            ' Elements are structures and come back as copies, so to change a card, assign the
            ' edited copy back through this setter. An index out of range throws
            ' ArgumentOutOfRangeException.
            Return m_listObjCardMap.Item(index)
        End Get
        Set(value As CardAttribute)
            m_listObjCardMap.Item(index) = value
        End Set
    End Property
    Default Public Property CardAttribute(ByVal card As CARD_KIND) As CardAttribute
        Get
            ' Finds the first card of the given kind. Because aliases share values, asking for
            ' SYNC_CARD finds a VIRTUAL_CARD entry.
            Return m_listObjCardMap.First(Function(x) x.CardKind = card)
        End Get
        Set(value As CardAttribute)

        End Set
    End Property
    Public Function GetCardAttribute(ByVal card As CARD_KIND) As CardAttribute
        Return m_listObjCardMap.First(Function(x) x.CardKind = card)
    End Function
    Public Function GetCardAttribute(ByVal card As CARD_KIND, ByVal add As Byte) As CardAttribute
        ' Matches kind and slot together, with add compared against CardSlotNumber, so cards of
        ' one kind in different slots can be told apart.
        Return m_listObjCardMap.First(Function(x) x.CardKind = card And x.CardSlotNumber = add)
    End Function
    Public Sub Add(ByVal item As CardAttribute)
        ' Appends as given. If a card of the same kind, or the same kind and slot, is already
        ' present, the kind lookups keep returning the earlier one.
        m_listObjCardMap.Add(item)
    End Sub
End Class
