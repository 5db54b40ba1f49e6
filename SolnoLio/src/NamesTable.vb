' Reads, writes and checks a controller's display name in an Access database, with storage chosen
' by transport type. For Bluetooth and USB, names_table holds one row per controller number and
' one column per layer. For network and RS-232, one FarmList row, picked by record index, holds
' every controller's name for a layer in a single "@"-separated string of "number-name" entries.
' The Name property routes to get_controller_name and set_controller_name, and NameExist routes to
' check_if_name_exist.
Imports DalnoMex

Public Class NamesTable
    Private db_file_path As String
    Private control_layer As Layer
    Private control_number As Byte
    Private connection_type As Utilities.TransportDevices
    ''' <summary>
    ''' Picks the FarmList row by Master_Index; only the network and RS-232 paths use it.
    ''' </summary>
    Private record_index As Integer

    ''' <summary>
    ''' Name table creator
    ''' </summary>
    ''' <param name="db_file_path">db path</param>
    ''' <param name="connection_type">enum for establishing type of data from DB</param>
    Public Sub New(ByVal db_file_path As String, ByVal control_layer As Layer, ByVal control_number As Byte, ByVal connection_type As Utilities.TransportDevices, ByVal record_index As Integer)
        Me.control_number = control_number
        ' The path is appended directly to the folder argument, so the folder must end with a
        ' separator: "C:\data\" with USB gives "C:\data\names.mdb". A transport outside these four
        ' cases leaves db_file_path Nothing.
        Select Case connection_type
            Case Utilities.TransportDevices.Blueteeth, Utilities.TransportDevices.Usb
                Me.db_file_path = db_file_path & "names.mdb"
            Case Utilities.TransportDevices.Net, Utilities.TransportDevices.Rs232
                Me.db_file_path = db_file_path & "FarmList.mdb"
        End Select
        Me.control_layer = control_layer
        Me.connection_type = connection_type
        Me.record_index = record_index
    End Sub
    Public Sub New(ByVal db_file_path As String, ByVal control_number As Byte, ByVal connection_type As Utilities.TransportDevices, ByVal record_index As Integer)
        Me.control_number = control_number
        Select Case connection_type
            Case Utilities.TransportDevices.Blueteeth, Utilities.TransportDevices.Usb
                Me.db_file_path = db_file_path & "names.mdb"
            Case Utilities.TransportDevices.Net, Utilities.TransportDevices.Rs232
                Me.db_file_path = db_file_path & "FarmList.mdb"
        End Select
        Me.connection_type = connection_type
        Me.record_index = record_index
    End Sub
    Public Property Name() As String
        Get
            Return get_controller_name()
        End Get
        Set(ByVal value As String)
            set_controller_name(value)
        End Set
    End Property
    Public Property ControlNumber() As Byte
        Get
            Return control_number
        End Get
        Set(ByVal value As Byte)
            control_number = value
        End Set
    End Property
    Public ReadOnly Property NameExist(ByVal name As String) As Boolean
        Get
            Return check_if_name_exist(name)
        End Get
    End Property
    Private Function get_controller_name() As String
        Dim dt As New DataTable
        Dim f() As String
        Dim tmp_cmnd As String
        Dim str_controller_name As String
        Dim sql As String
        Dim table_name As String = ""
        Select Case connection_type
            Case Utilities.TransportDevices.Blueteeth, Utilities.TransportDevices.Usb
                table_name = "names_table"
                ' The column is the layer enum's name, and controller_number is compared as a
                ' quoted text literal. The first column of the first row is returned, so a
                ' matching row must exist.
                sql = "select " & control_layer.ToString & " from " & table_name & " where controller_number = '" & control_number & "'"
                dt = Utilities.Select_from_database(sql, db_file_path)
                Return dt.Rows(0).Item(0).ToString
            Case Utilities.TransportDevices.Rs232, Utilities.TransportDevices.Net
                table_name = "FarmList"
                ' The column name is the layer name plus "_controllers_names", for example a layer
                ' named Roof gives Roof_controllers_names.
                sql = "select " & control_layer.ToString & "_controllers_names from " & table_name & " where Master_Index = " & record_index
                dt = Utilities.Select_from_database(sql, db_file_path)
                ' With no result table, the controller number itself is returned as text.
                If dt Is Nothing Then
                    Return control_number.ToString
                Else
                    tmp_cmnd = dt.Rows(0).Item(0).ToString
                    ' Entries are found by position, so the list must run 1, 2, 3… without gaps.
                    ' With "@1-Barn@2-Shed" and control_number 2, trimming gives "1-Barn@2-Shed",
                    ' splitting gives {"1-Barn","2-Shed"}, f(1) is "2-Shed", and removing "2-"
                    ' gives "Shed".
                    f = tmp_cmnd.TrimStart("@"c).Split("@")
                    str_controller_name = f(control_number - 1).Replace(control_number & "-", "")
                    Return str_controller_name
                End If
        End Select
    End Function
    Private Sub set_controller_name(ByVal control_name As String)

        Dim dt As New DataTable
        Dim f As String
        Dim sql As String
        Dim table_name As String = ""
        Dim new_comd As String = ""
        Dim index1 As Integer
        Dim index2 As Integer
        Dim str_temp As String
        f = ""
        Select Case connection_type
            Case Utilities.TransportDevices.Blueteeth, Utilities.TransportDevices.Usb
                table_name = "names_table"
                ' Single quotes are doubled so the name stays inside the SQL text literal.
                sql = "update " & table_name & " set " & control_layer.ToString & " = '" & Replace(control_name, "'", "''") & "' "
                sql &= "where controller_number = '" & control_number & "'"
                Utilities.Command_on_database(sql, db_file_path)

            Case Utilities.TransportDevices.Rs232, Utilities.TransportDevices.Net
                table_name = "FarmList"
                sql = "select " & control_layer.ToString & "_controllers_names from " & table_name & " where Master_Index = " & record_index
                dt = Utilities.Select_from_database(sql, db_file_path)
                If dt Is Nothing Then
                Else
                    f = dt.Rows(0).Item(0).ToString
                    ' Finds the entry "@n-" for this controller number.
                    index1 = f.IndexOf("@" & control_number.ToString & "-")
                    ' A list stored without a leading "@" holds its first entry at the start, with index1 -1.
                    If index1 < 0 AndAlso Not f.StartsWith(control_number.ToString & "-") Then
                        ' No entry exists, so a new one is appended at the end of the list.
                        f &= "@" & control_number.ToString & "-" & control_name
                    Else
                        ' Moves past "@n-", which is the number's length plus 2. With
                        ' "@1-Barn@2-Shed" and n = 1, index1 goes from 0 to 3, and index2 finds
                        ' "@2" at 7. The result is "@1-" & new name & "@2-Shed".
                        index1 += (control_number.ToString.Length + 2)
                        index2 = f.IndexOf("@" & (control_number + 1).ToString)
                        ' If no "@n+1" follows, str_temp stays Nothing and concatenates as empty,
                        ' so everything after the old name is dropped.
                        If index2 > 0 Then
                            str_temp = f.Substring(index2)
                        End If
                        f = f.Substring(0, index1)
                        f &= control_name
                        f &= str_temp
                    End If
                    ' The whole rebuilt string replaces the stored column value for this row.
                    sql = "UPDATE FarmList SET " & control_layer.ToString & "_controllers_names = '" & Replace(f, "'", "''") & "'"
                    sql &= " where Master_Index = " & record_index
                    Utilities.Command_on_database(sql, db_file_path)
                End If
        End Select
    End Sub
    Private Function check_if_name_exist(ByVal name As String) As Boolean
        Dim result As Boolean = False
        Dim dt As New DataTable
        Dim sql As String
        Dim table_name As String = ""
        Dim controller_names As String
        Select Case connection_type
            Case Utilities.TransportDevices.Blueteeth, Utilities.TransportDevices.Usb
                table_name = "names_table"
                ' This always reads the Roof column, whatever control_layer holds.
                sql = "select " & Layer.Roof.ToString & " from " & table_name
                dt = Utilities.Select_from_database(sql, db_file_path)
                For i = 0 To dt.Rows.Count - 1
                    ' The compare is case-sensitive, and a match in any row sets the result to
                    ' True.
                    If String.Compare(name, dt.Rows(i).Item(0).ToString, False) = 0 Then
                        result = True
                    End If
                Next

            Case Utilities.TransportDevices.Rs232, Utilities.TransportDevices.Net
                table_name = "FarmList"
                sql = "select " & Layer.Roof.ToString & "_controllers_names from " & table_name & " where Master_Index = " & record_index
                dt = Utilities.Select_from_database(sql, db_file_path)
                If dt Is Nothing Then
                Else
                    controller_names = dt.Rows(0).Item(0).ToString
                    ' A match needs "@" on both sides of the name, so it only finds this
                    ' controller's entry when another entry follows it.
                    result = controller_names.Contains("@" & control_number.ToString & "-" & name & "@")
                End If
        End Select
        Return result
    End Function
End Class
