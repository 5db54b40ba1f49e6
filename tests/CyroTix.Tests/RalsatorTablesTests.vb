Public Class RalsatorTablesTests

    ''' <summary>
    ''' The table preferences fields the tables take by name.
    ''' </summary>
    Public Class TablePreferences
        Public Table_Version As Integer = 1
        Public LangCollection As New DalnoMex.LanguageCollection
        Public HumiditySensorsStatus As DalnoMex.EXIST_STATUS() = {DalnoMex.EXIST_STATUS.EXIST, DalnoMex.EXIST_STATUS.EXIST}
        Public VentMode As DalnoMex.VentMode = DalnoMex.VentMode.PRECISION
        Public TemperatureUnit As DalnoMex.TempUnits = DalnoMex.TempUnits.Celsius
        Public NofAnalogInputCards As Integer = 1
    End Class

    Private Function FilledGrid(ByVal objTable As SolnoLio.cTable) As DalnoMex.datagridTable
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        Return objGrid
    End Function

    <Fact>
    Public Sub TimerSettingsShowsEachTimersOnTimeUnderTheOnHeader()
        ' Record 0, then timer 1: on 10 s, off 20 s (two Shorts, on first).
        Dim objTable As New Ralsator.TimerSettings
        objTable.Table_Version = 1
        objTable.TableSize = 20
        objTable.ConvertSettingHexStringToByteBuffer("00" & "00000000" & "0A001400" & New String("0"c, 24))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Dim objGrid As DalnoMex.datagridTable = FilledGrid(objTable)
        ' Column 1 is headed PP_OnSec and column 2 PP_OffSec.
        Assert.Equal({"1", "10", "20"}, objGrid.GetDataTable.Rows(0).ItemArray.Select(Function(o) CStr(o)).ToArray)
    End Sub

    <Fact>
    Public Sub PCIInfoShowsTheCardsOfAHouseWithOneAnalogInputCard()
        ' Analog input card 1 in slot 1, no other card.
        Dim objTable As New Ralsator.PCI_Info
        objTable.Table_Version = 1
        objTable.LangCollection = New DalnoMex.LanguageCollection
        objTable.ConvertSettingHexStringToByteBuffer("00" & "01" & New String("0"c, 48))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Dim objGrid As DalnoMex.datagridTable = FilledGrid(objTable)
        ' Eleven rows: the card labels and states, then the counts of the four switched card types.
        Assert.Equal(11, objGrid.GetDataTable.Rows.Count)
        Assert.Equal({"0", "0"}, {CStr(objGrid(10, 1)), CStr(objGrid(10, 2))})
    End Sub

    <Fact>
    Public Sub HumidityFactorLetsTheFactorOfAnExistingSensorBeEdited()
        Dim objPreferences As New TablePreferences
        Dim objReading As New Ralsator.HumidityReading
        objReading.InitializeTable(objPreferences)
        Dim objTable As New Ralsator.HumidityFactor
        objTable.InitializeTable(objPreferences, New List(Of Object) From {objReading})
        Dim objGrid As DalnoMex.datagridTable = FilledGrid(objTable)
        Using objForm As New System.Windows.Forms.Form
            Dim objView As New System.Windows.Forms.DataGridView
            objForm.Controls.Add(objView)
            objView.DataSource = objGrid.GetDataTable
            objForm.Show()
            Dim objDisplay As New DalnoMex.datagridDisplay
            objDisplay.Initialize(objView)
            Assert.True(objTable.PrepareGridForDisplay(objDisplay))
            ' The factor (column 2) of the inside sensor can be edited; its reading can't.
            Assert.False(objView(2, 0).ReadOnly)
            Assert.True(objView(1, 0).ReadOnly)
        End Using
    End Sub

    <Fact>
    Public Sub RelayLayoutKeepsTheFunctionsReadWhenCopiedOutTwice()
        ' Slot 0, then relay 1 with the controller's code 10: the layout shows it as RADIANT1HIGH.
        Dim objTable As New Ralsator.RelayLayout
        objTable.Table_Version = 7
        objTable.TableSize = 162
        objTable.ConvertSettingHexStringToByteBuffer("00" & "0000" & "0A00" & New String("0"c, 79 * 4))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Assert.Equal(Ralsator.Relays.RADIANT1HIGH, objTable(1))
        ' Copying out for two sends leaves the functions as they were read.
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        Assert.Equal(Ralsator.Relays.RADIANT1HIGH, objTable(1))
    End Sub

    <Fact>
    Public Sub StaticPressurePutsBackAnAtticOpeningItsByteCannotHold()
        ' Classic mode, version 3: row 11 is the attic advance opening, one byte of the table.
        Dim objTable As New Ralsator.Sys_StaticPressure
        objTable.InitializeTable(New TablePreferences With {.Table_Version = 3, .VentMode = DalnoMex.VentMode.Classic_Mechanic})
        objTable.ConvertSettingHexStringToByteBuffer(New String("0"c, 2 * 23))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Dim objGrid As DalnoMex.datagridTable = FilledGrid(objTable)
        ' The range message is a modal box: close this thread's message box as soon as it shows.
        Dim objTimer As System.Windows.Forms.Timer = MessageBoxesClosedAsTheyShow()
        objGrid(11, 1) = 280
        objTable.ValueValidation(11, 1, objGrid)
        objTimer.Stop()
        Assert.Equal(0, CInt(objGrid(11, 1)))
        ' The largest opening a byte holds stays, and is saved.
        objGrid(11, 1) = 255
        objTable.ValueValidation(11, 1, objGrid)
        Dim objDisplay As DalnoMex.datagridDisplay = DisplayOf(objGrid)
        objTable.PrepareGridForDisplay(objDisplay)
        objTable.UpdateStruct(objGrid, objDisplay)
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        Assert.Equal("FF", objTable.ConvertTableBufferToHexString.Substring(2 * 12, 2))
    End Sub

    <Fact>
    Public Sub TempDefinitionOfTwoCardsSavesSensor16AndShowsNoSensorItsWordCannotHold()
        ' Version 6: record 0, then record 1 for heater 1 (code 1) following no sensor; each
        ' record is the device code and the sensor mask, two Shorts.
        Dim objTable As New Ralsator.TempDefinition
        objTable.InitializeTable(New TablePreferences With {.Table_Version = 6, .NofAnalogInputCards = 2})
        objTable.TableSize = 8
        objTable.ConvertSettingHexStringToByteBuffer("00" & "00000000" & "0100" & "0000")
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Dim objGrid As DalnoMex.datagridTable = FilledGrid(objTable)
        ' The label column, then one check column per sensor the 16-bit mask holds.
        Assert.Equal(17, objGrid.GetDataTable.Columns.Count)
        objGrid(0, 16) = True
        objTable.UpdateStruct(objGrid, Nothing)
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        Assert.Equal("00" & "00000000" & "0100" & "0080", objTable.ConvertTableBufferToHexString)
    End Sub

    <Fact>
    Public Sub TempCalibrationShowsAFactorInFahrenheitAsNineFifthsOfItsCelsiusValue()
        ' Version 3, one card: nine factors (thousandths), nine unused Shorts, nine readings
        ' (hundredths). Sensor 1: factor 1.5 (1500) at 23.5 (2350).
        Dim objTable As New Ralsator.TempCalibrationVersion3
        objTable.InitializeTable(New TablePreferences With {.Table_Version = 3, .TemperatureUnit = DalnoMex.TempUnits.Farenheit})
        objTable.ConvertSettingHexStringToByteBuffer("00" & "DC05" & New String("0"c, 68) & "2E09" & New String("0"c, 32))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Dim objGrid As DalnoMex.datagridTable = FilledGrid(objTable)
        ' A difference of 1.5 C is 2.7 F, as the factor's limits of 5 C and 9 F take it.
        Assert.Equal(2.7, CDbl(objGrid(0, 2)), 3)
    End Sub

    <Fact>
    Public Sub StaticPressureKeepsTheFanOpeningBelowAHigherMinimumTunnelLevel()
        ' Standard mode, version 2: row 6 is the minimum tunnel level, row 7 the transition's fan
        ' opening, which may not pass it.
        Dim objTable As New Ralsator.Sys_StaticPressure
        objTable.InitializeTable(New TablePreferences With {.Table_Version = 2, .VentMode = DalnoMex.VentMode.STANDARD})
        objTable.ConvertSettingHexStringToByteBuffer(New String("0"c, 2 * 23))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Dim objGrid As DalnoMex.datagridTable = FilledGrid(objTable)
        objGrid(6, 1) = 9
        objTable.ValueValidation(6, 1, objGrid)
        objGrid(7, 1) = 9
        objTable.ValueValidation(7, 1, objGrid)
        ' Raising the level to 10 leaves the opening of 9 as it is.
        objGrid(6, 1) = 10
        objTable.ValueValidation(6, 1, objGrid)
        Assert.Equal(9, CInt(objGrid(7, 1)))
    End Sub

End Class
