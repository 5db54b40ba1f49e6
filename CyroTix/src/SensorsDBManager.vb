''' <summary>
''' Upload to the sensors database: per house, the tables chosen in frmSensorsDBSetting are read from
''' the controller at the chosen interval (or once a day at the chosen hour) and sent to the
''' service (SensorsDBWebService.ServerDALClient) at the address of the settings.
''' The choice of tables is kept per controller type in Tables.mdb, [&lt;type name&gt;_SensorsTable]
''' (table_name, UploadTable, TableOrder, TableSensorNames); a type without that table has no
''' tables to upload.
''' </summary>
Namespace Global.SensorsDBManager

    ''' <summary>
    ''' The upload settings, kept in Config.xml with the other program settings.
    ''' </summary>
    Public Class SensorsDBSettings
        Public IsActive As Boolean
        Public UploadInterval As Integer = COLLECT_RESULOTION.One_Hour
        Public UploadTime As String = "00:00"
        ''' <summary>
        ''' Where the service answers; by default the stand-in on this machine.
        ''' </summary>
        Public ServiceAddress As String = "http://127.0.0.1:8733/SensorsDB/"
        Public FarmID As Long
        Public AccountID As Integer
    End Class

    Public Class TableUploadSetting
        Public TableName As String
        Public TableSelectForUpload As Boolean
        Public TableOrder As Integer
    End Class

    ''' <summary>
    ''' One house's tables that hold sensors, each with its upload choice.
    ''' </summary>
    Public Class HouseTablesUploadDef
        Public ReadOnly HouseInfo As ControllerInfo
        Public ReadOnly TablesDef As New List(Of TableUploadSetting)

        Public Sub New(ByVal HouseInfo As ControllerInfo)
            Me.HouseInfo = HouseInfo
        End Sub

        Public Sub SortTables()
            TablesDef.Sort(Function(a, b) a.TableOrder.CompareTo(b.TableOrder))
        End Sub
    End Class

    Public Class clsSensorsDBManager

        Private m_objSettings As SensorsDBSettings
        Private m_dtNextUpload As Date
        Private m_objTimer As Threading.Timer
        Private m_objUploadLock As New Object

        Public Sub New(ByVal Settings As SensorsDBSettings)
            m_objSettings = Settings
            m_dtNextUpload = NextUploadTime(Now)
            m_objTimer = New Threading.Timer(Sub(state) UploadIfDue(Now), Nothing, 60000, 60000)
        End Sub

        Public WriteOnly Property EnableDisableUpload() As Boolean
            Set(ByVal value As Boolean)
                m_objSettings.IsActive = value
                SettingsChanged()
            End Set
        End Property

        Public ReadOnly Property IsActive() As Boolean
            Get
                Return m_objSettings.IsActive
            End Get
        End Property

        Public Property UploadIntervals() As COLLECT_RESULOTION
            Get
                Return CType(m_objSettings.UploadInterval, COLLECT_RESULOTION)
            End Get
            Set(ByVal value As COLLECT_RESULOTION)
                m_objSettings.UploadInterval = value
                SettingsChanged()
            End Set
        End Property

        ''' <summary>
        ''' The hour of the once-a-day upload, "HH:00".
        ''' </summary>
        Public Property UpLoadTime() As String
            Get
                Return m_objSettings.UploadTime
            End Get
            Set(ByVal value As String)
                m_objSettings.UploadTime = value
                SettingsChanged()
            End Set
        End Property

        ''' <summary>
        ''' Tables.mdb table of a house's controller type: [&lt;type name&gt;_SensorsTable]. (The type
        ''' number would take the [&lt;type number&gt;_&lt;version&gt;] form of the supported-version tables.)
        ''' </summary>
        Public Shared Function SensorsTableKey(ByVal HouseInfo As ControllerInfo) As String
            Return HouseInfo.ControllerType
        End Function

        ''' <summary>
        ''' Writes each table's upload choice back to the house's sensors table.
        ''' </summary>
        Public Sub SaveHouseTablesDef(ByVal UploadDef As HouseTablesUploadDef)
            Using objConnection As New OleDb.OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DBFolder & "Tables.mdb")
                objConnection.Open()
                For Each objTableDef As TableUploadSetting In UploadDef.TablesDef
                    Using objCommand As New OleDb.OleDbCommand("UPDATE [" & SensorsTableKey(UploadDef.HouseInfo) & "_SensorsTable] SET UploadTable = ? WHERE table_name = ?", objConnection)
                        AddParameter(objCommand, objTableDef.TableSelectForUpload)
                        AddParameter(objCommand, objTableDef.TableName)
                        objCommand.ExecuteNonQuery()
                    End Using
                Next
            End Using
        End Sub

        Private Shared Sub AddParameter(ByVal Command As OleDb.OleDbCommand, ByVal Value As Object)
            Dim objParameter = Command.CreateParameter()
            objParameter.Value = Value
            Command.Parameters.Add(objParameter)
        End Sub

        Private Sub SettingsChanged()
            m_dtNextUpload = NextUploadTime(Now)
            If CyroTix.modGlobals.config_set IsNot Nothing Then CyroTix.modGlobals.config_set.Save()
        End Sub

        Private Function NextUploadTime(ByVal FromTime As Date) As Date
            If UploadIntervals = COLLECT_RESULOTION.OnceADay Then
                Dim dtAt As Date = FromTime.Date
                Dim tsAt As TimeSpan
                If TimeSpan.TryParse(m_objSettings.UploadTime, tsAt) Then dtAt = dtAt.Add(tsAt)
                If dtAt <= FromTime Then dtAt = dtAt.AddDays(1)
                Return dtAt
            End If
            Return FromTime.AddMilliseconds(CInt(Utilities.ConvertCollectTimeResulotion(UploadIntervals, COLLECT_RESULOTION_TIME_FORMAT.SECONDS, Nothing)))
        End Function

        ''' <summary>
        ''' Run by the timer each minute: once the upload is due, the next time is set and the houses
        ''' of the site are uploaded.
        ''' </summary>
        Friend Sub UploadIfDue(ByVal CurrentTime As Date)
            If Not IsActive OrElse CurrentTime < m_dtNextUpload Then Exit Sub
            SyncLock m_objUploadLock
                m_dtNextUpload = NextUploadTime(CurrentTime)
                Upload()
            End SyncLock
        End Sub

        Private Sub Upload()
            Dim dsTags As New DataSet("SensorsTags")
            Try
                For Each objHouse As CyroTix.cController In CyroTix.modGlobals.mySite.Controllers
                    AddHouseValues(dsTags, objHouse)
                Next
            Catch ex As Exception
                WriteErrorToFile("SensorsDBManager", "Upload", 0, 0, ex.ToString)
            End Try
            If dsTags.Tables.Count = 0 Then Exit Sub

            Dim objBinding As New ServiceModel.BasicHttpBinding With {.MaxReceivedMessageSize = Integer.MaxValue}
            Dim objClient As New CyroTix.SensorsDBWebService.ServerDALClient(objBinding, New ServiceModel.EndpointAddress(m_objSettings.ServiceAddress))
            Try
                objClient.SetTags(dsTags, m_objSettings.AccountID)
                objClient.Close()
            Catch ex As Exception
                objClient.Abort()
                WriteErrorToFile("SensorsDBManager", "Upload", 0, 0, ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' The house's chosen tables, read from its controller; each goes as a table of its values
        ''' with the farm and house on every row.
        ''' </summary>
        Private Sub AddHouseValues(ByVal dsTags As DataSet, ByVal objHouse As CyroTix.cController)
            Dim listTables As New List(Of String)
            Dim dtChoice As DataTable = Utilities.Select_from_database("SELECT table_name,UploadTable FROM [" & SensorsTableKey(objHouse.ControllerInfo) & "_SensorsTable] WHERE [TableSensorNames] IS NOT NULL", DBFolder & "Tables.mdb")
            If dtChoice Is Nothing Then Exit Sub
            For Each drRow As DataRow In dtChoice.Rows
                If Not IsDBNull(drRow("UploadTable")) AndAlso CBool(drRow("UploadTable")) Then listTables.Add(CStr(drRow("table_name")))
            Next

            For Each objTable As Object In objHouse.GetCollectNoneHistoryTablesList()
                Dim strTableName As String = CStr(objTable.TableName)
                If Not listTables.Contains(strTableName) Then Continue For
                If Not CBool(objTable.ReadData(CByte(objHouse.ControlNumber), CUShort(0))) Then Continue For
                ' As a table is shown: its buffer into its values, then the values into a grid table.
                objTable.CopyData(DataDirection.Receive)
                Dim dgTable As New datagridTable
                dgTable.Initialize(New DataTable)
                objTable.SetRowsAndColsNum()
                objTable.AddRowsAndColumnsToDatatable(dgTable)
                objTable.ConvertDataFromStructureToDataTable(dgTable)
                Dim dtValues As DataTable = dgTable.GetDataTable.Copy
                dtValues.TableName = strTableName & "_" & objHouse.ControlNumber
                dtValues.Columns.Add(New DataColumn("FarmID", GetType(Long)) With {.DefaultValue = m_objSettings.FarmID})
                dtValues.Columns.Add(New DataColumn("HouseID", GetType(Integer)) With {.DefaultValue = objHouse.ControlNumber})
                dtValues.Columns.Add(New DataColumn("TableName", GetType(String)) With {.DefaultValue = strTableName})
                dsTags.Tables.Add(dtValues)
            Next
        End Sub

    End Class

End Namespace
