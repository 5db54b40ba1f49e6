''' <summary>
''' A house's history database (House&lt;n&gt;.RDB in its history folder): one table per history table,
''' as its records were last read, and HouseGeneralInfo, whose TablesNames lists those tables (the
''' collect replaces their Excel sheets).
''' </summary>
Public Class clsHistoryDBManager

    Private Const GENERAL_INFO_TABLE As String = "HouseGeneralInfo"
    Private Shared ReadOnly GENERAL_INFO_COLUMNS() As String = {"FarmName", "HouseNumber", "ControllerType", "ControllerName", "VersionMajor", "VersionMinor", "VersionRevision", "IsBigEndian", "GrowthDay", "LastSaved", "ScaleMode", "Language", "DateTimeColumns", "TablesNames"}

    Private m_strFolder As String
    Private m_strFileName As String
    Private m_objHouse As ControllerInfo
    Private m_strFarmName As String
    Private m_objLock As New Object

    Public Sub New(ByVal Folder As String, ByVal FarmName As String, ByVal House As ControllerInfo)
        m_strFolder = Folder
        m_strFarmName = FarmName
        m_objHouse = House
        m_strFileName = "House" & House.ControllerID & ".RDB"
    End Sub

    Private Function OpenDB() As cVelvonoDB
        IO.Directory.CreateDirectory(m_strFolder)
        Dim objDB As New cVelvonoDB(m_strFolder, m_strFileName)
        If Not IO.File.Exists(IO.Path.Combine(m_strFolder, m_strFileName)) Then objDB.CreateDBFile()
        If Not objDB.FindTable(GENERAL_INFO_TABLE) Then CreateGeneralInfo(objDB)
        Return objDB
    End Function

    Private Shared Sub CreateGeneralInfo(ByVal DB As cVelvonoDB)
        DB.OpenConnection()
        DB.CreateTable(GENERAL_INFO_TABLE, GENERAL_INFO_COLUMNS)
        DB.CloseConnection()
    End Sub

    ''' <summary>
    ''' The records saved for a history table go back into its TableDB, so its read goes on from the
    ''' last record saved.
    ''' </summary>
    Public Sub LoadHistoryDB(ByVal Table As SolnoLio.cHistoryTable)
        SyncLock m_objLock
            Dim dtSaved As DataTable = OpenDB().GetTable(Table.TableName)
            ' A table that keeps its records in no data table (Feed, Mortality) takes none back; its collect saves them for its sheet.
            If dtSaved Is Nothing OrElse Table.TableDB Is Nothing Then Exit Sub
            ' Records saved with other columns (the house's device groups have changed since, as heaters gone or back) are read anew.
            If dtSaved.Columns.Count <> Table.TableDB.Columns.Count OrElse dtSaved.Columns.Cast(Of DataColumn).Any(Function(c) Not Table.TableDB.Columns.Contains(c.ColumnName)) Then Exit Sub
            For Each drSaved As DataRow In dtSaved.Rows
                Dim drRecord As DataRow = Table.TableDB.NewRow
                For Each dcColumn As DataColumn In Table.TableDB.Columns
                    If dtSaved.Columns.Contains(dcColumn.ColumnName) AndAlso Not IsDBNull(drSaved(dcColumn.ColumnName)) AndAlso CStr(drSaved(dcColumn.ColumnName)) <> "" Then
                        drRecord(dcColumn) = drSaved(dcColumn.ColumnName)
                    End If
                Next
                Table.TableDB.Rows.Add(drRecord)
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' The history table of a HISTORY menu entry, for the house on show: the house makes it the
    ''' table on show (SetReferenceToHistoryCommand) and reads into it the records past those saved here.
    ''' </summary>
    Public Sub GetTable(ByVal TableKey As String, ByVal TableName As String)
        Dim objTable As SolnoLio.cTable = Nothing
        mySite.current_node.Value.SetReferenceToHistoryCommand(objTable, TableKey)
        If objTable IsNot Nothing Then mySite.current_node.Value.ReadHistoryTable(objTable)
    End Sub

    ''' <summary>
    ''' A history table's records, as its read leaves them, replace those saved for it (a table that
    ''' keeps its records in no data table has none).
    ''' </summary>
    Public Sub SaveHistoryDB(ByVal Table As DataTable)
        If Table Is Nothing Then Exit Sub
        SyncLock m_objLock
            Dim objDB As cVelvonoDB = OpenDB()
            If objDB.FindTable(Table.TableName) Then objDB.DeleteTable(Table.TableName)
            objDB.CreateTable(Table)
            Dim listTables As New List(Of String)
            Dim dtInfo As DataTable = objDB.GetTable(GENERAL_INFO_TABLE)
            If dtInfo IsNot Nothing AndAlso dtInfo.Rows.Count > 0 Then listTables.AddRange(CStr(dtInfo.Rows(0)("TablesNames")).Split({","c}, StringSplitOptions.RemoveEmptyEntries))
            If Not listTables.Contains(Table.TableName) Then listTables.Add(Table.TableName)
            objDB.DeleteTable(GENERAL_INFO_TABLE)
            CreateGeneralInfo(objDB)
            objDB.InsertIntoDB(GENERAL_INFO_TABLE, m_strFarmName, m_objHouse.ControllerID.ToString, m_objHouse.ControllerType, m_objHouse.ControllerName, m_objHouse.ControllerVersionMajor.ToString, m_objHouse.ControllerVersionMinor.ToString, m_objHouse.ControllerVersionRevision.ToString, "", "", Now.ToString("s"), "", "", "", String.Join(",", listTables))
        End SyncLock
    End Sub

End Class
