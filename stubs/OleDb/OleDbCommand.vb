' Stand-in for the Jet OLE DB provider (System.Data.OleDb.OleDbCommand) over SQLite:
' the Jet SQL text is turned into SQLite's dialect (JetSql) when it runs.
Namespace OleDb

    Public Class OleDbCommand
        Inherits DbCommand

        Private m_objConnection As OleDbConnection
        Private m_objInner As New SqliteCommand
        Private m_strCommandText As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            m_strCommandText = cmdText
            m_objConnection = connection
        End Sub

        Public Overrides Property CommandText As String
            Get
                Return m_strCommandText
            End Get
            Set(ByVal value As String)
                m_strCommandText = If(value, "")
            End Set
        End Property

        Public Shadows Property Connection As OleDbConnection
            Get
                Return m_objConnection
            End Get
            Set(ByVal value As OleDbConnection)
                m_objConnection = value
            End Set
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return m_objConnection
            End Get
            Set(ByVal value As DbConnection)
                m_objConnection = DirectCast(value, OleDbConnection)
            End Set
        End Property

        ''' <summary>The SQLite command, ready to run the translated text on the open connection.</summary>
        Private Function Prepared() As SqliteCommand
            If m_objConnection Is Nothing Then Throw New InvalidOperationException("ExecuteNonQuery: Connection property has not been initialized.")
            m_objInner.Connection = m_objConnection.Sqlite
            m_objInner.CommandText = JetSql.Translate(m_strCommandText)
            Return m_objInner
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Return Prepared().ExecuteNonQuery()
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Return Prepared().ExecuteScalar()
        End Function

        Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
            Return Prepared().ExecuteReader(behavior)
        End Function

        Public Overrides Property CommandTimeout As Integer
            Get
                Return m_objInner.CommandTimeout
            End Get
            Set(ByVal value As Integer)
                m_objInner.CommandTimeout = value
            End Set
        End Property

        Public Overrides Property CommandType As CommandType
            Get
                ' CommandType is always Text here, and any value set is dropped.
                ' System.Data.OleDb's command also takes StoredProcedure and TableDirect.
                Return CommandType.Text
            End Get
            Set(ByVal value As CommandType)
            End Set
        End Property

        Public Overrides Property DesignTimeVisible As Boolean

        Public Overrides Property UpdatedRowSource As UpdateRowSource

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return m_objInner.Parameters
            End Get
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return m_objInner.Transaction
            End Get
            Set(ByVal value As DbTransaction)
                m_objInner.Transaction = DirectCast(value, SqliteTransaction)
            End Set
        End Property

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return m_objInner.CreateParameter()
        End Function

        Public Overrides Sub Cancel()
            m_objInner.Cancel()
        End Sub

        ''' <summary>
        ''' Prepare does nothing here. In System.Data.OleDb, Prepare readies the command at the data
        ''' source and throws when the connection is not set or not open.
        ''' </summary>
        Public Overrides Sub Prepare()
        End Sub

    End Class

End Namespace
