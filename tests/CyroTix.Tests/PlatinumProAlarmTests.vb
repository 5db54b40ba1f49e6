Public Class PlatinumProAlarmTests

    ''' <summary>
    ''' The table preferences fields the alarm tables take by name.
    ''' </summary>
    Public Class AlarmPreferences
        Public LangCollection As New DalnoMex.LanguageCollection
    End Class

    <Theory>
    <InlineData(3, False, "AlarmSetting")>
    <InlineData(15, False, "AlarmSettingNew")>
    <InlineData(16, False, "AlarmSettingTableVer3")>
    <InlineData(17, False, "AlarmSettingTableVer4")>
    <InlineData(18, True, "AlarmSettingTableVer5Layers")>
    <InlineData(19, False, "AlarmSettingTableVer5")>
    <InlineData(20, True, "AlarmSettingTableVer6Layers")>
    <InlineData(21, False, "AlarmSettingTableVer6")>
    <InlineData(22, True, "AlarmSettingTableVer7Layers")>
    <InlineData(22, False, "AlarmSettingTableVer7")>
    <InlineData(23, True, "AlarmSettingTableVer8Layers")>
    <InlineData(23, False, "AlarmSettingTableVer8")>
    <InlineData(24, True, "AlarmSettingTableVer9Layers")>
    <InlineData(30, False, "AlarmSettingTableVer9")>
    Public Sub AlarmSettingIsTheClassOfTheMemoryVersion(ByVal intVersion As Integer, ByVal boolLayers As Boolean, ByVal strExpected As String)
        Dim enumType As DalnoMex.ControllerType = If(boolLayers, DalnoMex.ControllerType.Platinum_Pro_Layers, DalnoMex.ControllerType.Platinum_Broiler)
        Dim objFactory As New PlatinumPro.PlatinumProTableFactory(enumType, CType(intVersion, DalnoMex.TableVersion), New DalnoMex.cProgramConfigData)
        Assert.Equal(strExpected, objFactory.CreateTable("Management", "Alarm Setting").GetType.Name)
    End Sub

    <Fact>
    Public Sub AlarmSettingVer8ShowsTheDisplayedRecordsAndSendsThemBackEdited()
        ' Byte 0 is the command. Records: Type (Int32), Num (Int32), Value (Single), Title (Int16),
        ' IsDisplay (Int16). The global delay (30) is shown; the alarm reminder (5) is hidden.
        Dim strShown As String = "01000000" & "00000000" & "0000F041" & "0000" & "0100"
        Dim strHidden As String = "02000000" & "00000000" & "0000A040" & "0000" & "0000"
        Dim objTable As New PlatinumPro.AlarmSettingTableVer8
        objTable.InitializeTable(New AlarmPreferences)
        objTable.TableSize = 32
        objTable.ConvertSettingHexStringToByteBuffer("00" & strShown & strHidden)
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        Assert.Equal(1, objGrid.GetDataTable.Rows.Count)
        Assert.Equal("30", CStr(objGrid(0, 1)))

        ' The delay edited to 45 goes out alone, in the record layout it came in.
        objGrid(0, 1) = 45
        objTable.UpdateStruct(objGrid, New DalnoMex.datagridDisplay)
        objTable.ConvertSettingHexStringToByteBuffer(New String("0"c, 66))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        Assert.Equal("00" & "01000000" & "00000000" & "00003442" & "0000" & "0100" & New String("0"c, 32), objTable.ConvertTableBufferToHexString)
    End Sub
End Class
