Public Class RalsatorTests

    ''' <summary>
    ''' The table preferences fields FeedCalibration takes by name.
    ''' </summary>
    Public Class FeedCalibrationPreferences
        Public Table_Version As Integer = 5
        Public NumberOfSilos As Byte = 2
        Public LangCollection As New DalnoMex.LanguageCollection
    End Class

    Private Function ReadFeedCalibration(ByVal strHex As String, ByRef objGrid As DalnoMex.datagridTable) As Ralsator.FeedCalibration
        Dim objTable As New Ralsator.FeedCalibration
        objTable.InitializeTable(New FeedCalibrationPreferences)
        objTable.ConvertSettingHexStringToByteBuffer(strHex)
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        objGrid = New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        Return objTable
    End Function

    <Fact>
    Public Sub FeedCalibrationShowsTheAmountsReadAndPacksAnEditedAmount()
        ' Byte 0 is left empty; per silo: count method (0 pulse, 1 time), a pad byte, the amount
        ' (Single). Silo 1: pulse, 1.5; silo 2: time, 2.25.
        Dim strRead As String = "00" & "00" & "00" & "0000C03F" & "01" & "00" & "00001040"
        Dim objGrid As DalnoMex.datagridTable = Nothing
        Dim objTable As Ralsator.FeedCalibration = ReadFeedCalibration(strRead, objGrid)
        Assert.Equal(1.5, CDbl(objGrid(2, 1)))
        Assert.Equal(2.25, CDbl(objGrid(3, 1)))

        ' Amount 2 edited to 3; the count methods come back from the combo cells as their index.
        objGrid(3, 1) = 3
        Dim objView As New System.Windows.Forms.DataGridView
        objView.ColumnCount = 2
        objView.Rows.Add("", 0)
        objView.Rows.Add("", 1)
        objView.Rows.Add("", 1.5)
        objView.Rows.Add("", 3)
        Dim objDisplay As New DalnoMex.datagridDisplay
        objDisplay.Initialize(objView)
        objTable.UpdateStruct(objGrid, objDisplay)
        objTable.ConvertSettingHexStringToByteBuffer(New String("0"c, strRead.Length))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        Assert.Equal("00" & "00" & "00" & "0000C03F" & "01" & "00" & "00004040", objTable.ConvertTableBufferToHexString)
    End Sub

    <Fact>
    Public Sub FeedCalibrationRefusesAnAmountOutOfRange()
        Dim objGrid As DalnoMex.datagridTable = Nothing
        Dim objTable As Ralsator.FeedCalibration = ReadFeedCalibration("00" & "00" & "00" & "0000C03F" & "00" & "00" & "00001040", objGrid)
        ' The range message is a modal box: close this thread's message box as soon as it shows.
        Dim objTimer As System.Windows.Forms.Timer = MessageBoxesClosedAsTheyShow()
        objGrid(2, 1) = 1000
        objTable.ValueValidation(2, 1, objGrid)
        objTimer.Stop()
        Assert.Equal(1.5, CDbl(objGrid(2, 1)))
        ' A value inside the range stays.
        objGrid(2, 1) = 999
        objTable.ValueValidation(2, 1, objGrid)
        Assert.Equal(999, CDbl(objGrid(2, 1)))
    End Sub

    ''' <summary>
    ''' The table preferences fields AnalogSensors takes by name: version 6 with two input cards.
    ''' </summary>
    Public Class AnalogSensorsPreferences
        Public Table_Version As Integer = 6
        Public NofAnalogInputCards As Integer = 2
        Public LangCollection As DalnoMex.LanguageCollection = Words("AnalogSensor_", [Enum].GetNames(GetType(Ralsator.modConsts.AnalogSensorsCodes)))
    End Class

    ''' <summary>
    ''' A language collection whose text of each key is the key itself.
    ''' </summary>
    Private Shared Function Words(ByVal strPrefix As String, ByVal strNames As IEnumerable(Of String)) As DalnoMex.LanguageCollection
        Dim objLanguage As New DalnoMex.LanguageCollection
        For Each strName As String In strNames
            Dim objWord As New DalnoMex.ControllerLanguage(DalnoMex.Lang.ENGLISH)
            objWord.key = strPrefix & strName
            objWord.KeyLanguagesStr.AddRange({"", objWord.key})
            objLanguage.Add(objWord, objWord.key)
        Next
        Return objLanguage
    End Function

    <Fact>
    Public Sub AnalogSensorsOfTwoCardsShowTheSensorOfEachStoredCode()
        ' Byte 0 is left empty and byte 1 is an unused element, then one code per input, 11
        ' inputs a card: codes 1 to 9 are temperatures 1 to 9, 10 to 18 temperatures 10 to 18,
        ' 19 to 23 humidity in, humidity out, circuit breaker and the two vent positions. Card 1 input 1 is humidity in (19), card 2
        ' input 1 temperature 10 (10) and input 2 vent position 2 (23).
        Dim strRead As String = "00" & "00" & "13" & New String("0"c, 20) & "0A" & "17" & New String("0"c, 18)
        Dim objTable As New Ralsator.AnalogSensors
        objTable.InitializeTable(New AnalogSensorsPreferences)
        objTable.ConvertSettingHexStringToByteBuffer(strRead)
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        Assert.Equal("AnalogSensor_HumidityIn", CStr(objGrid(0, 1)))
        Assert.Equal("AnalogSensor_None", CStr(objGrid(1, 1)))
        Assert.Equal("AnalogSensor_Temperature10", CStr(objGrid(11, 1)))
        Assert.Equal("AnalogSensor_VentPosition2", CStr(objGrid(12, 1)))
    End Sub

    ''' <summary>
    ''' The table preferences fields the switch cards, the emergency setting and the levels by day
    ''' take by name.
    ''' </summary>
    Public Class VersionOnePreferences
        Public Table_Version As Integer = 1
        Public LangCollection As New DalnoMex.LanguageCollection
    End Class

    <Fact>
    Public Sub EmergencySettingKeepsFiveRowsACardWhenItsDataIsCopiedAgain()
        ' Byte 0 is left empty, then one type per switch card: card 8 is an emergency card (4),
        ' card 7 not available (3).
        Dim objCards As New Ralsator.SwitchCards
        objCards.InitializeTable(New VersionOnePreferences)
        objCards.ConvertSettingHexStringToByteBuffer("00" & "000000000000" & "03" & "04" & New String("0"c, 16))
        objCards.CopyData(DalnoMex.DataDirection.DATA_TO_PC)

        Dim objTable As New Ralsator.EmergencySetting
        objTable.InitializeTable(New VersionOnePreferences, New List(Of Object) From {objCards})
        ' Read, then sent: each copies the data.
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        Assert.Equal(5, objGrid.GetDataTable.Rows.Count)
    End Sub

    ''' <summary>
    ''' The table preferences fields Last100Weights takes by name: version 1, one scale per channel.
    ''' </summary>
    Public Class LastWeightsPreferences
        Public Table_Version As Integer = 1
        Public ScaleMode As DalnoMex.ScaleMode = DalnoMex.ScaleMode.MIXED
        Public LangCollection As New DalnoMex.LanguageCollection
    End Class

    <Fact>
    Public Sub Last100WeightsShowsTheNewestWeightFirstWhenThePointerIsAMultipleOf100()
        ' Byte 0 is left empty, then 100 weights (grams, Shorts) per channel: female 1, male 1,
        ' female 2, male 2. Scale 1 weighed 1.000 first (slot 0) and 2.450 last (slot 99); its
        ' pointer counts 200 weighings, so the buffer has wrapped once and ends at slot 99.
        Dim strRead As String = "00" & "E803" & New String("0"c, 98 * 4) & "9209" & New String("0"c, 300 * 4)
        Dim objPointer As New Ralsator.WeightPointer
        objPointer(0) = 200
        Dim objTable As New Ralsator.Last100Weights
        objTable.InitializeTable(New LastWeightsPreferences, New List(Of Object) From {objPointer})
        objTable.ConvertSettingHexStringToByteBuffer(strRead)
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        ' A failed fill shows a modal message box: close this thread's message box as soon as it
        ' shows.
        Dim objTimer As System.Windows.Forms.Timer = MessageBoxesClosedAsTheyShow()
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        objTimer.Stop()
        Assert.Equal(100, objGrid.GetDataTable.Rows.Count)
        Assert.Equal(2.45, CDbl(objGrid(0, 1)))
        Assert.Equal(1.0, CDbl(objGrid(99, 1)))
    End Sub

    <Fact>
    Public Sub MinMaxLevelDayPutsBackTheDayLastAcceptedWhenTheDayIsCleared()
        ' By day (the level control's first mode), all days 0: the grid shows day, min and max.
        Dim objTable As New Ralsator.MinMaxLevelDay
        objTable.InitializeTable(New VersionOnePreferences)
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        objGrid(0, 0) = 7
        objTable.ValueValidation(0, 0, objGrid)
        Assert.Equal(1, CInt(objGrid(0, 1)))
        ' An emptied cell takes the value last accepted.
        objGrid(0, 0) = ""
        objTable.ValueValidation(0, 0, objGrid)
        Assert.Equal(7, CInt(objGrid(0, 0)))
    End Sub

End Class
