''' <summary>
''' Runs Belrirel tables through the program's own path: InitializeTable with TablePreferences, load
''' a hex buffer that starts with a pad byte, CopyData to the PC fields, then build and fill a grid.
''' Some tests also run the path backwards with UpdateStruct and DATA_TO_CONTROLLER, and compare the
''' bytes with the buffer that was loaded. A table reads its settings from TablePreferences. The
''' humidity test sets the shared SettingFolder to a fresh temporary folder. Tests whose steps show
''' a modal box close it through MessageBoxesClosedAsTheyShow and stop that timer before the next
''' step.
''' </summary>
Public Class BelrirelTests

    ''' <summary>
    ''' The table preferences fields the Belrirel tables take by name.
    ''' </summary>
    Public Class TablePreferences
        ''' <summary>
        ''' Tests that set no version initialize their tables as version 1.
        ''' </summary>
        Public Table_Version As Integer = 1
        ''' <summary>
        ''' Data bytes after the pad byte. For the curve this is 11 * 22, since each record is one
        ''' Short plus five Singles: 2 + 5 * 4 = 22 bytes.
        ''' </summary>
        Public TableSize As Integer
        ''' <summary>
        ''' Only the humidity history test sets this, to 3, one per daily record in its buffer.
        ''' </summary>
        Public GrowthDay As Short
        ''' <summary>
        ''' Empty unless a test adds words, so tables find no translated row names.
        ''' </summary>
        Public LangCollection As New DalnoMex.LanguageCollection
        ' The history tables (Ralsator's base is SolnoLio's history table) follow the program's events.
        Public EventManager As New DalnoMex.clsEventsManager
    End Class

    ''' <summary>
    ''' A temperature curve buffer: a pad byte, then 11 records of day (Short) and vent, heat,
    ''' cool, low and high alarm (Single), little-endian. Record 0 is not shown; record 1 is
    ''' day 5: 25.5, 24, 28, 20, 30; the rest are empty.
    ''' </summary>
    Private Const CURVE_RECORD_1 As String = "0500" & "0000CC41" & "0000C041" & "0000E041" & "0000A041" & "0000F041"
    ''' <summary>
    ''' The pad is 2 hex digits, and each record is 44 hex digits (22 bytes). Record 0 is all zeros,
    ''' then record 1, then 9 empty records: 2 + 44 * 11 = 486 digits, which fits TableSize 11 * 22.
    ''' </summary>
    Private ReadOnly m_strCurve As String = "00" & New String("0"c, 44) & CURVE_RECORD_1 & New String("0"c, 44 * 9)

    ''' <summary>
    ''' Returns the table and passes the filled grid out ByRef, because callers need both. Record 0
    ''' is not shown, so grid row 0 holds record 1.
    ''' </summary>
    Private Function ReadCurve(ByRef objGrid As DalnoMex.datagridTable) As Belrirel.TemperatureCurve
        Dim objTable As New Belrirel.TemperatureCurve
        objTable.InitializeTable(New TablePreferences With {.TableSize = 11 * 22})
        objTable.ConvertSettingHexStringToByteBuffer(m_strCurve)
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        objGrid = New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        Return objTable
    End Function

    <Fact>
    Public Sub TemperatureCurveShowsTheRecordsReadAndPacksThemBack()
        Dim objGrid As DalnoMex.datagridTable = Nothing
        Dim objTable As Belrirel.TemperatureCurve = ReadCurve(objGrid)
        ' Row 0 is record 1: column 0 is its day, column 1 its vent value and column 5 its high
        ' alarm.
        Assert.Equal(5, CInt(objGrid(0, 0)))
        Assert.Equal(25.5, CDbl(objGrid(0, 1)))
        Assert.Equal(30.0, CDbl(objGrid(0, 5)))

        ' Writes the grid back into the table's fields. No display is passed.
        objTable.UpdateStruct(objGrid, Nothing)
        ' Zeroing the buffer first means the equality below can only hold if CopyData packed the
        ' fields back byte for byte.
        objTable.ConvertSettingHexStringToByteBuffer(New String("0"c, m_strCurve.Length))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        Assert.Equal(m_strCurve, objTable.ConvertTableBufferToHexString)
    End Sub

    <Fact>
    Public Sub TemperatureCurveRefusesADayOutOfRange()
        Dim objGrid As DalnoMex.datagridTable = Nothing
        Dim objTable As Belrirel.TemperatureCurve = ReadCurve(objGrid)
        ' The range message is a modal box: close this thread's message box as soon as it shows.
        Dim objTimer As System.Windows.Forms.Timer = MessageBoxesClosedAsTheyShow()
        ' 1000 is refused and the cell goes back to the value read (5).
        objGrid(0, 0) = 1000
        objTable.ValueValidation(0, 0, objGrid)
        ' The timer stops before 999 is tried, so an accepted value must show no box.
        objTimer.Stop()
        Assert.Equal(5, CInt(objGrid(0, 0)))
        objGrid(0, 0) = 999
        objTable.ValueValidation(0, 0, objGrid)
        Assert.Equal(999, CInt(objGrid(0, 0)))
    End Sub

    <Fact>
    Public Sub HumidityHistoryChartShowsTheDaysRead()
        ' SettingFolder is a shared module field. A fresh folder keeps runs apart, and the
        ' trailing separator is needed because paths such as the History folder are built by
        ' appending to it.
        DalnoMex.modConsts.SettingFolder = Path.Combine(Path.GetTempPath(), "belrirel_" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(DalnoMex.modConsts.SettingFolder)
        ' Three daily records of min, average and max (Single, little-endian): 50/60/70, 55/65/75, 40/45/50.
        Dim objTable As New Belrirel.HistoryHumidity
        ' Three records of three Singles each, 12 bytes per record.
        objTable.InitializeTable(New TablePreferences With {.TableSize = 3 * 12, .GrowthDay = 3})
        objTable.ConvertSettingHexStringToByteBuffer("00" & "00004842" & "00007042" & "00008C42" &
                                                     "00005C42" & "00008242" & "00009642" &
                                                     "00002042" & "00003442" & "00004842")
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)

        ' Series 0 holds the minimums and series 2 the maximums, one point per day in record
        ' order.
        Assert.True(objTable.LoadChart(objGrid, "", "History:1"))
        Dim objDrawn = objTable.ChartObj.ActiveChart
        Try
            Assert.Equal(DalnoMex.table_index.HistoryHumidity, objTable.ChartObj.TableIndex)
            Assert.Equal(3, objDrawn.Series.Count)
            Assert.Equal({50.0, 55.0, 40.0}, objDrawn.Series(0).Points.Select(Function(p) p.YValues(0)).ToArray())
            Assert.Equal({70.0, 75.0, 50.0}, objDrawn.Series(2).Points.Select(Function(p) p.YValues(0)).ToArray())
        Finally
            ' Inside Finally, so a failing assert still closes the chart.
            objTable.ChartObj.CloseChart()
        End Try
    End Sub

    <Fact>
    Public Sub AlarmStatusReadsEachStatusFromItsOwnByte()
        ' A pad byte, then the 122 statuses: status n holds n Mod 3 (1, 2, 0, 1, 2, ...).
        Dim strBuffer As String = "00" & String.Concat(Enumerable.Range(1, 122).Select(Function(n) (n Mod 3).ToString("X2")))
        Dim objTable As New Belrirel.AlarmStatus
        objTable.InitializeTable(New TablePreferences With {.TableSize = 122})
        objTable.ConvertSettingHexStringToByteBuffer(strBuffer)
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        ' Indexes start at 1 at the first byte after the pad byte. Status 122 holds 122 Mod 3 = 2.
        Assert.Equal({1, 2, 0, 2}, {CInt(objTable(1)), CInt(objTable(2)), CInt(objTable(3)), CInt(objTable(122))})

        ' As with the curve, the buffer is zeroed so that the hex read back must come from the
        ' fields.
        objTable.ConvertSettingHexStringToByteBuffer(New String("0"c, strBuffer.Length))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        Assert.Equal(strBuffer, objTable.ConvertTableBufferToHexString)
    End Sub

End Class
