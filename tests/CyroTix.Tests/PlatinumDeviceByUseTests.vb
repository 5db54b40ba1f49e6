Imports CyroTix

''' <summary>
''' DEVICE and INSTALLATION items of the Platinum house of stubs/Controller/PlatinumHouse.txt as a new user opens them.
''' </summary>
Public Class PlatinumDeviceByUseTests

    <Fact>
    Public Sub TheAnalogSensorsShowTheInputsOfTheCardAndSetSendsEachSensorOnItsChannel()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(221)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "INSTALLATION", "Analog Sensors")
            ' Temperature 1 to 4 and Humidity In 1 on inputs 1 to 5 of the analog input card, then its free inputs.
            Assert.Equal("1|2|3|4|5|6|7|8", String.Join("|", objMain.dgvTable.Rows.Cast(Of System.Windows.Forms.DataGridViewRow).Select(Function(r) Convert.ToString(r.Cells(0).FormattedValue))))
            objMain.btnSet.PerformClick()
            Assert.Contains(File.ReadAllLines(Path.Combine(DalnoMex.modConsts.LogsFolder, "DalnoMex.Log")), Function(l) l.Contains("[House: 221], [Group: HumidityIn],[Number: 1],[Channel: 5]"))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TheLightAndTheWaterAndFeedShowTheirColumnHeaders()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            PlatinumMenuTablesTests.ScanHouseFile(222)
            objMain.lstHouses.SelectedIndex = 0
            For Each strItem As String In {"Light", "Water And Feed"}
                PlatinumMenuTablesTests.OpenMenu(objMain, "DEVICE", strItem)
                Assert.True(objMain.dgvTable.ColumnHeadersVisible, strItem)
                Assert.Equal("Day", objMain.dgvTable.Columns(0).HeaderText)
            Next
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

End Class
