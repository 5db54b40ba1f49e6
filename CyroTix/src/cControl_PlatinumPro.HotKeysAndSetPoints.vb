' Builds the table objects a PlatinumPro controller needs: the history tables to collect, the
' table behind each hot key, and the set-point table that goes with the table open in each menu.
' Tables come from m_objTablesFactory, looked up by a category ("HISTORY", "HOT KEY", "SET POINT")
' and a name. Extra objects that a table needs are gathered in _TableRelatedObjectList. For
' history and hot-key tables the order is: clear that list, call InitiateRelatedTable, set up
' m_objTablesConfigurator, then call InitializeTable. The menu methods read TableObj, write
' SetTableObj and only append to _TableRelatedObjectList, never clearing it.
Imports DalnoMex
Imports SolnoLio
Imports PlatinumPro

Partial Public Class cControl_PlatinumPro
    Inherits BasePlatinumController

    ''' <summary>
    ''' Works in two passes. The first fills ListCollectTables with every history table selected for
    ''' collection. The second initializes each collected table, giving "History View" a linked
    ''' "History Setup" table and every other table the shared related-object list.
    ''' </summary>
    Protected Overrides Sub Collect_CreateTablesObjects(ByRef ListCollectTables As List(Of Object), ByVal ClearRelayted As Boolean)
        'Set the new variables for tables for collect history data

        Dim Key As String

        ' Runs once, before either pass. Inside the second pass the list is only replaced for
        ' "Feed", so the other tables get the list as it stands when their turn comes.
        ClearTableRelatedObjectsList()

        'tables for collect history data
        Try
            ' Each name in m_listStrHistoryTablesName is either added as a newly created HISTORY
            ' table or logged as skipped. The order of ListCollectTables therefore follows the
            ' order of this name list.
            For Each Key In m_listStrHistoryTablesName
                'add each table that select for collect to list 
                If IsTableSelectForCollect(Key) Then
                    ' A new HISTORY table is created for each selected name, so calling this
                    ' method again builds fresh objects rather than reusing earlier ones.
                    AddCollectTableToCollectList(ListCollectTables, Key, m_objTablesFactory.CreateTable("HISTORY", Key))
                Else
                    ' Logged with severity NoError, so a table that is not selected is only traced
                    ' and is never treated as a failure.
                    Utilities.WriteErrorToFile("cControl_PlatinumPro", "Collect_CreateTablesObjects", ErrorSeverity.NoError, 0, Key & " N O T   Select For Collect ", 0, False, "", False)
                End If
            Next
        Catch ex As Exception
            ' Any failure in the first pass ends the method before the second pass runs. The new
            ' exception carries the old one's full text, including its stack trace, as its
            ' message, but not its type.
            Throw New Exception(ex.ToString)
        End Try


        'after we installed the list of tables for collect and the list of tables query we loop on each table
        For RunIndex As Integer = 0 To ListCollectTables.Count - 1
            ' ListCollectTables holds Object, so TableName and InitializeTable are resolved at run
            ' time through late binding. A table type without these members fails only when this
            ' code reaches it.
            Select Case CStr(ListCollectTables(RunIndex).TableName)
                ' "History View" is the only table that gets a linked table here. That table is a
                ' HISTORY "History Setup" object registered under "HistoryViewItemsDefinition".
                Case "History View"
                    ' The result is kept in m_boolRelaytedTableAdded. When it is False, the
                    ' History View table is left uninitialized by this method and the loop moves
                    ' on to the next table.
                    m_boolRelaytedTableAdded = AddRelaytedTableToCollectTable(CStr(ListCollectTables(RunIndex).TableName), "HistoryViewItemsDefinition", m_objTablesFactory.CreateTable("HISTORY", "History Setup"))

                    ' Only after a successful link is the configurator pointed back at History
                    ' View and the main table initialized.
                    If m_boolRelaytedTableAdded Then
                        'initilize that table
                        InitiateRelatedTable()

                        'when initiate the related table it set objtableconfigurator =related table so set the table configurator
                        m_objTablesConfigurator.TableName = CStr(ListCollectTables(RunIndex).TableName)

                        ' If m_listRelaytedTablesForCollectedTable has an entry for this table
                        ' name, those related tables are passed in with the configurator.
                        ' Otherwise the table is initialized from the configurator alone.
                        If m_listRelaytedTablesForCollectedTable.Keys.Contains(CStr(ListCollectTables(RunIndex).TableName)) Then
                            'initilize the main table with its related table
                            ListCollectTables(RunIndex).InitializeTable(m_objTablesConfigurator, m_listRelaytedTablesForCollectedTable(CStr(ListCollectTables(RunIndex).TableName)))
                        Else
                            ListCollectTables(RunIndex).InitializeTable(m_objTablesConfigurator)
                        End If
                    End If
                ' Every collected table except History View goes through this branch, and only
                ' these tables get GetCommandSize afterwards.
                Case Else
                    ' For "Feed" the field is replaced by a new list holding one Ralsator.Time
                    ' object. The field keeps that list after this iteration, and later tables in
                    ' the loop see it.
                    If CStr(ListCollectTables(RunIndex).TableName) = "Feed" Then _TableRelatedObjectList = New List(Of Object)({New Ralsator.Time})
                    InitiateRelatedTable()
                    ' Set after InitiateRelatedTable so that the configurator carries this table's
                    ' name when InitializeTable reads it.
                    m_objTablesConfigurator.TableName = CStr(ListCollectTables(RunIndex).TableName)
                    ListCollectTables(RunIndex).InitializeTable(m_objTablesConfigurator, _TableRelatedObjectList)
                    ' Called only once the table is initialized, so the command size is worked out
                    ' from an initialized table.
                    GetCommandSize(ListCollectTables(RunIndex))
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Chooses and builds the HOT KEY table for hot_key and returns it through HotKeyTable.
    ''' Unsupported keys, and keys whose hardware is missing, show a message and return without
    ''' building a table. Errors are logged and are not rethrown.
    ''' </summary>
    Protected Overrides Sub CreateRequestedHotKey(ByVal hot_key As Byte, ByRef HotKeyTable As cTable)
        'The reqest was HotKeysPanel HotKey

        Try

            ' hot_key is a Byte, which ranges from 0 to 255, so this test is always true and the
            ' related-object list is cleared on every call.
            If hot_key > -1 Then ClearTableRelatedObjectsList()

            ' Each matched case sets HotKeyTable from the factory. A value that matches no case
            ' leaves HotKeyTable as the caller passed it.
            Select Case hot_key

                Case MachineStatus.Controller_Hot_Key.Temperature_And_humidity_Key
                    HotKeyTable = m_objTablesFactory.CreateTable("HOT KEY", "TemperatrueAndHumidity")
                    hot_key = 255

                Case MachineStatus.Controller_Hot_Key.Stir_Key

                    ' The StirFan hot-key table is built only when the stir-fan relay group is
                    ' Not_Configured. Any other status shows the three-line stir-level message and
                    ' leaves the method.
                    If CheckRelayGroupExisiting(RelayGruop.Stir_Fan_Relay) = RelayGroupExistingStatus.Not_Configured Then
                        HotKeyTable = m_objTablesFactory.CreateTable("HOT KEY", "StirFan")

                        hot_key = 255
                    Else
                        'StirLevels1 = There is Stir Fan 1 in your configuration,But StirFan program is not in Reversed Mode
                        'StirLevels2 = StirFan program will work as normal fan
                        'StirLevels3 = Stir Fan 1 will work on - Minimum Ventilation levels program
                        MessageBox.Show(CType(m_objLanguageControl("PP_Massage_StirLevels1") & vbCr & m_objLanguageControl("PP_Massage_StirLevels2") & vbCr & m_objLanguageControl("PP_Massage_StirLevels3"), String), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        ' Returning here skips table initialization and the "Create Hot Key" log
                        ' entry, so HotKeyTable stays as it came in.
                        Exit Sub
                    End If

                Case MachineStatus.Controller_Hot_Key.Zone_Inlet_Key
                    HotKeyTable = m_objTablesFactory.CreateTable("HOT KEY", "ZoneInlet")
                    hot_key = 255

                Case MachineStatus.Controller_Hot_Key.Analog_Output_Key

                    ' The analog-output status table needs an installed Analog_Card. Without one
                    ' the user is told the card is missing, and no table is built.
                    If m_objConfigurator.CardExist(CARD_KIND.Analog_Card) Then
                        HotKeyTable = m_objTablesFactory.CreateTable("HOT KEY", "AnalogOutputStatus")

                        hot_key = 255
                    Else
                        ' The "#" in the PP_CardNoIstalled text is replaced by the translated
                        ' PP_AnalogOutput name, so the message names the missing card.
                        MessageBox.Show(CType(m_objLanguageControl("PP_CardNoIstalled").ToString.Replace("#", CType(Language("PP_AnalogOutput"), String)), String), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                        Exit Sub
                    End If

                Case MachineStatus.Controller_Hot_Key.Water_Feed_key
                    HotKeyTable = m_objTablesFactory.CreateTable("HOT KEY", "WaterAndFeedStatus")
                    hot_key = 255

                Case MachineStatus.Controller_Hot_Key.Light_Key
                    HotKeyTable = m_objTablesFactory.CreateTable("HOT KEY", "LightStatus")
                    hot_key = 255

                Case MachineStatus.Controller_Hot_Key.Curtains_Key
                    HotKeyTable = m_objTablesFactory.CreateTable("HOT KEY", "CurtainsPosition")
                    hot_key = 255

                Case MachineStatus.Controller_Hot_Key.Temperature_Curve_Key
                    HotKeyTable = m_objTablesFactory.CreateTable("HOT KEY", "CurveStatus")
                    hot_key = 255

                Case MachineStatus.Controller_Hot_Key.Feed_Bin_key
                    HotKeyTable = m_objTablesFactory.CreateTable("HOT KEY", "FeedBin")

                    hot_key = 255
                Case MachineStatus.Controller_Hot_Key.Bird_Scale_key
                    HotKeyTable = m_objTablesFactory.CreateTable("HOT KEY", "BirdScale")
                    hot_key = 255
                Case MachineStatus.Controller_Hot_Key.Egg_Room

                    HotKeyTable = m_objTablesFactory.CreateTable("HOT KEY", "EggRoom")
                    hot_key = 255

                Case MachineStatus.Controller_Hot_Key.Vent_key
                    HotKeyTable = m_objTablesFactory.CreateTable("HOT KEY", "AirStatus")
                    hot_key = 255


                Case MachineStatus.Controller_Hot_Key.ChickenChaseHotKey
                    HotKeyTable = m_objTablesFactory.CreateTable("HOT KEY", "Natural")
                    hot_key = 255

                Case MachineStatus.Controller_Hot_Key.Egg_Counters
                    HotKeyTable = m_objTablesFactory.CreateTable("HOT KEY", "EggCounter")
                    hot_key = 255
                Case MachineStatus.Controller_Hot_Key.Feed_Scale
                    HotKeyTable = m_objTablesFactory.CreateTable("HOT KEY", "FeedScale")
                    hot_key = 255
                Case MachineStatus.Controller_Hot_Key.WaterMeter
                    HotKeyTable = m_objTablesFactory.CreateTable("HOT KEY", "WaterMeter")
                    hot_key = 255

                ' None gets a fixed English message, with the main form's caption as the title,
                ' and the method returns before any table is touched.
                Case MachineStatus.Controller_Hot_Key.None
                    MessageBox.Show("No Hot Key!   ", CType(g_frmMainForm, Form).Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
            End Select

            ' This also runs when no case matched but the caller passed in a table. In that case
            ' the caller's table is initialized again with the freshly cleared related list.
            If HotKeyTable IsNot Nothing Then
                InitiateRelatedTable()

                'after initilize the table , its related object make the configurator equal to related table
                m_objTablesConfigurator.LangCollection = m_objLanguageControl
                ' The table caption comes from the table object's ToString, the same text that is
                ' logged below.
                m_objTablesConfigurator.tablecaption = HotKeyTable.ToString

                ' The table receives _TableRelatedObjectList as it stands after the clear above
                ' and after InitiateRelatedTable.
                HotKeyTable.InitializeTable(m_objTablesConfigurator, _TableRelatedObjectList)
            End If
            ' If no case matched and HotKeyTable came in as Nothing, this ToString throws, and the
            ' catch below logs the error instead of the hot key. The text "Ralsator" is
            ' stripped from the table name before logging.
            Utilities.WriteLoggerFile(ControllerType.PlatinumPro.ToString, "CreateRequestedHotKey", ControlNumber, 0, "Create Hot Key:" & HotKeyTable.ToString.Replace("Ralsator", ""), 0, True, False, "", False, False)



        Catch ex As Exception
            ' A failure is only written to the error file. The caller gets no exception and may
            ' receive a HotKeyTable that was created but never initialized.
            Utilities.WriteErrorToFile(ControllerType.PlatinumPro.ToString, "CreateRequestedHotKey", m_intControllerNumber, 0, ex.ToString, 0, False, "", False)
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether the set-point button is enabled for the current TableObj. First, the name
    ''' must be listed in m_listStrTablesWithSetPoint. Then a chain of name checks against TableObj
    ''' applies per-table rules based on controller type, memory version and program settings.
    ''' </summary>
    Protected Overrides Function EnableDisableTablesSetpointBtn(Optional ByVal SetPointTableName As String = "") As Boolean
        ' With no name given, the name is built from TableObj's type name with "Broiler", "Layers"
        ' and "Breeder" removed. For example, BirdWeightBroiler becomes BirdWeight. Every check
        ' below still tests TableObj itself, not this string.
        If SetPointTableName = "" Then SetPointTableName = TableObj.GetType.Name.Replace("Broiler", "").Replace("Layers", "").Replace("Breeder", "")

        ' A name missing from the list always gives False, whatever the type of TableObj.
        If m_listStrTablesWithSetPoint.Contains(SetPointTableName) Then
            ' MinimumVentTimer, TempTimerSetting and SpeedFanLevelsSTD are always enabled once the
            ' name has passed the list check.
            If CheckTableObjName(TableObj, "MinimumVentTimer", Nothing) Then
                'MinimumVentTimer:
                Return True
            Else
                If CheckTableObjName(TableObj, "TempTimerSetting", Nothing) Then
                    'TempTimerSetting:
                    Return True
                Else
                    If CheckTableObjName(TableObj, "SpeedFanLevelsSTD", Nothing) Then
                        'SpeedFanLevelsSTD:
                        Return True
                    Else
                        ' RelayLayout is the one table that is always disabled here, even when its
                        ' name is in the set-point list.
                        If CheckTableObjName(TableObj, "RelayLayout", Nothing) Then
                            'RelayLayout:
                            Return False
                        Else
                            ' VB's Or evaluates both CheckTableObjName calls. The light tables are
                            ' disabled on PlatinumPro_AC2000 and PlatinumPro_AC2000_Pigs
                            ' controllers and enabled on any other controller type.
                            If (CheckTableObjName(TableObj, "LightForNoFeedDaysNew", Nothing) Or CheckTableObjName(TableObj, "LightForFeedDaysNew", Nothing)) Then
                                'LightForNoFeedDays:
                                If m_enumControllerType = ControllerType.PlatinumPro_AC2000 Or m_enumControllerType = ControllerType.PlatinumPro_AC2000_Pigs Then
                                    Return False
                                Else
                                    Return True
                                End If
                            Else
                                ' The Ver24 light tables follow the same rule, disabled only on
                                ' the two AC2000 controller types.
                                If CheckTableObjName(TableObj, "LightForNoFeedDaysVer24", Nothing) Or CheckTableObjName(TableObj, "LightForFeedDaysVer24", Nothing) Then
                                    If m_enumControllerType = ControllerType.PlatinumPro_AC2000 Or m_enumControllerType = ControllerType.PlatinumPro_AC2000_Pigs Then
                                        Return False
                                    Else
                                        Return True
                                    End If

                                Else
                                    ' AnalogOutput is enabled without any condition here. The card
                                    ' check happens only in the hot-key path.
                                    If (CheckTableObjName(TableObj, "AnalogOutput", Nothing)) Then
                                        'AnalogOutput:
                                        Return True
                                    Else
                                        ' MinMaxLevel is enabled only when LevelControl is
                                        ' SoftMinimum or ByWeight, the two settings that
                                        ' ControlMenuTablesSetPointReference maps to a set-point
                                        ' table.
                                        If CheckTableObjName(TableObj, "MinMaxLevel", Nothing) Then
                                            'MinMaxLevel:
                                            If m_objProgramConfigData.LevelControl = LevelControl.SoftMinimum Then
                                                Return True
                                            ElseIf m_objProgramConfigData.LevelControl = LevelControl.ByWeight Then
                                                Return True
                                            Else
                                                Return False
                                            End If

                                        Else
                                            ' Both WaterAndFeed and WaterAndFeedVer24 always
                                            ' enable the button.
                                            If CheckTableObjName(TableObj, "WaterAndFeed", Nothing) Then
                                                'WaterAndFeed:
                                                Return True
                                            Else
                                                If CheckTableObjName(TableObj, "WaterAndFeedVer24", Nothing) Then

                                                    Return True
                                                Else
                                                    ' CurtainSetup is always enabled in Tunnel vent
                                                    ' mode. In any other vent mode it is enabled only
                                                    ' from memory version Ver_11 up.
                                                    If CheckTableObjName(TableObj, "CurtainSetup", Nothing) Then
                                                        'CurtainSetup:
                                                        If m_objProgramConfigData.VentMode = VentMode.Tunnel Then
                                                            Return True
                                                        Else
                                                            Select Case m_objTablesConfigurator.MemoryVersion
                                                                Case Is >= Memory_Version.Ver_11
                                                                    Return True
                                                                Case Else
                                                                    Return False
                                                            End Select

                                                        End If
                                                    Else
                                                        ' WaterOnDemand returns False only at memory Ver_11
                                                        ' or later on an AC2000 controller type. Every other
                                                        ' case falls through to the checks below, which all
                                                        ' end in True. For example, at Ver_10 the button is
                                                        ' enabled.
                                                        If CheckTableObjName(TableObj, "WaterOnDemand", Nothing) Then
                                                            Select Case m_objTablesConfigurator.MemoryVersion
                                                                Case Is >= Memory_Version.Ver_11
                                                                    If m_enumControllerType = ControllerType.PlatinumPro_AC2000 Or m_enumControllerType = ControllerType.PlatinumPro_AC2000_Pigs Then
                                                                        Return False
                                                                    End If
                                                            End Select
                                                        End If


                                                        ' From here down every branch returns True. A listed
                                                        ' table not caught by an earlier check, including
                                                        ' WaterOnDemand in the fall-through case, is
                                                        ' enabled.
                                                        If CheckTableObjName(TableObj, "AmmoniaTreatment", Nothing) Then
                                                            Return True
                                                        Else
                                                            If CheckTableObjName(TableObj, "BirdCurve", Nothing) Then
                                                                Return True
                                                            Else
                                                                If CheckTableObjName(TableObj, "BirdWeightBroiler", Nothing) Then
                                                                    Return True
                                                                Else
                                                                    If CheckTableObjName(TableObj, "FeedMixingFilling", Nothing) Then
                                                                        Return True
                                                                    Else
                                                                        Return True
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If

                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Else
            ' The only False for a table name not listed as having a set point.
            Return False
        End If
    End Function

    ''' <summary>
    ''' Maps the current Device-menu table to its set-point table in SetTableObj. Several source
    ''' tables share one target: three WaterAndFeed variants map to "WaterAndFeed", and six light
    ''' tables map to "Light". A table matching no check leaves SetTableObj unchanged.
    ''' </summary>
    Protected Overrides Sub DeviceMenuTablesSetPointReference()
        ' Both the old and the New ventilation-level tables open the same LevelsOfVentilation set
        ' point.
        If CheckTableObjName(TableObj, "LevelsOfVentilation", Nothing) Or CheckTableObjName(TableObj, "LevelsOfVentilationNew", Nothing) Then
            'LevelsOfVentilation:
            SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "LevelsOfVentilation")

        Else
            If CheckTableObjName(TableObj, "VentAndCurtainLevels", Nothing) Then
                'VentAndCurtainLevels/VentAndCurtainLevelsOri:
                SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "VentAndCurtainLevels")
            Else
                If CheckTableObjName(TableObj, "Fogger", Nothing) Then
                    'Fogger:
                    SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "Fogger")
                Else

                    ' WaterAndFeed, WaterAndFeedNew and WaterAndFeedVer24 are tested separately
                    ' but all produce the WaterAndFeed set-point table.
                    If CheckTableObjName(TableObj, "WaterAndFeed", Nothing) Then
                        'WaterAndFeed/WaterAndFeedOri:
                        SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "WaterAndFeed")
                    Else

                        If CheckTableObjName(TableObj, "WaterAndFeedNew", Nothing) Then
                            'WaterAndFeedNew:
                            SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "WaterAndFeed")
                        Else

                            If CheckTableObjName(TableObj, "WaterAndFeedVer24", Nothing) Then
                                SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "WaterAndFeed")

                            Else
                                ' The light tables are matched by type with TypeOf rather than by
                                ' name, one pair per generation: the 406 tables, New and Ver24.
                                ' Every pair opens the Light set point.
                                If TypeOf TableObj Is Controller_406_Tables.LightForFeedDays Or TypeOf TableObj Is Controller_406_Tables.LightForNoFeedDays Then
                                    'LightForNoFeedDays/LightForFeedDays:
                                    SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "Light")
                                Else

                                    If TypeOf TableObj Is LightForFeedDaysNew Or TypeOf TableObj Is LightForNoFeedDaysNew Then
                                        'LightForNoFeedDaysNew/LightForFeedDaysNew
                                        SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "Light")
                                    Else
                                        If TypeOf TableObj Is LightForFeedDaysVer24 Or TypeOf TableObj Is LightForNoFeedDaysVer24 Then
                                            'LightForNoFeedDays24/LightForFeedDays24
                                            SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "Light")
                                        Else

                                            If CheckTableObjName(TableObj, "CoolPad", Nothing) Then
                                                'CoolPad:
                                                SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "CoolPad")
                                            Else
                                                If CheckTableObjName(TableObj, "EmergencySetting", Nothing) Then
                                                    'EmergencySetting:
                                                    SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "EmergencySetting")
                                                Else

                                                    ' Some set-point tables, from here on, are created
                                                    ' directly as PlatinumPro Sys_ objects instead of
                                                    ' through the factory.
                                                    If CheckTableObjName(TableObj, "StirFanProgram", Nothing) Then
                                                        'StirFanProgram:
                                                        SetTableObj = New PlatinumPro.Sys_StirFanProgram
                                                    Else
                                                        If CheckTableObjName(TableObj, "NaturalProgram", Nothing) Then
                                                            'NaturalProgram/NaturalProgramBroiler:
                                                            SetTableObj = New PlatinumPro.Sys_NaturalProgram
                                                        Else

                                                            ' WaterOnDemand gets its own set point only from
                                                            ' memory Ver_11 up, and then leaves at once. Below
                                                            ' Ver_11 the method carries on with the NestsVer24
                                                            ' and later checks.
                                                            If CheckTableObjName(TableObj, "WaterOnDemand", Nothing) Then
                                                                Select Case m_objTablesConfigurator.MemoryVersion
                                                                    Case Is >= Memory_Version.Ver_11
                                                                        SetTableObj = New PlatinumPro.Sys_WaterOnDemand
                                                                        Exit Sub
                                                                End Select
                                                            End If
                                                            If CheckTableObjName(TableObj, "NestsVer24", Nothing) Then
                                                                'NestsVer24:
                                                                SetTableObj = New PlatinumPro.Sys_Nest
                                                            Else
                                                                ' FeedScaleProgram and FeedMixingFilling both open
                                                                ' the FeedScaleProgram set point.
                                                                ' FeedScaleProgram_Mem23 has its own table.
                                                                If CheckTableObjName(TableObj, "FeedScaleProgram", Nothing) Then
                                                                    'FeedScaleProgram/FeedScaleProgramBroiler:
                                                                    SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "FeedScaleProgram")


                                                                Else
                                                                    If CheckTableObjName(TableObj, "FeedScaleProgram_Mem23", Nothing) Then
                                                                        'FeedScaleProgram_Mem23:
                                                                        SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "FeedScaleProgram_Mem23")

                                                                    Else

                                                                        If CheckTableObjName(TableObj, "FeedMixingFilling", Nothing) Then
                                                                            'FeedMixingFilling:
                                                                            SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "FeedScaleProgram")
                                                                        Else

                                                                            ' The standard variable-speed fan levels map to
                                                                            ' Sys_STDVar_Speed.
                                                                            If CheckTableObjName(TableObj, "SpeedFanLevelsSTD", Nothing) Then
                                                                                'SpeedFanLevelsSTD:
                                                                                SetTableObj = New PlatinumPro.Sys_STDVar_Speed
                                                                            Else
                                                                                ' TempTimerSetting is the only Device-menu table
                                                                                ' that also fills related objects. Which set is
                                                                                ' added depends on
                                                                                ' m_objTablesConfigurator.MemoryVersion.
                                                                                If CheckTableObjName(TableObj, "TempTimerSetting", Nothing) Then
                                                                                    'TempTimerSetting:
                                                                                    SetTableObj = New PlatinumPro.Sys_TempAndTimerSetting
                                                                                    'Related table = “Radiant Heater”, “Ventilation Power”, “Stir Fan Power CMF\AD”, “Temperature Curve” + The Table itself
                                                                                    Select Case m_objTablesConfigurator.MemoryVersion
                                                                                        ' Ver_1 to Ver_16 get five related objects, ending
                                                                                        ' with the original Sys_VentAndCurtainLevels. These
                                                                                        ' objects are appended to _TableRelatedObjectList,
                                                                                        ' which is not cleared in this method.
                                                                                        Case Memory_Version.Ver_1 To Memory_Version.Ver_16
                                                                                            SetTableObj = New PlatinumPro.Sys_TempAndTimerSetting
                                                                                            _TableRelatedObjectList.Add(New PlatinumPro.Sys_RadiantHeaters)
                                                                                            _TableRelatedObjectList.Add(New PlatinumPro.Sys_VentilationLevels)
                                                                                            _TableRelatedObjectList.Add(New PlatinumPro.Sys_StirFan)
                                                                                            _TableRelatedObjectList.Add(New PlatinumPro.Sys_TemperatureCurve)
                                                                                            _TableRelatedObjectList.Add(New PlatinumPro.Sys_VentAndCurtainLevels)
                                                                                        ' Ver_17 adds the standard curtain table and uses
                                                                                        ' Sys_VentAndCurtainLevelsNew, six related objects
                                                                                        ' in all.
                                                                                        Case Memory_Version.Ver_17
                                                                                            SetTableObj = New PlatinumPro.Sys_TempAndTimerSetting
                                                                                            _TableRelatedObjectList.Add(New PlatinumPro.Sys_TemperatureCurve)
                                                                                            _TableRelatedObjectList.Add(New PlatinumPro.Sys_StirFan)
                                                                                            _TableRelatedObjectList.Add(New PlatinumPro.Sys_RadiantHeaters)
                                                                                            _TableRelatedObjectList.Add(New PlatinumPro.Sys_VentilationLevels)
                                                                                            _TableRelatedObjectList.Add(New PlatinumPro.Sys_STD_Curtain)
                                                                                            _TableRelatedObjectList.Add(New PlatinumPro.Sys_VentAndCurtainLevelsNew)
                                                                                        ' Ver_18 to Ver_23 keep the Ver_17 set but use the
                                                                                        ' Ver5 vent-and-curtain table instead.
                                                                                        Case Memory_Version.Ver_18 To Memory_Version.Ver_23
                                                                                            SetTableObj = New PlatinumPro.Sys_TempAndTimerSetting
                                                                                            _TableRelatedObjectList.Add(New PlatinumPro.Sys_TemperatureCurve)
                                                                                            _TableRelatedObjectList.Add(New PlatinumPro.Sys_StirFan)
                                                                                            _TableRelatedObjectList.Add(New PlatinumPro.Sys_RadiantHeaters)
                                                                                            _TableRelatedObjectList.Add(New PlatinumPro.Sys_VentilationLevels)
                                                                                            _TableRelatedObjectList.Add(New PlatinumPro.Sys_STD_Curtain)
                                                                                            _TableRelatedObjectList.Add(New PlatinumPro.Sys_VentAndCurtainLevelsTableVer5)
                                                                                        ' Case Else takes every MemoryVersion not listed
                                                                                        ' above, including Ver_24, and uses the Ver7
                                                                                        ' vent-and-curtain table.
                                                                                        Case Else
                                                                                            'Ver_24
                                                                                            SetTableObj = New PlatinumPro.Sys_TempAndTimerSetting
                                                                                            _TableRelatedObjectList.Add(New PlatinumPro.Sys_TemperatureCurve)
                                                                                            _TableRelatedObjectList.Add(New PlatinumPro.Sys_StirFan)
                                                                                            _TableRelatedObjectList.Add(New PlatinumPro.Sys_RadiantHeaters)
                                                                                            _TableRelatedObjectList.Add(New PlatinumPro.Sys_VentilationLevels)
                                                                                            _TableRelatedObjectList.Add(New PlatinumPro.Sys_STD_Curtain)
                                                                                            _TableRelatedObjectList.Add(New PlatinumPro.Sys_VentAndCurtainLevelsTableVer7)

                                                                                    End Select
                                                                                Else

                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the Management-menu set point. FeedInventory also gets a FeedQuantityUpdate related
    ''' object. Any other table leaves SetTableObj unchanged.
    ''' </summary>
    Protected Overrides Sub ManagementMenuTablesSetPointReference()
        If CheckTableObjName(TableObj, "FeedInventory", Nothing) Then
            'FeedInventory:
            SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "FeedInventory")
            ' This is appended to whatever _TableRelatedObjectList already holds.
            _TableRelatedObjectList.Add(New Ralsator.FeedQuantityUpdate)
        Else
            ' AlarmSetting needs no related objects.
            If CheckTableObjName(TableObj, "AlarmSetting", Nothing) Then
                'AlarmSetting:
                SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "AlarmSetting")
            Else

            End If

        End If
    End Sub

    ''' <summary>
    ''' Sets the Service-menu set point for NippleFlush or FeederAndDrinkers. Any other table leaves
    ''' SetTableObj unchanged.
    ''' </summary>
    Protected Overrides Sub ServiceMenuTablesSetPointReference()
        If CheckTableObjName(TableObj, "NippleFlush", Nothing) Then
            'NippleFlush:
            SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "NippleFlush")
        Else
            If CheckTableObjName(TableObj, "FeederAndDrinkers", Nothing) Then
                'FeederAndDrinkers:
                SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "FeederAndDrinkers")
            Else

            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the Control-menu set point. After the first three checks, the MinMaxLevel test and the
    ''' next chain both run in sequence. Some tables, such as TemperatureCurve and StaticPressure,
    ''' also append related objects.
    ''' </summary>
    Protected Overrides Sub ControlMenuTablesSetPointReference()
        If CheckTableObjName(TableObj, "HumidityTreatment", Nothing) Then
            'HumidityTreatment:
            SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "HumidityTreatment")
        Else
            If CheckTableObjName(TableObj, "MinimumVentTimer", Nothing) Then
                'MinimumVentTimer:
                SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "MinimumVentTimer")
            Else
                If CheckTableObjName(TableObj, "CO2Treatment", Nothing) Then
                    'CO2Treatment:
                    SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "CO2Treatment")
                Else
                    ' For MinMaxLevel the target depends on LevelControl: SoftMinimum gives the
                    ' SoftMin table and ByWeight gives the ByWeight table. Any other setting
                    ' leaves SetTableObj unchanged, which matches the button being disabled in
                    ' that case.
                    If CheckTableObjName(TableObj, "MinMaxLevel", Nothing) Then
                        'MinMaxLevel
                        If m_objProgramConfigData.LevelControl = LevelControl.SoftMinimum Then
                            'ventilation level program is selected
                            SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "SoftMin")
                        ElseIf m_objProgramConfigData.LevelControl = LevelControl.ByWeight Then
                            'by weight is selected
                            SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "ByWeight")
                        End If
                    End If

                    ' Reached for every table the first three checks did not match, including
                    ' MinMaxLevel, so the checks below also run after a MinMaxLevel match.
                    If CheckTableObjName(TableObj, "HumidityTreatment", Nothing) Then
                        'HumidityTreatment:
                        SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "HumidityTreatment")
                    Else
                        If CheckTableObjName(TableObj, "EggRoom", Nothing) Then
                            'EggRoom:
                            SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "EggRoom")
                        Else
                            ' TemperatureCurve always gets two heater related objects. More are
                            ' added by controller memory version and type.
                            If CheckTableObjName(TableObj, "TemperatureCurve", Nothing) Then
                                'TemperatureCurve:
                                SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "TemperatureCurve")
                                'Related table = Radiant Heaters Level Program
                                _TableRelatedObjectList.Add(New PlatinumPro.Sys_RadiantHeaters)
                                _TableRelatedObjectList.Add(New PlatinumPro.Sys_VariabletHeaters)

                                ' Uses the integer m_intControllerMemoryVersion, not the
                                ' configurator's MemoryVersion. The floor heater is added only at
                                ' version 8 or above on an AC2000 controller type.
                                If m_intControllerMemoryVersion >= 8 And (m_enumControllerType = ControllerType.PlatinumPro_AC2000 Or m_enumControllerType = ControllerType.PlatinumPro_AC2000_Pigs) Then
                                    _TableRelatedObjectList.Add(New PlatinumPro.Sys_FloorHeater)
                                End If
                                ' Cycle heaters are added at version 11 or above on any controller
                                ' type. For example, an AC2000 at version 11 gets four related
                                ' objects, while another type at version 9 gets two.
                                If m_intControllerMemoryVersion >= 11 Then
                                    _TableRelatedObjectList.Add(New PlatinumPro.Sys_CycleHeaters)
                                End If

                            Else

                                ' StaticPressure also carries the ventilation levels as a related
                                ' object.
                                If CheckTableObjName(TableObj, "StaticPressure", Nothing) Then
                                    'StaticPressure:
                                    SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "StaticPressure")

                                    _TableRelatedObjectList.Add(New PlatinumPro.Sys_VentilationLevels)
                                Else

                                    ' AmmoniaTreatment needs no related objects, and a table
                                    ' matching none of these checks leaves SetTableObj unchanged.
                                    If CheckTableObjName(TableObj, "AmmoniaTreatment", Nothing) Then
                                        'AmmoniaTreatment:
                                        SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "AmmoniaTreatment")
                                    Else

                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the Install-menu set point for AnalogOutput or CurtainSetup. Any other table leaves
    ''' SetTableObj unchanged.
    ''' </summary>
    Protected Overrides Sub InstallMenuTablesSetPointReference()
        If CheckTableObjName(TableObj, "AnalogOutput", Nothing) Then
            'AnalogOutput:
            SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "AnalogOutput")
        Else
            ' This method does not apply the vent-mode and memory-version rules that
            ' EnableDisableTablesSetpointBtn uses for CurtainSetup.
            If CheckTableObjName(TableObj, "CurtainSetup", Nothing) Then
                'CurtainSetup:
                SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "CurtainSetup")
            Else

            End If
        End If
    End Sub

    ''' <summary>
    ''' Sets the Scale-menu set point. Any other table leaves SetTableObj unchanged.
    ''' </summary>
    Protected Overrides Sub ScaleMenuTablesSetPointReference()
        If CheckTableObjName(TableObj, "GlobalSetting", Nothing) Then
            'GlobalSetting:
            SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "GlobalSetting")
        Else
            ' BirdCurve needs no related objects.
            If CheckTableObjName(TableObj, "BirdCurve", Nothing) Then
                'BirdCurve:
                SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "BirdCurve")
            Else
                ' The Broiler and Breeder bird-weight tables share one BirdWeight set point. The
                ' bird-scale settings below keep a separate table for each kind.
                If CheckTableObjName(TableObj, "BirdWeightBroiler", Nothing) Then
                    'BirdWeightBroiler:
                    SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "BirdWeight")
                Else
                    If CheckTableObjName(TableObj, "BirdWeightBreeder", Nothing) Then
                        'BirdWeightBreeder:
                        SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "BirdWeight")

                    Else
                        ' The Broiler bird-scale settings open their own set-point table.
                        If CheckTableObjName(TableObj, "BirdScaleSettingBroiler", Nothing) Then
                            'Bird Scale - "BirdScaleSettingBroiler:
                            SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "BirdScaleSettingBroiler")
                        Else
                            ' The Breeder bird-scale settings open their own set-point table.
                            If CheckTableObjName(TableObj, "BirdScaleSettingBreeder", Nothing) Then
                                'Bird Scale - "BirdScaleSettingBreeder:
                                SetTableObj = m_objTablesFactory.CreateTable("SET POINT", "BirdScaleSettingBreeder")
                            Else

                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Sub
End Class
