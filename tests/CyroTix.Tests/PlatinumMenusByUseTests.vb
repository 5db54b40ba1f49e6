Imports CyroTix

''' <summary>
''' Menu items of the Platinum house of stubs/Controller/PlatinumHouse.txt as a new user opens them.
''' </summary>
Public Class PlatinumMenusByUseTests

    <Fact>
    Public Sub TheStaticPressureShowsEachPressureOfTheControllerAndSetKeepsTheOthers()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(210)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "CONTROL", "Static Pressure")
            ' Low and high pressure of section 1, then the attic (command 42, in millibar).
            Assert.Equal("0.080|0.120|0.060", Cells(objMain, 1, 2, 12))
            objMain.dgvTable.Rows(1).Cells(1).Value = "0.100"
            objMain.btnSet.PerformClick()
            PlatinumMenuTablesTests.OpenMenu(objMain, "CONTROL", "Static Pressure")
            Assert.Equal("0.100|0.120|0.060", Cells(objMain, 1, 2, 12))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub ASecondStartOnTheSameHouseLoadsItsSilosWithoutAnError()
        Dim objMain As New frmMain
        ' The saved house of the first scan, as after a restart of the program.
        PlatinumHouseTests.m_strRoot = Path.Combine(Path.GetTempPath(), "PlatinumHouse" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
        Try
            PlatinumMenuTablesTests.ScanHouseFile(211)
            modScan.Disconnect()
            PlatinumMenuTablesTests.ScanHouseFile(211)
            Assert.Empty(PlatinumHistoryAndServiceTests.LoggedFaults(211))
        Finally
            PlatinumHouseTests.m_strRoot = Nothing
            modScan.Disconnect()
            objMain.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub TheHardwareChecklistShowsTheRelayCardRowsOfAHouseWithoutSomeCards()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(212)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "TEST", "Hardware Checklist")
            ' A row for each of the six card kinds (the house has no digital input, analog output, pressure
            ' or alarm card), then the six rows of the relay cards.
            Assert.Equal(12, objMain.dgvTable.Rows.Count)
            Assert.Equal("NO Switch Card|Jalbera Drive", Convert.ToString(objMain.dgvTable.Rows(7).Cells(0).FormattedValue) & "|" & Convert.ToString(objMain.dgvTable.Rows(11).Cells(0).FormattedValue))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    ''' <summary>
    ''' The value column of the given rows as they show.
    ''' </summary>
    Private Shared Function Cells(ByVal Main As frmMain, ByVal ParamArray Rows() As Integer) As String
        Return String.Join("|", Rows.Select(Function(r) Convert.ToString(Main.dgvTable.Rows(r).Cells(1).FormattedValue)))
    End Function

End Class
