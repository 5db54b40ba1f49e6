Public Class PlatinumProSetPointTests

    ''' <summary>
    ''' The table preferences fields Sys_Foggers takes by name.
    ''' </summary>
    Public Class FoggersPreferences
        Public Table_Version As Integer = 1
        Public LangCollection As New DalnoMex.LanguageCollection
    End Class

    ' Version 1 layout after the unused byte 0: min level, max level (bytes), temperature and
    ' humidity hystereses (Single).
    Private Const FOGGERS_READ As String = "00" & "03" & "14" & "0000C03F" & "00000040"

    Private Function ReadFoggers(ByRef objGrid As DalnoMex.datagridTable) As PlatinumPro.Sys_Foggers
        Dim objTable As New PlatinumPro.Sys_Foggers
        objTable.InitializeTable(New FoggersPreferences)
        objTable.ConvertSettingHexStringToByteBuffer(FOGGERS_READ)
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        objGrid = New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        Return objTable
    End Function

    <Fact>
    Public Sub FoggersSetPointsUnpackAndPackTheBuffer()
        Dim objGrid As DalnoMex.datagridTable = Nothing
        Dim objTable As PlatinumPro.Sys_Foggers = ReadFoggers(objGrid)
        Assert.Equal(1.5, CDbl(objGrid(0, 1)))
        Assert.Equal(2, CDbl(objGrid(1, 1)))
        Assert.Equal(3, CDbl(objGrid(2, 1)))
        Assert.Equal(20, CDbl(objGrid(3, 1)))

        ' Max level edited to 25: packing writes it back in its own place and keeps the rest.
        objGrid(3, 1) = 25
        objTable.UpdateStruct(objGrid, New DalnoMex.datagridDisplay)
        objTable.ConvertSettingHexStringToByteBuffer(New String("0"c, FOGGERS_READ.Length))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        Assert.Equal("00" & "03" & "19" & "0000C03F" & "00000040", objTable.ConvertTableBufferToHexString)
    End Sub

    <Fact>
    Public Sub FoggersMinLevelAboveMaxRaisesMax()
        Dim objGrid As DalnoMex.datagridTable = Nothing
        Dim objTable As PlatinumPro.Sys_Foggers = ReadFoggers(objGrid)
        objGrid(2, 1) = 25
        objTable.ValueValidation(2, 1, objGrid)
        Assert.Equal(25, CDbl(objGrid(2, 1)))
        Assert.Equal(25, CDbl(objGrid(3, 1)))
    End Sub

End Class
