''' <summary>
''' Tests for how the smart tables check edited values and for the relay rules. Each table test
''' builds a grid from the table's structure, writes a value into column 1, and runs the table's own
''' validation. Where a kept value matters, the test writes the grid back with UpdateStruct and
''' builds a fresh grid to check the round trip. The relay test registers a single rule and queries
''' models and devices that rule does not cover.
''' </summary>
Public Class SmartTargetsAndRelayRulesTests

    ''' <summary>
    ''' Gives InitializeTable a version of 1 and an empty language collection, with no message
    ''' assembly, so these tables never reach a controller.
    ''' </summary>
    Public Class TablePreferences
        Public Table_Version As Integer = 1
        Public LangCollection As New DalnoMex.LanguageCollection
    End Class

    ''' <summary>
    ''' The table's grid as the program builds it, from the values the table holds.
    ''' </summary>
    Private Function Grid(ByVal objTable As Smart.cSmartTable) As DalnoMex.datagridTable
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        ' Called first because TableTotalColumns and TableTotalRows are read on the next two
        ' lines.
        objTable.SetRowsAndColsNum()
        objGrid.AddColumns(objTable.TableTotalColumns)
        objGrid.AddRows(objTable.TableTotalRows)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        Return objGrid
    End Function

    ''' <summary>
    ''' Validates a typed value, closing the range message box it may show.
    ''' </summary>
    Private Sub Validate(ByVal objTable As Smart.cSmartTable, ByVal objGrid As DalnoMex.datagridTable, ByVal intRow As Integer, ByVal strValue As String)
        ' The timer is obtained before the value is written, so a message box raised by the
        ' validation does not hold the test.
        Dim objTimer As System.Windows.Forms.Timer = MessageBoxesClosedAsTheyShow()
        ' Column 1 holds the value in every table these tests use.
        objGrid(intRow, 1) = strValue
        objTable.ValueValidation(intRow, 1, objGrid)
        objTimer.Stop()
    End Sub

    <Fact>
    Public Sub TargetHumidityRefusesADelayItsByteCannotHold()
        Dim objTable As New Smart.ControlTargetHumidity
        objTable.InitializeTable(New TablePreferences)
        Dim objGrid = Grid(objTable)
        ' 300 is more than the 255 a byte can hold, so the test expects the cell to fall to "0".
        Validate(objTable, objGrid, 1, "300")
        Assert.Equal("0", CStr(objGrid(1, 1)))
        ' 255 is the largest byte value, so it must survive UpdateStruct and a freshly built grid.
        Validate(objTable, objGrid, 1, "255")
        objTable.UpdateStruct(objGrid, Nothing)
        Assert.Equal("255", CStr(Grid(objTable)(1, 1)))
    End Sub

    <Fact>
    Public Sub TargetTemperatureKeepsTheLaterDaysWhenADayIsRefused()
        ' The heat cycle: temperatures on rows 0, 2, 4, 6 and their days (5, 10, 20, 30) on rows 1, 3, 5, 7.
        Dim objTable As New Smart.ControlTargetTemp
        objTable.InitializeTable(New TablePreferences)
        objTable.SmartCurve = Smart.enumSmartCurve.Curve_3
        Dim objGrid = Grid(objTable)
        objGrid(1, 1) = "5"
        objGrid(3, 1) = "10"
        objGrid(5, 1) = "20"
        objGrid(7, 1) = "30"
        ' Takes the typed days into the table before the refused entry, so the assertion expects
        ' 1000 on row 1 to give way to 5 with 10, 20 and 30 untouched.
        objTable.UpdateHelpArray(objGrid)
        Validate(objTable, objGrid, 1, "1000")
        Assert.Equal({"5", "10", "20", "30"}, {1, 3, 5, 7}.Select(Function(r) CStr(objGrid(r, 1))))
    End Sub

    <Fact>
    Public Sub TargetTemperatureKeepsATemperatureTypedInFahrenheit()
        Dim objTable As New Smart.ControlTargetTemp
        objTable.InitializeTable(New TablePreferences)
        objTable.SmartCurve = Smart.enumSmartCurve.Curve_3
        objTable.TemperatureUnit = DalnoMex.TempUnits.Fahrenheit
        Dim objGrid = Grid(objTable)
        ' 68 °F is kept as 20 °C and shown as 68.0 again.
        objGrid(0, 1) = "68"
        ' (68 − 32) × 5 / 9 = 20 °C is stored, and 20 × 9 / 5 + 32 gives 68 again, shown with one
        ' decimal.
        objTable.UpdateStruct(objGrid, Nothing)
        Assert.Equal("68.0", CStr(Grid(objTable)(0, 1)))
    End Sub

    <Fact>
    Public Sub RelayRulesAnswerForAModelOrDeviceTheyDoNotHold()
        ' Only relay 2 of HOOD_FLOOR_HOOD_4 gets a rule here, with MV_FAN as its one option,
        ' labelled "2".
        Dim objRules As New Smart.RelayOptionManager(Function(g As Byte) CType(g, Smart.DevicesGroups).ToString, "Relay")
        objRules.CreateRelayOptionForSmart(Smart.RelaysNames.Relay_2, DalnoMex.SmartType.HOOD_FLOOR_HOOD_4, {Smart.DevicesGroups.MV_FAN}, {"2"})
        ' The 6 relay model has no rules; the V model of the 4 relay one takes the plain model's.
        Assert.False(objRules.RelayExist(Smart.RelaysNames.Relay_2, DalnoMex.SmartType.Controller_Smart_6C))
        Assert.True(objRules.RelayExist(Smart.RelaysNames.Relay_2, DalnoMex.SmartType.Controller_Smart_4CV))
        Dim objFan As New DalnoMex.DeviceID
        objFan.GroupID = Smart.DevicesGroups.MV_FAN
        objFan.DeviceNumber = 1
        ' The constructor's "Relay" prefix and the number 2 give "Relay 2".
        Assert.Equal("Relay 2", objRules.GetRelayHeaderForDevice(Smart.RelaysNames.Relay_2, objFan, DalnoMex.SmartType.Controller_Smart_4CV))
        ' A light is no option of relay 2.
        Dim objLight As New DalnoMex.DeviceID
        objLight.GroupID = Smart.DevicesGroups.LIGHT
        ' Both lookups answer with an empty string instead of failing when the device's group is
        ' not among the relay's options.
        Assert.Equal("", objRules.GetDeviceIDString(Smart.RelaysNames.Relay_2, objLight, DalnoMex.SmartType.Controller_Smart_4C))
        Assert.Equal("", objRules.GetRelayHeaderForDevice(Smart.RelaysNames.Relay_2, objLight, DalnoMex.SmartType.Controller_Smart_4C))
    End Sub

End Class
