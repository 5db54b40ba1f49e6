''' <summary>
''' Checks 4.06 tables together with the 4.05 STD table they read from. Buffers are built by hand,
''' with StageRecord packing one 12-byte stage, and loaded through
''' ConvertSettingHexStringToByteBuffer and CopyData. They are then shown in a grid, edited, and
''' repacked with UpdateStruct and CopyData toward the controller. The tests compare the hex strings
''' of the results. TempTimerSettings takes Setup and STD as related tables and shows its stages
''' over STD's set temperature. HistoryView charts its rows using the items selected in
''' HistoryViewItemsDefinition.
''' </summary>
Public Class Controller406TablesTests

    ''' <summary>The table preferences fields the tables take by name.</summary>
    Public Class TablePreferences
        Public Table_Version As Integer = 3
        Public RelaysLayout As Object() = Enumerable.Repeat(Of Object)(CShort(0), 81).ToArray
        Public AnalogOutputs As Object() = Enumerable.Repeat(Of Object)(CByte(0), 8).ToArray
        Public LangCollection As New DalnoMex.LanguageCollection
        Public EventManager As New DalnoMex.clsEventsManager
        Public SetRelayLanguageGetStringFunction As SolnoLio.cPlatinumTable.GetRelayLanguageStringDelegate = Function(intRelay) "Relay" & intRelay
    End Class

    ''' <summary>One 12-byte stage record: stage flag, timer, on and off offsets.</summary>
    Private Shared Function StageRecord(ByVal intStage As Short, ByVal intTimer As Short, ByVal sngOn As Single, ByVal sngOff As Single) As Byte()
        ' BitConverter writes each value in the machine's byte order. Two shorts and two singles
        ' give 2 + 2 + 4 + 4 = 12 bytes.
        Return BitConverter.GetBytes(intStage).Concat(BitConverter.GetBytes(intTimer)).Concat(BitConverter.GetBytes(sngOn)).Concat(BitConverter.GetBytes(sngOff)).ToArray
    End Function

    <Fact>
    Public Sub TempTimerSettingsShowsStagesOverTheSetTemperatureAndPacksAnEditedOn()
        ' Set temperature 20, no tunnel or natural stage.
        Dim objSTD As New Controller_405_Tables.STD
        ' STD is initialized as version 2, not the class default of 3.
        objSTD.InitializeTable(New TablePreferences With {.Table_Version = 2})
        ' After byte 0 come the four bytes of 20.0 as a Single, then 16 zero bytes.
        objSTD.ConvertSettingHexStringToByteBuffer("00" & DalnoMex.Utilities.BytesToHex(BitConverter.GetBytes(20.0F)) & New String("0"c, 32))
        objSTD.CopyData(DalnoMex.DataDirection.DATA_TO_PC)

        ' 136 records; heater 5 on at +1.5 off at +2, stir fan 6 (code 100) on at +3 off at +2 with timer 3.
        Dim lstBuffer As New List(Of Byte) From {0}
        ' Record i starts at byte 1 + 12 * i, so record 5 is at 61 and record 100 at 1201.
        For i As Integer = 0 To 135
            Select Case i
                Case 5 : lstBuffer.AddRange(StageRecord(1, 0, 1.5F, 2.0F))
                Case 100 : lstBuffer.AddRange(StageRecord(1, 3, 3.0F, 2.0F))
                Case Else : lstBuffer.AddRange(StageRecord(0, 0, 0, 0))
            End Select
        Next
        Dim strRead As String = DalnoMex.Utilities.BytesToHex(lstBuffer.ToArray)

        Dim objTable As New Controller_406_Tables.TempTimerSettings
        objTable.InitializeTable(New TablePreferences, New List(Of Object) From {New Ralsator.Setup, objSTD})
        ' The size of 136 records is set before the buffer is loaded into the table.
        objTable.TableSize = 12 * 136
        objTable.ConvertSettingHexStringToByteBuffer(strRead)
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        objTable.SetRowsAndColsNum()
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)

        ' Rows sorted by On, highest first; values are absolute temperatures.
        Assert.Equal(3, objGrid.GetDataTable.Rows.Count)
        ' Rows sort by On: 23.0 (20 + 3), then 21.5 (20 + 1.5), then 20.0. Both Off values are 20
        ' + 2 = 22.0.
        Assert.Equal({"Relay100", "23.0", "22.0"}, Enumerable.Range(0, 3).Select(Function(c) CStr(objGrid(0, c))).ToArray)
        Assert.Equal({"Relay5", "21.5", "22.0", ""}, Enumerable.Range(0, 4).Select(Function(c) CStr(objGrid(1, c))).ToArray)
        ' The row labelled with relay number 271 shows the set temperature 20.0 itself, and its
        ' later cells are empty.
        Assert.Equal({"Relay271", "20.0", "", ""}, Enumerable.Range(0, 4).Select(Function(c) CStr(objGrid(2, c))).ToArray)

        ' Heater 5 edited to on at 21.0: it is written back as the offset 1.0.
        objGrid(1, 1) = "21.0"
        ' Column 3 of the display gets 3 for the first row and 0 for the others. This matches the
        ' stir fan's timer, so record 100 repacks unchanged.
        Dim objView As New System.Windows.Forms.DataGridView
        objView.ColumnCount = 4
        objView.Rows.Add("", "", "", 3)
        objView.Rows.Add("", "", "", 0)
        objView.Rows.Add("", "", "", 0)
        Dim objDisplay As New DalnoMex.datagridDisplay
        objDisplay.Initialize(objView)
        objTable.UpdateStruct(objGrid, objDisplay)
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)

        lstBuffer.RemoveRange(1 + 5 * 12, 12)
        ' The expected buffer differs only in record 5, whose On is now 21.0 - 20 = 1.0.
        lstBuffer.InsertRange(1 + 5 * 12, StageRecord(1, 0, 1.0F, 2.0F))
        Assert.Equal(DalnoMex.Utilities.BytesToHex(lstBuffer.ToArray), objTable.ConvertTableBufferToHexString)
    End Sub

    <Fact>
    Public Sub HistoryViewChartsTheSelectedItemsOfItsRecords()
        ' Each run gets a fresh folder named with a Guid, set as SettingFolder before any table
        ' uses it.
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "history406_" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(strDir)
        DalnoMex.modConsts.SettingFolder = strDir
        Dim objPreferences As New TablePreferences
        ' The controller's history setup: growth day, house average temperature and water selected.
        Dim objDefinitions As New Controller_406_Tables.HistoryViewItemsDefinition
        objDefinitions.InitializeTable(objPreferences)
        Dim strSetup As String = "00"
        ' After the leading 00 come 54 two-byte entries. Entries 0, 4 and 51 start with 01 and are
        ' the selected items.
        For intItem As Integer = 0 To 53
            Select Case intItem
                Case 0 : strSetup &= "010A"
                Case 4 : strSetup &= "0102"
                Case 51 : strSetup &= "010D"
                Case Else : strSetup &= "0000"
            End Select
        Next
        objDefinitions.ConvertSettingHexStringToByteBuffer(strSetup)
        objDefinitions.CopyData(DalnoMex.DataDirection.Read)
        ' The selected names come out in item order.
        Assert.Equal({"GROWTH_DAY", "HOUSE_TEMP_AVG", "WATER_CON"}, objDefinitions.SelectedItemsNamseList(False).ToArray)

        Dim objTable As New Controller_406_Tables.HistoryView
        objTable.InitializeTable(objPreferences, New List(Of Object) From {objDefinitions})
        objTable.LoadRelatedTableData()
        ' Each row holds the record index, then one string per selected item, in the order of the
        ' list above.
        objTable.TableDB.Rows.Add(1UI, "1", "21.5", "120")
        objTable.TableDB.Rows.Add(2UI, "2", "22.0", "135")
        objTable.SetRowsAndColsNum()
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        ' The history grid is a copy of the table's records.
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        ' LoadChart takes the filled grid, the folder and a title, and here returns True.
        Assert.True(objTable.LoadChart(objGrid, strDir, "History View:1"))
        ' DoEvents lets pending window messages run before the chart is inspected.
        System.Windows.Forms.Application.DoEvents()

        Dim objDrawn = objTable.ChartObj.ActiveChart
        ' CloseChart runs in Finally, so a failing assert still closes the chart.
        Try
            ' Growth day is the X axis; each other selected item is a series.
            Assert.Equal({"HOUSE_TEMP_AVG", "WATER_CON"}, objDrawn.Series.Select(Function(s) s.Name).ToArray)
            Assert.Equal({21.5, 22.0}, objDrawn.Series(0).Points.Select(Function(p) p.YValues(0)).ToArray)
            Assert.Equal({120.0, 135.0}, objDrawn.Series(1).Points.Select(Function(p) p.YValues(0)).ToArray)
        Finally
            objTable.ChartObj.CloseChart()
        End Try
    End Sub

    <Fact>
    Public Sub TempTimerSettingsSendsBackTheSetTemperatureShownInFahrenheit()
        ' Set temperature 20 C, no stage.
        Dim objSTD As New Controller_405_Tables.STD
        objSTD.InitializeTable(New TablePreferences With {.Table_Version = 2})
        Dim strSTD As String = "00" & DalnoMex.Utilities.BytesToHex(BitConverter.GetBytes(20.0F)) & New String("0"c, 32)
        objSTD.ConvertSettingHexStringToByteBuffer(strSTD)
        objSTD.CopyData(DalnoMex.DataDirection.DATA_TO_PC)

        Dim objTable As New Controller_406_Tables.TempTimerSettings
        objTable.InitializeTable(New TablePreferences, New List(Of Object) From {New Ralsator.Setup, objSTD})
        ' The unit is set before the buffer is loaded and shown, so the grid shows Fahrenheit.
        objTable.TemperatureUnit = DalnoMex.TempUnits.Fahrenheit
        objTable.TableSize = 12 * 136
        objTable.ConvertSettingHexStringToByteBuffer("00" & New String("0"c, 12 * 136 * 2))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        objTable.SetRowsAndColsNum()
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        ' 20 * 9 / 5 + 32 = 68.0. It sits in row 0, because no stage row exists.
        Assert.Equal("68.0", CStr(objGrid(0, 1)))

        ' Sent unchanged, the set temperature goes back as 20 C.
        objTable.UpdateStruct(objGrid, New DalnoMex.datagridDisplay)
        ' UpdateStruct runs with an empty display. STD's packed hex must then equal the string it
        ' was loaded from, so 68.0 converts back to exactly 20.
        objSTD.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        Assert.Equal(strSTD, objSTD.ConvertTableBufferToHexString)
    End Sub

End Class
