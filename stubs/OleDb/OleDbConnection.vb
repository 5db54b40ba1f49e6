' Stand-in for the Jet OLE DB provider (System.Data.OleDb.OleDbConnection) over SQLite:
' an .mdb file here is a SQLite file, opened through Mono.Data.Sqlite.
Namespace OleDb

    Public Class OleDbConnection
        Inherits DbConnection

        Private m_strConnectionString As String = ""
        Private m_objSqlite As SqliteConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            m_strConnectionString = connectionString
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return m_strConnectionString
            End Get
            Set(ByVal value As String)
                m_strConnectionString = If(value, "")
            End Set
        End Property

        ''' <summary>The Data Source of a Jet connection string as a path this machine opens.</summary>
        Public Shared Function DataSourcePath(ByVal connectionString As String) As String
            For Each strPart As String In connectionString.Split(";"c)
                Dim iEq As Integer = strPart.IndexOf("="c)
                If iEq > 0 AndAlso strPart.Substring(0, iEq).Trim().Equals("Data Source", StringComparison.OrdinalIgnoreCase) Then
                    Return LocalPath(strPart.Substring(iEq + 1).Trim().Trim(""""c))
                End If
            Next
            Return ""
        End Function

        ''' <summary>Backslashes become slashes; a file that differs only in case is found as Windows would.</summary>
        Public Shared Function LocalPath(ByVal strPath As String) As String
            strPath = strPath.Replace("\"c, "/"c)
            While strPath.Contains("//")
                strPath = strPath.Replace("//", "/")
            End While
            If File.Exists(strPath) Then Return strPath
            Dim strDir As String = Path.GetDirectoryName(strPath)
            If strDir = "" Then strDir = "."
            If Directory.Exists(strDir) Then
                For Each strFile As String In Directory.GetFiles(strDir)
                    If String.Equals(Path.GetFileName(strFile), Path.GetFileName(strPath), StringComparison.OrdinalIgnoreCase) Then Return strFile
                Next
            End If
            Return strPath
        End Function

        Public Overrides Sub Open()
            Dim strFile As String = DataSourcePath(m_strConnectionString)
            ' Jet opens only an existing database; creating one is ADOX Catalog.Create's job.
            If Not File.Exists(strFile) Then Throw New FileNotFoundException("Could not find file '" & strFile & "'.", strFile)
            Dim objSqlite As New SqliteConnection("Data Source=" & strFile & ";Version=3;")
            objSqlite.Open()
            m_objSqlite = objSqlite
            OnStateChange(New StateChangeEventArgs(ConnectionState.Closed, ConnectionState.Open))
        End Sub

        Public Overrides Sub Close()
            If m_objSqlite Is Nothing Then Exit Sub
            m_objSqlite.Close()
            m_objSqlite.Dispose()
            m_objSqlite = Nothing
            OnStateChange(New StateChangeEventArgs(ConnectionState.Open, ConnectionState.Closed))
        End Sub

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return If(m_objSqlite Is Nothing, ConnectionState.Closed, ConnectionState.Open)
            End Get
        End Property

        Friend ReadOnly Property Sqlite As SqliteConnection
            Get
                If m_objSqlite Is Nothing Then Throw New InvalidOperationException("The connection is not open.")
                Return m_objSqlite
            End Get
        End Property

        ''' <summary>Only the "Tables" collection, in Jet's form (TABLE_TYPE "TABLE", "VIEW", "SYSTEM TABLE").</summary>
        Public Overrides Function GetSchema(ByVal collectionName As String) As DataTable
            ' Any collection name, including one that does not exist, gets this table.
            ' System.Data.OleDb returns the collection that was named, throws for an unknown name,
            ' and gives Tables further columns such as DESCRIPTION.
            Dim dt As New DataTable("Tables")
            For Each strCol As String In {"TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "TABLE_TYPE"}
                dt.Columns.Add(strCol, GetType(String))
            Next
            Using cmd As SqliteCommand = Sqlite.CreateCommand()
                cmd.CommandText = "SELECT name, type FROM sqlite_master WHERE type IN ('table','view') ORDER BY name"
                Using rd As SqliteDataReader = cmd.ExecuteReader()
                    While rd.Read()
                        Dim strName As String = rd.GetString(0)
                        Dim strType As String = If(rd.GetString(1) = "view", "VIEW", If(strName.StartsWith("sqlite_"), "SYSTEM TABLE", "TABLE"))
                        dt.Rows.Add(DBNull.Value, DBNull.Value, strName, strType)
                    End While
                End Using
            End Using
            Return dt
        End Function

        Public Overrides Function GetSchema() As DataTable
            Return GetSchema("Tables")
        End Function

        Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
            ' The isolation level asked for is dropped, and the transaction starts with SQLite's
            ' default. System.Data.OleDb passes the requested level to the provider.
            Return Sqlite.BeginTransaction()
        End Function

        Public Shadows Function CreateCommand() As OleDbCommand
            Return New OleDbCommand("", Me)
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return CreateCommand()
        End Function

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return DataSourcePath(m_strConnectionString)
            End Get
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                ' ServerVersion gives the SQLite library's version text, where System.Data.OleDb
                ' reports the version of the data source behind the provider.
                Return SqliteConnection.SQLiteVersion
            End Get
        End Property

        Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
            Throw New NotSupportedException()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
