' Stand-in for the ADODB COM library (Connection) over the Jet OLE DB stand-in (SQLite).
Namespace ADODB

    Public Enum ObjectStateEnum
        adStateClosed = 0
        adStateOpen = 1
    End Enum

    Public Class Connection

        Private m_objConnection As New OleDb.OleDbConnection

        Public Property ConnectionString As String
            Get
                Return m_objConnection.ConnectionString
            End Get
            Set(ByVal value As String)
                m_objConnection.ConnectionString = value
            End Set
        End Property

        ''' <summary>Opens the database; a missing file throws, as Jet does.</summary>
        Public Sub Open(Optional ByVal ConnectionString As String = "", Optional ByVal UserID As String = "", Optional ByVal Password As String = "", Optional ByVal Options As Integer = -1)
            ' UserID, Password and Options are ignored in this stub, whereas ADO passes the user
            ' name and password to the provider when it opens.
            If ConnectionString <> "" Then m_objConnection.ConnectionString = ConnectionString
            m_objConnection.Open()
        End Sub

        Public Sub Close()
            m_objConnection.Close()
        End Sub

        Public ReadOnly Property State As Integer
            Get
                Return If(m_objConnection.State = ConnectionState.Open, ObjectStateEnum.adStateOpen, ObjectStateEnum.adStateClosed)
            End Get
        End Property

        Friend ReadOnly Property OleDbConnection As OleDb.OleDbConnection
            Get
                Return m_objConnection
            End Get
        End Property

    End Class

    Public Class ConnectionClass
        Inherits Connection
    End Class

End Namespace
