' Runs the relay test screen and the device-group checks for a PlatinumPro controller.
' LoadRelayTest rebuilds the relay layout manager through InitRelaysTestLayout, prepares the
' shared relays-test table reader, opens a new layout window and starts the relays table timer.
' UpdateRelays then pushes received relay data into that window and sets _RelayTestStatus to
' DataReceived; the window's close handler sets it back to Idle. The language overloads give
' multilingual group and zone names to the devices groups manager, whose connection queries also
' drive the group count and group status functions. UpdateVariables copies table values into
' configuration and program data, depending on which table SetTableObj or TableObj holds.
Option Strict Off
Option Explicit On
Imports DalnoMex
Imports Ralsator
Imports DeviceManager
Imports System.Collections.Generic.List(Of BaseDevice)
Imports System.Linq
Imports ControllerConfiguration
Imports ControllerConfiguration.clsControllerConfiguratorBase
Imports ControllerConfiguration.clsFeedLine
Imports ControllerConfiguration.clsWindows
Imports ControllerConfiguration.clsControl_V2Devices
Imports PlatinumPro
Imports System.Collections.Generic
Imports System.Windows.Forms
Imports DevicesGroupsManager
Imports SpreadsheetLight
Imports Belrirel
Imports DalnoMex.Utilities
Imports DalnoMex.clsNumericTextBox


Partial Public Class cControl_PlatinumPro
    Inherits BasePlatinumController


#Region "Variables Definitions"

#End Region


#Region "Properties"

#End Region


#Region "Sub New Methods"

#End Region


#Region "Public and Private Methods"

    Private Sub InitRelaysTestLayout()
        ' The previous layout manager is disposed before a new one replaces it, so reopening the
        ' relay test leaves only one manager alive.
        Utilities.DisposeObject(m_ObjRelayTestLayoutManager)
        ' The manager is built from the configurator's installed relay cards, their slots,
        ' channels per card and first absolute channel per card, plus the main form's relay and
        ' light image lists. LoadRelayTest later adds its RelaysContainerPanel to the window.
        m_ObjRelayTestLayoutManager = New clsRelayTestLayoutManager(SettingFolder, m_objConfigurator.InstalledRelaysCard, m_objConfigurator.InstalledRelaysCardSlots, m_objConfigurator.TotalChannelsPerRelayCard, m_objConfigurator.FirstAbsChannelsPerRelayCard, g_frmMainForm.ImgListRelay, g_frmMainForm.ImgListLight, m_intControllerNumber, m_objConfigurator, m_intControllerMemoryVersion)
    End Sub



    Protected Overrides Sub SetLanguageForDevices()
        Dim Collection As Dictionary(Of String, Object)

        ' The old list is cleared first, so if the query below throws, the caller is left with an
        ' empty name list rather than stale names.
        m_listObjDevicesMultiLanguageNames.Clear()

        Try
            Collection = CType(m_objLanguageControl, MyCol).TheCollection

            ' Takes every language entry whose key contains "DeviceGroup_" and reads its
            ' KeyLanguagesStr. That member access is late-bound because the values are Object,
            ' which Option Strict Off allows. OfType drops any result that is not a List(Of
            ' String).
            m_listObjDevicesMultiLanguageNames = (From a In Collection).Where(Function(x) x.key.ToString().Contains("DeviceGroup_")).Select(Function(x) x.value.KeyLanguagesStr).OfType(Of List(Of String)).ToList()

            ' The display language follows the global language index, and it must be set before
            ' zone names are handed over.
            m_objDevicesGroupsManager.SelectedLanguageForDisplay = config_set.global_set.languageIndex

            ' Zone names are gathered in the same way, from keys containing "TemperatureZone_".
            Dim ZonesList As List(Of List(Of String)) = (From a In CType(m_objLanguageControl, MyCol).TheCollection).Where(Function(x) x.key.ToString().Contains("TemperatureZone_")).Select(Function(x) x.value.KeyLanguagesStr).OfType(Of List(Of String)).ToList()

            m_objDevicesGroupsManager.SetZoneMultiLanguageNames(ZonesList)


        Catch ex As Exception
            ' Failures are only logged; the devices groups manager keeps whatever language state
            ' it had.
            Utilities.WriteErrorToFile("PlatinumPro", "SetLanguageForDevices", m_intControllerNumber, 0, ex.ToString())
        End Try

    End Sub

    Protected Overrides Sub SetLanguageForDevices(DevicesList As List(Of List(Of String)), ZonesList As List(Of List(Of String)))

        ' Unlike the overload above, which replaces the list object, this one keeps the same list
        ' instance and refills it from DevicesList.
        m_listObjDevicesMultiLanguageNames.Clear()

        m_listObjDevicesMultiLanguageNames.AddRange(DevicesList)
        ' The groups definition is reloaded with the new names only when a definition exists;
        ' otherwise only the language index and zone names change.
        If m_objDevicesGroupsDefinition IsNot Nothing Then
            m_objDevicesGroupsManager.LoadDevicesGroupsDefinition(m_objDevicesGroupsDefinition, m_listObjDevicesMultiLanguageNames)
        End If

        Try
            m_objDevicesGroupsManager.SelectedLanguageForDisplay = config_set.global_set.languageIndex
            m_objDevicesGroupsManager.SetZoneMultiLanguageNames(ZonesList)
        Catch ex As Exception
            Utilities.WriteErrorToFile("PlatinumPro", "SetLanguageForDevices", m_intControllerNumber, 0, ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Update relays to relay test screen
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub UpdateRelays(Optional WithCurrentSense As Boolean = False)

        Try
            ' Redraws this controller's relays from the RelaysData held by the shared relays-test
            ' object.
            m_frmRelaysTestLayout.RefreshDisplay(m_intControllerNumber, g_objRelaysTest.RelaysData)
        Catch ex As Exception
            Utilities.WriteErrorToFile("PlatinumPro", "UpdateRelays", m_intControllerNumber, 0, ex.ToString())
        End Try

        ' Set after the Try, so the status becomes DataReceived even when the redraw fails and is
        ' logged.
        _RelayTestStatus = RelayTestStaus.DataReceived
    End Sub

    ''' <summary>
    ''' Enter relay test screen
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub LoadRelayTest(load_tab As Boolean, show_relay_extension As Boolean)

        ' Rebuilt on every opening so the layout reflects the configurator's current card
        ' installation.
        InitRelaysTestLayout()

        ' g_objRelaysTest is global and created once. Each opening initializes it with this house's
        ' configurator, so it reads through the connection the house has now.
        If g_objRelaysTest Is Nothing Then g_objRelaysTest = New Ralsator.RelaysTest()
        ' Its related tables are Ralsator's relay cards, main screen and relay layouts. Ralsator's main
        ' screen knows its own layouts (6 to 8) only: it reads the main screen command in
        ' layout 8, whose 210 bytes the controller sends in one block.
        _TableRelatedObjectList = New List(Of Object)({New Ralsator.SwitchCards, New Ralsator.MainScreen With {.Table_Version = 8}, New Ralsator.RelayLayout, New Ralsator.Sys_RelayLayout})
        ' The related-table list must be assigned before this call and before InitializeTable,
        ' which both work from it.
        InitiateRelatedTable()
        ' Index 1 is the MainScreen entry created in the list above. Its size is set after
        ' InitiateRelatedTable.
        _TableRelatedObjectList(1).TableSize = 210
        g_objRelaysTest.InitializeTable(m_objTablesConfigurator, _TableRelatedObjectList)

        ' Any earlier relay test window is closed before the field is pointed at a new one, so no
        ' old window is left running.
        CloseRelayTestForm()
        m_frmRelaysTestLayout = New frmRelaysLayout
        ' Closing the window ends the relay test LoadRelayTest starts: its timer, status and status line.
        AddHandler m_frmRelaysTestLayout.FormClosed, Sub()
                                                          ApplicationTimersClassObj.relaysTableTimer.Stop()
                                                          _RelayTestStatus = RelayTestStaus.Idle
                                                          g_frmMainForm.DisplayUserMessage("", m_intControllerNumber, True, False, True)
                                                      End Sub

        ' Places the panel of the layout manager built in InitRelaysTestLayout into the new
        ' window.
        m_frmRelaysTestLayout.AddPanel(m_intControllerNumber, m_ObjRelayTestLayoutManager.RelaysContainerPanel)

        g_frmMainForm.ShowCommunicationInfoForm(DataDirection.TX)
        ' The status is set to GotUpdateCommand before the timer starts, so the first timer tick
        ' already sees it.
        _RelayTestStatus = RelayTestStaus.GotUpdateCommand
        ApplicationTimersClassObj.relaysTableTimer.Start()
    End Sub

    Protected Overrides Function GetTotalInstalledDevicesForGroup(DeviceGroupName As String, Optional _TypeOfIO As TypeOfIO = TypeOfIO.IO_Output) As Integer

        ' Dimmer and Light names carry a device number after a semicolon. For example,
        ' "LightDimmer;3" is checked as device 3 of group "LightDimmer" on outputs, and the result
        ' is 1 if it is connected and 0 if not. Both branches behave alike, so a name that matches
        ' both gives the same answer. These branches always check outputs and ignore _TypeOfIO.
        If DeviceGroupName.Contains("Dimmer") Then
            If m_objDevicesGroupsManager.IsDeviceConnected(DeviceGroupName.Split(";")(0), CShort(DeviceGroupName.Split(";")(1)), TypeOfIO.IO_Output) Then
                Return 1
            Else
                Return 0
            End If
        ElseIf DeviceGroupName.Contains("Light") Then
            If m_objDevicesGroupsManager.IsDeviceConnected(DeviceGroupName.Split(";")(0), CShort(DeviceGroupName.Split(";")(1)), TypeOfIO.IO_Output) Then
                Return 1
            Else
                Return 0
            End If
        Else
            ' Any other name is treated as a whole group: the count of connected devices of the
            ' requested IO type, or 0 when none is connected.
            If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(DeviceGroupName, _TypeOfIO) Then
                Return m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup(DeviceGroupName, _TypeOfIO)
            Else
                Return 0
            End If
        End If

    End Function

    Protected Overrides Function GetMaxDevicesForGroup(DeviceGroupName As String, Optional _TypeOfIO As TypeOfIO = TypeOfIO.Both) As Integer
        ' Defaults to both inputs and outputs, while the installed-count function above defaults
        ' to outputs only.
        Return m_objDevicesGroupsManager.MaxDevicesInGroup(DeviceGroupName, _TypeOfIO)
    End Function

    Protected Overrides Function CheckRelayGroupExisiting(Relay_Group As RelayGruop) As RelayGroupExistingStatus

        Dim MinMemoryVer As Integer = 0
        Dim MaxMemoryVer As Integer = 1

        ' Each case returns DisableGroup as soon as any device in one of its listed groups is
        ' connected, and EnableGroup otherwise. Cases with no group connected, and relay groups
        ' with no case, reach the final EnableGroup.
        Select Case Relay_Group

            Case RelayGruop.Circulation
                Dim mem_ver = m_objTablesConfigurator.MemoryVersion
                ' Memory versions 0 to 24 also check FeedLineDown and DrinkLineDown. Later
                ' versions check only the window and "Up" line groups.
                If mem_ver >= 0 AndAlso mem_ver <= 24 Then
                    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeederWindowClose") Then
                        Return RelayGroupExistingStatus.DisableGroup
                    ElseIf m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeederWindowOpen") Then
                        Return RelayGroupExistingStatus.DisableGroup
                    ElseIf m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeedLineDown") Then
                        Return RelayGroupExistingStatus.DisableGroup
                    ElseIf m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeedLineUp") Then
                        Return RelayGroupExistingStatus.DisableGroup
                    ElseIf m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("DrinkLineDown") Then
                        Return RelayGroupExistingStatus.DisableGroup
                    ElseIf m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("DrinkLineUp") Then
                        Return RelayGroupExistingStatus.DisableGroup
                    End If
                Else
                    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeederWindowClose") Then
                        Return RelayGroupExistingStatus.DisableGroup
                    ElseIf m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeederWindowOpen") Then
                        Return RelayGroupExistingStatus.DisableGroup
                    ElseIf m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeedLineUp") Then
                        Return RelayGroupExistingStatus.DisableGroup
                    ElseIf m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("DrinkLineUp") Then
                        Return RelayGroupExistingStatus.DisableGroup
                    End If
                End If

                Return RelayGroupExistingStatus.EnableGroup


            Case RelayGruop.OpenNipples

                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeedLineDown") Then
                    Return RelayGroupExistingStatus.DisableGroup
                ElseIf m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeedLineUp") Then
                    Return RelayGroupExistingStatus.DisableGroup
                End If

                Return RelayGroupExistingStatus.EnableGroup


            Case RelayGruop.Lights


                If (m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Light")) Then
                    Return RelayGroupExistingStatus.DisableGroup
                ElseIf (m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("LightDimmer")) Then
                    Return RelayGroupExistingStatus.DisableGroup

                End If

                Return RelayGroupExistingStatus.EnableGroup

            Case RelayGruop.Fans
                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("TunnelFan") Then
                    Return RelayGroupExistingStatus.DisableGroup
                ElseIf m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("ExhaustFan") Then
                    Return RelayGroupExistingStatus.DisableGroup
                End If

                Return RelayGroupExistingStatus.EnableGroup

            Case RelayGruop.Inlets
                ' The same fan groups as the Fans case are checked here, but only for devices on
                ' InletsOnly cards.
                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("TunnelFan", TypeOfIO.IO_Output, DalnoMex.CARD_KIND.InletsOnly) Then
                    Return RelayGroupExistingStatus.DisableGroup
                ElseIf m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("ExhaustFan", TypeOfIO.IO_Output, DalnoMex.CARD_KIND.InletsOnly) Then
                    Return RelayGroupExistingStatus.DisableGroup
                End If

                Return RelayGroupExistingStatus.EnableGroup

            Case RelayGruop.HighSpeedFans
                ' This checks the fan groups again, limited to devices on high-speed fan cards.
                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("TunnelFan", TypeOfIO.IO_Output, DalnoMex.CARD_KIND.HighSpeedFansCard) Then
                    Return RelayGroupExistingStatus.DisableGroup
                ElseIf m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("ExhaustFan", TypeOfIO.IO_Output, DalnoMex.CARD_KIND.HighSpeedFansCard) Then
                    Return RelayGroupExistingStatus.DisableGroup
                End If

                Return RelayGroupExistingStatus.EnableGroup

            Case RelayGruop.StirFans
                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("StirFan") Then
                    Return RelayGroupExistingStatus.DisableGroup
                End If

                Return RelayGroupExistingStatus.EnableGroup

            Case RelayGruop.VariableStirFans

                ' This recursive call goes one level deep. If a stir fan is connected, this group
                ' is disabled too; otherwise it is disabled only when a variable stir fan is
                ' connected.
                If CheckRelayGroupExisiting(RelayGruop.StirFans) = RelayGroupExistingStatus.EnableGroup Then
                    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("VariableStirFan") Then
                        Return RelayGroupExistingStatus.DisableGroup
                    End If
                Else
                    Return RelayGroupExistingStatus.DisableGroup
                End If

                Return RelayGroupExistingStatus.EnableGroup

            Case RelayGruop.VariableSpeedFans

                ' Fans are checked first in the same way: a connected tunnel or exhaust fan
                ' disables variable speed fans before VariableSpeedFan itself is looked at.
                If CheckRelayGroupExisiting(RelayGruop.Fans) = RelayGroupExistingStatus.EnableGroup Then

                    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("VariableSpeedFan") Then
                        Return RelayGroupExistingStatus.DisableGroup
                    End If
                Else
                    Return RelayGroupExistingStatus.DisableGroup
                End If

                Return RelayGroupExistingStatus.EnableGroup

            Case RelayGruop.WaterFeedAugerMixAir
                ' The first group with a connected device ends the loop with DisableGroup; the
                ' groups are checked in the order Water, Feed, Auger.
                For Each Group In {"Water", "Feed", "Auger"}
                    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(Group) Then
                        Return RelayGroupExistingStatus.DisableGroup
                    End If
                Next
                Return RelayGroupExistingStatus.EnableGroup

            Case RelayGruop.VariableFans

                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("VariableSpeedFan") Then
                    Return RelayGroupExistingStatus.DisableGroup
                End If

            Case RelayGruop.WOD
                ' Or evaluates both queries, so both card kinds are always checked. A connection
                ' on either one disables the group.
                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WaterOnDemand", TypeOfIO.IO_Output, DalnoMex.CARD_KIND.HighSpeedRelayCard) Or m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WOD", TypeOfIO.IO_Output, DalnoMex.CARD_KIND.InletsOnly) Then
                    Return RelayGroupExistingStatus.DisableGroup
                End If

            Case RelayGruop.NestOpen

                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("NestOpen", TypeOfIO.IO_Output, DalnoMex.CARD_KIND.HighSpeedRelayCard) Then
                    Return RelayGroupExistingStatus.DisableGroup
                End If

            Case RelayGruop.ScaleClear

                ' This is the only case that checks inputs, looking for scales on a scale card.
                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Scale", TypeOfIO.IO_Input, DalnoMex.CARD_KIND.ScaleCard) Then
                    Return RelayGroupExistingStatus.DisableGroup
                End If

        End Select

        Return RelayGroupExistingStatus.EnableGroup

    End Function

    Public Overrides Sub UpdateVariables()

        Try

            ' The shared value list is created lazily and reused across calls, and each branch
            ' below clears or refills it.
            If m_objUpdateVariablesList Is Nothing Then
                m_objUpdateVariablesList = New List(Of Object)
            End If

            ' SetTableObj is checked first. When it holds the feed inventory, TableObj is not
            ' examined at all.
            If SetTableObj IsNot Nothing Then

                If CheckTableObjName(SetTableObj, "Sys_FeedInventory", Nothing) Then
                    m_objUpdateVariablesList.Clear()

                    SetTableObj.UpdateVariables(m_objUpdateVariablesList)

                    ' Copies by position: value i goes to FeedInventory(i), so the table's value
                    ' order has to match the inventory slots.
                    For i = 0 To m_objUpdateVariablesList.Count - 1 Step 1
                        m_objTablesConfigurator.FeedInventory(i) = m_objUpdateVariablesList(i)
                    Next

                    Exit Sub
                End If
            End If

            If CheckTableObjName(TableObj, "SystemParameters", Nothing) Then
                m_objUpdateVariablesList.Clear()

                ' Both settings are stored before VentAndCurtainsLevelBL runs, since that call
                ' comes after them.
                m_objProgramConfigData.ZoneInletOpMode = CType(TableObj, PlatinumPro.SystemParameters).ZoneInletOpMode
                m_objProgramConfigData.SideVentSelection = CType(TableObj, PlatinumPro.SystemParameters).SideVent
                VentAndCurtainsLevelBL()
                Exit Sub
            End If

            If CheckTableObjName(TableObj, "GlobalSetting", Nothing) Then
                m_objUpdateVariablesList.Clear()

                ' Only the scale mode is taken from the global settings table.
                m_objProgramConfigData.ScaleMode = CType(TableObj, PlatinumPro.GlobalSetting).ScaleMode
                Exit Sub
            End If

            If (CheckTableObjName(TableObj, "FanAirCapacity", Nothing)) Then
                TableObj.UpdateVariables(m_objUpdateVariablesList)
                ' Only the first value the table writes is passed on as the tunnel fan
                ' configuration. If the list is empty, the indexer throws and the catch below logs
                ' it.
                m_objConfigurator.UpdateConfiguration(DalnoMex.ConfigurationType.TunnelFan, m_objUpdateVariablesList(0))
                Exit Sub
            End If


            ' This matches a Setup table only together with the "Curtain" name filter. Vent and
            ' curtain levels are recomputed before the main screen table data is rebuilt.
            If CheckTableObjName(TableObj, "Setup", New List(Of String)({"Curtain"})) Then
                TableObj.UpdateVariables(m_objUpdateVariablesList)
                VentAndCurtainsLevelBL()
                InitMainScreenTableData()
                Exit Sub
            End If

        Catch ex As Exception
            ' Any failure in the chain above is logged, and it ends the update without rethrowing.
            WriteErrorToFile("PlatinumPro", "UpdateVariables", m_intControllerNumber, 0, ex.ToString())
        End Try

    End Sub

#End Region


End Class
