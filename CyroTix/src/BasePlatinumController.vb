''' <summary>
''' Base of the Platinum controller family (cControl_PlatinumPro): the steps of its configuration
''' load, its main screen, relay test, reminder and alarm hooks, each overridden by the family.
''' A member left as here does nothing and reports no data.
''' </summary>
Public Class BasePlatinumController
    Inherits cController

#Region " Variables & Objects "

    ''' <summary>
    ''' Values UpdateVariables reads back from the table on show.
    ''' </summary>
    Protected m_objUpdateVariablesList As New List(Of Object)
    Protected m_listStrTablesWithSetPoint As New List(Of String)
    Protected m_listStrHotHeysCaptionKeys As New Dictionary(Of Integer, String)
    Protected m_frmTeperatureReminder As frmTempReminder
    Protected m_objControllerDate As ControllerDate
    Protected m_intControllerMemoryVersion As Integer

    Public Enum RelayTestStaus
        Idle
        ''' <summary>
        ''' The relay test is open: the relays are read on each tick of relaysTableTimer.
        ''' </summary>
        GotUpdateCommand
        DataReceived
    End Enum
    Protected _RelayTestStatus As RelayTestStaus

#End Region

    Public Sub New(ByVal _objCommincationMessageAssembly As Object)
        MyBase.New(_objCommincationMessageAssembly)
    End Sub

#Region " Properties "

    Public Property CtrlMemoryVersion() As Integer
        Get
            Return m_intControllerMemoryVersion
        End Get
        Set(ByVal value As Integer)
            m_intControllerMemoryVersion = value
        End Set
    End Property

    Protected Overridable ReadOnly Property MainScreen() As Object
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable Property ScaleMode() As DalnoMex.ScaleMode
        Get
            Return Nothing
        End Get
        Set(ByVal value As DalnoMex.ScaleMode)
        End Set
    End Property

    Public Overridable Property RelayTestFormLayout() As RelayTestFormLayout
        Get
            Return Nothing
        End Get
        Set(ByVal value As RelayTestFormLayout)
        End Set
    End Property

    Public Overridable ReadOnly Property EmptyHouse() As YES_NO
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property CFM() As String
        Get
            Return ""
        End Get
    End Property

    Public Overridable ReadOnly Property CFMPercentage() As String
        Get
            Return ""
        End Get
    End Property

    Public Overridable ReadOnly Property CycleStatus() As String
        Get
            Return ""
        End Get
    End Property

    Public Overridable ReadOnly Property CycleTime() As String
        Get
            Return ""
        End Get
    End Property

    Public Overridable ReadOnly Property LightStatus(ByVal LightMainScreenKey As MainScreenParametersKeys) As String
        Get
            Return ""
        End Get
    End Property

    Public Overridable ReadOnly Property DimmerValue(ByVal LightMainScreenKey As MainScreenParametersKeys) As String
        Get
            Return ""
        End Get
    End Property

    Public Overridable ReadOnly Property VentMode() As DalnoMex.VentMode
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property IsSendToAllEnabled() As Boolean
        Get
            Return False
        End Get
    End Property

#End Region

#Region " Configuration load "

    ''' <summary>
    ''' The family's load: signatures, then the IO map and device groups, then the tables.
    ''' </summary>
    Public Overrides Function StartConfigurationLoadProcess() As Boolean
        Return MyBase.StartConfigurationLoadProcess()
    End Function

    ''' <summary>
    ''' After the ping: the memory version the controller answers to the version command
    ''' (the tables and the main screen follow it).
    ''' </summary>
    Public Overrides Sub SetPingData(ByVal ControllerNumber As Integer, ByVal Type As Integer, ByVal ProtocolVersion As Integer, ByVal IsBigEndian As Boolean)
        MyBase.SetPingData(ControllerNumber, Type, ProtocolVersion, IsBigEndian)
        ' The answer lands after the header byte.
        Dim byteArrayVersion(1) As Byte
        ' Offline, the answer kept with the house's tables.
        If IsOffline Then
            If m_objTablesConfigurator.OfflineManager.ReadData(byteArrayVersion, CByte(ControllerNumber), CByte(1), CUShort(1), TableVersion.Ver_0, "0") Then m_intControllerMemoryVersion = byteArrayVersion(1)
        ElseIf m_objCommincationMessageAssembly IsNot Nothing AndAlso m_objCommincationMessageAssembly.ReadMessage(byteArrayVersion, CByte(ControllerNumber), CByte(1), CUShort(1), CUShort(0), CByte(0)) Then
            m_intControllerMemoryVersion = byteArrayVersion(1)
            KeepBufferForOffline("Version", CByte(1), TableVersion.Ver_0, byteArrayVersion, "0")
        End If
    End Sub

    Public Shadows ReadOnly Property ControllerInfo() As ControllerInfo
        Get
            Dim info As ControllerInfo = MyBase.ControllerInfo
            info.ControllerMemoryVersion = m_intControllerMemoryVersion
            Return info
        End Get
    End Property

    ''' <summary>
    ''' The load the scan runs once StartConfigurationLoadProcess accepted the controller and its
    ''' signatures were read: program setup, hardware, device groups and IO map, the table
    ''' preferences, the menu and the main screen. False when a configuration read failed.
    ''' </summary>
    Public Function LoadConfiguration() As Boolean
        If Not StartConfigurationLoadProcess() Then Return False
        InitTablePreferencesBasicData()
        ReceiveOnce()
        Dim boolSucceeded As Boolean = m_boolLoadConfigProcessSucceded
        boolSucceeded = LoadControllerHardwareMap() And boolSucceeded
        boolSucceeded = LoadDevicesGroupDefinition() And boolSucceeded
        LoadIOMap()
        ReadControllerExtraConfigurationData()
        InitiateTablePreferences()
        BuildMenu()
        CreateMainScreenObject()
        LoadMainScreenParameters()
        If m_objMainScreenParametersManager IsNot Nothing Then DefaultMainScreen(m_objMainScreenParametersManager)
        m_boolLoadConfigProcessSucceded = boolSucceeded
        Return boolSucceeded
    End Function

    ''' <summary>
    ''' The family's menu: the entries of the Platinum menu file this model, version and vent
    ''' mode show.
    ''' </summary>
    Public Overrides Function BuildMenu() As Boolean
        m_objControllerMenus = New SolnoLio.clsControllerMenu(DalnoMex.modConsts.LanguageFolder & "PP_PIGS_PRO_MENU.CSV")
        Return m_objControllerMenus.BuildMenu(m_enumControllerType, {m_intControllerVerMajor, m_intControllerVerMinor, m_intControllerVerRevision}, VentMode.ToString)
    End Function

    Public Overridable Sub SetControllerSignatures(ByVal SystemSignature As String, ByVal ProgramSignature As String, ByVal IOMapSignature As String)
    End Sub

    Public Overridable Sub UpdateAllSignatures(ByVal SystemSignature As String, ByVal ProgramSignature As String, ByVal IOMapSignature As String)
    End Sub

    Protected Overridable Sub LoadIODevicesDefinition(Optional ByVal Signature As String = "")
    End Sub

    Public Overridable Function LoadControllerHardwareMap() As Boolean
        Return False
    End Function

    Public Overridable Function LoadDevicesGroupDefinition() As Boolean
        Return False
    End Function

    Public Overridable Function LoadOutputDevicesGroupDefinition(ByRef DevicesGroupsDefinition As DevicesGroup) As Boolean
        Return False
    End Function

    Public Overridable Function LoadInputDevicesGroupDefinition(ByRef DevicesGroupsDefinition As DevicesGroup) As Boolean
        Return False
    End Function

    Public Overridable Function LoadIOMap() As Boolean
        Return False
    End Function

    Public Overridable Function LoadOutputDevicesMap(ByRef IOMap As DalnoMex.IOMap) As Boolean
        Return False
    End Function

    Public Overridable Function LoadInputDevicesMap(ByRef IOMap As DalnoMex.IOMap) As Boolean
        Return False
    End Function

    Public Overridable Sub ReadControllerExtraConfigurationData()
    End Sub

    Public Overridable Sub InitTablePreferencesBasicData()
    End Sub

#End Region

#Region " Devices and relays "

    Protected Overridable Sub SetLanguageForDevices()
    End Sub

    Protected Overridable Sub SetLanguageForDevices(ByVal DevicesList As List(Of List(Of String)), ByVal ZonesList As List(Of List(Of String)))
    End Sub

    Public Overridable Sub UpdateRelays(Optional ByVal WithCurrentSense As Boolean = False)
    End Sub

    ''' <summary>
    ''' One step of the relay test: reads the relays of this house and shows them (UpdateRelays).
    ''' </summary>
    Public Sub ReadRelayTest()
        If _RelayTestStatus = RelayTestStaus.Idle OrElse g_objRelaysTest Is Nothing Then Exit Sub
        If g_objRelaysTest.ReadData(CByte(m_intControllerNumber), 0) Then
            g_objRelaysTest.CopyData(DataDirection.DataToView)
            UpdateRelays()
        End If
    End Sub

    Public Overridable Sub LoadRelayTest(ByVal load_tab As Boolean, ByVal show_relay_extension As Boolean)
    End Sub

    Protected Overridable Function GetTotalInstalledDevicesForGroup(ByVal DeviceGroupName As String, Optional ByVal _TypeOfIO As TypeOfIO = TypeOfIO.IO_Output) As Integer
        Return 0
    End Function

    Protected Overridable Function GetMaxDevicesForGroup(ByVal DeviceGroupName As String, Optional ByVal _TypeOfIO As TypeOfIO = TypeOfIO.Both) As Integer
        Return 0
    End Function

    Protected Overridable Function CheckRelayGroupExisiting(ByVal Relay_Group As RelayGruop) As RelayGroupExistingStatus
        Return Nothing
    End Function

    Protected Overridable Sub VentAndCurtainsLevelBL()
    End Sub

#End Region

#Region " Reminder, alarms and BI test "

    Public Overridable Function CheckReminder() As Boolean
        Return False
    End Function

    Public Overridable Sub ShowReminder()
    End Sub

    Protected Overridable Sub UpdateControllerTimeToMidnightForBITest()
    End Sub

    Protected Overridable Sub UpdateMortalityForBITest()
    End Sub

#End Region

#Region " Main screen, menus and tables "

    Public Overridable Sub DefaultMainScreen(ByVal objMainScreenParametersManager As clsMainScreenParametersManager)
    End Sub

    Protected Overridable Sub Collect_CreateTablesObjects(ByRef ListCollectTables As List(Of Object), ByVal ClearRelayted As Boolean)
    End Sub

    Protected Overridable Sub CreateRequestedHotKey(ByVal hot_key As Byte, ByRef HotKeyTable As cTable)
    End Sub

    ''' <summary>
    ''' A hot key of the main window's hot keys panel: its table becomes the table on show, read
    ''' from the controller as a menu table is. False when the hot key made no table (it showed its
    ''' message instead). A table that fails to read is logged and none is on show.
    ''' </summary>
    Public Function SetReferenceToRequestedHotKey(ByVal HotKey As MachineStatus.Controller_Hot_Key) As Boolean
        Dim objHotKeyTable As cTable = Nothing
        CreateRequestedHotKey(HotKey, objHotKeyTable)
        If objHotKeyTable Is Nothing Then Return False
        If modGlobals.TableObj IsNot Nothing Then
            modGlobals.TableObj.Remove_Handler()
            Utilities.DisposeObject(modGlobals.TableObj)
        End If
        modGlobals.TableObj = objHotKeyTable
        Try
            PrepareToShowTable()
            StartReadTableProcess()
        Catch ex As Exception
            Utilities.WriteErrorToFile("BasePlatinumController", "SetReferenceToRequestedHotKey", m_intControllerNumber, 0, ex.ToString)
            modGlobals.TableObj = Nothing
        End Try
        Return True
    End Function

    Protected Overridable Function EnableDisableTablesSetpointBtn(Optional ByVal SetPointTableName As String = "") As Boolean
        Return m_listStrTablesWithSetPoint.Contains(SetPointTableName)
    End Function

    Protected Overridable Sub DeviceMenuTablesSetPointReference()
    End Sub

    Protected Overridable Sub ManagementMenuTablesSetPointReference()
    End Sub

    Protected Overridable Sub ServiceMenuTablesSetPointReference()
    End Sub

    Protected Overridable Sub ControlMenuTablesSetPointReference()
    End Sub

    Protected Overridable Sub InstallMenuTablesSetPointReference()
    End Sub

    Protected Overridable Sub ScaleMenuTablesSetPointReference()
    End Sub

#End Region

End Class
