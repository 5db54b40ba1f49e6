''' <summary>
''' Drives two RFS6 tables through a full cycle without a controller: a hex string is loaded into
''' the byte buffer, copied into the table structure, shown in a grid or edited through a display,
''' then copied back and read out as hex. The feed-time table takes its shape from the unit type and
''' line count in the preferences. The time table writes the date it is given into the date table it
''' was initialized with.
''' </summary>
Public Class RFS6TablesTests

    ''' <summary>
    ''' The table preferences fields the RFS6 tables take by name.
    ''' </summary>
    Public Class RFS6Preferences
        ''' <summary>
        ''' Version 2 unless a test sets it; the type and line quantity stay zero unless set.
        ''' </summary>
        Public Table_Version As Integer = 2
        Public RFS6Type As DalnoMex.RFS6_TYPES
        Public RFS6LineQty As Byte
    End Class

    <Fact>
    Public Sub FeedTimeOfATwoLineUnitShowsItsLinesAndKeepsTheHiddenHoppers()
        ' Byte 0 is left empty; then ten rows of from, to and four hoppers (Shorts). Row 0: 06:00
        ' to 07:00, hoppers 5, 7, 9, 11.
        Dim strRead As String = "00" & "6801" & "A401" & "0500" & "0700" & "0900" & "0B00" & New String("0"c, 9 * 24)
        Dim objTable As New RFS6_Tables.ControlFeedTime
        ' Two lines of a multi-line unit, so the grid row below shows two hopper columns, not
        ' four.
        objTable.InitializeTable(New RFS6Preferences With {.RFS6Type = DalnoMex.RFS6_TYPES.RFS6_MULTI_LINE, .RFS6LineQty = 2})
        objTable.ConvertSettingHexStringToByteBuffer(strRead)
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        Dim objRow As System.Data.DataRow = objGrid.GetDataTable.Rows(0)
        ' Row number, then from 0x0168 = 360 minutes = 06:00, to 0x01A4 = 420 = 07:00, then the
        ' two shown hoppers.
        Assert.Equal({"1", "06:00", "07:00", "5", "7"}, objRow.ItemArray.Select(Function(o) CStr(o)))

        ' Edited to 07:30 and hopper 2 = 8, packed for sending: hoppers 3 and 4 keep what was read.
        objGrid(0, 2) = "07:30"
        objGrid(0, 4) = 8
        Dim objDisplay As DalnoMex.datagridDisplay = Nothing
        objTable.UpdateStruct(objGrid, objDisplay)
        ' The buffer is zeroed first, so the hex checked below can come only from the structure;
        ' its 26 characters are the empty byte plus from, to and four hoppers.
        objTable.ConvertSettingHexStringToByteBuffer(New String("0"c, strRead.Length))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        ' 07:30 = 450 minutes = 0x01C2, written low byte first as C201.
        Assert.Equal("00" & "6801" & "C201" & "0500" & "0800" & "0900" & "0B00", objTable.ConvertTableBufferToHexString.Substring(0, 26))
    End Sub

    <Fact>
    Public Sub DateSetOnTheTimeTableIsPackedIntoTheDateTable()
        ' Day 15, month 3, year (2000 +) 24, day of week 2.
        Dim objDate As New RFS6_Tables.ManagmentDate
        objDate.InitializeTable(New RFS6Preferences)
        ' After the empty byte: 0F = 15, 03 = 3, 18 = 24, 02 = day of week.
        objDate.ConvertSettingHexStringToByteBuffer("000F031802")
        objDate.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Assert.Equal({15, 3, 24}, {objDate.dd, objDate.MM, objDate.yy}.Select(Function(b) CInt(b)))

        Dim objTime As New RFS6_Tables.ManagmentTime
        ' The date table is passed as a related table; the time table's UpdateStruct writes into
        ' it.
        objTime.InitializeTable(New RFS6Preferences, New List(Of Object) From {objDate})
        ' The time and date cells as the user leaves them.
        Dim objView As New System.Windows.Forms.DataGridView
        objView.ColumnCount = 2
        objView.Rows.Add("Time", "06:30")
        objView.Rows.Add("Date", "2025-04-20")
        Dim objDisplay As New DalnoMex.datagridDisplay
        objDisplay.Initialize(objView)
        ' The grid table is empty, so time and date come from the display's Time and Date rows:
        ' 2025-04-20 packs as 14 (20), 04, 19 (25).
        objTime.UpdateStruct(New DalnoMex.datagridTable, objDisplay)
        Assert.Equal("00140419", objDate.ConvertTableBufferToHexString.Substring(0, 8))

        objTime.ConvertSettingHexStringToByteBuffer("000000")
        objTime.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        ' 06:30 = 390 minutes = 0x0186, low byte first after the empty byte.
        Assert.Equal("008601", objTime.ConvertTableBufferToHexString)
    End Sub

End Class
