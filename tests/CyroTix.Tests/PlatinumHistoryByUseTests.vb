Imports CyroTix

''' <summary>
''' The HISTORY menu of the Platinum house of stubs/Controller/PlatinumHouse.txt as a user opens it
''' (checked by use): what was found wrong on the screen.
''' </summary>
Public Class PlatinumHistoryByUseTests

    <Fact>
    Public Sub TheHistorySetupOffersNoGraph()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(200)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "HISTORY", "History Setup")
            Assert.Equal("Growth Day", objMain.dgvTable.Rows(0).Cells(0).Value)
            Assert.False(objMain.btnGraph.Enabled)
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The failed Ammonia read saves its (empty) table under its own name, so a second opening (or one
    ''' after a restart) replaces it with no error.
    ''' </summary>
    <Fact>
    Public Sub AmmoniaOpenedAgainReplacesItsSavedTable()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(201)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "HISTORY", "Ammonia")
            PlatinumMenuTablesTests.OpenMenu(objMain, "HISTORY", "Ammonia")
            Assert.DoesNotContain(File.ReadAllLines(Path.Combine(DalnoMex.modConsts.LogsFolder, "DalnoMex.Log")), Function(l) l.Contains("[Function: DeleteTable]"))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Opened offline, the History View reads the History Setup kept when it was read online and shows
    ''' its saved records; with none kept it says so (both ended the program).
    ''' </summary>
    <Theory>
    <InlineData(202, True)>
    <InlineData(203, False)>
    Public Sub TheHistoryViewOpensOffline(ByVal Number As Integer, ByVal ReadOnline As Boolean)
        Dim objMain As New frmMain
        Try
            objMain.Show()
            DalnoMex.modConsts.OfflineFolder = Path.Combine(Path.GetTempPath(), "PlatinumOffline" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
            PlatinumMenuTablesTests.ScanHouseFile(Number)
            objMain.lstHouses.SelectedIndex = 0
            If ReadOnline Then PlatinumMenuTablesTests.OpenMenu(objMain, "HISTORY", "History View")
            objMain.btnOffline.PerformClick()
            PlatinumMenuTablesTests.OpenMenu(objMain, "HISTORY", "History View")
            If ReadOnline Then
                Assert.Equal("24.0", CStr(objMain.dgvTable.Rows(1).Cells(2).Value))
            Else
                Assert.Equal(Language("COMMON_Offline_No_Table"), objMain.lblMessage.Text)
            End If
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A second "Collect history" replaces the Feed and Mortality sheets too (it logged DuplicateNameException).
    ''' </summary>
    <Fact>
    Public Sub ASecondCollectReplacesTheFeedAndMortalitySheets()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(204)
            objMain.lstHouses.SelectedIndex = 0
            For intCollect As Integer = 1 To 2
                objMain.lblMessage.Text = ""
                objMain.btnCollect.PerformClick()
                Dim dtEnd As Date = Now.AddSeconds(60)
                Do Until objMain.lblMessage.Text.StartsWith(Language("COMMON_Collect_Saved")) OrElse Now > dtEnd
                    System.Windows.Forms.Application.DoEvents()
                    Threading.Thread.Sleep(50)
                Loop
            Next
            Assert.DoesNotContain(File.ReadAllLines(Path.Combine(DalnoMex.modConsts.LogsFolder, "DalnoMex.Log")), Function(l) l.StartsWith("[ERROR") AndAlso (l.Contains("UpdateExcelDataset") OrElse l.Contains("btnCollect_Click")))
            Dim strFile As String = Path.Combine(mySite.current_node.Value.HistoryFolder, "EXCEL_Files", "House204.xlsx")
            Assert.Equal(3, New SpreadsheetLight.SLDocument(strFile, "Mortality").GetWorksheetStatistics.NumberOfRows)
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

End Class
