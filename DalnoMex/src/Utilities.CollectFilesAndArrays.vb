' Turns one house's readings from a grid table into comma- or semicolon-separated rows appended to
' CSV files. It also holds small shared helpers. The grid keeps parameter names in column 0 and
' one column per house, read by house ID. CSVCollectFileExist decides whether CollectForZORTEX
' writes a header again. Array lookups pass their target through the shared SearchedValue (and
' SearchedValueParams) before Array.FindIndex calls the type-dispatching FindItemInArray
' predicate, so these must be set first. The rest covers value defaulting, a tooltip warning for
' forbidden name characters, post-increment counters and reflection-based byte-size estimates.
Imports OleDb

Imports System.Management
Imports System.IO
Imports System.Windows.Forms
Partial Public Class Utilities
    

    ''' <summary>
    ''' Appends one row for the selected house to a per-farm, per-flock, per-house CSV under
    ''' collect_dir\farm_name. It writes a header row first when the file is new or its first line
    ''' looks malformed. The row is the house's column of the grid laid out across. The table needs
    ''' at least one row, because the last row is read outside the loops through i.
    ''' </summary>
    Public Shared Sub CollectMainScreen(ByVal farm_name As String, ByVal collect_dir As String, ByVal flock_number As Integer, ByVal selected_house_ID As Integer, ByVal control_name As String, ByVal main_screen_grid_dt As Data.DataTable)
        Dim data As String, encoding As System.Text.Encoding, file_name As String, header As String, i As Integer
        Dim j As Integer = 0
        Dim nfi = New System.Globalization.NumberFormatInfo, list_sep As String = ",", first_time As Boolean = False
        encoding = System.Text.Encoding.Default
        ' CurrentInfo gives the current culture's format. Where decimals look like 1,5, fields are
        ' split by ';' so numbers don't spill into extra columns; otherwise ',' is used.
        If nfi.CurrentInfo.NumberDecimalSeparator = "," Then list_sep = ";" Else list_sep = ","
        header = "Farm Name" & list_sep & "Collect Date" & list_sep & "Collect Time" & list_sep & "House Name" & list_sep & "House Number" & list_sep & "Flock Number" & list_sep
        data = farm_name & list_sep & Date.Now.ToShortDateString & list_sep & Date.Now.ToLongTimeString & list_sep & control_name & list_sep & selected_house_ID.ToString & list_sep & flock_number.ToString & list_sep
        ' Example: farm North, flock 7, control H1 give "Farm-North Flock-7 House-H1
        ' Main_Screen_Data.csv".
        file_name = "Farm-" & farm_name & " Flock-" & CStr(flock_number) & " House-" & control_name & " " & "Main_Screen_Data.csv"
        If Microsoft.VisualBasic.Right(collect_dir, 1) <> "\" Then
            collect_dir = collect_dir & "\"
        End If
        ' CreateDirectory does nothing when the folder already exists.
        My.Computer.FileSystem.CreateDirectory(collect_dir & farm_name)
        Dim file_full_name As String = collect_dir & farm_name & "\" & file_name
        If My.Computer.FileSystem.FileExists(file_full_name) Then
            Dim objReader As System.IO.StreamReader = IO.File.OpenText(file_full_name)
            Dim str As String = objReader.ReadLine()
            objReader.Close()
            ' A real header has six fixed fields plus the parameter names, so three or fewer
            ' fields means the file is discarded and restarted with a header.
            If str Is Nothing OrElse str.Split(list_sep).Length <= 3 Then '<-------------in case not proper header 
                My.Computer.FileSystem.DeleteFile(file_full_name)
                first_time = True
            End If

        Else
            first_time = True
        End If
        If first_time Then
            ' After the loop the For variable holds Rows.Count - 1, so the last name is added
            ' without a trailing separator. Example: rows A, B, C give "A;B;C" or "A,B,C".
            For i = 0 To main_screen_grid_dt.Rows.Count - 2
                header += main_screen_grid_dt.Rows(i).Item(0)
                header += list_sep
            Next
            header += main_screen_grid_dt.Rows(i).Item(0)
        Else
            header = ""
        End If
        j = 0
        ' DBNull cells still add their separator, leaving an empty field so later columns stay
        ' aligned with the header.
        For i = 0 To main_screen_grid_dt.Rows.Count - 2
            If Not main_screen_grid_dt.Rows(i).Item(selected_house_ID) Is DBNull.Value Then
                data += main_screen_grid_dt.Rows(i).Item(selected_house_ID)
            End If
            data += list_sep
        Next
        If main_screen_grid_dt.Rows(i).Item(selected_house_ID) Is DBNull.Value Then
            data += list_sep
        Else
            data += main_screen_grid_dt.Rows(i).Item(selected_house_ID)
        End If

        If header <> "" Then
            ' WriteAllText with append True adds to the end of the file, and each line ends with
            ' vbNewLine.
            My.Computer.FileSystem.WriteAllText(file_full_name, header & vbNewLine, True, encoding)
        End If
        My.Computer.FileSystem.WriteAllText(file_full_name, data & vbNewLine, True, encoding)


    End Sub

    ''' <summary>
    ''' Writes to fixed-name files in target_dir, always using commas. Normally it appends one
    ''' main-screen row, with a column-name header when CSVCollectFileExist rejects the file. With
    ''' AlarmsOnly it writes a rebuilt alarm list instead. ControllerAlarmData is used late-bound
    ''' and must expose AlarmCount, AlarmStatus, AlarmCode and AlarmString.
    ''' </summary>
    Public Shared Sub CollectForZORTEX(ByVal farm_name As String, ByVal target_dir As String, ByVal flock_number As Integer, ByVal selected_house_ID As Integer, ByVal control_name As String, ByVal main_screen_grid_dt As Data.DataTable, ByVal ControllerAlarmData As Object, ByVal FileVersion As String, ByVal UserMail As String, Optional ByVal AlarmsOnly As Boolean = False)
        Dim data As String, encoding As System.Text.Encoding, MainScreenFileName As String, AlarmsFileName As String, header As String, i As Integer
        Dim first_time As Boolean = False
        Dim header1 As String = "File Version,User Mail,Farm Name,Collect Date,Collect Time,House Name,House Number,Flock Number,"
        Dim data1 As String = FileVersion & "," & UserMail & "," & farm_name & "," & Date.Now.ToShortDateString & "," & Date.Now.ToLongTimeString & "," & control_name & "," & selected_house_ID.ToString & "," & flock_number.ToString & ","
        encoding = System.Text.Encoding.Default
        If Microsoft.VisualBasic.Right(target_dir, 1) <> "\" Then
            target_dir = target_dir & "\"
        End If
        MainScreenFileName = target_dir & "MainScreenData.csv"
        AlarmsFileName = target_dir & "AlarmData.csv"
        My.Computer.FileSystem.CreateDirectory(target_dir)
        ' And does not short-circuit, so the main-screen file is checked, and deleted if judged
        ' invalid, on AlarmsOnly calls too. When the file is valid, header stays Nothing, which VB
        ' compares as equal to "", so the later header <> "" test treats it as empty.
        If Not AlarmsOnly And Not CSVCollectFileExist(MainScreenFileName) Then 'INCASE IT IS THE FIRST TIME
            header = header1
        End If

        ' CSVCollectFileExist deletes an existing alarm file on every path here, so each
        ' AlarmsOnly call writes a fresh alarm list and nothing builds up across calls. The header
        ' row is therefore written on every AlarmsOnly call.
        If AlarmsOnly Then 'INCASE IT IS THE FIRST TIME
            CSVCollectFileExist(AlarmsFileName, True)
            data = header1
        End If

        'COLLECT HEADER OF 1 GRAPH
        If Not AlarmsOnly And header <> "" Then
            ' Same For pattern as CollectMainScreen: the last name closes the line with vbCrLf, so
            ' the data row starts on a new line.
            For i = 0 To main_screen_grid_dt.Rows.Count - 2
                header += main_screen_grid_dt.Rows(i).Item(0)
                header += ","
            Next
            header += main_screen_grid_dt.Rows(i).Item(0) + vbCrLf
        End If
        'COLLECT ALARM STRING
        If AlarmsOnly And data <> "" Then
            data += "Alarm Status,Alarm Code,Alarm Description" & vbCrLf
        End If
        If Not AlarmsOnly Then
            ' If header stayed Nothing, &= just starts the line with the fixed fields. Otherwise
            ' the data row follows the header built above.
            header &= data1
            For i = 0 To main_screen_grid_dt.Rows.Count - 2
                If Not main_screen_grid_dt.Rows(i).Item(selected_house_ID) Is DBNull.Value Then
                    header += main_screen_grid_dt.Rows(i).Item(selected_house_ID)
                End If
                header += ","
            Next
            If main_screen_grid_dt.Rows(i).Item(selected_house_ID) Is DBNull.Value Then
                header += ","
            Else
                header += main_screen_grid_dt.Rows(i).Item(selected_house_ID)
            End If
            My.Computer.FileSystem.WriteAllText(MainScreenFileName, header & vbNewLine, True, encoding)
        End If

        'WRITE HEADER DATA COLLECT STRING
        If AlarmsOnly Then

            ' AlarmStatus and AlarmString are read at i from 1, while AlarmCode is read at i - 1
            ' from 0. Each alarm line repeats the fixed fields of data1. With AlarmCount 0 only
            ' the header line is written.
            For i = 1 To ControllerAlarmData.AlarmCount
                data &= data1 & ControllerAlarmData.AlarmStatus(i).ToString & "," & ControllerAlarmData.AlarmCode(i - 1).ToString & "," & ControllerAlarmData.AlarmString(i).ToString & vbCrLf

            Next
            ' No newline is added here, because every line in data already ends with vbCrLf.
            My.Computer.FileSystem.WriteAllText(AlarmsFileName, data, True, encoding)
        End If

    End Sub
    ''' <summary>
    ''' Returns True only when the file exists and its second line splits on commas into more than
    ''' three fields, meaning a header plus a data row. An empty file, or one without such a row, is
    ''' deleted and gives False. With DeleteExist a passing file is also deleted, but True is still
    ''' returned, so after such a call the file never exists.
    ''' </summary>
    Public Shared Function CSVCollectFileExist(ByVal NameOfFileToCheck As String, Optional ByVal DeleteExist As Boolean = False) As Boolean

        Dim str As String
        If My.Computer.FileSystem.FileExists(NameOfFileToCheck) Then
            Dim objReader As System.IO.StreamReader = IO.File.OpenText(NameOfFileToCheck)

            ' The first ReadLine consumes the header. A file holding only a header passes here,
            ' then the second ReadLine returns Nothing and the file is deleted.
            If IsNothing(objReader.ReadLine()) Then
                objReader.Close()
                My.Computer.FileSystem.DeleteFile(NameOfFileToCheck)
                Return False
            End If
            str = objReader.ReadLine()
            objReader.Close()
            If str Is Nothing OrElse str.Split(",").Length <= 3 Then '<-------------in case not proper header 
                My.Computer.FileSystem.DeleteFile(NameOfFileToCheck)
                Return False
            End If
            If DeleteExist Then My.Computer.FileSystem.DeleteFile(NameOfFileToCheck)
        Else
            Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Returns True when ch is a character Windows forbids in file and folder names. It first shows
    ''' msg plus that character list in a tooltip 5 pixels below con for 10000 ms. Other characters
    ''' return False with nothing shown. msg is ByVal, so the caller's text is unchanged.
    ''' </summary>
    Public Shared Shadows Function CheckFolderCharacter(ByVal ch As Char, ByVal msg As String, ByVal con As Control, ByRef tool_tip As ToolTip) As Boolean
        Select Case ch
            Case "\", "/", ":", "*", "?", Chr(34), "<", ">", "|"
                msg &= "       \ / : * ? " & Chr(34) & " < > | "
                tool_tip.Active = True
                tool_tip.Show(msg, con, 5, con.Height + 5, 10000)
                Return True

            Case Else
                Return False
        End Select
    End Function
    ''' <summary>
    ''' Reports whether value is usable and may replace it, through ByRef, with defualt_value.
    ''' Nothing takes the default (True) or fails. A non-empty value without invalid_val is
    ''' accepted, but a zero gives way to a non-zero default. A value equal to invalid_val takes the
    ''' default or fails. Example: value 0 with default 5 becomes 5 and returns True.
    ''' </summary>
    Public Shared Function has_valid_value(ByRef value As Object, Optional ByVal invalid_val As Object = Nothing, Optional ByVal defualt_value As Object = Nothing) As Boolean
        If value Is Nothing Then
            If Not defualt_value Is Nothing Then
                value = defualt_value
                Return True
            Else
                Return False
            End If
        Else
            If invalid_val Is Nothing And value.ToString <> "" Then
                Try
                    If Not defualt_value Is Nothing Then
                        If Not defualt_value.GetType.IsEnum Then
                            ' Compared as text, so Integer 0 with default 3 is replaced, while
                            ' "0.0" is kept because its text differs from "0".
                            If value.ToString = "0" And defualt_value.ToString <> "0" Then
                                value = defualt_value
                            End If
                        Else
                            ' For an enum default the check goes through Val instead of text, so a
                            ' zero value gives way to an enum default whose number is non-zero.
                            If Val(value) = 0 And Val(defualt_value) <> 0 Then
                                value = defualt_value
                            End If
                        End If
                    End If

                    Return True
                Catch ex As Exception
                    Return False
                End Try
            ElseIf Not invalid_val Is Nothing Then
                ' Late-bound comparison. An empty value is also judged here against invalid_val
                ' rather than in the empty-text branch below.
                If value = invalid_val Then
                    If Not defualt_value Is Nothing Then
                        value = defualt_value
                        Return True
                    Else
                        Return False
                    End If
                Else
                    Return True
                End If
            Else 'invalid_val Is Nothing And value.ToString = ""

                ' Reached for an empty-text value with no invalid_val: it takes defualt_value when
                ' one is given, else the call returns False.
                If value Is Nothing And defualt_value Is Nothing Then
                    Return False
                ElseIf value.ToString = "" And defualt_value Is Nothing Then
                    Return False
                ElseIf value Is Nothing And Not defualt_value Is Nothing Then 'value is nothing suggest that it is not initiate yet, so we can place the default value instead
                    value = defualt_value
                    Return True
                ElseIf value.ToString = "" And Not defualt_value Is Nothing Then
                    value = defualt_value
                    Return True
                ElseIf value = 0 And Not defualt_value Is Nothing Then
                    value = defualt_value
                    Return True
                Else
                    Return False
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Predicate for Array.Find-style searches over Strings. It matches the shared SearchedValue
    ''' ignoring case, so "Fan" matches "FAN". SearchedValue must be set before searching.
    ''' </summary>
    Public Shared Function FindItemInArray(ByVal item As String) As Boolean
        If item Is Nothing Then Return False
        Dim item_type As String = item.GetType.Name
        Select Case item_type
            Case "String"
                If item.ToLower = SearchedValue.ToLower Then
                    Return True
                End If
            Case Else
                If item = SearchedValue Then
                    Return True
                End If
        End Select
        Return False
    End Function
    ''' <summary>
    ''' True when the relay (device) number stands in the layout (PlatinumPro HK_StirFanBase).
    ''' </summary>
    Public Shared Function RelayExist(ByVal layout() As Object, ByVal relay As Object) As Boolean
        Return RelayIndex(layout, relay) >= 0
    End Function
    ''' <summary>
    ''' The position of the relay (device) number in the list, -1 when absent.
    ''' </summary>
    Public Shared Function RelayIndex(ByVal list() As Object, ByVal relay As Object) As Integer
        ' A missing list counts as not found.
        If list Is Nothing Then Return -1
        ' A predicate takes one argument, so the target goes through the shared SearchedValue. It
        ' must be assigned right before FindIndex, and the next search overwrites it.
        SearchedValue = relay
        ' With an Object() list, AddressOf binds to the Object overload below. Example: list {1,
        ' 4, 7} with relay 4 gives 1.
        Return Array.FindIndex(list, AddressOf FindItemInArray)
    End Function
    ''' <summary>
    ''' Dispatches on the runtime type's simple name, so a subclass with another name falls to the
    ''' default case. combo_def matches on grid_row and the farm types on FarmName. House settings
    ''' compare through HouseData.IsEqual, with SearchedValueParams(0) as its second argument, which
    ''' the caller must set too.
    ''' </summary>
    Public Shared Function FindItemInArray(ByVal item As Object) As Boolean
        If item Is Nothing Then Return False
        Dim item_type As String = item.GetType.Name
        Select Case item_type
            Case "String"
                If item.ToLower = SearchedValue.ToLower Then
                    Return True
                End If
            Case "combo_def"
                If CType(item, combo_def).grid_row = SearchedValue Then
                    Return True
                End If
            Case "SiteCollectDefinition"
                If item.FarmName = SearchedValue Then
                    Return True
                End If
            Case "HouseCollectSet"
                If item.HouseData.IsEqual(SearchedValue, SearchedValueParams(0)) Then
                    Return True
                End If
            Case "SaveLoadSettings"
                If item.FarmName = SearchedValue Then
                    Return True
                End If
            Case "HouseSaveAndLoadSetting"
                If item.HouseData.IsEqual(SearchedValue, SearchedValueParams(0)) Then
                    Return True
                End If
            Case Else
                ' Types whose names contain "History" compare only by TableName and never fall
                ' through to the general = test.
                If item_type.Contains("History") Then
                    If item.TableName = SearchedValue Then
                        Return True
                    End If
                    Return False
                Else

                    If item = SearchedValue Then
                        Return True
                    End If
                End If


        End Select
        Return False
    End Function
    ''' <summary>
    ''' Case-insensitive substring match against SearchedValue. Example: "House 12" matches
    ''' SearchedValue "house".
    ''' </summary>
    Public Shared Function FindPartOfItemInArray(ByVal item As String) As Boolean
        If item Is Nothing Then Return False
        Dim item_type As String = item.GetType.Name
        Select Case item_type
            Case "String"

                Return item.ToLower.Contains(SearchedValue.ToLower)
        End Select
        Return False
    End Function
    ''' <summary>
    ''' Post-increment: value 4 returns 4 and leaves 5.
    ''' </summary>
    Public Shared Function increase(ByRef value As Int16) As Int16
        Dim temp As Int16 = value
        value += 1
        Return temp
    End Function
    ''' <summary>
    ''' Post-decrement clamped at min_value. Value 0 with min 0 returns 0 and stays 0; value 3
    ''' returns 3 and leaves 2.
    ''' </summary>
    Public Shared Function decrease(ByRef value As Int16, Optional ByVal min_value As Int16 = 0) As Int16
        Dim temp As Int16 = value
        value -= 1
        If value < min_value Then value = min_value
        Return temp
    End Function
    ''' <summary>
    ''' Returns the old value and doubles the variable: 6 returns 6 and leaves 12.
    ''' </summary>
    Public Shared Function mul2(ByRef value As Int32) As Int32
        Dim temp As Int32 = value
        value *= 2
        Return temp
    End Function
    ''' <summary>
    ''' Estimates byte size as text and needs obj to be a primitive or an array. An array's size is
    ''' element size times length, with the element size found from the CLR type name (Type.Name
    ''' yields Int32, Double and so on). Example: an Int32 array of 10 gives "40". Arrays of
    ''' reference types leave the element size at 0.
    ''' </summary>
    Public Shared Function obj_len(ByVal obj As Object) As String
        Dim Ele_Size As Int32

        Dim Size As Int32
        Dim objType As Type = obj.GetType
        If objType.IsPrimitive Then
            Size = Len(obj)
            Return Size.ToString
        ElseIf objType.IsArray Then
            Select Case objType.GetElementType.Name
                Case "Byte", "SByte"
                    Ele_Size = 1
                Case "Short", "UShort", "Int16", "UInt16"
                    Ele_Size = 2
                Case "Integer", "UInteger", "Int32", "UInt32", "Single"
                    Ele_Size = 4
                Case "Int64", "UInt64", "Long", "ULong", "Double"
                    Ele_Size = 8
                Case Else
                    If objType.GetElementType.IsValueType Then
                        ' Each element is measured with sizeof and the last one's size is kept; an
                        ' empty array gives 0.
                        For i As Integer = 0 To CType(obj, Array).Length - 1
                            Ele_Size = sizeof(CType(obj, Array)(i))
                        Next
                    End If
            End Select
        End If
        Return (Ele_Size * CType(obj, Array).Length)
    End Function
    ''' <summary>
    ''' Sums Len sizes of public instance fields by reflection, recursing into nested and
    ''' class-typed fields and using obj_len for arrays. Primitives and enums return Len directly.
    ''' No padding is added: public Int32, Int16 and a three-byte array give 4 + 2 + 3 = 9. Private
    ''' fields are not counted.
    ''' </summary>
    Public Shared Function [sizeof](ByVal obj As Object) As Integer
        Dim objType As Type = obj.GetType
        Dim SizeField As Int32 = 0
        [sizeof] = 0
        ' An enum counts as its underlying type; its own fields are its members.
        If objType.IsPrimitive OrElse objType.IsEnum Then
            SizeField = Len(obj)
            Return SizeField.ToString
        ElseIf objType.GetFields.Length > 0 Then
            Dim Fields() As System.Reflection.FieldInfo = objType.GetFields(System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.Instance)
            For Each fld As System.Reflection.MemberInfo In Fields
                If fld.GetType.IsPrimitive Then
                    [sizeof] = Len(fld)
                Else
                    If CType(fld, System.Reflection.FieldInfo).FieldType.IsPrimitive Then
                        Dim val As Object = CType(fld, System.Reflection.FieldInfo).GetValue(obj)
                        SizeField = Len(val)
                    ElseIf CType(fld, System.Reflection.FieldInfo).FieldType.IsArray Then
                        Dim val As Object = CType(fld, System.Reflection.FieldInfo).GetValue(obj)
                        ' obj_len returns text, which the assignment converts to Int32.
                        SizeField = obj_len(val)

                    ElseIf CType(fld, System.Reflection.FieldInfo).FieldType.IsNested Then
                        Dim val As Object = CType(fld, System.Reflection.FieldInfo).GetValue(obj)

                        SizeField = sizeof(val)
                    ElseIf CType(fld, System.Reflection.FieldInfo).FieldType.IsAnsiClass Then
                        Dim val As Object = CType(fld, System.Reflection.FieldInfo).GetValue(obj)

                        SizeField = sizeof(val)
                    End If
                End If
                [sizeof] += SizeField
            Next
        End If
    End Function

End Class

''' <summary>
''' The table classes call increase on a counter as a method of it (row_index.increase):
''' the same post-increment as Utilities.increase.
''' </summary>
Public Module IncreaseExtensions
    ''' <summary>
    ''' The receiver is ByRef, so the call advances the variable it is called on: row_index 4
    ''' returns 4 and leaves 5.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function increase(ByRef value As Integer) As Integer
        Dim temp As Integer = value
        value += 1
        Return temp
    End Function
End Module
