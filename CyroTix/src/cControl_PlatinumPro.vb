' Implements controller behaviour for the Platinum Pro. It sets up card menus, tables with set
' points and hot-key captions, and exposes values taken from the program configuration and the
' main screen object. It also reads the main screen table block by block and displays it.
' CreateMainScreenObject must run first: it picks the screen object by controller memory version
' and splits the table into protocol-sized blocks. ReadAndDisplayMainScreenData is then called
' repeatedly, one block per call, until the last block is copied, kept for offline use and pushed
' through the parameters manager to the grid. DefaultMainScreen hands over that manager and must
' run before anything is displayed.
Imports System.Collections.Generic
Imports PlatinumPro.PlatinumProTableFactory
Imports DalnoMex
Imports Communication
Imports SolnoLio
Imports ControllerConfiguration.clsControllerConfiguratorManager

Partial Public Class cControl_PlatinumPro
    Inherits BasePlatinumController

#Region "Variables Declaration"

    Private m_objTablesFactory As PlatinumPro.PlatinumProTableFactory 

    Private m_objConfigurator As ControllerConfiguration.clsControllerConfiguratorManager


    Private m_objProgramConfigData As cProgramConfigData

    Private m_objDevicesGroupsManager As DevicesGroupsManager.cDevicesGroupsManager

    ''' <summary>
    ''' One inner list of names per device.
    ''' </summary>
    Private m_listObjDevicesMultiLanguageNames As New List(Of List(Of String))

    ''' <summary>
    ''' Declared As Object, so members such as ReadMainScreen, CycleStatus or TempReminderFlag are
    ''' resolved at run time on whichever MainScreen or Dashboard instance CreateMainScreenObject
    ''' created.
    ''' </summary>
    Private m_objMain_Screen As Object
    ''' <summary>
    ''' Maps a menu caption to the card kind it configures; several captions share CARD_ANALOG, and
    ''' keys must stay distinct because Dictionary.Add throws on a duplicate.
    ''' </summary>
    Private m_listenumCardsTypeMenus As New Dictionary(Of String, CARD_KIND)

    Private m_strSignatureChangeInfo As String
    ''' <summary>
    ''' Result of the last block read, kept so ReadAndDisplayMainScreenData can choose its return
    ''' state after ReadMainScreenTable returns False.
    ''' </summary>
    Private m_enumMainScreenReadResult As Communication.ProtocolError

    Private m_ObjRelayTestLayoutManager As clsRelayTestLayoutManager

    Private m_listStrHistoryTablesName As New List(Of String)

    ''' <summary>
    ''' Block offsets and sizes of the main screen table, rebuilt by CreateMainScreenObject and
    ''' indexed by m_intCurrentMainScreenBlockIndex on every read.
    ''' </summary>
    Private m_listObjDataBlocksAttribute As New List(Of CommunicationBlockAttribute)
    ''' <summary>
    ''' Index of the next block to read; it is a Byte, so it can only hold values 0 to 255, and it
    ''' is reset to 0 whenever a full read ends, fails or throws.
    ''' </summary>
    Private m_intCurrentMainScreenBlockIndex As Byte

    Private m_arrayByteMainScreenData() As Byte

    Public password As PlatinumPro.Password
    Private m_objDevicesGroupsDefinition As DevicesGroup
    Public activeAlarms As PlatinumPro.ActiveAlarm
    ''' <summary>
    ''' Public reminder flags: m_boolIsTempReminder forces CheckReminderNew on the next display
    ''' pass, and m_boolUpdateTempReminder asks for one reminder data update once the reminder
    ''' window is closed.
    ''' </summary>
    Public m_boolIsSwitchChanged As Boolean = False
    Public m_boolIsTempReminder As Boolean = False
    Public m_boolUpdateTempReminder As Boolean = False
    Private m_objStatusBar As Object
    Private m_boolSignatureChanged As Boolean = False
    Private m_boolFirstLoad As Boolean
    Private MainScreenAlarmStatus As Byte
    Private TempReminderRef As Integer
    Private AmoniaLevel As String
    Private FeedAreaSensor As String
    Private Amonia_Treatment As String
    Private CO2Level As String
    Private CO2_Treatment As String
    Private Hum_Avg As String
    Private Hum_Treatment As String
    Protected m_byteCheckCachChange As Boolean
    Private m_listByteCach As New List(Of Short)
    Private m_listByteCompareCach As New List(Of Short)

#End Region


    ''' <summary>
    ''' Fills the card menu map, the set-point table names and the hot-key captions used by the
    ''' shared base controller logic.
    ''' </summary>
    Public Sub New(ByVal _objCommincationMessageAssembly As Object)
        MyBase.New(_objCommincationMessageAssembly)
        ' Replaces the tables configurator with the Platinum Pro preferences initiator, so later
        ' table initialisation, including the main screen table, uses it.
        Me.m_objTablesConfigurator = New PP_ProTablesPreferencesInitiatorObj(_objCommincationMessageAssembly)

        Me.m_listenumCardsTypeMenus.Add("Analog Output", CARD_KIND.CARD_AO)
        Me.m_listenumCardsTypeMenus.Add("Analog Sensors", CARD_KIND.CARD_AS)
        Me.m_listenumCardsTypeMenus.Add("Digital Sensors", CARD_KIND.CARD_DS)
        Me.m_listenumCardsTypeMenus.Add("Relay Layout", CARD_KIND.CARD_RELAY_OUT)
        Me.m_listenumCardsTypeMenus.Add("Scale Layout", CARD_KIND.CARD_ANALOG)
        Me.m_listenumCardsTypeMenus.Add("Silo/Auger Layout", CARD_KIND.CARD_ANALOG)
        Me.m_listenumCardsTypeMenus.Add("Scale Test", CARD_KIND.CARD_ANALOG)
        Me.m_listenumCardsTypeMenus.Add("Scale Calibration", CARD_KIND.CARD_ANALOG)
        Me.m_listenumCardsTypeMenus.Add("Light Dimmer", CARD_KIND.CARD_LIGHT_DIMMER)
        Me.m_listenumCardsTypeMenus.Add("Bird Scale Setting", CARD_KIND.CARD_ANALOG)
        Me.m_listenumCardsTypeMenus.Add("Bird Weight", CARD_KIND.CARD_ANALOG)

        ' fill list of table with setpoint value
        Me.m_listStrTablesWithSetPoint.Add("WaterAndFeedQuantity")
        Me.m_listStrTablesWithSetPoint.Add("AnalogOutput")

        ' Hot-key caption keys are indexed by these integers; the captions are language keys
        ' resolved elsewhere.
        m_listStrHotHeysCaptionKeys.Add(6, "HK_WaterAndFeed")

        m_listStrHotHeysCaptionKeys.Add(3, "HK_ScalesTitle")

        m_listStrHotHeysCaptionKeys.Add(8, "PP_FeedBin")

        ' fill list of table with setpoint value
        Me.m_listStrTablesWithSetPoint.Add("VariableSpeedFansSetting")
        Me.m_listStrTablesWithSetPoint.Add("VentAndCurtainLevelsLayer")

        ' is supporting signature bl in pp
        m_boolSupportSignatureBL = True
    End Sub

#Region "Main Screen Declation and functions"

    Protected Overrides ReadOnly Property MainScreen() As Object
        Get
            Return Me.m_objMain_Screen
        End Get
    End Property

    ''' <summary>
    ''' The value comes from the program configuration data; assigning this property changes
    ''' nothing.
    ''' </summary>
    Public Overrides Property ScaleMode() As DalnoMex.ScaleMode
        Get
            Return m_objProgramConfigData.ScaleMode
        End Get
        Set(value As DalnoMex.ScaleMode)

        End Set
    End Property

#End Region

#Region "config"
    Public ReadOnly Property ControllerSignatureChanged() As Boolean
        Get
            ' Defers to the configurator, so the answer reflects its own signature comparison
            ' rather than the main screen flag checked during reads.
            Return m_objConfigurator.SignatureHasChanged()
        End Get
    End Property
#End Region

#Region "Calibration Test Relay"
    Public Overrides Property RelayTestFormLayout() As RelayTestFormLayout
        Get
            Return m_ObjRelayTestLayoutManager.FormLayout
        End Get
        Set(ByVal value As RelayTestFormLayout)
            ' Assigning hands the layout to the manager to save; the getter then returns whatever
            ' the manager exposes as FormLayout.
            m_ObjRelayTestLayoutManager.Save(value)
        End Set
    End Property

#End Region

#Region "Pressure Testing Layout"
    Public Overrides ReadOnly Property EmptyHouse() As YES_NO
        Get
            If IsNothing(m_objProgramConfigData) Then
                ' Before the program configuration is loaded this returns Nothing, which converts
                ' to the enum's zero value.
                Return Nothing
            Else
                Return m_objProgramConfigData.EmptyHouseMode
            End If
        End Get
    End Property

    Public Overrides ReadOnly Property CFM() As String
        Get
            ' An empty string is shown instead of zero; for example, a CFM of 1200 returns "1200".
            Return IIf(m_intCurrentCFM = 0, "", m_intCurrentCFM.ToString)
        End Get
    End Property

    Public Overrides ReadOnly Property CFMPercentage() As String
        Get
            ' The blank test uses the CFM value, not the percentage, so a percentage of 40 with a
            ' CFM of 0 still returns an empty string.
            Return IIf(m_intCurrentCFM = 0, "", m_intCFMPercentage.ToString)
        End Get
    End Property

#End Region

#Region "Testing Functions"
    Public Overrides ReadOnly Property CycleStatus() As String
        Get
            Return m_objMain_Screen.CycleStatus
        End Get
    End Property

    Public Overrides ReadOnly Property CycleTime() As String
        Get
            Return m_objMain_Screen.CycleTime
        End Get
    End Property
#End Region

#Region "Light Dimmer Test"

    Default Public Overloads Overrides ReadOnly Property LightStatus(ByVal LightMainScreenKey As MainScreenParametersKeys) As String
        Get
            ' One-based device number measured from LIGHT_1, so LIGHT_1 gives 1; the screen object
            ' looks the value up by device family name and this number.
            Dim _b As Short = LightMainScreenKey - MainScreenParametersKeys.LIGHT_1 + 1
            Return m_objMain_Screen.DeviceValue("Light", _b)

        End Get
    End Property

    Public Overloads Overrides ReadOnly Property DimmerValue(ByVal LightMainScreenKey As MainScreenParametersKeys) As String
        Get
            ' Same one-based numbering as LightStatus, but read from the dimmer device family.
            Dim _b As Short = LightMainScreenKey - MainScreenParametersKeys.LIGHT_1 + 1
            Return m_objMain_Screen.DeviceValue("LightDimmer", _b)
        End Get
    End Property

#End Region

#Region "Engineering Menu"
    Public Overrides ReadOnly Property VentMode() As DalnoMex.VentMode
        Get
            Return Me.m_objProgramConfigData.VentMode
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Decides by the type name of the table object currently being edited and the controller
    ''' memory version; types not listed always allow sending to all.
    ''' </summary>
    Public Overrides ReadOnly Property IsSendToAllEnabled() As Boolean
        Get
            Select Case modGlobals.SetTableObj.GetType.Name

                ' Feed inventory needs memory version 22 or later; for example, version 21 returns
                ' False and version 22 returns True.
                Case "Sys_NewFeedInventory"

                    If m_intControllerMemoryVersion < 22 Then

                        Return False


                    Else

                        Return True
                    End If

                ' Three ranges apply: below 10 allowed, 10 to 21 refused, 22 and up allowed; for
                ' example, version 15 returns False.
                Case "Sys_VentAndCurtainLevelsBro", "Sys_StaticPressure"
                    If m_intControllerMemoryVersion < 10 Then
                        Return True
                    Else
                        If m_intControllerMemoryVersion < 22 Then
                            Return False
                        Else
                            Return True
                        End If
                    End If

                Case Else
                    Return True

            End Select

        End Get
    End Property

#Region "MainScreen"

    ''' <summary>
    ''' Stores the parameters manager that every later display call uses, then applies default
    ''' visibility only when the custom-main-screen flag for the current connection type is set.
    ''' </summary>
    Public Overrides Sub DefaultMainScreen(ByVal objMainScreenParametersManager As clsMainScreenParametersManager)
        m_objMainScreenParametersManager = objMainScreenParametersManager
        ' The average temperature grid position is taken from the manager before any visibility
        ' change below.
        m_intAverageTemperatureGridIndex = m_objMainScreenParametersManager.GetItemIndexInGrid(MainScreenParametersKeys.AVERAGE_TEMP)
        If modGlobals.config_set.main_screen_set.cust_main_screen(modGlobals.config_set.comm_set.conn_type) Then
            ' Starts from everything visible, then hides items by controller type and memory
            ' version.
            m_objMainScreenParametersManager.SetAllParametersDisplayStatusToDisplay()

            ' This controller type hides the sensor, humidity, layer temperature, analog output,
            ' dimmer and higher light items listed below.
            If m_enumControllerType = ControllerType.SELROTO_G20R_PlatniumPro_Poultry_House Then
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.CO2_LEVEL, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.AMONIA_LEVEL, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.HUM_1, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.HUM_2, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.HUM_3, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.HUM_4, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.HUM_5, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.HUM_6, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.FAN_TEMP_LAYER_1, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.FAN_TEMP_LAYER_2, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.FAN_TEMP_LAYER_3, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.FAN_TEMP_LAYER_4, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.FAN_TEMP_LAYER_5, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.FAN_TEMP_LAYER_6, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.FEED_AREA_TEMP_LAYER_1, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.FEED_AREA_TEMP_LAYER_2, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.FEED_AREA_TEMP_LAYER_3, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.FEED_AREA_TEMP_LAYER_4, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.FEED_AREA_TEMP_LAYER_5, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.FEED_AREA_TEMP_LAYER_6, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.TEMPERATURE_SENSOR_1, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.TEMPERATURE_SENSOR_2, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.TEMPERATURE_SENSOR_3, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.TEMPERATURE_SENSOR_4, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.TEMPERATURE_SENSOR_5, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.TEMPERATURE_SENSOR_6, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.FAN_AREA_SENSOR, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.FEED_AREA_SENSOR, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.SELROTO_SENSOR_1, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.SELROTO_SENSOR_2, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.HUM_AVG, False)

                ' the analog out puts do nat appear
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.FRESH_AIR, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.EXHAUST_FAN, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.CIRCULATION_FAN, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.WATER_INLET, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.HEATER, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.DOS_AND_HOT_PUMP, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.DRIP_LINE, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.ALARM, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.LIGHT_DIMMER_2, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.LIGHT_DIMMER_1, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.LIGHT_DIMMER_3, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.LIGHT_5, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.LIGHT_6, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.LIGHT_7, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.LIGHT_8, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.LIGHT_9, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.LIGHT_10, False)
                ' Grid indexes are recomputed after each batch of hidden items so the shown items
                ' are renumbered.
                m_objMainScreenParametersManager.UpdateItemsGridIndex()
            End If

            ' Memory version 4X has no water or feed items on the main screen.
            If m_objTablesConfigurator.MemoryVersion = Memory_Version.VER4X Then

                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.WATER, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.FEED_1, False)
                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.FEED_2, False)
                m_objMainScreenParametersManager.UpdateItemsGridIndex()
            End If

            ' Versions older than 11 have no pressure testing flag.
            If m_objTablesConfigurator.MemoryVersion < Memory_Version.VER11 Then

                m_objMainScreenParametersManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.PRESSURE_TESTING_FLAG, False)
                m_objMainScreenParametersManager.UpdateItemsGridIndex()
            End If


            ' Clearing the flag means the defaults are applied once; later calls for this
            ' connection type keep the user's visibility settings.
            modGlobals.config_set.main_screen_set.cust_main_screen(modGlobals.config_set.comm_set.conn_type) = False
        End If

        ' Controller-specific parameter names are set on every call, whether or not defaults were
        ' applied.
        SetControllerMainScreenUniqParametersNames()

    End Sub

    ''' <summary>
    ''' Memory versions below 15 use the older main screen table; 15 and later use the dashboard
    ''' together with a status bar.
    ''' </summary>
    Public Overrides Sub CreateMainScreenObject()
        If m_intControllerMemoryVersion < 15 Then
            m_objMain_Screen = New PlatinumPro.MainScreen()
        Else
            m_objMain_Screen = New PlatinumPro.Dashboard()
            m_objStatusBar = New PlatinumPro.StatusBar()
        End If

        ' The main screen table takes the preferences and its size, and is read block by block.
        InitMainScreenTableData()
        GetCommandSize(m_objMain_Screen)
        m_objTablesConfigurator.TableName = "MAIN SCREEN"
        m_objMain_Screen.InitializeTable(m_objTablesConfigurator)
        GetCommandSize(m_objMain_Screen)
        m_listObjDataBlocksAttribute.Clear()
        ' Splits the table into blocks of the protocol block size, the last one holding the
        ' remainder; for example, a 300-byte table with 128-byte blocks gives offsets 0, 128 and
        ' 256 with sizes 128, 128 and 44.
        For intOffset As Integer = 0 To m_objMain_Screen.TableSize - 1 Step modGlobals.config_set.comm_set.ProtocolBlockSize
            m_listObjDataBlocksAttribute.Add(New CommunicationBlockAttribute With {.BlockNumber = m_listObjDataBlocksAttribute.Count, .BlockOffset = intOffset,
                                                                                   .BlockSize = Math.Min(modGlobals.config_set.comm_set.ProtocolBlockSize, m_objMain_Screen.TableSize - intOffset)})
        Next

    End Sub

    ''' <summary>
    ''' Designed to be called repeatedly: each call reads one block and returns READING while more
    ''' remain; the call that reads the last block copies and displays the data.
    ''' </summary>
    Public Overrides Function ReadAndDisplayMainScreenData() As DalnoMex.MainScreenTableReadProcessStates
        ' A major version of 0 stops the read before any communication and reports an error state.
        If Me.m_intControllerVerMajor = 0 Then
            'write error
            DalnoMex.Utilities.WriteLoggerFile("cController_PlatinumPro", "ReadAndDisplayMainScreenData", 0, 0, "END", 0, modGlobals.config_set.DebugSet.LogMainScreenThread)
            Return MainScreenTableReadProcessStates.EXCEPTIONError
        End If

        Try

            ' read all required from the first to last
            If Not ReadMainScreenTable() Then
                ' A read result of 117 is reported as a signature change; any other failure
                ' returns WAITING, and both restart from block 0.
                If m_enumMainScreenReadResult = 117 Then
                    m_intCurrentMainScreenBlockIndex = 0
                    Return MainScreenTableReadProcessStates.DoneAndSignature_Changed
                Else
                    m_intCurrentMainScreenBlockIndex = 0
                    Return MainScreenTableReadProcessStates.WAITING
                End If
            End If

            ' ReadMainScreenTable has already read the current block, so this only decides whether
            ' to move on; the index grows by one per call until the last block.
            If GetNextMainScreenBlock() Then
                m_intCurrentMainScreenBlockIndex += 1
                Return MainScreenTableReadProcessStates.READING
            End If

        Catch _ex As Exception

            DalnoMex.Utilities.WriteErrorToFile("PlatinumPro", "ReadAndDisplayMainScreenData", m_intControllerNumber, 0, _ex.ToString)
            m_intCurrentMainScreenBlockIndex = 0
            Return MainScreenTableReadProcessStates.WAITING
        End Try
        ' Reached only after the last block, so the next cycle starts again from block 0.
        m_intCurrentMainScreenBlockIndex = 0

        Try

            m_strSignatureChangeInfo = ""
            ' A changed signature on the screen object ends the cycle before any value is shown.
            If m_objMain_Screen.SignaturesHasChange = True Then
                DalnoMex.Utilities.WriteLoggerFile("cController_PlatinumPro", "ReadAndDisplayMainScreenData", 0, 0, "Setting Has Change! (" & m_strSignatureChangeInfo & ")", 0, True, True, "", False, True)
                Return MainScreenTableReadProcessStates.DoneAndSignature_Changed

            End If


            ' Reseting all parameters values
            DalnoMex.Utilities.WriteLoggerFile("cController_PlatinumPro", "ReadAndDisplayMainScreenData", 0, 0, "m_objMainScreenParametersManager.ResetAllParametersValues", 0, modGlobals.config_set.DebugSet.LogMainScreenThread)
            ' Values are cleared first so parameters not refreshed in this pass do not keep values
            ' from the previous read.
            m_objMainScreenParametersManager.ResetAllParametersValues(Me.m_intControllerNumber) ' Show Live data on the main screen with all parameters

            Call ShowStatusParametersValuesInMainScreen()
            ' Runs after the status step and writes the STATUS item, together with the reminder
            ' and alarm checks.
            Call ShowAlarmAndEmptyHouseStatusInMainScreen()

            Call ShowSensorsParametersValuesInMainScreen()

            Call ShowRelaysParametersValuesInMainScreen()

            ' Load all the main screen form to the gda
            LoadMainScreenParametersToGrid()

            DalnoMex.Utilities.WriteLoggerFile("cController_PlatinumPro", "ReadAndDisplayMainScreenData", 0, 0, "END", 0, modGlobals.config_set.DebugSet.LogMainScreenThread)
            Return MainScreenTableReadProcessStates.DataDisplayed

        Catch _ex As Exception

            DalnoMex.Utilities.WriteErrorToFile("PlatinumPro", "ReadAndDisplayMainScreenData", m_intControllerNumber, 0, _ex.ToString)

            ' Display failures return a different state from read failures, which return WAITING.
            Return MainScreenTableReadProcessStates.DisplayDataException

        End Try

    End Function

    ''' <summary>
    ''' Memory versions 15 and up use the empty-house mode, temperature reminder and active alarm
    ''' object; older versions build the status text from the screen's global alarm status.
    ''' </summary>
    Protected Sub ShowAlarmAndEmptyHouseStatusInMainScreen()

        If Not Me.CtrlMemoryVersion < 15 Then

            ' Modes other than YES and NO update nothing here.
            If m_objProgramConfigData.EmptyHouseMode = YES_NO.YES Then
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.STATUS, modGlobals.Language("COMMON_Empty_House"), Me.m_intControllerNumber)

            End If
            If m_objProgramConfigData.EmptyHouseMode = YES_NO.NO Then

                ' The reminder flag from the screen is compared with the flag stored in the global
                ' settings for this controller.
                TempReminderRef = m_objMain_Screen.TempReminderFlag

                ' A changed flag or a pending reminder request runs the full reminder check;
                ' otherwise only a queued data update is done.
                If (config_set.global_set.TempReminderFlag(Me.m_intControllerNumber) <> TempReminderRef) Or m_boolIsTempReminder = True Then

                    CheckReminderNew()
                Else

                    ' The queued update waits while the reminder window is open and is cleared
                    ' after it runs once.
                    If Not ReminderWindowIsActive() And m_boolUpdateTempReminder = True Then

                        UpdateControllerReminderDataNew(m_intLastReminderDay, m_intControllerCurrentTemperature, m_intControllerPreviusTemperature)
                        m_boolUpdateTempReminder = False
                    End If

                End If

                ' Set on every pass in NO mode, after the reminder handling.
                DoneFirstLoadSession = True

                ' This check active alarm
                CheckActiveAlarm(activeAlarms)
            End If

        Else

            If m_objProgramConfigData.EmptyHouseMode = YES_NO.YES Then
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.STATUS, modGlobals.Language("COMMON_Empty_House"), Me.m_intControllerNumber)
            Else
                ' The language key is built by appending the alarm status number, so a status of 2
                ' looks up "COMMON_Alarm_Status2".
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.STATUS, modGlobals.Language.Item("COMMON_Alarm_Status" & m_objMain_Screen.Global_Alarm_Status), Me.m_intControllerNumber)

                CheckAlarm(m_objMain_Screen.Net_Alarm)
            End If

        End If

    End Sub


    ''' <summary>
    ''' Reads the current block only; the data is copied into the table object only after the last
    ''' block has been read.
    ''' </summary>
    Protected Overridable Function ReadMainScreenTable() As Boolean

        Try

            ' The reload request flag is cleared here if it was set.
            If modGlobals.config_set.comm_set.ReloadProtocolConfig Then modGlobals.config_set.comm_set.ReloadProtocolConfig = False

            ' Uses the size and offset of the current block; an empty block list makes this index
            ' throw, which is caught below and returned as a failed read.
            m_enumMainScreenReadResult = m_objMain_Screen.ReadMainScreen(m_listObjDataBlocksAttribute(m_intCurrentMainScreenBlockIndex).BlockSize, m_listObjDataBlocksAttribute(m_intCurrentMainScreenBlockIndex).BlockOffset)

            ' Any protocol error returns False, and the caller maps it to WAITING or to a
            ' signature change.
            If m_enumMainScreenReadResult <> ProtocolError.None Then
                DalnoMex.Utilities.WriteLoggerFile("PlatinumPro", "ReadMainScreenTable", 0, 0, "END", 0, modGlobals.config_set.DebugSet.LogMainScreenThread)
                Return False ' lost connection, timeout

            End If

            ' More blocks remain, so this returns True without copying, and the caller advances
            ' the index.
            If GetNextMainScreenBlock() Then

                DalnoMex.Utilities.WriteLoggerFile("PlatinumPro", "ReadMainScreenTable", 0, 0, "Get Block Number " & m_listObjDataBlocksAttribute(m_intCurrentMainScreenBlockIndex).BlockNumber, 0, modGlobals.config_set.DebugSet.LogMainScreenThread)
                Return True

            End If

            DalnoMex.Utilities.WriteLoggerFile("PlatinumPro", "ReadMainScreenTable", 0, 0, "START call to CopyData", 0, modGlobals.config_set.DebugSet.LogMainScreenThread)

            ' Moves the received bytes from the controller into the table object's fields, then
            ' keeps a copy of the table for offline use.
            m_objMain_Screen.CopyData(DalnoMex.DataDirection.DataFromCController)
            KeepTableForOffline(m_objMain_Screen)

            DalnoMex.Utilities.WriteLoggerFile("PlatinumPro", "ReadMainScreenTable", 0, 0, "END", 0, modGlobals.config_set.DebugSet.LogMainScreenThread)
            Return True

        Catch _ex As Exception

            DalnoMex.Utilities.WriteErrorToFile("PlatinumPro", "ReadMainScreenTable", 0, 0, _ex.ToString)

            Return False

        End Try

    End Function


    ''' <summary>
    ''' True when another block follows the current one; for example, with 3 blocks, index 1 gives
    ''' True and index 2 gives False.
    ''' </summary>
    Private Function GetNextMainScreenBlock() As Boolean
        Dim _intNextBlockIndex As Integer = m_intCurrentMainScreenBlockIndex + 1
        If _intNextBlockIndex < m_listObjDataBlocksAttribute.Count Then
            Return True
        Else
            Return False
        End If
    End Function

#End Region


End Class
