' Stand-in for the Jet OLE DB provider (System.Data.OleDb.OleDbDataAdapter) over SQLite:
' the framework's DbDataAdapter fills tables from the stand-in OleDbCommand's reader.
Namespace OleDb

    Public Class OleDbDataAdapter
        Inherits DbDataAdapter

        Public Shadows Property SelectCommand As OleDbCommand
            Get
                Return DirectCast(MyBase.SelectCommand, OleDbCommand)
            End Get
            Set(ByVal value As OleDbCommand)
                MyBase.SelectCommand = value
            End Set
        End Property

    End Class

End Namespace
