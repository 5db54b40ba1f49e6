' Helpers on Utilities that dump a controller byte buffer to XML, format and filter messages for
' the shared LogObj logger, archive an efficiency XML file, render a DataTable as fixed-width
' text, and load language and main-screen parameter lists from comma- or tab-separated files.
' LogObj is created by InitLogger and used by every logging wrapper here, so InitLogger must run
' before them. Two shared flags link EnableDisableSavingMainScreenToBuffer with SaveDBBufferToXml:
' the first sets them, the second clears the one-shot flag after a save. Both file loaders run the
' same sequence: sniff a byte-order mark, read the first record once to choose comma or tab, then
' reopen the file and parse it with that delimiter.
Imports System.IO
Imports System.Text
Imports System.Windows.Forms

Partial Public Class Utilities

    ''' <summary>
    ''' Builds a two-column table (Info, Data) named tableName plus "_" plus index. It holds six
    ''' descriptive rows, a Write_Time row, then one "data" row per buffer byte in order, so a
    ''' 3-byte buffer gives 10 rows.
    ''' </summary>
    Public Shared Sub SaveDBBufferToXml(ByVal buffer() As Byte, ByVal index As ULong, ByVal table_cmd As Integer, ByVal TotalTableDataSize As Integer, ByVal mode As String, ByVal tableName As String, ByVal house As Byte)
        Dim Dt As New DataTable
        Dim dc As DataColumn
        Dim fieldsNamesArr() As String
        Dim fieldsValuesArr() As String
        Dim dr As DataRow
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        ReDim fieldsNamesArr(5)
        fieldsNamesArr(0) = "HouseNumber"
        fieldsNamesArr(1) = "Table_Name"
        fieldsNamesArr(2) = "Table_CMD"
        fieldsNamesArr(3) = "TotalTableDataSize"
        fieldsNamesArr(4) = "Buffer_Length"
        fieldsNamesArr(5) = "Data Direction"

        ' Each value lines up by index with the name above it, and the loop below pairs them, so
        ' both arrays must keep the same length and order.
        ReDim fieldsValuesArr(5)
        fieldsValuesArr(0) = house
        fieldsValuesArr(1) = tableName
        fieldsValuesArr(2) = table_cmd.ToString()
        fieldsValuesArr(3) = TotalTableDataSize.ToString()
        fieldsValuesArr(4) = buffer.Length
        fieldsValuesArr(5) = mode

        Dt.TableName = tableName & "_" & index
        dc = New DataColumn("Info")
        Dt.Columns.Add(dc)
        dc = New DataColumn("Data")
        Dt.Columns.Add(dc)

        For i = 0 To fieldsValuesArr.Length - 1
            dr = Dt.NewRow
            dr(0) = fieldsNamesArr(i)
            dr(1) = fieldsValuesArr(i)
            Dt.Rows.Add(dr)
        Next
        dr = Dt.NewRow
        dr(0) = "Write_Time"
        ' Time of day followed by a colon and the unpadded millisecond, for example "14:03:22:57".
        dr(1) = TimeString & ":" & Now.Millisecond.ToString()
        Dt.Rows.Add(dr)
        For j = 0 To buffer.Length - 1
            dr = Dt.NewRow
            dr(0) = "data"
            dr(1) = buffer(j)
            Dt.Rows.Add(dr)
        Next
        ' WriteXml to a path replaces the file, so only the most recent buffer is kept on disk.
        Dt.WriteXml(LogsFolder & "ControllerDBBuffer.xml")

        ' The update flag is a one-shot request and is cleared after a save. It stays on only
        ' while the keep flag set by EnableDisableSavingMainScreenToBuffer is True.
        If keep_update_buffer_with_main_Screen_data = False Then
            If update_buffer_with_main_Screen_data = True Then
                update_buffer_with_main_Screen_data = False
            End If
        End If
    End Sub


    '*********** LOGGER
    Public Shared Sub InitLogger()
        Dim version As String

        version = [String].Format("{0}.{1}.{2}", My.Application.Info.Version.Major, My.Application.Info.Version.Minor, My.Application.Info.Version.Revision)
        version = [String].Format("{0:00}", My.Application.Info.Version.Major) & [String].Format("{0:00}", My.Application.Info.Version.Minor) & [String].Format("{0:00}", My.Application.Info.Version.Revision)
        ' Major is unpadded while minor and revision are padded to two digits, so version 3.5.7
        ' gives "3.05.07".
        version = [String].Format("{0:0}", My.Application.Info.Version.Major) & "." & [String].Format("{0:00}", My.Application.Info.Version.Minor) & "." & _
            [String].Format("{0:00}", My.Application.Info.Version.Revision)
        ' A positive build number is appended after " Build ".
        If My.Application.Info.Version.Build > 0 Then
            version = version & " " & "Build " & [String].Format("{0:00}", My.Application.Info.Version.Build.ToString)
        End If

        ' The logger receives the product name plus ".Log", the logs folder, an Archive path under
        ' it, the version string and MAX_LOG_FILE_SIZE.
        LogObj = New TeldaRo.cTeldaRo(My.Application.Info.ProductName & ".Log", LogsFolder, LogsFolder & "Archive", version, MAX_LOG_FILE_SIZE)
    End Sub
    Public Shared Sub CloseLogger()
        ' Until InitLogger runs again, the wrappers that catch exceptions write nothing.
        ' StartStopLogger has no Try block, so it raises instead.
        LogObj = Nothing
    End Sub
    Public Shared Sub StartStopLogger(Optional ByVal start_stop As Boolean = True)
        ' The flag changes before the marker is written. The start line is therefore sent with
        ' logging already on, and the stop line with it already off.
        LogObj.ActivateLogger = start_stop
        If start_stop Then
            ' These markers hold 14 asterisks, fewer than the 20 that WriteLoggerFile treats as a
            ' banner, so they still get the "[INFO MSG:]" prefix and the date.
            WriteLoggerFile(, , , , "************** START LOGGER (" & curr_time_mili_resolution() & ") **************")
        Else
            WriteLoggerFile(, , , , "************** STOP LOGGER **************")
        End If
    End Sub
    Public Shared Sub LogApplicationExit(ByVal ButtonOrMenu As String)
        ' Each of these lines holds at least 20 asterisks in a row, so WriteLoggerFile passes it
        ' through unchanged, and write_anyway is True for all three.
        WriteLoggerFile(, , , , vbTab & "*************************************************************************************", , True)
        WriteLoggerFile(, , 0, , _
            vbTab & "********************   APPLICATION EXIT by:" & ButtonOrMenu.ToUpper & _
                    "(" & curr_time_mili_resolution() & ")  ********************", , True)
        WriteLoggerFile(, , , , vbTab & "*************************************************************************************", , True)
    End Sub

    Public Shared Sub EnableDisableSavingMainScreenToBuffer(Optional ByVal enable_disable As Boolean = False)
        ' Enabling sets both flags. Disabling clears only the keep flag, and any pending request
        ' is then cleared by the next SaveDBBufferToXml.
        keep_update_buffer_with_main_Screen_data = enable_disable
        If enable_disable Then update_buffer_with_main_Screen_data = enable_disable
    End Sub

    Public Shared Sub ShowLoggerWindow()
        Try
            ' Any exception is discarded, including the one from a Nothing LogObj, so calling this
            ' before InitLogger has no effect.
            LogObj.ShowLoggerWindow()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A field appears only when given: a non-empty name or a number above 0. The log text always
    ''' appears, and an Integer default of Nothing is 0, so the table is left out by default. Module
    ''' "Comm", function "Send", house 3 and text "timeout" give "[Date: t],[Module:
    ''' Comm],,[Function: Send],,[House: 3],,[timeout],".
    ''' </summary>
    Public Shared Sub WriteErrorToFile(Optional ByVal module_nm As String = "", Optional ByVal func_nm As String = "", Optional ByVal control_num As Byte = 0, Optional ByVal table_number As Integer = Nothing, Optional ByVal log_str As String = "", Optional ByVal attempt As Integer = 0, Optional ByVal ShowMiliSec As Boolean = False, Optional ByVal debugModule As String = "", Optional ByVal WriteToDebugModuleOnly As Boolean = False)
        Dim Msg, TimeStr As String

        Msg = ""
        TimeStr = ""
        If ShowMiliSec Then TimeStr = ":" & Now.Millisecond.ToString()
        Try
            Msg = Msg & "[Date: " & My.Computer.Clock.LocalTime & TimeStr & "]"
            If Not (module_nm = "") Then
                Msg = Msg & ",[Module: " & module_nm & "],"
            End If
            If Not (func_nm = "") Then
                Msg = Msg & ",[Function: " & func_nm & "],"
            End If
            If control_num > 0 Then
                Msg = Msg & ",[House: " & control_num & "],"
            End If
            If table_number > 0 Then
                Msg = Msg & ",[Table: " & table_number & "],"
            End If
            Msg = Msg & ",[" & log_str & "],"
            If attempt > 0 Then
                Msg = Msg & ",[Attempt: " & attempt & "],"
            End If

            ' The debug output comes after the logger call. If LogObj throws, the message reaches
            ' neither place and the exception is discarded.
            LogObj.WriteErrorToFile(Msg, debugModule, WriteToDebugModuleOnly)

            System.Diagnostics.Debug.WriteLine(Msg)

        Catch ex As Exception
        End Try
    End Sub
    Public Shared Sub ResetLog()
        Try
            ' Uses the same discard pattern as ShowLoggerWindow, so it does nothing while LogObj
            ' is Nothing.
            LogObj.ResetLogger()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Copies EfficeincyDB.xml from CyroTix_History under the application folder into
    ''' Archive_Mellemex, creating that folder on first use. Nothing is copied when the source file
    ''' is absent. File system exceptions are not caught and reach the caller.
    ''' </summary>
    Public Shared Sub SaveDataForMellemex()
        Dim mellemex_path As String
        Dim FileDirectory As IO.DirectoryInfo
        Dim FilesInArchive() As IO.FileInfo

        mellemex_path = My.Application.Info.DirectoryPath & "\CyroTix_History\Archive_Mellemex"
        If Not My.Computer.FileSystem.DirectoryExists(mellemex_path) Then
            My.Computer.FileSystem.CreateDirectory(mellemex_path)
        End If
        FileDirectory = New IO.DirectoryInfo(mellemex_path)

        FilesInArchive = FileDirectory.GetFiles("*.xml")
        If IO.File.Exists(My.Application.Info.DirectoryPath & "\CyroTix_History\EfficeincyDB.xml") Then
            ' The archive number is the count of .xml files already there plus one. With 3 files
            ' the copy is EfficeincyDB_4.xml. If that name already exists, the number is raised
            ' until a free name is found.
            Dim archive_index As Integer = FilesInArchive.Length + 1
            While IO.File.Exists(mellemex_path & "\EfficeincyDB_" & archive_index.ToString & ".xml")
                archive_index = archive_index + 1
            End While
            My.Computer.FileSystem.CopyFile(My.Application.Info.DirectoryPath & "\CyroTix_History\EfficeincyDB.xml", mellemex_path & "\EfficeincyDB_" & archive_index.ToString & ".xml")
        End If
    End Sub

    ''' <summary>
    ''' Messages are filtered out before formatting. Table 2 is always dropped, whether given by
    ''' number or as " table 2 " with spaces on both sides in the lowercased text, so "table 21"
    ''' still passes. Table 121 and SerialComm_PinChanged messages are dropped unless their show
    ''' flags are set.
    ''' </summary>
    Public Shared Sub WriteLoggerFile(Optional ByVal module_nm As String = "", Optional ByVal func_nm As String = "", Optional ByVal control_num As Byte = 0, Optional ByVal table_number As Integer = 0, _
                          Optional ByVal log_str As String = "", Optional ByVal attempt As Integer = 0, Optional ByVal write_anyway As Boolean = False, Optional ByVal ShowMiliSec As Boolean = False, Optional ByVal debugModule As String = "", _
                          Optional ByVal WriteToDebugModuleOnly As Boolean = False, Optional ByVal EmphasisMsg As Boolean = False)
        Dim Msg, TimeStr As String

        If table_number = 2 Or log_str.ToLower.Contains(" table 2 ") Then Exit Sub
        If (Not show_main_screen_data_transportion_in_logger) AndAlso ((table_number = 121) Or (log_str.ToLower.Contains(" table 121 "))) Then Exit Sub
        If (Not show_serial_comm_event_handler_in_logger) AndAlso (func_nm.Contains("SerialComm_PinChanged")) Then Exit Sub

        ' A typical result is "[INFO MSG:] [Date: t],[Module: Comm],[Table: 5], text,[Attempt:
        ' 2]". Unlike WriteErrorToFile, the log text is not put in brackets.
        Msg = "[INFO MSG:] "
        TimeStr = ""
        If ShowMiliSec Then TimeStr = ":" & Now.Millisecond.ToString()
        Try
            ' A log text with 20 asterisks in a row is a banner. It replaces the whole message,
            ' dropping the prefix, the date and every field.
            If Not log_str.Contains("********************") Then
                Msg = Msg & "[Date: " & My.Computer.Clock.LocalTime & TimeStr & "]"
                If Not (module_nm = "") Then
                    Msg = Msg & ",[Module: " & module_nm & "]"
                End If
                If Not (func_nm = "") Then
                    Msg = Msg & ",[Function: " & func_nm & "]"
                End If
                If control_num > 0 Then
                    Msg = Msg & ",[House: " & control_num & "]"
                End If
                If table_number > 0 Then
                    Msg = Msg & ",[Table: " & IIf(table_number = 0, "", table_number) & "]"
                End If
                Msg = Msg & ", " & log_str
                If attempt > 0 Then
                    Msg = Msg & ",[Attempt: " & attempt & "]"
                End If
            Else
                Msg = log_str
            End If

            If EmphasisMsg Then
                Dim star_str As String = "**************************************************************************************"
                ' The result is newline, tab, star line, newline, tab, message, newline, tab, star
                ' line, newline, so the message sits between two star lines.
                Msg = String.Format("{0}{1}{2}{0}{1}{3}{0}{1}{2}{0}", vbCrLf, vbTab, star_str, Msg)
            End If

            ' write_anyway, debugModule and WriteToDebugModuleOnly go to LogObj unchanged.
            LogObj.WriteLoggerFile(Msg, write_anyway, debugModule, WriteToDebugModuleOnly)

            System.Diagnostics.Debug.WriteLine(Msg)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Every column gets the same width W, the longest column name plus 6, and names and values are
    ''' centred in it. With columns "Id" and "Temp", W is 10, and the header becomes "    Id    |
    ''' Temp   ".
    ''' </summary>
    Public Shared Sub ConvertFastHistoryDBTableToString(ByVal tbl As DataTable, ByRef tbl_str As String, Optional ByVal col_seperator As Char = "|"c)
        Dim i As Integer
        Dim LongestColNmSize As Int16 = 0
        Dim CurrColStr As String = ""
        Dim CurrRowStr As String
        Dim tmpRowStr As String = ""
        Dim NumOfMissingSpaces As Integer
        Dim start_spaces As String = ""
        Dim end_spaces As String = ""
        Dim spaces_reminder_Count As Integer
        Dim j As Int16
        Dim spcs As String = ""

        tbl_str = ""
        LongestColNmSize = CalcLongestColumnNameSize(tbl.Columns)

        'add 3 spaces to each side of the longest name column
        LongestColNmSize = LongestColNmSize + 6

        For i = 0 To tbl.Columns.Count - 1
            NumOfMissingSpaces = LongestColNmSize - tbl.Columns(i).ColumnName.Length
            GetStartAndEndColumnSpace(NumOfMissingSpaces, start_spaces, end_spaces)
            CurrColStr = start_spaces & tbl.Columns(i).ColumnName & end_spaces
            If Not (tmpRowStr = "") Then
                tmpRowStr = tmpRowStr & col_seperator
            End If
            tmpRowStr = tmpRowStr & CurrColStr
        Next
        tbl_str = tbl_str & tmpRowStr & vbCrLf

        tmpRowStr = ""
        ' There is one "=" for each character already in tbl_str, which is the header plus its
        ' CRLF, so the rule is two longer than the header. With the example header of 21
        ' characters, the rule has 23. spcs keeps the same string to close the table.
        For j = 0 To tbl_str.Length - 1
            tmpRowStr = tmpRowStr & "="
            spcs = spcs & "="
        Next
        tbl_str = tbl_str & tmpRowStr & vbCrLf

        For i = 0 To tbl.Rows.Count - 1
            tmpRowStr = ""
            For j = 0 To tbl.Columns.Count - 1
                ' DBNull and empty cells become W spaces, so later columns stay aligned.
                If Not (tbl.Rows(i)(j) Is DBNull.Value) Then
                    If Not (tbl.Rows(i)(j).ToString = "") Then
                        NumOfMissingSpaces = LongestColNmSize - tbl.Rows(i)(j).ToString.Length
                        start_spaces = ""
                        end_spaces = ""
                        ' Fewer than 6 spare places means the value is longer than the longest
                        ' column name. It is cut to that length and padded with 3 spaces on each
                        ' side: with W of 10, "123456" becomes "   1234   ".
                        If NumOfMissingSpaces < 6 Then
                            CurrRowStr = "   " & tbl.Rows(i)(j).ToString.Substring(0, LongestColNmSize - 6) & "   "
                        Else
                            ' A value that fits is centred: "7" with W of 10 has 9 spare places,
                            ' giving 5 spaces before it and 4 after.
                            GetStartAndEndColumnSpace(NumOfMissingSpaces, start_spaces, end_spaces)
                            CurrRowStr = start_spaces & tbl.Rows(i)(j).ToString & end_spaces
                        End If
                    Else
                        CurrRowStr = ""
                        For spaces_reminder_Count = 1 To LongestColNmSize
                            CurrRowStr = CurrRowStr & " "
                        Next
                    End If
                Else
                    CurrRowStr = ""
                    For spaces_reminder_Count = 1 To LongestColNmSize
                        CurrRowStr = CurrRowStr & " "
                    Next
                End If
                If Not (tmpRowStr = "") Then
                    tmpRowStr = tmpRowStr & col_seperator
                End If
                tmpRowStr = tmpRowStr & CurrRowStr
            Next
            tbl_str = tbl_str & tmpRowStr & vbCrLf
        Next
        tbl_str = tbl_str & spcs & vbCrLf & vbCrLf
    End Sub
    ''' <summary>
    ''' Splits the padding evenly and puts an odd extra space on the start side: 7 gives 4 before
    ''' and 3 after. The callers here always pass at least 6.
    ''' </summary>
    Public Shared Sub GetStartAndEndColumnSpace(ByVal TotalSpaceLength As Integer, ByRef start_spaces As String, ByRef end_spaces As String)
        Dim i As Integer
        start_spaces = ""
        end_spaces = ""
        If TotalSpaceLength Mod 2 = 0 Then
            For i = 1 To TotalSpaceLength / 2
                start_spaces = start_spaces & " "
                end_spaces = end_spaces & " "
            Next
        Else
            For i = 1 To Fix(TotalSpaceLength / 2)
                start_spaces = start_spaces & " "
                end_spaces = end_spaces & " "
            Next
            start_spaces = start_spaces & " "
        End If
    End Sub
    ''' <summary>
    ''' Returns 0 when there are no columns, which makes W equal 6 in
    ''' ConvertFastHistoryDBTableToString.
    ''' </summary>
    Private Shared Function CalcLongestColumnNameSize(ByVal Cols As DataColumnCollection) As Integer
        Dim i As Integer
        Dim LongestColNmSize As Int16 = 0

        For i = 0 To Cols.Count - 1
            If Cols(i).ColumnName.Length > LongestColNmSize Then
                LongestColNmSize = Cols(i).ColumnName.Length
            End If
        Next
        Return LongestColNmSize
    End Function

    ''' <summary>
    ''' A missing file, a file without commas or tabs, or a bad row yields an empty or partial
    ''' collection and a message box, never an exception from the row loop. The first record is a
    ''' header and is skipped.
    ''' </summary>
    Public Shared Function Load_International_Msg(ByVal index_lng As Lang, ByVal file_path As String, Optional ByVal msg_box As Object = Nothing) As LanguageCollection
        Dim new_item As ControllerLanguage
        Dim new_Language As New LanguageCollection

        Dim Delimiter As String = ","
        Dim file_encoding As Encoding = Encoding.Default
        Dim sr As FileStream
        ' A missing file shows the message and returns an empty collection before the file is
        ' opened.
        If Not My.Computer.FileSystem.FileExists(file_path) Then
            MessageBox.Show("Could not find a language file.")
            Return new_Language
        End If
        sr = New FileStream(file_path, FileMode.Open, FileAccess.Read)
        ' Any of the four marks listed below selects Encoding.Unicode, whichever it is. Anything
        ' else, including a file with no mark, uses Encoding.Default.
        If sr.CanSeek Then
            Dim start_buffer(4) As Byte
            sr.Read(start_buffer, 0, 4)
            ' EF BB BF UTF-8
            ' FF FE UTF-16, little endian
            ' FE FF UTF-16, big endian
            ' 00 00 FE FF UTF-32, big-endian
            If ((start_buffer(0) = &HEF) And (start_buffer(1) = &HBB) And (start_buffer(2) = &HBF)) Or _
                ((start_buffer(0) = &HFF) And (start_buffer(1) = &HFE)) Or _
                ((start_buffer(0) = &HFE) And (start_buffer(1) = &HFF)) Or _
                ((start_buffer(0) = &H0) And (start_buffer(1) = &H0) And (start_buffer(2) = &HFE) And (start_buffer(3) = &HFF)) Then
                file_encoding = Encoding.Unicode
            Else
                file_encoding = Encoding.Default
            End If

        End If
        ' The probe stream is closed before parsing because each TextFieldParser opens the file
        ' itself.
        sr.Close()

        ' This first pass reads only the first record with commas. A single field means that
        ' record has no comma, so tab is chosen instead.
        Using MyCsvFileReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(file_path, file_encoding)
            ' Set the delimiter we use.
            MyCsvFileReader.SetDelimiters(Delimiter)
            Dim currentRow As String()
            currentRow = MyCsvFileReader.ReadFields()
            'maybe it is Tab delimeted file
            If (currentRow.Length = 1) Then
                Delimiter = vbTab
            End If
        End Using


        new_Language.RemoveAll()
        Dim FoundParameterFile As Boolean
        FoundParameterFile = My.Computer.FileSystem.FileExists(file_path)
        If FoundParameterFile = True Then
            ' The second pass parses with the chosen delimiter and reads the header again before
            ' the loop.
            Using MyCsvFileReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(file_path, file_encoding)
                ' Set the delimiter we use.
                MyCsvFileReader.SetDelimiters(Delimiter)
                Dim currentRow As String()
                currentRow = MyCsvFileReader.ReadFields()
                ' One field even with the chosen delimiter means neither comma nor tab splits the
                ' header, so the empty collection is returned.
                If (currentRow.Length = 1) Then
                    MessageBox.Show("There is a delimiter problem in the file")
                    Return new_Language
                End If
                ' Loop through fields in file.
                ' If any line is corrupt, an exception will be thrown.
                Do Until MyCsvFileReader.EndOfData
                    Try
                        currentRow = MyCsvFileReader.ReadFields()
                        new_item = New ControllerLanguage(index_lng)
                        new_item.key = currentRow(0)
                        new_item.DisplayedLanguage = index_lng

                        ' Adds one string per name in the Lang enum, starting with field 0, the
                        ' key itself. With three names, fields 0 to 2 are stored. A shorter row
                        ' throws, the Catch discards it, and the item is never added.
                        For i As Integer = 0 To [Enum].GetNames(new_item.DisplayedLanguage.GetType()).Length - 1
                            new_item.KeyLanguagesStr.Add(currentRow(i))
                        Next
                        ' A rejected key shows a message box for that row and reading continues.
                        If new_Language.Add(new_item, currentRow(0)) = False Then
                            MessageBox.Show("Duplicate key value found in language File")
                        End If
                    Catch ex As Exception
                    End Try
                Loop
            End Using
        Else
            MessageBox.Show("Could not find a language file.")
        End If
        Return new_Language

    End Function

    ''' <summary>
    ''' Reads rows between a "MainScreenStart" row and a "MainScreenEnd" row and appends one
    ''' definition and its name per row, with IndexInGrid counting from 0. For the rows
    ''' "MainScreenStart", "T1,Temp", "T2,Hum", "MainScreenEnd", it adds Temp at 0 and Hum at 1.
    ''' </summary>
    Public Shared Sub LoadControllerMainScreenParameterFromCSVFile(ByVal file_path As String, ByRef ListOfParametersDefinition As List(Of Object), ByVal ParameterDefinition As MainScreenParameterExtendDefinition, ByRef ListOfParametersNames As List(Of String))
        Dim Delimiter As String = ","
        Dim file_encoding As Encoding = Encoding.Default
        Dim currentRow As String()
        Dim sr As FileStream
        Dim FoundParameterFile As Boolean
        Dim IsMainParametersZoneStarted As Boolean = False
        Dim currentParameterIndex As Integer = 0

        ' Unlike Load_International_Msg, this checks nothing first, so a missing file raises from
        ' the FileStream constructor before the FileExists test below. FileShare.Read lets other
        ' readers open the file meanwhile.
        sr = New FileStream(file_path, FileMode.Open, FileAccess.Read, FileShare.Read)
        If sr.CanSeek Then
            Dim start_buffer(4) As Byte
            sr.Read(start_buffer, 0, 4)
            ' EF BB BF UTF-8
            ' FF FE UTF-16, little endian
            ' FE FF UTF-16, big endian
            ' 00 00 FE FF UTF-32, big-endian
            If ((start_buffer(0) = &HEF) And (start_buffer(1) = &HBB) And (start_buffer(2) = &HBF)) Or _
                ((start_buffer(0) = &HFF) And (start_buffer(1) = &HFE)) Or _
                ((start_buffer(0) = &HFE) And (start_buffer(1) = &HFF)) Or _
                ((start_buffer(0) = &H0) And (start_buffer(1) = &H0) And (start_buffer(2) = &HFE) And (start_buffer(3) = &HFF)) Then
                file_encoding = Encoding.Unicode
            Else
                file_encoding = Encoding.Default
            End If

        End If
        sr.Close()

        Using MyCsvFileReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(file_path, file_encoding)
            ' Set the delimiter we use.
            MyCsvFileReader.SetDelimiters(Delimiter)
            currentRow = MyCsvFileReader.ReadFields()
            'maybe it is Tab delimeted file
            If (currentRow.Length = 1) Then
                Delimiter = vbTab
            End If
        End Using

        FoundParameterFile = My.Computer.FileSystem.FileExists(file_path)
        If FoundParameterFile = True Then
            Using MyCsvFileReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(file_path, file_encoding)
                ' Set the delimiter we use.
                MyCsvFileReader.SetDelimiters(Delimiter)
                currentRow = MyCsvFileReader.ReadFields()
                If (currentRow.Length = 1) Then
                    MessageBox.Show("There is a delimiter problem in the file")
                    Exit Sub
                End If
                ' Loop through fields in file.
                ' If any line is corrupt, an exception will be thrown.
                Do Until MyCsvFileReader.EndOfData
                    Try
                        currentRow = MyCsvFileReader.ReadFields()
                        ' The end marker is tested before the start marker, so an end row before
                        ' any start row stops reading with nothing added. Without an end row,
                        ' reading runs to the end of the file.
                        If currentRow(0) = "MainScreenEnd" Then Exit Sub
                        If IsMainParametersZoneStarted Then

                            ' A row with only one field fails at the name and is skipped. Its
                            ' index is not used, though Key has already been set.
                            ParameterDefinition.Key = currentRow(0)
                            ParameterDefinition.Name = currentRow(1)
                            ParameterDefinition.DisplayStatus = True
                            ParameterDefinition.IndexInGrid = currentParameterIndex
                            currentParameterIndex = currentParameterIndex + 1
                            ListOfParametersDefinition.Add(ParameterDefinition)
                            ListOfParametersNames.Add(ParameterDefinition.Name)
                        End If
                        ' The flag is set after the zone check, so the start row itself is never
                        ' added.
                        If currentRow(0) = "MainScreenStart" Then IsMainParametersZoneStarted = True
                    Catch ex As Exception
                    End Try
                Loop
            End Using
        Else
        End If

    End Sub

    ''' <summary>
    ''' Reads 4 bytes from the stream's current position and advances it. Returns Encoding.Unicode
    ''' for any listed mark; otherwise Encoding is never assigned and the function returns Nothing.
    ''' </summary>
    Private Shared Function SetFileEncoding(ByVal [file] As System.IO.FileStream) As System.Text.Encoding
        Dim Encoding As System.Text.Encoding

        Dim start_buffer(4) As Byte
        [file].Read(start_buffer, 0, 4)
        ' EF BB BF UTF-8
        ' FF FE UTF-16, little endian
        ' FE FF UTF-16, big endian
        ' 00 00 FE FF UTF-32, big-endian
        If ((start_buffer(0) = &HEF) And (start_buffer(1) = &HBB) And (start_buffer(2) = &HBF)) Or _
            ((start_buffer(0) = &HFF) And (start_buffer(1) = &HFE)) Or _
            ((start_buffer(0) = &HFE) And (start_buffer(1) = &HFF)) Or _
            ((start_buffer(0) = &H0) And (start_buffer(1) = &H0) And (start_buffer(2) = &HFE) And (start_buffer(3) = &HFF)) Then
            Encoding = System.Text.Encoding.Unicode
        End If
        Return Encoding
    End Function

End Class
