Imports CyroTix
Imports Communication

''' <summary>
''' The program's start: choosing a farm, the password of a house and the scan of a farm, each
''' through the program's own forms and modules.
''' </summary>
Public Class CyroTixStartTests
    Implements IDisposable

    ''' <summary>
    ''' A test's last guard that has not fired yet leaves the dialogs of the tests after it open.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        m_intDrives += 1
    End Sub

    ''' <summary>
    ''' Starts the program's globals over folders of their own, as on a first start.
    ''' </summary>
    Private Shared Sub StartProgram()
        Dim strRoot As String = Path.Combine(Path.GetTempPath(), "CyroTixStart" & Guid.NewGuid.ToString("N")) & Path.DirectorySeparatorChar
        DalnoMex.modConsts.SettingFolder = strRoot & "Setting" & Path.DirectorySeparatorChar
        DalnoMex.modConsts.DBFolder = strRoot & "DB" & Path.DirectorySeparatorChar
        DalnoMex.modConsts.LanguageFolder = strRoot & "LanguageFiles" & Path.DirectorySeparatorChar
        DalnoMex.modConsts.LogsFolder = strRoot & "Logs" & Path.DirectorySeparatorChar
        modGlobals.InitGlobals()
        modGlobals.mySite.Clear()
    End Sub

    ''' <summary>
    ''' Runs the steps one per timer tick while the code under test waits in a dialog. Each step
    ''' gets a timer of its own, started before the step before it runs, so a step that opens a
    ''' dialog does not hold up the next.
    ''' </summary>
    Private Shared m_intDrives As Integer

    Private Shared Sub Drive(ParamArray Steps() As Action)
        m_intDrives += 1
        Drive(False, Steps)
    End Sub

    ''' <summary>
    ''' After the last step, a dialog still open is closed, so a step that did not reach its end
    ''' fails the test instead of holding it.
    ''' </summary>
    Private Shared Sub Drive(ByVal Last As Boolean, ByVal Steps() As Action)
        If Steps.Length = 0 Then
            Dim intDrive As Integer = m_intDrives
            If Not Last Then Drive(True, {Sub()
                                             If intDrive <> m_intDrives Then Exit Sub
                                             For Each frmOpen In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().Where(Function(f) f.Modal).ToList()
                                                 frmOpen.Enabled = True
                                                 frmOpen.DialogResult = System.Windows.Forms.DialogResult.Cancel
                                             Next
                                         End Sub})
            Exit Sub
        End If
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 300}
        AddHandler timer.Tick, Sub()
                                   timer.Stop()
                                   timer.Dispose()
                                   Drive(Last, Steps.Skip(1).ToArray)
                                   Steps(0)()
                               End Sub
        timer.Start()
    End Sub

    Private Shared Function OpenForm(Of T As System.Windows.Forms.Form)() As T
        Return System.Windows.Forms.Application.OpenForms.OfType(Of T)().First()
    End Function

    Private Shared Function Find(ByVal Form As System.Windows.Forms.Form, ByVal Name As String) As Object
        Return Form.Controls.Find(Name, True)(0)
    End Function

    <Fact>
    Public Sub AFarmAddedAndChosenStaysChosenAfterARestartAndNoChoiceKeepsTheDialogOpen()
        StartProgram()
        config_set.comm_set.conn_type = TransportersType.IPType
        mySite.CurrentConnectionType = TransportersType.IPType
        Dim objMain As New frmMain
        Dim boolOpenWithNoChoice As Boolean
        Drive(Sub()
                  Dim frmFarm = OpenForm(Of frmConnectToFarm)()
                  Find(frmFarm, "cmbFarmList").Text = ""
                  Find(frmFarm, "btnConnect").PerformClick()
                  boolOpenWithNoChoice = frmFarm.Visible AndAlso frmFarm.DialogResult = System.Windows.Forms.DialogResult.None
              End Sub,
              Sub() Find(OpenForm(Of frmConnectToFarm)(), "btnNewFarm").PerformClick(),
              Sub()
                  Dim frmAdd = OpenForm(Of frmAddListLocal)()
                  Find(frmAdd, "txtFarmName").Text = "Hill Farm"
                  Find(frmAdd, "cmdOk").PerformClick()
              End Sub,
              Sub()
                  Dim frmFarm = OpenForm(Of frmConnectToFarm)()
                  Dim cmbFarms As System.Windows.Forms.ComboBox = Find(frmFarm, "cmbFarmList")
                  cmbFarms.SelectedIndex = cmbFarms.FindStringExact("Hill Farm")
                  Find(frmFarm, "btnConnect").PerformClick()
              End Sub)
        Assert.True(objMain.SelectFarm())
        Assert.True(boolOpenWithNoChoice)

        ' A restart reads the settings file again; the dialog then offers the stored farm.
        config_set = ConfigurationSet.Load()
        Assert.Equal("Hill Farm", config_set.global_set(TransportersType.IPType))
        Dim strOffered As String = Nothing
        Drive(Sub()
                  Dim frmFarm = OpenForm(Of frmConnectToFarm)()
                  strOffered = Find(frmFarm, "cmbFarmList").Text
                  Find(frmFarm, "btnAbort").PerformClick()
              End Sub)
        Assert.False(objMain.SelectFarm())
        Assert.Equal("Hill Farm", strOffered)
        objMain.Dispose()
    End Sub

    ''' <summary>
    ''' A house whose controller holds an owner password (level 0) and a visitor password (level 6).
    ''' </summary>
    Private Class cPasswordHouse
        Inherits cController
        Public Sub New(ByVal Number As Integer, ByVal OwnerPassword As Integer, ByVal VisitorPassword As Integer)
            MyBase.New(Nothing)
            m_intControllerNumber = Number
            control_pass(DalnoMex.PasswordLevel.OWNER) = OwnerPassword
            control_pass(DalnoMex.PasswordLevel.VISITOR) = VisitorPassword
        End Sub
        Public Overrides Sub CheckPassword()
            AskUserForPWD = control_pass(DalnoMex.PasswordLevel.OWNER) <> 0
        End Sub
    End Class

    Private Shared Sub EnterPassword(ByVal Password As String)
        Dim frmLogin = OpenForm(Of frmLoginPassword)()
        Find(frmLogin, "txtPassword").Text = Password
        Find(frmLogin, "btnOK").PerformClick()
    End Sub

    <Fact>
    Public Sub AWrongPasswordIsRefusedTheRightOneOpensTheHouseAndCancelDropsIt()
        StartProgram()
        Dim objHouse As New cPasswordHouse(5, 1234, 77)
        mySite.AddController(objHouse)
        Dim boolOpenAfterWrong As Boolean
        ' The wrong password brings a message box; closing it leaves the login open.
        Drive(Sub() EnterPassword("999"),
              Sub()
                  System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().Last(Function(f) f.GetType.Name.Contains("MessageBox")).Close()
              End Sub,
              Sub()
                  boolOpenAfterWrong = OpenForm(Of frmLoginPassword)().Visible
                  Find(OpenForm(Of frmLoginPassword)(), "CheckBox1").Checked = True
                  EnterPassword("1234")
              End Sub)
        Assert.True(modScan.LoginHouse(objHouse))
        Assert.True(boolOpenAfterWrong)
        Assert.Equal(1234, objHouse.MainPassword)
        Assert.Equal(DalnoMex.PasswordLevel.OWNER, objHouse.PasswordLevel)

        ' The visitor's password opens a house at the visitor's level.
        Dim objVisited As New cPasswordHouse(6, 4321, 55)
        mySite.AddController(objVisited)
        Drive(Sub() EnterPassword("55"))
        Assert.True(modScan.LoginHouse(objVisited))
        Assert.Equal(DalnoMex.PasswordLevel.VISITOR, objVisited.PasswordLevel)

        ' With the same password kept, a house of that password opens without the dialog.
        Dim objSame As New cPasswordHouse(7, 1234, 0)
        mySite.AddController(objSame)
        Dim boolAsked As Boolean
        Drive(Sub()
                  For Each frmLogin In System.Windows.Forms.Application.OpenForms.OfType(Of frmLoginPassword)().ToList()
                      boolAsked = True
                      frmLogin.Close()
                  Next
              End Sub)
        Assert.True(modScan.LoginHouse(objSame))
        Threading.Thread.Sleep(500)
        System.Windows.Forms.Application.DoEvents()
        Assert.False(boolAsked)
        Assert.Equal(1234, objSame.MainPassword)

        Dim objCancelled As New cPasswordHouse(8, 2222, 0)
        mySite.AddController(objCancelled)
        Drive(Sub() Find(OpenForm(Of frmLoginPassword)(), "btnCancel").PerformClick())
        Assert.False(modScan.LoginHouse(objCancelled))
        Assert.Equal(0, objCancelled.MainPassword)
    End Sub

    <Fact>
    Public Sub TheScanAddsAHouseForEachControllerNumberThatAnswersWithTheTypeItGives()
        StartProgram()
        Dim strSettings As String = Path.GetTempFileName()
        File.WriteAllLines(strSettings, {"controller 41 10 1 1 little", "table 41 20 0A00", "controller 43 23 2 1 big"})
        Controller.Program.LoadSettings(strSettings)
        config_set.comm_set.conn_type = TransportersType.IPType
        config_set.comm_set.IPPort = CType(Controller.Program.StartListening(0).LocalEndpoint, Net.IPEndPoint).Port
        Assert.True(modScan.ConnectToFarm())
        Try
            Assert.Equal(2, modScan.ScanHouses(41, 43))
            Assert.Equal({41, 43}, mySite.Controllers.Select(Function(c) c.ControlNumber).ToArray)
            Assert.Equal({CType(10, DalnoMex.ControllerType), DalnoMex.ControllerType.PLATINUM_PLUS}, mySite.Controllers.Select(Function(c) c.ControllerType).ToArray)
            Assert.Equal(41, mySite.current_node.Value.ControlNumber)
        Finally
            modScan.Disconnect()
        End Try
    End Sub

    <Fact>
    Public Sub DisconnectClosesTheLinkToTheFarm()
        StartProgram()
        Dim objListener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        objListener.Start()
        config_set.comm_set.conn_type = TransportersType.IPType
        config_set.comm_set.IPPort = CType(objListener.LocalEndpoint, Net.IPEndPoint).Port
        Assert.True(modScan.ConnectToFarm())
        Using objLink As Net.Sockets.TcpClient = objListener.AcceptTcpClient()
            modScan.Disconnect()
            objLink.ReceiveTimeout = 5000
            Dim buffer(1023) As Byte
            Do While objLink.GetStream.Read(buffer, 0, buffer.Length) > 0
            Loop
        End Using
        objListener.Stop()
    End Sub

End Class
