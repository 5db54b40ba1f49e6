' Extends the Platinum controller with checks on which ventilation and curtain devices are set up,
' a read of the controller passwords, the temperature reminder, the active alarm status line, a
' cache of table signatures, and two helpers that change the controller's time and mortality.
' Every controller table follows the same order: InitializeTable with the tables configurator,
' GetCommandSize, ReadData or TransmitData for the controller number, and CopyData to move values
' between the raw array and the fields. The methods share instance state: the reminder day and
' temperature fields, m_activeAlarm with m_listAlarmsNew, and m_listByteCach. A nested class
' carries preference fields that are used when tables are initiated.
Imports Communication.Log.Events_Logs
Imports Communication.Log.Debug_Logs
Imports System.Threading

Imports Equipment.Devices

Imports System.Linq
Imports DalnoMex
Imports PlatinumPro
Imports SolnoLio


Imports DevicesGroupsManager.cDevicesGroupsManager

Imports PlatinumPro.VelvonoTables_Platinum
Imports PlatinumPro.VelvonoTables_Platinum.Schedule
Imports PlatinumPro.VelvonoTables_Platinum.Feed


Imports Ralsator.CommunicationMessage
Imports PlatinumPro.PlatinumFanOutputs
Imports PlatinumPro.PlatinumAdvancedCurtains
Imports Communication
Imports PlatinumPro.VelvonoTables_Platinum.Boilers
Imports DalnoMex.ENUM_MEMORY_VERSION
Imports FilesUploader
Imports Ralsator
Imports Ralsator.Devices
Imports ControllerConfiguration.clsControllerConfiguratorManager
Imports Ralsator.Devices.BaseDevice
Imports CyroTix.modGlobals

Partial Public Class cControl_PlatinumPro
    Inherits BasePlatinumController

#Region "Variables"



#End Region
#Region "Vent And Curtains"


    ''' <summary>
    ''' Decides whether the vent and curtain table may open by building a list of group names from
    ''' the program configuration and looking for connected relay devices. When no device is found,
    ''' it picks a language key for the reason. Only the flag is reset at the start, so an early
    ''' exit leaves m_strVentAndCurtainsMsg as it was.
    ''' </summary>
    Protected Overloads Overrides Sub VentAndCurtainsLevelBL()
        m_boolVentAndCurtainTableCanOpen = False
        Dim VentModes As New List(Of String)
        Dim boolTunnelUsingDevice As Boolean = False
        If m_objProgramConfigData.MinimumVentilation = YES_NO.YES Then
            VentModes.AddRange(New String() {"InletOpen", "AtticOpen"})
        End If


        If m_objProgramConfigData.TunnelVentilation = YES_NO.YES Then
            VentModes.AddRange(New String() {"TunnelOpen"})
        End If



        Dim memoryVersion = m_objTablesConfigurator.MemoryVersion
        ' Memory versions 0 through Ver7 choose curtains from the NaturalVentilation setting.
        ' Newer memories choose curtains only when a relay device in the CurtainOpen group is
        ' connected.
        If memoryVersion >= 0 AndAlso memoryVersion <= Memory_Version.Ver7 Then

            ' On these two controller types, a ZoneDevice natural ventilation setting also counts
            ' as curtains.
            If (m_enumControllerType = ControllerType.Platinum6000 Or m_enumControllerType = ControllerType.Platinum20) Then

                If m_objProgramConfigData.NaturalVentilation = YES_NO.YES Or
                   m_objProgramConfigData.NaturalVentilation = YES_NO.ZoneDevice Then
                    VentModes.AddRange(New String() {"CurtainOpen"})
                End If
            Else
                If m_objProgramConfigData.NaturalVentilation = YES_NO.YES Then
                    VentModes.AddRange(New String() {"CurtainOpen"})
                End If


            End If
        Else

            If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("CurtainOpen", TypeOfIO.Relay) Then
                VentModes.AddRange(New String() {"CurtainOpen"})
            End If

        End If


        ' These two controller types always add the zone inlet group, whatever the configuration
        ' says.
        If (m_enumControllerType = ControllerType.Platinum5200 Or m_enumControllerType = ControllerType.Platinum20_5200) Then
            VentModes.Add("ZoneInletOpen")
        End If

        ' Nothing earlier adds TunnelCurtainOpen, so whenever side vent is a zone device, the
        ' group is added and boolTunnelUsingDevice is set.
        If m_objProgramConfigData.SideVentSelection = SIDE_VENT.YES_ZONE_DEVICE Then
            If Not VentModes.Contains("TunnelCurtainOpen") Then
                boolTunnelUsingDevice = True
                VentModes.Add("TunnelCurtainOpen")
            End If
        End If

        ' With no groups at all, the message is set only for these two side vent selections. The
        ' flag stays False.
        If VentModes.Count = 0 Then
            If m_objProgramConfigData.SideVentSelection = SIDE_VENT.NOT_SELECTED Or
               m_objProgramConfigData.SideVentSelection = SIDE_VENT.YES_ZONE_DEVICE Then
                m_strVentAndCurtainsMsg = "COMMON_NoVentModeDefine"
            End If
            Exit Sub
        End If


        ' The first group with a connected relay opens the table. The groups are checked in the
        ' order they were added.
        For Each VentMode As String In VentModes
            If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(VentMode, TypeOfIO.Relay) Then
                m_boolVentAndCurtainTableCanOpen = True
                Exit Sub
            End If
        Next

        ' A tunnel curtain group lets the table open even when none of its devices is connected.
        If (Not m_boolVentAndCurtainTableCanOpen) Then
            If VentModes.Contains("TunnelCurtainOpen") Then
                m_boolVentAndCurtainTableCanOpen = True
                Exit Sub
            End If
        End If


        ' Reached only when no group is connected and there is no tunnel curtain group. This is
        ' the default reason, and the count below can refine it.
        m_strVentAndCurtainsMsg = "COMMON_NoCurtainDeviceDefineLayers"

        If (Not m_boolVentAndCurtainTableCanOpen) Then
            ' For example, an old memory with minimum, tunnel and natural ventilation all on gives
            ' InletOpen, AtticOpen, TunnelOpen and CurtainOpen. That is four groups without the
            ' tunnel device, so the curtains key is used. Other counts keep the default key.
            Select Case VentModes.Count
                Case 3
                    m_strVentAndCurtainsMsg = "COMMON_NoInletDefine"
                Case 4
                    If boolTunnelUsingDevice Then
                        m_strVentAndCurtainsMsg = "COMMON_NoTunnelInletDefine"
                    Else
                        m_strVentAndCurtainsMsg = "COMMON_NoCurtainsDefine"
                    End If
            End Select
        End If

    End Sub
#End Region


#Region "Check Password"

    ''' <summary>
    ''' Both flags are cleared first, so a failed read or an exception leaves no password prompt
    ''' pending.
    ''' </summary>
    Public Overrides Sub CheckPassword()

        PasswordRequired = False
        AskUserForPWD = False
        Try

            password = New PlatinumPro.Password()
            password.InitializeTable(m_objTablesConfigurator, Nothing)
            ' The command size must be set before ReadData so the request matches the configured
            ' table.
            GetCommandSize(password)


            Dim byteData As Boolean = password.ReadData(m_intControllerNumber, 0)

            If Not byteData Then
                WriteLoggerFile("Controller Pro", "CheckPassword", 0, 0, " FAILED to read PWD Data -> return status SEARCH_BARN_DONE_FAILED", 0, True, False, "", False, False)
                Exit Sub
            End If


            password.CopyData(DataDirection.FromArrayToFields)
            'copy data to new paramters

            control_pass(0) = password.MasterPassword

            Dim ascnt As Integer
            For ascnt = 1 To 5
                control_pass(ascnt) = password.UserPassword(ascnt)
            Next
            control_pass(6) = password.VisitorPassword
            ' The user is asked for a password only when the master password is not zero.
            If password.MasterPassword <> 0 Then
                WriteLoggerFile("Controller Pro", "CheckPassword", 0, 0, " password.MasterPassword <> 0 -> return status CHECK_PASSWORD", 0, True, False, "", False, False)
                AskUserForPWD = True
            Else
                WriteLoggerFile("Controller Pro", "CheckPassword", 0, 0, " password.MasterPassword = 0 -> return status SEARCH_BARN_DONE_OK", 0, True, False, "", False, False)
            End If


        Catch ex As Exception
            WriteLoggerFile("Controller Pro", "CheckPassword", 0, 0, " FAILED to read PWD Data -> return status SEARCH_BARN_DONE_FAILED", 0, True, False, "", False, False)
        End Try
    End Sub


#End Region
#Region "Check Reminder"

#Region "New Reminder"
    ''' <summary>
    ''' Saves the main screen's reminder flag into the global settings for this controller, even
    ''' before the first load session is done. After that load, it reads the controller's reminder
    ''' table and shows the reminder.
    ''' </summary>
    Private Sub CheckReminderNew()

        Dim tempReminderTbl As New TempReminderNew()
        config_set.global_set.TempReminderFlag(m_intControllerNumber) = CType(m_objMain_Screen.TempReminderFlag, Integer)
        config_set.Save()

        If Not DoneFirstLoadSession Then
            Exit Sub
        End If
        ' A reminder pending from the load is handled here, once.
        m_boolIsTempReminder = False


        WriteLoggerFile("cController_PlatinumPro", "CheckReminderNew", m_intControllerNumber, 0, "TempReminderFlag Is Change!", 0, True, True, "", False, True)
        Try

            tempReminderTbl.InitializeTable(m_objTablesConfigurator, Nothing)


            GetCommandSize(tempReminderTbl)

            'simulate to get the comand size by the config
            If tempReminderTbl.ReadData(m_intControllerNumber, 0) = True Then
                tempReminderTbl.CopyData(DataDirection.FromArrayToFields)

                ' The targets are converted to display text. For example, a target of 25 shows as
                ' "77.0" when TemperatureUnit is 1 and as "25.0" when it is 0.
                m_intLastReminderDay = tempReminderTbl.Day
                m_intControllerCurrentTemperature = TempToViewLocalReminder(tempReminderTbl.CurrentTarget)
                m_intControllerPreviusTemperature = TempToViewLocalReminder(tempReminderTbl.PrevTarget)


            End If


            ' ShowReminder runs even when ReadData fails. In that case the reminder uses the
            ' values kept from the last successful read.
            ShowReminder()
            m_boolUpdateTempReminder = True

        Catch ex As Exception
            WriteErrorToFile("cController_PlatinumPro", "CheckReminderNew", m_intControllerNumber, 0, ex.ToString, 0, False, "", False)
        End Try
    End Sub
    ''' <summary>
    ''' Converts a controller temperature for display: multiplied by 1.8 and raised by 32 when
    ''' TemperatureUnit is 1, left unchanged when it is 0. The result is formatted with one decimal
    ''' place.
    ''' </summary>
    Private Function TempToViewLocalReminder(temp As Single) As String

        Dim TempTOview As Double = (1 + 0.8 * m_objProgramConfigData.TemperatureUnit) * temp + 32 * m_objProgramConfigData.TemperatureUnit
        Return String.Format("{0:0.0}", TempTOview)

    End Function
    ''' <summary>
    ''' Inverse of TempToViewLocalReminder. For example, 77 with TemperatureUnit 1 gives (77 − 32) /
    ''' 1.8 = 25.
    ''' </summary>
    Public Function TempToTransmitLocalReminder(temp As Single) As Single

        Dim TempToSend As Single = (temp - 32 * m_objProgramConfigData.TemperatureUnit) / (1 + 0.8 * m_objProgramConfigData.TemperatureUnit)
        Return TempToSend

    End Function

#End Region


    ''' <summary>
    ''' Returns False while a reminder window is active. Otherwise it returns True only when
    ''' ConfirmReminder holds both before and after GetUpdateReminderData refreshes the last day and
    ''' reference temperature. Exceptions are logged and give False.
    ''' </summary>
    Public Overloads Overrides Function CheckReminder() As Boolean

        Try


            If ReminderWindowIsActive() Then
                Return False
            End If


            If ConfirmReminder() Then


                GetUpdateReminderData(m_intLastReminderDay, m_intControllerReferenceSetTemperature)

                If ConfirmReminder() Then
                    Return True
                End If

            End If

            Return False

        Catch ex As Exception
            WriteErrorToFile("cController", "CheckReminder", m_intControllerNumber, 0, ex.ToString, 0, False, "", False)
            Return False
        End Try


    End Function

    Public Overloads Overrides Sub ShowReminder()

        ' Memory Ver15 and later use the separate new reminder display. Older memories use the
        ' form logic below.
        If m_objProgramConfigData.MemoryVersion >= Memory_Version.Ver15 Then
            ShowReminderNew()
        Else
            Try

                If ConfirmReminder() Then
                    GetUpdateReminderData(Nothing, m_intControllerReferenceSetTemperature)
                    If ConfirmReminder() Then

                        ' The current set temperature becomes the reference that the form shows.
                        m_intControllerReferenceSetTemperature = m_intControllerCurrentSetTemperature


                        ' A new form is created only when no reminder window is active. An
                        ' existing form is reused, and if it is already visible, nothing more is
                        ' done.
                        If Not ReminderWindowIsActive() Then
                            m_frmTeperatureReminder = New frmTempReminder
                        End If


                        If Not m_frmTeperatureReminder.Visible Then
                            ' These Static positions are computed once, from the first sizes, and
                            ' are kept between calls. Each shown reminder moves 10 pixels right
                            ' and down. For example, with an 800-wide main form and a 300-wide
                            ' reminder, the left edge goes 250, 260, and so on, and returns to 250
                            ' once it reaches 500.
                            Static reminderLeft As Integer = (g_frmMainForm.Width / 2) - (m_frmTeperatureReminder.Width / 2)
                            Static reminderHeight As Integer = (g_frmMainForm.Height / 2) - (m_frmTeperatureReminder.Height / 2)

                            m_frmTeperatureReminder.TopMost = True
                            m_frmTeperatureReminder.Location = New Point(reminderLeft, reminderHeight)
                            reminderLeft = reminderLeft + 10
                            reminderHeight = reminderHeight + 10

                            If reminderLeft >= g_frmMainForm.Width - m_frmTeperatureReminder.Width Or reminderHeight >= g_frmMainForm.Height - m_frmTeperatureReminder.Height Then
                                reminderLeft = (g_frmMainForm.Width / 2) - (m_frmTeperatureReminder.Width / 2)
                                reminderHeight = (g_frmMainForm.Height / 2) - (m_frmTeperatureReminder.Height / 2)
                            End If


                            m_frmTeperatureReminder.last_day = m_intLastReminderDay
                            m_frmTeperatureReminder.CurrentTemperature = m_intControllerReferenceSetTemperature
                            m_frmTeperatureReminder.barn = m_intControllerNumber
                            m_frmTeperatureReminder.Show()
                        End If

                    End If
                End If

            Catch ex As Exception
                WriteErrorToFile("cController", "CheckReminder", m_intControllerNumber, 0, ex.ToString, 0, False, "", False)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' The parameters have the same names as the instance fields and hide them, so only the passed
    ''' values are sent. Temperatures are turned back into controller units before the fields are
    ''' packed into the array with FromFieldsToArray.
    ''' </summary>
    Public Function UpdateControllerReminderDataNew(m_intLastReminderDay As Short, m_intControllerCurrentTemperature As Single,
                                                 m_intControllerPreviusTemperature As Single) As Boolean

        Dim tempReminderTbl As New TempReminderNew()
        tempReminderTbl.InitializeTable(m_objTablesConfigurator, Nothing)

        tempReminderTbl.TableCmd = 265
        GetCommandSize(tempReminderTbl)
        tempReminderTbl.Day = m_intLastReminderDay
        tempReminderTbl.CurrentTarget = TempToTransmitLocalReminder(m_intControllerCurrentTemperature)
        tempReminderTbl.PrevTarget = TempToTransmitLocalReminder(m_intControllerPreviusTemperature)

        tempReminderTbl.CopyData(DataDirection.FromFieldsToArray)


        ' Returns the controller's answer to TransmitData. This method does not read the table
        ' back.
        Return tempReminderTbl.TransmitData(m_intControllerNumber, 0)

    End Function

#End Region
#Region "Active Alarm"

    ''' <summary>
    ''' Reads the controller's alarms only when the main screen reports that the alarm flag has
    ''' changed. Otherwise, or when ReadData fails, it returns Nothing. If MaxActiveAlarms is 0, the
    ''' table is returned initialized but not read.
    ''' </summary>
    Public Overrides Function ReadActiveAlarms(ByRef activeAlarms As PlatinumPro.ActiveAlarm)

        If m_objMain_Screen.AlarmFlagHasChange = True Then

            activeAlarms.InitializeTable(m_objTablesConfigurator, Nothing)
            GetCommandSizeAlarm(activeAlarms)
            If activeAlarms.MaxActiveAlarms > 0 Then

                If Not activeAlarms.ReadData(m_intControllerNumber, 0) Then
                    Return Nothing
                End If
                activeAlarms.CopyData(DataDirection.FromArrayToFields)
            End If

            Return activeAlarms
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Sets MainScreenAlarmStatus to 2 for active alarms, to 1 for a reset, or to 0, and then
    ''' updates the main screen status item. When nothing new is read, the status and
    ''' m_listAlarmsNew from the previous call are used for the status text again.
    ''' </summary>
    Public Sub CheckActiveAlarm(ByVal ReceivedAlarms As PlatinumPro.ActiveAlarm)

        m_activeAlarm = New PlatinumPro.ActiveAlarm
        'argument By Ref
        m_activeAlarm = ReadActiveAlarms(m_activeAlarm)
        If m_activeAlarm IsNot Nothing Then
            m_objControllerActiveAlarms = m_activeAlarm
            ' The message list is cleared only after a new table has been read, so that the
            ' previous texts are not mixed with the new ones.
            m_listAlarmsNew.Clear()

            If m_activeAlarm.CheckActiveAlarm() = 2 Then

                'setup for the icon in Left_buttons

                MainScreenAlarmStatus = 2
                PrepareAlarmsForUpload(m_objControllerActiveAlarms)

                SetAlarmShow()
                Call DisplayAlarm(m_activeAlarm)
                ' Status 2 starts a one-unit countdown that updates the alarm visual. Status 0
                ' starts one that clears it.
                ApplicationTimersClassObj.StartCoundown("Site", CountdownEventsID.UpdateAlarmVisual, 1, Nothing)

            Else
                If m_activeAlarm.CheckResetAlarm() = 1 Then
                    'clear list alarms
                    MainScreenAlarmStatus = 1
                    AlarmResetLoad(m_objControllerActiveAlarms)
                Else
                    MainScreenAlarmStatus = 0
                    ApplicationTimersClassObj.StartCoundown("Site", CountdownEventsID.ClearAlarmVisual, 1, Nothing)
                End If
            End If
        End If

        ' The status number is appended to the language key; for example, status 2 gives
        ' "COMMON_Alarm_Status2". Active alarms show their texts instead.
        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Alarm_Status, If(MainScreenAlarmStatus = 2 AndAlso m_listAlarmsNew.Count > 0, String.Join(", ", m_listAlarmsNew), Language("COMMON_Alarm_Status" & MainScreenAlarmStatus)), m_intControllerNumber)

    End Sub

    ''' <summary>
    ''' Adds one translated message to m_listAlarmsNew for each entry in m_activeAlarm's list. The
    ''' argument only receives the alarm language collection. If an error occurs, the messages added
    ''' so far are kept.
    ''' </summary>
    Private Sub PrepareAlarmsForUpload(ByVal ControllerActiveAlarms As PlatinumPro.ActiveAlarm)
        Dim av_lines As Integer
        'Load Controller Alarms
        ControllerActiveAlarms.LangCollection = Language_Alarm
        ' The controller date is initialized when it is empty, before the messages are built.
        If m_objControllerDate.IsEmpty() Then
            m_objControllerDate.Init()
        End If

        Try
            If m_activeAlarm.ListStructActiveAlarm.Count > 0 Then
                For av_lines = 0 To m_activeAlarm.ListStructActiveAlarm.Count - 1
                    m_listAlarmsNew.Add(GetAlaramMessage(m_activeAlarm.ListStructActiveAlarm(av_lines).Code, config_set.global_set.languageIndex))
                Next

            End If
        Catch ex As Exception
            WriteErrorToFile("Ccontrol_PaltinumPro", "PrepareAlarmsForUpload", m_intControllerNumber, 0, "While parsing received alarms data:" & vbCrLf & ex.ToString, 0, False, "", False)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the same message list as PrepareAlarmsForUpload, for the reset status, and logs
    ''' errors under its own method name.
    ''' </summary>
    Private Sub AlarmResetLoad(ByVal ControllerActiveAlarms As PlatinumPro.ActiveAlarm)
        Dim av_lines As Integer
        'Load Controller Alarms
        ControllerActiveAlarms.LangCollection = Language_Alarm
        If m_objControllerDate.IsEmpty() Then
            m_objControllerDate.Init()
        End If
        Try
            If m_activeAlarm.ListStructActiveAlarm.Count > 0 Then
                For av_lines = 0 To m_activeAlarm.ListStructActiveAlarm.Count - 1
                    m_listAlarmsNew.Add(GetAlaramMessage(m_activeAlarm.ListStructActiveAlarm(av_lines).Code, config_set.global_set.languageIndex))
                Next

            End If
        Catch ex As Exception
            WriteErrorToFile("Ccontrol_PaltinumPro", "AlarmResetLoad", m_intControllerNumber, 0, " data:" & vbCrLf & ex.ToString, 0, False, "", False)
        End Try
    End Sub
    ''' <summary>
    ''' The alarm CSV is loaded again on every call. The low byte of the code picks the key
    ''' "Alarm_List_n". The rest of the code, divided by 256, replaces the first "#" in the text, or
    ''' the "#" is simply dropped when that number is 0. For example, code 515 reads key
    ''' "Alarm_List_3" and puts "2" where the "#" was.
    ''' </summary>
    Public Function GetAlaramMessage(ByVal AlarmCode As Integer,
                                   ByVal SelectedLanguage As DalnoMex.Lang) As String
        Dim message As String

        Dim MyAlarmMsgLanguage As MyCol = Utilities.Load_International_Msg(SelectedLanguage, LanguageFolder & "Alarm.csv")

        Dim tmp_byte As Byte

        Dim index As Integer = 0
        Dim res_str As String


        If AlarmCode <> 0 Then
            tmp_byte = AlarmCode And &HFF

            res_str = MyAlarmMsgLanguage("Alarm_List_" & Trim(Str(tmp_byte)))

        Else
            ' A zero code gives "....." with no "#", so it is returned unchanged.
            res_str = "....."
        End If

        index = InStr(res_str, "#")

        If index > 0 Then
            message = Left(res_str, index - 1)
            If Fix(AlarmCode / 256) <> 0 Then
                message &= Fix(AlarmCode / 256)
            End If
            message &= Right(res_str, Len(res_str) - index)
        Else
            message = res_str
        End If

        Return message

    End Function


#End Region


#Region "Cach Table Check"

    ''' <summary>
    ''' Reads the signatures table. CopyData runs even when the read fails. A successful read is
    ''' kept for offline use, and then either becomes the new cache when CachToRead is True or is
    ''' compared with the cache.
    ''' </summary>
    Protected Overridable Sub ReadCachTable(ByVal CachToRead As Boolean)
        Dim Signature As New PlatinumPro.PlatinumTablesSignatures
        Signature.InitializeTable(m_objTablesConfigurator, Nothing)
        Dim boolReadOperationSucceed As Boolean = True
        Dim AllCommandSizeIsSet = GetCommandSize(Signature)
        If AllCommandSizeIsSet Then
            boolReadOperationSucceed = Signature.ReadData(m_intControllerNumber, 0)
            Signature.CopyData(DataDirection.FromArrayToFields)
            If boolReadOperationSucceed = True Then
                KeepTableForOffline(Signature)
                If CachToRead = True Then
                    Signature.GetCurrentSigntures(m_listByteCach)
                Else
                    CompareCacheSignatures(Signature)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sets m_byteCheckCachChange when any listed table's signature differs from the cached one. At
    ''' the first difference, it reloads the whole cache and stops. The list is indexed by table
    ''' number, so m_listByteCach needs more than 289 entries.
    ''' </summary>
    Public Sub CompareCacheSignatures(ByVal CachTable As PlatinumPro.PlatinumTablesSignatures)
        m_byteCheckCachChange = False
        '12  Timer 4.13
        '43  Advanced curtain
        '103 Layer 5210
        '109 Mode select 1.20
        '155 Feed 1.20
        '199 Valve configuration switched
        Dim signaturesToCheck As New List(Of Short)(New Short() {12, 43, 103, 109, 155, 199, 289})

        'check active signature
        For Each sigTocheck In signaturesToCheck
            If Not CachTable.CompareSignature(sigTocheck, m_listByteCach.Item(sigTocheck)) Then
                m_byteCheckCachChange = True
                CachTable.GetCurrentSigntures(m_listByteCach)
                Exit For
            End If
        Next

    End Sub
#End Region


    ''' <summary>
    ''' Reads the controller time with UpdateTimeOnly set, changes it to "23:59", and writes it
    ''' back.
    ''' </summary>
    Protected Overrides Sub UpdateControllerTimeToMidnightForBITest()
        Dim objControllerTime = New PlatinumPro.Time
        objControllerTime.UpdateTimeOnly = True
        InitializeRequestedTableObject(objControllerTime, "Time")
        objControllerTime.ReadData(m_intControllerNumber, 0)
        objControllerTime.CopyData(DataDirection.FromArrayToFields)
        objControllerTime.SetTime = "23:59"
        objControllerTime.CopyData(DataDirection.FromFieldsToArray)
        objControllerTime.TransmitData(m_intControllerNumber, 0)
        DisposeObject(objControllerTime)
    End Sub
    ''' <summary>
    ''' Writes four random mortality numbers, each from 1 to 198, into the bird inventory table. The
    ''' related object list must hold the empty table with its command number before
    ''' InitializeRequestedTableObject runs.
    ''' </summary>
    Protected Overrides Sub UpdateMortalityForBITest()
        Dim objRandomGenerate As New Random()
        Dim objMortality As cTable = New PlatinumPro.BirdInventory
        If _TableRelatedObjectList Is Nothing Then
            _TableRelatedObjectList = New List(Of Object)
        End If
        _TableRelatedObjectList.Clear()
        _TableRelatedObjectList.Add(New cEmptyTable)
        _TableRelatedObjectList.Item(0).TableCmd = 117
        InitializeRequestedTableObject(objMortality, "Mortality")
        objMortality.ReadData(m_intControllerNumber, 0)
        objMortality.CopyData(DataDirection.FromArrayToFields)
        DirectCast(objMortality, PlatinumPro.BirdInventory).UpdateMortality(objRandomGenerate.Next(1, 199), objRandomGenerate.Next(1, 199), objRandomGenerate.Next(1, 199), objRandomGenerate.Next(1, 199))
        objMortality.CopyData(DataDirection.FromFieldsToArray)
        objMortality.TransmitData(m_intControllerNumber, 0)
        DisposeObject(objMortality)
        DisposeObject(objRandomGenerate)
    End Sub


    ''' <summary>
    ''' Holds the preference values that are passed on when tables are initiated. The base class
    ''' receives the communication message assembly.
    ''' </summary>
    Public Class PP_ProTablesPreferencesInitiatorObj
        Inherits TablesPreferencesInitiator
        Public Sub New(ByVal _objCommincationMessageAssembly As Object)
            MyBase.New(_objCommincationMessageAssembly)
        End Sub

        Public ZoneInletOpMode As ZoneInletOperationMode

#Region " Project Specific Fields "
        'DEV Note - Please keep the Property Name consistent and don't change the type at all.
        'Do not change this Naming so we will be consistent with the parameters naming.

        Public DevicesGroupsManager As Global.DevicesGroupsManager.cDevicesGroupsManager
        Public Configurator As ControllerConfiguration.clsControllerConfiguratorManager
        ''' <summary>
        ''' Starts as an empty array rather than Nothing.
        ''' </summary>
        Public FeedInventory As Single() = {}
        Public NofAnalogInputCards As Object

        Public PlatinumVersion301AndUp As Object

        Public ByWeightCurvePoint As CurvePoint


        Public PressureCardFailed As YES_NO

        ' Set by InitTablePreferencesBasicData and InitiateTablePreferences.
        Public FeedByQuantity As Byte
        Public ScaleModeBro As ScaleModeBro
        Public VentMode As Byte
        Public TableContainerAssemblyName As String
        Public FuncCreateReferenceToTableObject As Object
        Public IsWriteOffLineMode As Boolean

#End Region

#Region "FROM_WEB"
        Private m_objRelaysCardInfo As List(Of Object)

        Public ArmControllerType As Boolean
        Public FeedCycleInCycle As Boolean
        Public CurveSelector As Integer
        Public CurveSelectorBre As Integer
        Public MinimumVentilation As YES_NO
        Public NaturalVentilation As YES_NO

        Public TunnelVentilation As YES_NO
        Public LevelControl As LevelControl

        Public GrowingZone As Byte
        Public NumberOfSilos As Byte
        Public SiloSelected As Boolean
        Public FeedScaleFlag As Boolean
        Public FeedArea As Boolean
        Public EnableChill As Boolean
        Public AdvanceFeed As Boolean

        Public PlatinumType As ControllerType
        Public MemoryVersion As Short

        Public HistoryViewItems As List(Of String)
        Public HeatMode As VarHeatMode
        Public WodReduce As Single
        Public FirstTunnelLevel As Byte

        ''' <summary>
        ''' The getter returns the stored list, or Nothing when nothing was set. The setter copies
        ''' the items into a new list and ignores Nothing, so a Nothing assignment keeps the earlier
        ''' list.
        ''' </summary>
        Public Property RelaysCardInfo As List(Of Object)
            Get
                If m_objRelaysCardInfo IsNot Nothing Then
                    Return m_objRelaysCardInfo
                End If
                Return Nothing


            End Get
            Set(value As List(Of Object))
                If Not IsNothing(value) Then
                    m_objRelaysCardInfo = New List(Of Object)
                    m_objRelaysCardInfo.AddRange(value.ToArray)
                End If
            End Set
        End Property
        Private m_enumListRelaySwitchCardType As List(Of SWITCHED_CARD_TYPE)

        ''' <summary>
        ''' Works like RelaysCardInfo: a set copies the items one by one into a new list, and a
        ''' Nothing value is ignored.
        ''' </summary>
        Public Overloads Property ListRelaySwitchCardType As List(Of SWITCHED_CARD_TYPE)
            Get
                If m_enumListRelaySwitchCardType IsNot Nothing Then
                    Return m_enumListRelaySwitchCardType
                Else
                    Return Nothing
                End If
            End Get
            Set(value As List(Of SWITCHED_CARD_TYPE))


                If Not IsNothing(value) Then
                    m_enumListRelaySwitchCardType = New List(Of SWITCHED_CARD_TYPE)
                    For cnt As Integer = 0 To value.Count - 1
                        m_enumListRelaySwitchCardType.Add(value.Item(cnt))
                    Next
                End If

            End Set
        End Property
        ''' <summary>
        ''' Disposes the base class first, then clears each relay card entry and drops both lists.
        ''' </summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            MyBase.Dispose(disposing)
            DisposeObject(FeedInventory)
            If Me.m_objRelaysCardInfo IsNot Nothing Then
                For i As Short = 0 To Me.m_objRelaysCardInfo.Count - 1 Step 1
                    Me.m_objRelaysCardInfo(i) = Nothing
                Next
            End If
            Me.m_objRelaysCardInfo = Nothing
            Me.m_enumListRelaySwitchCardType = Nothing
        End Sub
#End Region
    End Class


End Class
