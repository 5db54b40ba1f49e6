' Stand-in for the ADOX COM library (Table, Column, Key and their collections) over the Jet
' OLE DB stand-in (SQLite): a table appended to a catalog is created with CREATE TABLE, a
' column appended to a table of the file with ALTER TABLE.
Imports System.Globalization

Namespace ADOX

    Public Class Table

        Private m_objCatalog As Catalog
        Private m_objColumns As Columns
        Private m_objKeys As New Keys

        Public Property Name As String = ""

        Public Sub New()
            m_objColumns = New Columns(Me)
        End Sub

        Friend Sub New(ByVal strName As String, ByVal objCatalog As Catalog)
            Me.New()
            Name = strName
            m_objCatalog = objCatalog
        End Sub

        Friend ReadOnly Property Catalog As Catalog
            Get
                Return m_objCatalog
            End Get
        End Property

        Friend Sub Attach(ByVal objCatalog As Catalog)
            m_objCatalog = objCatalog
        End Sub

        Public ReadOnly Property Columns As Columns
            Get
                Return m_objColumns
            End Get
        End Property

        Public ReadOnly Property Keys As Keys
            Get
                Return m_objKeys
            End Get
        End Property

        Friend Function CreateSql() As String
            Dim lstParts As New List(Of String)
            Dim lstKey As New List(Of String)
            For Each objKey As Key In m_objKeys
                ' Keys of any other type are skipped here, whereas ADOX also creates unique and
                ' foreign keys when a table is appended.
                If objKey.Type = KeyTypeEnum.adKeyPrimary Then lstKey.AddRange(objKey.Columns.Names)
            Next
            For Each objColumn As Column In m_objColumns
                ' An AutoIncrement column is the table's rowid key, which already is its primary key.
                If objColumn.AutoIncrement Then lstKey.Remove(objColumn.Name)
                lstParts.Add(objColumn.DefinitionSql())
            Next
            If lstKey.Count > 0 Then lstParts.Add("PRIMARY KEY ([" & String.Join("],[", lstKey) & "])")
            Return "CREATE TABLE [" & Name & "] (" & String.Join(", ", lstParts) & ")"
        End Function

    End Class

    Public Class Column

        Private m_objProperties As New Properties

        Public Property Name As String = ""
        Public Property Type As DataTypeEnum = DataTypeEnum.adVarWChar
        Public Property DefinedSize As Integer
        Public Property ParentCatalog As Catalog

        ''' <summary>Provider properties by name: Autoincrement, Nullable, Default, Jet OLEDB:...</summary>
        Public ReadOnly Property Properties As Properties
            Get
                Return m_objProperties
            End Get
        End Property

        Friend ReadOnly Property AutoIncrement As Boolean
            Get
                Return m_objProperties.Has("Autoincrement") AndAlso CBool(m_objProperties("Autoincrement").Value)
            End Get
        End Property

        ''' <summary>The SQLite column definition; the type names keep Jet's kinds apart for reading back.</summary>
        Friend Function DefinitionSql() As String
            If AutoIncrement Then Return "[" & Name & "] COUNTER"
            Dim strSql As String = "[" & Name & "] " & SqlType(Type, DefinedSize)
            If m_objProperties.Has("Nullable") AndAlso Not CBool(m_objProperties("Nullable").Value) Then strSql &= " NOT NULL"
            If m_objProperties.Has("Default") Then strSql &= " DEFAULT " & DefaultSql(m_objProperties("Default").Value)
            Return strSql
        End Function

        Private Function DefaultSql(ByVal objValue As Object) As String
            If objValue Is Nothing OrElse IsDBNull(objValue) Then Return "NULL"
            If TypeOf objValue Is Boolean Then Return If(CBool(objValue), "1", "0")
            If Type = DataTypeEnum.adDate Then
                Dim dt As DateTime
                If DateTime.TryParse(CStr(objValue), CultureInfo.InvariantCulture, DateTimeStyles.None, dt) Then objValue = dt.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            ElseIf TypeOf objValue IsNot String Then
                Return Convert.ToString(objValue, CultureInfo.InvariantCulture)
            End If
            Return "'" & CStr(objValue).Replace("'", "''") & "'"
        End Function

        Friend Shared Function SqlType(ByVal eType As DataTypeEnum, ByVal iSize As Integer) As String
            Select Case eType
                Case DataTypeEnum.adInteger : Return "INT"
                Case DataTypeEnum.adBoolean : Return "BIT"
                Case DataTypeEnum.adDate : Return "DATETIME"
                Case DataTypeEnum.adLongVarWChar : Return "LONGTEXT"
                Case Else : Return "VARCHAR(" & If(iSize > 0, iSize, 255) & ")"
            End Select
        End Function

        Friend Shared Function TypeOfSql(ByVal strType As String) As DataTypeEnum
            strType = strType.ToUpperInvariant()
            If strType.Contains("LONGTEXT") OrElse strType.Contains("MEMO") Then Return DataTypeEnum.adLongVarWChar
            If strType.Contains("CHAR") OrElse strType.Contains("TEXT") Then Return DataTypeEnum.adVarWChar
            If strType.Contains("INT") OrElse strType.Contains("COUNTER") Then Return DataTypeEnum.adInteger
            If strType.Contains("BIT") OrElse strType.Contains("BOOL") OrElse strType.Contains("YESNO") Then Return DataTypeEnum.adBoolean
            If strType.Contains("DATE") OrElse strType.Contains("TIME") Then Return DataTypeEnum.adDate
            Return DataTypeEnum.adVarWChar
        End Function

    End Class

    Public Class Columns
        Implements IEnumerable

        Private m_objTable As Table
        Private m_lstColumns As List(Of Column)

        Friend Sub New(ByVal objTable As Table)
            m_objTable = objTable
        End Sub

        ''' <summary>A table of the file lists its columns from the file; a new table those appended.</summary>
        Private ReadOnly Property List As List(Of Column)
            Get
                If m_lstColumns Is Nothing Then
                    m_lstColumns = New List(Of Column)
                    If m_objTable IsNot Nothing AndAlso m_objTable.Catalog IsNot Nothing Then
                        For Each row As DataRow In m_objTable.Catalog.Query("PRAGMA table_info([" & m_objTable.Name & "])").Rows
                            ' Only the name and type come back from the file; DefinedSize stays 0
                            ' and Properties stays empty, while ADOX reports a column's size and
                            ' provider properties.
                            m_lstColumns.Add(New Column With {.Name = CStr(row("name")), .Type = Column.TypeOfSql(CStr(row("type"))), .ParentCatalog = m_objTable.Catalog})
                        Next
                    End If
                End If
                Return m_lstColumns
            End Get
        End Property

        Friend ReadOnly Property Names As List(Of String)
            Get
                Return List.ConvertAll(Function(c) c.Name)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As Column
            Get
                ' A name that is not there gives Nothing in this stub, unlike ADOX, which raises
                ' an item-not-found error.
                If TypeOf Index Is String Then Return List.Find(Function(c) String.Equals(c.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Return List(CInt(Index))
            End Get
        End Property

        ''' <summary>A Column, or a column name with its type and size; on a table of the file it is added there.</summary>
        Public Sub Append(ByVal Item As Object, Optional ByVal Type As DataTypeEnum = DataTypeEnum.adVarWChar, Optional ByVal DefinedSize As Integer = 0)
            Dim objColumn As Column = TryCast(Item, Column)
            If objColumn Is Nothing Then objColumn = New Column With {.Name = CStr(Item), .Type = Type, .DefinedSize = DefinedSize}
            If m_objTable IsNot Nothing AndAlso m_objTable.Catalog IsNot Nothing Then
                m_objTable.Catalog.Execute("ALTER TABLE [" & m_objTable.Name & "] ADD COLUMN " & objColumn.DefinitionSql())
            End If
            List.Add(objColumn)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.GetEnumerator()
        End Function

    End Class

    Public Class Key

        Private m_objColumns As New Columns(Nothing)

        Public Property Name As String = ""
        Public Property Type As KeyTypeEnum = KeyTypeEnum.adKeyPrimary

        Public ReadOnly Property Columns As Columns
            Get
                Return m_objColumns
            End Get
        End Property

    End Class

    Public Class Keys
        Implements IEnumerable

        Private m_lstKeys As New List(Of Key)

        ''' <summary>
        ''' ADOX's Append also takes a related table and a related column for foreign keys; this
        ''' stub has no such arguments.
        ''' </summary>
        Public Sub Append(ByVal Item As Object, Optional ByVal Type As KeyTypeEnum = KeyTypeEnum.adKeyPrimary, Optional ByVal Column As Object = Nothing)
            Dim objKey As Key = TryCast(Item, Key)
            If objKey Is Nothing Then
                objKey = New Key With {.Name = CStr(Item), .Type = Type}
                If Column IsNot Nothing Then objKey.Columns.Append(Column)
            End If
            m_lstKeys.Add(objKey)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_lstKeys.GetEnumerator()
        End Function

    End Class

    Public Class [Property]
        Public Property Value As Object
    End Class

    Public Class Properties

        Private m_dicItems As New Dictionary(Of String, [Property])(StringComparer.OrdinalIgnoreCase)

        Default Public ReadOnly Property Item(ByVal Index As String) As [Property]
            Get
                ' Any name gives a property here, made on first use even without a ParentCatalog,
                ' whereas ADOX raises an error for a name its provider does not define.
                If Not m_dicItems.ContainsKey(Index) Then m_dicItems(Index) = New [Property]
                Return m_dicItems(Index)
            End Get
        End Property

        Friend Function Has(ByVal strName As String) As Boolean
            Return m_dicItems.ContainsKey(strName)
        End Function

    End Class

End Namespace
