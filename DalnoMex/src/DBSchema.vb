Partial Public Class Utilities

    ''' <summary>
    ''' Creates each program database that the DB folder lacks (FarmList.mdb, names.mdb, Tables.mdb)
    ''' from its schema, DB\&lt;name&gt;.sql beside the program: one Jet SQL statement per ";".
    ''' </summary>
    Public Shared Sub CreateMissingDatabases(ByVal db_folder As String)
        Dim schema_folder As String = System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DB")
        If Not System.IO.Directory.Exists(schema_folder) Then Exit Sub
        System.IO.Directory.CreateDirectory(db_folder)
        For Each schema_file As String In System.IO.Directory.GetFiles(schema_folder, "*.sql")
            Dim db_file As String = db_folder & System.IO.Path.GetFileNameWithoutExtension(schema_file) & ".mdb"
            If Not System.IO.File.Exists(db_file) Then
                CreateMDBFile(db_file)
                For Each statement As String In System.IO.File.ReadAllText(schema_file).Split(";"c)
                    If statement.Trim <> "" Then Command_on_database(statement.Trim, db_file)
                Next
            End If
        Next
        ' The data files that ship ready (the device groups template of DevicesGroupsManager) are copied as they are.
        For Each data_file As String In System.IO.Directory.GetFiles(schema_folder, "*.db")
            Dim db_file As String = db_folder & System.IO.Path.GetFileName(data_file)
            If Not System.IO.File.Exists(db_file) Then System.IO.File.Copy(data_file, db_file)
        Next
    End Sub

End Class
