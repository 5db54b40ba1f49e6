''' <summary>
''' Exercises the RSC2_Tables classes without the main window. Covered are histories read from
''' Controller.Program over a loopback connection, the type and unit table, the range-mode tables
''' and the two-scale system parameters. Connect loads settings, listens on a free port and returns
''' the message assembly of a CommunicationManager aimed at that port; ReadHistory puts that into
''' table preferences, reads as the program does and fills a grid. The other tables take their bytes
''' from ConvertSettingHexStringToByteBuffer. CopyData, SetRowsAndColsNum,
''' AddRowsAndColumnsToDatatable and ConvertDataFromStructureToDataTable then build the grid, in
''' that order.
''' </summary>
Public Class RSC2TablesTests

    ''' <summary>
    ''' The fields cControl_RSC2's table preferences hand to every RSC2 table.
    ''' </summary>
    Public Class RSC2Preferences
        ''' <summary>
        ''' RSC2Type picks which model's curve names SystemParameterBre shows, breeder or turkey.
        ''' </summary>
        Public RSC2Type As Byte
        ''' <summary>
        ''' RSC2Curve comes back first from SystemParameterBre.UpdateVariables, before the two scale
        ''' curves.
        ''' </summary>
        Public RSC2Curve As Byte
    End Class

    Private Function Connect(ParamArray SettingsLines() As String) As Communication.MessageAssembly
        Dim strFile As String = Path.GetTempFileName()
        File.WriteAllLines(strFile, SettingsLines)
        Controller.Program.LoadSettings(strFile)
        ' Port 0 lets the system pick a free port; the bound port is read back so the manager
        ' connects to it.
        Dim intPort As Integer = CType(Controller.Program.StartListening(0).LocalEndpoint, Net.IPEndPoint).Port
        Dim enumError As Communication.CommunicationErrorCodes
        Dim objManager As New Communication.CommunicationManager(Communication.Protocols.CyroTixProtocol, Communication.TransportersType.Internet, 500,
                                                                 Sub(b)
                                                                 End Sub, Sub(b)
                                                                          End Sub, Sub(b)
                                                                                   End Sub, New DalnoMex.clsEventsManager, Path.GetTempPath(), enumError,
                                                                 _IChipSerialNumber:="TEST", _ServerURL:="127.0.0.1", _ServerAccessPortNumber:=intPort)
        ' Only the message assembly is used; TablesPreferencesInitiator takes it to reach
        ' Controller.Program.
        Return objManager.MessageAssembly
    End Function

    ''' <summary>
    ''' A language whose text for each key is the key itself.
    ''' </summary>
    Private Function Words(ParamArray Keys() As String) As DalnoMex.LanguageCollection
        Dim objLanguage As New DalnoMex.LanguageCollection
        For Each strKey As String In Keys
            Dim objWord As New DalnoMex.ControllerLanguage(DalnoMex.Lang.ENGLISH)
            objWord.key = strKey
            ' The key sits at index 1 after an empty entry; with this, the tables below show each
            ' key as its own text.
            objWord.KeyLanguagesStr.AddRange({"", strKey})
            objLanguage.Add(objWord, strKey)
        Next
        Return objLanguage
    End Function

    ''' <summary>
    ''' Reads a history table from the controller stand-in as the program does, records saved on
    ''' another thread, and returns the grid rows.
    ''' </summary>
    Private Function ReadHistory(ByVal objTable As SolnoLio.cHistoryTable, ByVal Command As Integer, ByVal RecordSize As Integer, ByVal Records As String, ByVal Count As Integer) As System.Data.DataTable
        ' Controller 9 gets one history line: the command, the record size in bytes, then all
        ' records as one hex string.
        Dim objPreferences As New SolnoLio.TablesPreferencesInitiator(Connect("controller 9 10 1 1 little", String.Format("history 9 {0} {1} {2}", Command, RecordSize, Records)))
        objPreferences.DeviceID = 9
        objPreferences.EventManager = New DalnoMex.clsEventsManager
        objPreferences.LangCollection = New DalnoMex.LanguageCollection
        objTable.InitializeTable(objPreferences)
        ' Count is the number of records held, set as the table's controller index before the
        ' read.
        objTable.CurrentControllerTableIndex = Count
        SolnoLioTests.ReadAsTheProgramDoes(objTable, 9)
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        ' Unlike the settings tables, no rows or columns are added first, so the history
        ' conversion supplies them.
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        Return objGrid.GetDataTable
    End Function

    Private Function Cells(ByVal objRow As System.Data.DataRow, ParamArray Columns() As String) As IEnumerable(Of String)
        ' Values come back as text, so the asserts compare the formatted strings, e.g. 2.150 with
        ' three decimals.
        Return Columns.Select(Function(c) CStr(objRow(c)))
    End Function

    <Fact>
    Public Sub BroilerHistoryReadFromTheControllerGivesOneRowPerRecord()
        ' 14-byte records: index, day, weight, count, SD, daily gain, CV, uniformity (weights in
        ' thousandths).
        Dim objRows As System.Data.DataTable = ReadHistory(New RSC2_Tables.HistoryRSC2, 25, 14,
                                                           "0100" & "0700" & "6608" & "2800" & "7800" & "6AFF" & "08" & "55" &
                                                           "0200" & "0800" & "FC08" & "2900" & "6E00" & "9600" & "07" & "56", 2)
        ' In record 1, weight 0x0866 = 2150 shows as 2.150, and gain 0xFF6A read signed is -150,
        ' shown as -0.150. SD 0x0078 = 120 shows as 0.120, and count 0x0028 = 40.
        Assert.Equal(2, objRows.Rows.Count)
        Assert.Equal({"7", "2.150", "85", "-0.150", "0.120", "8", "40"}, Cells(objRows.Rows(0), "GrowthDay", "AverageWeights", "Uniformity", "Gain", "SD", "CV", "NumOfWeight"))
        ' In record 2, weight 0x08FC = 2300 shows as 2.300, and gain 0x0096 = 150 shows as 0.150.
        Assert.Equal({"8", "2.300", "0.150"}, Cells(objRows.Rows(1), "GrowthDay", "AverageWeights", "Gain"))
    End Sub

    <Fact>
    Public Sub BreederHistoryRecordCarriesBothScales()
        ' 24-byte record: index, day, then weight, count, SD, daily gain, CV, uniformity per scale.
        Dim objRows As System.Data.DataTable = ReadHistory(New RSC2_Tables.HistoryRSC2Bre, 26, 24,
                                                           "0100" & "0300" & "0807" & "1400" & "5A00" & "3C00" & "05" & "5A" &
                                                           "C409" & "0F00" & "6400" & "ECFF" & "04" & "58", 1)
        ' The record is 2 + 2 bytes for index and day, then 10 per scale (four Shorts and two
        ' bytes), 24 in all. The weights are 0x0708 = 1800 and 0x09C4 = 2500, and scale 2's gain
        ' 0xFFEC = -20 shows as -0.020.
        Assert.Equal(1, objRows.Rows.Count)
        Assert.Equal({"3", "1.800", "20", "0.060", "5", "90"}, Cells(objRows.Rows(0), "GrowthDay", "AverageWeights1", "NumOfWeight1", "Gain1", "CV1", "Uniformity1"))
        Assert.Equal({"2.500", "15", "0.100", "-0.020", "4", "88"}, Cells(objRows.Rows(0), "AverageWeights2", "NumOfWeight2", "SD2", "Gain2", "CV2", "Uniformity2"))
    End Sub

    <Fact>
    Public Sub ReceiveOnceReadsTheModelAndUnitOfTheController()
        ' Held late-bound and read as cControl_RSC2.ReceiveOnce does.
        Dim objTable As Object = New RSC2_Tables.ReciveOnce
        ' Controller type 11 as in ScanBreeder, with table 20 returning 0B01.
        objTable.InitializeTable(New SolnoLio.TablesPreferencesInitiator(Connect("controller 9 11 1 1 little", "table 9 20 0B01")))
        ' ReadData for device 9 must succeed before CopyData moves the bytes into Type and Unit.
        Assert.True(objTable.ReadData(9, 0))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Assert.Equal(CByte(DalnoMex.RSC2_TYPES.BREEDER), CByte(objTable.Type))
        Assert.Equal(CByte(DalnoMex.WeightUnits.LB), CByte(objTable.Unit))
    End Sub

    <Fact>
    Public Sub RangeModeTablesShowTheLimitsOfTheirModelInManualModeOnly()
        ' Byte 0 is left empty as the message assembly leaves it; then the mode (1 Manual) and
        ' broiler, scale 1 and scale 2 upper and lower limits.
        Dim strManual As String = "00" & "01" & "6400" & "3200" & "C800" & "9600" & "2C01" & "FA00"
        Dim objBroiler As New RSC2_Tables.RangeModeBroiler
        Dim objBreeder As New RSC2_Tables.RangeModeBreeder
        Dim listShown As New List(Of IEnumerable(Of String))
        For Each objTable As SolnoLio.cTable In {objBroiler, objBreeder}
            objTable.LangCollection = New DalnoMex.LanguageCollection
            ' Both models get the same manual-mode bytes, and each shows only its own limits.
            objTable.ConvertSettingHexStringToByteBuffer(strManual)
            objTable.CopyData(DalnoMex.DataDirection.Receive)
            Dim objGrid As New DalnoMex.datagridTable
            objGrid.Initialize(New System.Data.DataTable)
            objTable.SetRowsAndColsNum()
            objTable.AddRowsAndColumnsToDatatable(objGrid)
            objTable.ConvertDataFromStructureToDataTable(objGrid)
            ' Skip(1) drops the mode row; column 1 holds each limit's value.
            listShown.Add(objGrid.GetDataTable.Rows.Cast(Of System.Data.DataRow).Skip(1).Select(Function(r) CStr(r(1))))

            ' Packed again for sending, every limit goes back where it came from.
            objTable.ConvertSettingHexStringToByteBuffer(New String("0"c, strManual.Length))
            objTable.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
            Assert.Equal(strManual, objTable.ConvertTableBufferToHexString)
        Next
        ' The broiler limits are 0x0064 = 100 and 0x0032 = 50. The breeder's scale limits are
        ' 0x00C8 = 200, 0x0096 = 150, 0x012C = 300 and 0x00FA = 250.
        Assert.Equal({"100", "50"}, listShown(0))
        Assert.Equal({"200", "150", "300", "250"}, listShown(1))

        ' In Auto mode only the mode row is shown.
        objBreeder.ConvertSettingHexStringToByteBuffer("0000" & strManual.Substring(4))
        objBreeder.CopyData(DalnoMex.DataDirection.Receive)
        objBreeder.SetRowsAndColsNum()
        ' SetRowsAndColsNum reads the mode and leaves only the mode row.
        Assert.Equal(1, objBreeder.TableTotalRows)
    End Sub

    <Fact>
    Public Sub TwoScaleSystemParametersNameTheCurvesOfTheModelAndHandThemToTheController()
        ' The language holds every curve name of both enums, so either model's names resolve.
        Dim listWords As New List(Of String)([Enum].GetNames(GetType(DalnoMex.eBreederCurveTypes)))
        listWords.AddRange([Enum].GetNames(GetType(DalnoMex.eTurkeyCurveTypes)))
        Dim dicExpected As New Dictionary(Of DalnoMex.RSC2_TYPES, String()) From {
            {DalnoMex.RSC2_TYPES.BREEDER, {"eBreederCurveTypes_Cobb500FFDO", "eBreederCurveTypes_Cob500FFOS"}},
            {DalnoMex.RSC2_TYPES.TURKEY, {"eTurkeyCurveTypes_Female", "eTurkeyCurveTypes_Male"}}}

        For Each objModel In dicExpected
            Dim objTable As New RSC2_Tables.SystemParameterBre
            ' RSC2Curve 4 differs from both scale curves, so its place in the output of
            ' UpdateVariables can be seen.
            objTable.InitializeTable(New RSC2Preferences With {.RSC2Type = objModel.Key, .RSC2Curve = 4})
            objTable.LangCollection = Words(listWords.ToArray)
            ' Scale 1 follows curve 2, scale 2 curve 3.
            objTable.ConvertSettingHexStringToByteBuffer("000203")
            objTable.CopyData(DalnoMex.DataDirection.Receive)
            Dim objGrid As New DalnoMex.datagridTable
            objGrid.Initialize(New System.Data.DataTable)
            objTable.SetRowsAndColsNum()
            objTable.AddRowsAndColumnsToDatatable(objGrid)
            objTable.ConvertDataFromStructureToDataTable(objGrid)
            ' There is one row per scale, with the name of its curve in column 1.
            Assert.Equal(objModel.Value, objGrid.GetDataTable.Rows.Cast(Of System.Data.DataRow).Select(Function(r) CStr(r(1))))

            ' cControl_RSC2.UpdateVariables reads: broiler curve, scale 1, scale 2.
            Dim listVariables As New List(Of Object)
            objTable.UpdateVariables(listVariables)
            ' The 4 comes from the preferences; the 2 and 3 come from the bytes after the empty
            ' one.
            Assert.Equal({4, 2, 3}, listVariables.Select(Function(o) CInt(o)))
        Next
    End Sub

End Class
