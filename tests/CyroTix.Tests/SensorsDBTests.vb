' Tests the sensors database upload from end to end: which tables a house uploads, when uploads
' fire and what values reach the service. NewSite builds a one-house site and a temporary
' Tables.mdb that lists the sensor tables for the house's type. Upload adds a RangeMode table
' filled from a scripted controller connection, hosts a ServerDAL on a free local port, and calls
' the manager's UploadIfDue at the given times. It returns the service's received count after each
' call. Each test sets the shared globals (site controllers, language, DB folder, manager) itself
' before it builds forms or managers.
Imports DalnoMex

''' <summary>
''' Sensors database upload (CyroTix frmSensorsDBSetting, SensorsDBManager) against the service stand-in
''' (stubs/SensorsDBService). The house is a cController holding real RSC2 tables, as the
''' controller classes that build them are not in the build.
''' </summary>
Public Class SensorsDBTests

    ''' <summary>
    ''' A controller whose collected tables are whatever the test adds to Tables, so no real
    ''' controller class is needed; SetPingData gives it its number and type.
    ''' </summary>
    Private Class SensorsHouse
        Inherits CyroTix.cController
        Public Tables As New List(Of Object)
        Public Sub New(ByVal Number As Integer, ByVal Type As ControllerType)
            MyBase.New(Nothing)
            SetPingData(Number, Type, 1, False)
        End Sub
        ''' <summary>
        ''' Overridden so that the collected list is exactly the test's Tables list.
        ''' </summary>
        Public Overrides Function GetCollectNoneHistoryTablesList() As List(Of Object)
            Return Tables
        End Function
    End Class

    ''' <summary>
    ''' House 1, a PLATINUM_PLUS, is the site; a fresh Tables.mdb gives its type the sensors tables
    ''' RangeMode (uploaded or not) and Alarms (not uploaded).
    ''' </summary>
    Private Shared Function NewSite(ByVal RangeModeUploaded As Boolean) As SensorsHouse
        ' Controller number 1 matches the _1 suffix of the uploaded table name and the
        ' GetLastRecords(7, 1) lookup below.
        Dim objHouse As New SensorsHouse(1, ControllerType.PLATINUM_PLUS)
        ' A new GUID-named folder on each call gives each test its own Tables.mdb; the trailing
        ' separator is needed because the database paths below are built by plain concatenation.
        modConsts.DBFolder = Path.Combine(Path.GetTempPath(), "sensors_" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Utilities.CreateMissingDatabases(modConsts.DBFolder)
        ' The sensors table is named after the house's controller type; the brackets quote that
        ' generated name as an Access identifier.
        Dim strTable As String = "[" & objHouse.ControllerInfo.ControllerType & "_SensorsTable]"
        Utilities.Command_on_database("CREATE TABLE " & strTable & " (table_name TEXT(255), UploadTable BIT, TableOrder INTEGER, TableSensorNames TEXT(255))", modConsts.DBFolder & "Tables.mdb")
        ' RangeMode's UploadTable flag is the caller's choice and its TableOrder 1 puts it before
        ' Alarms (2), which is never marked for upload.
        Utilities.Command_on_database("INSERT INTO " & strTable & " (table_name, UploadTable, TableOrder, TableSensorNames) VALUES ('RangeMode', " & If(RangeModeUploaded, 1, 0) & ", 1, 'Limits')", modConsts.DBFolder & "Tables.mdb")
        Utilities.Command_on_database("INSERT INTO " & strTable & " (table_name, UploadTable, TableOrder, TableSensorNames) VALUES ('Alarms', 0, 2, 'Alarm')", modConsts.DBFolder & "Tables.mdb")
        ' Only this house is on the site, so the form and the manager see one controller.
        CyroTix.modGlobals.mySite.Controllers.Clear()
        CyroTix.modGlobals.mySite.AddController(objHouse)
        CyroTix.modGlobals.Language = New LanguageCollection
        Return objHouse
    End Function

    ''' <summary>
    ''' Check boxes in grpTables keyed by their caption, the table name; ToDictionary throws if two
    ''' boxes share a caption.
    ''' </summary>
    Private Shared Function TableBoxes(ByVal Form As CyroTix.frmSensorsDBSetting) As Dictionary(Of String, Windows.Forms.CheckBox)
        Return Form.grpTables.Controls.OfType(Of Windows.Forms.CheckBox).ToDictionary(Function(c) c.Text)
    End Function

    <Fact>
    Public Sub TablesChosenInTheFormStayChosenAfterReopening()
        ' RangeMode starts not uploaded, so a checked box after reopening can only come from the
        ' save.
        NewSite(False)
        CyroTix.modGlobals.g_objSensorsDBManager = New SensorsDBManager.clsSensorsDBManager(New SensorsDBManager.SensorsDBSettings)
        Using objForm As New CyroTix.frmSensorsDBSetting
            objForm.Show()
            Assert.False(TableBoxes(objForm)("RangeMode").Checked)
            TableBoxes(objForm)("RangeMode").Checked = True
            objForm.btnSave.PerformClick()
        End Using
        ' A new form instance reads back what the first one saved; Alarms, never chosen, stays
        ' cleared.
        Using objForm As New CyroTix.frmSensorsDBSetting
            objForm.Show()
            Assert.True(TableBoxes(objForm)("RangeMode").Checked)
            Assert.False(TableBoxes(objForm)("Alarms").Checked)
        End Using
    End Sub

    ''' <summary>
    ''' Uploads of a house whose RangeMode table is read from the controller stand-in, to the service
    ''' stand-in; gives what the service received.
    ''' </summary>
    Private Shared Function Upload(ByVal Active As Boolean, ParamArray Times() As Date) As List(Of Integer)
        ' RangeMode is marked for upload in the database, so it is the table the manager sends.
        Dim objHouse As SensorsHouse = NewSite(True)
        Dim objTable As New RSC2_Tables.RangeModeBroiler
        Dim objPreferences As New SolnoLio.TablesPreferencesInitiator(CollectTests.Connect("controller 1 23 1 1 little", "table 1 37 01640032000000000000000000"))
        objPreferences.LangCollection = New LanguageCollection
        objTable.InitializeTable(objPreferences)
        ' Mode Manual, broiler limits 100 and 50; the size comes from the controller's configuration.
        objTable.TableSize = 13
        ' Must match the table_name row in Tables.mdb; it also names the uploaded table
        ' RangeMode_1.
        objTable.TableName = "RangeMode"
        objHouse.Tables.Add(objTable)

        Dim strAddress As String = FreeAddress()
        Dim objService As New SensorsDBService.ServerDAL("")
        Dim listReceived As New List(Of Integer)
        ' The host lives until End Using, after the checks, so the service is reachable for every
        ' UploadIfDue call and for GetLastRecords.
        Using objHost = SensorsDBService.ServerDAL.Host(objService, strAddress)
            ' FarmID 7 is the key the records are read back under; the one-hour interval sets the
            ' timing the interval test expects.
            Dim objSettings As New SensorsDBManager.SensorsDBSettings With {.ServiceAddress = strAddress, .FarmID = 7, .UploadInterval = COLLECT_RESULOTION.One_Hour}
            Dim objManager As New SensorsDBManager.clsSensorsDBManager(objSettings)
            objManager.EnableDisableUpload = Active
            ' One count per time, taken right after that call, so the list shows the running total
            ' of uploads received.
            For Each dtTime In Times
                objManager.UploadIfDue(dtTime)
                listReceived.Add(objService.Received.Count)
            Next
            ' Only when something was sent: farm 7, house 1 holds a single RangeMode_1 table whose
            ' rows after the first carry 100 and 50 in column 1, and house 2 holds nothing.
            If objService.Received.Count > 0 Then
                Dim dtValues As Data.DataTable = objService.GetLastRecords(7, 1).Tables.Cast(Of Data.DataTable).Single
                Assert.Equal("RangeMode_1", dtValues.TableName)
                Assert.Equal({"100", "50"}, dtValues.Rows.Cast(Of Data.DataRow).Skip(1).Select(Function(r) CStr(r(1))))
                Assert.Empty(objService.GetLastRecords(7, 2).Tables)
            End If
        End Using
        Return listReceived
    End Function

    ''' <summary>
    ''' Binding port 0 lets the system pick a free loopback port; the listener is stopped so the
    ''' service host can bind it.
    ''' </summary>
    Private Shared Function FreeAddress() As String
        Dim objListener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        objListener.Start()
        FreeAddress = $"http://127.0.0.1:{CType(objListener.LocalEndpoint, Net.IPEndPoint).Port}/SensorsDB/"
        objListener.Stop()
    End Function

    ''' <summary>
    ''' A Platinum house scanned on the controller stand-in, with the program's manager and the shipped
    ''' sensors table: the chosen Temperature Curve is read from the controller and the service holds it.
    ''' </summary>
    <Fact>
    Public Sub APlatinumHousesChosenTableIsReadFromItsControllerAndUploaded()
        ' The main form exists for the whole test and is disposed in Finally, after the scan
        ' connection is closed.
        Dim objMain As New CyroTix.frmMain
        Try
            ' Scanning house 36 must find exactly one controller; the reply text includes the
            ' curve the later upload reads.
            Assert.Equal(1, PlatinumHouseTests.ScanPlatinumHouse(36, 0, "29 " & PlatinumHouseTests.CURVE))
            ' The upload definition is built for the node that is current after the scan.
            Dim objDef As New SensorsDBManager.HouseTablesUploadDef(CyroTix.modGlobals.mySite.current_node.Value.ControllerInfo)
            objDef.TablesDef.Add(New SensorsDBManager.TableUploadSetting With {.TableName = "Temperature Curve", .TableSelectForUpload = True})
            CyroTix.modGlobals.g_objSensorsDBManager.SaveHouseTablesDef(objDef)
            ' The service address is written into the global settings, where the global manager's
            ' upload looks for it.
            CyroTix.modGlobals.config_set.SensorsDBSet.ServiceAddress = FreeAddress()
            Dim objService As New SensorsDBService.ServerDAL("")
            Using objHost = SensorsDBService.ServerDAL.Host(objService, CyroTix.modGlobals.config_set.SensorsDBSet.ServiceAddress)
                CyroTix.modGlobals.g_objSensorsDBManager.EnableDisableUpload = True
                CyroTix.modGlobals.g_objSensorsDBManager.UploadIfDue(Now.AddHours(2))
                ' Records are looked up under farm 0 and house 36; the single table is named after
                ' the table and the house number.
                Dim dtValues As Data.DataTable = objService.GetLastRecords(0, 36).Tables.Cast(Of Data.DataTable).Single
                Assert.Equal("Temperature Curve_36", dtValues.TableName)
                Assert.Equal("25.0", CStr(dtValues.Rows(0)(1)))
            End Using
        Finally
            ' Closes the scan connection even when an assert fails.
            CyroTix.modScan.Disconnect()
            objMain.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub UploadAtTheChosenIntervalSendsTheChosenTablesValues()
        ' Nothing before the hour is up; then the chosen table, once per hour.
        Dim dtStart As Date = Now
        ' With Upload's one-hour interval: 30 minutes sends nothing, 61 sends the first, 62 falls
        ' within the hour after it, and 125 is more than an hour after 61, giving a second.
        Assert.Equal({0, 1, 1, 2}, Upload(True, dtStart.AddMinutes(30), dtStart.AddMinutes(61), dtStart.AddMinutes(62), dtStart.AddMinutes(125)))
    End Sub

    <Fact>
    Public Sub WithUploadTurnedOffNothingIsSent()
        ' Two days on is past any one-hour wait, so the single zero shows that disabling, not
        ' timing, stopped the upload.
        Assert.Equal({0}, Upload(False, Now.AddDays(2)))
    End Sub

End Class
