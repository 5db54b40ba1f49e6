''' <summary>
''' Tests for the Platinum Pro tables: the factory that maps menu keys to table objects by
''' controller type and version, single tables read from hex buffers into grids and packed back, the
''' configurator's signatures and card counts, and two tests that drive frmMain itself. Table tests
''' follow one order: ConvertSettingHexStringToByteBuffer, CopyData toward the PC, then
''' SetRowsAndColsNum, AddRowsAndColumnsToDatatable and ConvertDataFromStructureToDataTable to fill
''' a grid; sending runs UpdateStruct, CopyData toward the controller and
''' ConvertTableBufferToHexString. Each buffer in these tests begins with a "00" header byte.
''' GroupsManager and the factory sweep change shared folders in DalnoMex.modConsts, so they alter
''' state that later tests see.
''' </summary>
Public Class PlatinumProTests

    ''' <summary>
    ''' The preference fields the Platinum Pro tables take by name.
    ''' </summary>
    Public Class PlatinumPreferences
        Public PlatinumType As DalnoMex.ControllerType
        Public MemoryVersion As Short
        ''' <summary>
        ''' Holds a DalnoMex.LevelControl value as an Integer; MinMaxLevel.CreateTable chooses its
        ''' table class from it.
        ''' </summary>
        Public LevelControl As Integer
        Public Configurator As ControllerConfiguration.clsControllerConfiguratorManager
        Public LangCollection As New DalnoMex.LanguageCollection
        ''' <summary>
        ''' Stays Nothing unless a test sets it, as the feed inventory and variable speed fan tests
        ''' do.
        ''' </summary>
        Public DevicesGroupsManager As Global.DevicesGroupsManager.cDevicesGroupsManager
    End Class

    ''' <summary>
    ''' The preferences of a table read at version 1.
    ''' </summary>
    Public Class Version1Preferences
        Inherits PlatinumPreferences
        ''' <summary>
        ''' Shadows nothing in the base class; it only adds the table version field, so the base
        ''' preferences stay usable for tables that take no version.
        ''' </summary>
        Public Table_Version As Integer = 1
    End Class

    ''' <summary>
    ''' A groups manager of one output group, GroupName, of Most devices, the first Connected of them on relays.
    ''' </summary>
    Friend Shared Function GroupsManager(ByVal GroupName As String, ByVal Most As Short, ByVal Connected As Short) As Global.DevicesGroupsManager.cDevicesGroupsManager
        ' A new GUID per call gives each manager its own folder, so Groups.db files written by
        ' earlier calls or tests are never reused.
        Dim strRoot As String = Path.Combine(Path.GetTempPath, "PlatinumProTests" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(strRoot)
        ' Both global folders point at the new root, and nothing here restores them, so later code
        ' that reads DBFolder or SettingFolder sees this folder.
        DalnoMex.modConsts.DBFolder = strRoot
        DalnoMex.modConsts.SettingFolder = strRoot
        ' The XML declares one output group under ID 40 and no input groups; the definition map
        ' added below uses the same ID 40 to give that group its device count and relay type.
        File.WriteAllText(strRoot & "Groups.db", "<Groups><OutputDevicesGroups><Group><GroupName>" & GroupName & "</GroupName><DisplayOutsideLayoutScreen>true</DisplayOutsideLayoutScreen><GroupID>40</GroupID></Group></OutputDevicesGroups><InputDevicesGroups /></Groups>")
        Dim objManager As New Global.DevicesGroupsManager.cDevicesGroupsManager(DalnoMex.ControllerType.NONE, "A", New DalnoMex.ControllerInfo, strRoot, "Groups.db", "S1")
        Dim objGroups As New DalnoMex.DevicesGroup
        objGroups.OutputDevicesGroupMap.Add(New DalnoMex.DeviceGroupDefinition With {.GroupID = 40, .MaxDevicesForGroup = Most, .DeviceTypeForOutputIs = DalnoMex.OutputDeviceTypeIs.IS_RELAY})
        ' Loading must succeed before devices can be connected; a failure stops the test here
        ' instead of later, at a less telling place.
        Assert.True(objManager.LoadDevicesGroupsDefinition(objGroups, New List(Of List(Of String))))
        ' Devices are numbered from 1; with Connected at 0 the loop body never runs and the group
        ' has no connected devices.
        For intDevice As Short = 1 To Connected
            objManager.ConnectDevice(GroupName, intDevice, New DalnoMex.DeviceConfigData With {.CardKind = DalnoMex.CARD_KIND.RELAY_CARD})
        Next
        Return objManager
    End Function

    Private Function MenuKeys(ByVal objFactory As PlatinumPro.PlatinumProTableFactory) As List(Of String)
        ' Reads the factory's private menu list by reflection; if the field were renamed, GetField
        ' would return Nothing and the next line would throw a NullReferenceException.
        Dim objField = GetType(PlatinumPro.PlatinumProTableFactory).GetField("m_objTablesMenusFunctions", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' Copies the keys into a new list, so the caller can iterate while CreateTable runs
        ' without walking the factory's own collection.
        Return New List(Of String)(CType(objField.GetValue(objFactory), SortedList(Of String, Action)).Keys)
    End Function

    <Fact>
    Public Sub FactoryCreatesTheTableOfEveryMenuKeyForEveryModelAndVersion()
        Dim listFailures As New List(Of String)
        ' The fan tables load their icons from the skin folder; the build ships blank ones.
        Dim strSkinFolder As String = DalnoMex.modConsts.SkinFolder
        ' The trailing backslash matters because the folder is used as a prefix; the old value is
        ' saved above and put back after the loops.
        DalnoMex.modConsts.SkinFolder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Skins") & "\"
        ' Distinct drops enum members that share a value, so each numeric controller type is built
        ' once.
        For Each enumType As DalnoMex.ControllerType In [Enum].GetValues(GetType(DalnoMex.ControllerType)).Cast(Of DalnoMex.ControllerType).Distinct
            ' The same integer is cast to both Memory_Version and TableVersion below, so each pass
            ' pairs a program configuration and a factory of the same version.
            For Each intVersion As Integer In {0, 3, 7, 11, 15, 16, 17, 18, 20, 22, 23, 24, 30}
                For Each boolAdvanceFeed As Boolean In {False, True}
                    Dim objConfig As New DalnoMex.cProgramConfigData(CType(intVersion, DalnoMex.Memory_Version))
                    ' Both settings of AdvanceFeed are tried, because the factory is given this
                    ' configuration and may register different menu keys for each.
                    objConfig.AdvanceFeed = boolAdvanceFeed
                    ' As CyroTix cControl_PlatinumPro.ConfigurationLoad.vb:51 makes it.
                    Dim objFactory As New PlatinumPro.PlatinumProTableFactory(enumType, CType(intVersion, DalnoMex.TableVersion), objConfig)
                    For Each strKey As String In MenuKeys(objFactory)
                        ' The menu is the text between the opening character and the first "]"; it
                        ' is lowercased below, while FactoryPicksTheTableByModelAndVersion passes
                        ' menus in capitals, so both spellings are expected to resolve.
                        Dim strMenu As String = strKey.Substring(1, strKey.IndexOf("]") - 1)
                        Try
                            ' The table name is everything after the first "->"; only an exception
                            ' counts as a failure, so a Nothing return passes.
                            objFactory.CreateTable(strMenu.ToLower, strKey.Substring(strKey.IndexOf("->") + 2))
                        Catch ex As Exception
                            ' Each failure is recorded as type/version/key: exception, and the
                            ' loop goes on, so a single run reports every failing combination.
                            listFailures.Add(enumType.ToString & "/" & intVersion & "/" & strKey & ": " & ex.GetType.Name & " " & ex.Message)
                        End Try
                    Next
                Next
            Next
        Next
        DalnoMex.modConsts.SkinFolder = strSkinFolder
        ' The thousands of tables' icons and image lists are finalized now, not while the next test draws.
        GC.Collect()
        GC.WaitForPendingFinalizers()
        ' The message drops everything up to the second "/", so "AP01/17/key: error" becomes "key:
        ' error"; Distinct then merges the same failure across models and versions, and at most 40
        ' lines are shown.
        Assert.True(listFailures.Count = 0, String.Join(vbLf, listFailures.Select(Function(x) x.Substring(x.IndexOf("/"c, x.IndexOf("/"c) + 1) + 1)).Distinct.Take(40)))
    End Sub

    <Fact>
    Public Sub FactoryPicksTheTableByModelAndVersion()
        Dim objConfig As New DalnoMex.cProgramConfigData(CType(17, DalnoMex.Memory_Version))
        Dim objSTD As New PlatinumPro.PlatinumProTableFactory(DalnoMex.ControllerType.Platinum_Pro_STD, DalnoMex.TableVersion.Ver_17, objConfig)
        Dim objPro As New PlatinumPro.PlatinumProTableFactory(DalnoMex.ControllerType.Platinum_Pro, DalnoMex.TableVersion.Ver_24, objConfig)
        ' The Platinum_Pro factory at Ver_24 is expected to register exactly 158 menu keys; adding
        ' or removing an entry changes this count.
        Assert.Equal(158, MenuKeys(objPro).Count)
        ' The same menu and name give a different class on the STD model than on the Pro, so the
        ' choice rests on the controller type passed to the factory.
        Assert.IsType(Of PlatinumPro.StaticPressure_Standatd)(objSTD.CreateTable("CONTROL", "Static Pressure"))
        Assert.IsType(Of PlatinumPro.StaticPressure_Precision)(objPro.CreateTable("CONTROL", "Static Pressure"))
        Assert.IsType(Of PlatinumPro.Sys_VentAndCurtainLevelsTableVer7)(objPro.CreateTable("SET POINT", "VentAndCurtainLevels"))
        ' An unknown name returns Nothing rather than throwing.
        Assert.Null(objPro.CreateTable("CONTROL", "No Such Table"))
        ' AC2000 models register the curtain entry under another name.
        Dim objAC As New PlatinumPro.PlatinumProTableFactory(DalnoMex.ControllerType.Platinum_AC2000, DalnoMex.TableVersion.Ver_17, objConfig)
        Assert.NotNull(objAC.CreateTable("INSTALLATION", "Vent/Curtain Setup"))
        ' On AC2000 the plain "Curtain Setup" name is not registered, so lookups must use the
        ' exact key.
        Assert.Null(objAC.CreateTable("INSTALLATION", "Curtain Setup"))
    End Sub

    <Fact>
    Public Sub ControlModeCreatesThePigOrBroilerTableByName()
        Dim objPrefs As New PlatinumPreferences With {.PlatinumType = DalnoMex.ControllerType.Platinum_pig, .MemoryVersion = 20}
        Dim objTable = New PlatinumPro.ControlMode().CreateTable(objPrefs)
        Assert.IsType(Of PlatinumPro.ControlModePigs)(objTable)
        ' The pig table is expected to keep the MemoryVersion from the preferences it was created
        ' with.
        Assert.Equal(CShort(20), CType(objTable, PlatinumPro.ControlModePigs).MemoryVersion)
        objPrefs.PlatinumType = DalnoMex.ControllerType.Platinum_Pro
        Assert.IsType(Of PlatinumPro.ControlModeBroiler)(New PlatinumPro.ControlMode().CreateTable(objPrefs))
    End Sub

    <Fact>
    Public Sub ControlModePigsShowsTheLevelControlRead()
        ' House mode, temperature curve, minimum, natural and tunnel ventilation, level control by
        ' time (1), heat mode, empty house, heat cycle.
        Dim objPrefs As New PlatinumPreferences With {.PlatinumType = DalnoMex.ControllerType.Platinum_pig, .MemoryVersion = 20}
        ' Each entry is "key suffix, space, English text": the first word completes the language
        ' key, and the rest after the first space is the text to show.
        For Each strWord As String In {"ByDays By days", "ByTime By time", "SoftMin Soft minimum"}
            Dim objWord As New DalnoMex.ControllerLanguage(DalnoMex.Lang.ENGLISH)
            objWord.key = "LevelControl" & strWord.Split(" "c)(0)
            ' The English text goes in the second slot, after an empty first one.
            objWord.KeyLanguagesStr.AddRange({"", strWord.Substring(strWord.IndexOf(" ") + 1)})
            objPrefs.LangCollection.Add(objWord, objWord.key)
        Next
        Dim objTable = New PlatinumPro.ControlMode().CreateTable(objPrefs)
        ' Nine data bytes follow the header; the sixth of them is 1, the level control by time,
        ' and all others are 0.
        objTable.ConvertSettingHexStringToByteBuffer("00" & "000000000001000000")
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        ' Row 2 of the grid shows the level control; the comparison ignores case, so the test does
        ' not depend on how the language text is capitalized.
        Assert.Equal("By time", CStr(objGrid(2, 1)), ignoreCase:=True)

        ' Set from the display: the level control shown is one of its choices and is sent back.
        Dim objDisplay As DalnoMex.datagridDisplay = DisplayOf(objGrid)
        ' The display is prepared from the table before UpdateStruct reads the grid together with
        ' that display.
        objTable.PrepareGridForDisplay(objDisplay)
        objTable.UpdateStruct(objGrid, objDisplay)
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        ' Unedited, the packed buffer must equal the one read, byte for byte, so the shown choice
        ' text maps back to 1.
        Assert.Equal("00" & "000000000001000000", objTable.ConvertTableBufferToHexString)
    End Sub

    <Fact>
    Public Sub MinMaxLevelCreatesTheTableOfTheLevelControl()
        ' The configurator gets a version-20 program configuration before any MinMaxLevel table is
        ' created from these preferences.
        Dim objConfigurator = Configurator(Path.GetTempPath, "P")
        objConfigurator.UpdateConfiguration(DalnoMex.ConfigurationType.Program, New DalnoMex.cProgramConfigData(CType(20, DalnoMex.Memory_Version)))
        Dim objPrefs As New PlatinumPreferences With {.LevelControl = DalnoMex.LevelControl.CM_ByTime, .Configurator = objConfigurator}
        ' Each LevelControl value gives its own class; only the type of the created table is
        ' checked, not its contents.
        Assert.IsType(Of PlatinumPro.MinMaxLevelByTime)(New PlatinumPro.MinMaxLevel().CreateTable(objPrefs))
        objPrefs.LevelControl = DalnoMex.LevelControl.CM_ByWeight
        Assert.IsType(Of PlatinumPro.MinMaxLevelWeight)(New PlatinumPro.MinMaxLevel().CreateTable(objPrefs))
        objPrefs.LevelControl = DalnoMex.LevelControl.CM_ByDay
        Assert.IsType(Of PlatinumPro.MinMaxLevelDay)(New PlatinumPro.MinMaxLevel().CreateTable(objPrefs))
    End Sub

    <Fact>
    Public Sub FeedInventoryOfATwoSiloModelAtVersion22ReadsRecordsOfEightSilos()
        ' A record is a date and eight silos (Singles): record 1 holds 1000 and 2000 in silos 1 and
        ' 2, record 2 holds 300 and 400; then eight totals and the active bin.
        Dim objConfigurator = Configurator(Path.GetTempPath, "P")
        ' The program configuration is set to version 22, matching the MemoryVersion given in the
        ' preferences below.
        objConfigurator.UpdateConfiguration(DalnoMex.ConfigurationType.Program, New DalnoMex.cProgramConfigData(CType(22, DalnoMex.Memory_Version)))
        Dim objPrefs As New PlatinumPreferences With {.PlatinumType = DalnoMex.ControllerType.AP01, .MemoryVersion = 22, .Configurator = objConfigurator,
            .DevicesGroupsManager = New Global.DevicesGroupsManager.cDevicesGroupsManager(DalnoMex.ControllerType.AP01, "A", New DalnoMex.ControllerInfo, Path.GetTempPath, "None.db", "S1")}
        Dim objTable As New PlatinumPro.FeedInventoryNew
        ' FeedInventoryNew is initialized with a second argument, a list holding a WeekOfFlock
        ' table.
        objTable.InitializeTable(objPrefs, New List(Of Object) From {New PlatinumPro.WeekOfFlock})
        ' 48 hex digits are six Singles, the silos 3 to 8 left at zero in each record, so a record
        ' is a 4-digit date plus 8 × 8 digits, 68 in all.
        Dim strSixSilos As String = New String("0"c, 48)
        ' After the header come one all-zero record, the two filled records, 97 more zero records
        ' and a 72-digit tail: 64 digits for the eight totals plus 8 for the active bin.
        objTable.ConvertSettingHexStringToByteBuffer("00" & New String("0"c, 68) & "0000" & "00007A44" & "0000FA44" & strSixSilos & "0000" & "00009643" & "0000C843" & strSixSilos & New String("0"c, 97 * 68 + 72))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        ' Grid row 0 shows the record that follows the leading zero record; columns 2 and 3 hold
        ' silos 1 and 2.
        Assert.Equal({1000.0, 2000.0, 300.0, 400.0}, {objGrid(0, 2), objGrid(0, 3), objGrid(1, 2), objGrid(1, 3)}.Select(Function(o) CDbl(o)))
    End Sub

    <Fact>
    Public Sub VariableSpeedFanLevelsKeepEachSlotOfARecordWithTwoUnassignedFans()
        ' Two variable speed fans; both slots hold code 0 (no fan), speed 30 and 40 at level 1.
        Dim objTable As New PlatinumPro.SpeedFanLevels
        ' Two fans are declared and both are connected on relays, so the table has two fan slots
        ' per level.
        objTable.InitializeTable(New Version1Preferences With {.DevicesGroupsManager = GroupsManager("VariableSpeedFan", 2, 2)})
        ' Each record is 68 hex digits: an 8-digit code of 0, a speed byte (30 or 40), then 58
        ' zero digits.
        Dim strRecords As String = "00000000" & "1E" & New String("0"c, 58) & "00000000" & "28" & New String("0"c, 58)
        objTable.ConvertSettingHexStringToByteBuffer("00" & strRecords)
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        ' No grid is used: the read values are packed back directly, so only the table's unpack
        ' and pack are checked.
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        ' Spaces in the packed hex string are removed before comparing.
        Assert.Equal("00" & strRecords, objTable.ConvertTableBufferToHexString.Replace(" ", ""))
    End Sub

    <Fact>
    Public Sub RadiantHeatersSetPointUnpacksAndPacksItsRecord()
        ' Byte 0 is the header; then ignition time 30, a pad byte, diff 1.5 and high diff 2.25.
        Dim strHex As String = "00" & "1E" & "00" & "0000C03F" & "00001040"
        ' This table is used without InitializeTable; its values are read and written through its
        ' properties and its record field.
        Dim objTable As New PlatinumPro.Sys_RadiantHeaters
        objTable.ConvertSettingHexStringToByteBuffer(strHex)
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Assert.Equal(CByte(30), objTable.Ignition_Rad_Time)
        Assert.Equal(1.5F, objTable.Rad_Diff)
        ' High_Rad_Diff is read from the record field and written below through a property, so
        ' both reach the same stored value.
        Assert.Equal(2.25F, objTable.m_structRadiantHeaters.High_Rad_Diff)
        objTable.High_Rad_Diff = 4
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        ' Only the first 22 digits, the 11 bytes of the record, are compared, uppercased so the
        ' test does not depend on the letter case of the hex text.
        Assert.Equal("001E000000C03F00008040", objTable.ConvertTableBufferToHexString.Replace(" ", "").Substring(0, 22).ToUpper)
    End Sub

    <Fact>
    Public Sub FailSaveShowsTheStatesOfTheLatestRead()
        Dim objTable As New PlatinumPro.FailSave
        objTable.InitializeTable(New PlatinumProAlarmTests.AlarmPreferences)
        ' The first read sets the high temperature state to 1; the second read below must replace
        ' it.
        objTable.ConvertSettingHexStringToByteBuffer("00" & "010000000000")
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        ' Read again: high temperature off, AUX on.
        objTable.ConvertSettingHexStringToByteBuffer("00" & "000000000001")
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        ' Row 0 is the high temperature state and row 5 the AUX state; the two values show the
        ' second buffer replaced the first.
        Assert.Equal("0", CStr(objGrid(0, 1)))
        Assert.Equal("1", CStr(objGrid(5, 1)))
    End Sub

    Private Function Configurator(ByVal strFolder As String, ByVal strProgram As String) As ControllerConfiguration.clsControllerConfiguratorManager
        ' Controller ID 3 and fixed farm and site names; only the folder and the program name vary
        ' between calls.
        Dim objInfo As New DalnoMex.ControllerInfo With {.ControllerID = 3}
        Return New ControllerConfiguration.clsControllerConfiguratorManager(strFolder, "Farm", objInfo, "S1", strProgram, "M1")
    End Function

    <Fact>
    Public Sub ConfiguratorSeesASignatureChangeUntilItIsSaved()
        ' A fresh folder means no saved signature exists, so the first configurator must see a
        ' change.
        Dim strFolder As String = Path.Combine(Path.GetTempPath, "PlatinumProTests" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(strFolder)
        Try
            Dim objFirst = Configurator(strFolder, "P1")
            Assert.True(objFirst.SignatureHasChanged(DalnoMex.SignatureType.Program))
            objFirst.SaveSignature(DalnoMex.SignatureType.Program)
            ' Started again, the configurator takes the saved signature as unchanged once it holds the configuration.
            Dim objSecond = Configurator(strFolder, "P1")
            ' A new instance on the same folder still reports a change right after a save, until
            ' it is given a configuration.
            Assert.True(objSecond.SignatureHasChanged(DalnoMex.SignatureType.Program))
            objSecond.UpdateConfiguration(DalnoMex.ConfigurationType.Program, New DalnoMex.cProgramConfigData(CType(20, DalnoMex.Memory_Version)))
            Assert.False(objSecond.SignatureHasChanged(DalnoMex.SignatureType.Program))
            ' The saved signature belongs to program P1, so another program name reports a change.
            Assert.True(Configurator(strFolder, "P2").SignatureHasChanged(DalnoMex.SignatureType.Program))
            ' IoMap signatures are tracked apart from Program ones; saving the program signature
            ' leaves IoMap reported as changed.
            Assert.True(Configurator(strFolder, "P1").SignatureHasChanged(DalnoMex.SignatureType.IoMap))
        Finally
            ' Deleted recursively in Finally, so the folder goes even when an assertion fails.
            Directory.Delete(strFolder, True)
        End Try
    End Sub

    <Fact>
    Public Sub ConfiguratorCountsCardsAndChannelsOfTheHardware()
        Dim objHardware As New DalnoMex.CardsConfigData
        ' First card: slot 2, 8 relays from absolute channel 1, so channels 1 to 8.
        objHardware.Add(New DalnoMex.CardAttribute With {.CardKind = DalnoMex.CARD_KIND.RELAY_CARD, .CardSlotNumber = 2, .CardTotalChannels = 8, .CardFirstAbsChannel = 1, .CardSubType = DalnoMex.RelayCardType.NO})
        ' Second card: slot 5, 4 relays from absolute channel 9, so channels 9 to 12.
        objHardware.Add(New DalnoMex.CardAttribute With {.CardKind = DalnoMex.CARD_KIND.RELAY_CARD, .CardSlotNumber = 5, .CardTotalChannels = 4, .CardFirstAbsChannel = 9, .CardSubType = DalnoMex.RelayCardType.WINCH})
        Dim objManager = Configurator(Path.GetTempPath, "P")
        ' With no hardware configuration yet, no relay card exists.
        Assert.False(objManager.CardExist(DalnoMex.CARD_KIND.RELAY_CARD))
        objManager.UpdateConfiguration(DalnoMex.ConfigurationType.Hardware, objHardware)
        Assert.Equal(2, objManager.TotalCards(DalnoMex.CARD_KIND.RELAY_CARD))
        Assert.Equal(12, objManager.TotalRelays)
        ' Absolute channel 9 falls in the second card's range 9 to 12, so its slot is 5.
        Assert.Equal(5, objManager.CardSlotNumber(DalnoMex.CARD_KIND.RELAY_CARD, 9))
        ' A kind's channels count from 1 (as the cards command 230 is read): relay 9 is the second card's first.
        Assert.Equal(1, objManager.ActualChannelNumber(DalnoMex.CARD_KIND.RELAY_CARD, 9))
        Assert.Equal(DalnoMex.RelayCardType.WINCH, objManager.RelayCardTypeBySlotNumber(5))
        ' The last channel is 9 + 4 - 1 = 12, the same as the total of 8 + 4 relays.
        Assert.Equal(12, objManager.LastExistChannelNumber(DalnoMex.CARD_KIND.RELAY_CARD))
    End Sub

    <Fact>
    Public Sub TheSystemParametersShowTheCoolPadHysteresesAndOfferTheSilosToChoose()
        Dim objMain As New CyroTix.frmMain
        Try
            objMain.Show()
            ' Loads the house for this test (251) before the first house in the list is selected
            ' and the menu opened.
            PlatinumMenuTablesTests.ScanHouseFile(251)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "CONTROL", "System Parameters")
            ' The house's cool pad (version 1) holds a temperature hysteresis of 1 and a humidity one of 5.
            Assert.Equal("1.0", PlatinumRelatedTablesTests.Value(objMain, "Cool Temp Hyst"))
            Assert.Equal("5", PlatinumRelatedTablesTests.Value(objMain, "Cool Hum Hyst"))
            ' Its four silos (the feed scale off) are offered by name in the active silo's drop-down.
            Dim objCell = objMain.dgvTable.Rows.Cast(Of System.Windows.Forms.DataGridViewRow).First(Function(r) Convert.ToString(r.Cells(0).Value) = "Active Silo").Cells(1)
            Assert.IsType(Of System.Windows.Forms.DataGridViewComboBoxCell)(objCell)
            ' The drop-down lists "All" first, then one entry per silo, in order.
            Assert.Equal("All|Active Feed Bin1|Active Feed Bin2|Active Feed Bin3|Active Feed Bin4", String.Join("|", CType(objCell, System.Windows.Forms.DataGridViewComboBoxCell).Items.Cast(Of Object)))
            Assert.Equal("All", Convert.ToString(objCell.FormattedValue))
        Finally
            ' Runs in Finally so the scan is disconnected and the form closed even when an
            ' assertion fails.
            CyroTix.modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ASystemParametersSetWithAValueOutOfItsRangeSendsNoneOfTheEdits()
        Dim objMain As New CyroTix.frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(252)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "CONTROL", "System Parameters")
            Dim listRows = objMain.dgvTable.Rows.Cast(Of System.Windows.Forms.DataGridViewRow)
            ' A valid edit, changed in the grid cell, to show it is not sent either.
            listRows.First(Function(r) Convert.ToString(r.Cells(0).Value) = "Target Hyst").Cells(1).Value = "1.5"
            ' An ignition time past its byte's 255 seconds cannot be copied.
            listRows.First(Function(r) Convert.ToString(r.Cells(0).Value) = "Ignition Rad Time").Cells(1).Value = "300"
            objMain.btnSet.PerformClick()
            ' The menu is opened again so the values shown come from the controller after the Set,
            ' not from the edited grid.
            PlatinumMenuTablesTests.OpenMenu(objMain, "CONTROL", "System Parameters")
            ' Both cells show their earlier values, 1.0 and 30, so the out-of-range edit stopped
            ' the whole set.
            Assert.Equal("1.0", PlatinumRelatedTablesTests.Value(objMain, "Target Hyst"))
            Assert.Equal("30", PlatinumRelatedTablesTests.Value(objMain, "Ignition Rad Time"))
        Finally
            CyroTix.modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AWorkRoomFanOnAtItsLowestIsRefusedWhenItsOffWouldFallBelowTheRange()
        ' Every on and off setpoint at 25.0.
        Dim objTable As New PlatinumPro.WorkRoom
        objTable.InitializeTable(New PlatinumProSetPointTests.FoggersPreferences)
        ' Eight Singles after the header, four fans each with an on and an off setpoint.
        objTable.ConvertSettingHexStringToByteBuffer("00" & String.Concat(Enumerable.Repeat("0000C841", 8)))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        Dim listMessages As New List(Of String)
        ' listMessages is expected to gain exactly one entry while the timer runs during
        ' validation.
        Dim objTimer As System.Windows.Forms.Timer = PlatinumMenuTablesTests.CatchMessages(listMessages)
        Try
            objTimer.Start()
            ' Fan 1 on at the lowest 0.2 would take its off, a deadband of 0.2 below, to 0.0.
            objGrid(2, 1) = 0.2
            objTable.ValueValidation(2, 1, objGrid)
            objTimer.Stop()
        Finally
            objTimer.Dispose()
        End Try
        Assert.Single(listMessages)
        ' The refused edit is put back to 25 in the on cell, and the off cell in column 2 keeps
        ' its 25.
        Assert.Equal(25, CDbl(objGrid(2, 1)))
        Assert.Equal(25, CDbl(objGrid(2, 2)))
    End Sub

End Class
