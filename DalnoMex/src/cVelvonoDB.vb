#Region "Imports"

Imports OleDb
Imports System.Windows.Forms
Imports System.IO
Imports ADOX
Imports System.Runtime.InteropServices

#End Region

Public Class cVelvonoDB

#Region "Variables and assets"
    ''' <summary>
    ''' Shared by all text-based operations. Its ConnectionString is assigned in OpenConnection, so
    ''' methods that call Open on it directly (the Object insert overload, UpdateDB,
    ''' CreateExcelTable) depend on a connection string having been set earlier, by OpenConnection
    ''' or through the DBConnection property.
    ''' </summary>
    Private m_objOLEDbConnection As OleDbConnection = New OleDbConnection
    ''' <summary>
    ''' One command object for the whole instance: each method replaces its CommandText and
    ''' Connection before executing, so two calls running at the same time would overwrite each
    ''' other's statement.
    ''' </summary>
    Private dbCmd As OleDbCommand = New OleDbCommand
    ''' <summary>
    ''' Folder and file name are always joined as path &amp; "\" &amp; file name when a connection
    ''' string is built and in DBExists, so the folder should not end with a backslash.
    ''' </summary>
    Private m_strDBPath As String
    Private m_strDBFileName As String
    Private dbInitialDest As String
    ''' <summary>
    ''' Reused by Read and ReadTable with dbCmd as its SelectCommand; Fill opens a closed connection
    ''' itself and closes it again afterwards, so those reads only need a connection string, not an
    ''' open connection.
    ''' </summary>
    Private dbReader As OleDbDataAdapter = New OleDbDataAdapter
    ''' <summary>
    ''' Filled by Read(String) and appended to by UpdateInnerDataTable after each single-row insert;
    ''' Protected so derived classes can reach it, and exposed through the DataTable property.
    ''' </summary>
    Protected m_objDTTable As DataTable = New DataTable
    ''' <summary>
    ''' Records whether the current method opened the shared connection itself, so that it closes
    ''' only a connection it opened and leaves a caller-opened one alone; it is an instance field,
    ''' not a local, and FindTable, the Object insert overload, UpdateDB and CreateExcelTable all
    ''' write it.
    ''' </summary>
    Private m_boolCloseDBFlag As Boolean = False
#End Region


    ''' <summary>
    ''' Only stores the location; no file is touched and no connection is opened until a later call.
    ''' </summary>
    Sub New(ByVal DBPath As String, ByVal DBFileName As String)
        Try
            Me.m_strDBPath = DBPath
            Me.m_strDBFileName = DBFileName
        Catch ex As Exception
            Throw
        End Try
    End Sub

#Region "Create schema code"

#Region "Create DB"

    ''' <summary>
    ''' ADOX Catalog.Create writes a new Jet 4.0 format file (Engine Type=5) at the stored folder
    ''' and name. Errors are logged and not rethrown, so a caller cannot tell from this call whether
    ''' the file was made.
    ''' </summary>
    Public Sub CreateDBFile()
        Try
            'Create a catalog object
            Dim m_ADOXCatalog As Catalog = New Catalog
            'Create the mdb file. If the file already exists it will be overwritten
            m_ADOXCatalog.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & m_strDBPath & "\" & m_strDBFileName & ";Jet OLEDB:Engine Type=5")
            'Free the memory consumed by the ADOX object
            m_ADOXCatalog = Nothing
        Catch ex As Exception
            Utilities.WriteErrorToFile("cVelvonoDB", "CreateDBFile", 0, 0, ex.ToString, 0, False, "")
        End Try
    End Sub

#End Region


#Region "Create Tables"

    ''' <summary>
    ''' Builds a table through ADOX on a separate ADODB connection, leaving the shared OleDb
    ''' connection unused. Column types follow the names: a name containing "index" in any case, or
    ''' equal to "growthday", becomes an integer defaulting to 0; any other name becomes text
    ''' defaulting to "", as long text when the matching TableColumnsType entry is "Memo". For
    ''' example names {"Name","RowIndex","Notes"} with types {"Text","Text","Memo"} give a text
    ''' Name, an integer RowIndex and a long-text Notes. TableColumnsType is read by the same index,
    ''' so when given it needs at least as many entries as TableColumnsNames.
    ''' </summary>
    Public Overridable Sub CreateTable(ByVal TableName As String,
                                       ByVal TableColumnsNames As List(Of String),
                                       Optional ByVal TableColumnsType As List(Of String) = Nothing,
                                       Optional ByVal WithAutoNumberKeyColumn As Boolean = False)


        ' FindTable opens and closes the shared connection itself if it was closed, so an existing
        ' table makes this a no-op, with no error and no change to its columns.
        If FindTable(TableName) Then Exit Sub


        Dim adoxCatalog As ADOX.Catalog
        Dim dbCommand As OleDb.OleDbCommand
        Dim objConnection As New ADODB.Connection
        Dim adoxColumn As ADOX.Column
        Dim adoxTable As ADOX.Table
        Dim success As Boolean = True
        Dim m_strConnection As String

        dbCommand = New OleDb.OleDbCommand
        adoxCatalog = New ADOX.Catalog
        adoxTable = New ADOX.Table
        adoxColumn = New ADOX.Column


        m_strConnection = "Provider=Microsoft.Jet.OLEDB.4.0;" _
                   & "Data Source=" & m_strDBPath & "\" & m_strDBFileName

        Try

            ' This ADODB connection is independent of m_objOLEDbConnection, so the shared
            ' connection's state does not matter here.
            objConnection.Open(m_strConnection)
            adoxCatalog.ActiveConnection = objConnection

            adoxTable.Name = TableName

            'Add an auto-number key column to the table 
            If WithAutoNumberKeyColumn Then
                Dim adoxKey As ADOX.Key
                adoxColumn = New ADOX.Column
                adoxColumn.Name = "PrimaryKey"
                ' ParentCatalog is assigned before the provider-specific properties
                ' (AutoIncrement, Nullable, Jet OLEDB:...) are touched, because ADOX exposes those
                ' properties only once the column knows its catalog.
                adoxColumn.ParentCatalog = adoxCatalog
                adoxColumn.Properties("AutoIncrement").Value = True
                adoxColumn.Type = ADOX.DataTypeEnum.adInteger
                'Here we ask for 202 which means a string and it won't accept a zero length string for the column name.
                adoxTable.Columns.Append(adoxColumn, 202, 0)

                'Create a primary key for the auto numbered column
                adoxKey = New ADOX.Key
                adoxKey.Type = ADOX.KeyTypeEnum.adKeyPrimary
                adoxKey.Name = "PrimaryKey"
                ' The key refers to the column by name, so this string has to stay the same as the
                ' column name set above; a user column also named "PrimaryKey" would clash with
                ' it.
                adoxKey.Columns.Append("PrimaryKey", 202, 0)
                adoxTable.Keys.Append(adoxKey, ADOX.KeyTypeEnum.adKeyPrimary)
                adoxKey = Nothing
            End If

            For iIndex As Integer = 0 To TableColumnsNames.Count - 1
                adoxColumn = New ADOX.Column
                ' Dots are removed from the stored name ("A.B" becomes "AB"), but the type test
                ' below still reads the original name.
                adoxColumn.Name = TableColumnsNames(iIndex).Replace(".", "")
                adoxColumn.ParentCatalog = adoxCatalog
                adoxColumn.Properties("Nullable").Value = True
                adoxColumn.Properties("Jet OLEDB:Allow Zero Length").Value = True
                adoxColumn.Properties("Jet OLEDB:Compressed UNICODE Strings").Value = False
                ' Or evaluates both sides; the test is a lower-case substring match, so "RowIndex"
                ' and "INDEXER" both become integer columns.
                If TableColumnsNames(iIndex).ToLower.Contains("index") Or _
                   TableColumnsNames(iIndex).ToLower = "GrowthDay".ToLower Then
                    adoxColumn.Type = DataTypeEnum.adInteger
                    adoxColumn.Properties("Default").Value = 0
                Else
                    If TableColumnsType IsNot Nothing Then
                        If TableColumnsType(iIndex) <> "Memo" Then
                            adoxColumn.Type = DataTypeEnum.adVarWChar
                            adoxColumn.Properties("Default").Value = ""
                        Else
                            adoxColumn.Type = ADOX.DataTypeEnum.adLongVarWChar
                            adoxColumn.Properties("Default").Value = ""
                        End If
                    Else
                        adoxColumn.Type = DataTypeEnum.adVarWChar
                        adoxColumn.Properties("Default").Value = ""
                    End If
                End If

                'Here we ask for 202 which means a string and it won't accept a zero length string for the column name.            
                adoxTable.Columns.Append(adoxColumn, 202, 0)

            Next iIndex


            'Append the table to the catalogue
            adoxCatalog.Tables.Append(adoxTable)
            'Free the memory consumed by the ADOX objects
            adoxTable = Nothing
            adoxCatalog = Nothing
            ' Closing here on success is repeated by the Finally block, which only acts when the
            ' connection is still open, as it is after an exception.
            objConnection.Close()
        Catch ex As System.Exception
            ' Failures are logged and swallowed, so the table may be missing afterwards with no
            ' exception reaching the caller.
            Utilities.WriteErrorToFile("cVelvonoDB", "CreateTable {1}", 0, 0, ex.ToString, 0, False, "")
            success = False
        Finally
            If objConnection.State = ADODB.ObjectStateEnum.adStateOpen Then
                objConnection.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Copies a DataTable's column names and rows into a new database table. Column types from the
    ''' DataTable are not passed on (types argument is Nothing), so every column that is not an
    ''' index or GrowthDay column becomes text. If the table already exists, the method returns
    ''' before inserting anything, so no rows are appended to an existing table.
    ''' </summary>
    Public Overridable Sub CreateTable(ByVal Table As DataTable,
                                       Optional ByVal WithAutoNumberKeyColumn As Boolean = False)

        Try

            If FindTable(Table.TableName) Then Exit Sub

            Dim columnsNames As New List(Of String)

            For ColumnIndex As Integer = 0 To Table.Columns.Count - 1
                columnsNames.Add(Table.Columns(ColumnIndex).ColumnName)
            Next ColumnIndex

            ' Calls the name-list overload, which checks FindTable a second time and builds the
            ' table through ADOX.
            Me.CreateTable(Table.TableName, columnsNames, Nothing, WithAutoNumberKeyColumn)

            If Table.Rows.Count > 0 Then

                Dim values As New List(Of String)

                For RowIndex As Integer = 0 To Table.Rows.Count - 1
                    For ColumnIndex As Integer = 0 To Table.Columns.Count - 1
                        ' DBNull becomes "" and every other value goes into the list through its
                        ' string conversion, because InsertIntoDB takes string values; a table
                        ' with 2 rows and 3 columns gives 2 INSERT statements of 3 quoted values
                        ' each.
                        values.Add(IIf(IsDBNull(Table.Rows(RowIndex).Item(ColumnIndex)), "", Table.Rows(RowIndex).Item(ColumnIndex)))
                    Next ColumnIndex

                    ' The bracketed name ends with "]", so InsertIntoDB's bracketing test leaves
                    ' it unchanged rather than wrapping it twice.
                    Me.InsertIntoDB("[" & Table.TableName & "]", columnsNames, values.ToArray)
                    ' Cleared per row so each INSERT carries only that row's values, in the same
                    ' order as columnsNames.
                    values.Clear()
                Next RowIndex
            End If

        Catch ex As Exception
            Utilities.WriteErrorToFile("cVelvonoDB", "CreateTable {1}", 0, 0, ex.ToString, 0, False, "")
        End Try

    End Sub

    ''' <summary>
    ''' Builds CREATE TABLE text where every column is text(255) except the last, which is memo;
    ''' CreateTable("My Data","A","B.C") gives CREATE TABLE [My Data] ([A] text(255),[BC] memo). It
    ''' runs on the shared connection without opening it, so OpenConnection must come first; a
    ''' closed connection makes ExecuteNonQuery throw, and that error is logged here.
    ''' </summary>
    Public Overridable Sub CreateTable(ByVal table_name As String, ByVal ParamArray params() As String)
        Dim create_Str As String = "CREATE TABLE "
        'Add "[" "]" to table name in case it's a two or more words name.
        If table_name.LastIndexOf("]") <> table_name.Length - 1 And table_name.LastIndexOf("[") <> 0 Then
            table_name = "[" & table_name & "]"
        End If
        create_Str = create_Str & table_name & " ("
        Try
            For iIndex As Integer = 0 To params.Length - 1
                ' With no column names the loop adds nothing and the statement ends with empty
                ' parentheses.
                If LastItemInArray(iIndex, params.Length) Then
                    create_Str = create_Str & "[" & params(iIndex).Replace(".", "") & "]" & " memo"
                Else
                    create_Str = create_Str & "[" & params(iIndex).Replace(".", "") & "]" & " text(255),"
                End If
            Next iIndex
            create_Str = create_Str & ")"
            dbCmd.Connection = m_objOLEDbConnection
            dbCmd.CommandText = create_Str
            dbCmd.ExecuteNonQuery()
        Catch ex As Exception
            Utilities.WriteErrorToFile("cVelvonoDB", "CreateTable {3}", 0, 0, ex.ToString, 0, False, "")
        End Try

    End Sub

    ''' <summary>
    ''' Every column becomes a fixed-width char field of the given size; size 10 with "A","B" gives
    ''' ([A] char(10),[B] char(10)). Unlike the memo overload, dots in column names are kept.
    ''' </summary>
    Public Overridable Sub CreateTable(ByVal table_name As String, ByVal size_of_field_in_bytes As Integer, _
                          ByVal ParamArray params() As String)
        Dim create_Str As String = "CREATE TABLE "
        'Add "[" "]" to table name in case it's a two or more words name.
        If table_name.LastIndexOf("]") <> table_name.Length - 1 And table_name.LastIndexOf("[") <> 0 Then
            table_name = "[" & table_name & "]"
        End If
        create_Str = create_Str & table_name & " ("
        Try
            For iIndex As Integer = 0 To params.Length - 1
                If LastItemInArray(iIndex, params.Length) Then
                    create_Str = create_Str & "[" & params(iIndex) & "] char(" & size_of_field_in_bytes.ToString & ")"
                Else
                    create_Str = create_Str & "[" & params(iIndex) & "] char(" & size_of_field_in_bytes.ToString & "),"
                End If
            Next iIndex
            create_Str = create_Str & ")"
            dbCmd.Connection = m_objOLEDbConnection
            dbCmd.CommandText = create_Str
            dbCmd.ExecuteNonQuery()
        Catch ex As Exception
            Utilities.WriteErrorToFile("cVelvonoDB", "CreateTable {4}", 0, 0, ex.ToString, 0, False, "")
        End Try

    End Sub

    ''' <summary>
    ''' Every column is declared as plain text, and names are inserted without brackets or dot
    ''' removal, so each name has to be a valid bare identifier.
    ''' </summary>
    Public Overridable Sub CreateTable_OnlyNumbers(ByVal table_name As String, ByVal ParamArray params() As String)
        Dim create_Str As String = "CREATE TABLE "
        'Add "[" "]" to table name in case it's a two or more words name.
        If table_name.LastIndexOf("]") <> table_name.Length - 1 And table_name.LastIndexOf("[") <> 0 Then
            table_name = "[" & table_name & "]"
        End If
        create_Str = create_Str & table_name & " ("
        Try
            For iIndex As Integer = 0 To params.Length - 1
                If LastItemInArray(iIndex, params.Length) Then
                    create_Str = create_Str & params(iIndex) & " text"
                Else
                    create_Str = create_Str & params(iIndex) & " text,"
                End If
            Next iIndex
            create_Str = create_Str & ")"
            dbCmd.Connection = m_objOLEDbConnection
            dbCmd.CommandText = create_Str
            dbCmd.ExecuteNonQuery()
        Catch ex As Exception
            Utilities.WriteErrorToFile("cVelvonoDB", "CreateTable {5}", 0, 0, ex.ToString, 0, False, "")
        End Try


    End Sub


#End Region
#Region "Delete Tables"
    ''' <summary>
    ''' Opens the shared connection when it is closed, then closes it after a successful DROP even
    ''' if the caller had opened it, so callers that keep working must reopen. Failures such as a
    ''' missing table are logged, not thrown.
    ''' </summary>
    Public Overridable Sub DeleteTable(ByVal table_name As String)
        Try
            If m_objOLEDbConnection.State = ConnectionState.Closed Then
                Me.OpenConnection()
            End If
            'Add "[" "]" to table name in case it's a two or more words name.
            If table_name.LastIndexOf("]") <> table_name.Length - 1 And table_name.LastIndexOf("[") <> 0 Then
                table_name = "[" & table_name & "]"
            End If
            dbCmd.CommandText = "DROP TABLE " & table_name
            dbCmd.Connection = m_objOLEDbConnection
            'Execute the Drop Table Command.
            dbCmd.ExecuteNonQuery()
            If m_objOLEDbConnection.State = ConnectionState.Open Then
                m_objOLEDbConnection.Close()
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("cVelvonoDB", "DeleteTable", 0, 0, ex.ToString, 0, False, "")
        End Try
    End Sub
#End Region


#End Region

    ''' <summary>
    ''' Brackets are added only when the name has a space and no "[", which differs from the
    ''' bracketing rule in the create and insert methods. Returns a copy of the filled table, or
    ''' Nothing on any error, so GetTable passes Nothing on in both cases.
    ''' </summary>
    Private Function ReadTable(ByVal TableName As String) As DataTable
        Dim dt As New DataTable
        Try
            If TableName.Contains(" ") And TableName.Contains("[") = False Then
                TableName = "[" & TableName & "]"
            End If
            dbCmd.CommandText = "SELECT * FROM " & TableName
            dbCmd.Connection = m_objOLEDbConnection
            dbReader.SelectCommand = dbCmd
            dbReader.SelectCommand.CommandText = dbCmd.CommandText
            dbReader.Fill(dt)
            Return dt.Copy
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#Region "Find table and count tables"

    ''' <summary>
    ''' Checks existence against the provider's table schema, which includes every table type the
    ''' schema lists, not only user tables.
    ''' </summary>
    Public Overridable Function FindTable(ByVal table_name As String) As Boolean
        'Find is the received table_name as part of the DB.
        Dim tbl_names() As String
        Dim temp_tbls As DataTable
        Try
            Me.m_boolCloseDBFlag = False
            If m_objOLEDbConnection.State = ConnectionState.Closed Then
                ' OpenConnection with no argument resets the connection string to the Jet file, so
                ' a connection that was closed while pointed at another source is pointed back at
                ' this database here.
                OpenConnection()
                Me.m_boolCloseDBFlag = True
            End If
            Dim bFind As Boolean = False
            ReDim tbl_names(3)
            tbl_names(2) = table_name
            temp_tbls = m_objOLEDbConnection.GetSchema("Tables")
            ' Closes only when this call opened it; a connection the caller had open stays open.
            If Me.m_boolCloseDBFlag Then m_objOLEDbConnection.Close()


            ' Brackets are stripped before matching, so "[My Data]" is looked up as 'My Data'. A
            ' name containing a single quote makes the filter expression invalid; that error falls
            ' into the Catch and the result is False.
            If temp_tbls.Select("TABLE_NAME = '" & table_name.Replace("[", "").Replace("]", "") & "'").Length > 0 Then
                Return True
            End If

            Return False
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the schema from the shared connection without opening it, so a closed connection
    ''' throws and the method returns 0. With no Criteria, every schema row is counted; otherwise
    ''' the count covers names containing Criteria as a case-sensitive substring, so "Log" counts
    ''' "DailyLog" but not "log2".
    ''' </summary>
    Public Overridable Function TablesCount(Optional ByVal Criteria As String = "") As Integer
        'Returns the number of the Tables in the Selected DB.
        Dim table_count As Integer = 0
        Try
            Dim Tables As DataTable
            Dim bFind As Boolean = False
            Dim iIndex As Integer
            Tables = m_objOLEDbConnection.GetSchema("Tables")
            If Criteria = "" Then
                Return Tables.Rows.Count
            Else
                For iIndex = 0 To Tables.Rows.Count - 1
                    If Tables.Rows(iIndex)("TABLE_NAME").ToString.Contains(Criteria) Then
                        table_count += 1
                    End If
                Next iIndex
            End If

            Return table_count
        Catch Exc As Exception
            Return 0
        End Try
    End Function


#End Region

    ''' <summary>
    ''' Keeps only rows whose TABLE_TYPE is exactly "TABLE", so other kinds the schema reports are
    ''' left out. The connection must already be open; any error returns Nothing rather than an
    ''' empty list.
    ''' </summary>
    Public Overridable Function GetTablesNames() As List(Of String)
        'Returns the names of the Tables in the Selected DB.
        Dim table_count As Integer = 0
        Try
            Dim Tables As DataTable
            Dim bFind As Boolean = False
            Dim iIndex As Integer
            Tables = m_objOLEDbConnection.GetSchema("Tables")
            Dim TablesNames As New List(Of String)
            For iIndex = 0 To Tables.Rows.Count - 1
                If Tables.Rows(iIndex)("TABLE_NAME") <> "" And Tables.Rows(iIndex)("TABLE_TYPE") = "TABLE" Then
                    TablesNames.Add(Tables.Rows(iIndex)("TABLE_NAME"))
                End If
            Next iIndex


            Return TablesNames
        Catch Exc As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Reads the whole table only after FindTable confirms it exists; a missing table and a failed
    ''' read both return Nothing.
    ''' </summary>
    Public Function GetTable(ByVal TableName As String) As DataTable
        Try

            If Me.FindTable(TableName) Then
                Return ReadTable(TableName)
            End If

            Return Nothing
        Catch ex As Exception
            Utilities.WriteErrorToFile("cVelvonoDB", "GetTable", 0, 0, ex.ToString, 0, False, "")
            Return Nothing
        End Try

    End Function


#Region "Single functions to be used according to purpose of DB"

#Region "connection"
    ''' <summary>
    ''' Sets the connection string and opens in one step; the string can only be changed while
    ''' closed, and opening an already open connection throws, so callers check State first. Errors
    ''' are logged and rethrown, unlike most of this class.
    ''' </summary>
    Public Overridable Sub OpenConnection(Optional ByVal ConnectionString As String = "")
        '----------------------------------------------
        'opens the DB connection for reading/entering data
        '----------------------------------------------
        Try

            If ConnectionString = "" Then ConnectionString = "Provider=Microsoft.JET.OLEDB.4.0;" & _
                    "data source=" & m_strDBPath & "\" & m_strDBFileName
            m_objOLEDbConnection.ConnectionString = ConnectionString
            m_objOLEDbConnection.Open()
        Catch ex As Exception
            Utilities.WriteErrorToFile("cVelvonoDB", "OpenConnection", 0, 0, ex.ToString, 0, False, "")
            Throw
        End Try

    End Sub


    ''' <summary>
    ''' Does nothing when the connection is not open; errors are logged and rethrown.
    ''' </summary>
    Public Overridable Sub CloseConnection()
        '-----------------------------------------------
        'closes an open connection to the DB
        '------------------------------------------------

        Try
            If m_objOLEDbConnection.State = ConnectionState.Open Then
                m_objOLEDbConnection.Close()
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("cVelvonoDB", "OpenConnection {2}", 0, 0, ex.ToString, 0, False, "")
            Throw
        End Try

    End Sub

#End Region
#Region "Insert Operations"

    ''' <summary>
    ''' Inserts by position, without a column list, so the row's columns must match the table's
    ''' columns in count and order. Every value is sent as a quoted string with single quotes
    ''' doubled, so O'Brien becomes 'O''Brien'. After success the shared connection is closed
    ''' whatever its earlier state.
    ''' </summary>
    Public Overridable Sub InsertIntoDB(ByVal RowData As DataRow)

        'Add "[" "]" to table name in case it's a two or more words name.
        Dim colindex As Integer
        Dim sql_cmd As String

        If m_objOLEDbConnection.State = ConnectionState.Closed Then
            OpenConnection()
        End If

        Dim tableName As String = RowData.Table.TableName
        ' Only a name containing a space is bracketed here; a name that already has brackets and a
        ' space would be wrapped again.
        If tableName.Contains(" ") Then tableName = "[" & tableName & "]"

        sql_cmd = "INSERT INTO " & tableName & " VALUES ("
        Try
            For colindex = 0 To RowData.Table.Columns.Count - 1
                If colindex = RowData.Table.Columns.Count - 1 Then
                    sql_cmd = sql_cmd & "'" & RowData.Item(colindex).ToString.Replace("'", "''") & "'"
                Else
                    sql_cmd = sql_cmd & "'" & RowData.Item(colindex).ToString.Replace("'", "''") & "',"
                End If
            Next colindex
            sql_cmd = sql_cmd & ")"
            dbCmd.CommandText = sql_cmd
            dbCmd.Connection = m_objOLEDbConnection
            dbCmd.ExecuteNonQuery()
            m_objOLEDbConnection.Close()

            ' Runs only after the database insert succeeded, so the inner table never gains a row
            ' that was not written.
            Me.UpdateInnerDataTable(RowData)

        Catch ex As Exception
            Utilities.WriteErrorToFile("cVelvonoDB", "InsertIntoDB {1}", 0, 0, "Query String: " & sql_cmd & vbNewLine & ex.ToString, 0, False, "")
            If m_objOLEDbConnection.State = ConnectionState.Open Then
                m_objOLEDbConnection.Close()
            End If
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Like the positional insert, but with an explicit field list that leaves out
    ''' ExcludedColumnName. For columns PrimaryKey, Name, Age with "PrimaryKey" excluded, the
    ''' statement is INSERT INTO T ( [Name],[Age] ) VALUES ('x','5'). An empty ExcludedColumnName
    ''' gives no field list and a positional insert of every column.
    ''' </summary>
    Public Overridable Sub InsertIntoDB(ByVal RowData As DataRow, ByVal ExcludedColumnName As String)

        'Add "[" "]" to table name in case it's a two or more words name.
        Dim colindex As Integer

        Dim sql_cmd As String
        Dim sql_fields_cmd As String

        If m_objOLEDbConnection.State = ConnectionState.Closed Then
            OpenConnection()
        End If

        Dim tableName As String = RowData.Table.TableName

        sql_fields_cmd = ""
        sql_cmd = "INSERT INTO "

        If tableName.Contains(" ") Then tableName = "[" & tableName & "]"

        If ExcludedColumnName <> "" Then
            For colindex = 0 To RowData.ItemArray.Length - 1
                If RowData.Table.Columns(colindex).ColumnName <> ExcludedColumnName Then
                    If sql_fields_cmd <> "" Then sql_fields_cmd &= ","
                    sql_fields_cmd = sql_fields_cmd & "[" & RowData.Table.Columns(colindex).ColumnName & "]"
                End If
            Next colindex
            sql_fields_cmd = " ( " & sql_fields_cmd & " ) "
        End If

        sql_cmd &= tableName & sql_fields_cmd & " VALUES ("

        Try
            For colindex = 0 To RowData.Table.Columns.Count - 1
                If RowData.Table.Columns(colindex).ColumnName <> ExcludedColumnName Then
                    ' A comma is added unless the text still ends with the opening "(", which is
                    ' true only before the first value, because every appended value ends with a
                    ' quote.
                    If Not sql_cmd.EndsWith("(") Then sql_cmd &= ","
                    sql_cmd = sql_cmd & "'" & RowData.Item(colindex).ToString.Replace("'", "''") & "'"
                End If
            Next colindex
            sql_cmd = sql_cmd & ")"
            dbCmd.CommandText = sql_cmd
            dbCmd.Connection = m_objOLEDbConnection
            dbCmd.ExecuteNonQuery()

            m_objOLEDbConnection.Close()

            Me.UpdateInnerDataTable(RowData)

        Catch ex As Exception

            ' This overload writes its failure to the debug output rather than the error file,
            ' then closes the connection and rethrows.
            Debug.WriteLine("cVelvonoDB, InsertIntoDB 1 Query String: {0} Err:{1}", sql_cmd, ex.ToString)
            If m_objOLEDbConnection.State = ConnectionState.Open Then
                m_objOLEDbConnection.Close()
            End If

            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Values are matched to SelectedColumns by position, so params must have the same count and
    ''' order as the column list. The connection is closed after success.
    ''' </summary>
    Public Overridable Sub InsertIntoDB(ByVal table_name As String, ByVal SelectedColumns As List(Of String), ByVal ParamArray params() As String)
        Dim sql_cmd As String
        Dim ColIndex As Integer
        Dim sSelection As String
        'Add "[" "]" to table name in case it's a two or more words name.
        If table_name.LastIndexOf("]") <> table_name.Length - 1 And table_name.LastIndexOf("[") <> 0 Then
            table_name = "[" & table_name & "]"
        End If
        If m_objOLEDbConnection.State = ConnectionState.Closed Then
            OpenConnection()
        End If

        sSelection = ""

        For ColIndex = 0 To SelectedColumns.Count - 1
            If sSelection <> "" Then sSelection &= ","
            sSelection = sSelection & "[" & SelectedColumns.Item(ColIndex) & "]"
        Next ColIndex
        sql_cmd = "INSERT INTO " & table_name & "(" & sSelection & ") VALUES ("
        Try
            For iIndex As Integer = 0 To params.Length - 1
                If LastItemInArray(iIndex, params.Length) Then
                    sql_cmd = sql_cmd & "'" & params(iIndex).Replace("'", "''") & "'"
                Else
                    sql_cmd = sql_cmd & "'" & params(iIndex).Replace("'", "''") & "',"
                End If
            Next iIndex
            sql_cmd = sql_cmd & ")"
            dbCmd.CommandText = sql_cmd
            dbCmd.Connection = m_objOLEDbConnection
            dbCmd.ExecuteNonQuery()
            m_objOLEDbConnection.Close()
        Catch ex As Exception

            Debug.WriteLine("cVelvonoDB, InsertIntoDB {2} Query String: {0} Err:{1}", sql_cmd, ex.ToString)
            If m_objOLEDbConnection.State = ConnectionState.Open Then
                m_objOLEDbConnection.Close()
            End If

            Throw

        End Try
    End Sub

    ''' <summary>
    ''' Positional insert of string values; the VB Replace doubles single quotes the same way
    ''' String.Replace does in the other overloads.
    ''' </summary>
    Public Overridable Sub InsertIntoDB(ByVal table_name As String, ByVal ParamArray params() As String)
        'Add "[" "]" to table name in case it's a two or more words name.
        If table_name.LastIndexOf("]") <> table_name.Length - 1 And table_name.LastIndexOf("[") <> 0 Then
            table_name = "[" & table_name & "]"
        End If

        If m_objOLEDbConnection.State = ConnectionState.Closed Then
            OpenConnection()
        End If

        Dim sql_cmd As String
        sql_cmd = "INSERT INTO " & table_name & " VALUES ("
        Try
            For iIndex As Integer = 0 To params.Length - 1
                If LastItemInArray(iIndex, params.Length) Then
                    sql_cmd = sql_cmd & "'" & Replace(params(iIndex), "'", "''") & "'"
                Else
                    sql_cmd = sql_cmd & "'" & Replace(params(iIndex), "'", "''") & "',"
                End If
            Next iIndex
            sql_cmd = sql_cmd & ")"
            dbCmd.CommandText = sql_cmd
            dbCmd.Connection = m_objOLEDbConnection
            dbCmd.ExecuteNonQuery()
            m_objOLEDbConnection.Close()
        Catch ex As Exception
            Utilities.WriteErrorToFile("cVelvonoDB", "InsertIntoDB {2}", 0, 0, "Query String: " & sql_cmd & vbNewLine & ex.ToString, 0, False, "")
            If m_objOLEDbConnection.State = ConnectionState.Open Then
                m_objOLEDbConnection.Close()
            End If
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Opens the shared connection directly rather than through OpenConnection, so a connection
    ''' string must already be set. Each value is turned into text with ToString, so a Nothing
    ''' element throws; that exception is logged and rethrown.
    ''' </summary>
    Public Overridable Sub InsertIntoDB(ByVal table_name As String, ByVal ParamArray params() As Object)
        'Add "[" "]" to table name in case it's a two or more words name.
        If table_name.LastIndexOf("]") <> table_name.Length - 1 And table_name.LastIndexOf("[") <> 0 Then
            table_name = "[" & table_name & "]"
        End If
        Dim sql_cmd As String
        sql_cmd = "INSERT INTO " & table_name & " VALUES ("
        m_boolCloseDBFlag = False
        If m_objOLEDbConnection.State = ConnectionState.Closed Then
            m_objOLEDbConnection.Open()
            m_boolCloseDBFlag = True
        End If
        Try
            For iIndex As Integer = 0 To params.Length - 1
                If LastItemInArray(iIndex, params.Length) Then
                    sql_cmd = sql_cmd & "'" & params(iIndex).ToString.Replace("'", "''") & "'"
                Else
                    sql_cmd = sql_cmd & "'" & params(iIndex).ToString.Replace("'", "''") & "',"
                End If
            Next iIndex
            sql_cmd = sql_cmd & ")"
            dbCmd.CommandText = sql_cmd
            dbCmd.Connection = m_objOLEDbConnection
            dbCmd.ExecuteNonQuery()
            If m_boolCloseDBFlag Then m_objOLEDbConnection.Close()
        Catch ex As Exception
            Utilities.WriteErrorToFile("cVelvonoDB", "InsertIntoDB {3}", 0, 0, "Query String: " & sql_cmd & vbNewLine & ex.ToString, 0, False, "")
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Uses positional "?" placeholders, which OleDb binds in the order parameters are added, so
    ''' each row's ItemArray order must match the table's column order. The connection is not opened
    ''' here. Rows run one at a time outside any transaction, so a failure leaves the earlier rows
    ''' inserted.
    ''' </summary>
    Public Overridable Sub InsertIntoDB(ByVal table_name As String, ByVal params() As DataRow)
        'Add "[" "]" to table name in case it's a two or more words name.
        If table_name.LastIndexOf("]") <> table_name.Length - 1 And table_name.LastIndexOf("[") <> 0 Then
            table_name = "[" & table_name & "]"
        End If
        Dim sql_cmd As String = ""
        Try
            ' Each row is inserted as its own record, its field values passed as parameters.
            For iIndex As Integer = 0 To params.Length - 1
                ' sql_cmd keeps the statement for the current row so the log entry shows the one
                ' that failed.
                sql_cmd = "INSERT INTO " & table_name & " VALUES (" & String.Join(",", Enumerable.Repeat("?", params(iIndex).ItemArray.Length)) & ")"
                Using objRowCmd As New OleDbCommand(sql_cmd, m_objOLEDbConnection)
                    For Each objValue As Object In params(iIndex).ItemArray
                        Dim objParameter = objRowCmd.CreateParameter()
                        objParameter.Value = objValue
                        objRowCmd.Parameters.Add(objParameter)
                    Next
                    objRowCmd.ExecuteNonQuery()
                End Using
            Next iIndex
        Catch ex As Exception
            Utilities.WriteErrorToFile("cVelvonoDB", "InsertIntoDB {4}", 0, 0, "Query String: " & sql_cmd & vbNewLine & ex.ToString, 0, False, "")
            Throw
        End Try
    End Sub
#End Region
#Region "Delete Operations"
    ''' <summary>
    ''' Runs the given text unchanged on the shared connection without opening it, so the caller
    ''' opens first; exceptions pass straight through.
    ''' </summary>
    Public Overridable Sub DeleteFromDB(ByVal delete_string As String)
        Try
            dbCmd.CommandText = delete_string
            dbCmd.Connection = m_objOLEDbConnection
            dbCmd.ExecuteNonQuery()
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region
#Region "Update Operations"

    ''' <summary>
    ''' Opens the connection only if closed and closes it only if this call opened it. On failure,
    ''' though, an open connection is closed even when the caller had opened it, and the exception
    ''' is rethrown.
    ''' </summary>
    Public Overridable Sub UpdateDB(ByVal update_string As String)
        Try
            'open db connection for action
            m_boolCloseDBFlag = False
            If m_objOLEDbConnection.State = ConnectionState.Closed Then
                m_objOLEDbConnection.Open()
                m_boolCloseDBFlag = True
            End If
            dbCmd.CommandText = update_string
            dbCmd.Connection = m_objOLEDbConnection
            dbCmd.ExecuteNonQuery()
            'close db connection if opened
            If m_boolCloseDBFlag Then m_objOLEDbConnection.Close()
        Catch ex As Exception
            If m_objOLEDbConnection.State = ConnectionState.Open Then
                m_objOLEDbConnection.Close()
            End If
            Throw
        End Try
    End Sub

#End Region

#Region "Read table data"

    ''' <summary>
    ''' Clear removes the rows but keeps the columns, so after any read the inner table has columns,
    ''' which is the condition UpdateInnerDataTable checks before copying inserted rows. Fill opens
    ''' and closes a closed connection itself.
    ''' </summary>
    Public Overridable Sub Read(ByVal select_string As String)
        '-----------------------------------------------
        'performs a data select based on provided select query
        '-----------------------------------------------

        Try
            m_objDTTable.Clear()
            dbCmd.CommandText = select_string
            dbCmd.Connection = m_objOLEDbConnection
            dbReader.SelectCommand = dbCmd
            dbReader.SelectCommand.CommandText = select_string
            dbReader.Fill(m_objDTTable)
        Catch ex As Exception
            Utilities.WriteErrorToFile("cVelvonoDB", "DeleteTable", 0, 0, ex.ToString, 0, False, "")
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' A Nothing table is replaced with a new one and earlier rows are cleared before filling. On
    ''' failure ret_data is set to Nothing and the error is logged without rethrowing, so callers
    ''' must test the result for Nothing.
    ''' </summary>
    Public Overridable Sub Read(ByVal select_string As String, ByRef ret_data As DataTable)
        '-----------------------------------------------
        'performs a data select based on provided select query and returns the data selected
        '-----------------------------------------------
        Try
            If ret_data Is Nothing Then ret_data = New DataTable
            ret_data.Clear()
            dbCmd.CommandText = select_string
            dbCmd.Connection = m_objOLEDbConnection
            dbReader.SelectCommand = dbCmd
            dbReader.SelectCommand.CommandText = select_string
            dbReader.Fill(ret_data)
        Catch ex As Exception
            ret_data = Nothing
            Utilities.WriteErrorToFile("cVelvonoDatabase", "Read", 0, 0, ex.ToString, 0, False, "")
        End Try

    End Sub

#End Region

#End Region


#Region "Excel"

    ''' <summary>
    ''' Runs a caller-built statement on the shared connection, opening it directly when closed and
    ''' then closing it when the flag is set; errors are logged with the statement text and
    ''' rethrown.
    ''' </summary>
    Public Sub CreateExcelTable(ByVal CreateCmd As String)

        If m_objOLEDbConnection.State = ConnectionState.Closed Then
            m_objOLEDbConnection.Open()
            Me.m_boolCloseDBFlag = True
        End If

        Try

            dbCmd.CommandText = CreateCmd
            dbCmd.Connection = m_objOLEDbConnection
            dbCmd.ExecuteNonQuery()
            If Me.m_boolCloseDBFlag Then m_objOLEDbConnection.Close()
        Catch ex As Exception

            Utilities.WriteErrorToFile("cVelvonoDB", "InsertIntoDB {3}", 0, 0, "Query String: " & CreateCmd & vbNewLine & ex.ToString, 0, False, "")
            Throw
        End Try


    End Sub


    ''' <summary>
    ''' Under the Jet provider, worksheet names carry a trailing "$" and are quoted when they
    ''' contain spaces. Each such name has "$", single quotes and underscores removed, so "'My
    ''' Sheet$'" becomes "My Sheet" and "Q1_Data$" becomes "Q1Data". The connection must already be
    ''' open.
    ''' </summary>
    Public Function GetExcelTablesNames() As List(Of String)
        Try
            Dim Tables As DataTable = m_objOLEDbConnection.GetSchema("Tables")
            Dim TablesNames As New List(Of String)
            For iIndex = 0 To Tables.Rows.Count - 1
                If Tables.Rows(iIndex)("TABLE_NAME").ToString.Contains("$") Then
                    TablesNames.Add(Tables.Rows(iIndex)("TABLE_NAME").ToString.Replace("$", "").Replace("'", "").Replace("_", ""))
                End If
            Next iIndex

            Return TablesNames

        Catch ex As Exception
            Utilities.WriteErrorToFile("cVelvonoDB", "GetExcelTablesNames", 0, 0, ex.ToString, 0, False, "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads every schema entry whose name has no "$" into one DataSet, renaming each table by
    ''' turning underscores into spaces and trimming. If GetTable returns Nothing for an entry,
    ''' assigning its name throws and the whole method returns Nothing.
    ''' </summary>
    Public Function GetExcelTables() As DataSet

        Try

            Dim tmpTable As DataTable
            Dim Tables As DataTable = m_objOLEDbConnection.GetSchema("Tables")
            Dim NewDS As New DataSet


            Dim TablesNames As New List(Of String)
            For iIndex = 0 To Tables.Rows.Count - 1

                If Tables.Rows(iIndex)("TABLE_NAME").ToString.Contains("$") = False Then
                    tmpTable = GetTable(Tables.Rows(iIndex)("TABLE_NAME"))
                    tmpTable.TableName = Trim(Tables.Rows(iIndex)("TABLE_NAME").ToString.Replace("_", " "))
                    NewDS.Tables.Add(tmpTable.Copy)
                End If

            Next iIndex

            Return NewDS

        Catch ex As Exception

            Utilities.WriteErrorToFile("cVelvonoDB", "GetExcelTablesNames", 0, 0, ex.ToString, 0, False, "")
            Return Nothing
        End Try
    End Function


#End Region


    'this function is in charge of updating the inner DataTable with the data received
    Private Sub UpdateInnerDataTable(ByVal NewRow As DataRow)

        If m_objDTTable.Columns.Count = 0 Then Exit Sub 'then no data was read to the innter DataTable and therefor we won't add data into it.
        Dim currenroworiginal As DataRow
        ' Values are copied by position for as many columns as the inner table has, so the
        ' inserted row needs at least that many columns in the same order.
        currenroworiginal = m_objDTTable.NewRow
        For i As Integer = 0 To m_objDTTable.Columns.Count - 1
            currenroworiginal.Item(i) = NewRow.Item(i)
        Next i
        m_objDTTable.Rows.Add(currenroworiginal)

    End Sub

    ''' <summary>
    ''' True only for the final index: with 3 items, index 2 returns True and gets no trailing
    ''' comma.
    ''' </summary>
    Private Function LastItemInArray(ByVal ItemIndex As Integer, ByVal ArraySize As Integer) As Boolean
        If ItemIndex = ArraySize - 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Read each time a connection string is built, so a change affects later opens and table
    ''' creation but not a connection that is already open.
    ''' </summary>
    Public Property Path() As String
        Get
            Return Me.m_strDBPath
        End Get
        Set(ByVal Value As String)
            Me.m_strDBPath = Value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return Me.m_strDBFileName
        End Get
        Set(ByVal Value As String)
            Me.m_strDBFileName = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the shared connection object itself, so opening, closing or re-pointing it here
    ''' changes the state that every method in this class relies on.
    ''' </summary>
    Public ReadOnly Property DBConnection() As OleDbConnection
        Get
            Return Me.m_objOLEDbConnection
        End Get
    End Property

    ''' <summary>
    ''' Uses the folder passed in, not the stored Path, joined with the stored file name.
    ''' </summary>
    Public ReadOnly Property DBExists(ByVal db_path) As Boolean
        Get
            If File.Exists(db_path + "\" + Me.m_strDBFileName) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property


    ''' <summary>
    ''' Replacing this table changes what Read(String) fills and where UpdateInnerDataTable appends
    ''' inserted rows.
    ''' </summary>
    Public Property DataTable() As DataTable
        Get
            Return Me.m_objDTTable
        End Get
        Set(ByVal Value As DataTable)
            Me.m_objDTTable = Value
        End Set
    End Property

End Class
