''' <summary>
''' Exercises the cTeldaRo log writer and the shared DalnoMex.Utilities logger. The tests cover
''' archiving once a file reaches its size limit, which writes get through while the logger is
''' inactive, and errors going to their own file. They also cover the live log window and its
''' 1000-line limit. Each test works in a fresh temp folder, so files from other runs cannot mix in.
''' </summary>
Public Class TeldaRoTests
    Private Shared Function NewFolder() As String
        ' A GUID in the folder name gives each test its own empty folder, so file counts and
        ' contents come only from that test.
        Dim dir = Path.Combine(Path.GetTempPath(), "teldaro_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir
    End Function

    <Fact>
    Public Sub FullLogFileMovesToArchiveWithoutLosingLines()
        Dim dir = NewFolder()
        ' The last argument is the size limit; at 300 bytes, 30 lines of about 24 characters each
        ' force several moves to Archive.
        Dim log As New TeldaRo.cTeldaRo("Test.Log", dir, Path.Combine(dir, "Archive"), "1.00.00", 300)
        log.ActivateLogger = True
        For i = 1 To 30
            log.WriteLoggerFile("line " & i.ToString("00") & " of the size test")
        Next
        Dim archived = Directory.GetFiles(Path.Combine(dir, "Archive"))
        Assert.True(archived.Length >= 2)
        Dim current = Path.Combine(dir, "Test.Log")
        ' The current file may pass the 300-byte limit by less than 40 bytes, about one line,
        ' before it is moved.
        Assert.True(New FileInfo(current).Length < 300 + 40)
        ' Counting the lines across the archived files and the current file shows that no line was
        ' lost or written twice during the moves.
        Dim all = archived.Concat({current}).SelectMany(Function(f) File.ReadAllLines(f)).Where(Function(l) l.StartsWith("line ")).ToList()
        Assert.Equal(30, all.Count)
    End Sub

    <Fact>
    Public Sub InactiveLoggerWritesOnlyErrorsAndForcedLines()
        Dim dir = NewFolder()
        ' ActivateLogger is left unset, so only forced writes and errors should reach the files.
        Dim log As New TeldaRo.cTeldaRo("Test.Log", dir, Path.Combine(dir, "Archive"), "1.00.00", 5000000)
        log.WriteLoggerFile("dropped")
        log.WriteLoggerFile("forced", True)
        ' The error goes to a file named after the second argument, Modem.Log, and not to
        ' Test.Log.
        log.WriteErrorToFile("failure", "Modem", True)
        Dim text = File.ReadAllText(Path.Combine(dir, "Test.Log"))
        Assert.DoesNotContain("dropped", text)
        Assert.Contains("forced", text)
        Assert.DoesNotContain("failure", text)
        Assert.Contains("[ERROR MSG:],failure", File.ReadAllText(Path.Combine(dir, "Modem.Log")))
    End Sub

    <Fact>
    Public Sub ShowLoggerWindowShowsWhatTheLoggerWrote()
        ' The shared logger writes under LogsFolder, so pointing it at a fresh folder keeps
        ' earlier runs out of the window.
        DalnoMex.modConsts.LogsFolder = NewFolder() & Path.DirectorySeparatorChar
        DalnoMex.Utilities.InitLogger()
        DalnoMex.Utilities.StartStopLogger(True)
        DalnoMex.Utilities.WriteLoggerFile("Tests", "ShowLoggerWindow", 3, 0, "written before the window")
        DalnoMex.Utilities.ShowLoggerWindow()
        ' The window is found by its form name among the open forms, as the shared logger does not
        ' return it.
        Dim frm As Form = Application.OpenForms.Cast(Of Form)().First(Function(f) f.Name = "frmLogger")
        Try
            Dim box = frm.Controls.Find("txtLogger", True).Single()
            Assert.True(frm.Visible)
            Assert.Contains("START LOGGER", box.Text)
            Assert.Contains("[House: 3], written before the window", box.Text)
            ' All leading arguments are omitted, so this line carries no house tag, yet it must
            ' still reach the open window at once.
            DalnoMex.Utilities.WriteLoggerFile(, , , , "written after")
            Assert.Contains("written after", box.Text)
        Finally
            frm.Close()
        End Try
    End Sub

    <Fact>
    Public Sub LogWindowGetsTheLastLinesWhenOpenAndNoneOnceClosed()
        Dim dir = NewFolder()
        Dim log As New TeldaRo.cTeldaRo("Test.Log", dir, Path.Combine(dir, "Archive"), "1.00.00", 5000000)
        log.ActivateLogger = True
        For i = 1 To 1200
            log.WriteLoggerFile("line " & i)
        Next
        log.ShowLoggerWindow()
        ' The form is private, so reflection reads it; the same object survives Close, which keeps
        ' box usable afterwards.
        Dim frm = CType(GetType(TeldaRo.cTeldaRo).GetField("m_frmLogger", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(log), Form)
        Try
            Dim box = frm.Controls.Find("txtLogger", True).Single()
            Dim lines = Function() box.Text.Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
            ' The window keeps the last 1000 lines, and drops the oldest as new ones come.
            Assert.Equal({"line 201", "line 1200"}, {lines()(0), lines().Last()})
            log.WriteLoggerFile("line 1201")
            Assert.Equal({"line 202", "line 1201"}, {lines()(0), lines().Last()})
            Assert.Equal(1000, lines().Length)
            CType(frm.Controls.Find("btnClose", True).Single(), Button).PerformClick()
            Assert.False(frm.Visible)
            log.WriteLoggerFile("written while closed")
            Assert.Equal("line 1201", lines().Last())
            ' Opened again, it shows the log as the file holds it.
            log.ShowLoggerWindow()
            Assert.Equal({"line 203", "written while closed"}, {lines()(0), lines().Last()})
        Finally
            frm.Close()
        End Try
    End Sub
End Class
