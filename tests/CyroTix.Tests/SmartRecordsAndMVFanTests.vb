''' <summary>
''' The Smart 4, 6 and 8 relay tables: the system parameter records as the controller holds them,
''' and the MV fan rows of the settings tables in Fahrenheit.
''' </summary>
Public Class SmartRecordsAndMVFanTests

    Private Shared Function Field(ByVal objType As Type, ByVal strName As String) As Reflection.FieldInfo
        Return objType.GetField(strName, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
    End Function

    Private Shared ReadOnly Buffer As Reflection.FieldInfo = Field(GetType(SolnoLio.cTable), "conv_buf")

    <Fact>
    Public Sub SystemParameterRecordsKeepEachFieldAtItsOffset()
        ' The 6 and 8 relay records alike, data from index 1: curve at 3, relay 1 at 4, the
        ' curtains (Shorts) from 17, Empty_House at 25, the analog outputs (Shorts) at 27 and 29,
        ' Allow_Natural at 31.
        Dim bytRecord(32) As Byte
        bytRecord(3) = 2 : bytRecord(4) = 1 : bytRecord(17) = 4 : bytRecord(18) = 1
        bytRecord(25) = 1 : bytRecord(27) = 2 : bytRecord(31) = 1
        For Each objTable As Object In {New Smart.ControlSystemParameter6, New Smart.ControlSystemParameter8}
            objTable.Table_Version = 5
            Buffer.SetValue(objTable, bytRecord.Clone)
            objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
            Assert.Equal({2, 1, 1, 2, 1}, {CInt(objTable.mTemp_Curve), CInt(objTable.mRelay1), CInt(objTable.mEmptyHouse), CInt(objTable.mAnalogOutput1), CInt(objTable.mAllow_Natural)})
            ' Sent back, every field goes where it was read from.
            Buffer.SetValue(objTable, New Byte(32) {})
            objTable.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
            Assert.Equal(bytRecord, CType(Buffer.GetValue(objTable), Byte()))
        Next
    End Sub

    <Fact>
    Public Sub CurveRecordKeepsTheCurveType()
        ' The curve table holds one byte, the curve type, at index 1: read, it is the table's
        ' curve, and sent back it goes where it was read from.
        Dim bytRecord As Byte() = {0, 2, 0, 0}
        Dim objTable As New Smart.SmartCurve
        Buffer.SetValue(objTable, bytRecord.Clone)
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Assert.Equal(2, CInt(objTable.SmartCurve))
        Buffer.SetValue(objTable, New Byte(3) {})
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        Assert.Equal(bytRecord, CType(Buffer.GetValue(objTable), Byte()))
    End Sub

    Private Shared Function Grid(ByVal objTable As SolnoLio.cSmartTable) As DalnoMex.datagridTable
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objGrid.AddColumns(objTable.TableTotalColumns)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        Return objGrid
    End Function

    Private Shared Sub TypeIn(ByVal objGrid As DalnoMex.datagridTable, ByVal strName As String, ByVal strValue As String)
        Dim intRow As Integer
        DalnoMex.Utilities.GetValueFromGridByName(objGrid, strName, 0, intRow)
        objGrid(intRow, 1) = strValue
    End Sub

    <Fact>
    Public Sub SettingsTablesShowAndKeepTheMVFanOffDifferenceInFahrenheit()
        Dim objTables As New Dictionary(Of SolnoLio.cSmartTable, String) From {
            {New Smart.ControlSettings_4C, "m_structSettings_4.Mv_Fan1."},
            {New Smart.ControlSettings_6C, "m_structSettings_6.Mv_Fan1."},
            {New Smart.ControlSettings_8C, "m_structSettings_8.Mv_Fan1."}}
        For Each objPair In objTables
            Dim objTable As SolnoLio.cSmartTable = objPair.Key
            objTable.Table_Version = 5
            objTable.LangCollection = New DalnoMex.LanguageCollection
            objTable.TemperatureUnit = DalnoMex.TempUnits.Fahrenheit
            ' Relay 1 as MV fan 1. A 9 °F difference typed is kept as 5 °C, shown as 9.0 again and
            ' kept by saves without an edit.
            objTable.Relay1 = 2
            Dim objGrid = Grid(objTable)
            Dim intHeaders As Integer = CType(Field(objTable.GetType, "header_rows_list").GetValue(objTable), List(Of Integer)).Count
            TypeIn(objGrid, objPair.Value & "MV_Off", "9")
            objTable.UpdateStruct(objGrid, Nothing)
            For intSave As Integer = 1 To 2
                objGrid = Grid(objTable)
                Assert.Equal("9.0", CStr(DalnoMex.Utilities.GetValueFromGridByName(objGrid, objPair.Value & "MV_Off")))
                objTable.UpdateStruct(objGrid, Nothing)
            Next
            ' Built again, the grid has the header rows it had.
            Assert.Equal(intHeaders, CType(Field(objTable.GetType, "header_rows_list").GetValue(objTable), List(Of Integer)).Count)
            ' A value that cannot be read back stops the save, so nothing half read is sent.
            TypeIn(objGrid, objPair.Value & "MV_FromDay", "x")
            Assert.ThrowsAny(Of Exception)(Sub() objTable.UpdateStruct(objGrid, Nothing))
        Next
    End Sub

End Class
