' Stand-in for the ADOX COM library (Catalog, Tables) over the Jet OLE DB stand-in (SQLite):
' a catalog lists and creates the tables of an .mdb file, which is a SQLite file here.
Namespace ADOX

    Public Enum DataTypeEnum
        adInteger = 3
        adDate = 7
        adBoolean = 11
        adVarWChar = 202
        adLongVarWChar = 203
    End Enum

    Public Enum KeyTypeEnum
        adKeyPrimary = 1
    End Enum

    Public Class Catalog

        Private m_objActiveConnection As Object

        ''' <summary>Creates a new, empty database file; an existing file is an error, as with Jet.</summary>
        Public Function Create(ByVal ConnectString As String) As Object
            Dim strFile As String = OleDb.OleDbConnection.DataSourcePath(ConnectString)
            If File.Exists(strFile) Then Throw New IOException("Database already exists: " & strFile)
            ' A file of length 0 is an empty SQLite database.
            File.Create(strFile).Close()
            m_objActiveConnection = ConnectString
            Return m_objActiveConnection
        End Function

        ''' <summary>An open ADODB.Connection, or a connection string.</summary>
        Public Property ActiveConnection As Object
            Get
                Return m_objActiveConnection
            End Get
            Set(ByVal value As Object)
                m_objActiveConnection = value
            End Set
        End Property

        Public ReadOnly Property Tables As Tables
            Get
                Return New Tables(Me)
            End Get
        End Property

        Friend Function OpenConnection() As OleDb.OleDbConnection
            If TypeOf m_objActiveConnection Is ADODB.Connection Then Return DirectCast(m_objActiveConnection, ADODB.Connection).OleDbConnection
            If TypeOf m_objActiveConnection Is String Then
                Dim objConnection As New ADODB.Connection
                objConnection.Open(DirectCast(m_objActiveConnection, String))
                m_objActiveConnection = objConnection
                Return objConnection.OleDbConnection
            End If
            Throw New InvalidOperationException("The catalog has no active connection.")
        End Function

        Friend Sub Execute(ByVal strSql As String)
            Using cmd As New OleDb.OleDbCommand(strSql, OpenConnection())
                cmd.ExecuteNonQuery()
            End Using
        End Sub

        Friend Function Query(ByVal strSql As String) As DataTable
            Dim dt As New DataTable
            Using cmd As New OleDb.OleDbCommand(strSql, OpenConnection())
                Using rd As IDataReader = cmd.ExecuteReader()
                    dt.Load(rd)
                End Using
            End Using
            Return dt
        End Function

    End Class

    Public Class CatalogClass
        Inherits Catalog
    End Class

    Public Class Tables
        Implements IEnumerable

        Private m_objCatalog As Catalog
        Private m_lstTables As List(Of Table)

        Friend Sub New(ByVal objCatalog As Catalog)
            m_objCatalog = objCatalog
        End Sub

        ''' <summary>The tables and views of the file, read when first asked for.</summary>
        Private ReadOnly Property List As List(Of Table)
            Get
                If m_lstTables Is Nothing Then
                    m_lstTables = New List(Of Table)
                    For Each row As DataRow In m_objCatalog.Query("SELECT name FROM sqlite_master WHERE type IN ('table','view') AND name NOT LIKE 'sqlite\_%' ESCAPE '\' ORDER BY name").Rows
                        m_lstTables.Add(New Table(CStr(row(0)), m_objCatalog))
                    Next
                End If
                Return m_lstTables
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Table
            Get
                If TypeOf Index Is String Then Return List.Find(Function(t) String.Equals(t.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Return List(CInt(Index))
            End Get
        End Property

        ''' <summary>Creates the table in the file from its columns and keys.</summary>
        Public Sub Append(ByVal Item As Object)
            Dim objTable As Table = DirectCast(Item, Table)
            m_objCatalog.Execute(objTable.CreateSql())
            objTable.Attach(m_objCatalog)
            m_lstTables = Nothing
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function

    End Class

End Namespace
