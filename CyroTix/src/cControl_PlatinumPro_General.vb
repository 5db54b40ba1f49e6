' Opens the table a user picks from a controller menu and fills in what that table needs before it
' is shown. SetReferenceToRequestedControllerTable disposes the previous table, maps some table
' names to other names or to the history menu, builds a new table from the factory and sends the
' request to a menu handler. When ControlMenu empties the key and a table exists, the table is
' initialised, registered for grid events and read here. Otherwise the request goes to the base
' class, and history tables go to clsHistoryDBManager. For System Parameters,
' _TableRelatedObjectList gets system objects chosen by vent mode, controller memory version and
' controller type.
Partial Public Class cControl_PlatinumPro
    Inherits BasePlatinumController

#Region "Fields"

#End Region 'Fields

#Region "Methods"


    ''' <summary>
    ''' Set Reference To Requested Controller Table
    ''' </summary>
    ''' <param name="MenuName">Requested Menu Name</param>
    ''' <param name="RequestedTableKey">Requested Table name</param>
    ''' <param name="RequestedTableLangaugeName">Requested Table Name in User Language</param>
    Overrides Sub SetReferenceToRequestedControllerTable(MenuName As String, RequestedTableKey As String, RequestedTableLangaugeName As String, ByRef GridEventsRequest As List(Of DalnoMex.TableGridEventsHandlerDefinition))
        ' Any exception is written to the error file with the controller number and then
        ' swallowed, so a failed request leaves the caller with no error and possibly no table.
        Try
            DalnoMex.Utilities.WriteLoggerFile("PP_PRO", "SetReferenceToRequestedControllerTable", 0, 0, "MenuName = " & MenuName & "   " & "RequestedTableKey = " & RequestedTableKey & "  " & "RequestedTableName = " & RequestedTableLangaugeName, 0, True, False, "", False, False)

            'Remove Table code:
            If TableObj IsNot Nothing Then
                ' Handlers are removed before disposal so the old table gets no more events once
                ' the new one takes its place in TableObj.
                TableObj.Remove_Handler()
                DalnoMex.Utilities.DisposeObject(TableObj)
            End If

            ' Runs before any menu handler appends to _TableRelatedObjectList, so objects from an
            ' earlier request are not mixed with those of this one.
            ClearTableRelatedObjectsList()

            ' Select Case True checks each key in order and acts on the first match only. For
            ' example, "Feed Conversion" keeps its key but is sent to the HISTORY menu, while
            ' "Animal Inventory" stays in its menu under the name "Bird Inventory".
            Select Case True
                Case RequestedTableKey = "Scale History" Or RequestedTableKey = "Feed Conversion"
                    MenuName = "HISTORY"
                Case RequestedTableKey = "Animal Inventory"
                    RequestedTableKey = "Bird Inventory"
                Case RequestedTableKey = "Growth Day And Group"
                    RequestedTableKey = "Growth Day And Flock"
            End Select

            ' These fields hold the key after renaming, so anything that reads them later sees
            ' names such as "Growth Day And Flock" rather than the name that was requested.
            m_strSelectedMenu = MenuName.ToUpper
            m_strHistoryTableRequestedKey = RequestedTableKey
            m_strRequestedTableMultiLanguageName = RequestedTableLangaugeName
            ' The preferences name the table being set up (a collect leaves its last table's name there).
            m_objTablesConfigurator.TableName = RequestedTableKey

            If MenuName.ToUpper <> "HISTORY" Then TableObj = m_objTablesFactory.CreateTable(m_strSelectedMenu, RequestedTableKey)


            Select Case MenuName.ToUpper
                Case "CONTROL"
                    ControlMenu(RequestedTableKey)

                Case "DEVICE"
                    DeviceMenu(RequestedTableKey)

                Case "MANAGEMENT"
                    ManageMenu(RequestedTableKey)


                Case "SCALE"
                    ScaleMenu(RequestedTableKey)

                Case "HISTORY"
                    ' The history manager is created once and then reused for every later history
                    ' request on this controller.
                    If m_objHistoryDBManager Is Nothing Then m_objHistoryDBManager = New clsHistoryDBManager(HistoryFolder, config_set.global_set.Item(config_set.comm_set.conn_type), ControllerInfo)
                    ' Lets the preferences save history tables through the manager's
                    ' SaveHistoryDB. The DirectCast throws, and is caught below, if the
                    ' configurator is not a TablesPreferencesInitiator.
                    DirectCast(m_objTablesConfigurator, SolnoLio.TablesPreferencesInitiator).SaveHistoryTableDatabaseFunction = AddressOf m_objHistoryDBManager.SaveHistoryDB
                    m_objHistoryDBManager.GetTable(RequestedTableKey, RequestedTableLangaugeName)
                    Exit Sub

                Case "TEST"
                    TestMenu(RequestedTableKey)

                Case "SERVICE"

                    ServiceMenu(RequestedTableKey)

                Case "INSTALLATION"
                    InstallMenu(RequestedTableKey)

            End Select

            ' ControlMenu sets the key to "" by reference, so control tables take this branch
            ' whenever TableObj is set. If Static Pressure is disabled, TableObj is Nothing and
            ' the base method is called with the empty key.
            If RequestedTableKey = "" And Not IsNothing(TableObj) Then
                InitializeRequestedTableObject(TableObj, RequestedTableLangaugeName)
                TableObj.RegisterForGridEvents(GridEventsRequest)
                ' The table is prepared for display before its read starts.
                PrepareToShowTable()
                StartReadTableProcess()
            Else
                MyBase.SetReferenceToRequestedControllerTable(MenuName, RequestedTableKey, RequestedTableLangaugeName, GridEventsRequest)
            End If
        Catch ex As Exception
            DalnoMex.Utilities.WriteErrorToFile("cControl PlatinumPro", "SetReferenceToRequestedControllerTable", m_intControllerNumber, 0, ex.ToString, 0, False, "", False)

        End Try
    End Sub


    Protected Sub ControlMenu(ByRef RequestedTableKey As String)
        Select Case RequestedTableKey

            Case "System Parameters"
                RequestedTableKey = ""
                SetSystemParametersRelaytedTable()

            Case "Control Mode"
                RequestedTableKey = ""

                ' Replaces the factory wrapper with the table it builds from the configurator. The
                ' cast throws if TableObj is another type, and the call fails if TableObj is
                ' Nothing.
                TableObj = DirectCast(TableObj, PlatinumPro.cPlatinumTableFactoryWrapper).CreateTable(m_objTablesConfigurator)

            Case "Min/Max Level"
                RequestedTableKey = ""

                TableObj = DirectCast(TableObj, PlatinumPro.cPlatinumTableFactoryWrapper).CreateTable(m_objTablesConfigurator)

            Case "Static Pressure"
                RequestedTableKey = ""
                ' When pressure is disabled, no table is kept and the user gets a localized notice
                ' instead.
                If m_objProgramConfigData.PressureUnit = DalnoMex.PressureUnits.Disabled Then
                    TableObj = Nothing
                    MessageBox.Show(CStr(m_objLanguageControl.Item("Static_pressure_Disabled")), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If

            Case "Temperature Curve"
                RequestedTableKey = ""
                ' The main form's graph button is shown and enabled only when the current table
                ' allows a graph.
                g_frmMainForm.btnGraph.Visible = TableObj.EnableDisableGraph
                g_frmMainForm.btnGraph.Enabled = TableObj.EnableDisableGraph

            Case Else
                RequestedTableKey = ""
        End Select
    End Sub


    ''' <summary>
    ''' Pressure vent mode gets the PRE set of system objects, and every other vent mode gets the
    ''' STD set.
    ''' </summary>
    Private Sub SetSystemParametersRelaytedTable()
        If m_objProgramConfigData.VentMode = DalnoMex.VentMode.Pressure Then
            SetSystemParametersRelaytedTableForPRE()
        Else
            SetSystemParametersRelaytedTableForSTD()
        End If
    End Sub

    Private Sub SetSystemParametersRelaytedTableForPRE()
        ' Adds 19 objects that every PRE setup gets before the version-specific objects are
        ' appended.
        Me._TableRelatedObjectList.AddRange(New Object() {
                                        New Ralsator.ActiveSilo,
                                        New Ralsator.FeedQuantityUpdate,
                                        New PlatinumPro.Sys_TemperatureCurve,
                                        New PlatinumPro.Sys_RadiantHeaters,
                                        New PlatinumPro.Sys_VentilationLevels,
                                        New PlatinumPro.Sys_StirFan,
                                        New PlatinumPro.Sys_StaticPressure,
                                        New PlatinumPro.Sys_CoolPad,
                                        New PlatinumPro.Sys_Foggers,
                                        New PlatinumPro.Sys_Humidity,
                                        New PlatinumPro.Sys_SoftMinMaxLevel,
                                        New PlatinumPro.Sys_ByWeightMinMaxLevel,
                                        New PlatinumPro.Sys_Light,
                                        New PlatinumPro.Sys_EmergencySet,
                                        New Ralsator.Sys_Alarm_Setting,
                                        New PlatinumPro.Sys_MinimumVentTimer,
                                        New PlatinumPro.Sys_CO2,
                                        New PlatinumPro.Sys_WaterAndFeed,
                                        New PlatinumPro.Sys_VariabletHeaters})

        With Me
            ' The first Select adds objects for older memory versions. For version 11 or higher it
            ' decides by range, so versions 11 to 16 still get the old VentAndCurtainLevels.
            Select Case m_intControllerMemoryVersion
                Case 0 To 5
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_VentAndCurtainLevels)
                Case 6
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_VentAndCurtainLevels)
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_NaturalProgram)
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_NewFeedInventory)
                Case 7
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_VentAndCurtainLevels)
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_NewFeedInventory)
                ' Versions 8 to 10 get FloorHeater only on the two pig controller types.
                Case 8 To 10
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_VentAndCurtainLevels)
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_NewFeedInventory)
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_NaturalProgram)
                    If m_enumControllerType = DalnoMex.ControllerType.PlatinumPigs Or m_enumControllerType = DalnoMex.ControllerType.PlatinumPigsII Then '1106 or 1117
                        Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_FloorHeater)
                    End If

                Case Else
                    ' Applies to versions 11 and higher, and to any negative version. For example,
                    ' version 20 on PlatinumPigs adds NewFeedInventory, NaturalProgram,
                    ' FloorHeater, CycleHeaters and CurtainCalibration here.
                    If m_intControllerMemoryVersion >= 11 And m_intControllerMemoryVersion < 17 Then
                        Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_VentAndCurtainLevels)
                    End If

                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_NewFeedInventory)
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_NaturalProgram)
                    If m_enumControllerType = DalnoMex.ControllerType.PlatinumPigs Or m_enumControllerType = DalnoMex.ControllerType.PlatinumPigsII Then '1106 or 1117
                        Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_FloorHeater)
                    Else
                        Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_WaterOnDemand)
                    End If
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_CycleHeaters)
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_CurtainCalibration)

            End Select

            ' The second Select runs after the first, so a version gets objects from both. It
            ' chooses the vent and curtain table: 17 uses New, 18 to 23 use Ver5 and any other
            ' value uses Ver7. Outside 17, the Ammonia object is also given the memory version.
            Select Case m_intControllerMemoryVersion
                Case 17
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_VentAndCurtainLevelsNew)

                    If m_enumControllerType = DalnoMex.ControllerType.PlatinumPLC_for_Breeder Or m_enumControllerType = DalnoMex.ControllerType.PlatinumPLC_Max Then
                        Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_WaterAndFeed_Breeder)
                    End If

                Case 18 To 23
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_VentAndCurtainLevelsTableVer5)
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_Ammonia_Pre(m_intControllerMemoryVersion))
                    If m_enumControllerType = DalnoMex.ControllerType.PlatinumPLC_for_Breeder Or m_enumControllerType = DalnoMex.ControllerType.PlatinumPLC_Max Then
                        ' For the two breeder-family types, 23 is where the newer water and feed
                        ' object starts. Version 22 gets Sys_WaterAndFeed_Breeder and 23 gets
                        ' Sys_WaterAndFeed_BreederNew.
                        If m_intControllerMemoryVersion >= 23 Then
                            Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_WaterAndFeed_BreederNew)
                        Else
                            Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_WaterAndFeed_Breeder)
                        End If
                    End If

                Case Else
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_VentAndCurtainLevelsTableVer7)

                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_Ammonia_Pre(m_intControllerMemoryVersion))
                    If m_enumControllerType = DalnoMex.ControllerType.PlatinumPLC_for_Breeder Or m_enumControllerType = DalnoMex.ControllerType.PlatinumPLC_Max Then
                        Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_WaterAndFeed_BreederNew)
                    End If
            End Select
        End With
    End Sub

    ''' <summary>
    ''' STD setups use one Select on memory version. Unlike PRE, NewFeedInventory is part of the 16
    ''' base objects here, and the STD-specific foggers, variable speed and humidity objects replace
    ''' the PRE ones.
    ''' </summary>
    Private Sub SetSystemParametersRelaytedTableForSTD()

        Me._TableRelatedObjectList.AddRange(New Object() {
                                        New Ralsator.ActiveSilo,
                                        New Ralsator.FeedQuantityUpdate,
                                        New PlatinumPro.Sys_NewFeedInventory,
                                        New PlatinumPro.Sys_TemperatureCurve,
                                        New PlatinumPro.Sys_StaticPressure,
                                        New PlatinumPro.Sys_VentilationLevels,
                                        New PlatinumPro.Sys_StirFan,
                                        New PlatinumPro.Sys_RadiantHeaters,
                                        New PlatinumPro.Sys_CoolPad,
                                        New PlatinumPro.Sys_Light,
                                        New PlatinumPro.Sys_WaterAndFeed,
                                        New PlatinumPro.Sys_EmergencySet,
                                        New Ralsator.Sys_Alarm_Setting,
                                        New PlatinumPro.Sys_STDFoggers,
                                        New PlatinumPro.Sys_STDVar_Speed,
                                        New PlatinumPro.Sys_Humidity_STD})
        With Me

            Select Case m_intControllerMemoryVersion
                Case 0 To 10
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_VentAndCurtainLevels)

                ' From version 11 on, cycle heaters, curtain calibration and water on demand are
                ' added. Versions up to 15 keep the old vent and curtain levels.
                Case 11 To 15
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_CycleHeaters)
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_CurtainCalibration)
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_WaterOnDemand)
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_VentAndCurtainLevels)
                Case 16 To 17
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_CycleHeaters)
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_CurtainCalibration)
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_WaterOnDemand)
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_STD_Curtain)

                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_VentAndCurtainLevelsNew)

                    If m_enumControllerType = DalnoMex.ControllerType.PlatinumPLC_for_Breeder Or m_enumControllerType = DalnoMex.ControllerType.PlatinumPLC_Max Or m_enumControllerType = DalnoMex.ControllerType.PlatinumPLCStandart Or m_enumControllerType = DalnoMex.ControllerType.PlatinumPLC_for_Breeder Then
                        Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_WaterAndFeed_Breeder)
                    End If

                ' Covers version 18 and above, and any negative version. Both
                ' VentAndCurtainLevelsNew and a versioned table are added, for example Ver5 for 18
                ' to 23 and Ver7 for version 24.
                Case Else
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_CycleHeaters)
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_CurtainCalibration)
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_WaterOnDemand)
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_STD_Curtain)
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_VentAndCurtainLevelsNew)
                    If m_intControllerMemoryVersion >= 18 And m_intControllerMemoryVersion <= 23 Then
                        Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_VentAndCurtainLevelsTableVer5)
                    Else
                        Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_VentAndCurtainLevelsTableVer7)
                    End If


                    ' This breeder check also includes PlatinumPLC_2. Version 23 on PLC_2 gets
                    ' Sys_WaterAndFeed_BreederNew, while version 19 gets Sys_WaterAndFeed_Breeder.
                    If m_enumControllerType = DalnoMex.ControllerType.PlatinumPLC_for_Breeder Or m_enumControllerType = DalnoMex.ControllerType.PlatinumPLC_Max Or m_enumControllerType = DalnoMex.ControllerType.PlatinumPLCStandart Or m_enumControllerType = DalnoMex.ControllerType.PlatinumPLC_2 Then
                        If m_intControllerMemoryVersion >= 23 Then
                            Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_WaterAndFeed_BreederNew)
                        Else
                            Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_WaterAndFeed_Breeder)
                        End If

                    End If

                    ' CO2 and Ammonia receive the memory version so the objects can match the
                    ' controller's layout. These two are added only in this Case Else branch.
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_CO2_STD(m_intControllerMemoryVersion))
                    Me._TableRelatedObjectList.Add(New PlatinumPro.Sys_Ammonia_STD(m_intControllerMemoryVersion))

            End Select
        End With
    End Sub

#End Region 'Methods

End Class
