Public Class SmartFanValidationTests

    ''' <summary>
    ''' The Smart settings grid built from zeroed settings, with a cooling group, MV fan 1 and
    ''' on/off fan 3 installed.
    ''' </summary>
    Private Function SettingsGrid(ByVal objSettings As Smart.Settings, ByVal Version As Integer, ByVal Outputs As Smart.Analog_Outputs()) As DalnoMex.datagridTable
        Dim objPreferences As New SolnoLio.TablesPreferencesInitiator
        objPreferences.EventManager = New DalnoMex.clsEventsManager
        objPreferences.LangCollection = New DalnoMex.LanguageCollection
        objPreferences.Table_Version = Version
        objSettings.InitializeTable(objPreferences)
        objSettings.AnalogOutputsFunctions = New List(Of Smart.Analog_Outputs)(Outputs)
        objSettings.DeviceManager = New DeviceManager.clsDeviceManager(2, "OFF", "ON")
        objSettings.DeviceManager.CreateDevicesDB(New List(Of Byte) From {Smart.DevicesGroups.COOL, Smart.DevicesGroups.MV_FAN, Smart.DevicesGroups.ON_OFF_FAN},
                                                  New List(Of Integer) From {1, 1, 1},
                                                  New List(Of DeviceManager.enumIOType) From {DeviceManager.enumIOType.Relay, DeviceManager.enumIOType.Relay, DeviceManager.enumIOType.Relay})
        Return SmartTests.Grid(objSettings)
    End Function

    Private Function RowOf(ByVal objGrid As DalnoMex.datagridTable, ByVal Name As String) As Integer
        Dim intRow As Integer = -1
        DalnoMex.Utilities.GetValueFromGridByName(objGrid, Name, 0, intRow)
        Return intRow
    End Function

    ''' <summary>
    ''' Types a value into the named row, as the grid's cell edit does, and returns the value of
    ''' the other named row afterwards.
    ''' </summary>
    Private Function Edit(ByVal objSettings As Smart.Settings, ByVal objGrid As DalnoMex.datagridTable, ByVal Name As String, ByVal Value As String, ByVal Other As String) As Single
        objGrid(RowOf(objGrid, Name), 1) = Value
        objSettings.ValueValidation(RowOf(objGrid, Name), 1, objGrid)
        Return CSng(objGrid(RowOf(objGrid, Other), 1))
    End Function

    <Fact>
    Public Sub OnOffPairsKeepTheirGapWithinTheirRange()
        Dim objSettings As New Smart.Settings
        objSettings.SmartType = DalnoMex.SmartType.Controller_Smart_8C
        Dim objGrid = SettingsGrid(objSettings, 1, {Smart.Analog_Outputs.VAR_FAN, Smart.Analog_Outputs.INLET})

        ' Cooling on 5.0 and off 2.0: raising on to 6.0 leaves off where it is.
        objGrid(RowOf(objGrid, "CoolingSetting.Temp_On"), 1) = "5.0"
        objGrid(RowOf(objGrid, "CoolingSetting.Temp_Off"), 1) = "2.0"
        Assert.Equal(2.0F, Edit(objSettings, objGrid, "CoolingSetting.Temp_On", "6.0", "CoolingSetting.Temp_Off"))

        ' MV fan and on/off fan on at their maximum of 20.0: an off of 20.0 keeps on at 20.0.
        objGrid(RowOf(objGrid, "MvFanSetting.TemperatureOn#1"), 1) = "20.0"
        Assert.Equal(20.0F, Edit(objSettings, objGrid, "MvFanSetting.TemperatureOff#1", "20.0", "MvFanSetting.TemperatureOn#1"))
        objGrid(RowOf(objGrid, "OnOffFanSetting.Temp_On#0"), 1) = "20.0"
        Assert.Equal(20.0F, Edit(objSettings, objGrid, "OnOffFanSetting.Temp_Off#0", "20.0", "OnOffFanSetting.Temp_On#0"))
    End Sub

    <Fact>
    Public Sub VariableFanSectionsOfTheTwoOutputModelStartWithTheirHeaderRow()
        Dim objSettings As New Smart.Settings
        objSettings.SmartType = DalnoMex.SmartType.Smart_2
        objSettings.SmartTypeOriginal = DalnoMex.SmartType.Smart_2
        objSettings.ControllerVersionMinor = 6
        Dim objGrid = SettingsGrid(objSettings, 2, {Smart.Analog_Outputs.VAR_HEATER, Smart.Analog_Outputs.VAR_FAN, Smart.Analog_Outputs.VAR_FAN})

        ' The row above each Diff row is the section's header, which has no setting name.
        For Each strName In {"VarFanSetting.Diff", "VarFan2Setting.Diff"}
            Assert.Equal("", objGrid(RowOf(objGrid, strName) - 1, 2).ToString)
        Next
        Assert.Equal(objSettings.TableTotalRows, objGrid.GetDataTable.Rows.Count)
    End Sub

End Class
