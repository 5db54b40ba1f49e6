' Converts collection-interval enum values into numbers or scheduled times, packs and unpacks
' dates held in 16-bit fields, switches bytes and shorts between signed and unsigned forms and hex
' text, and moves, copies or deletes files by wildcard. It also creates and reads XML setting
' files. AddControllerToSettingFile writes one Controller element per controller with attributes
' in a fixed order: ID, Type, House, Major_Version, Minor_Version, Revision_Version. The second
' LoadHouseSettingFromFile overload, CheckSettingSelectedControllerInfo and
' GetControllersListFromXMLSettingFile read those attributes by position, so that order must stay
' the same. Most routines catch exceptions and report them through WriteErrorToFile instead of
' throwing.
Imports System.Xml

Partial Public Class Utilities

    ''' <summary>
    ''' Returns an Object whose type depends on returnFormat: an Integer for SECONDS and MINUTES, a
    ''' Single for HOURS, and a DateTime or Nothing for DATE_AND_TIME. selectTime is only read for
    ''' LAST_COLLECTION_TIME.
    ''' </summary>
    Public Shared Function ConvertCollectTimeResulotion(ByVal TimeIntervals As COLLECT_RESULOTION _
        , ByVal returnFormat As COLLECT_RESULOTION_TIME_FORMAT _
        , ByVal referenceTime As REFERENCE_TIME _
        , Optional ByVal selectTime As DateTime = Nothing) As Object
        Dim res As Object = Nothing
        Dim float_res As Single
        ' Starts at 60 and is multiplied by the interval's minutes, so it holds the interval in
        ' seconds. For _5_MINUTE it becomes 300; SECONDS then returns 300000, MINUTES returns 300
        ' and HOURS returns about 0.0833.
        Dim collec_time As Integer = 60
        Dim current_time As DateTime = Now
        ' Stays 0 when returnFormat matches no case, or when DATE_AND_TIME gets a referenceTime
        ' with no case.
        res = 0 'not supposed to be happend
        Select Case TimeIntervals
            Case COLLECT_RESULOTION._1_MINUTE
                collec_time = collec_time * 1
                ' VB's / operator divides as floating point, so this is about 0.0167 hours, not 0.
                float_res = 1 / 60
            Case COLLECT_RESULOTION._5_MINUTE
                collec_time = collec_time * 5
                float_res = 5 / 60
            Case COLLECT_RESULOTION._10_MINUTE
                collec_time = collec_time * 10
                float_res = 10 / 60
            Case COLLECT_RESULOTION._15_MINUTE
                collec_time = collec_time * 15
                float_res = 15 / 60
            Case COLLECT_RESULOTION._30_MINUTE
                collec_time = collec_time * 30
                float_res = 30 / 60
            Case COLLECT_RESULOTION._1_HOUR
                collec_time = collec_time * 60
                float_res = 60 / 60
            Case COLLECT_RESULOTION._2_HOUR
                collec_time = collec_time * 120
                float_res = 120 / 60
            Case COLLECT_RESULOTION._4_HOUR
                collec_time = collec_time * 240
                float_res = 240 / 60
            Case COLLECT_RESULOTION._8_HOUR
                collec_time = collec_time * 480
                float_res = 480 / 60
            Case COLLECT_RESULOTION._10_HOUR
                collec_time = collec_time * 600
                float_res = 600 / 60
            Case COLLECT_RESULOTION._12_HOUR
                collec_time = collec_time * 720
                float_res = 720 / 60
            Case COLLECT_RESULOTION._24_HOUR
                collec_time = collec_time * 1440
                float_res = 1440 / 60
            Case Else
                ' Any interval value without its own case is treated as 24 hours.
                collec_time = collec_time * 1440
                float_res = 1440 / 60
        End Select

        Select Case returnFormat
            Case COLLECT_RESULOTION_TIME_FORMAT.SECONDS
                res = collec_time * 1000
            Case COLLECT_RESULOTION_TIME_FORMAT.MINUTES
                res = collec_time
            Case COLLECT_RESULOTION_TIME_FORMAT.HOURS
                res = float_res
            Case COLLECT_RESULOTION_TIME_FORMAT.DATE_AND_TIME
                Select Case referenceTime
                    Case REFERENCE_TIME.LAST_COLLECTION_TIME
                        res = Nothing
                        ' For a DateTime, Nothing means the default value, so an omitted
                        ' selectTime gives a result of Nothing instead of a date.
                        If selectTime <> Nothing Then
                            res = DateAdd(DateInterval.Second, collec_time, selectTime)
                        End If

                    Case REFERENCE_TIME.NEXT_DAY
                        ' Adds the interval to today's midnight. For _24_HOUR this gives tomorrow
                        ' at 00:00, and for _1_HOUR it gives today at 01:00.
                        res = DateAdd(DateInterval.Second, collec_time, New DateTime(Now.Year, Now.Month, Now.Day, 0, 0, 0))
                    Case REFERENCE_TIME.NEXT_NOON
                        res = DateAdd(DateInterval.Second, collec_time, New DateTime(Now.Year, Now.Month, Now.Day, 12, 0, 0))
                    Case REFERENCE_TIME.NOW
                        res = DateAdd(DateInterval.Second, collec_time, Now)
                End Select

        End Select

        Return res
    End Function
    ''' <summary>
    ''' Unpacks a date whose low 5 bits are the day, next 4 bits the month, and top 7 bits the years
    ''' after 2000. For example, 10817 gives day 1, month 2 and year 21, which is 1 February 2021. A
    ''' day or month of 0, or a month above 12, makes New Date throw.
    ''' </summary>
    Public Shared Function FromIntToDate(ByRef Num As Short) As Date
        Dim Res As Date
        Dim day As Short = Num And 31
        Dim month As Short = (Num >> 5) And (15)
        Dim year As Short = (Num >> 9) And (127)
        year = year + 2000
        Res = New Date(year, month, day)
        Return Res
    End Function

    ''' <summary>
    ''' Uses the same bit layout as FromIntToDate, but the year field counts from 1980 as in the DOS
    ''' date format. Subtracting 20 and adding 2000 gives 1980 plus the field.
    ''' </summary>
    Public Shared Function FromIntToDate_DosFormat(ByRef Num As Short) As Date
        Dim Res As Date
        Dim day As Short = Num And 31
        Dim month As Short = (Num >> 5) And (15)
        Dim year As Short = (Num >> 9) And (127)
        year = year - 20
        year = year + 2000
        Res = New Date(year, month, day)


        ' Goes through the current culture's short date string and back, so the value has no time
        ' part.
        Return CDate(Res.ToShortDateString)
    End Function

    ''' <summary>
    ''' Splits the value by arithmetic: the year is value divided by 512, the month is the remainder
    ''' divided by 32, and the day is value Mod 32. The year is not offset, so 10817 builds the text
    ''' "1/2/21", which CDate reads using the current culture's day and month order.
    ''' </summary>
    Public Shared Function Convert_UShort_To_Date(ByRef Sign_Data As UInt16) As Date
        Dim day As Byte
        Dim month
        Dim year
        year = Fix(Sign_Data / 512)
        month = Fix(((Sign_Data - (512 * year)) / 32))
        day = Sign_Data Mod 32
        Return CDate(CStr(day) + "/" & month & "/" & year)
    End Function

    ''' <summary>
    ''' Packs a date in the layout FromIntToDate reads: (year-2000)*512 + month*32 + day. 1 February
    ''' 2021 gives 10752+64+1 = 10817. From year 2064 the sum is above 32767, so CShort throws
    ''' OverflowException.
    ''' </summary>
    Public Shared Function Convert_Date_To_Unsign(ByRef Sign_Data As Date) As Int16
        Dim year As Integer
        Dim month As Integer
        Dim day As Integer
        Dim res As Integer

        year = (Sign_Data.Year - 2000) * 512
        month = Sign_Data.Month
        res = month * 32
        day = Sign_Data.Day
        res = month * 32
        day = Sign_Data.Day

        Return CShort(year + res + day)
    End Function
    ''' <summary>
    ''' Packs a date in DOS layout with the year counted from 1980. 1 February 2021 gives
    ''' 41&lt;&lt;9 + 2&lt;&lt;5 + 1 = 20993. From year 2044 the shifted year reaches 32768, so
    ''' CShort overflows.
    ''' </summary>
    Public Shared Function Convert_Date_To_DOS(ByRef Sign_Data As Date) As Int16
        Dim day As Integer
        Dim month As Integer
        Dim year As Integer
        year = (Sign_Data.Year - 2000 + 20) << 9
        month = Sign_Data.Month << 5
        day = Sign_Data.Day

        Return CShort(year + month + day)
    End Function
    ''' <summary>
    ''' Reads a byte as two's complement: values above 128 become value minus 256, so 200 gives -56
    ''' and 255 gives -1. 128 is returned unchanged.
    ''' </summary>
    Public Shared Function UnSign_to_Sign_Byte(ByRef Sign As Byte) As Short
        Dim res As Short
        If Sign = 0 Then Return res
        Dim subtract As Integer = 256
        If Sign > 128 Then
            res = CShort(Sign - subtract)
        Else
            res = Sign
        End If

        Return res
    End Function
    ''' <summary>
    ''' Reverses the byte mapping: a negative value becomes 256 minus its magnitude, so -56 gives
    ''' 200. Math.Abs throws OverflowException for Short.MinValue.
    ''' </summary>
    Public Shared Function Sign_to_Unsign_Byte(ByRef Sign As Short) As Integer
        Dim subtract As Integer = 256
        If Sign < 0 Then
            Dim nsign As Short = Math.Abs(Sign)
            Return subtract - nsign
        End If
        Return Sign
    End Function
    ''' <summary>
    ''' Turns a negative 16-bit value into its unsigned equivalent as 65536 minus its magnitude, so
    ''' -1 gives 65535 and -32768 would fail in Math.Abs.
    ''' </summary>
    Public Shared Function Sign_to_Unsign_Int(ByRef Sign As Short) As Integer
        Dim subtract As Integer = 256 * 256
        If Sign < 0 Then
            Dim nsign As Short = Math.Abs(Sign)
            Return subtract - nsign
        End If
        Return Sign
    End Function
    ''' <summary>
    ''' Reads the text two characters at a time as hex bytes, so "0AFF" gives {&amp;H0A, &amp;HFF}.
    ''' A trailing odd character is ignored. An empty or one-character string returns a single zero
    ''' byte, because the array starts with one element. Non-hex characters make the string-to-Byte
    ''' conversion throw.
    ''' </summary>
    Public Shared Function HexToBytes(ByVal hex_str As String) As Byte()
        Dim bytes_array(0) As Byte
        Dim count As Integer = 0
        For i = 0 To (hex_str.Length - 1) - 1 Step 2
            ' Grows the array by one element for each pair while keeping earlier bytes. Index 0
            ' already exists for the first pair.
            ReDim Preserve bytes_array(count)
            bytes_array(count) = "&H" & hex_str(i) & hex_str(i + 1)
            count = count + 1
        Next
        Return bytes_array
    End Function
    ''' <summary>
    ''' Hex drops leading zeros, so single digits are padded to keep two characters per byte. {10,
    ''' 255} gives "0AFF", which HexToBytes reads back.
    ''' </summary>
    Public Shared Function BytesToHex(ByVal bytes_array() As Byte) As String
        Dim hex_res As String = ""
        Dim tempstr As String
        For i = 0 To bytes_array.Length - 1
            tempstr = Hex(bytes_array(i))
            If Len(tempstr) = 1 Then tempstr = "0" & tempstr
            hex_res = hex_res & tempstr
        Next
        Return hex_res
    End Function
    ''' <summary>
    ''' Treats the array as zero-terminated text: copying stops at the first 0 byte, and each
    ''' earlier byte is turned into a character by Chr. Leading and trailing spaces are trimmed, and
    ''' an empty array gives "".
    ''' </summary>
    Public Shared Function CharsArrayToString(ByVal arr() As Byte) As String
        Dim count As Integer
        Dim res As String = ""
        For count = 0 To arr.Length - 1
            If arr(count) = 0 Then Exit For
            res = res & Chr(arr(count))
        Next
        Return res.Trim
    End Function

    ''' <summary>
    ''' fileType is the wildcard pattern given to GetFiles. destDirectory is joined directly to the
    ''' file name, so it must end with a path separator.
    ''' </summary>
    Public Shared Sub MoveFiles(ByVal srcDirectory As String, ByVal destDirectory As String _
            , ByVal fileType As String _
            , ByVal searchType As Microsoft.VisualBasic.FileIO.SearchOption)
        Try
            For Each baseFileName As String In My.Computer.FileSystem.GetFiles( _
                        srcDirectory, searchType, fileType)
                Dim fi As New IO.FileInfo(baseFileName)
                ' The inner Try logs a file that fails to move and carries on with the rest. The
                ' outer Try covers failures while listing the source directory. Existing targets
                ' are overwritten.
                Try
                    My.Computer.FileSystem.MoveFile(baseFileName, destDirectory + fi.Name, True)
                Catch ex As Exception
                    WriteErrorToFile("Functions", "MoveFiles", 0, 0, ex.ToString, 0, False, "")
                End Try
            Next
        Catch ex As Exception
            WriteErrorToFile("Functions", "MoveFiles", 0, 0, ex.ToString, 0, False, "")
        End Try
    End Sub
    Public Shared Sub CopyFiles(ByVal srcDirectory As String, ByVal destDirectory As String _
            , ByVal fileType As String _
            , ByVal searchType As Microsoft.VisualBasic.FileIO.SearchOption)
        Try
            For Each baseFileName As String In My.Computer.FileSystem.GetFiles( _
                        srcDirectory, searchType, fileType)
                Dim fi As New IO.FileInfo(baseFileName)
                ' Copies without overwriting, so an existing target file throws. Because the Try
                ' covers the whole loop, the first failure stops any remaining copies.
                My.Computer.FileSystem.CopyFile(baseFileName, destDirectory + fi.Name)
            Next
        Catch ex As Exception
            WriteErrorToFile("Functions", "CopyFiles", 0, 0, ex.ToString, 0, False, "")
        End Try
    End Sub
    Public Shared Sub DeleteFiles(ByVal srcDirectory As String, ByVal fileType As String, _
            ByVal searchType As Microsoft.VisualBasic.FileIO.SearchOption)
        Try
            For Each baseFileName As String In My.Computer.FileSystem.GetFiles( _
                        srcDirectory, searchType, fileType)
                Dim fi As New IO.FileInfo(baseFileName)
                ' As in CopyFiles, the first file that cannot be deleted ends the loop and is
                ' logged, and later matches stay in place.
                My.Computer.FileSystem.DeleteFile(baseFileName)
            Next

        Catch ex As Exception
            WriteErrorToFile("Functions", "DeleteFiles", 0, 0, ex.ToString, 0, False, "")
        End Try
    End Sub

    'DirectoryName not include backslash at the end
    Public Shared Sub CreateDirectory(ByVal DirectoryName As String)
        Try
            ' Removes one trailing backslash. An empty string also passes this test, because
            ' LastIndexOf gives -1, and Substring then throws into the Catch.
            If DirectoryName.LastIndexOf("\"c) = DirectoryName.Length - 1 Then
                DirectoryName = DirectoryName.Substring(0, DirectoryName.Length - 1)
            End If
            If Not My.Computer.FileSystem.DirectoryExists(DirectoryName) Then
                My.Computer.FileSystem.CreateDirectory(DirectoryName)
            End If

        Catch ex As Exception
            WriteErrorToFile("Functions", "CreateDirectory", 0, 0, ex.ToString, 0, False, "")
        End Try
    End Sub
    ''' <summary>
    ''' Overwrites file_path with a memoryTables root containing num_of_tables + 1 table elements,
    ''' because the loop bound is inclusive: 3 gives tables 0 to 3. Each table holds Vers, Length
    ''' and Data elements with the text "0". Exceptions are not caught here.
    ''' </summary>
    Public Shared Sub CreatXmlTablesFile(ByVal file_path As String, ByVal num_of_tables As Integer)
        Dim xmlsetting_doc As New XmlDocument

        Dim xmlelements(2) As XmlElement
        Dim xmlTexts(2) As XmlText
        Dim tbl_element As XmlElement

        xmlsetting_doc.LoadXml("<?xml version='1.0' ?>" + "<memoryTables></memoryTables>")
        For i = 0 To num_of_tables
            ' New elements and text nodes are created on every pass. The arrays only hold the
            ' current table's three children.
            tbl_element = xmlsetting_doc.CreateElement("table")
            tbl_element.SetAttribute("tableNum", i.ToString)
            xmlsetting_doc.DocumentElement.AppendChild(tbl_element)

            xmlelements(0) = xmlsetting_doc.CreateElement("Vers")
            xmlelements(1) = xmlsetting_doc.CreateElement("Length")
            xmlelements(2) = xmlsetting_doc.CreateElement("Data")

            xmlTexts(0) = xmlsetting_doc.CreateTextNode("0")
            xmlTexts(1) = xmlsetting_doc.CreateTextNode("0")
            xmlTexts(2) = xmlsetting_doc.CreateTextNode("0")

            tbl_element.AppendChild(xmlelements(0))
            ' LastChild is the element just appended, so each text node goes into its matching
            ' child.
            tbl_element.LastChild.AppendChild(xmlTexts(0))

            tbl_element.AppendChild(xmlelements(1))
            tbl_element.LastChild.AppendChild(xmlTexts(1))

            tbl_element.AppendChild(xmlelements(2))
            tbl_element.LastChild.AppendChild(xmlTexts(2))
        Next
        xmlsetting_doc.Save(file_path)
    End Sub
    Public Shared Function CreateControllerSettingXMLFile(ByVal file_path As String _
                                                          , ByVal farm_name As String) As Boolean

        Try

            Dim xmlsetting_doc As New XmlDocument
            ' SaveDate is stamped in MM_dd_yy form. Farm_Name is set through SetAttribute below so
            ' the name is escaped by the XML library and a Nothing name becomes empty. The root
            ' starts with no Controller children.
            xmlsetting_doc.LoadXml("<?xml version='1.0' ?>" + "<Site_Settings Farm_Name='' SaveDate='" + Format(Now(), "MM_dd_yy") + "'></Site_Settings>")
            xmlsetting_doc.DocumentElement.SetAttribute("Farm_Name", If(farm_name, ""))
            xmlsetting_doc.Save(file_path)
            Return True

        Catch ex As Exception
            WriteErrorToFile("Functions", "CreateControllerSettingXMLFile", 0, 0, ex.ToString, 0, False, "")
            Return False
        End Try
    End Function


    ''' <summary>
    ''' house_setting_data carries either result: on success it is the first Controller whose House
    ''' attribute matches, which is Nothing when none matches yet still returns True; on failure it
    ''' is error text.
    ''' </summary>
    Public Shared Function LoadHouseSettingFromFile(ByVal setting_file As String _
                                                  , ByVal House_number As Integer _
                                                  , ByRef house_setting_data As Object) As Boolean

        Try

            Dim xmlsetting_doc As New XmlDocument
            Dim xmlPath As String
            If Not My.Computer.FileSystem.FileExists(setting_file) Then
                house_setting_data = "File Not Found"
                WriteErrorToFile("Functions", "OpenSettingFile", 0, 0, CStr(house_setting_data & vbTab & setting_file), 0, False, "")
                Return False
            End If

            xmlsetting_doc.Load(setting_file)
            xmlPath = "//Controller[@House='" & House_number & "']"
            house_setting_data = xmlsetting_doc.SelectSingleNode(xmlPath)

            Return True
        Catch ex As Exception
            house_setting_data = ex.ToString
            WriteErrorToFile("Functions", "OpenSettingFile", 0, 0, ex.ToString, 0, False, "")

            Return False
        End Try
    End Function


    ''' <summary>
    ''' Finds the first Controller with a matching House attribute and checks its type and version
    ''' against controller_info. It returns True only when they agree. When no Controller matches,
    ''' it returns False and leaves error_type as the caller passed it.
    ''' </summary>
    Public Shared Function LoadHouseSettingFromFile(ByVal setting_file As String _
                                              , ByVal House_number As Integer _
                                              , ByRef house_setting_data As Object _
                                              , ByVal controller_info As Object _
                                              , Optional ByRef error_type As DOWNLOAD_UPLOAD_SETTING_MESSAGES = DOWNLOAD_UPLOAD_SETTING_MESSAGES.None _
                                              , Optional ByRef src As String = "", Optional ByRef target As String = "") As Boolean

        Try
            Dim xmlsetting_doc As New XmlDocument
            Dim xmlPath As String
            Dim controllers_list As XmlNodeList
            If Not My.Computer.FileSystem.FileExists(setting_file) Then
                error_type = DOWNLOAD_UPLOAD_SETTING_MESSAGES.File_Not_Found
                WriteErrorToFile("Functions", "OpenSettingFile", 0, 0, CStr(error_type.ToString & vbTab & setting_file), 0, False, "")
                Return False
            End If

            xmlsetting_doc.Load(setting_file)
            xmlPath = "//Controller[@House='" & House_number & "']"
            house_setting_data = xmlsetting_doc.SelectSingleNode(xmlPath)
            If Not house_setting_data Is Nothing Then
                xmlPath = "@*"
                ' @* returns the element's attributes in document order, which
                ' CheckSettingSelectedControllerInfo reads by index.
                controllers_list = DirectCast(house_setting_data, XmlElement).SelectNodes(xmlPath)
                error_type = CheckSettingSelectedControllerInfo(controller_info, controllers_list, src, target)
                If error_type <> DOWNLOAD_UPLOAD_SETTING_MESSAGES.None Then
                    Return False
                Else
                    Return True
                End If

            End If

            Return False
        Catch ex As Exception
            error_type = DOWNLOAD_UPLOAD_SETTING_MESSAGES.General_Error
            WriteErrorToFile("Functions", "OpenSettingFile", 0, 0, ex.ToString, 0, False, "")

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads attributes by position in the order AddControllerToSettingFile writes them: index 1 is
    ''' Type, 3 is Major_Version and 4 is Minor_Version. target_controller_info is late-bound. The
    ''' revision is not compared. A lookup that fails, for example with too few attributes, lands in
    ''' the Catch and returns General_Error.
    ''' </summary>
    Private Shared Function CheckSettingSelectedControllerInfo(ByVal target_controller_info As Object, _
        ByVal setting_controller_info As XmlNodeList, _
                    Optional ByRef src As String = "", Optional ByRef target As String = "") As DOWNLOAD_UPLOAD_SETTING_MESSAGES
        Try

            If setting_controller_info(1).InnerText = target_controller_info.ControllerType Then
                'Same controller type
                If setting_controller_info(3).InnerText = target_controller_info.ControllerVersionMajor _
                    And setting_controller_info(4).InnerText = target_controller_info.ControllerVersionMinor _
                Then
                    'Same controller Major. & Minor Versions
                    Return DOWNLOAD_UPLOAD_SETTING_MESSAGES.None
                Else
                    ' For example, a file at 2.5 and a controller at 2.6 set src to "2.5" and
                    ' target to "2.6", for the caller to show.
                    src = setting_controller_info(3).InnerText & "." & setting_controller_info(4).InnerText
                    target = target_controller_info.ControllerVersionMajor & "." & target_controller_info.ControllerVersionMinor
                    Return DOWNLOAD_UPLOAD_SETTING_MESSAGES.Controller_Ver_Mismatch
                End If
            Else
                ' When the types differ, src and target receive the two type values instead of
                ' versions.
                src = setting_controller_info(1).InnerText
                target = target_controller_info.ControllerType
                Return DOWNLOAD_UPLOAD_SETTING_MESSAGES.Controller_Type_Mismatch
            End If
        Catch ex As Exception
            WriteErrorToFile("Functions", "OpenSettingFile", 0, 0, ex.ToString, 0, False, "")

            Return DOWNLOAD_UPLOAD_SETTING_MESSAGES.General_Error
        End Try

    End Function

    ''' <summary>
    ''' Builds the key as Type_ID_Major_Minor_Revision, for example "T_3_2_5_1". A Controller with
    ''' the same key is removed and a new one is appended at the end of the root. Controllers for
    ''' the same House with a different version stay in the file, and LoadHouseSettingFromFile uses
    ''' the first of them in document order.
    ''' </summary>
    Public Shared Function AddControllerToSettingFile(ByVal file_path As String _
     , ByVal controller_info As Object) As Boolean
        Dim XmlDoc As New XmlDocument
        Dim xmlele As XmlElement
        Dim path As String
        Dim ContId As String = ""
        Try
            ContId = ContId & controller_info.ControllerType.ToString & "_"
            ContId += controller_info.ControllerID & "_"
            ContId += controller_info.ControllerVersionMajor & "_"
            ContId += controller_info.ControllerVersionMinor & "_"
            ContId += controller_info.ControllerVersionRevision.ToString

            path = "//Controller[@ID='" & ContId & "']"

            XmlDoc.Load(file_path)
            xmlele = XmlDoc.SelectSingleNode(path)

            If Not xmlele Is Nothing Then
                XmlDoc.DocumentElement.RemoveChild(xmlele)
            End If

            ' The order of these SetAttribute calls fixes the attribute indexes used by
            ' CheckSettingSelectedControllerInfo and GetControllersListFromXMLSettingFile.
            xmlele = XmlDoc.CreateElement("Controller")
            xmlele.SetAttribute("ID", ContId)
            xmlele.SetAttribute("Type", controller_info.ControllerType.ToString)
            xmlele.SetAttribute("House", controller_info.ControllerID)
            xmlele.SetAttribute("Major_Version", controller_info.ControllerVersionMajor)
            xmlele.SetAttribute("Minor_Version", controller_info.ControllerVersionMinor)
            xmlele.SetAttribute("Revision_Version", controller_info.ControllerVersionRevision)

            XmlDoc.DocumentElement.AppendChild(xmlele)
            XmlDoc.Save(file_path)
            Return True


        Catch ex As Exception
            WriteErrorToFile("Functions", "AddControllerToSettingFile", CByte(controller_info.ControllerID), 0, ex.ToString, 0, False, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Adds the House value of every Controller to the caller's list without clearing it first, so
    ''' the same House can be added more than once. Load and parse errors are not caught.
    ''' </summary>
    Public Shared Sub GetControllersListFromXMLSettingFile(ByVal file_path As String, ByRef controllers_list As List(Of Integer))
        Dim xmlsetting_doc As New XmlDocument
        Dim xmlPath As String
        Dim xmlnodelist As XmlNodeList
        Dim field_value As String = ""
        xmlPath = "//Controller"
        xmlsetting_doc.Load(file_path)
        xmlnodelist = xmlsetting_doc.SelectNodes(xmlPath)

        For Each xmlnode As XmlNode In xmlnodelist
            ' Index 2 is House because of the order AddControllerToSettingFile writes attributes.
            ' The string value is converted implicitly to Integer.
            controllers_list.Add(xmlnode.Attributes(2).Value)
        Next
    End Sub

    ''' <summary>Disposes the object when it is disposable and clears the caller's reference.</summary>
    Public Shared Sub DisposeObject(ByRef obj As Object)
        If TypeOf obj Is IDisposable Then DirectCast(obj, IDisposable).Dispose()
        ' The caller's reference is cleared even when the object is not disposable. A Nothing
        ' argument is left as it is.
        obj = Nothing
    End Sub
End Class
