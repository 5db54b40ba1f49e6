Imports CyroTix

''' <summary>
''' An RSC2 house whose type and weight unit (command 20) cannot be read
''' reports its load failed and offers no menu.
''' </summary>
Public Class RSC2FailedLoadTests

    <Fact>
    Public Sub AnRSC2HouseWhoseTypeIsNotReadOffersNoMenu()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            DalnoMex.modConsts.OfflineFolder = Path.Combine(Path.GetTempPath(), "RSC2Offline" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
            CyroTixHouseTests.ScanRSC2House(95)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "CONTROL", "Flock")
            modScan.Disconnect()
            ' The house's template keeps its tables but not command 20.
            For Each strFile As String In Directory.GetFiles(DalnoMex.modConsts.OfflineFolder, "*.xml")
                Dim objDoc As XDocument = XDocument.Load(strFile)
                objDoc.Descendants("Table").Where(Function(t) CStr(t.Attribute("TableCommand")) = "20").Remove()
                objDoc.Save(strFile)
            Next
            objMain.btnOffline.PerformClick()
            Assert.Equal(Language("COMMON_house") & " 95", CStr(objMain.lstHouses.Items(0)))
            Assert.False(mySite.current_node.Value.StartConfigurationLoadProcess())
            Assert.Equal(0, objMain.mnuController.Items.Count)
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

End Class
