' Collects general helpers. It holds a logger whose entries a flag turns on, connection fields
' that stay unset here, a shutdown routine, and two structures describing column and index
' metadata.
Partial Public Class DBFunctions
    'פונקציות נרחבות לנוחות במתכנת
    Dim Log As TeldaRo.cLogger
    ''' <summary>
    ''' Defaults to False, so ShutDown writes no log entries. Set Log before turning this on.
    ''' </summary>
    Dim AddLogInfo As Boolean = False

    'להדביק למתכנת
    Dim ConnectionString As String
    Dim MDBPath As String

#Region "Shutdown"
    ''' <summary>
    ''' log user out from program
    ''' </summary>
    Private Sub ShutDown()
        If AddLogInfo = True Then
            Log.Add(1, "Begin", "Shutdown", False)
        End If
        ' Application.Exit asks the message loops to close and then returns, so the "Finished"
        ' entry below still runs.
        Application.Exit()
        If AddLogInfo = True Then
            Log.Add(1, "Finished", "Shutdown", False)
        End If
    End Sub

#End Region

#Region "ADOX"
    ''' <summary>
    ''' Holds one column's description; the numeric fields are stored as integers.
    ''' </summary>
    Structure ColumnIndex
        Dim ColName As String
        Dim XtypeID As String
        Dim Length As Integer
        Dim Position As Integer
        Dim IsNullable As Integer
        Dim NumericScale As Integer
    End Structure

    Structure IndexInfo
        Dim IndexName As String
        Dim Columns As String
        Dim PrimaryKey As String
        Dim Unique As String
    End Structure


#End Region

End Class
