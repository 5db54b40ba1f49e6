Public Class Controller409TablesTests

    ''' <summary>The table preferences fields the tables take by name: tunnel fan 1 (65) and exhaust fan 2 (86) are laid out.</summary>
    Public Class TablePreferences
        Public Table_Version As Integer
        Public RelaysLayout As Object() = {CShort(65), CShort(86), CShort(0), CShort(0)}
        Public LangCollection As New DalnoMex.LanguageCollection
        Public SetRelayLanguageGetStringFunction As SolnoLio.cPlatinumTable.GetRelayLanguageStringDelegate = Function(intRelay) "Relay" & intRelay
    End Class

    ''' <summary>Reaches the humidity and CO2 section with the tables InitializeTable takes by type name.</summary>
    Private Class SystemParameters409
        Inherits Controller_409_Tables.SystemParameters
        Public Function HumidityAndCO2Rows(ByVal objHumidity As Object, ByVal objCO2 As Object, ByVal objCO2New As Object) As DalnoMex.datagridTable
            m_objSys_Humidity = objHumidity
            m_objSys_CO2 = objCO2
            m_objSys_CO2New = objCO2New
            header_rows_list = New List(Of Integer)
            combo_rows = New List(Of Object)
            Decimal_rows = New List(Of Object)
            LangCollection = New DalnoMex.LanguageCollection
            Dim objGrid As New DalnoMex.datagridTable
            objGrid.Initialize(New System.Data.DataTable)
            objGrid.AddColumns(4)
            UpdateHumidityAndCO2ANdMinMaxLevelSetInGrid(objGrid, 0, 0, 0, 0)
            Return objGrid
        End Function
    End Class

    Private Shared Function ReadTable(Of T As SolnoLio.cPlatinumTable)(ByVal objTable As T, ByVal intVersion As Integer, ByVal strHex As String) As T
        objTable.InitializeTable(New TablePreferences With {.Table_Version = intVersion})
        objTable.ConvertSettingHexStringToByteBuffer(strHex)
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Return objTable
    End Function

    Private Shared Function CO2TreatmentRow(ByVal intCO2NewVersion As Integer) As String
        Dim objHumidity = ReadTable(New Controller_409_Tables.Sys_Humidity, 4, New String("0"c, 40))
        ' Old CO2 table: fan code 65 (tunnel fan 1), treatment yes.
        Dim objCO2 = ReadTable(New Controller_409_Tables.Sys_CO2, 4, "00" & "4100" & "01" & "00")
        ' New CO2 table: two temperatures, then fan code 86 (exhaust fan 2).
        Dim objCO2New = ReadTable(New Controller_409_Tables.Sys_CO2New, intCO2NewVersion, "00" & "00000000" & "00000000" & "5600" & "00" & "00")
        Dim objGrid = New SystemParameters409().HumidityAndCO2Rows(objHumidity, objCO2, objCO2New)
        For intRow As Integer = 0 To objGrid.GetDataTable.Rows.Count - 1
            If Convert.ToString(objGrid(intRow, 2)) = "Sys_CO2_Treatment" Then Return Convert.ToString(objGrid(intRow, 1))
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub SystemParametersShowsTheCO2TreatmentOfSysCO2NewFromVersion5AndOfSysCO2Before()
        ' The device text ends with the fan number: exhaust fan 2 from Sys_CO2New, tunnel fan 1 from Sys_CO2.
        Assert.Equal("2", CO2TreatmentRow(5))
        Assert.Equal("1", CO2TreatmentRow(4))
    End Sub

    <Fact>
    Public Sub TempDefinitionShowsEachRowsOwnSensorsAndNumber()
        ' Record 1: heater 1 on sensor 2; record 2: the attic (270), on sensor 1, has no number.
        Dim objTable As New Controller_409_Tables.TempDefinition
        objTable.InitializeTable(New TablePreferences With {.Table_Version = 7})
        objTable.TableSize = 145 * 6
        objTable.ConvertSettingHexStringToByteBuffer("00" & New String("0"c, 12) & "0100" & "02000000" & "0E01" & "01000000" & New String("0"c, 142 * 12))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        objTable.SetRowsAndColsNum()
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)

        Assert.Equal({"0", "1", "0"}, Enumerable.Range(1, 3).Select(Function(c) CStr(objGrid(0, c))).ToArray)
        Assert.Equal({"1", "0", "0"}, Enumerable.Range(1, 3).Select(Function(c) CStr(objGrid(1, c))).ToArray)
        ' The labels' group texts are empty here (no language loaded): only the number follows.
        Assert.Equal(" 1", CStr(objGrid(0, 0)))
        Assert.Equal(" ", CStr(objGrid(1, 0)))
    End Sub

End Class
