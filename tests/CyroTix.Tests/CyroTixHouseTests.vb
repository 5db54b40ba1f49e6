Imports CyroTix
Imports Communication

''' <summary>
''' A connected RSC2 house: the scan finds it on the controller stand-in, its main screen shows what
''' the controller holds, and a table opened from its menu and sent with Set changes the controller.
''' </summary>
Public Class CyroTixHouseTests

    ''' <summary>
    ''' An RSC2 broiler main screen: alarm off, 12:00, day 21, scale 1 average 2.150 kg, reference
    ''' 2.200, 40 weighings, SD 0.120, uniformity 85, gain 0.060, CV 8, last 2.180; curve Cobb 500.
    ''' </summary>
    Friend Shared ReadOnly MAIN_SCREEN As String = "00" & "D002" & "1500" & "00" & "6608" & "9808" & "2800" & "7800" & "5500" & "3C00" & "0800" & "8408" & "00" & New String("0"c, 32) & "010000"

    ''' <summary>
    ''' Starts the program's globals over folders of their own, points the farm at a stand-in playing
    ''' an RSC2 broiler as house Number, connects and scans that house.
    ''' </summary>
    Friend Shared Function ScanRSC2House(ByVal Number As Integer, ParamArray Tables() As String) As Integer
        Dim strRoot As String = Path.Combine(Path.GetTempPath(), "CyroTixHouse" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
        DalnoMex.modConsts.SettingFolder = strRoot & "Setting" & Path.DirectorySeparatorChar
        DalnoMex.modConsts.DBFolder = strRoot & "DB" & Path.DirectorySeparatorChar
        DalnoMex.modConsts.LanguageFolder = strRoot & "LanguageFiles" & Path.DirectorySeparatorChar
        DalnoMex.modConsts.LogsFolder = strRoot & "Logs" & Path.DirectorySeparatorChar
        modGlobals.InitGlobals()
        modGlobals.mySite.Clear()
        Dim strSettings As String = Path.GetTempFileName()
        File.WriteAllLines(strSettings, {String.Format("controller {0} 10 1 1 little", Number), String.Format("table {0} 20 0A00", Number),
                                         String.Format("table {0} 10 {1}", Number, MAIN_SCREEN)}.Concat(Tables.Select(Function(t) String.Format("table {0} {1}", Number, t))))
        Controller.Program.LoadSettings(strSettings)
        config_set.comm_set.conn_type = TransportersType.IPType
        config_set.comm_set.IPPort = CType(Controller.Program.StartListening(0).LocalEndpoint, Net.IPEndPoint).Port
        Assert.True(modScan.ConnectToFarm())
        Return modScan.ScanHouses(Number, Number)
    End Function

    <Fact>
    Public Sub TheScanMakesAnRSC2HouseWhoseMainScreenShowsTheControllersValues()
        Dim objMain As New frmMain
        Try
            Assert.Equal(1, ScanRSC2House(21))
            Dim objHouse As cController = mySite.current_node.Value
            Assert.Equal("cControl_RSC2", objHouse.GetType.Name)
            Assert.Equal(DalnoMex.ControllerType.RSC2B, objHouse.ControllerType)
            Assert.Equal(DalnoMex.MainScreenTableReadProcessStates.DisplayTable, objHouse.ReadAndDisplayMainScreenData())
            Dim objValues As DalnoMex.clsMainScreenParametersManager = objHouse.MainScreenParametersManager
            Assert.Equal("21", CStr(objValues.GetItemValueByKey(DalnoMex.MainScreenParametersKeys.Day)))
            Assert.Equal("12:00", CStr(objValues.GetItemValueByKey(DalnoMex.MainScreenParametersKeys.LocalMachineTime)))
            Assert.Equal("85", CStr(objValues.GetItemValueByKey(DalnoMex.MainScreenParametersKeys.RSC_Uniformity_1_1)))
            Assert.Equal("Cobb 500", CStr(objValues.GetItemValueByKey(DalnoMex.MainScreenParametersKeys.RSC_Curve_Type_Auto_1_1)))
            ' Only the broiler's values are shown; the second scale is the breeder's.
            Assert.True(objValues.GetItemDisplayStatusByIndex(objValues.GetItemIndex(DalnoMex.MainScreenParametersKeys.RSC_Weight_1_1)))
            Assert.False(objValues.GetItemDisplayStatusByIndex(objValues.GetItemIndex(DalnoMex.MainScreenParametersKeys.RSC_Weight_1_2)))
        Finally
            modScan.Disconnect()
            objMain.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub AFlockTableOpenedFromTheMenuAndSentWithSetChangesTheController()
        Dim objMain As New frmMain
        Try
            objMain.Show()
            Assert.Equal(1, ScanRSC2House(22, "21 1500"))
            objMain.lstHouses.SelectedIndex = 0
            Dim objFlock As System.Windows.Forms.ToolStripMenuItem = objMain.mnuController.Items.Cast(Of System.Windows.Forms.ToolStripMenuItem).Single(Function(m) m.Text = "CONTROL").DropDownItems.Cast(Of System.Windows.Forms.ToolStripItem).Single(Function(m) m.Text = "Flock")
            objFlock.PerformClick()
            Assert.Equal("21", CStr(objMain.dgvTable.Rows(0).Cells(1).Value))
            objMain.dgvTable.Rows(0).Cells(1).Value = "35"
            objMain.btnSet.PerformClick()

            ' Opened again, the table is read from the controller anew.
            objFlock.PerformClick()
            Assert.Equal("35", CStr(objMain.dgvTable.Rows(0).Cells(1).Value))
        Finally
            modScan.Disconnect()
            objMain.Close()
        End Try
    End Sub

End Class
