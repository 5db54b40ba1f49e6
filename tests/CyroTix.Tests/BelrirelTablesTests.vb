Public Class BelrirelTablesTests

    ''' <summary>
    ''' Builds the grid of a system parameters table read from an all-zero buffer of the given
    ''' size, but for the bytes given at their place in the data (0-based, after the pad byte).
    ''' </summary>
    Private Function ShowSystemParameters(ByVal intSize As Integer, ByVal intUnit As DalnoMex.TempUnits, ByVal intAt As Integer, ByVal bytData As Byte()) As DalnoMex.datagridTable
        Dim bytBuffer(intSize) As Byte
        Array.Copy(bytData, 0, bytBuffer, 1 + intAt, bytData.Length)
        Dim objTable As New Belrirel.SystemParameters
        objTable.InitializeTable(New BelrirelTests.TablePreferences With {.Table_Version = 6, .TableSize = intSize}, New List(Of Object) From {New Belrirel.FeedCon})
        objTable.TemperatureUnit = intUnit
        objTable.FeedInventory = New Single() {0, 0}
        objTable.ConvertSettingHexStringToByteBuffer(DalnoMex.Utilities.BytesToHex(bytBuffer))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        Return objGrid
    End Function

    <Fact>
    Public Sub SystemParametersWithoutTheCO2ByteShowsEveryRow()
        ' A 161-byte table has no CO2 byte: its 101 rows end with the twelfth curtain mode.
        Dim objGrid As DalnoMex.datagridTable = ShowSystemParameters(161, DalnoMex.TempUnits.C, 0, New Byte() {})
        Assert.Equal(101, objGrid.GetDataTable.Rows.Count)
        Assert.Equal("Sys_CurtainsSetup_Struct.mode12", CStr(objGrid(100, 2)))
        Assert.Null(DalnoMex.Utilities.GetRowNumFromGridByName(objGrid, "Sys_CO2Level_Struct.CO2TreatmentBelowHeat"))
    End Sub

    <Fact>
    Public Sub SystemParametersShowsTheHeaterDifferencesInTheTemperatureUnit()
        ' A high heater difference of 2.0 (data bytes 22 to 25) is shown in Fahrenheit as 3.6, as
        ' the other differences are, and as it is read back.
        Dim objGrid As DalnoMex.datagridTable = ShowSystemParameters(162, DalnoMex.TempUnits.Fahrenheit, 22, BitConverter.GetBytes(2.0F))
        Assert.Equal("3.6", CStr(DalnoMex.Utilities.GetValueFromGridByName(objGrid, "Sys_TempCurve_Struct.High_Heater_Diff")))
    End Sub

    <Fact>
    Public Sub LastWeightsOfAScaleCountedTwiceRoundShowItsHundredSlots()
        ' MODE_M (mixed); scale 0 has counted 200 weighings, so its ring was filled exactly twice.
        Dim objMode As New Belrirel.ScaleGeneralSetting
        objMode.InitializeTable(New BelrirelTests.TablePreferences With {.Table_Version = 6, .TableSize = 5})
        objMode.ConvertSettingHexStringToByteBuffer("00" & "0100000000")
        objMode.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Dim objPointer As New Belrirel.WeightPointer
        objPointer.InitializeTable(New BelrirelTests.TablePreferences With {.TableSize = 16})
        objPointer.ConvertSettingHexStringToByteBuffer("00" & DalnoMex.Utilities.BytesToHex(BitConverter.GetBytes(200)) & New String("0"c, 24))
        objPointer.CopyData(DalnoMex.DataDirection.DATA_TO_PC)

        ' Slot 0 of scale 0 holds 1.000, slot 99 (the newest) 1.500.
        Dim bytWeights(800) As Byte
        Array.Copy(BitConverter.GetBytes(CShort(1000)), 0, bytWeights, 1, 2)
        Array.Copy(BitConverter.GetBytes(CShort(1500)), 0, bytWeights, 1 + 99 * 2, 2)
        Dim objTable As New Belrirel.Last100Weights
        objTable.InitializeTable(New BelrirelTests.TablePreferences With {.TableSize = 800}, New List(Of Object) From {objMode, objPointer})
        objTable.ConvertSettingHexStringToByteBuffer(DalnoMex.Utilities.BytesToHex(bytWeights))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)

        ' A failure to fill the grid shows a modal box: close this thread's message box as soon as it shows.
        Dim objTimer As System.Windows.Forms.Timer = MessageBoxesClosedAsTheyShow()
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        objTimer.Stop()

        ' Newest first: row 0 shows slot 99, row 99 slot 0.
        Assert.Equal(100, objGrid.GetDataTable.Rows.Count)
        Assert.Equal(1.5, CDbl(objGrid(0, 1)))
        Assert.Equal(100, CInt(objGrid(99, 0)))
        Assert.Equal(1.0, CDbl(objGrid(99, 1)))
    End Sub

    ''' <summary>
    ''' A grid cell the user clears (a bound cell then holds DBNull) does not convert: the table's copy
    ''' stops partway, and the Set must send nothing. The scale settings are shown through
    ''' BirdScaleSetting, which hands the copy to the table of the scale's mode.
    ''' </summary>
    <Theory>
    <InlineData("AlarmSetting", 6, 1, 1)>
    <InlineData("BirdCurve", 1, 0, 2)>
    <InlineData("BirdInventory", 1, 3, 2)>
    <InlineData("BirdScaleSetting_MIXED", 6, 4, 1)>
    <InlineData("BirdScaleSetting_SEXED", 6, 4, 1)>
    <InlineData("Time", 1, 0, 1)>
    <InlineData("FeedInventory", 1, 0, 3)>
    <InlineData("ScaleLayout", 1, 1, 1)>
    <InlineData("ScaleGeneralSetting", 6, 2, 1)>
    Public Sub TablesStopTheSendWhenACellIsLeftEmpty(ByVal strTable As String, ByVal intVersion As Integer, ByVal intRow As Integer, ByVal intColumn As Integer)
        ' The failure shows a modal box: close this thread's message box as soon as it shows.
        Dim objTimer As System.Windows.Forms.Timer = MessageBoxesClosedAsTheyShow()
        Dim objTable As SolnoLio.cTable = CType(Activator.CreateInstance(GetType(Belrirel.AlarmSetting).Assembly.GetType("Belrirel." & strTable)), SolnoLio.cTable)
        objTable.InitializeTable(New BelrirelTests.TablePreferences With {.Table_Version = intVersion}, New List(Of Object) From {
            New Belrirel.Sys_Alarm_Setting, New Belrirel.ScaleReference, New Belrirel.ScaleTimes, New Belrirel.ScaleGeneralSetting, New Belrirel.Time,
            New Belrirel.WeekOfFlock With {.Day = 1, .Month = 1}, New Belrirel.HistoryMortality, New Belrirel.Sys_FeedInv, New Belrirel.ScaleLayout})
        objTable.SetDateFormat()
        If strTable.StartsWith("BirdScaleSetting_") Then
            ' As BirdScaleSetting's ReadData makes it the active table.
            Dim objShown As New Belrirel.BirdScaleSetting
            GetType(Belrirel.BirdScaleSetting).GetField("_ActiveScaleSettingMode", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(objShown, objTable)
            objTable = objShown
        End If
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        Dim objDisplay As DalnoMex.datagridDisplay = DisplayOf(objGrid)
        objTable.PrepareGridForDisplay(objDisplay)
        ' The grid as shown converts whole; then one cell is cleared.
        Dim blnAbortTransmit As Boolean
        objTable.UpdateStruct(objGrid, objDisplay, blnAbortTransmit)
        Assert.False(blnAbortTransmit)

        objGrid(intRow, intColumn) = DBNull.Value
        objTable.UpdateStruct(objGrid, objDisplay, blnAbortTransmit)
        objTimer.Stop()
        Assert.True(blnAbortTransmit)
    End Sub

    <Fact>
    Public Sub ServiceHumidityReadsEachHumidityFromItsOwnPlace()
        ' Pad byte, then the two humidities as Singles: 40 and 60.
        Dim objTable As New Belrirel.ServiceHumidity
        objTable.Table_Version = 1
        objTable.ConvertSettingHexStringToByteBuffer("00" & DalnoMex.Utilities.BytesToHex(BitConverter.GetBytes(40.0F)) & DalnoMex.Utilities.BytesToHex(BitConverter.GetBytes(60.0F)))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Assert.Equal({40.0F, 60.0F}, {objTable(0), objTable(1)})
    End Sub

    <Theory>
    <InlineData(5, "01" & "0203040506" & "0708" & "090A" & "0B" & "0C")>
    <InlineData(6, "01" & "09" & "0203040506" & "0708" & "0B" & "0C")>
    Public Sub PlugAndPlayReadsEachCardFromItsOwnPlace(ByVal intVersion As Integer, ByVal strData As String)
        ' Alarm 1, slots 2 to 6, analog inputs 7 and 8, digital 9 (and 10 in version 5), analog out 11, scale 12.
        Dim objTable As New Belrirel.PlugAndPlay
        objTable.Table_Version = intVersion
        objTable.ConvertSettingHexStringToByteBuffer("00" & strData)
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Assert.Equal({1, 7, 8, 9, 11, 12}, {objTable.Alarm, objTable(1), objTable(2), objTable.Digital(0), objTable.AnalogOut, objTable.Scales}.Select(Function(b) CInt(b)))
    End Sub

    <Fact>
    Public Sub ScaleReferenceReadsEachWeightFromItsOwnPlace()
        ' Pad byte, then the two reference weights as Singles: 1.5 and 2.5.
        Dim objTable As New Belrirel.ScaleReference
        objTable.Table_Version = 1
        objTable.ConvertSettingHexStringToByteBuffer("00" & DalnoMex.Utilities.BytesToHex(BitConverter.GetBytes(1.5F)) & DalnoMex.Utilities.BytesToHex(BitConverter.GetBytes(2.5F)))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Assert.Equal({1.5F, 2.5F}, {objTable(0), objTable(1)})
    End Sub

    <Fact>
    Public Sub WeatherTablesReadEachValueFromItsOwnPlace()
        ' Outside weather: rain (Short 0), four Singles of 0, then the wind direction 270.
        Dim objOut As New Belrirel.WeatherOut
        objOut.Table_Version = 1
        objOut.ConvertSettingHexStringToByteBuffer("00" & "0000" & New String("0"c, 32) & DalnoMex.Utilities.BytesToHex(BitConverter.GetBytes(270.0F)))
        objOut.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Assert.Equal(270.0F, objOut.WindDirection)
        ' Station: temperature 25 and humidity 60, six more Shorts of 0, rain 0, house 3.
        Dim objStation As New Belrirel.WeatherStation
        objStation.Table_Version = 1
        objStation.ConvertSettingHexStringToByteBuffer("00" & "1900" & "3C00" & New String("0"c, 24) & "00" & "03")
        objStation.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Assert.Equal({25S, 60S, 3S}, {objStation.Temperature, objStation.Humidity, CShort(objStation.HouseNumber)})
    End Sub

    <Fact>
    Public Sub SexedScaleSettingShowsItsRowNamesInTheLanguage()
        Dim objWord As New DalnoMex.ControllerLanguage(DalnoMex.Lang.ENGLISH)
        objWord.key = "PPE_Scale_Sexed0"
        objWord.KeyLanguagesStr.AddRange({"", "Begin time"})
        Dim objPreferences As New BelrirelTests.TablePreferences With {.Table_Version = 6}
        objPreferences.LangCollection.Add(objWord, objWord.key)
        Dim objTable As New Belrirel.BirdScaleSetting_SEXED
        objTable.InitializeTable(objPreferences, New List(Of Object) From {New Belrirel.ScaleReference, New Belrirel.ScaleTimes})
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        Assert.Equal("Begin time", CStr(objGrid(0, 0)))
    End Sub

End Class
