' Converts numeric fields between raw byte buffers and .NET values, and creates or inspects Jet
' (.mdb) database tables through OleDb, ADODB and ADOX. The converters read or write one Short,
' UShort, Integer, UInteger, Single or Byte at a buffer offset, and the ByRef-Index overloads
' advance that offset so calls can be chained across a record. The database helpers each open
' their own connection from a Jet 4.0 connection string built from the file path and close it in a
' Finally block. Controller table names in Tables.mdb take the form "<type>_<version>", and the
' version helpers use that form to choose a supported working version.
Option Strict Off
Option Explicit On

Imports System.Net.Sockets.Socket
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports OleDb
Imports ADOX

Partial Public Class Utilities


    ''' <summary>
    ''' Reads (DATA_TO_PC) or writes one field at Index and advances Index by the field's width; the
    ''' type of the value passed in Data chooses the width, so the caller must pass a typed value
    ''' such as CShort(0) even when reading.
    ''' </summary>
    Public Shared Sub ElementConverter(ByRef Buff() As Byte, ByRef Data As Object, ByVal ConvertDirection As DataDirection, ByRef Index As Integer, ByVal IsBigEndian As Boolean)
        Dim RetBytes() As Byte
        Dim DTSize, I, J As Integer

        ' Past the end of the buffer the field reads as a boxed Integer 0, whatever type was asked
        ' for, and Index does not move.
        If Index >= Buff.Length Then
            Data = 0
            Exit Sub
        End If

        ' DTSize is set only for the six handled types; for any other type it stays 0, so the read
        ' loop runs no times and Data and Index are left as they were.
        If IsBigEndian = True Then
            If TypeOf Data Is Short Or TypeOf Data Is UShort Then
                DTSize = 2
            ElseIf TypeOf Data Is Integer Or TypeOf Data Is UInteger Then
                DTSize = 4
            ElseIf TypeOf Data Is Single Then
                DTSize = 4
            ElseIf TypeOf Data Is Byte Then
                DTSize = 1
            End If
            ReDim RetBytes(DTSize - 1)
            If ConvertDirection = DataDirection.DATA_TO_PC Then
                J = 0
                ' Copies the field's bytes in reverse order, so a big-endian field comes out in
                ' the low-byte-first order BitConverter reads on a little-endian host: bytes 01 02
                ' at Index 0 as a Short become RetBytes {02, 01} and read as 258.
                For I = (Index + DTSize - 1) To Index Step -1
                    RetBytes(J) = Buff(I)
                    J += 1
                Next I
                If TypeOf Data Is Short Then
                    Data = System.BitConverter.ToInt16(RetBytes, 0)
                    Index += 2
                ElseIf TypeOf Data Is UShort Then
                    Data = System.BitConverter.ToUInt16(RetBytes, 0)
                    Index += 2
                ElseIf TypeOf Data Is Integer Then
                    Data = System.BitConverter.ToInt32(RetBytes, 0)
                    Index += 4
                ElseIf TypeOf Data Is UInteger Then
                    Data = System.BitConverter.ToUInt32(RetBytes, 0)
                    Index += 4
                ElseIf TypeOf Data Is Single Then
                    Data = System.BitConverter.ToSingle(RetBytes, 0)
                    Index += 4
                ElseIf TypeOf Data Is Byte Then
                    ' A single byte has no order to swap, so it is taken straight from the buffer.
                    Data = Buff(Index)
                    Index += 1
                End If
            Else
                ' The host-order bytes from GetBytes are written from last to first, putting the
                ' most significant byte at Index.
                RetBytes = BitConverter.GetBytes(Data)
                J = 0
                For I = (DTSize - 1) To 0 Step -1
                    Buff(Index + J) = RetBytes(I)
                    J += 1
                Next I
                Index += DTSize
            End If
        Else 'BigEndian = False
            ' Little-endian data is read in host order straight from the buffer: the same bytes 01
            ' 02 as a Short read as 513 here.
            If ConvertDirection = DataDirection.DATA_TO_PC Then
                If TypeOf Data Is Short Then
                    Data = System.BitConverter.ToInt16(Buff, Index)
                    Index += 2
                ElseIf TypeOf Data Is UShort Then
                    Data = System.BitConverter.ToUInt16(Buff, Index)
                    Index += 2
                ElseIf TypeOf Data Is Integer Then
                    Data = System.BitConverter.ToInt32(Buff, Index)
                    Index += 4
                ElseIf TypeOf Data Is UInteger Then
                    Data = System.BitConverter.ToUInt32(Buff, Index)
                    Index += 4
                ElseIf TypeOf Data Is Single Then
                    Data = System.BitConverter.ToSingle(Buff, Index)
                    Index += 4
                ElseIf TypeOf Data Is Byte Then
                    Data = Buff(Index)
                    Index += 1
                End If

            Else 'to bytes 
                ' The buffer must already have DTSize bytes free from Index; the bytes are written
                ' in the order GetBytes returns them.
                If TypeOf Data Is Short Or TypeOf Data Is UShort Then
                    DTSize = 2
                ElseIf TypeOf Data Is Integer Or TypeOf Data Is UInteger Then
                    DTSize = 4
                ElseIf TypeOf Data Is Single Then
                    DTSize = 4
                ElseIf TypeOf Data Is Byte Then
                    DTSize = 1
                End If

                ReDim RetBytes(DTSize - 1)
                RetBytes = BitConverter.GetBytes(Data)
                For I = 0 To (DTSize - 1)
                    Buff(Index + I) = RetBytes(I)
                Next I
                Index += DTSize
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same host-order conversion as the little-endian path above, but Index is taken ByVal, so
    ''' nothing is advanced and the caller must step offsets itself; no bounds check is made before
    ''' reading.
    ''' </summary>
    Public Shared Sub ElementConverter(ByRef Buff() As Byte, ByRef Data_Type As Object, ByVal ConvertDirection As DataDirection, ByVal Index As Integer)
        Dim RetBytes() As Byte
        Dim DTSize, I As Integer


        If ConvertDirection = DataDirection.DATA_TO_PC Then
            If TypeOf Data_Type Is Short Then
                Data_Type = System.BitConverter.ToInt16(Buff, Index)
            ElseIf TypeOf Data_Type Is UShort Then
                Data_Type = System.BitConverter.ToUInt16(Buff, Index)
            ElseIf TypeOf Data_Type Is Integer Then
                Data_Type = System.BitConverter.ToInt32(Buff, Index)
            ElseIf TypeOf Data_Type Is UInteger Then
                Data_Type = System.BitConverter.ToUInt32(Buff, Index)
            ElseIf TypeOf Data_Type Is Single Then
                Data_Type = System.BitConverter.ToSingle(Buff, Index)
            ElseIf TypeOf Data_Type Is Byte Then
                Data_Type = Buff(Index)
            End If
        Else
            If TypeOf Data_Type Is Short Or TypeOf Data_Type Is UShort Then
                DTSize = 2
            ElseIf TypeOf Data_Type Is Integer Or TypeOf Data_Type Is UInteger Then
                DTSize = 4
            ElseIf TypeOf Data_Type Is Single Then
                DTSize = 4
            ElseIf TypeOf Data_Type Is Byte Then
                DTSize = 1
            End If

            ReDim RetBytes(DTSize - 1)
            RetBytes = BitConverter.GetBytes(Data_Type)

            For I = 0 To (DTSize - 1)
                Buff(Index + I) = RetBytes(I)
            Next I
        End If

    End Sub

    ''' <summary>
    ''' Host-order converter that advances Index like ElementConverter, with enum support added;
    ''' ElementConverterB steps Index by the same widths for fields that are skipped.
    ''' </summary>
    Public Shared Sub ElementConverterA(ByRef Buff() As Byte, ByRef Data_Type As Object, ByVal ConvertDirection As DataDirection, ByRef Index As Integer)
        Dim RetBytes() As Byte
        Dim DTSize, I As Integer

        ' An enum field travels as its underlying integer type.
        If TypeOf Data_Type Is [Enum] Then
            Dim objEnumType As Type = Data_Type.GetType
            Dim objValue As Object = Convert.ChangeType(Data_Type, [Enum].GetUnderlyingType(objEnumType))
            ' The recursive call reads or writes the underlying integer and advances Index, so an
            ' enum with a Byte base consumes 1 byte and one with an Integer base consumes 4; the
            ' result is then boxed back into the enum type.
            ElementConverterA(Buff, objValue, ConvertDirection, Index)
            Data_Type = [Enum].ToObject(objEnumType, objValue)
            Return
        End If

        ' No big-endian option here; values are read in whatever byte order BitConverter uses on
        ' the host.
        If ConvertDirection = DataDirection.DATA_TO_PC Then
            If TypeOf Data_Type Is Short Then
                Data_Type = System.BitConverter.ToInt16(Buff, Index)
                Index += 2
            ElseIf TypeOf Data_Type Is UShort Then
                Data_Type = System.BitConverter.ToUInt16(Buff, Index)
                Index += 2
            ElseIf TypeOf Data_Type Is Integer Then
                Data_Type = System.BitConverter.ToInt32(Buff, Index)
                Index += 4
            ElseIf TypeOf Data_Type Is UInteger Then
                Data_Type = System.BitConverter.ToUInt32(Buff, Index)
                Index += 4
            ElseIf TypeOf Data_Type Is Single Then
                Data_Type = System.BitConverter.ToSingle(Buff, Index)
                Index += 4
            ElseIf TypeOf Data_Type Is Byte Then
                Data_Type = Buff(Index)
                Index += 1
            End If
        Else
            If TypeOf Data_Type Is Short Or TypeOf Data_Type Is UShort Then
                DTSize = 2
            ElseIf TypeOf Data_Type Is Integer Or TypeOf Data_Type Is UInteger Then
                DTSize = 4
            ElseIf TypeOf Data_Type Is Single Then
                DTSize = 4
            ElseIf TypeOf Data_Type Is Byte Then
                DTSize = 1
            End If

            ReDim RetBytes(DTSize - 1)
            ' GetBytes replaces the array just allocated, and only its first DTSize bytes are
            ' copied into the buffer.
            RetBytes = BitConverter.GetBytes(Data_Type)

            For I = 0 To (DTSize - 1)
                Buff(Index + I) = RetBytes(I)
            Next I
            Index += DTSize
        End If

    End Sub


    Public Const CHR_SPACE As String = " "
    ''' <summary>
    ''' Device ID a controller table holds for an empty (not connected) place; the same value as
    ''' DevicesGroupsManager's NONE_DEVICE_ID.
    ''' </summary>
    Public Const NOT_CONNECTED_IO As Integer = &HFFFF00

    ''' <summary>
    ''' Steps Index over a field the layout holds but this table does not use: Data and the buffer
    ''' stay as they are; Index moves by Data's width, as ElementConverterA would.
    ''' </summary>
    Public Shared Sub ElementConverterB(ByVal Data As Object, ByRef Index As Integer)
        If TypeOf Data Is Short Or TypeOf Data Is UShort Then
            Index += 2
        ElseIf TypeOf Data Is Integer Or TypeOf Data Is UInteger Or TypeOf Data Is Single Then
            Index += 4
        ElseIf TypeOf Data Is Byte Then
            Index += 1
        End If
    End Sub

    ''' <summary>
    ''' Creates a new, empty database file at file_name through ADOX; any error from Create reaches
    ''' the caller.
    ''' </summary>
    Public Shared Sub CreateMDBFile(ByVal file_name As String)


        Dim CreateCatalog As New ADOX.Catalog
        'ADOX create database
        CreateCatalog.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & file_name & ";Jet OLEDB:Engine Type=5")

        CreateCatalog = Nothing

    End Sub

    ''' <summary>
    ''' Creates a table whose columns, named by fields, are all text; any exception is discarded, so
    ''' the caller gets no sign of failure.
    ''' </summary>
    Public Shared Sub CreateTable(ByVal table_name As String, ByVal db_path As String, ByVal ParamArray fields() As String)

        Dim myConnection As New OleDbConnection
        Dim myCmd As New OleDbCommand
        Dim I As Integer
        Dim str_con As String
        Dim str_cmd As String
 
        Try
            str_con = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db_path
            myConnection.ConnectionString = str_con
            myConnection.Open()

            str_cmd = "CREATE TABLE " & table_name & " ("

            ' Joins the names with " text," and gives the last one " text" alone: fields "A", "B"
            ' give "CREATE TABLE T (A text,B text)"; with no fields the statement is "CREATE TABLE
            ' T ()".
            For I = 0 To fields.Length - 1
                If I = fields.Length - 1 Then
                    str_cmd = str_cmd & fields(I) & " text"
                Else
                    str_cmd = str_cmd & fields(I) & " text,"
                End If
            Next I

            str_cmd = str_cmd & ")"

            myCmd.CommandText = str_cmd
            myCmd.Connection = myConnection
            myCmd.ExecuteNonQuery()

            myConnection.Close()

        Catch ex As Exception
        Finally
            ' Reached on success and after a swallowed exception, so an open connection is closed
            ' either way.
            If myConnection.State = ConnectionState.Open Then
                myConnection.Close()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Builds the table column by column through ADOX; each element of fields_data is read
    ''' late-bound, so it must expose FieldName, IsNullableField and FieldDataType. Returns True, or
    ''' False after the error is written to the error file.
    ''' </summary>
    Public Shared Function CreateTable(ByVal table_name As String, ByVal db_path As String, ByVal fields_data As List(Of Object)) As Boolean

        Dim Connection As New ADODB.Connection
        Dim myCmd As New OleDbCommand
        Dim cat As New ADOX.Catalog
        Dim NewTable As New ADOX.Table
        Dim ReturnValue As Boolean = True

        Dim str_con As String

        str_con = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db_path

        Try
            'open and check if file exists
            Connection.Open(str_con)

            'Pass the Catalog the Connection 
            cat.ActiveConnection = Connection

            NewTable.Name = table_name

            For i = 0 To fields_data.Count - 1
                Dim NewColumn As New ADOX.Column

                NewColumn.Name = fields_data(i).FieldName
                NewColumn.ParentCatalog = cat

                'check if autoincrease field
                If NewColumn.Name = "Master_Index" Then
                    ' A column named exactly "Master_Index" is made auto-numbered; every other
                    ' column takes no autoincrement setting.
                    NewColumn.Properties("Autoincrement").Value = True
                End If

                NewColumn.Properties("Nullable").Value = fields_data(i).IsNullableField
                NewColumn.Properties("Jet OLEDB:Allow Zero Length").Value = True
                NewColumn.Properties("Jet OLEDB:Compressed UNICODE Strings").Value = False

                ' A FieldDataType outside these cases sets neither Type nor Default on the column;
                ' unlike CheckField, "Date" and "Time" are also accepted as date columns.
                Select Case fields_data(i).FieldDataType
                    Case "Text"
                        NewColumn.Type = ADOX.DataTypeEnum.adVarWChar
                        NewColumn.Properties("Default").Value = ""
                    Case "Memo"
                        NewColumn.Type = ADOX.DataTypeEnum.adLongVarWChar
                        NewColumn.Properties("Default").Value = ""
                    Case "Number"
                        NewColumn.Type = ADOX.DataTypeEnum.adInteger
                        NewColumn.Properties("Default").Value = 0
                    Case "Yes/No"
                        NewColumn.Type = ADOX.DataTypeEnum.adBoolean
                        NewColumn.Properties("Default").Value = False
                    Case "Date", "Time", "Date/Time"
                        NewColumn.Type = ADOX.DataTypeEnum.adDate
                        NewColumn.Properties("Default").Value = "01/01/2000"
                End Select

                NewTable.Columns.Append(NewColumn)
            Next i
            'This adds the new table to our database above
            cat.Tables.Append(NewTable)
            cat = Nothing

            Connection.Close()


        Catch ex As Exception

            WriteErrorToFile("Functions", "CreateTable", 0, 0, "The table were:" & table_name & vbCrLf & "error: " & ex.ToString, 0, False, "")

            ReturnValue = False
        Finally
            ' 1 is ADO's open state, so the connection is closed here when an exception left it
            ' open.
            If Connection.State = 1 Then
                Connection.Close()
            End If
        End Try

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Adds each listed name as a text column, one ALTER TABLE per name on one connection; on an
    ''' exception it falls out of the Catch and returns the Boolean default False.
    ''' </summary>
    Public Shared Function AddColumnsToTable(ByVal table_name As String, ByVal db_path As String, ByVal NewColumsNames As List(Of String)) As Boolean
        Dim myCmd As New OleDbCommand
        Dim myConnection As New OleDbConnection

        Try

            Dim str_cmd As String

            Dim str_con As String
            str_con = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db_path
            myConnection.ConnectionString = str_con
            myConnection.Open()

            ' Columns added before a failing statement stay in the table, and the names after it
            ' are not tried.
            For n = 0 To NewColumsNames.Count - 1

                str_cmd = "ALTER TABLE " & table_name & " ADD COLUMN " & NewColumsNames(n) & " text"
                myCmd.CommandText = str_cmd
                myCmd.Connection = myConnection
                myCmd.ExecuteNonQuery()

            Next

            myConnection.Close()
            Return True

        Catch ex As Exception

        Finally
            If myConnection.State = ConnectionState.Open Then
                myConnection.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns True if field_name is already a column of table_name; otherwise, when
    ''' AppendMissingField is set, it adds that column with the given type and then returns True.
    ''' Errors are logged and give False.
    ''' </summary>
    Public Shared Function CheckField(ByVal table_name As String, ByVal db_path As String, ByVal field_name As String, Optional AppendMissingField As Boolean = True, Optional ByVal field_type As String = "Text", Optional ByVal field_value As Object = "") As Boolean

        Dim Connection As New ADODB.Connection
        Dim myCmd As New OleDbCommand
        Dim cat As New ADOX.Catalog
        Dim NewTable As ADOX.Table
        Dim ReturnValue As Boolean = True
        Dim str_con As String

        str_con = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db_path

        Try
            'open and check if file exists
            Connection.Open(str_con)

            'Pass the Catalog the Connection 
            cat.ActiveConnection = Connection


            'get table
            For Each tbl As ADOX.Table In cat.Tables
                ' The loop does not stop at a match, so if names repeated, the last table with
                ' that name would be used.
                If tbl.Name = table_name Then
                    NewTable = tbl
                End If
            Next

            'check if already exists
            For Each column As ADOX.Column In NewTable.Columns
                If column.Name = field_name Then
                    ' Returning here still runs the Finally block, which closes the connection.
                    Return True
                End If
            Next

            'didn't find so let's add it
            If AppendMissingField Then
                Dim newField As New ADOX.Column
                newField.ParentCatalog = cat
                newField.Name = field_name
                ' Added columns are always non-nullable, whereas CreateTable takes nullability
                ' from its field data.
                newField.Properties("Nullable").Value = False
                newField.Properties("Jet OLEDB:Allow Zero Length").Value = True
                newField.Properties("Jet OLEDB:Compressed UNICODE Strings").Value = False

                Select Case field_type
                    Case "Text"
                        newField.Type = ADOX.DataTypeEnum.adVarWChar
                        newField.Properties("Default").Value = ""
                    Case "Memo"
                        newField.Type = ADOX.DataTypeEnum.adLongVarWChar
                        newField.Properties("Default").Value = ""
                    Case "Number"
                        newField.Type = ADOX.DataTypeEnum.adInteger
                        newField.Properties("Default").Value = 0
                    Case "Yes/No"
                        newField.Type = ADOX.DataTypeEnum.adBoolean
                        newField.Properties("Default").Value = False
                    Case "Date/Time"
                        newField.Type = ADOX.DataTypeEnum.adDate
                        newField.Properties("Default").Value = "01/01/2000"
                End Select

                NewTable.Columns.Append(newField)
            End If


            NewTable = Nothing
            cat = Nothing
            Connection.Close()

            ' Without AppendMissingField a missing column also ends here, so True then does not
            ' mean the column exists.
            Return True

        Catch ex As Exception

            WriteErrorToFile("Functions", "CheckField", 0, 0, "The table were:" & table_name & vbCrLf & "error: " & ex.ToString, 0, False, "")

            ReturnValue = False
        Finally
            If Connection.State = 1 Then
                Connection.Close()
            End If
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Zero-pads each part to two digits (1, 2, 3 gives "010203") and looks for it among the
    ''' controller's versions; when it is missing, the version returned by
    ''' GetLastVersionInVersionRange is split on "_" and its three parts are written back into the
    ''' ByRef arguments.
    ''' </summary>
    Public Shared Sub SetControllerWorkingVersion(ByVal controller_type As Byte, ByRef controller_major As Byte, ByRef controller_minor As Byte, ByRef controller_revision As Byte)
        Dim current_version As String

        'check if working version is supported, else go to the highest version
        current_version = String.Format("{0:00}", controller_major) & String.Format("{0:00}", controller_minor) & String.Format("{0:00}", controller_revision)

        Dim lst As List(Of String)
        lst = GetControllerSupportingTablesList(controller_type, modConsts.DBFolder & "Tables.mdb")

        Try
            ' If the list lookup returned Nothing, this throws and the exception is swallowed, so
            ' the caller's version stays unchanged.
            If Not lst.Contains(current_version) Then
                current_version = GetLastVersionInVersionRange(controller_major, controller_minor, controller_revision, lst)

                ' Val reads the leading digits of each part, so "01" becomes 1; a failure partway
                ' leaves the parts assigned before it in place.
                controller_major = Val(current_version.Split("_"c)(0))
                controller_minor = Val(current_version.Split("_"c)(1))
                controller_revision = Val(current_version.Split("_"c)(2))
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Lists the version suffixes of every table whose name starts with the controller type and
    ''' "_", logging each table name as it goes; returns Nothing if the database cannot be opened or
    ''' read.
    ''' </summary>
    Public Shared Function GetControllerSupportingTablesList(ByVal ControllerType As Byte, ByVal db_path As String) As List(Of String)
        Dim ConnectionStr As String
        Dim Connection As New ADODB.Connection
        Dim Catalog As New ADOX.Catalog
        Dim tables As List(Of String)

        Dim Num_Of_Updates As Integer = -1

        ConnectionStr = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db_path

        tables = New List(Of String)

        Try
            'open and check if file exists
            Connection.Open(ConnectionStr)

            'Pass the Catalog the Connection 
            Catalog.ActiveConnection = Connection

            For Each tbl As ADOX.Table In Catalog.Tables
                'check controller type
                WriteLoggerFile("Utilities", "GetControllerSupportingTablesList", 0, 0, "table=" & tbl.Name & vbCrLf, 0, False, False, "", False, False)
                ' The prefix includes the underscore, so type 1 matches "1_010203" but not
                ' "12_010203"; Replace then strips every "1_" occurrence in the name, leaving
                ' "010203".
                If tbl.Name.StartsWith(ControllerType & "_") Then
                    If tbl.Name.Replace(ControllerType & "_", "").Length >= 4 Then 'leave TEST and TEST2 without an error
                        tables.Add(tbl.Name.Replace(ControllerType & "_", ""))
                    End If
                End If
            Next

            Catalog = Nothing

            If Connection.State = 1 Then Connection.Close()

            Return tables
        Catch ex As Exception
            WriteErrorToFile("Utilities", "GetControllerSupportingTablesList", 0, 0, "str_con=" & ConnectionStr & vbCrLf & ex.ToString, 0, False, "")
            ' Callers that use the list, such as SetControllerWorkingVersion, must allow for
            ' Nothing here.
            Return Nothing
        Finally
            If Connection.State = 1 Then Connection.Close()
            Connection = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the number of columns in table_name, or -1 when the table is not found or any error
    ''' occurs.
    ''' </summary>
    Public Shared Function GetTableColumnNumber(ByVal table_name As String, ByVal db_path As String) As Integer

        Dim Connection As New ADODB.Connection
        Dim myCmd As New OleDbCommand
        Dim cat As New ADOX.Catalog
        Dim NewTable As ADOX.Table
        Dim str_con As String

        Dim ColumNumber As Integer = -1

        str_con = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & db_path

        Try
            'open and check if file exists
            Connection.Open(str_con)

            'Pass the Catalog the Connection 
            cat.ActiveConnection = Connection

            'get table
            For Each tbl As ADOX.Table In cat.Tables
                If tbl.Name = table_name Then
                    NewTable = tbl
                    Exit For
                End If
            Next

            ' The table is found by exact, case-sensitive name; no match leaves NewTable as
            ' Nothing, which gives -1.
            If NewTable Is Nothing Then
                ColumNumber = -1
            Else
                ColumNumber = NewTable.Columns.Count
            End If

            NewTable = Nothing
            cat = Nothing
            Connection.Close()


        Catch ex As Exception

            WriteErrorToFile("Functions", "CheckField", 0, 0, "The table were:" & table_name & vbCrLf & "error: " & ex.ToString, 0, False, "")

            Return -1
        Finally
            If Connection.State = 1 Then
                Connection.Close()
            End If
        End Try

        Return ColumNumber
    End Function

End Class
