' Checks whether a requested table may open, one handler per menu (device, manage, scale, test,
' service). Each handler branches on the table name and tests relay groups, installed cards,
' controller type, memory version or program settings. A failed check shows a localized message
' and sets modGlobals.TableObj to Nothing; a passing check may swap TableObj for another table or
' add companion tables to _TableRelatedObjectList. Every branch sets the ByRef key to an empty
' string, so the caller always gets "" back. Unknown names reach Case Else, which only clears the
' key.
Imports System.Windows.Forms
Imports DalnoMex
Imports PlatinumPro
Imports System.Data.Common
Imports System.Data.DataTable
Imports System.Data.DataRow
Imports System.XML
Imports System.Xml.XPath
Imports System.Xml.Serialization
Imports RotemScaleTablesClass
Imports SolnoLio
Imports RotemGlobals
Imports ControllerConfiguration
Imports Communication


Partial Public Class cControl_PlatinumPro
    Inherits BasePlatinumController

    ''' <summary>
    ''' Gates device tables. When a check passes, the table already in modGlobals.TableObj is left
    ''' in place unless a case replaces it, and some cases queue companion tables on
    ''' _TableRelatedObjectList.
    ''' </summary>
    Protected Sub DeviceMenu(ByRef RequestedTableKey As String)
        Select Case RequestedTableKey
            Case "Levels Of Ventilation"
                RequestedTableKey = ""
                ' A Fan group alone passes both tests and opens the table with no related tables.
                ' Only an existing JalberaDrive group adds the drive and speed fan level tables.
                If CheckRelayGroupExisiting(RelayGruop.Fan) = RelayGroupExistingStatus.NotExist AndAlso CheckRelayGroupExisiting(RelayGruop.JalberaDrive) = RelayGroupExistingStatus.NotExist Then
                    modGlobals.TableObj = Nothing
                    MessageBox.Show(CStr(m_objLanguageControl("PP_Massage_Levels1") & vbCr & m_objLanguageControl("PP_Massage_Levels2") & vbCr & m_objLanguageControl("PP_Massage_Levels3")), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                ElseIf CheckRelayGroupExisiting(RelayGruop.JalberaDrive) = RelayGroupExistingStatus.Exist Then
                    _TableRelatedObjectList.Add(New PlatinumPro.JalberaDrive())
                    _TableRelatedObjectList.Add(New PlatinumPro.SpeedFanLevels())
                End If

            Case "Light"
                ' The key is cleared before the relay test, so the early Exit Sub below still
                ' hands back an empty key.
                RequestedTableKey = ""
                If CheckRelayGroupExisiting(RelayGruop.Light) = RelayGroupExistingStatus.NotExist Then
                    modGlobals.TableObj = Nothing
                    MessageBox.Show(CStr(m_objLanguageControl("PP_Massage_Light")), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    Exit Sub
                End If
                ' When feed cycle in cycle is on, the user picks the light table. The default
                ' button is No, so pressing Enter opens the no-feed-days variant, while Yes keeps
                ' the table already selected.
                If m_objProgramConfigData.FeedCycleInCycle Then
                    If MessageBox.Show(CStr(m_objLanguageControl("PP_Massage_FeedDay")), My.Application.Info.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                        ' The factory builds the replacement from the current menu name, and it
                        ' overwrites the previously selected table.
                        modGlobals.TableObj = m_objTablesFactory.CreateTable(m_strSelectedMenu, "LightForNoFeedDays")
                    End If
                End If

            Case "Variable Speed Fans Setting"
                RequestedTableKey = ""
                ' Only tunnel mode is checked, so in any other vent mode the table opens without a
                ' relay test. With an analog output card, a JalberaDrive group is enough on its
                ' own.
                If VentMode = VentMode.Tunnel Then
                    If m_objConfigurator.CardExist(CARD_KIND.Analog_Output) Then
                        If CheckRelayGroupExisiting(RelayGruop.JalberaDrive) = RelayGroupExistingStatus.NotExist AndAlso CheckRelayGroupExisiting(RelayGruop.VariableSpeedFan) = RelayGroupExistingStatus.NotExist Then
                            modGlobals.TableObj = Nothing
                            MessageBox.Show(CStr(m_objLanguageControl("COMMON_Massage_Speed_Fan")), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                        End If
                    Else
                        ' Without an analog output card only the VariableSpeedFan group counts, so
                        ' a controller with just a JalberaDrive group is refused here.
                        If CheckRelayGroupExisiting(RelayGruop.VariableSpeedFan) = RelayGroupExistingStatus.NotExist Then
                            modGlobals.TableObj = Nothing
                            MessageBox.Show(CStr(m_objLanguageControl("COMMON_Massage_Speed_Fan")), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                        End If
                    End If
                End If

            Case "Variable Speed Fan Levels"
                RequestedTableKey = ""
                ' From memory version 11 on, the VariableSpeedFan group is required, or a
                ' JalberaDrive group when an analog output card is installed. Older versions need
                ' the SpeedFan group instead.
                If m_objProgramConfigData.MemoryVersion >= 11 Then
                    If m_objConfigurator.CardExist(CARD_KIND.Analog_Output) Then
                        If CheckRelayGroupExisiting(RelayGruop.JalberaDrive) = RelayGroupExistingStatus.NotExist AndAlso CheckRelayGroupExisiting(RelayGruop.VariableSpeedFan) = RelayGroupExistingStatus.NotExist Then
                            modGlobals.TableObj = Nothing
                            MessageBox.Show(CStr(m_objLanguageControl("COMMON_Massage_Speed_Fan")), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                        End If
                    Else
                        If CheckRelayGroupExisiting(RelayGruop.VariableSpeedFan) = RelayGroupExistingStatus.NotExist Then
                            modGlobals.TableObj = Nothing
                            MessageBox.Show(CStr(m_objLanguageControl("COMMON_Massage_Speed_Fan")), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                        End If
                    End If
                Else
                    ' Example: at memory version 10, a controller with only a VariableSpeedFan
                    ' group is refused, because only SpeedFan is tested.
                    If CheckRelayGroupExisiting(RelayGruop.SpeedFan) = RelayGroupExistingStatus.NotExist Then
                        modGlobals.TableObj = Nothing
                        MessageBox.Show(CStr(m_objLanguageControl("COMMON_Massage_Speed_Fan")), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    End If
                End If

            Case "Water And Feed"
                RequestedTableKey = ""
                ' With FeedByQuantity equal to 0, the Feed relay group is required. The two Ifs
                ' cannot both run, because nothing in between changes FeedByQuantity.
                If m_objProgramConfigData.FeedByQuantity = 0 Then
                    If CheckRelayGroupExisiting(RelayGruop.Feed) = RelayGroupExistingStatus.NotExist Then
                        ' The "~" in this localized text marks line breaks and is turned into CrLf
                        ' before display.
                        MessageBox.Show(m_objLanguageControl("PP_Massage_WaterAndFeed").ToString().Replace("~", vbCrLf), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                        modGlobals.TableObj = Nothing
                    End If
                End If
                ' Any nonzero value, for example 1, skips the Feed relay test and swaps in the
                ' quantity variant of the table.
                If m_objProgramConfigData.FeedByQuantity <> 0 Then
                    modGlobals.TableObj = Nothing
                    modGlobals.TableObj = m_objTablesFactory.CreateTable(m_strSelectedMenu, "Water And Feed Quantity")
                End If

            Case "Vent And Curtain Levels"
                RequestedTableKey = ""
                ' The flag and the message key are fields set elsewhere in the class and are only
                ' read here. The key is resolved through modGlobals.Language instead of
                ' m_objLanguageControl.
                If Not m_boolVentAndCurtainTableCanOpen Then
                    modGlobals.TableObj = Nothing
                    MessageBox.Show(CStr(modGlobals.Language(m_strVentAndCurtainsMsg)), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End If

            Case "Stir Fan Program"
                RequestedTableKey = ""
                ' Stir Fan Program and Stir Fan Levels use the same rule: a Stir_Fan group adds
                ' the ventilation levels table, and without one the table is cancelled.
                If CheckRelayGroupExisiting(RelayGruop.Stir_Fan) = RelayGroupExistingStatus.Exist Then
                    _TableRelatedObjectList.Add(New PlatinumPro.Sys_VentilationLevels())
                Else
                    modGlobals.TableObj = Nothing
                    MessageBox.Show(CStr(m_objLanguageControl("PP_Massage_StirLevels1") & vbCr & m_objLanguageControl("PP_Massage_StirLevels2") & vbCr & m_objLanguageControl("PP_Massage_StirLevels3")), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End If

            Case "Stir Fan Levels"
                RequestedTableKey = ""
                If CheckRelayGroupExisiting(RelayGruop.Stir_Fan) = RelayGroupExistingStatus.Exist Then
                    _TableRelatedObjectList.Add(New PlatinumPro.Sys_VentilationLevels())
                Else
                    modGlobals.TableObj = Nothing
                    MessageBox.Show(CStr(m_objLanguageControl("PP_Massage_StirLevels1") & vbCr & m_objLanguageControl("PP_Massage_StirLevels2") & vbCr & m_objLanguageControl("PP_Massage_StirLevels3")), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End If

            Case "Emergency Setting"
                RequestedTableKey = ""
                ' A card count above zero is enough, whatever the controller type.
                If m_objConfigurator.TotalEmergencyCard > 0 Then
                    _TableRelatedObjectList.Add(New PlatinumPro.Sys_EmergencySet())
                Else
                    modGlobals.TableObj = Nothing
                    ' With no emergency card, Lite variants get the "not supported" text and all
                    ' other types get "not exist".
                    Select Case m_enumControllerType
                        Case ControllerType.PlatinumPro_Lite, ControllerType.PlatinumPro_Lite_Layers, ControllerType.PlatinumPro_Lite_Breeders, ControllerType.PlatinumPro_Lite_Turkey
                            MessageBox.Show(CStr(m_objLanguageControl("Emergency_Card_Not_Support")), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                        Case Else
                            MessageBox.Show(CStr(m_objLanguageControl("Emergency_Card_Not_Exist")), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    End Select
                End If

            Case "Water On Demand"
                RequestedTableKey = ""
                ' Below memory version 11 the table opens without any relay test.
                If m_objProgramConfigData.MemoryVersion >= 11 Then
                    If CheckRelayGroupExisiting(RelayGruop.WaterOnDemand) = RelayGroupExistingStatus.NotExist Then
                        modGlobals.TableObj = Nothing
                        MessageBox.Show(CStr(m_objLanguageControl("COMMON_Massage_WaterOnDemand")), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    End If
                End If

            Case "Nest"
                RequestedTableKey = ""
                If CheckRelayGroupExisiting(RelayGruop.Nest) = RelayGroupExistingStatus.NotExist Then
                    modGlobals.TableObj = Nothing
                    MessageBox.Show(CStr(m_objLanguageControl("COMMON_Massage_Cage")), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End If

            Case "Feed Scale Program"
                ' Only the four full controller types need AdvanceFeed. Any other type opens the
                ' table unchecked.
                Select Case m_enumControllerType
                    Case ControllerType.PlatinumPro_Broiler, ControllerType.PlatinumPro_Layers, ControllerType.PlatinumPro_Breeders, ControllerType.PlatinumPro_Turkey
                        If Not m_objProgramConfigData.AdvanceFeed Then
                            modGlobals.TableObj = Nothing
                            MessageBox.Show(CStr(m_objLanguageControl("PP_FeedScaleTableSupport")), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                        End If
                End Select
                RequestedTableKey = ""

            Case Else
                RequestedTableKey = ""
        End Select
    End Sub

    ''' <summary>
    ''' Adds companion tables for management tables. Relay Current Setting is the only case here
    ''' that can cancel the table.
    ''' </summary>
    Protected Sub ManageMenu(ByRef RequestedTableKey As String)
        Select Case RequestedTableKey
            Case "Feed Inventory"
                RequestedTableKey = ""
                _TableRelatedObjectList.Add(New PlatinumPro.WeekOfFlock())
                ' modGlobals.TableObj must already be set, or GetType throws. Contains is
                ' case-sensitive, so only a type name with "New" in that case picks the new
                ' inventory table; any other name gets ActiveSilo.
                If modGlobals.TableObj.GetType().Name.Contains("New") Then
                    _TableRelatedObjectList.Add(New PlatinumPro.Sys_NewFeedInventory())
                Else
                    _TableRelatedObjectList.Add(New Ralsator.ActiveSilo())
                End If

            Case "Relay Current Setting"
                RequestedTableKey = ""
                If m_objConfigurator.TotalCurrentSenseRelaysCard = 0 Then
                    modGlobals.TableObj = Nothing
                    ' The "#" placeholder in the message is replaced with the requested table's
                    ' localized name.
                    MessageBox.Show(m_objLanguageControl("PP_CardNoIstalled").ToString().Replace("#", m_strRequestedTableMultiLanguageName), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End If

            Case "Time And Date"
                RequestedTableKey = ""
                ' The date the clock table shows and sends with the time is read with it.
                Dim objWeekOfFlock As New PlatinumPro.WeekOfFlock()
                objWeekOfFlock.InitializeTable(m_objTablesConfigurator)
                GetCommandSize(objWeekOfFlock)
                ' CByte throws OverflowException for a controller number outside 0 to 255. If the
                ' read fails, the table is still added, but its view data is not filled from the
                ' device.
                If objWeekOfFlock.ReadData(CByte(m_intControllerNumber), 0) Then objWeekOfFlock.CopyData(DataDirection.DeviceToView)
                _TableRelatedObjectList.Add(objWeekOfFlock)

            Case "Alarm Setting"
                RequestedTableKey = ""
                ' Only memory versions up to 3 get the extra alarm setting table. Later versions
                ' open with none.
                If m_intControllerMemoryVersion <= 3 Then
                    _TableRelatedObjectList.Add(New Ralsator.Sys_Alarm_Setting())
                End If

            Case "Growth Day And Flock"
                RequestedTableKey = ""
                _TableRelatedObjectList.Add(New PlatinumPro.FlockNum())
                ' FlockNum is queued before NewFlock.
                _TableRelatedObjectList.Add(New PlatinumPro.NewFlock())

            Case "Bird Inventory"
                RequestedTableKey = ""
                _TableRelatedObjectList.Add(New SolnoLio.cEmptyTable())
                ' TableCmd is set on element 0, which is the empty table just added only if the
                ' list was empty on entry.
                _TableRelatedObjectList(0).TableCmd = 117

            Case Else
                RequestedTableKey = ""
        End Select
    End Sub

    ''' <summary>
    ''' Card checks index m_listenumCardsTypeMenus with the table name, so every such case reads the
    ''' key before clearing it. Clearing the key first would look up the empty string instead.
    ''' </summary>
    Protected Sub ScaleMenu(ByRef RequestedTableKey As String)
        Select Case RequestedTableKey
            Case "Bird Curve"
                RequestedTableKey = ""
                ' The integer memory version is cast to the Memory_Version enum for the reference
                ' weight table. The same cast is used below.
                _TableRelatedObjectList.Add(New PlatinumPro.ReferenceWeight(CType(m_intControllerMemoryVersion, Memory_Version)))
                _TableRelatedObjectList.Add(New PlatinumPro.GlobalSetting())
                _TableRelatedObjectList.Add(New PlatinumPro.Time())
                _TableRelatedObjectList.Add(New PlatinumPro.Sys_BirdCurveNew())

            Case "Bird Scale Setting"
                ' Example: at version 23 with no scale card the table is cancelled. At version 24
                ' with no card it opens with no message. With a card, only versions below 24 add
                ' ReferenceWeight.
                If Not m_objConfigurator.CardExist(m_listenumCardsTypeMenus(RequestedTableKey)) Then
                    If m_intControllerMemoryVersion < 24 Then
                        modGlobals.TableObj = Nothing
                        MessageBox.Show(m_objLanguageControl("PP_CardNoIstalled").ToString().Replace("#", CStr(modGlobals.Language("COMMON_Scales"))), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                        RequestedTableKey = ""
                    Else
                        RequestedTableKey = ""
                    End If
                Else
                    RequestedTableKey = ""
                    If m_intControllerMemoryVersion < 24 Then
                        _TableRelatedObjectList.Add(New PlatinumPro.ReferenceWeight(CType(m_intControllerMemoryVersion, Memory_Version)))
                    End If
                End If

            Case "Bird Weight"
                ' This uses the same card and version gate as Bird Scale Setting but never adds a
                ' companion table.
                If Not m_objConfigurator.CardExist(m_listenumCardsTypeMenus(RequestedTableKey)) Then
                    If m_intControllerMemoryVersion < 24 Then
                        modGlobals.TableObj = Nothing
                        MessageBox.Show(m_objLanguageControl("PP_CardNoIstalled").ToString().Replace("#", CStr(modGlobals.Language("COMMON_Scales"))), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    End If
                End If
                RequestedTableKey = ""

            Case "Scale Layout", "Scale Test", "Scale Calibration"
                ' These three tables need the card at every memory version.
                If Not m_objConfigurator.CardExist(m_listenumCardsTypeMenus(RequestedTableKey)) Then
                    modGlobals.TableObj = Nothing
                    MessageBox.Show(m_objLanguageControl("PP_CardNoIstalled").ToString().Replace("#", CStr(modGlobals.Language("COMMON_Scales"))), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End If
                RequestedTableKey = ""

            Case "Silo/Auger Layout"
                ' From version 22 on the card is not checked: full controller types need
                ' AdvanceFeed and other types pass. Below 22, the mapped card must be installed.
                If m_intControllerMemoryVersion >= 22 Then
                    Select Case m_enumControllerType
                        Case ControllerType.PlatinumPro_Broiler, ControllerType.PlatinumPro_Layers, ControllerType.PlatinumPro_Breeders, ControllerType.PlatinumPro_Turkey
                            If Not m_objProgramConfigData.AdvanceFeed Then
                                modGlobals.TableObj = Nothing
                                MessageBox.Show(CStr(m_objLanguageControl("PP_AugerTableSupport")), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                            End If
                    End Select
                    RequestedTableKey = ""
                Else
                    If Not m_objConfigurator.CardExist(m_listenumCardsTypeMenus(RequestedTableKey)) Then
                        modGlobals.TableObj = Nothing
                        MessageBox.Show(m_objLanguageControl("PP_CardNoIstalled").ToString().Replace("#", CStr(modGlobals.Language("COMMON_Scales"))), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    End If
                    RequestedTableKey = ""
                End If

            Case Else
                RequestedTableKey = ""
        End Select
    End Sub

    ''' <summary>
    ''' Emergency Status is the only case in these handlers that creates modGlobals.TableObj itself,
    ''' replacing whatever was selected.
    ''' </summary>
    Protected Sub TestMenu(ByRef RequestedTableKey As String)
        Select Case RequestedTableKey
            Case "Emergency Status"
                RequestedTableKey = ""
                ' Controller type is tested before card count here, while Emergency Setting tests
                ' the card count first. A Lite controller that reports an emergency card therefore
                ' opens Emergency Setting but is refused Emergency Status.
                Select Case m_enumControllerType
                    Case ControllerType.PlatinumPro_Lite, ControllerType.PlatinumPro_Lite_Layers, ControllerType.PlatinumPro_Lite_Breeders, ControllerType.PlatinumPro_Lite_Turkey
                        modGlobals.TableObj = Nothing
                        MessageBox.Show(CStr(m_objLanguageControl("Emergency_Card_Not_Support")), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    Case Else
                        If m_objConfigurator.TotalEmergencyCard > 0 Then
                            modGlobals.TableObj = New PlatinumPro.EmergencyStatus()
                        Else
                            modGlobals.TableObj = Nothing
                            MessageBox.Show(CStr(m_objLanguageControl("Emergency_Card_Not_Exist")), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                        End If
                End Select

            Case "Switches And Relays"
                RequestedTableKey = ""
                LoadRelayTest(False, False)

            Case Else
                RequestedTableKey = ""
        End Select
    End Sub

    ''' <summary>
    ''' Both service tables are cancelled when their relay group is missing.
    ''' </summary>
    Protected Sub ServiceMenu(ByRef RequestedTableKey As String)
        Select Case RequestedTableKey
            Case "Feeders And Drinkers"
                RequestedTableKey = ""
                If CheckRelayGroupExisiting(RelayGruop.Feeder_Drinker) = RelayGroupExistingStatus.NotExist Then
                    modGlobals.TableObj = Nothing
                    ' The message key is chosen by the tables configurator's memory version, a
                    ' different source from the one in the scale menu.
                    If m_objTablesConfigurator.MemoryVersion >= Memory_Version.Version_25 Then
                        ' Each "$" becomes CrLf, then Trim strips leading and trailing whitespace.
                        ' Example: "A$B$" becomes "A", CrLf, "B" with no trailing break.
                        MessageBox.Show(m_objLanguageControl("Feeder_Drinker_Relay_Define_MsgNew").ToString().Replace("$", vbCrLf).Trim(), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    Else
                        MessageBox.Show(m_objLanguageControl("Feeder_Drinker_Relay_Define_Msg").ToString().Replace("$", vbCrLf).Trim(), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    End If
                End If

            Case "Feed Line Calibration"
                RequestedTableKey = ""
                If CheckRelayGroupExisiting(RelayGruop.FeedLine) = RelayGroupExistingStatus.NotExist Then
                    modGlobals.TableObj = Nothing
                    ' This uses the same "$" and Trim handling as the feeder and drinker messages.
                    MessageBox.Show(m_objLanguageControl("Feeder_Line_Relay_Define_Msg").ToString().Replace("$", vbCrLf).Trim(), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                End If

            Case Else
                RequestedTableKey = ""
        End Select
    End Sub

End Class
