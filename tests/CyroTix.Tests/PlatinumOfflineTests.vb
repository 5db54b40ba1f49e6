Imports CyroTix

''' <summary>
''' A Platinum house opened offline: the tables read online are kept under their own names and
''' open again with their values, with no controller.
''' </summary>
Public Class PlatinumOfflineTests

    <Fact>
    Public Sub APlatinumTableReadOnlineOpensOfflineWithItsValues()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            Dim strFolder As String = Path.Combine(Path.GetTempPath(), "PlatinumOffline" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
            Directory.CreateDirectory(strFolder)
            DalnoMex.modConsts.OfflineFolder = strFolder
            Assert.Equal(1, PlatinumHouseTests.ScanPlatinumHouse(39, 0, "29 " & PlatinumHouseTests.CURVE))
            ' Choosing the house lists its collect tables, which leaves "History View" in its preferences.
            objMain.lstHouses.SelectedIndex = 0
            ' The main screen comes in protocol blocks, one per call (the first was read on choosing the house).
            Dim ReadMainScreen As Func(Of DalnoMex.MainScreenTableReadProcessStates) = Function() mySite.current_node.Value.ReadAndDisplayMainScreenData()
            ReadMainScreen()
            Dim OpenCurve As Action = Sub() objMain.mnuController.Items.Cast(Of Windows.Forms.ToolStripMenuItem).Single(Function(m) m.Text = "CONTROL").DropDownItems.Cast(Of Windows.Forms.ToolStripMenuItem).Single(Function(m) m.Text = "Temperature Curve").PerformClick()
            OpenCurve()
            Assert.Contains("TableName=""Temperature Curve"" TableCommand=""29""", File.ReadAllText(strFolder & "PLATINUM_PLUS_Template.xml"))
            ' Only the controller types a controller reports (one byte) get a template.
            Assert.False(File.Exists(strFolder & "PRO_B_Template.xml"))

            objMain.btnOffline.PerformClick()
            Dim objHouse As cController = mySite.current_node.Value
            Assert.True(objHouse.IsOffline)
            Assert.Equal(DalnoMex.MainScreenTableReadProcessStates.DataDisplayed, ReadMainScreen())
            Assert.Equal("21", CStr(objHouse.MainScreenParametersManager.GetItemValueByKey(DalnoMex.MainScreenParametersKeys.Growth_Day)))
            OpenCurve()
            Assert.Equal("25.0", CStr(objMain.dgvTable.Rows(0).Cells(1).Value))
            objMain.btnSet.PerformClick()
            Assert.Equal(Language("COMMON_Offline_Not_Sent"), objMain.lblMessage.Text)
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub TablesReadOnALaterStartOpenOfflineWithTheirDeviceGroupsAndRelatedTables()
        Dim objMain As New frmMain
        PlatinumHouseTests.m_strRoot = Path.Combine(Path.GetTempPath(), "PlatinumHouse" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
        Try
            objMain.Show()
            DalnoMex.modConsts.OfflineFolder = Path.Combine(Path.GetTempPath(), "PlatinumOffline" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
            Directory.CreateDirectory(DalnoMex.modConsts.OfflineFolder)
            ' The second start on one settings folder takes the device groups from the groups file the first saved (no 231, 232 read).
            PlatinumMenuTablesTests.ScanHouseFile(243)
            modScan.Disconnect()
            PlatinumMenuTablesTests.ScanHouseFile(243)
            objMain.lstHouses.SelectedIndex = 0
            PlatinumMenuTablesTests.OpenMenu(objMain, "INSTALLATION", "Relay Layout")
            PlatinumMenuTablesTests.OpenMenu(objMain, "CONTROL", "System Parameters")
            objMain.btnOffline.PerformClick()
            PlatinumMenuTablesTests.OpenMenu(objMain, "INSTALLATION", "Relay Layout")
            Assert.Equal("ExhaustFan", CStr(objMain.dgvTable.Rows(0).Cells(1).Value))
            ' Its related tables were kept with it (the active silo, the inlets of command 141).
            PlatinumMenuTablesTests.OpenMenu(objMain, "CONTROL", "System Parameters")
            Assert.Equal("30", PlatinumRelatedTablesTests.Value(objMain, "Inlet 2 Day"))
        Finally
            PlatinumHouseTests.m_strRoot = Nothing
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

    <Fact>
    Public Sub AHouseKeptBesideAnotherVersionOfItsTypeIsFoundOffline()
        DalnoMex.modConsts.OfflineFolder = Path.Combine(Path.GetTempPath(), "PlatinumOffline" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(DalnoMex.modConsts.OfflineFolder)
        ' House 2 kept with protocol version 4, then house 1 of its type with version 5: one template holds both,
        ' each with its own curve, each by its own manager (as each house keeps its tables).
        Dim listSaving As New List(Of clsOfflineManager)
        For intVersion As Integer = 4 To 5
            Dim objSaving As New clsOfflineManager
            Dim objHouse As New DalnoMex.ControllerInfoForDemo
            objHouse.ControllerData.ControllerID = 6 - intVersion
            objHouse.ControllerData.ControllerType = DalnoMex.ControllerType.PLATINUM_PLUS.ToString
            objHouse.ControllerData.ControllerVersionMajor = intVersion
            objHouse.VentMode = ""
            objHouse.ProtocolVersion = intVersion
            objSaving.AddController(objHouse)
            objSaving.AddTable("Temperature Curve", 29, DalnoMex.TableVersion.Ver_1, {0, CByte(intVersion)}, "0")
            listSaving.Add(objSaving)
        Next
        Dim objOffline As New clsOfflineManager
        Dim objDevice As New DalnoMex.DeviceProtocolPreferences
        objOffline.OfflinePing(1, objDevice)
        Assert.Equal(2, objOffline.HouseNumber)
        Assert.Equal(4, objDevice.ProtocolVersion)
        ' Opened under its number, house 2 reads its own curve, not that of the house kept second.
        objOffline.SetWorkingTemplate()
        Dim byteArrayCurve() As Byte = Nothing
        Assert.True(objOffline.ReadData(byteArrayCurve, 2, 29, 1, DalnoMex.TableVersion.Ver_1, "0"))
        Assert.Equal(4, CInt(byteArrayCurve(1)))
        ' A table house 2 keeps later leaves house 1 in the template.
        listSaving(0).AddTable("Main Screen", 121, DalnoMex.TableVersion.Ver_1, {0, 21}, "0")
        Assert.Contains("HouseNumber=""1""", File.ReadAllText(DalnoMex.modConsts.OfflineFolder & DalnoMex.ControllerType.PLATINUM_PLUS.ToString & "_Template.xml"))
    End Sub

    <Fact>
    Public Sub EveryTemplateThatKeepsAHouseIsListed()
        DalnoMex.modConsts.OfflineFolder = Path.Combine(Path.GetTempPath(), "PlatinumOffline" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
        Directory.CreateDirectory(DalnoMex.modConsts.OfflineFolder)
        ' A Platinum house and a scale house, each kept in its type's template; the scale's cannot be read.
        Dim objSaving As New clsOfflineManager
        Dim strScaleTemplate As String = DalnoMex.modConsts.OfflineFolder & DalnoMex.ControllerType.RFS6.ToString & "_Template.xml"
        File.WriteAllText(strScaleTemplate, "")
        For Each strType As String In {DalnoMex.ControllerType.PLATINUM_PLUS.ToString, DalnoMex.ControllerType.RFS6.ToString}
            Dim objHouse As New DalnoMex.ControllerInfoForDemo
            objHouse.ControllerData.ControllerID = 7
            objHouse.ControllerData.ControllerType = strType
            objHouse.ControllerData.ControllerVersionMajor = 5
            objHouse.VentMode = ""
            objHouse.ProtocolVersion = 5
            objSaving.AddController(objHouse)
        Next
        ' It is written anew, with no Platinum house in it.
        Assert.DoesNotContain("Type=""" & DalnoMex.ControllerType.PLATINUM_PLUS.ToString & """", File.ReadAllText(strScaleTemplate))
        Dim listTemplates As List(Of String) = New clsOfflineManager().GetExistsTemplates()
        Assert.Contains(DalnoMex.ControllerType.PLATINUM_PLUS.ToString, listTemplates)
        Assert.Contains(DalnoMex.ControllerType.RFS6.ToString, listTemplates)
    End Sub

End Class
