''' <summary>
''' Connecting to the chosen farm and finding its houses: each controller number that answers a
''' ping gets the controller class its type names, its password checked and its configuration
''' loaded, and joins mySite.
''' </summary>
Public Module modScan

    Public CommunicationManagerObj As CommunicationManager
    Public Event HouseFound(ByVal Controller As cController)
    ''' <summary>
    ''' Set by the Abort button of frmConnecting; the scan stops before its next ping.
    ''' </summary>
    Public AbortScan As Boolean

    ''' <summary>
    ''' Opens the transport of the current connection type and the protocol over it. False when it
    ''' could not connect (the error is logged).
    ''' </summary>
    Public Function ConnectToFarm() As Boolean
        Dim enumError As CommunicationErrorCodes = CommunicationErrorCodes.CE_None
        Dim enumTransporter As TransportersType
        Select Case config_set.comm_set.conn_type
            Case TransportersType.IPType, TransportersType.ChipType
                enumTransporter = TransportersType.Internet
            Case Else
                enumTransporter = config_set.comm_set.conn_type
        End Select
        mySite.CurrentConnectionType = config_set.comm_set.conn_type
        Disconnect()
        With config_set.comm_set
            CommunicationManagerObj = New CommunicationManager(Protocols.CyroTixProtocol, enumTransporter, 0, AddressOf ConnectionComplete, AddressOf ConnectionShutDown, AddressOf ConnectionShutDown, EventManagerObj, modConsts.LogsFolder, enumError, ,
                                                               .ProtocolBlockSize, 30000, .SerialPort, .BaudRate, , , , , , .IPAddress, .IPPort)
        End With
        If enumError <> CommunicationErrorCodes.CE_None Then
            Utilities.WriteErrorToFile("modScan", "ConnectToFarm", , , "Connection failed: " & enumError.ToString)
            CommunicationManagerObj = Nothing
            Return False
        End If
        Return True
    End Function

    Private Sub ConnectionComplete(ByVal Succeeded As Boolean)
        WriteLoggerFile("modScan", "ConnectionComplete", , , "Connected: " & Succeeded, , config_set.DebugSet.LogScanProcess)
    End Sub

    Private Sub ConnectionShutDown(ByVal Succeeded As Boolean)
        WriteLoggerFile("modScan", "ConnectionShutDown", , , "Disconnected: " & Succeeded, , config_set.DebugSet.LogScanProcess)
    End Sub

    Public Sub Disconnect()
        mySite.Clear()
        If CommunicationManagerObj IsNot Nothing Then
            CommunicationManagerObj.CloseCommunicationPort()
            CommunicationManagerObj = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Pings controller numbers First to Last and adds each house found to mySite. Returns the
    ''' number of houses added.
    ''' </summary>
    Public Function ScanHouses(ByVal First As Integer, ByVal Last As Integer) As Integer
        Dim intFound As Integer = 0
        AbortScan = False
        For intController As Integer = First To Last
            Application.DoEvents()
            If AbortScan Then Exit For
            Dim intProtocolVersion As Integer, intType As Integer, boolBigEndian As Boolean
            If Not CommunicationManagerObj.Ping(intController, intProtocolVersion, intType, boolBigEndian) Then Continue For
            WriteLoggerFile("modScan", "ScanHouses", CByte(intController), , "Controller " & intController & " type " & intType & " answered", , config_set.DebugSet.LogScanProcess)
            Dim objController As cController = CreateController(intType, CommunicationManagerObj.MessageAssembly)
            objController.SetPingData(intController, intType, intProtocolVersion, boolBigEndian)
            mySite.AddController(objController)
            If Not LoginHouse(objController) Then
                mySite.Controllers.Remove(objController)
                If mySite.current_node IsNot Nothing AndAlso mySite.current_node.List Is Nothing Then mySite.current_node = mySite.Controllers.First
                objController.Dispose()
                Continue For
            End If
            objController.StartConfigurationLoadProcess()
            objController.GetControllerSignature(False, True)
            If TypeOf objController Is BasePlatinumController Then CType(objController, BasePlatinumController).LoadConfiguration()
            intFound += 1
            RaiseEvent HouseFound(objController)
        Next
        Return intFound
    End Function

    ''' <summary>
    ''' Asks the password where the controller wants one. With SamePassword set, a password that
    ''' opened an earlier house and matches this one is used again. False when the user gave up.
    ''' </summary>
    Public Function LoginHouse(ByVal Controller As cController) As Boolean
        Controller.CheckPassword()
        If Not Controller.AskUserForPWD Then Return True
        If config_set.global_set.SamePassword Then
            For Each objOther As cController In mySite.Controllers
                If objOther IsNot Controller AndAlso objOther.MainPassword <> 0 Then
                    If Controller(objOther.PasswordLevel) = objOther.MainPassword Then
                        Controller.PasswordLevel = objOther.PasswordLevel
                        Controller.MainPassword = objOther.MainPassword
                        Return True
                    End If
                End If
            Next
        End If
        Using frmPassword As New frmLoginPassword
            frmPassword.controller_to_load = CByte(Controller.ControlNumber)
            frmPassword.ShowDialog()
        End Using
        Return Not mySite.Password_Cancel
    End Function

    ''' <summary>
    ''' The controller class of a type: RSC2 scales, the Platinum family, else the plain
    ''' EmptyController. Classes are found by name, so a family not in the build falls back too.
    ''' </summary>
    Public Function CreateController(ByVal Type As Integer, ByVal MessageAssembly As Object) As cController
        Dim strClass As String = "EmptyController"
        Select Case Type
            Case RSC2_TYPES.BROILER, RSC2_TYPES.BREEDER
                strClass = "cControl_RSC2"
            Case RSC2_TYPES.TURKEY
                strClass = "cControl_RSC2_Turkey"
            Case Else
                If Utilities.IsPLatinumFamily(CType(Type, ControllerType)) Then strClass = "cControl_PlatinumPro"
        End Select
        Dim objType As Type = GetType(cController).Assembly.GetType("CyroTix." & strClass)
        If objType Is Nothing Then objType = GetType(EmptyController)
        Return CType(Activator.CreateInstance(objType, MessageAssembly), cController)
    End Function

End Module
