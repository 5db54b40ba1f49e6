' Copies the controller's current relay and device readings from the main screen object into the
' main screen parameters manager, one keyed item per value, and keeps the controller configurator
' in step with the controller's signatures. ShowRelaysParametersValuesInMainScreen reads group
' totals and single device values from m_objMain_Screen and writes each one through
' UpdateItemValueByKey, tagged with m_intControllerNumber. Partway through, it hands the light
' items to SetLightsDisplayStatusesOnMainScreen. Several blocks depend on the controller type or
' on a memory version. On the signature side, UpdateAllSignatures builds the configurator through
' SetControllerSignatures on the first call; once it exists, it asks the configurator to check and
' update the signatures instead.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports ControllerConfiguration

Partial Public Class cControl_PlatinumPro

    Inherits BasePlatinumController

    ''' <summary>
    ''' Each item is stored under this controller's number, so readings from different controllers
    ''' stay apart. An exception part way through stops the remaining updates for this pass, but
    ''' items already written keep their new values.
    ''' </summary>
    Protected Sub ShowRelaysParametersValuesInMainScreen()
        Try
            ' Each group total is the count that TotalGroupActiveDevices returns for the group
            ' name string. Each name string must match the group name that m_objMain_Screen uses.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmTotalGroupHeatDevices, m_objMain_Screen.TotalGroupActiveDevices("Heat"), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmTotalGroupRadiantLowDevices, m_objMain_Screen.TotalGroupActiveDevices("RadiantLow"), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmTotalGroupRadiantHighDevices, m_objMain_Screen.TotalGroupActiveDevices("RadiantHigh"), m_intControllerNumber)

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmTotalGroupTunnelFanDevices, m_objMain_Screen.TotalGroupActiveDevices("TunnelFan"), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmTotalGroupExhaustFanDevices, m_objMain_Screen.TotalGroupActiveDevices("ExhaustFan"), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmTotalGroupStirFanDevices, m_objMain_Screen.TotalGroupActiveDevices("StirFan"), m_intControllerNumber)

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmTotalGroupCoolDevices, m_objMain_Screen.TotalGroupActiveDevices("Cool"), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmTotalGroupCoolPadDevices, m_objMain_Screen.TotalGroupActiveDevices("CoolPad"), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmTotalGroupFoggerDevices, m_objMain_Screen.TotalGroupActiveDevices("Fogger"), m_intControllerNumber)

            ' Tunnel openings 1 to 4 are written on every pass. Openings 5 and 6 are written only
            ' on newer memory layouts, checked just below.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmTunnelOpen_1_parameter, m_objMain_Screen.DeviceValue("TunnelOpen", 1), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmTunnelOpen_2_parameter, m_objMain_Screen.DeviceValue("TunnelOpen", 2), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmTunnelOpen_3_parameter, m_objMain_Screen.DeviceValue("TunnelOpen", 3), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmTunnelOpen_4_parameter, m_objMain_Screen.DeviceValue("TunnelOpen", 4), m_intControllerNumber)

            ' This gate reads the integer m_intControllerMemoryVersion, not the
            ' m_objTablesConfigurator.MemoryVersion used by the curtain and egg room blocks. At
            ' version 23, for example, only four tunnel items are refreshed and keys 5 and 6 keep
            ' whatever they held before.
            If m_intControllerMemoryVersion >= 24 Then
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmTunnelOpen_5_parameter, m_objMain_Screen.DeviceValue("TunnelOpen", 5), m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmTunnelOpen_6_parameter, m_objMain_Screen.DeviceValue("TunnelOpen", 6), m_intControllerNumber)
            End If

            ' For these six controller types, curtains are written only when the tables memory
            ' version is above Version_7. At Version_7 or below, the curtain keys are not touched
            ' at all. Every other controller type always gets all four curtain values.
            Select Case m_enumControllerType
                Case ControllerType.ControllerType_Platinum_Layers, ControllerType.ControllerType_Platinum_Pullets, ControllerType.ControllerType_Platinum_Growers, ControllerType.ControllerType_Platinum_Breed, ControllerType.ControllerType_Platinum_Layers_Floor, ControllerType.ControllerType_Platinum_Turkey
                    If m_objTablesConfigurator.MemoryVersion > Memory_Version.Version_7 Then
                        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmCurtainOpen_1_parameter, m_objMain_Screen.DeviceValue("CurtainOpen", 1), m_intControllerNumber)
                        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmCurtainOpen_2_parameter, m_objMain_Screen.DeviceValue("CurtainOpen", 2), m_intControllerNumber)
                        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmCurtainOpen_3_parameter, m_objMain_Screen.DeviceValue("CurtainOpen", 3), m_intControllerNumber)
                        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmCurtainOpen_4_parameter, m_objMain_Screen.DeviceValue("CurtainOpen", 4), m_intControllerNumber)
                    End If
                Case Else
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmCurtainOpen_1_parameter, m_objMain_Screen.DeviceValue("CurtainOpen", 1), m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmCurtainOpen_2_parameter, m_objMain_Screen.DeviceValue("CurtainOpen", 2), m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmCurtainOpen_3_parameter, m_objMain_Screen.DeviceValue("CurtainOpen", 3), m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmCurtainOpen_4_parameter, m_objMain_Screen.DeviceValue("CurtainOpen", 4), m_intControllerNumber)
            End Select

            ' Inlets 1 and 2 are always written. Inlets 3 and 4 use the same version 24 gate as
            ' tunnel openings 5 and 6.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmInletOpen_1_parameter, m_objMain_Screen.DeviceValue("InletOpen", 1), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmInletOpen_2_parameter, m_objMain_Screen.DeviceValue("InletOpen", 2), m_intControllerNumber)
            If m_intControllerMemoryVersion >= 24 Then
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmInletOpen_3_parameter, m_objMain_Screen.DeviceValue("InletOpen", 3), m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmInletOpen_4_parameter, m_objMain_Screen.DeviceValue("InletOpen", 4), m_intControllerNumber)

            End If

            ' AtticOpen is read without an index, so a single device value fills this one item.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmAtticOpen_parameter, m_objMain_Screen.DeviceValue("AtticOpen"), m_intControllerNumber)

            ' Zone inlets apply only to these four types. Growers and Turkey are left out here,
            ' although they are in the curtain list above. Every other type gets no zone inlet
            ' update.
            Select Case m_enumControllerType
                Case ControllerType.ControllerType_Platinum_Layers, ControllerType.ControllerType_Platinum_Pullets, ControllerType.ControllerType_Platinum_Breed, ControllerType.ControllerType_Platinum_Layers_Floor
                    Dim intZoneInletIndex As Int16 = 1
                    ' The loop walks the enum keys from _1 to _12 while intZoneInletIndex runs
                    ' from 1 to 12 alongside them. On the third pass, for example, key _3 receives
                    ' ZoneInletOpen device 3. The mapping holds only while those twelve enum
                    ' values stay consecutive and in order.
                    For enmMainScreenParameterIndex As MainScreenParametersKeys = MainScreenParametersKeys.enmZoneInletOpen_1_parameter To MainScreenParametersKeys.enmZoneInletOpen_12_parameter
                        m_objMainScreenParametersManager.UpdateItemValueByKey(enmMainScreenParameterIndex, m_objMain_Screen.DeviceValue("ZoneInletOpen", intZoneInletIndex), m_intControllerNumber)
                        intZoneInletIndex += 1
                    Next
            End Select

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmExtraSystemOn_1_parameter, m_objMain_Screen.DeviceValue("ExtraSystem", 1), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmExtraSystemOn_2_parameter, m_objMain_Screen.DeviceValue("ExtraSystem", 2), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmExtraSystemOn_3_parameter, m_objMain_Screen.DeviceValue("ExtraSystem", 3), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmExtraSystemOn_4_parameter, m_objMain_Screen.DeviceValue("ExtraSystem", 4), m_intControllerNumber)
            ' Light items are built with dimmer text merged in, so they go through their own
            ' routine.
            SetLightsDisplayStatusesOnMainScreen()

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmTotalGroupWaterDevices, m_objMain_Screen.TotalGroupActiveDevices("Water"), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmTotalGroupFeedDevices, m_objMain_Screen.TotalGroupActiveDevices("Feed"), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmTotalGroupAugerDevices, m_objMain_Screen.TotalGroupActiveDevices("Auger"), m_intControllerNumber)

            ' Main and bypass water values each come from device index 1 of their group.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmWaterMainPresure_parameter, m_objMain_Screen.DeviceValue("WaterMain", 1), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmWaterBypassPresure_parameter, m_objMain_Screen.DeviceValue("WaterBypass", 1), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmTotalGroupWaterLineDevices, m_objMain_Screen.TotalGroupActiveDevices("WaterLine"), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmTotalGroupWaterOnDemandDevices, m_objMain_Screen.TotalGroupActiveDevices("WaterOnDemand"), m_intControllerNumber)

            'Egg Room Values Request
            If m_objTablesConfigurator.MemoryVersion >= Memory_Version.Version_17_parameter Then
                ' Egg room values are written only when the tables memory version is at least
                ' Version_17_parameter and the type is one of these two. The fan is a group total,
                ' while heat, cool and humidifier are single device values; the humidifier is read
                ' under the key "Humidifier".
                Select Case m_enumControllerType
                    Case ControllerType.ControllerType_Platinum_Pullets2Lay, ControllerType.ControllerType_Platinum_Breed2Lay
                        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmEggRoomHeat, m_objMain_Screen.DeviceValue("EggRoomHeat"), m_intControllerNumber)
                        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmEggRoomFan, m_objMain_Screen.TotalGroupActiveDevices("EggRoomFan"), m_intControllerNumber)
                        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmEggRoomCool, m_objMain_Screen.DeviceValue("EggRoomCool"), m_intControllerNumber)
                        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.enmEggRoomHumidifier, m_objMain_Screen.DeviceValue("Humidifier"), m_intControllerNumber)
                End Select
            End If
            'end of Egg Room Values Request
        Catch ex As Exception
            ' The error is logged under the method name and not rethrown, so the caller never sees
            ' the failure.
            WriteErrorToFile("PlatinumPro", "ShowRelaysParametersValuesInMainScreen",
                          m_intControllerNumber, 0, ex.ToString, 0, False, "", False)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one main screen item per light logic index, starting at
    ''' enmLightsOnOffValue_1_parameter and moving one enum value per light. It therefore relies on
    ''' the light keys being consecutive in the enum.
    ''' </summary>
    Protected Sub SetLightsDisplayStatusesOnMainScreen()
        Try
            Dim intLightsIndex As Int16 = 0
            Dim strResultText As String
            Dim strCurrentDimmerPercents As String
            Dim enmMainScreenParameterIndex As MainScreenParametersKeys = MainScreenParametersKeys.enmLightsOnOffValue_1_parameter

            ' The upper bound is the relay capacity of the Light group. It is read once, when the
            ' loop starts.
            For intDeviceLogicIndex As Int16 = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Relay)
                ' Cleared on each pass so that one light's dimmer text never carries over to the
                ' next light.
                strCurrentDimmerPercents = ""
                If m_objDevicesGroupsManager.IsDeviceConnected("Light", intDeviceLogicIndex, TypeOfIO.Relay) Then
                    ' When a light relay and a dimmer are both connected, the dimmer text gets two
                    ' leading spaces because it will be appended to the on/off text. For example,
                    ' a dimmer value of "75" becomes "  75%", and "Off" becomes "  0%" after the
                    ' replace.
                    If m_objDevicesGroupsManager.IsDeviceConnected("LightDimmer", intDeviceLogicIndex, TypeOfIO.Relay) Then
                        strCurrentDimmerPercents = "  " & m_objMain_Screen.DeviceValue("LightDimmer", intDeviceLogicIndex) & "%"
                        If strCurrentDimmerPercents.Contains("Off") Then strCurrentDimmerPercents = strCurrentDimmerPercents.Replace("Off", "0")
                    End If
                Else
                    ' With no light relay connected, the dimmer text may be shown on its own, so
                    ' no leading spaces are added.
                    If m_objDevicesGroupsManager.IsDeviceConnected("LightDimmer", intDeviceLogicIndex, TypeOfIO.Relay) Then
                        strCurrentDimmerPercents = m_objMain_Screen.DeviceValue("LightDimmer", intDeviceLogicIndex) & "%"
                        If strCurrentDimmerPercents.Contains("Off") Then strCurrentDimmerPercents = strCurrentDimmerPercents.Replace("Off", "0")
                    End If
                End If
                strResultText = m_objMain_Screen.DeviceValue("Light", intDeviceLogicIndex)
                'strCurrentDimmerPercents not empty only if dimmer on.
                If (strResultText.ToUpper = modGlobals.Language("COMMON_off_on0").ToString.ToUpper Or strResultText.ToUpper = modGlobals.Language("COMMON_off_on1").ToString.ToUpper) And strCurrentDimmerPercents <> "" Then
                    ' This branch runs when the light text matches either localized off/on word,
                    ' ignoring case, and dimmer text exists; the two are then joined. For example,
                    ' "On" and "  75%" give "On  75%". Or and And are not short-circuiting, so
                    ' both comparisons and the emptiness test are always evaluated.
                    m_objMainScreenParametersManager.UpdateItemValueByKey(enmMainScreenParameterIndex, strResultText & strCurrentDimmerPercents, m_intControllerNumber)
                Else
                    ' DeviceValue is queried again here. A non-empty dimmer reading shows the
                    ' dimmer text alone, which is empty when no dimmer is connected. Otherwise the
                    ' plain light text is shown.
                    If m_objMain_Screen.DeviceValue("LightDimmer", intDeviceLogicIndex) <> "" Then
                        m_objMainScreenParametersManager.UpdateItemValueByKey(enmMainScreenParameterIndex, strCurrentDimmerPercents, m_intControllerNumber)
                    Else : m_objMainScreenParametersManager.UpdateItemValueByKey(enmMainScreenParameterIndex, strResultText, m_intControllerNumber)
                    End If
                End If
                ' Moves to the next light's key so that each logic index writes its own item.
                enmMainScreenParameterIndex += 1
                intLightsIndex += 1

            Next
        Catch ex As Exception
            ' The log entry carries the label "set_main_screen_lights_display", not this method's
            ' name, so look for that label when searching the error file.
            Utilities.WriteErrorToFile("PlatinumPro", "set_main_screen_lights_display", m_intControllerNumber, 0, ex.ToString, 0, False, "", False)
        End Try
    End Sub

    ''' <summary>
    ''' Reports that the configuration load process can start only for controller major version 5 or
    ''' higher. Version 4, for example, returns False.
    ''' </summary>
    Public Overrides Function StartConfigurationLoadProcess() As Boolean
        If m_intControllerVerMajor >= 5 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Sets the Controller signatures, which is held in the Controller Configuration instance.
    ''' </summary>
    Public Overrides Sub SetControllerSignatures(ByVal SystemSignature As String, ByVal ProgramSignature As String, ByVal IOMapSignature As String)
        ' The existing configurator is disposed before its replacement is built. The new one takes
        ' the settings folder, the current farm name for the active connection type,
        ' ControllerInfo and the three signatures.
        DisposeObject(m_objConfigurator)
        m_objConfigurator = New clsControllerConfiguratorManager(modConsts.SettingFolder, modGlobals.config_set.global_set.CurrentFarmName(modGlobals.config_set.comm_set.conn_type), ControllerInfo, SystemSignature, ProgramSignature, IOMapSignature)
        ' IO device definitions are loaded from the system signature after the configurator has
        ' been rebuilt.
        LoadIODevicesDefinition(SystemSignature)
    End Sub

    ''' <summary>
    ''' UpdateAllSignatures Method - Updates the signatures to the most recent version
    ''' </summary>
    Public Overrides Sub UpdateAllSignatures(ByVal SystemSignature As String, ByVal ProgramSignature As String, ByVal IOMapSignature As String)
        ' Reset on every call, so the logged change text can only come from this check.
        m_strSignatureChangeInfo = ""
        ' On the first call, there is no configurator yet, so it is created from these signatures.
        ' That path does no change check and writes no log.
        If m_objConfigurator Is Nothing Then
            SetControllerSignatures(SystemSignature, ProgramSignature, IOMapSignature)
        Else
            ' The signatures are passed as a list in the order System, Program, IOMap, together
            ' with the change info string and True.
            m_objConfigurator.CheckAndUpdateAllSignatures(New List(Of String)(New String() {SystemSignature, ProgramSignature, IOMapSignature}), m_strSignatureChangeInfo, True)
            If m_objConfigurator.SignatureHasChanged Then
                ' A log line is written only when the configurator reports that a signature
                ' actually changed.
                Utilities.WriteLoggerFile("", "", m_intControllerNumber, 0, "Signature " & m_strSignatureChangeInfo & "Has Change", 0, True, False, "", False, True)
            End If
        End If
    End Sub

End Class
