' Helpers for the Utilities class, covering Jet .mdb database access, Windows Forms window
' handling, controller-type lookups and value checks. Each database method builds a Jet OLE DB
' connection string from the given path and opens its own connection. It does one job, such as
' schema inspection through ADOX, filling a table, running a command or dropping a table, then
' closes the connection again in Finally. Failures are caught inside the method and become False,
' Nothing or a logged error through WriteErrorToFile rather than a thrown exception. The numeric
' checks convert Object inputs with CSng, so callers must pass numbers or numeric strings.
' ArraysAlike passes each value through the shared SearchedValue field before each search.
Option Explicit On

Imports System.Windows.Forms
Imports DalnoMex.modConsts
Imports CommonTypes
Partial Public Class Utilities

    ''' <summary>
    ''' Checks that each named field has the expected ADOX column type. FieldType must run parallel
    ''' to FieldName by index and be at least as long. A name with no matching column leaves Result
    ''' True, so it counts as a match. An empty FieldName array gives True. If the table is not
    ''' found, currentTable stays Nothing, the Columns access throws, and the catch returns False.
    ''' </summary>
    Public Shared Function DBFieldMatch(ByVal table_name As String, ByVal db_path As String, ByVal FieldName() As String, ByVal FieldType() As Integer) As Boolean
        Dim con As ADODB.Connection = New ADODB.ConnectionClass
        Dim cmd As New OleDb.OleDbCommand
        Dim cat As ADOX.Catalog = New ADOX.CatalogClass
        Dim Result As Boolean = True
        Try
            Dim connStr As String = ("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db_path)
            con.Open(connStr)
            cat.ActiveConnection = con
            Dim currentTable As ADOX.Table = Nothing
            ' The table is matched by exact name against every entry in the catalog, and the first
            ' match wins.
            For Each tbl As ADOX.Table In cat.Tables
                If tbl.Name = table_name Then
                    currentTable = tbl
                    Exit For
                End If
            Next
            For i As Integer = 0 To FieldName.Length - 1
                Result = True
                For k As Integer = 0 To currentTable.Columns.Count - 1
                    If currentTable.Columns.Item(k).Name = FieldName(i) Then
                        ' The ADOX column type is an enum, so it is compared as its integer value.
                        ' For example, a column typed 3 against FieldType(i) = 202 sets Result
                        ' False and ends both loops.
                        If CInt(currentTable.Columns.Item(k).Type) <> FieldType(i) Then
                            Result = False
                            Exit For
                        End If
                    End If
                Next
                If Result = False Then
                    Exit For
                End If
            Next

            currentTable = Nothing
            cat = Nothing
            con.Close()
        Catch ex As Exception
            WriteErrorToFile("Functions", "CheckField", 0, ERRORS_TYPES_TO_ERROR_TABLE.VB_Common_APPS_ERROR, "The table were:" & table_name & ControlChars.NewLine & "error: " & ex.ToString(), 0, False, "")
            Return False
        Finally
            ' Finally runs on both the success and the failure path, so the connection is closed
            ' even when the catch has already chosen the return value.
            If con.State = ADODB.ObjectStateEnum.adStateOpen Then con.Close()
        End Try
        Return Result
    End Function
    ''' <summary>
    ''' check if given column names exist in given table
    ''' </summary>
    Public Shared Function ColumnInDBTableExist(table_name As String, db_path As String, ParamArray ColumnsName() As String) As Boolean
        Dim con As ADODB.Connection = New ADODB.ConnectionClass
        Dim cmd As New OleDb.OleDbCommand
        Dim cat As ADOX.Catalog = New ADOX.CatalogClass
        Dim Result As Boolean = True
        Try
            Dim connStr As String = ("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db_path)
            con.Open(connStr)
            cat.ActiveConnection = con
            Dim currentTable As ADOX.Table = Nothing
            ' As in DBFieldMatch, a table name that is not found leaves currentTable Nothing, and
            ' the first column access sends control to the catch, which returns False.
            For Each tbl As ADOX.Table In cat.Tables
                If tbl.Name = table_name Then
                    currentTable = tbl
                    Exit For
                End If
            Next
            For i As Integer = 0 To ColumnsName.Length - 1
                ' Result restarts at False for every name, so the loop stops at the first missing
                ' column. An empty ColumnsName list gives True. Exceptions give False.
                Result = False
                For k As Integer = 0 To currentTable.Columns.Count - 1


                    If currentTable.Columns.Item(k).Name = ColumnsName(i) Then
                        Result = True
                        Exit For
                    End If
                Next
                If Result = False Then
                    Exit For
                End If
            Next


            currentTable = Nothing
            cat = Nothing
            con.Close()
        Catch ex As Exception
            WriteErrorToFile("Functions", "CheckField", 0, ERRORS_TYPES_TO_ERROR_TABLE.VB_Common_APPS_ERROR, "The table were:" & table_name & ControlChars.NewLine & "error: " & ex.ToString(), 0, False, "")
            Return False
        Finally
            If con.State = ADODB.ObjectStateEnum.adStateOpen Then con.Close()
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Function to check if the given column exist in the given datacolumncollection,
    ''' in the ComparedColumns list,the not exist column will be store as well
    ''' </summary>
    Public Shared Function ColumnInDBTableExist(ExistColumn As System.Data.DataColumnCollection, ByRef ComparedColumns As List(Of String)) As Boolean
        ' The ByRef list is both input and output. With ExistColumn {A,B} and ComparedColumns
        ' {A,C,D}, the result is False and the list becomes {C,D}. When every name exists, the
        ' list is emptied and True is returned.
        Dim result As Boolean = True
        Dim NotExistColumns As New List(Of String)
        Try
            For Each item As String In ComparedColumns
                If Not ExistColumn.Contains(item) Then
                    NotExistColumns.Add(item)
                    result = False
                End If
            Next
            ' The list is only overwritten after the whole loop finishes. An exception before this
            ' point leaves the caller's list unchanged and returns whatever result had reached.
            ComparedColumns.Clear()
            ComparedColumns.AddRange(NotExistColumns.ToArray())
            Return result
        Catch ex As Exception
            WriteErrorToFile("Functions", "ColumnInDBTableExist", 0, ERRORS_TYPES_TO_ERROR_TABLE.VB_Common_APPS_ERROR, ex.ToString, 0, False, "")
            Return result
        End Try
    End Function

    ''' <summary>
    ''' Function that get the list of the table that in Tables.mdb
    ''' </summary>
    Public Shared Function GetTablesListFromDB(ByVal db_path As String) As String()
        ' Returns the name of every catalog entry in the file at db_path. A database with zero
        ' tables gives an upper bound of -1 and so an empty array.
        Dim ADOXDataBase As ADOX.Catalog
        Dim con As ADODB.Connection = New ADODB.ConnectionClass
        Dim cmd As New OleDb.OleDbCommand
        ADOXDataBase = New ADOX.Catalog
        Try
            Dim connStr As String = ("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db_path)
            con.Open(connStr)
            ADOXDataBase.ActiveConnection = con

            ' The upper bound is Tables.Count - 1, so the array has Count slots. With 3 tables it
            ' holds 3 entries. It takes every entry ADOX lists, whatever its type.
            Dim ReturnList(ADOXDataBase.Tables.Count - 1) As String
            Dim ind As Integer = 0
            Dim Mycatalog As ADOX.Table
            For Each Mycatalog In ADOXDataBase.Tables
                ' The value of ind is handed to increase before each slot is written, and that
                ' call decides which slot each name lands in.
                ReturnList(increase(ind)) = Mycatalog.Name
            Next

            ADOXDataBase = Nothing
            con.Close()

            Return ReturnList

        Catch ex As Exception
            WriteErrorToFile("Functions", "CheckField", 0, ERRORS_TYPES_TO_ERROR_TABLE.VB_Common_APPS_ERROR, ex.ToString(), 0, False, "")
            ' On failure the caller gets a one-element array holding an empty string rather than
            ' Nothing, so code that indexes element 0 still runs.
            Dim AllTables2(0) As String
            AllTables2(0) = ""
            Return AllTables2
        Finally
            If con.State = ADODB.ObjectStateEnum.adStateOpen Then con.Close()
        End Try
    End Function

    ''' <summary>
    ''' Drops a table and can first copy it. The table name is placed inside square brackets in the
    ''' SQL text, so names with spaces work.
    ''' </summary>
    Public Shared Sub DropTable(ByVal table_name As String, ByVal db_path As String, Optional ByVal Backup_old_table As Boolean = False)
        Dim conn As New OleDb.OleDbConnection
        Dim cmd As New OleDb.OleDbCommand
        Try
            Dim connStr As String = ("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db_path)
            conn.ConnectionString = connStr
            conn.Open()

            If Backup_old_table Then
                ' SELECT INTO creates the table name with "_OLD" appended and copies all rows into
                ' it. If that table already exists this statement throws, control jumps to the
                ' catch, and the DROP is never reached.
                cmd.CommandText = "SELECT * INTO [" & table_name & "_OLD] FROM [" & table_name & "]"
                cmd.Connection = conn
                cmd.ExecuteNonQuery()
            End If

            cmd.CommandText = "DROP TABLE [" & table_name & "]"
            cmd.Connection = conn
            cmd.ExecuteNonQuery()
            conn.Close()
        Catch ex As Exception
        Finally
            If conn.State = ConnectionState.Open Then conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Runs a query into a new DataTable. On any error it returns Nothing instead of an empty
    ''' table, so callers must check for Nothing before reading rows.
    ''' </summary>
    Public Shared Function Select_from_database(ByVal Select_Query As String, ByVal full_path As String) As DataTable
        Dim ds As New DataTable
        Dim conn As New OleDb.OleDbConnection
        Try
            Dim connStr As String = ("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & full_path)
            conn.ConnectionString = connStr

            Dim da As OleDb.OleDbDataAdapter
            Dim cmd As OleDb.OleDbCommand
            da = New OleDb.OleDbDataAdapter
            cmd = New OleDb.OleDbCommand
            conn.Open()
            cmd.CommandText = Select_Query
            cmd.Connection = conn
            da.SelectCommand = cmd
            da.Fill(ds)
            conn.Close()
        Catch ex As Exception
            ' The warning dialog appears only when the failing path contains "tables.mdb",
            ' compared without regard to case. For other files the error is only written to the
            ' log.
            If full_path.ToLower.Contains("tables.mdb") Then
                MessageBox.Show("Incompatible Controller Version Database." & ControlChars.NewLine & "Please contact your local dealer.", My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            WriteErrorToFile("Functions", "Select_from_database", 0, ERRORS_TYPES_TO_ERROR_TABLE.VB_Common_APPS_ERROR, "The Query were:" & Select_Query & ControlChars.NewLine & "error: " & ex.ToString(), 0, False, "")
            Return Nothing
        Finally
            If conn.State = ConnectionState.Open Then conn.Close()
        End Try
        Return ds
    End Function

    ''' <summary>
    ''' Fills the caller's DataSet into the DataTable named table_name. On error the error is logged
    ''' and nothing is returned or thrown, so the caller has to inspect ds to learn whether rows
    ''' arrived.
    ''' </summary>
    Public Shared Sub Select_from_database(ByVal Select_Query As String, ByVal full_path As String, ByVal table_name As String, ByRef ds As DataSet)
        Dim conn As New OleDb.OleDbConnection
        Try
            Dim connStr As String = ("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & full_path)
            conn.ConnectionString = connStr

            Dim da As OleDb.OleDbDataAdapter
            Dim cmd As OleDb.OleDbCommand
            da = New OleDb.OleDbDataAdapter
            cmd = New OleDb.OleDbCommand
            conn.Open()
            cmd.CommandText = Select_Query
            cmd.Connection = conn
            da.SelectCommand = cmd
            da.Fill(ds, table_name)
            conn.Close()
        Catch ex As Exception
            WriteErrorToFile("Functions", "Select_from_database", 0, ERRORS_TYPES_TO_ERROR_TABLE.VB_Common_APPS_ERROR, "The Query were:" & Select_Query & ControlChars.NewLine & "error: " & ex.ToString(), 0, False, "")
        Finally
            If conn.State = ConnectionState.Open Then conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Runs a statement that returns no rows, such as INSERT, UPDATE or DDL. Each step is logged
    ''' before it runs, including the full connection string and query text. Failures are logged and
    ''' swallowed.
    ''' </summary>
    Public Shared Sub Command_on_database(ByVal Query As String, ByVal full_path As String)
        Dim conn As New OleDb.OleDbConnection
        Try
            Dim connStr As String = ("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & full_path)
            conn.ConnectionString = connStr

            Dim da As OleDb.OleDbDataAdapter
            Dim cmd As OleDb.OleDbCommand
            da = New OleDb.OleDbDataAdapter
            cmd = New OleDb.OleDbCommand
            WriteLoggerFile("Utilities", "Command_on_database", 0, 0, "Open the conn:" & connStr, 0, True, False, "", False, False)
            conn.Open()
            cmd.CommandText = Query
            cmd.Connection = conn
            WriteLoggerFile("Utilities", "Command_on_database", 0, 0, "Execute the Query:" & Query, 0, True, False, "", False, False)
            cmd.ExecuteNonQuery()
            WriteLoggerFile("Utilities", "Command_on_database", 0, 0, "Close the conn", 0, True, False, "", False, False)
            conn.Close()
        Catch ex As Exception
            WriteErrorToFile("Utilities", "Command_on_database", 0, ERRORS_TYPES_TO_ERROR_TABLE.VB_Common_APPS_ERROR, ex.ToString(), 0, False, "")
        Finally
            If conn.State = ConnectionState.Open Then conn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Keeps one caller-held variable per window. A live form of a different type is closed and
    ''' replaced by RequestedForm. A live form of the same type is restored and brought to the top,
    ''' RequestedForm is not shown, and the call is forced modeless. A Nothing or disposed variable
    ''' simply receives RequestedForm. Because CheckForm is ByRef, the caller's variable always ends
    ''' up pointing at the form that was shown.
    ''' </summary>
    Public Shared Sub OpenForm(ByRef CheckForm As System.Windows.Forms.Form, ByVal RequestedForm As System.Windows.Forms.Form, Optional ByVal OpenModal As Boolean = False)

        Dim result As Int32
        If ((CheckForm IsNot Nothing) AndAlso (CheckForm.IsDisposed = False)) Then
            result = 0
        Else
            result = 1
        End If
        Select Case result
            Case 0
                ' Type names are compared, not references. Two different instances of the same
                ' form class therefore count as the same window.
                If (CheckForm.GetType.Name <> RequestedForm.GetType.Name) Then
                    CheckForm.Close()
                    CheckForm = Nothing
                    CheckForm = RequestedForm
                Else
                    ' A form that is already open is never shown modally here, even when OpenModal
                    ' was True.
                    OpenModal = False
                    CheckForm.WindowState = FormWindowState.Normal
                    CheckForm.TopMost = True
                End If
            Case 1
                CheckForm = RequestedForm
        End Select


        If OpenModal Then
            CheckForm.ShowDialog()
        Else
            CheckForm.Show()
        End If

    End Sub

    ''' <summary>
    ''' Closes the form only when the variable holds a live form. The variable itself is not
    ''' cleared, and OpenForm later treats the disposed form as absent.
    ''' </summary>
    Public Shared Sub CloseForm(ByRef CheckForm As System.Windows.Forms.Form)
        Dim result As Int32
        If ((CheckForm IsNot Nothing) AndAlso (CheckForm.IsDisposed = False)) Then
            result = 0
        Else
            result = 1
        End If
        Select Case result
            Case 0
                CheckForm.Close()
            Case 1

        End Select
    End Sub

    ''' <summary>
    ''' this function remove the Cell Click which the system added to the minimun buttons in the main table.
    ''' </summary>
    Public Shared Function RemoveMainTableGridCellClickEventHandlers(ByVal eventSource As Object) As Integer
        ' Walks the type and every base type looking for a non-public field whose name contains
        ' "cellclick" in any case. That field's value is used as the key into the control's Events
        ' handler list. Every delegate found under that key is removed from CellClick, and the
        ' count is returned at the first such field. eventSource must be a DataGridView or the
        ' cast on removal throws.
        Dim count As Integer = 0
        Dim t As System.Type = eventSource.GetType()
        Do
            For Each field As System.Reflection.FieldInfo In t.GetFields(System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.Static Or System.Reflection.BindingFlags.NonPublic)
                ' Lists each field name in the debug output, which helps find the event key field
                ' when the control type changes.
                Debug.WriteLine(field.Name)
                If field.Name.ToLower.Contains("CellClick".ToLower) Then
                    Dim eh As System.ComponentModel.EventHandlerList = CType(eventSource.GetType().GetProperty("Events", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.FlattenHierarchy).GetValue(eventSource, Nothing), System.ComponentModel.EventHandlerList)
                    Dim de As System.Delegate = eh(field.GetValue(eventSource))
                    If (Not de Is Nothing) Then
                        Dim dele() As System.Delegate = de.GetInvocationList()
                        For Each d As System.Delegate In dele
                            ' The invocation list was copied into dele before this loop, so
                            ' removing handlers does not disturb the loop.
                            RemoveHandler CType(eventSource, System.Windows.Forms.DataGridView).CellClick, CType(d, System.Windows.Forms.DataGridViewCellEventHandler)
                            count += 1
                        Next
                        Return count
                    End If
                End If
            Next
            t = t.BaseType
        Loop Until t Is Nothing
        Return count
    End Function

    ''' <summary>
    ''' Membership test against the ALL_PLATINUMS collection.
    ''' </summary>
    Public Shared Function IsPLatinumFamily(TypeOfController As ControllerType) As Boolean
        If ALL_PLATINUMS.Contains(TypeOfController) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Membership test against the ALL_AC collection.
    ''' </summary>
    Public Shared Function IsACFamily(TypeOfController As ControllerType) As Boolean
        If ALL_AC.Contains(TypeOfController) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Only checks that the text contains an "@" and a "." somewhere. "a@b." passes, "ab.c" fails,
    ''' and no order or position is checked.
    ''' </summary>
    Public Shared Function ValidateEmail(ByVal email As String) As Boolean

        If (Not email.Contains("@")) Then
            Return False
        ElseIf (email.IndexOf(".") < 0) Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' this function gets controler type and returns true if its manual file exists on manuals folder and false if not.
    ''' </summary>
    Public Shared Function check_if_controller_manual_file_exist(ByVal controller As ControllerType) As Boolean
        ' The folder value is joined straight to the file name with no separator added, so
        ' ManualsFolder must already end with one.
        Dim tempFolder As String = ManualsFolder
        Select Case controller
            Case ControllerType.CUBEIII
                Return System.IO.File.Exists(tempFolder & "2.23 Manual.pdf")
            Case ControllerType.PLATINUM_BY_EGG
                Return System.IO.File.Exists(tempFolder & "2.83 Manual.pdf")

            ' Both AC groups look for the same manual file. Controller types not listed return
            ' False even if a manual exists.
            Case ControllerType.AC2000, ControllerType.ONLY_PUMPS, ControllerType.BREEDING
                Return System.IO.File.Exists(tempFolder & "AC 2000 PLUS SE Broiler .pdf")

            Case ControllerType.AC2000Plus, ControllerType.AC2000SE
                Return System.IO.File.Exists(tempFolder & "AC 2000 PLUS SE Broiler .pdf")
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Returns False when the value is DBNull or its text ends in "-", and True otherwise. Only the
    ''' last character is read, so "-12" gives True and "12-" gives False.
    ''' </summary>
    Public Shared Function CheckMinus(ByVal Value As Object) As Boolean
        Dim _Char As String
        If IsDBNull(Value) Then Return False
        _Char = Microsoft.VisualBasic.Right(CType(Value, String), 1)
        If (_Char = "-") Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Check if Value is between minVal and maxVal
    ''' </summary>
    ''' <returns>true if yes, else false</returns>
    ''' <summary>A number from 0 to 100.</summary>
    Public Shared Function CheckPercentageValue(ByVal Value As Object) As Boolean
        ' IsNumeric is tested first and AndAlso short-circuits, so "abc" returns False instead of
        ' reaching CSng and throwing. Both bounds are inclusive: 0 and 100 pass, 100.5 fails.
        Return IsNumeric(Value) AndAlso CheckMinMaxValue(Value, 0, 100)
    End Function
    ''' <summary>
    ''' Inclusive range test done in Single precision. A value that CSng cannot convert throws
    ''' InvalidCastException to the caller, because nothing here catches it.
    ''' </summary>
    Public Shared Function CheckMinMaxValue(ByVal Value As Object, ByVal minVal As Object, ByVal maxVal As Object) As Boolean
        If (CSng(Value) < CSng(minVal)) Or (CSng(Value) > CSng(maxVal)) Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Check if Value is under the Min/Max values
    ''' </summary>
    ''' <returns>BelowMinOrOverMax structure</returns>
    Public Shared Function CheckValueLimit(ByVal Value As Object, ByVal minVal As Object, ByVal maxVal As Object) As BelowMinOrOverMax
        ' Below-min is tested before over-max. If min is greater than max, a value such as 5 with
        ' min 10 and max 3 reports BelowMin.
        If (CSng(Value) < CSng(minVal)) Then Return BelowMinOrOverMax.BelowMin
        If (CSng(Value) > CSng(maxVal)) Then Return BelowMinOrOverMax.OverMax
        Return BelowMinOrOverMax.InRange
    End Function

    ''' <summary>
    ''' Check the max value between Val1 and Val2
    ''' </summary>
    Public Shared Function GetMaxValue(ByVal Val1 As Object, ByVal Val2 As Object) As Object
        ' Returns the original argument object, not its Single conversion. On a tie Val1 wins, so
        ' comparing "7" with 7.0 returns "7".
        If CSng(Val1) < CSng(Val2) Then Return Val2
        If CSng(Val1) > CSng(Val2) Then Return Val1
        Return Val1
    End Function

    Public Shared Sub ShowMinMaxMsg(ByVal str As String, ByVal minval As Object, ByVal maxval As Object)
        Dim msg As String
        ' Builds the text as "<str> <min>...<max>". For example, "Range" with 0 and 100 shows
        ' "Range 0...100".
        msg = str & " " & minval & "..." & maxval
        MessageBox.Show(msg, "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
    End Sub

    ''' <summary>
    ''' Check the File for read/write permission
    ''' </summary>
    ''' <param name="file">path and file name</param>
    ''' <returns>if OK - file_error = OK</returns>
    Public Shared Function Check_File(ByVal file As String, ByRef file_error As String) As Boolean
        ' A missing file gives "NOT_EXIST". An existing file is opened for read/write with an
        ' exclusive lock and closed at once. Any failure to open, whether a lock held by another
        ' process or a lack of permission, is reported as "IN_USE".
        If My.Computer.FileSystem.FileExists(file) Then
            Try
                ' FreeFile supplies an unused Visual Basic file number for FileOpen and FileClose.
                Dim ff As Int16 = CType(FreeFile(), Int16)
                FileOpen(ff, file, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
                FileClose(ff)
                file_error = "OK"
                Return True
            Catch
                file_error = "IN_USE"
                Return False
            End Try
        Else
            file_error = "NOT_EXIST"
            Return False
        End If
    End Function

    ''' <summary>
    ''' Remove any not required spaces from End of srting
    ''' </summary>
    Public Shared Function RemoveRightSpaces(ByVal from_string As String) As String
        Dim i_prev As Integer
        Try
            i_prev = from_string.Length
            ' Only " " is trimmed, not tabs. "ab  " has length 4, stops at 2 and gives "ab". For
            ' an all-space or empty string the index stops at 0 and "" is returned.
            Do While i_prev > 0 AndAlso (Mid(from_string, i_prev, 1)) = " "
                i_prev = i_prev - 1
            Loop
            Return Mid(from_string, 1, i_prev)
        Catch ex As Exception
            Return from_string
        End Try
    End Function

    ''' <summary>
    ''' Compare two byte arrays
    ''' </summary>
    Public Shared Function ArraysTheSame(ByVal array1() As Byte, ByVal array2() As Byte) As Boolean
        ' A length mismatch gives False at once. Otherwise the loop stops at the first differing
        ' byte. Two empty arrays give True. A Nothing array throws, because Length is read without
        ' a check.
        Dim i As Integer
        ArraysTheSame = True
        If array1.Length = array2.Length Then
            For i = 0 To array1.Length - 1
                If array1(i) <> array2(i) Then
                    ArraysTheSame = False
                    Exit For
                End If
            Next i
        Else
            ArraysTheSame = False
        End If
    End Function

    ''' <summary>
    ''' Compare two Objects arrays
    ''' </summary>
    Public Shared Function ArraysTheSame(ByVal array1() As Object, ByVal array2() As Object) As Boolean
        ' The elements are compared with Visual Basic late-bound comparison, not reference
        ' equality, so two separately boxed 3 values count as equal.
        Dim i As Integer
        ArraysTheSame = True
        If array1.Length = array2.Length Then
            For i = 0 To array1.Length - 1
                If array1(i) <> array2(i) Then
                    ArraysTheSame = False
                    Exit For
                End If
            Next i
        Else
            ArraysTheSame = False
        End If
    End Function

    ''' <summary>
    ''' Compare two Objects arrays for alike values - order not relevant
    ''' </summary>
    Public Shared Function ArraysAlike(ByVal array1() As Object, ByVal array2() As Object) As Boolean
        ' Two Nothing arrays are alike, and exactly one Nothing array gives False. Arrays of
        ' different lengths are never alike. For equal lengths, every element of array1 must be
        ' found in array2 through FindItemInArray, in any order.
        Dim i As Integer
        ArraysAlike = True
        If ((array1 Is Nothing) And (array2 IsNot Nothing)) Then Return False
        If ((array1 IsNot Nothing) And (array2 Is Nothing)) Then Return False
        If ((array1 Is Nothing) And (array2 Is Nothing)) Then Return True
        If array1.Length = array2.Length Then
            For i = 0 To array1.Length - 1
                ' SearchedValue must be set before each Array.Exists call, because that is how
                ' FindItemInArray receives the value to look for.
                SearchedValue = array1(i)
                If Array.Exists(array2, AddressOf FindItemInArray) = False Then
                    ArraysAlike = False
                    Exit For
                End If
            Next i
        Else
            ArraysAlike = False
        End If
    End Function

    ''' <summary>
    ''' Maps a controller type to the main-screen layout, and several AC variants share the AC2000
    ''' screen. Types not listed reach End Function and return the enum's default zero value.
    ''' </summary>
    Public Shared Function GetControllerMainScreenType(ByVal control_type As ControllerType) As CONTROLLERS_MAIN_SCREEN_TYPES
        Select Case control_type
            Case ControllerType.AC2000, ControllerType.ONLY_PUMPS, ControllerType.AC2000Plus, ControllerType.AC2000SE, ControllerType.BREEDING
                Return CONTROLLERS_MAIN_SCREEN_TYPES.AC2000
            Case ControllerType.CUBEIII
                Return CONTROLLERS_MAIN_SCREEN_TYPES.PLATINUM_2_23
            Case ControllerType.PLATINUM_BY_EGG
                Return CONTROLLERS_MAIN_SCREEN_TYPES.PLATINUM_2_82
            Case ControllerType.SMART_CONTROLLER
                Return CONTROLLERS_MAIN_SCREEN_TYPES.SMART
            Case ControllerType.RFS6
                Return CONTROLLERS_MAIN_SCREEN_TYPES.RFS6
        End Select
    End Function

End Class
