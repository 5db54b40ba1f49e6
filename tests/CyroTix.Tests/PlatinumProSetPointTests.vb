Public Class PlatinumProSetPointTests

    ''' <summary>
    ''' The table preferences fields Sys_Foggers takes by name.
    ''' </summary>
    Public Class FoggersPreferences
        Public Table_Version As Integer = 1
        Public LangCollection As New DalnoMex.LanguageCollection
    End Class

    ' Version 1 layout after the unused byte 0: min level, max level (bytes), temperature and
    ' humidity hystereses (Single).
    Private Const FOGGERS_READ As String = "00" & "03" & "14" & "0000C03F" & "00000040"

    Private Function ReadFoggers(ByRef objGrid As DalnoMex.datagridTable) As PlatinumPro.Sys_Foggers
        Dim objTable As New PlatinumPro.Sys_Foggers
        objTable.InitializeTable(New FoggersPreferences)
        objGrid = Shown(objTable, FOGGERS_READ)
        Return objTable
    End Function

    ''' <summary>
    ''' Reads strRead into the initialized table and shows it in a new grid, as a menu does.
    ''' </summary>
    Private Function Shown(ByVal objTable As Object, ByVal strRead As String) As DalnoMex.datagridTable
        objTable.ConvertSettingHexStringToByteBuffer(strRead)
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        Return objGrid
    End Function

    ''' <summary>
    ''' Packs the table as the Set does and returns the bytes sent.
    ''' </summary>
    Private Function Sent(ByVal objTable As Object, ByVal intLength As Integer) As String
        objTable.ConvertSettingHexStringToByteBuffer(New String("0"c, intLength))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        Return objTable.ConvertTableBufferToHexString
    End Function

    <Fact>
    Public Sub FoggersSetPointsUnpackAndPackTheBuffer()
        Dim objGrid As DalnoMex.datagridTable = Nothing
        Dim objTable As PlatinumPro.Sys_Foggers = ReadFoggers(objGrid)
        Assert.Equal(1.5, CDbl(objGrid(0, 1)))
        Assert.Equal(2, CDbl(objGrid(1, 1)))
        Assert.Equal(3, CDbl(objGrid(2, 1)))
        Assert.Equal(20, CDbl(objGrid(3, 1)))

        ' Max level edited to 25: packing writes it back in its own place and keeps the rest.
        objGrid(3, 1) = 25
        objTable.UpdateStruct(objGrid, New DalnoMex.datagridDisplay)
        objTable.ConvertSettingHexStringToByteBuffer(New String("0"c, FOGGERS_READ.Length))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        Assert.Equal("00" & "03" & "19" & "0000C03F" & "00000040", objTable.ConvertTableBufferToHexString)
    End Sub

    <Fact>
    Public Sub FoggersMinLevelAboveMaxRaisesMax()
        Dim objGrid As DalnoMex.datagridTable = Nothing
        Dim objTable As PlatinumPro.Sys_Foggers = ReadFoggers(objGrid)
        objGrid(2, 1) = 25
        objTable.ValueValidation(2, 1, objGrid)
        Assert.Equal(25, CDbl(objGrid(2, 1)))
        Assert.Equal(25, CDbl(objGrid(3, 1)))
    End Sub

    ' 1000 birds, then 20 records of day, percent 1 to 4 and feed per bird: day 1 (100%, 0.125),
    ' 18 unused records and day 21 (60/40%, 0.15) last.
    Private Const FEED_SCALE_READ As String = "00" & "E8030000" & "01000000" & "0000C842" & "00000000" & "00000000" & "00000000" & "0000003E"
    Private Const FEED_SCALE_LAST As String = "15000000" & "00007042" & "00002042" & "00000000" & "00000000" & "9A99193E"

    <Fact>
    Public Sub FeedScaleProgramShowsAndSendsEveryDayOfTheProgram()
        Dim objTable As New PlatinumPro.FeedScaleProgram
        Dim strRead As String = FEED_SCALE_READ & New String("0"c, 18 * 48) & FEED_SCALE_LAST
        objTable.InitializeTable(New FoggersPreferences)
        Dim objGrid As DalnoMex.datagridTable = Shown(objTable, strRead)
        Assert.Equal({21, 60, 40}, {CInt(objGrid(19, 0)), CInt(objGrid(19, 2)), CInt(objGrid(19, 3))})

        ' Sent back unedited, every record goes out as it came.
        objTable.UpdateStruct(objGrid, New DalnoMex.datagridDisplay)
        Assert.Equal(strRead, Sent(objTable, strRead.Length))
    End Sub

    Public Class FeedScalePreferences
        Public Table_Version As Integer = 2
        Public MemoryVersion As Short = 19
        Public LangCollection As New DalnoMex.LanguageCollection
    End Class

    <Fact>
    Public Sub TheFeedScaleOfALaterTableVersionShowsAllTwelveRowsOnAnOlderMemory()
        Dim objTable As New PlatinumPro.HK_FeedScale
        objTable.InitializeTable(New FeedScalePreferences)
        Dim objGrid As DalnoMex.datagridTable = Shown(objTable, "00" & "0000CC41" & "000000" & "01000000" & "0100")
        Assert.Equal(12, objGrid.GetDataTable.Rows.Count)
    End Sub

    ' Version 1 layout after the unused byte 0: on, off and cycle seconds (shorts), then air change,
    ' warm and cold temperatures (Single): on 60, off 240, cycle 300.
    <Fact>
    Public Sub ByWeightMinMaxLevelOfVersionOneShowsItsSixRows()
        Dim objTable As New PlatinumPro.Sys_ByWeightMinMaxLevel
        objTable.InitializeTable(New FoggersPreferences)
        Dim objGrid As DalnoMex.datagridTable = Shown(objTable, "00" & "3C00" & "F000" & "2C01" & "00000000" & "00000000" & "00000000")
        Assert.Equal(6, objGrid.GetDataTable.Rows.Count)
        Assert.Equal({300, 60, 240}, {CInt(objGrid(3, 1)), CInt(objGrid(4, 1)), CInt(objGrid(5, 1))})
    End Sub

    ''' <summary>
    ''' The water on demand of a house with no valve or transducer connected (version 2 records
    ''' hold only day and time).
    ''' </summary>
    Public Class WaterOnDemandPreferences
        Inherits FoggersPreferences
        Public DevicesGroupsManager As New Global.DevicesGroupsManager.cDevicesGroupsManager(DalnoMex.ControllerType.AP01, "A", New DalnoMex.ControllerInfo, Path.GetTempPath, "None.db", "S1")
    End Class

    ''' <summary>
    ''' A day cell left as letters stops the set (version 2 aborts it, version 1 throws); set again
    ''' once the day is put right, all 50 records go out with the edit.
    ''' </summary>
    <Theory>
    <InlineData(1, "0000" & "0100" & "0000" & "0000", "0000" & "0700" & "0000" & "0000")>
    <InlineData(2, "0100" & "0000", "0700" & "0000")>
    Public Sub WaterOnDemandSetWithLettersInADayIsStoppedAndSentOnceItIsPutRight(ByVal intVersion As Integer, ByVal strRecord As String, ByVal strDay7 As String)
        Dim objTable As New PlatinumPro.WaterOnDemand
        objTable.InitializeTable(New WaterOnDemandPreferences With {.Table_Version = intVersion})
        Dim strRead As String = "00" & String.Concat(Enumerable.Repeat(strRecord, 50))
        Dim objGrid As DalnoMex.datagridTable = Shown(objTable, strRead)

        Dim blnAbort As Boolean
        objGrid(3, 0) = "x"
        Try
            objTable.UpdateStruct(objGrid, New DalnoMex.datagridDisplay, blnAbort)
            Assert.True(blnAbort)
        Catch ex As InvalidCastException
            Assert.Equal(1, intVersion)
        End Try
        objGrid(3, 0) = 7
        blnAbort = False
        objTable.UpdateStruct(objGrid, New DalnoMex.datagridDisplay, blnAbort)
        Assert.False(blnAbort)
        Assert.Equal(strRead.Remove(2 + 3 * strRecord.Length, strRecord.Length).Insert(2 + 3 * strRecord.Length, strDay7), Sent(objTable, strRead.Length))
    End Sub

    <Fact>
    Public Sub HumidityTreatmentSentUneditedGoesOutAsItCameWithItsLeadingRecord()
        ' A leading record of 9, 8, 7 and 6, then 20 rows: 19 empty and the last of day 40.
        Dim strRead As String = "00" & "0900080007000600" & New String("0"c, 19 * 16) & "2800370002000100"
        Dim objTable As New PlatinumPro.HumidityTreatment
        objTable.InitializeTable(New FoggersPreferences)
        Dim objGrid As DalnoMex.datagridTable = Shown(objTable, strRead)
        objTable.UpdateStruct(objGrid, New DalnoMex.datagridDisplay)
        Assert.Equal(strRead, Sent(objTable, strRead.Length))
    End Sub

    Public Class SetupPreferences
        Public Table_Version As Integer = 3
        Public PlatinumType As DalnoMex.ControllerType
        Public MemoryVersion As Short = 17
        Public Configurator As ControllerConfiguration.clsControllerConfiguratorManager
        Public LangCollection As DalnoMex.LanguageCollection = DalnoMex.Utilities.Load_International_Msg(DalnoMex.Lang.ENGLISH, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LanguageFiles", CyroTix.modGlobals.LANGUAGE_FILE))
    End Class

    ''' <summary>
    ''' The installation setup of a table version 3 controller of the given type, shown from a
    ''' program setup of 3 growing zones, feed area on and a history resolution of 10 minutes.
    ''' </summary>
    Private Function ShowSetup(ByVal enumType As DalnoMex.ControllerType) As DalnoMex.datagridTable
        Dim objConfig As New DalnoMex.cProgramConfigData(DalnoMex.Memory_Version.Ver_17)
        objConfig.GrowingZone = 3
        objConfig.FeedArea = DalnoMex.YES_NO.YES
        objConfig.HistoryResolution = DalnoMex.CONTROLLER_HISTORY_RESULOTION.Ten_Minutes
        Dim objConfigurator As New ControllerConfiguration.clsControllerConfiguratorManager(Path.GetTempPath, "Farm", New DalnoMex.ControllerInfo With {.ControllerID = 3}, "S1", "P", "M1")
        objConfigurator.UpdateConfiguration(DalnoMex.ConfigurationType.Program, objConfig)
        Dim objTable As New PlatinumPro.SetupBroiler
        objTable.InitializeTable(New SetupPreferences With {.PlatinumType = enumType, .Configurator = objConfigurator})
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        Return objGrid
    End Function

    <Fact>
    Public Sub SetupOfThe3GItalyShowsItsElevenRows()
        Dim objGrid As DalnoMex.datagridTable = ShowSetup(DalnoMex.ControllerType.TARGET_3G_ITALY)
        Assert.Equal(11, objGrid.GetDataTable.Rows.Count)
        Assert.Equal("3", CStr(objGrid(6, 1)))
    End Sub

    <Fact>
    Public Sub SetupOfTheACPurShowsTheFeedAreaBeforeTheHistoryResolution()
        Dim objGrid As DalnoMex.datagridTable = ShowSetup(DalnoMex.ControllerType.TARGET_AC_PUR)
        Assert.Equal(13, objGrid.GetDataTable.Rows.Count)
        Assert.Equal("Yes", Convert.ToString(objGrid(11, 1)))
        Assert.Equal("Feed Area", Convert.ToString(objGrid(11, 0)))
        Assert.Equal({"History Resolution", "10 Minutes"}, {Convert.ToString(objGrid(12, 0)), Convert.ToString(objGrid(12, 1))})
    End Sub

End Class
