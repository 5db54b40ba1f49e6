''' <summary>
''' Tests two pig tables with no form or controller. Each table is fed a raw hex buffer whose first
''' byte is the command, and CopyData(DATA_TO_PC) moves it into the table's structure, which is then
''' read back through a grid or a property. For BirdInventory the mortality history is read first
''' and passed in at InitializeTable. Its language words are set before the grid is built, since the
''' grid's first column shows them.
''' </summary>
Public Class PlatinumPigsTests

    ''' <summary>
    ''' Passed to InitializeTable as the table preferences; its one field gives table version 1, the
    ''' version also set on the history record.
    ''' </summary>
    Public Class PigPreferences
        Public Table_Version As Integer = 1
    End Class

    <Fact>
    Public Sub AnimalInventoryShowsTheTotalsReadAndTheBalancePerSex()
        ' Day 1 of the mortality history: 2 dead in all, 1 male, 1 female (36-byte record).
        Dim objHistory As New Ralsator.HistoryMortality
        objHistory.Table_Version = 1
        objHistory.BytesToRead = 36
        ' "00" is the command byte; three Shorts 2, 1, 1 (6 bytes) and 30 zero bytes make the 36
        ' bytes of BytesToRead.
        objHistory.ConvertSettingHexStringToByteBuffer("00" & "020001000100" & New String("0"c, 60))
        objHistory.CopyData(DalnoMex.DataDirection.DATA_TO_PC)

        ' Total, male, female: mortality 12/5/7 and culled 3/1/2 (Shorts), moved 10/4/6 and
        ' initial 1000/400/600 (Integers).
        Dim objTable As New PlatinumPigs.BirdInventory
        objTable.InitializeTable(New PigPreferences, New List(Of Object) From {objHistory})
        Dim objLanguage As New DalnoMex.LanguageCollection
        For i As Integer = 0 To 8
            Dim objWord As New DalnoMex.ControllerLanguage(DalnoMex.Lang.ENGLISH)
            objWord.key = "PP_ANIMAL_INVENTORY" & i
            ' The second entry of KeyLanguagesStr is the key itself, so each row label shows as
            ' its key and the label check can compare keys.
            objWord.KeyLanguagesStr.AddRange({"", objWord.key})
            objLanguage.Add(objWord, objWord.key)
        Next
        objTable.LangCollection = objLanguage
        ' Values are little-endian: 0C00 is 12 and E8030000 is 1000.
        objTable.ConvertSettingHexStringToByteBuffer("00" & "0C0005000700" & "030001000200" & "0A0000000400000006000000" & "E80300009001000058020000")
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)

        ' Each grid row becomes a string array: the label, then the male, female and total
        ' columns.
        Dim objRows = objGrid.GetDataTable.Rows.Cast(Of System.Data.DataRow).Select(Function(r) r.ItemArray.Select(Function(o) CStr(o)).ToArray).ToArray
        Assert.Equal(Enumerable.Range(0, 9).Select(Function(i) "PP_ANIMAL_INVENTORY" & i), objRows.Take(9).Select(Function(r) r(0)))
        ' Row 3 holds the initial counts, male and female before the total.
        Assert.Equal({"400", "600", "1000"}, objRows(3).Skip(1))
        ' Row 5 holds day 1 of the history record: 1 male, 1 female, 2 in all.
        Assert.Equal({"1", "1", "2"}, objRows(5).Skip(1))
        Assert.Equal({"5", "7", "12"}, objRows(7).Skip(1))
        Assert.Equal({"1", "2", "3"}, objRows(8).Skip(1))
        Assert.Equal({"4", "6", "10"}, objRows(9).Skip(1))
        ' The balance is initial less mortality, culled and moved: 400 − 5 − 1 − 4 = 390, 600 − 7
        ' − 2 − 6 = 585 and 1000 − 12 − 3 − 10 = 975.
        Assert.Equal({"390", "585", "975"}, objRows(10).Skip(1))
    End Sub

    <Fact>
    Public Sub ScaleLayoutReadWithoutAFeedBinAfterOneWithItReportsNoSilo()
        ' Channel 2 holds feed bin 1 (3), then every channel is none.
        Dim objTable As New PlatinumPigs.ScaleLayout
        ' Four bytes after the command byte, one per channel, with 3 in the second.
        objTable.ConvertSettingHexStringToByteBuffer("00" & "00030000")
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Assert.True(objTable.SiloSelected)
        objTable.ConvertSettingHexStringToByteBuffer("00" & "00000000")
        ' The second read, all zeros, must clear SiloSelected rather than keep the true of the
        ' first.
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Assert.False(objTable.SiloSelected)
    End Sub

End Class
