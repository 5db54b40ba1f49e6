Imports CyroTix.BasePlatinumController
Imports DalnoMex
Imports SolnoLio
Imports SolnoLio.cTable
Imports System.Data.SqlClient
Imports ZalviNo
Imports CyroTix.cPigsController
Imports CyroTix.cCyroTixBroadcast
Imports DevicesGroupsManager.cDevicesGroupsManager
Imports System.Runtime.Serialization.Formatters.Binary
Imports CyroTix.BasePlatinumController.cDefaultAlarmHandler


Imports Communication.CRC16
Imports DalnoMex.Utilities

Imports CyroTix.Library
Imports SpreadsheetLight
Imports SolnoLio.TablesPreferencesInitiator
Imports DalnoMex.ActionsProjectedToCallingClass
Imports Smart_Tables

Imports CyroTix.cControl_PlatinumPro.cTunnelControl
Imports CyroTix.cCyroTixBroadcast.cByWeightVentilationBroadcast

Imports CyroTix.BasePigsController.cAlarmMessage
Imports CyroTix.BasePigsController.cAlarmMessage.eAlertType
Imports CyroTix.cCyroTixBroadcast.cDateTimeBroadcast
Imports CyroTix.BasePigsController
Imports SolnoLio.cTable.tcMbTable
Imports PlatinumPigs
Imports PlatinumPigs.PlatinumPigsController
Imports System.IO.Stream
Imports System.Security.Permissions

Imports PlatinumPigs.BasePigsController.cAlarmMessage

Partial Public Class cControl_PlatinumPro
    Inherits BasePlatinumController


    ''' <summary>
    ''' The result is kept in m_boolLoadConfigProcessSucceded as well as returned. An exception sets
    ''' both to False.
    ''' </summary>
    Private Function ReadProgramConfigFromController(ByRef ProgramConfigTable As PlatinumPro.ProgramConfig) As Boolean

        Try
            '################################
            '#  Read Program configuration  #
            '################################
            ProgramConfigTable.InitializeTable(m_objTablesConfigurator)
            GetCommandSize(ProgramConfigTable)
            m_boolLoadConfigProcessSucceded = ProgramConfigTable.ReadData(m_intControllerNumber)
            ' Data is copied to memory only after a successful read. A failed read leaves the
            ' previous values in memory.
            If m_boolLoadConfigProcessSucceded Then
                KeepTableForOffline(ProgramConfigTable)
                'Copy Program config data
                ProgramConfigTable.CopyData(DataDirection.FromTableToMemory)
            End If
            Return m_boolLoadConfigProcessSucceded
        Catch ex As Exception
            Utilities.WriteErrorToFile("PlatinumPro", "ReadProgramConfigFromController", m_intControllerNumber, , ex.ToString)
            m_boolLoadConfigProcessSucceded = False
            Return m_boolLoadConfigProcessSucceded
        End Try
    End Function

    ''' <summary>
    ''' Load all that need to be loaded once connected only
    ''' </summary>
    Public Overrides Sub ReadControllerExtraConfigurationData()
        ' Fan capacity and side vent selection are written into m_objProgramConfigData, which must
        ' exist before this runs.
        ReadFanCapacity()
        GetSideVentSelection()

        LoadHistoryViewItemsListFromFile()
        ReadControllerDate()
    End Sub
    ''' <summary>
    ''' Read controller date from the controller
    ''' </summary>
    Private Sub ReadControllerDate()
        Dim objTable As PlatinumPro.WeekOfFlock = New PlatinumPro.WeekOfFlock
        objTable.InitializeTable(m_objTablesConfigurator)
        GetCommandSize(objTable)
        If objTable.ReadData(m_intControllerNumber) Then
            KeepTableForOffline(objTable)
            objTable.CopyData(DataDirection.FromTableToMemory)
            m_objControllerDate.Year = objTable.yy
            m_objControllerDate.Month = objTable.MM
            m_objControllerDate.Day = objTable.dd

            ' An empty date from the controller is reinitialised rather than kept. If the read
            ' fails, the previous date stays.
            If m_objControllerDate.IsEmpty Then
                m_objControllerDate.Init()
            End If
        End If
    End Sub

    ''' <summary>
    ''' if Controller support Fan Percent for Minimum ventilation or Tunnel Ventilation, load pre-defined fan percent for each fan in controller
    ''' </summary>
    Protected Overridable Sub ReadFanCapacity()

        Dim objTableFanPercent As Ralsator.FanAirCapacity = New Ralsator.FanAirCapacity
        Dim boolRes As Boolean = True

        objTableFanPercent.InitializeTable(m_objTablesConfigurator)
        ' The fan table is read only when GetCommandSize accepts it. Otherwise FansCapacity keeps
        ' its previous value.
        If GetCommandSize(objTableFanPercent) Then
            boolRes = objTableFanPercent.ReadData(m_intControllerNumber)
            If boolRes Then
                KeepTableForOffline(objTableFanPercent)
                objTableFanPercent.CopyData(DataDirection.FromTableToMemory)
                m_objProgramConfigData.FansCapacity = objTableFanPercent.CapacityData
            End If
        End If
    End Sub


    Protected Sub GetSideVentSelection()
        WriteLoggerFile("PlatinumPro", "receive_Once", 0, , " Get minimum vent use mode (command 65) ")
        Dim objTable As PlatinumPro.Sys_StaticPressure = New PlatinumPro.Sys_StaticPressure

        objTable.InitializeTable(m_objTablesConfigurator)
        GetCommandSize(objTable)
        ' On a failed read SideVentSelection keeps its previous value.
        If objTable.ReadData(m_intControllerNumber) Then
            KeepTableForOffline(objTable)
            objTable.CopyData(DataDirection.FromTableToMemory)
            m_objProgramConfigData.SideVentSelection = objTable.SideVent
        End If

    End Sub

    ''' <summary>
    ''' Read Controller Signature
    ''' Compare to the cached signature and Get the Cached Configuration if allready exist 
    ''' </summary>
    ''' <param name="UpdateSignature">Update the Logic Signature</param>
    ''' <returns>Boolean True = Config Has Changed</returns>
    Public Overrides Function GetControllerSignature(Optional UpdateSignature As Boolean = False, Optional FirstLoad As Boolean = False) As Boolean
        Dim objControllerSignature As cSignature = New cSignature
        Try
            ' The shared configurator keeps the signature table size after this call until
            ' something else sets TableSize.
            m_objTablesConfigurator.TableSize = objControllerSignature.TableSize

            objControllerSignature.InitializeTable(m_objTablesConfigurator)
            WriteLoggerFile("cController", "GetControllerSignature", m_intControllerNumber, , "Get Controller " & m_intControllerNumber & " Signature Data.", , config_set.DebugSet.LogScanProcess)
            ' On first load the cache table is read before the controller signature.
            If FirstLoad Then
                g_frmMainForm.DisplayUserMessage(Language("COMMON_MSG_ReceiveControllerData") & " Loading House: " & m_intControllerNumber, 0, True, True, True)
                ReadCachTable(True)
            End If
            If objControllerSignature.ReadData(m_intControllerNumber) Then
                KeepTableForOffline(objControllerSignature)
                objControllerSignature.CopyData(DataDirection.FromTableToMemory)
                ' The curve check runs before the cooling and configuration check, so it can only
                ' raise the reload flag. The later check sets True and never clears it. If neither
                ' signature changed, the flag is left as it was.
                If UpdateSignature Then
                    UpdateAllSignatures(objControllerSignature.GetSignature(SignatureType.Cooling), objControllerSignature.GetSignature(SignatureType.Curve), objControllerSignature.GetSignature(SignatureType.Configuration))
                    ' A curve signature change alone forces no reload. The cache table is re-read,
                    ' and m_byteCheckCachChange then decides the flag.
                    If m_objConfigurator.SignatureHasChanged(SignatureType.Curve) Then
                        ReadCachTable(False)
                        If Not m_byteCheckCachChange Then
                            mySite.m_boolReloadConfig = False
                        Else
                            mySite.m_boolReloadConfig = True
                        End If
                    End If
                    If m_objConfigurator.SignatureHasChanged(SignatureType.Cooling) Or m_objConfigurator.SignatureHasChanged(SignatureType.Configuration) Then
                        mySite.m_boolReloadConfig = True
                    End If
                Else
                    ' Without UpdateSignature the three signatures are only stored. Nothing is
                    ' compared and the reload flag is not touched.
                    SetControllerSignatures(objControllerSignature.GetSignature(SignatureType.Cooling), objControllerSignature.GetSignature(SignatureType.Curve), objControllerSignature.GetSignature(SignatureType.Configuration))
                End If

                ' Returns True whenever the signature table was read, whether or not a signature
                ' changed. Returns False on a failed read or an exception.
                Return True
            Else
                WriteErrorToFile("cController", "GetControllerSignature", m_intControllerNumber, , "Failed To Read Signature from controller", , False)
            End If
        Catch ex As Exception
            WriteErrorToFile("cController", "GetControllerSignature", m_intControllerNumber, , ex.ToString())
        End Try
        Return False
    End Function

    Public Overrides Sub InitTablePreferencesBasicData()
        m_objTablesConfigurator.IsBigEndian = _IsBigEndian
        m_objTablesConfigurator.IsWriteOffLineMode = _IsWriteOffLineMode
        m_objTablesConfigurator.DeviceID = m_intControllerNumber
        m_objTablesConfigurator.platinumtype = m_enumControllerType
        m_objTablesConfigurator.MemoryVersion = m_intControllerMemoryVersion

        m_objTablesConfigurator.TableContainerAssemblyName = TablesAssemblyName()

        m_objTablesConfigurator.FuncCreateReferenceToTableObject = m_objFuncCreateReferenceToTableObject

        ' The cast throws if the configurator is not a TablesPreferencesInitiator. Table size and
        ' version lookups then go through GetCommandSize.
        CType(m_objTablesConfigurator, TablesPreferencesInitiator).GetTableSizeAndVersion = AddressOf GetCommandSize
    End Sub

    ''' <summary>
    ''' Set Variable before Reading Cach
    ''' </summary>
    Public Overrides Sub InitiateTablePreferences()
        Try
            ' With no program config data nothing is assigned, not even the history save function.
            If m_objProgramConfigData Is Nothing Then
                WriteErrorToFile("PlatinumPro", "InitiateTablePreferences", m_intControllerNumber, , "m_objProgramConfigData is nothing!")
                Exit Sub
            End If
            CType(m_objTablesConfigurator, TablesPreferencesInitiator).SaveHistoryTableDatabaseFunction = AddressOf SaveHistoryDB

            ' Units are set before install settings. Where both assign a field (FirstTunnelLevel,
            ' ScaleMode, HeatMode, FeedScaleFlag, EnableChill, AdvanceFeed, FeedByQuantity,
            ' FeedCycleInCycle), the install value is the one that stays.
            SetTableUnitsSetting()

            SetTableInstallSetting()

        Catch ex As Exception
            WriteErrorToFile("PlatinumPro", "InitiateTablePreferences", m_intControllerNumber, , ex.ToString)
        End Try


    End Sub
    Private Sub SetTableUnitsSetting()
        Try
            m_objTablesConfigurator.CapacityUnit = m_objProgramConfigData.CapacityUnit
            m_objTablesConfigurator.LengthUnit = m_objProgramConfigData.LengthUnit
            m_objTablesConfigurator.PressureUnit = m_objProgramConfigData.PressureUnit
            m_objTablesConfigurator.TemperatureUnit = m_objProgramConfigData.TemperatureUnit
            m_objTablesConfigurator.WeightUnit = m_objProgramConfigData.WeightUnit
            m_objTablesConfigurator.ZeroPressure = m_objProgramConfigData.ZeroPressure

            ' From memory version 24 the units step sets ScaleModeBro instead of ScaleMode. For
            ' Bro types at 24 and up, this is the only place ScaleModeBro is set.
            If ControllerInfo.ControllerMemoryVersion >= 24 Then
                m_objTablesConfigurator.ScaleModeBro = m_objProgramConfigData.ScaleModeBro
            Else
                m_objTablesConfigurator.ScaleMode = m_objProgramConfigData.ScaleMode
            End If
            'initialize FirstTunnelStep
            m_objTablesConfigurator.FirstTunnelLevel = m_objProgramConfigData.FirstTunnelLevel

            m_objTablesConfigurator.FeedScaleFlag = m_objProgramConfigData.FeedScaleFlag
            m_objTablesConfigurator.EnableChill = m_objProgramConfigData.EnableChill
            m_objTablesConfigurator.AdvanceFeed = m_objProgramConfigData.AdvanceFeed
            m_objTablesConfigurator.FeedCycleInCycle = m_objProgramConfigData.FeedCycleInCycle
        Catch ex As Exception
            ' Any exception skips the rest of the unit fields in this block. The fields after the
            ' block are still assigned.
            WriteErrorToFile("PlatinumPro", "SetTableUnitsSetting", m_intControllerNumber, , "m_objProgramConfigData is nothing!" & vbNewLine & ex.ToString)
        End Try

        '########################
        ' Replacing Function IniDatabase(ByVal controllerid AS integer)
        '########################

        m_objTablesConfigurator.CurrentUserPassword = PasswordLevel

        m_objTablesConfigurator.GrowthDay = CShort(m_intGrowthDay)

        m_objTablesConfigurator.LangCollection = m_objLanguageControl

        m_objTablesConfigurator.RelaysLayout = _RelaysLayout
        m_objTablesConfigurator.RelayStatus = _RelaysStatus
        m_objTablesConfigurator.TargetPressure = m_floatTargetPressure
        ' This is outside the try, so a null m_objProgramConfigData would throw to the caller.
        ' Only the check in InitiateTablePreferences prevents that.
        m_objTablesConfigurator.SpeedUnit = m_objProgramConfigData.SpeedUnit

        m_objTablesConfigurator.HeatMode = m_objProgramConfigData.HeatMode

        'Supported by Feeding table to change layout for platinum pro and provide text for Hopper configuration tables
        m_objTablesConfigurator.FeedByQuantity = m_objProgramConfigData.FeedByQuantity

        'Supported by CSVAlarmTable and makeTable functions to show FCN numbers in table
        Try
            ' Kept in its own try so that a failure here does not stop the routine.
            m_objTablesConfigurator.EventManager = EventManagerObj
        Catch ex As Exception
            WriteErrorToFile("PlatinumPro", "SetTableUnitsSetting", m_intControllerNumber, , ex.ToString)
        End Try

    End Sub
    Private Sub SetTableInstallSetting()
        ' The alarm texts (Alarm.csv) go to the tables that name alarms, the alarm history among them;
        ' TableCaption is reset to Nothing on every call.
        m_objTablesConfigurator.AlarmLangCollection = Language_Alarm
        'Supported To differentiate Between Platinum No Speed to Platinum Speed
        m_objTablesConfigurator.PlatinumVersion301AndUp = True

        m_objTablesConfigurator.SetForm = g_frmMainForm
        m_objTablesConfigurator.TableCaption = Nothing

        'Supported by tables to recognize house configuration and display related setting only
        m_objTablesConfigurator.MinimumVentilation = m_objProgramConfigData.MinimumVentilation
        m_objTablesConfigurator.NaturalVentilation = m_objProgramConfigData.NaturalVentilation
        m_objTablesConfigurator.TunnelVentilation = m_objProgramConfigData.TunnelVentilation
        m_objTablesConfigurator.GrowingZone = m_objProgramConfigData.GrowingZone

        'Supported by tables to recognize house configuration and display alarm related setting only
        m_objTablesConfigurator.LevelControl = m_objProgramConfigData.LevelControl


        ' Takes the largest number of virtual Silo devices in a group. If the devices groups
        ' manager is Nothing this throws, and every install field after it stays unset.
        m_objTablesConfigurator.NumberOfSilos = m_objDevicesGroupsManager.MaxDevicesInGroup("Silo", TypeOfIO.Virtual)


        m_objTablesConfigurator.FeedCycleInCycle = m_objProgramConfigData.FeedCycleInCycle
        m_objTablesConfigurator.ZoneInletOpMode = m_objProgramConfigData.ZoneInletOpMode
        m_objTablesConfigurator.DevicesGroupsManager = m_objDevicesGroupsManager
        m_objTablesConfigurator.VentMode = m_objProgramConfigData.VentMode


        'Supported by tables to compare between Controller First Step and Program Configuration Tunnel First Step
        m_objTablesConfigurator.FirstTunnelLevel = m_objProgramConfigData.FirstTunnelLevel

        ' ScaleMode is assigned for every version. The version branch below adds ScaleModeBro or
        ' CurveSelectorBre on top of it.
        m_objTablesConfigurator.ScaleMode = m_objProgramConfigData.ScaleMode

        If ControllerInfo.ControllerMemoryVersion >= 24 Then
            Select Case m_enumControllerType
                'Bro
                Case ControllerType.PlatinumMultiDeviceBroHouse1Reserved1,
                 ControllerType.PlatinumMultiDevice2BroHouse2,
                 ControllerType.UniLogicMultiDevice2Bro,
                 ControllerType.UniLogicMultiDevice2BroWithAC2000,
                 ControllerType.UniLogicMultiDeviceBro,
                 ControllerType.UniLogicMultiDeviceBroBreeder, ControllerType.UniLogicMultiDeviceBroBreeder2,
                 ControllerType.UniLogicMultiDeviceCoolBro

                    ' Bro types at version 24 and up get CurveSelectorBre, and CurveSelector is
                    ' not assigned for them.
                    m_objTablesConfigurator.CurveSelectorBre = m_objProgramConfigData.CurveSelectorBre
                Case Else
                    m_objTablesConfigurator.ScaleModeBro = m_objProgramConfigData.ScaleModeBro

                    'Supported by Home window to display and to read configuration
                    m_objTablesConfigurator.CurveSelector = m_objProgramConfigData.CurveSelector
            End Select

        Else
            m_objTablesConfigurator.ScaleMode = m_objProgramConfigData.ScaleMode


            'Supported by Home window to display and to read configuration
            m_objTablesConfigurator.CurveSelector = m_objProgramConfigData.CurveSelector

        End If
        ' Versions below 5 have no case of their own, so they fall into Case Else with 22 and up.
        ' For example, version 3 gets the full set, AdvanceFeed and FeedByQuantity included.
        Select Case ControllerInfo.ControllerMemoryVersion
            Case 5 To 10
                m_objTablesConfigurator.ByWeightCurvePoint = m_objProgramConfigData.CurvePoint
            Case 11 To 17
                m_objTablesConfigurator.ByWeightCurvePoint = m_objProgramConfigData.CurvePoint
                'Supported by Feeding table to change table behavior relation to platinum HM mode (MV, VT, Tunnel)
                m_objTablesConfigurator.HeatMode = m_objProgramConfigData.HeatMode

                'Support low WOD value in feed
                m_objTablesConfigurator.WodReduce = m_objProgramConfigData.WodReduce
            Case 18 To 19

                'Supported by CurveCompare to switch between break point control and curve control
                m_objTablesConfigurator.ByWeightCurvePoint = m_objProgramConfigData.CurvePoint

                'Supported by Feeding table to change table behavior relation to platinum HM mode (MV, VT, Tunnel)
                m_objTablesConfigurator.HeatMode = m_objProgramConfigData.HeatMode

                'Support low WOD value in feed
                m_objTablesConfigurator.WodReduce = m_objProgramConfigData.WodReduce

                'Supported by RelayToOutUntilSensorHasVal table to remove "or equal to, greater than or equal to, equal to or less than, or less" from the table and add text max
                m_objTablesConfigurator.FeedScaleFlag = m_objProgramConfigData.FeedScaleFlag

            ' Cases add fields as the version rises. 20 to 21 adds FeedArea and EnableChill, and
            ' Case Else also adds AdvanceFeed and FeedByQuantity. A field left out of a case keeps
            ' the value SetTableUnitsSetting gave it.
            Case 20 To 21
                'Supported by CurveCompare to switch between break point control and curve control
                m_objTablesConfigurator.ByWeightCurvePoint = m_objProgramConfigData.CurvePoint

                'Supported by Feeding table to change table behavior relation to platinum HM mode (MV, VT, Tunnel)
                m_objTablesConfigurator.HeatMode = m_objProgramConfigData.HeatMode

                'Support low WOD value in feed
                m_objTablesConfigurator.WodReduce = m_objProgramConfigData.WodReduce

                'Supported by RelayToOutUntilSensorHasVal table to remove "or equal to, greater than or equal to, equal to or less than, or less" from the table and add text max
                m_objTablesConfigurator.FeedScaleFlag = m_objProgramConfigData.FeedScaleFlag

                'Enable Chill
                m_objTablesConfigurator.FeedArea = m_objProgramConfigData.FeedArea
                m_objTablesConfigurator.EnableChill = m_objProgramConfigData.EnableChill
            Case Else
                'SoftCurve to support by curve point table
                m_objTablesConfigurator.ByWeightCurvePoint = m_objProgramConfigData.CurvePoint

                'HM in MV to support by fanmin speed table
                m_objTablesConfigurator.HeatMode = m_objProgramConfigData.HeatMode

                'WOD Reduce to hide text max from table, support by feeding table
                m_objTablesConfigurator.WodReduce = m_objProgramConfigData.WodReduce

                'Supported by RelayToOutUntilSensorHasVal table to remove "or equal to, greater than or equal to, equal to or less than, or less" from the table and add text max
                m_objTablesConfigurator.FeedScaleFlag = m_objProgramConfigData.FeedScaleFlag

                'Supported by Feeding table to show Fixed or Stir Feed
                m_objTablesConfigurator.FeedArea = m_objProgramConfigData.FeedArea

                'Enable Chill
                m_objTablesConfigurator.EnableChill = m_objProgramConfigData.EnableChill

                'VarSpeed
                m_objTablesConfigurator.AdvanceFeed = m_objProgramConfigData.AdvanceFeed

                'FeedByQuantity
                m_objTablesConfigurator.FeedByQuantity = m_objProgramConfigData.FeedByQuantity
        End Select

        '#############################
        m_objTablesConfigurator.Configurator = m_objConfigurator

    End Sub

End Class
