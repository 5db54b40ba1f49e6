' Reads a PlatinumPro controller's configuration tables (system cards, output and input device
' groups, output and input device maps) and caches the results in m_objConfigurator by
' configuration type. Signatures kept by the configurator decide whether a table is read from the
' controller again or the cached copy is reused. Every table read follows the same steps: bind the
' table to m_objTablesConfigurator, request its command size, read the data for
' m_intControllerNumber, keep the table for offline use, then copy the data. Success is carried
' from step to step in the shared flag m_boolLoadConfigProcessSucceded, so each caller checks that
' flag after a read rather than a return value. Most public entry points end by handing
' m_objConfigurator to m_objTablesConfigurator.
Imports DalnoMex
Imports SolnoLio
Imports PlatinumPro

Imports BaseClassControlCommBoardFirmware.HardwareTests
Imports DalnoMex.Utilities
Imports DalnoMex.modConsts
Imports DalnoMex.modTestEndResult


Partial Public Class cControl_PlatinumPro
    Inherits BasePlatinumController

#Region "Config Manager"

    Protected Overrides Sub LoadIODevicesDefinition(Optional Signature As String = "")

        ' The previous groups manager is disposed before a new one replaces it, so only one
        ' manager is held at a time.
        DisposeObject(m_objDevicesGroupsManager)

        ' The manager is built for this controller type and the farm name of the current
        ' connection type, and it is backed by the ControllersDevicesGroups.db file in DBFolder.
        m_objDevicesGroupsManager = New DevicesGroupsManager.cDevicesGroupsManager(m_enumControllerType, config_set.global_set.CurrentFarmName(config_set.comm_set.conn_type), _
                                                                                   ControllerInfo, DBFolder, "ControllersDevicesGroups.db", Signature)
        m_objDevicesGroupsManager.SelectedLanguageForDisplay = config_set.global_set.languageIndex

        ' The cached IO map is reused only while its signature is unchanged. When the signature
        ' has changed, LoadIOMap reads the map from the controller instead.
        If Not m_objConfigurator.SignatureHasChanged(SignatureType.IoMap) Then

            ' The relay test layout is rebuilt only when the manager accepts the cached map.
            If m_objDevicesGroupsManager.LoadIOMap(m_objConfigurator.GetConfiguration(ConfigurationType.IO_Map)) Then
                InitRelaysTestLayout()
            End If

        End If

        ' When the program signature has changed, m_objProgramConfigData keeps its previous value.
        ' The table factory below and ReceiveOnce both read from it.
        If Not m_objConfigurator.SignatureHasChanged(SignatureType.Program) Then
            m_objProgramConfigData = m_objConfigurator.GetConfiguration(ConfigurationType.ProgramConfiguration)
        End If

    End Sub

    Public Overrides Function LoadControllerHardwareMap() As Boolean
        Dim objSystemConfig As PlatinumPro.ControllerSystemConfigurationCommand

        Try
            ' The controller's memory version number is cast to TableVersion to choose the table
            ' layout.
            m_objTablesFactory = New PlatinumProTableFactory(m_enumControllerType, CType(ControllerInfo.ControllerMemoryVersion, TableVersion), m_objProgramConfigData)
        Catch ex As Exception
            WriteErrorToFile("Platinum Pro", "LoadControllerHardwareMap", m_intControllerNumber, 0, _
                             "Failed To Create 'PlatinumProTableFactory' object: " & vbNewLine & ex.ToString)
            m_objTablesFactory = Nothing
        End Try

        ' Reached after the catch above clears the factory, so that failure is logged twice. A
        ' missing factory does not fail this method, because the flag is set to True just below.
        If m_objTablesFactory Is Nothing Then
            WriteErrorToFile("Platinum Pro", "LoadControllerHardwareMap", m_intControllerNumber, 0, _
                             "Failed To Create 'PlatinumProTableFactory' object: m_objTablesFactory is nothing")
        End If

        ' The flag is reset here so that a failure left from an earlier load does not carry over.
        ' Only the null check below or ReadSystemConfig can clear it.
        m_boolLoadConfigProcessSucceded = True

        If m_objConfigurator Is Nothing Then
            WriteErrorToFile("Platinum Pro", "LoadControllerHardwareMap", m_intControllerNumber, 0, _
                             "Object: m_objConfigurator is nothing")
            m_boolLoadConfigProcessSucceded = False
            Return m_boolLoadConfigProcessSucceded
        End If

        ' The ControllerSystem signature is saved by LoadDevicesGroupDefinition, not here, so
        ' this check depends on this method running before it. The cards are read again when this
        ' configurator holds none yet.
        If m_objConfigurator.SignatureHasChanged(SignatureType.ControllerSystem) OrElse m_objConfigurator.GetConfiguration(ConfigurationType.HardwareConfiguration) Is Nothing Then

            Try
                objSystemConfig = New PlatinumPro.ControllerSystemConfigurationCommand()
                ReadSystemConfig(objSystemConfig)

                ' ReadSystemConfig reports through the shared flag. The hardware configuration is
                ' replaced only after a successful read; otherwise the configurator keeps what it
                ' held before.
                If m_boolLoadConfigProcessSucceded Then
                    m_objConfigurator.UpdateConfiguration(ConfigurationType.HardwareConfiguration, objSystemConfig.GetConfiguration(ConfigurationData.ConfigurationType.System))
                End If

            Catch ex As Exception
                WriteErrorToFile("Platinum Pro", "LoadControllerHardwareMap", m_intControllerNumber, 0, _
                                 "Failed To get System Config")
            End Try

        End If

        ' This runs on every path except a missing configurator, so the tables configurator always
        ' sees the configurator that was just updated.
        m_objTablesConfigurator.Configurator = m_objConfigurator
        Return m_boolLoadConfigProcessSucceded

    End Function


#End Region

#Region "Receive Groups Command..."

    ''' <summary>
    ''' Reads the controller system table in the same steps as the other table reads in this file,
    ''' and reports the result only by setting m_boolLoadConfigProcessSucceded.
    ''' </summary>
    Private Sub ReadSystemConfig(ByRef SystemConfig As PlatinumPro.ControllerSystemConfigurationCommand)
        Dim boolCmdSizeSucceded As Boolean

        Try
            ' The table is bound to the tables configurator before its command size is requested.
            SystemConfig.InitializeTable(m_objTablesConfigurator)
            boolCmdSizeSucceded = GetCommandSize(SystemConfig)

            If boolCmdSizeSucceded Then
                m_boolLoadConfigProcessSucceded = SystemConfig.ReadData(m_intControllerNumber)

                If m_boolLoadConfigProcessSucceded Then
                    ' The table is kept for offline use before CopyData runs, and only after a
                    ' successful read.
                    KeepTableForOffline(SystemConfig)
                    SystemConfig.CopyData()
                End If
            Else
                m_boolLoadConfigProcessSucceded = False
            End If

        Catch ex As Exception
            WriteErrorToFile("PlatinumPro", "ReadSystemConfig", m_intControllerNumber, 0, _
                ex.ToString)
            m_boolLoadConfigProcessSucceded = False
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the devices group definition from the controller's output and input group tables,
    ''' then passes it, with the multi-language names, to the groups manager.
    ''' </summary>
    Public Overrides Function LoadDevicesGroupDefinition() As Boolean
        Dim objDevicesGroupDef As DalnoMex.DevicesGroup

        m_boolLoadConfigProcessSucceded = True

        ' Returns early only when the system signature is unchanged and the new DB file already
        ' exists. If either condition fails, the groups are read again.
        If Not m_objConfigurator.SignatureHasChanged(SignatureType.ControllerSystem) And m_objDevicesGroupsManager.NewDBFileExist Then
            Return m_boolLoadConfigProcessSucceded
        End If

        ' The system signature is saved before the group reads, whatever their outcome.
        ' LoadControllerHardwareMap checks this same signature, which is why it has to run first.
        m_objConfigurator.SaveSignature(SignatureType.ControllerSystem)

        objDevicesGroupDef = New DalnoMex.DevicesGroup
        ' Output groups are read first, and input groups are read only if that read left the flag
        ' True.
        LoadOutputDevicesGroupDefinition(objDevicesGroupDef)

        If m_boolLoadConfigProcessSucceded Then
            LoadInputDevicesGroupDefinition(objDevicesGroupDef)
        End If

        If m_boolLoadConfigProcessSucceded Then
            ' The definition is stored in the field only when both reads succeeded. On failure the
            ' previously stored definition is kept.
            m_objDevicesGroupsDefinition = objDevicesGroupDef
            ' The groups take their names from the language file and go to the devices groups manager.
            SetLanguageForDevices()
            m_objDevicesGroupsManager.LoadDevicesGroupsDefinition(m_objDevicesGroupsDefinition, m_listObjDevicesMultiLanguageNames)
        End If

        m_objTablesConfigurator.Configurator = m_objConfigurator
        Return m_boolLoadConfigProcessSucceded

    End Function

    ''' <summary>
    ''' Fills the output groups map of the given definition from the controller. The result is also
    ''' left in the shared flag, which LoadDevicesGroupDefinition checks.
    ''' </summary>
    Public Overrides Function LoadOutputDevicesGroupDefinition(ByRef DevicesGroupsDefinition As DevicesGroup) As Boolean
        Dim objGrouDef As PlatinumPro.ControllerOutputDevicesGroupsDefinition

        objGrouDef = New PlatinumPro.ControllerOutputDevicesGroupsDefinition()
        ReadControllerOutputGroupDefinition(objGrouDef)

        If m_boolLoadConfigProcessSucceded Then
            DevicesGroupsDefinition.OutputDevicesGroupMap = objGrouDef.GetConfiguration(ConfigurationData.ConfigurationType.Groups)
        End If

        Return m_boolLoadConfigProcessSucceded

    End Function

    ''' <summary>
    ''' Reads the output groups table in the standard steps. A failed size request, a failed read or
    ''' an exception clears the shared flag.
    ''' </summary>
    Private Sub ReadControllerOutputGroupDefinition(ByRef objGrouDef As PlatinumPro.ControllerOutputDevicesGroupsDefinition)
        Dim boolCmdSizeSucceded As Boolean

        Try
            objGrouDef.InitializeTable(m_objTablesConfigurator)
            boolCmdSizeSucceded = GetCommandSize(objGrouDef)

            If boolCmdSizeSucceded Then
                m_boolLoadConfigProcessSucceded = objGrouDef.ReadData(m_intControllerNumber)

                If m_boolLoadConfigProcessSucceded Then
                    KeepTableForOffline(objGrouDef)
                    objGrouDef.CopyData()
                End If
            Else
                m_boolLoadConfigProcessSucceded = False
            End If

        Catch ex As Exception
            ' The table's command number is logged in place of the zero used by the other readers.
            WriteErrorToFile("PlatinumPro", "ReadControllerobjGrouDef", m_intControllerNumber, objGrouDef.TableCmd, _
                ex.ToString)
            m_boolLoadConfigProcessSucceded = False
        End Try

    End Sub


    ''' <summary>
    ''' Fills the input groups map of the given definition, mirroring
    ''' LoadOutputDevicesGroupDefinition.
    ''' </summary>
    Public Overrides Function LoadInputDevicesGroupDefinition(ByRef DevicesGroupsDefinition As DevicesGroup) As Boolean
        Dim objGrouDef As PlatinumPro.ControllerInputDevicesGroupsDefinition

        objGrouDef = New PlatinumPro.ControllerInputDevicesGroupsDefinition()
        ReadControllerInputGroupDefinition(objGrouDef)

        If m_boolLoadConfigProcessSucceded Then
            DevicesGroupsDefinition.InoutDevicesGroupMap = objGrouDef.GetConfiguration(ConfigurationData.ConfigurationType.Inputs)
        End If

        Return m_boolLoadConfigProcessSucceded

    End Function

    ''' <summary>
    ''' Reads the input groups table in the standard steps, setting the shared flag the same way as
    ''' the output reader.
    ''' </summary>
    Private Sub ReadControllerInputGroupDefinition(ByRef objGrouDef As PlatinumPro.ControllerInputDevicesGroupsDefinition)
        Dim boolCmdSizeSucceded As Boolean

        Try
            objGrouDef.InitializeTable(m_objTablesConfigurator)
            boolCmdSizeSucceded = GetCommandSize(objGrouDef)

            If boolCmdSizeSucceded Then
                m_boolLoadConfigProcessSucceded = objGrouDef.ReadData(m_intControllerNumber)

                If m_boolLoadConfigProcessSucceded Then
                    KeepTableForOffline(objGrouDef)
                    objGrouDef.CopyData()
                End If
            Else
                m_boolLoadConfigProcessSucceded = False
            End If

        Catch ex As Exception
            WriteErrorToFile("PlatinumPro", "ReadControllerobjGrouDef", m_intControllerNumber, objGrouDef.TableCmd, _
                ex.ToString)
            m_boolLoadConfigProcessSucceded = False
        End Try

    End Sub

#End Region

#Region "Receive Once Command..."


    ''' <summary>
    ''' Returns True only when the IO map signature has changed and a complete new map was read,
    ''' cached, loaded into the groups manager and signed. An unchanged signature or any failed read
    ''' returns False.
    ''' </summary>
    Public Overrides Function LoadIOMap() As Boolean
        Dim objIoMap As DalnoMex.IOMap

        If m_objConfigurator.SignatureHasChanged(SignatureType.IoMap) Then

            objIoMap = New DalnoMex.IOMap
            LoadOutputDevicesMap(objIoMap)

            If m_boolLoadConfigProcessSucceded Then

                ' The input map source depends on the memory version. At version 7 the inputs come
                ' from a separate table read here; at version 8 or higher they were already taken
                ' from the output device map.
                If m_intControllerMemoryVersion < 8 Then
                    LoadInputDevicesMap(objIoMap)
                End If

                ' On failure LoadOutputDevicesMap passes this map by reference to
                ' DisposeObject; only a map that is still set, and whose input devices map was
                ' read, is cached, loaded into the groups manager and signed.
                If objIoMap IsNot Nothing AndAlso m_boolLoadConfigProcessSucceded Then
                    ' The map is stored in the configurator first, and the groups manager then
                    ' loads the stored copy returned by GetConfiguration.
                    m_objConfigurator.UpdateConfiguration(ConfigurationType.IO_Map, objIoMap)
                    m_objDevicesGroupsManager.LoadIOMap(m_objConfigurator.GetConfiguration(ConfigurationType.IO_Map))
                    InitRelaysTestLayout()
                    ' The signature is saved last, so a failure at any earlier step leaves it
                    ' changed and the next call reads the map again.
                    m_objConfigurator.SaveSignature(SignatureType.IoMap)
                    Return True
                End If

            End If

        End If

        Return False

    End Function


    ''' <summary>
    ''' Fills the outputs of the given map and, for memory version 8 or higher, its inputs as well,
    ''' from the controller's output device map table.
    ''' </summary>
    Public Overrides Function LoadOutputDevicesMap(ByRef IOMap As DalnoMex.IOMap) As Boolean

        Dim objDeviceMap As PlatinumPro.ControllerOutputDeviceMap

        If m_objConfigurator.SignatureHasChanged(SignatureType.IoMap) Then

            objDeviceMap = New PlatinumPro.ControllerOutputDeviceMap()

            If ReadControllerDeviceMapFromController(objDeviceMap) Then
                ' Reached only when the read succeeded.
                IOMap.OutputDevicesMap = objDeviceMap.GetConfiguration(ConfigurationData.ConfigurationType.Outputs)

                If m_intControllerMemoryVersion >= 8 Then
                    IOMap.InoutDevicesMap = objDeviceMap.GetConfiguration(ConfigurationData.ConfigurationType.Inputs)
                End If

                Return True

            End If

        End If

        ' Reached when the signature is unchanged or the read failed. Because IOMap is passed
        ' ByRef, the caller's own map is handed to DisposeObject.
        DisposeObject(IOMap)
        Return False

    End Function


    ''' <summary>
    ''' Returns the shared flag. It is set True only after a successful ReadData, and False when
    ''' the read or the size request fails or an exception is thrown.
    ''' </summary>
    Private Function ReadControllerDeviceMapFromController(ByRef DeviceMap As PlatinumPro.ControllerOutputDeviceMap) As Boolean
        Dim boolCmdSizeSucceded As Boolean
        Dim boolLoadDeviceSucceded As Boolean

        Try
            DeviceMap.InitializeTable(m_objTablesConfigurator)
            boolCmdSizeSucceded = GetCommandSize(DeviceMap)

            If boolCmdSizeSucceded Then

                ' The read result is kept in a local first, and the shared flag is set from it on
                ' both branches.
                boolLoadDeviceSucceded = DeviceMap.ReadData(m_intControllerNumber)

                If boolLoadDeviceSucceded Then
                    KeepTableForOffline(DeviceMap)
                    DeviceMap.CopyData()
                    m_boolLoadConfigProcessSucceded = True
                Else
                    m_boolLoadConfigProcessSucceded = False
                End If
            Else
                m_boolLoadConfigProcessSucceded = False
                ' Unlike the other readers, a failed size request is logged here as well as an
                ' exception.
                WriteErrorToFile("PlatinumPro", "ReadControllerDeviceMap", m_intControllerNumber, DeviceMap.TableCmd, _
                    "Failed To load Controller IO Mapping")
            End If

        Catch ex As Exception
            m_boolLoadConfigProcessSucceded = False
            WriteErrorToFile("PlatinumPro", "ReadControllerDeviceMap", m_intControllerNumber, DeviceMap.TableCmd, _
                ex.ToString)
        End Try

        Return m_boolLoadConfigProcessSucceded

    End Function

    ''' <summary>
    ''' Fills the inputs of the given map from the separate input devices table. LoadIOMap uses this
    ''' only for memory versions below 8.
    ''' </summary>
    Public Overrides Function LoadInputDevicesMap(ByRef IOMap As DalnoMex.IOMap) As Boolean
        Dim objSensorsMap As PlatinumPro.ControllerInputDevicesMap

        If m_objConfigurator.SignatureHasChanged(SignatureType.IoMap) Then

            objSensorsMap = New PlatinumPro.ControllerInputDevicesMap()
            ' This reader binds the table here, before calling ReadControllerSensorsMap, which
            ' does not bind it itself.
            objSensorsMap.InitializeTable(m_objTablesConfigurator)
            ReadControllerSensorsMap(objSensorsMap)

            If m_boolLoadConfigProcessSucceded Then
                Try
                    IOMap.InoutDevicesMap = objSensorsMap.GetConfiguration(ConfigurationData.ConfigurationType.Inputs)
                Catch ex As Exception
                End Try
            End If

        End If

        ' When the signature is unchanged nothing is read, and the flag is returned exactly as the
        ' previous operation left it.
        Return m_boolLoadConfigProcessSucceded

    End Function

    ''' <summary>
    ''' Requests the size of, reads, keeps and copies the input devices table, which must already be
    ''' bound by the caller, and reports through the shared flag.
    ''' </summary>
    Private Sub ReadControllerSensorsMap(ByRef SensorsMap As PlatinumPro.ControllerInputDevicesMap)
        Dim boolCmdSizeSucceded As Boolean

        Try
            boolCmdSizeSucceded = GetCommandSize(SensorsMap)

            If boolCmdSizeSucceded Then
                m_boolLoadConfigProcessSucceded = SensorsMap.ReadData(m_intControllerNumber)

                If m_boolLoadConfigProcessSucceded Then
                    KeepTableForOffline(SensorsMap)
                    SensorsMap.CopyData()
                End If
            Else
                m_boolLoadConfigProcessSucceded = False
            End If

        Catch ex As Exception
            WriteErrorToFile("PlatinumPro", "ReadControllerDeviceMap", m_intControllerNumber, 0, _
                ex.ToString)
            m_boolLoadConfigProcessSucceded = False
        End Try

    End Sub


    ''' <summary>
    ''' Runs the install data step, then copies units and feature settings from
    ''' m_objProgramConfigData into the tables configurator. Failures show only in the shared flag.
    ''' </summary>
    Public Overrides Sub ReceiveOnce()

        ' The flag is set True first so that only the install data step below decides whether the
        ' settings are copied.
        m_boolLoadConfigProcessSucceded = True

        Try

            LoadControllrtInstallData()

            If m_boolLoadConfigProcessSucceded Then

                VentAndCurtainsLevelBL()
                m_objTablesConfigurator.LengthUnit = m_objProgramConfigData.LengthUnit
                m_objTablesConfigurator.CapacityUnit = m_objProgramConfigData.CapacityUnit
                m_objTablesConfigurator.WeightUnit = m_objProgramConfigData.WeightUnit
                m_objTablesConfigurator.TemperatureUnit = m_objProgramConfigData.TemperatureUnit
                m_objTablesConfigurator.SpeedUnit = m_objProgramConfigData.SpeedUnit
                m_objTablesConfigurator.PressureUnit = m_objProgramConfigData.PressureUnit

                m_objTablesConfigurator.GrowingZone = m_objProgramConfigData.GrowingZone
                m_objTablesConfigurator.FeedCycleInCycle = m_objProgramConfigData.FeedCycleInCycle
                m_objTablesConfigurator.FirstTunnelLevel = m_objProgramConfigData.FirstTunnelLevel
                m_objTablesConfigurator.NaturalVentilation = m_objProgramConfigData.NaturalVentilation
                m_objTablesConfigurator.MinimumVentilation = m_objProgramConfigData.MinimumVentilation
                m_objTablesConfigurator.TunnelVentilation = m_objProgramConfigData.TunnelVentilation
                m_objTablesConfigurator.FeedScaleFlag = m_objProgramConfigData.FeedScaleFlag
                m_objTablesConfigurator.FeedArea = m_objProgramConfigData.FeedArea
                m_objTablesConfigurator.EnableChill = m_objProgramConfigData.EnableChill
                m_objTablesConfigurator.AdvanceFeed = m_objProgramConfigData.AdvanceFeed
                ' The scale setting depends on the memory version. At version 24 or higher
                ' ScaleModeBro is copied; at version 23 ScaleMode is copied instead.
                If m_intControllerMemoryVersion >= 24 Then
                    m_objTablesConfigurator.ScaleModeBro = m_objProgramConfigData.ScaleModeBro
                Else
                    m_objTablesConfigurator.ScaleMode = m_objProgramConfigData.ScaleMode
                End If

            End If

            ' The configurator is assigned even when the install data step failed, but it is
            ' skipped if an exception was thrown above.
            m_objTablesConfigurator.Configurator = m_objConfigurator

        Catch ex As Exception
            WriteErrorToFile("PlatinumPro", "ReceiveOnce", m_intControllerNumber, 0, _
                ex.ToString)
            m_boolLoadConfigProcessSucceded = False
        End Try

    End Sub

#End Region

End Class
