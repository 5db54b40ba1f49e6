' Checks DalnoMex helpers and the Velvono storage classes through their public calls: byte packing
' for the controller link, Excel export and import driven by tables in a House RDB,
' channel-to-device-number assignment per group, and main screen parameter lookup and version
' filtering. Each Excel and column test builds a fresh GUID-named temp folder holding House1.RDB,
' so no test reads another's files. The Excel tests create the RDB tables and close the connection
' before writing the workbook, which is named after the RDB; the columns read back are the headers
' listed there.
Imports DalnoMex

Public Class DalnoMexTests
    <Fact>
    Public Sub ElementConverterPacksInTheControllersByteOrder()
        ' Eleven bytes (indices 0 to 10), exactly 2 + 4 + 4 + 1 for the four values packed below,
        ' so the last write ends at the buffer's end.
        Dim buf(10) As Byte
        Dim index As Integer = 0
        ' The last argument picks byte order, as the expected bytes show: True puts the high byte
        ' first (&H1234 gives 12 34), False the low byte first (&HA0B0C0D0 gives D0 C0 B0 A0);
        ' index advances by the value's size on each call.
        Utilities.ElementConverter(buf, CObj(&H1234S), DataDirection.DATA_TO_CONTROLLER, index, True)
        Utilities.ElementConverter(buf, CObj(&HA0B0C0D0UI), DataDirection.DATA_TO_CONTROLLER, index, False)
        ' -2.5 as an IEEE single is C0200000, so high byte first it fills bytes 6 to 9 with C0 20
        ' 00 00.
        Utilities.ElementConverter(buf, CObj(-2.5F), DataDirection.DATA_TO_CONTROLLER, index, True)
        Utilities.ElementConverter(buf, CObj(CByte(7)), DataDirection.DATA_TO_CONTROLLER, index, True)
        Assert.Equal(11, index)
        Assert.Equal(New Byte() {&H12, &H34, &HD0, &HC0, &HB0, &HA0, &HC0, &H20, 0, 0, 7}, buf)

        ' When reading, the runtime type held in each Object decides how many bytes are taken, so
        ' these zero values pick widths 2, 4, 4 and 1; the decoded value is written back into the
        ' variable.
        Dim s As Object = 0S, u As Object = 0UI, f As Object = 0.0F, b As Object = CByte(0)
        index = 0
        Utilities.ElementConverter(buf, s, DataDirection.DATA_TO_PC, index, True)
        ' Read with the same False flag it was written with, or the four bytes would come back
        ' reversed.
        Utilities.ElementConverter(buf, u, DataDirection.DATA_TO_PC, index, False)
        Utilities.ElementConverter(buf, f, DataDirection.DATA_TO_PC, index, True)
        Utilities.ElementConverter(buf, b, DataDirection.DATA_TO_PC, index, True)
        ' Boxed values compare by type too, so this also checks that each variable keeps its
        ' Short, UInteger, Single or Byte type.
        Assert.Equal(New Object() {&H1234S, &HA0B0C0D0UI, -2.5F, CByte(7)}, New Object() {s, u, f, b})

        ' Reading past the end gives Integer 0 and leaves the index.
        Dim past As Object = 5S
        ' index is 11, the buffer length, so no bytes remain for a Short.
        Utilities.ElementConverter(buf, past, DataDirection.DATA_TO_PC, index, True)
        ' CObj(0) is a boxed Integer, so this passes only if the Short 5 was replaced by an
        ' Integer, not by a Short 0.
        Assert.Equal(CObj(0), past)
        Assert.Equal(11, index)
    End Sub

    <Fact>
    Public Sub DataSetExportedToExcelReadsBack()
        Dim dir = Path.Combine(Path.GetTempPath(), "velvono_" & Guid.NewGuid().ToString("N"))
        ' The workbook is written into the EXCEL_Files subfolder beside House1.RDB.
        Directory.CreateDirectory(Path.Combine(dir, "EXCEL_Files"))
        Dim db As New cVelvonoDB(dir, "House1.RDB")
        db.CreateDBFile()
        db.OpenConnection()
        ' TabelsColumnsLanguages maps a table name to its comma-joined headers; here Temperature
        ' lists Day,Temp.
        db.CreateTable("TabelsColumnsLanguages", "TableName", "Headers")
        db.CreateTable("HouseGeneralInfo", Enumerable.Range(0, 13).Select(Function(i) "F" & i).ToArray())
        db.InsertIntoDB("TabelsColumnsLanguages", "Temperature", "Day,Temp")
        ' Twelve empty strings and then Temperature fill the 13 columns F0 to F12, so only F12
        ' holds the table name.
        db.InsertIntoDB("HouseGeneralInfo", Enumerable.Range(0, 12).Select(Function(i) "").Concat({"Temperature"}).ToArray())
        db.CloseConnection()

        Dim src As New Data.DataSet
        Dim t = src.Tables.Add("Temperature")
        ' Only Day and Temp come back below; RecordIndex is not among the read-back columns.
        t.Columns.Add("RecordIndex")
        t.Columns.Add("Day")
        t.Columns.Add("Temp")
        t.Rows.Add("1", "1", "31.5")
        t.Rows.Add("2", "2", "30")
        Dim file = Path.Combine(dir, "EXCEL_Files", "House1.xlsx")
        Assert.True(VelvonoExcel.CreateWorkbookFromDataSet(file, src))

        Dim ds As Data.DataSet = Nothing
        ' The result is not checked here; ds must still be filled, or the next line throws on
        ' Nothing.
        VelvonoExcel.GetExcelAsDataSet(file, ds)
        Dim back = ds.Tables("Temperature")
        Assert.Equal({"Day", "Temp"}, back.Columns.Cast(Of Data.DataColumn).Select(Function(col) col.ColumnName).ToArray())
        ' Cast(Of String) needs every cell back as text, so 31.5 and 30 return as the strings
        ' written, not as numbers.
        Assert.Equal({"1", "31.5", "2", "30"}, back.Rows.Cast(Of Data.DataRow).SelectMany(Function(r) r.ItemArray.Cast(Of String)).ToArray())
    End Sub

    ''' <summary>
    ''' A sheet wider than 52 columns (AZ) reads back every column, and texts that differ only in
    ''' case keep their own spelling.
    ''' </summary>
    <Fact>
    Public Sub AWideSheetReadsBackEveryColumnAndSpelling()
        Dim dir = Path.Combine(Path.GetTempPath(), "velvono_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "EXCEL_Files"))
        ' Sixty headers run past column AZ, the 52nd.
        Dim headers = Enumerable.Range(1, 60).Select(Function(i) "H" & i).ToArray()
        Dim values = Enumerable.Range(1, 60).Select(Function(i) "v" & i).ToArray()
        ' These replace v2 and v3, so the case pair sits in adjacent columns H2 and H3.
        values(1) = "Open"
        values(2) = "OPEN"
        Dim db As New cVelvonoDB(dir, "House1.RDB")
        db.CreateDBFile()
        db.OpenConnection()
        db.CreateTable("TabelsColumnsLanguages", "TableName", "Headers")
        db.CreateTable("HouseGeneralInfo", Enumerable.Range(0, 13).Select(Function(i) "F" & i).ToArray())
        db.InsertIntoDB("TabelsColumnsLanguages", "History View", String.Join(",", headers))
        ' Same 13-column layout as before, with F12 naming History View.
        db.InsertIntoDB("HouseGeneralInfo", Enumerable.Range(0, 12).Select(Function(i) "").Concat({"History View"}).ToArray())
        db.CloseConnection()

        Dim src As New Data.DataSet
        Dim t = src.Tables.Add("History View")
        t.Columns.Add("RecordIndex")
        For Each strHeader In headers
            t.Columns.Add(strHeader)
        Next
        ' One row of 61 cells: RecordIndex 1, then the 60 values in header order.
        t.Rows.Add({"1"}.Concat(values).ToArray())
        Dim file = Path.Combine(dir, "EXCEL_Files", "House1.xlsx")
        Assert.True(VelvonoExcel.CreateWorkbookFromDataSet(file, src))

        Dim ds As Data.DataSet = Nothing
        Assert.True(VelvonoExcel.GetExcelAsDataSet(file, ds))
        Dim back = ds.Tables("History View")
        Assert.Equal(headers, back.Columns.Cast(Of Data.DataColumn).Select(Function(col) col.ColumnName).ToArray())
        ' Comparing with the whole array checks the order, the count and the exact spelling of all
        ' 60 cells.
        Assert.Equal(values, back.Rows(0).ItemArray.Cast(Of String).ToArray())
    End Sub

    ''' <summary>
    ''' A channel moved to another group frees its device number in the old group, so another
    ''' channel of that group can take it.
    ''' </summary>
    <Fact>
    Public Sub ANumberFreedByAGroupChangeCanBeChosenAgain()
        ' Two groups, Fan (ID 1) and Heater (ID 2), each allowing three devices numbered 1 to 3
        ' and keyed by the upper-case name.
        Dim dicGroups As New Dictionary(Of String, GroupDataForDisplay)
        For Each strGroup In {"Fan", "Heater"}
            Dim objGroup As New GroupDataForDisplay With {.GroupKeyName = strGroup.ToUpper, .GroupID = CByte(dicGroups.Count + 1), .GroupMaxDevices = 3}
            objGroup.GroupLangaugeNames.AddRange({strGroup.ToUpper, strGroup})
            objGroup.GroupAvialableNumbersForConnect.AddRange({1S, 2S, 3S})
            dicGroups.Add(objGroup.GroupKeyName, objGroup)
        Next
        Dim objHelper As New clsDeviceTablesUIHelper(dicGroups, DeviceIOType.Output, Lang.ENGLISH, 0, 1, 4, New List(Of Integer))
        ' Channel 1 in Fan takes Fan's lowest free number, 1; channel 2 then takes 2.
        Assert.Equal(1S, objHelper.AssignChannelAndGetNextDeviceNumber(1, "Fan", 0))
        Assert.Equal(2S, objHelper.AssignChannelAndGetNextDeviceNumber(2, "Fan", 1))
        ' Moving channel 1 to Heater gives it Heater's own 1, since each group keeps its own
        ' numbers; this must come before the replacement below so that Fan 1 is free.
        Assert.Equal(1S, objHelper.AssignChannelAndGetNextDeviceNumber(1, "Heater", 0))
        ' Fan 1 is free again: channel 2 takes it.
        Assert.Equal(-1S, objHelper.ReplaceChannelDeviceNumber(2, "1"))
        ' The replacement shows in the channel's selected number: channel 2 now holds 1 rather
        ' than 2.
        Assert.Equal(1S, objHelper.SelectedDeviceNumberByChannel(2))
    End Sub

    <Fact>
    Public Sub AddingColumnsToATableSaysWhetherTheyWereAdded()
        Dim dir = Path.Combine(Path.GetTempPath(), "velvono_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim db As New cVelvonoDB(dir, "House1.RDB")
        db.CreateDBFile()
        db.OpenConnection()
        db.CreateTable("Temperature", "Day", "Temp")
        ' The connection is closed before Utilities works on the same file by path.
        db.CloseConnection()
        ' cVelvonoDB created House1.RDB directly in dir, so this path names that file.
        Dim file = Path.Combine(dir, "House1.RDB")
        Assert.True(Utilities.AddColumnsToTable("Temperature", file, New List(Of String) From {"Hum", "Wind"}))
        ' Hum now exists, so a second request adds nothing and gives False.
        Assert.False(Utilities.AddColumnsToTable("Temperature", file, New List(Of String) From {"Hum"}))
    End Sub

    <Fact>
    Public Sub AParameterIsFoundByItsName()
        Dim listDef As New List(Of MainScreenParameterExtendDefinition) From {
            New MainScreenParameterExtendDefinition With {.Key = MainScreenParametersKeys.Alarm, .Name = "Alarm"},
            New MainScreenParameterExtendDefinition With {.Key = MainScreenParametersKeys.Growth_Day, .Name = "Growth Day"}}
        ' {1, 0, 0} is the controller version passed with the type.
        Dim objManager As New clsMainScreenParametersManager(ControllerType.PLATINUM_PLUS, {1, 0, 0}, listDef)
        ' The index is the position in the definition list, so the second entry, Growth Day, gives
        ' 1; a name not listed gives -1.
        Assert.Equal(1, objManager.GetItemListIndex("Growth Day"))
        Assert.Equal(-1, objManager.GetItemListIndex("Humidity"))
    End Sub

    <Fact>
    Public Sub ADisplayStatusIsFoundByTheKeyTheParametersGive()
        Dim listDef As New List(Of MainScreenParameterExtendDefinition) From {
            New MainScreenParameterExtendDefinition With {.Key = MainScreenParametersKeys.Alarm, .Name = "Alarm", .ReleventInfo = "[ALL],[xx]"},
            New MainScreenParameterExtendDefinition With {.Key = MainScreenParametersKeys.Growth_Day, .Name = "Growth Day", .ReleventInfo = "[ALL],[xx]"}}
        Dim objManager As New clsMainScreenParametersManager(ControllerType.PLATINUM_PLUS, {1, 0, 0}, listDef)
        ' Without the second argument the status is set to True, as the assertion shows.
        objManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.Alarm)
        objManager.UpdateItemsDisplayStatusByKey(MainScreenParametersKeys.Growth_Day, False)
        ' MainScreenParameters follows the definition order, so the statuses read Alarm, then
        ' Growth Day.
        Assert.Equal({True, False}, objManager.MainScreenParameters.Select(Function(p) objManager.GetItemDisplayStatusByKey(p.ParameterKey)).ToArray())
    End Sub

    ''' <summary>
    ''' A parameter listed from a controller version on is relevant to a later version, also when
    ''' its minor or revision number is lower than the listed one.
    ''' </summary>
    <Fact>
    Public Sub AParameterIsRelevantToALaterControllerVersion()
        Dim listDef As New List(Of MainScreenParameterExtendDefinition) From {
            New MainScreenParameterExtendDefinition With {.Key = MainScreenParametersKeys.Alarm, .Name = "Alarm", .ReleventInfo = "[PLATINUM_PLUS],[3.5.xx]"},
            New MainScreenParameterExtendDefinition With {.Key = MainScreenParametersKeys.Growth_Day, .Name = "Growth Day", .ReleventInfo = "[PLATINUM_PLUS],[4.0.2]"},
            New MainScreenParameterExtendDefinition With {.Key = MainScreenParametersKeys.Time, .Name = "Time", .ReleventInfo = "[PLATINUM_PLUS],[4.1.0]"}}
        ' Against version 4.1.0: Alarm 3.5.xx passes on major 3 < 4 although minor 5 > 1; Growth
        ' Day 4.0.2 passes on minor 0 < 1 although revision 2 > 0; Time 4.1.0 is equal. The parts
        ' are therefore compared in order, major first.
        Dim objManager As New clsMainScreenParametersManager(ControllerType.PLATINUM_PLUS, {4, 1, 0}, listDef)
        Assert.Equal({"Alarm", "Growth Day", "Time"}, objManager.MainScreenParameters.Select(Function(p) p.ParameterName).ToArray())
    End Sub
End Class
