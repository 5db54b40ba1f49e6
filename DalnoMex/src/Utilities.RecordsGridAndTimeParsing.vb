' Shared helpers that turn record structures into table columns and into a stream of values by
' reflection. They register and look up combo rows and named parameters in a grid table, and pick
' the closest existing controller version from a list of version-tagged names. They also merge
' lists and convert between minute counts, packed DOS date/time values and "hh:mm", "hh:mm:ss" and
' month/day/year strings. The only shared state touched is SearchedValue in row_is_combo;
' GetNextValueFromRecord instead relies on the caller carrying LastReturnedFields and
' NextIndexToReturn from one call to the next. GetLastVersionInVersionRange drives
' GetLastVersionPart once per version part, major first, narrowing the candidate list as it goes.
Imports System
Imports System.Management
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports OleDb
Imports System.Runtime.InteropServices
Imports System.Reflection

Partial Public Class Utilities

#Region "  Constants  "

    ''' <summary>
    ''' Returns one value per call from the public fields of objRecord, walking them in GetFields
    ''' order and skipping any already listed in LastReturnedFields, so the caller must keep passing
    ''' the same LastReturnedFields and NextIndexToReturn between calls. A primitive field is
    ''' recorded as "Name," once returned. An array field advances NextIndexToReturn and is recorded
    ''' as its name plus the previous index. valName is left holding the name of the last field
    ''' visited, and Nothing comes back once every field is recorded.
    ''' </summary>
    Public Shared Function GetNextValueFromRecord(ByVal objRecord As Object, ByRef LastReturnedFields As String, ByRef NextIndexToReturn As Integer, ByRef valName As String) _
           As Object
        Dim return_value As Object = Nothing, val As Object, ReturnedFields As String = ""

        For Each fld As FieldInfo In objRecord.GetType.GetFields
            valName = fld.Name
            If fld.FieldType.IsPrimitive Then
                ReturnedFields = fld.Name & ","
                return_value = fld.GetValue((objRecord))
            ElseIf fld.FieldType.IsArray Then
                ' Example with NextIndexToReturn starting at -1 and array field A of length 3:
                ' successive calls record "A-1,", "A0," and "A1," and return A(0), A(1) and A(2).
                ' The last call resets the index to -1, so the next check finds "A-1," and the
                ' array is skipped.
                If Not LastReturnedFields.Contains(fld.Name & NextIndexToReturn.ToString & ",") Then
                    val = (fld.GetValue((objRecord)))
                    If NextIndexToReturn < (CType(val, Array).Length - 1) Then
                        NextIndexToReturn += 1
                        return_value = (CType(val, Array))(NextIndexToReturn)
                        ReturnedFields = fld.Name & (NextIndexToReturn - 1).ToString & ","
                        ' Resetting to -1 lets the next array field start at element 0; the one
                        ' index is shared by all array fields.
                        If NextIndexToReturn + 1 = CType(val, Array).Length Then NextIndexToReturn = -1
                    End If
                End If
            End If

            ' The leading comma stops a name from matching the tail of a longer recorded name,
            ' e.g. ",A0," is not found in ",XA0,".
            If Not ("," & LastReturnedFields).Contains("," & ReturnedFields) Then
                LastReturnedFields &= ReturnedFields
                Return return_value
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Adds one column per primitive field of objRecord and expands array fields into numbered
    ''' columns, so the table mirrors the record layout. Nested member names get NestedTypeName and
    ''' an underscore as prefix. DataColumnCollection.Add throws if a generated name already exists.
    ''' </summary>
    Public Shared Sub AddColumnsFromRecordMembersToDataTable(ByVal objRecord As Object, ByRef EmptyDataTable As DataTable, Optional ByVal NestedTypeName As String = "")
        Dim FieldName As String = ""
        Dim col As DataColumn
        Dim val As Object
        For Each fld As FieldInfo In objRecord.GetType.GetFields
            If fld.FieldType.IsPrimitive Then
                FieldName = fld.Name
                If NestedTypeName <> "" Then FieldName = NestedTypeName & "_" & fld.Name
                ' Columns named GrowthDay or RecordIndex, or whose lowercase name contains "day",
                ' keep the field's own type; every other primitive becomes a String column.
                ' Because the prefix is part of FieldName, a member nested under e.g. "Days_1"
                ' also keeps its type.
                If FieldName <> "GrowthDay" And FieldName <> "RecordIndex" And FieldName.ToLower <> "day" And Not FieldName.ToLower.Contains("day") Then
                    col = New DataColumn(FieldName, Type.GetType("System.String"))
                Else
                    col = New DataColumn(FieldName, fld.FieldType)
                End If
                EmptyDataTable.Columns.Add(col)
            ElseIf fld.FieldType.IsArray Then
                val = (fld.GetValue((objRecord)))
                ' Element 0 decides how the whole array is expanded, so the array must hold at
                ' least one element and that element must not be Nothing.
                If (CType(val, Array))(0).GetType.IsValueType Then
                    'numeric 
                    For i As Integer = 0 To CType(val, Array).Length - 1
                        ' Value-type elements are expanded field by field: array Sensor of two
                        ' structures with field Temp yields Sensor_1_Temp and Sensor_2_Temp. The
                        ' prefix here is built from this field only, so an outer NestedTypeName is
                        ' not carried into deeper levels.
                        FieldName = fld.Name & "_" & (i + 1).ToString
                        AddColumnsFromRecordMembersToDataTable((CType(val, Array)(i)), EmptyDataTable, FieldName)
                    Next
                Else
                    'string
                    For i As Integer = 0 To CType(val, Array).Length - 1
                        ' Other elements, such as strings, get one String column each, numbered
                        ' from 1: Names of length 3 gives Names_1, Names_2 and Names_3.
                        FieldName = fld.Name & "_" & (i + 1).ToString
                        If NestedTypeName <> "" Then FieldName = NestedTypeName & "_" & FieldName
                        col = New DataColumn(FieldName, Type.GetType("System.String"))
                        EmptyDataTable.Columns.Add(col)
                    Next
                End If
            End If
        Next

        objRecord = Nothing
    End Sub
    ''' <summary>
    ''' Builds a combo_def for a combo-box cell at grid row row_in_grid and appends it to
    ''' combo_rows, which is late bound and must expose Count and Insert. Passing -1 for
    ''' num_of_combo_items takes the count from the values of the enum in defined_combo.type, so
    ''' that type, given or default, must be an enum.
    ''' </summary>
    Public Shared Sub define_grid_cell_combo(ByVal row_in_grid As Integer, ByVal num_of_combo_items As Integer, ByVal combo_name As String, ByRef combo_rows As Object, Optional ByVal combo_type As Type = Nothing, Optional ByVal list As Object = Nothing)
        Dim row_index As Integer = 0
        Dim defined_combo As New combo_def

        defined_combo.ItemList = list

        defined_combo.grid_row = row_in_grid
        defined_combo.name = combo_name
        If combo_type IsNot Nothing Then defined_combo.type = combo_type
        If num_of_combo_items = -1 Then num_of_combo_items = [Enum].GetValues(defined_combo.type).Length
        defined_combo.nof_combo_rows = num_of_combo_items
        combo_rows.Insert(combo_rows.Count, defined_combo)
    End Sub
    ''' <summary>
    ''' Finds rows whose Column3 equals param_name and, from the param_index-th match, returns the
    ''' value at ordinal 1 and writes the value at ordinal 3 into param_row_number. With no match
    ''' DefaultValue is returned and param_row_number keeps its incoming value. A param_index at or
    ''' past the match count throws.
    ''' </summary>
    Public Shared Function GetValueFromGridByName(ByVal dg_table As datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0, Optional ByRef param_row_number As Integer = 0, Optional ByVal DefaultValue As Object = Nothing) As Object
        Dim results As DataRow(), ret_val As Object = Nothing

        results = dg_table.GetDataTable.Select("Column3='" & param_name & "'")
        If results.Length = 0 Then
            ret_val = DefaultValue
        Else
            ret_val = results(param_index)(1)
            param_row_number = results(param_index)(3)
        End If

        Return ret_val

    End Function
    ''' <summary>
    ''' Same lookup as GetValueFromGridByName but returns only the ordinal-3 value of the match, or
    ''' DefaultValue when none matches.
    ''' </summary>
    Public Shared Function GetRowNumFromGridByName(ByVal dg_table As datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0, Optional ByVal DefaultValue As Object = Nothing) As Object
        Dim results As DataRow(), ret_val As Object = Nothing

        results = dg_table.GetDataTable.Select("Column3='" & param_name & "'")
        If results.Length = 0 Then
            ret_val = DefaultValue
        Else
            ret_val = results(param_index)(3)
        End If

        Return ret_val

    End Function
    ''' <summary>
    ''' List.Exists passes only the item to FindItemInArray, so the row number is handed over
    ''' through the shared SearchedValue, which must be set before the search.
    ''' </summary>
    Public Shared Function row_is_combo(ByVal row_num As Integer, ByVal combo_rows As List(Of Object)) As Boolean
        SearchedValue = row_num
        If combo_rows.Exists(AddressOf FindItemInArray) Then Return True

        Return False
    End Function
    ''' <summary>
    ''' Resolves one version part against candidate names, reading it as the two characters at the
    ''' offset from VersionPartIndex. When some entry has the requested value, that value is
    ''' returned and the ByRef list is narrowed to those entries plus any too short to hold the
    ''' part. Otherwise it retries with the value minus one, leaving the list unchanged. Example:
    ''' parts 1 and 3 present, request 5: 5 and 4 fail, 3 matches, the list shrinks to the entries
    ''' with 3 and 3 is returned.
    ''' </summary>
    Public Shared Function GetLastVersionPart(ByVal version_part As VersionPart, ByVal version_part_value As Int16, ByRef controller_exist_versions_tables As List(Of String), Optional ByVal get_last As Boolean = False) As Int16
        Dim exist_version As String, occurences As New List(Of String)
        Dim last_SV As Int16 = version_part_value
        Dim sv_index As Byte = VersionPartIndex(version_part)

        ' get_last ignores the requested value and takes the part from the final list entry,
        ' narrowing the list to that entry alone, so the list must not be empty and "last" is the
        ' highest only when the list is in ascending order.
        If get_last Then
            exist_version = controller_exist_versions_tables(controller_exist_versions_tables.Count - 1)
            last_SV = Val(exist_version.Substring(sv_index, 2))
            occurences.Add(controller_exist_versions_tables(controller_exist_versions_tables.Count - 1))
            controller_exist_versions_tables = occurences
            Return last_SV
        End If

        ' A single remaining candidate supplies the part directly, or 0 when it is too short to
        ' contain it.
        If controller_exist_versions_tables.Count = 1 Then
            If sv_index >= controller_exist_versions_tables(0).Length Then
                Return 0
            End If
            last_SV = Val((controller_exist_versions_tables(0)).Substring(sv_index, 2))

            Return last_SV
        End If

        For Each exist_version In controller_exist_versions_tables
            If sv_index >= exist_version.Length Then
                occurences.Add(exist_version)
            Else
                If Val(exist_version.Substring(sv_index, 2)) = version_part_value Then
                    occurences.Add(exist_version)
                End If
            End If

        Next

        If occurences.Count > 0 Then
            controller_exist_versions_tables = occurences
        End If

        ' At value 0 with no match the recursion stops and 0 is returned.
        If occurences.Count = 0 Then
            If version_part_value > 0 Then last_SV = GetLastVersionPart(version_part, version_part_value - 1, controller_exist_versions_tables)
        End If

        Return last_SV

    End Function
    ''' <summary>
    ''' Finds the existing version closest to major.minor.revision and formats it as two-digit parts
    ''' joined by underscores; for example, 2, 7 and 4 give "02_07_04". The list is ByVal, but
    ''' passing it ByRef to GetLastVersionPart replaces this local with each narrowed list, so minor
    ''' is searched only among entries of the chosen major, and so on; the caller's list object is
    ''' not narrowed.
    ''' </summary>
    Public Shared Function GetLastVersionInVersionRange(ByVal version_major As Byte, ByVal version_minor As Byte, ByVal version_revision As Byte, ByVal controller_exist_versions_tables As List(Of String)) As String
        Dim major As Short, minor As Short, search_next_rev As Boolean = False, last_version As String

        major = GetLastVersionPart(VersionPart.ControllerMajor, version_major, controller_exist_versions_tables)
        ' Once a part falls back to a lower value, the requested lower parts no longer apply, so
        ' the next parts take the final entry instead. Example: request 3.5.2 with only majors 1
        ' and 2 present gives major 2, then the minor and revision of the final major-2 entry.
        If major <> version_major Then search_next_rev = True
        version_major = major

        minor = GetLastVersionPart(VersionPart.ControllerMinor, version_minor, controller_exist_versions_tables, search_next_rev)
        If minor <> version_minor Then search_next_rev = True
        version_minor = minor
        version_revision = GetLastVersionPart(VersionPart.ControllerRevision, version_revision, controller_exist_versions_tables, search_next_rev)

        last_version = String.Format("{0:00}", version_major) & "_" & String.Format("{0:00}", version_minor) & "_" & String.Format("{0:00}", version_revision)
        Return last_version
    End Function

    ''' <summary>
    ''' Merges two lists into a union. When B holds more items, the two ByRef variables are swapped,
    ''' so on return TargetLongestA is the longer list. CommonList is set to that same list object,
    ''' so items of the shorter list that are missing are appended in place and TargetLongestA ends
    ''' up holding the union too. An item repeated in the shorter list is added once, since Contains
    ''' sees the growing list.
    ''' </summary>
    Public Shared Sub SetTheLongestList(ByRef TargetLongestA As List(Of Object), ByRef TargetShortedB As List(Of Object), ByRef CommonList As List(Of Object))
        Dim TheLongest As List(Of Object), The_Shorted As List(Of Object), idx As Integer
        If CommonList Is Nothing Then CommonList = New List(Of Object)
        TheLongest = TargetLongestA : The_Shorted = TargetShortedB
        If The_Shorted.Count > TheLongest.Count Then
            'invert longest and shorted
            TheLongest = The_Shorted : The_Shorted = TargetLongestA
            TargetLongestA = TheLongest : TargetShortedB = The_Shorted
        End If
        CommonList = TheLongest
        For idx = 0 To The_Shorted.Count - 1
            If Not TheLongest.Contains(The_Shorted(idx)) Then
                CommonList.Add(The_Shorted(idx))
            End If
        Next
    End Sub
    ''' <summary>
    ''' Works on list copies, so only CommonList receives a result; the two input arrays are left as
    ''' they were, unswapped.
    ''' </summary>
    Public Shared Sub SetTheLongestList(ByRef TargetLongestA() As Object, ByRef TargetShortedB() As Object, ByRef CommonList() As Object)
        Dim A As List(Of Object), B As List(Of Object), C As List(Of Object)
        A = New List(Of Object)(TargetLongestA) : B = New List(Of Object)(TargetShortedB) : C = New List(Of Object)
        SetTheLongestList(A, B, C)
        CommonList = C.ToArray
    End Sub
    ''' <summary>
    ''' Splits both strings on Delimiter, merges them as the list form does and joins the results
    ''' back. Example with "1,2" and "2,3,4": B is longer, so TargetLongestA becomes "2,3,4,1" and
    ''' TargetShortedB "1,2", and the union "2,3,4,1" is appended to whatever CommonList already
    ''' held.
    ''' </summary>
    Public Shared Sub SetTheLongestList(ByRef TargetLongestA As String, ByRef TargetShortedB As String, ByRef CommonList As String, ByVal Delimiter As String)
        Dim A As List(Of Object), B As List(Of Object), C As List(Of Object), item_A As String, item_B As String, item_C As String

        A = New List(Of Object)(TargetLongestA.Split(Delimiter))
        B = New List(Of Object)(TargetShortedB.Split(Delimiter))
        C = New List(Of Object)
        SetTheLongestList(A, B, C)

        TargetLongestA = "" : TargetShortedB = ""
        For Each item_A In A
            If TargetLongestA <> "" Then TargetLongestA &= Delimiter
            TargetLongestA &= item_A
        Next
        For Each item_B In B
            If TargetShortedB <> "" Then TargetShortedB &= Delimiter
            TargetShortedB &= item_B
        Next
        For Each item_C In C
            If CommonList <> "" Then CommonList &= Delimiter
            CommonList &= item_C
        Next

    End Sub
    ''' <summary>
    ''' A current-culture short date pattern containing "m/d" in any case, such as "M/d/yyyy", gives
    ''' "MM/dd/yyyy"; every other pattern, including year-first ones, gives "dd/MM/yyyy".
    ''' </summary>
    Public Shared Function GetGegionalDateFormat() As String
        Dim a As Globalization.DateTimeFormatInfo = Globalization.CultureInfo.CurrentCulture.DateTimeFormat

        If a.ShortDatePattern.ToLower.Contains("m/d") Then
            Return "MM/dd/yyyy"
        End If

        Return "dd/MM/yyyy"
    End Function

    ''' <summary>
    ''' Formats a count of minutes as "hh:mm" with at least two digits per part; Str adds a leading
    ''' space for positive numbers, hence the Trim calls. Example: 135 gives 2 and 15, "02:15";
    ''' hours are not wrapped, so 1500 gives "25:00".
    ''' </summary>
    Public Shared Function FromNumToTime(ByVal Time) As Object
        Dim hh As Integer, mm As Integer
        hh = Time \ 60
        mm = Fix(Time) Mod 60
        Dim hh_str As String
        Dim mm_str As String
        If hh >= 10 Then
            hh_str = Str(hh)
        Else
            hh_str = "0" & Trim(Str(hh))
        End If
        If mm >= 10 Then
            mm_str = Str(mm)
        Else
            mm_str = "0" & Trim(Str(mm))
        End If
        FromNumToTime = Trim(hh_str) & ":" & Trim(mm_str)
    End Function
    ''' <summary>
    ''' Short overload with the same formatting; a Short argument binds here, other types to the
    ''' Object version.
    ''' </summary>
    Public Shared Function FromNumToTime(ByRef Time As Short) As String
        Dim hh As Integer, mm As Integer
        hh = Time \ 60
        mm = Fix(Time) Mod 60
        Dim hh_str As String
        Dim mm_str As String
        If hh >= 10 Then
            hh_str = Str(hh)
        Else
            hh_str = "0" & Trim(Str(hh))
        End If
        If mm >= 10 Then
            mm_str = Str(mm)
        Else
            mm_str = "0" & Trim(Str(mm))
        End If
        FromNumToTime = Trim(hh_str) & ":" & Trim(mm_str)
    End Function

    ''' <summary>
    ''' Unpacks an MS-DOS packed date/time: bits 0-4 hold the seconds field, 5-10 minutes, 11-15
    ''' hours, 16-20 day, 21-24 month and 25-31 years since 1980. It then renders the part chosen by
    ''' part_to_show. Any Date_Part not handled below returns an empty string.
    ''' </summary>
    Public Shared Function FromDosTimeFormatToTime(ByVal Time As Long, ByVal part_to_show As Date_Part) As Object
        Dim date_as_string As String
        Dim Month As Object, Year As Object
        Dim second As Short = Time And &H1F ' 2 seconds
        Dim minute As Short = (Time >> 5) And &H3F
        Dim hour As Short = (Time >> 11) And &H1F
        Dim day As Short = (Time >> 16) And &H1F
        Month = (Time >> 21) And &HF
        Year = ((Time >> 25) And &H7F) + 1980

        Dim sec_str, min_str, hr_str, day_str, month_str As String
        ' Each *_str is "0" for a single-digit value and Nothing otherwise, which concatenates as
        ' empty, giving two-digit fields. Example: low bits &H68A3 give hour 13, minute 5 and
        ' second 3, so FromHourToSeconds yields "13:05:03".
        If second.ToString.Length = 1 Then sec_str = "0"
        If minute.ToString.Length = 1 Then min_str = "0"
        If hour.ToString.Length = 1 Then hr_str = "0"
        If day.ToString.Length = 1 Then day_str = "0"
        If Month.ToString.Length = 1 Then month_str = "0"


        date_as_string = ""
        Select Case part_to_show
            ' This case and the Only_day, Only_Year and MonthYear cases use the raw numbers
            ' without zero padding, and date parts are joined with backslashes.
            Case Date_Part.Date_and_Time : date_as_string = day & "\" & Month & "\" & Year & " " & hour & ":" & minute & ":" & second

            Case Date_Part.Only_date
                ' New Date throws for a month or day of 0, as when Time is 0; the Date is then
                ' turned into a string by implicit conversion.
                Dim Dt As Date = New Date(Year, Month, day)
                date_as_string = Dt

            Case Date_Part.Only_day : date_as_string = day
            Case Date_Part.FromDayToSeconds
                date_as_string = day & " " & hr_str & hour & ":" & min_str & minute & ":" & sec_str & second
            Case Date_Part.FromDayToMinutes
                date_as_string = day & " " & hr_str & hour & ":" & min_str & minute
            Case Date_Part.FromHourToSeconds
                date_as_string = hr_str & hour & ":" & min_str & minute & ":" & sec_str & second
            Case Date_Part.FromHourToMinutes
                date_as_string = hr_str & hour & ":" & min_str & minute

            Case Date_Part.Only_Year : date_as_string = Year

            Case Date_Part.MonthYear
                date_as_string = Month & "\" & Year

        End Select

        Return date_as_string


    End Function
    ''' <summary>
    ''' Same unpacking as above, always returning the padded time as "hh:mm"; &amp;H68A3 gives
    ''' "13:05".
    ''' </summary>
    Public Shared Function FromDosTimeFormatToTime(ByVal Time As Long) As Object
        Dim date_as_string As String
        Dim Month As Object, Year As Object
        Dim second As Short = Time And &H1F ' 2 seconds
        Dim minute As Short = (Time >> 5) And &H3F
        Dim hour As Short = (Time >> 11) And &H1F
        Dim day As Short = (Time >> 16) And &H1F
        Month = (Time >> 21) And &HF
        Year = ((Time >> 25) And &H7F) + 1980

        Dim min_str, hr_str, day_str, month_str As String
        If minute.ToString.Length = 1 Then min_str = "0"
        If hour.ToString.Length = 1 Then hr_str = "0"
        If day.ToString.Length = 1 Then day_str = "0"
        If Month.ToString.Length = 1 Then month_str = "0"


        date_as_string = ""
        date_as_string = hr_str & hour & ":" & min_str & minute

        Return date_as_string


    End Function
    ''' <summary>
    ''' Formats fractional minutes as "hh:mm:ss", the fraction being seconds; hours are not wrapped
    ''' at 24. Any exception, such as an overflow in CInt for a huge value, yields "00:00:00".
    ''' </summary>
    Public Shared Function FromNumToTime_sec(ByRef Time As Single) As String
        ' 00:00:00 - 23:59:59    (24 * 60 * 60)  seconds based

        Try
            Dim hh As Integer, mm As Integer, ss As Integer
            hh = Fix(Time) \ 60
            mm = Time Mod 60

            ' Assigning the Single remainder to an Integer rounds it, so a fraction of 0.5 or more
            ' would push the minute up; subtracting 0.5 first keeps the whole minute. Example
            ' 61.75: hh is 1 and the remainder 1.75 would round to 2, so (61.25 Mod 60) gives 1.
            ' ss is 3705 Mod 60 = 45, giving "01:01:45".
            If Time - Fix(Time) >= 0.5 Then mm = (Time - 0.5) Mod 60
            If mm = 60 Then
                mm = 0
            End If

            ss = CInt(Time * 60) Mod 60
            FromNumToTime_sec = Trim(String.Format("{0:00}", hh)) & ":" & Trim(String.Format("{0:00}", mm)) & ":" & Trim(String.Format("{0:00}", ss))
        Catch ex As Exception
            FromNumToTime_sec = "00:00:00"
        End Try

    End Function
    ''' <summary>
    ''' Reads fixed positions of "hh:mm:ss" (characters 1-2, 4-5 and the last two) back into
    ''' minutes, with seconds as a fraction; "01:01:45" gives 60 + 1 + 0.75 = 61.75. The seconds
    ''' term is dropped when the last two characters read as 0; Val gives 0 for non-numeric text.
    ''' </summary>
    Public Shared Function FromTimeHHMMSS_ToNum(ByRef Time As String) As Single
        If Val(Right(Time, 2)) > 0 Then
            FromTimeHHMMSS_ToNum = Val(Left(Time, 2)) * 60 + Val(Mid(Time, 4, 2)) + Val(Right(Time, 2)) / 60
        Else
            FromTimeHHMMSS_ToNum = Val(Left(Time, 2)) * 60 + Val(Mid(Time, 4, 2))
        End If

    End Function
    ''' <summary>
    ''' Reads the first two and last two characters of "hh:mm" as hours and minutes: "02:15" gives
    ''' 135, the inverse of FromNumToTime.
    ''' </summary>
    Public Shared Function FromTimeToNum(ByRef Time As String) As Short
        FromTimeToNum = Val(Left(Time, 2)) * 60 + Val(Right(Time, 2))
    End Function
    ''' <summary>
    ''' Returns 0 for Nothing, an empty string or any Time_Part not listed. The helpers convert the
    ''' split text to Byte, so a part above 255 or non-numeric text throws.
    ''' </summary>
    Public Shared Function ParseTimeString(ByVal time As String, ByVal time_part As Time_Part) As Byte
        If time Is Nothing Then Return 0
        If time = "" Then Return 0

        Select Case time_part
            Case Time_Part.Hour : Return FromTimeToHour(time)
            Case Time_Part.Minute : Return FromTimeToMinute(time)
            Case Time_Part.Seconds : Return FromTimeToSeconds(time)
        End Select

    End Function
    Public Shared Function FromTimeToHour(ByVal Time As String) As Byte
        FromTimeToHour = (Time.Split(":"))(0)
    End Function
    Public Shared Function FromTimeToMinute(ByVal Time As String) As Byte
        FromTimeToMinute = (Time.Split(":"))(1)
    End Function
    ''' <summary>
    ''' A time without a third field leaves the result at 0.
    ''' </summary>
    Public Shared Function FromTimeToSeconds(ByVal Time As String) As Byte
        If Time.Split(":").Length = 3 Then
            FromTimeToSeconds = (Time.Split(":"))(2)
        End If
    End Function
    ''' <summary>
    ''' Expects month/day/year order, matching the "MM/dd/yyyy" pattern: "07/04/2023" gives month 7,
    ''' day 4 and year 23. Nothing, an empty string or an unlisted part gives 0.
    ''' </summary>
    Public Shared Function ParseDateString(ByVal date_str As String, ByVal date_part As Date_Part) As Byte
        If date_str Is Nothing Then Return 0
        If date_str = "" Then Return 0

        Select Case date_part
            Case Date_Part.Only_Year : Return FromDateToYear(date_str)
            Case Date_Part.Only_Month : Return FromDateToMonth(date_str)
            Case Date_Part.Only_Day_Of_Month : Return FromDateToDay(date_str)
        End Select

    End Function
    Public Shared Function FromDateToMonth(ByVal _Date As String) As Byte
        FromDateToMonth = (_Date.Split("/"))(0)
    End Function
    Public Shared Function FromDateToDay(ByVal _Date As String) As Byte
        FromDateToDay = (_Date.Split("/"))(1)
    End Function
    ''' <summary>
    ''' Only the last two digits of the year are kept, since a four-digit year would not fit in a
    ''' Byte.
    ''' </summary>
    Public Shared Function FromDateToYear(ByVal _Date As String) As Byte
        FromDateToYear = Right((_Date.Split("/"))(2), 2)
    End Function

#End Region

End Class
