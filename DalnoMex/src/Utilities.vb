' Records controller data in the shared DataSet DEMO_Data and in ControllerBuffer.xml in the logs
' folder, then reads it back to answer demo-mode queries. LoadDemoData fills DEMO_Data from that
' file once and archives a timestamped copy. DemoSiteInfo then turns each SiteInfo row into an
' entry of DemoFoundHouses, the list that the count, template, version and lookup functions
' search. WriteControllerInfoForDemo and the three SaveBufferToXml overloads add tables to the
' same DataSet and rewrite the whole file; each buffer is stored as a two-column Info/Data table
' of header rows, a write time and one row per byte. History_cnt and the main-screen flags are
' shared across calls, so name suffixes and skipping depend on earlier saves. The second Partial
' Class block declares Win32 cursor functions and system cursor IDs.
Imports System.Xml
Imports System.Drawing
Imports Microsoft.VisualBasic.ApplicationServices

Partial Public Class Utilities

    Public Shared LoggerActive As Boolean = False
#Region "Private members"
    Private Const MAX_LOG_FILE_SIZE As Long = 5000000 ' 5 Megabyte
    ''' <summary>
    ''' Built by plain concatenation, so the log file name is modConsts.LogsFolder followed directly
    ''' by the product name and .Log.
    ''' </summary>
    Private Shared LoggerFileName As String = modConsts.LogsFolder & My.Application.Info.ProductName & ".Log"
    Private Shared Archive As String = modConsts.LogsFolder & "\Archive"
    Private Shared LogObj As TeldaRo.cTeldaRo

#End Region

    Public Shared SearchedValue As Object
    Public Shared SearchedValueParams As List(Of Object) = New List(Of Object)
    ''' <summary>
    ''' Use this property wheter the main screen values transportaion should appear in the logger.
    ''' </summary>
    Public Shared show_main_screen_data_transportion_in_logger As Boolean
    Public Shared show_serial_comm_event_handler_in_logger As Boolean
    ''' <summary>
    ''' Set by EnableDisableSavingControllerBuffer and reported by SaveControllerBuffer; the
    ''' SaveBufferToXml overloads in this file do not check it themselves.
    ''' </summary>
    Private Shared save_controller_buffer As Boolean = False
    ''' <summary>
    ''' Maintains the controllers tables read values in a XML file.
    ''' </summary>
    Public Shared DEMO_Data As DataSet = New DataSet
    ''' <summary>
    ''' While True, command 121 (and also 5 in the first overload) is saved; after any save the
    ''' overloads clear it when keep_update_buffer_with_main_Screen_data is False, so later
    ''' main-screen commands are skipped.
    ''' </summary>
    Private Shared update_buffer_with_main_Screen_data As Boolean = True
    Private Shared keep_update_buffer_with_main_Screen_data As Boolean = True
    ''' <summary>
    ''' Suffix counter for repeated table names, shared by the first and third SaveBufferToXml
    ''' overloads and not reset anywhere in this file; starting at 1 means the first repeat gets _1.
    ''' </summary>
    Private Shared History_cnt As UInt32 = 1
    Private Shared VersionPartIndex() As Byte = {0, 2, 4}
    ''' <summary>
    ''' Filled by DemoSiteInfo from the SiteInfo table; the demo lookup functions read this list
    ''' rather than DEMO_Data, so LoadDemoData has to run before they return anything.
    ''' </summary>
    Private Shared DemoFoundHouses As List(Of ControllerInfoForDemo) = New List(Of ControllerInfoForDemo)
    Public Shared DemoControllerType As ControllerType = ControllerType.NONE
    Public Shared InDemoMode As Boolean = False
    Public Shared ALL_PLATINUMS As List(Of ControllerType) = New List(Of ControllerType)(New ControllerType() {ControllerType.PLATINUM_PLUS})
    Public Shared ALL_AC As LinkedList(Of ControllerType) = New LinkedList(Of ControllerType)(New ControllerType() {ControllerType.AC2000_BREEDER, ControllerType.AC2000_BREEDER, ControllerType.AC2000_BROILER, ControllerType.AC2000_HP_BROILER, ControllerType.AC2000_PLUS_BREEDER, ControllerType.AC2000_PLUS_BROILER})
    ''' <summary>
    ''' Returns True when loading succeeded or was not needed; any exception is passed to
    ''' WriteErrorToFile and the result is False.
    ''' </summary>
    Public Shared Function LoadDemoData() As Boolean

        Try
            ' The file is read only while DEMO_Data has no tables, so repeated calls neither
            ' reload it nor duplicate its rows.
            If Utilities.DEMO_Data.Tables.Count = 0 Then

                Utilities.DEMO_Data.Clear()
                ' Without the file DEMO_Data stays empty; DemoSiteInfo then finds no SiteInfo
                ' table, the access on Nothing throws, and the method returns False.
                If My.Computer.FileSystem.FileExists(modConsts.LogsFolder & "ControllerBuffer.xml") Then
                    Utilities.DEMO_Data.ReadXml(modConsts.LogsFolder & "ControllerBuffer.xml")
                    ' The archive copy's name carries the current time as
                    ' month_day_year_hour_minute_second; CopyFile without overwrite throws if two
                    ' loads fall within the same second.
                    My.Computer.FileSystem.CopyFile(modConsts.LogsFolder & "ControllerBuffer.xml", modConsts.LogsFolder & "Archive\ControllerBuffer_" & Format(Now, "MM_dd_yy_HH_mm_ss") & ".xml")
                End If

                DemoSiteInfo()
            Else
                ' DemoSiteInfo appends without clearing, so when tables are already present the
                ' list is filled only while it is still empty.
                If Utilities.DemoFoundHouses.Count = 0 Then
                    DemoSiteInfo()
                End If
            End If
            Return True
        Catch ex As Exception
            WriteErrorToFile("Functions", "LoadDemoData", 0, 0, ex.ToString, 0, False, "")
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Adds a SiteInfo row for controller_info unless one with the same number, type and controller
    ''' version exists; rowAdded reports which happened, and the file is written only when a row was
    ''' added and updatefile is True.
    ''' </summary>
    Public Shared Sub WriteControllerInfoForDemo(ByVal controller_info As ControllerInfoForDemo, Optional ByVal updatefile As Boolean = True, Optional ByRef rowAdded As Boolean = False)
        ' Loads the stored file first so that the duplicate check also sees rows saved in earlier
        ' sessions.
        Utilities.LoadDemoData()

        ' Columns are created without a DataType, so they hold strings; FarmName, FarmID and
        ' ControllerProtocolVersion are not filled by this method.
        If Not Utilities.DEMO_Data.Tables.Contains("SiteInfo") Then
            Dim dt As DataTable = New DataTable
            dt.TableName = "SiteInfo"
            dt.Columns.Add("FarmName")
            dt.Columns.Add("FarmID")
            dt.Columns.Add("ControllerNumber")
            dt.Columns.Add("ControllerType")
            dt.Columns.Add("ControllerVersionMajor")
            dt.Columns.Add("ControllerVersionMinor")
            dt.Columns.Add("ControllerVersionRevision")
            dt.Columns.Add("ControllerProtocolVersion")
            dt.Columns.Add("CommunicationVersionMajor")
            dt.Columns.Add("CommunicationVersionMinor")
            dt.Columns.Add("CommunicationVersionRevision")
            Utilities.DEMO_Data.Tables.Add(dt)
        End If
        Dim dtSiteInfo As DataTable = Utilities.DEMO_Data.Tables("SiteInfo")

        ' The filter compares quoted strings and leaves out the communication versions. For
        ' example, house 3 with the same type and version 2.1.0 but a different communication
        ' version counts as already present.
        Dim strCriteria As String = ""
        strCriteria &= "ControllerNumber = '" & controller_info.ControllerData.ControllerID.ToString & "'"
        strCriteria &= " AND "
        strCriteria &= "ControllerType = '" & controller_info.ControllerData.ControllerType.ToString & "'"
        strCriteria &= " AND "
        strCriteria &= "ControllerVersionMajor = '" & controller_info.ControllerData.ControllerVersionMajor.ToString & "'"
        strCriteria &= " AND "
        strCriteria &= "ControllerVersionMinor = '" & controller_info.ControllerData.ControllerVersionMinor.ToString & "'"
        strCriteria &= " AND "
        strCriteria &= "ControllerVersionRevision = '" & controller_info.ControllerData.ControllerVersionRevision.ToString & "'"

        If dtSiteInfo.Select(strCriteria).Length = 0 Then
            ' No Such House
            ' I choose Add row arbitrary, since we not program to know where going to be
            Dim drNew As DataRow = dtSiteInfo.NewRow
            drNew("ControllerNumber") = controller_info.ControllerData.ControllerID
            drNew("ControllerType") = controller_info.ControllerData.ControllerType
            drNew("ControllerVersionMajor") = controller_info.ControllerData.ControllerVersionMajor
            drNew("ControllerVersionMinor") = controller_info.ControllerData.ControllerVersionMinor
            drNew("ControllerVersionRevision") = controller_info.ControllerData.ControllerVersionRevision
            drNew("CommunicationVersionMajor") = controller_info.communication_major_version
            drNew("CommunicationVersionMinor") = controller_info.communication_minor_version
            drNew("CommunicationVersionRevision") = controller_info.communication_revision_version

            ' Then add the new values
            dtSiteInfo.Rows.Add(drNew)
            ' Then remove the old table
            Utilities.DEMO_Data.Tables.Remove(dtSiteInfo.TableName)
            ' Then add in again
            Utilities.DEMO_Data.Tables.Add(dtSiteInfo)
            ' rowAdded is assigned on both paths, so the value a caller passes in never matters.
            rowAdded = True
            If updatefile Then
                ' This path is built from the application directory and product name rather than
                ' from modConsts.LogsFolder, which the other writes in this file use.
                Utilities.DEMO_Data.WriteXml(My.Application.Info.DirectoryPath & "\" & My.Application.Info.ProductName & "_Logs\ControllerBuffer.xml")
            End If
        Else
            rowAdded = False
        End If


    End Sub
    ''' <summary>
    ''' Converts each SiteInfo row into a ControllerInfoForDemo and appends it to DemoFoundHouses
    ''' without clearing; a blank or non-numeric number or version cell makes the conversion throw,
    ''' which LoadDemoData catches.
    ''' </summary>
    Private Shared Sub DemoSiteInfo()
        Dim drSite As New ControllerInfoForDemo
        Dim dtSiteInfo As DataTable = DEMO_Data.Tables("SiteInfo")
        For Each drRow As DataRow In dtSiteInfo.Rows
            drSite.ControllerData.ControllerID = CType(drRow("ControllerNumber"), Integer)
            ' The type cell may hold either a number or an enum member name such as PLATINUM_PLUS,
            ' and both forms are accepted.
            If IsNumeric(drRow("ControllerType")) Then
                drSite.ControllerData.ControllerType = drRow("ControllerType")
            Else
                drSite.ControllerData.ControllerType = [Enum].Parse(GetType(ControllerType), drRow("ControllerType"))
            End If

            drSite.ControllerData.ControllerVersionMajor = CType(drRow("ControllerVersionMajor"), Integer)
            drSite.ControllerData.ControllerVersionMinor = CType(drRow("ControllerVersionMinor"), Integer)
            drSite.ControllerData.ControllerVersionRevision = CType(drRow("ControllerVersionRevision"), Integer)
            drSite.communication_major_version = CByte(drRow("CommunicationVersionMajor"))
            drSite.communication_minor_version = CByte(drRow("CommunicationVersionMinor"))
            drSite.communication_revision_version = CByte(drRow("CommunicationVersionRevision"))
            DemoFoundHouses.Add(drSite)
        Next


    End Sub
    ''' <summary>
    ''' Counts found houses of the given type; CByte throws OverflowException when more than 255
    ''' match, for example a count of 256.
    ''' </summary>
    Public Shared Function NofDemoHouses(ByVal controller_type As ControllerType) As Byte
        Dim cnt As Integer = 0
        For Each drSite As ControllerInfoForDemo In DemoFoundHouses
            If drSite.ControllerData.ControllerType = CByte(controller_type) Then
                cnt += 1
            End If
        Next
        Return CByte(cnt)

    End Function
    ''' <summary>
    ''' Lists the distinct controller types in the order they first appear in DemoFoundHouses; the
    ''' list is empty when nothing has been loaded.
    ''' </summary>
    Public Shared Function ExistDemoTemplates() As List(Of ControllerType)
        Dim lst As New List(Of ControllerType)
        For Each drSite As ControllerInfoForDemo In DemoFoundHouses
            If Not lst.Contains(drSite.ControllerData.ControllerType) Then
                lst.Add(drSite.ControllerData.ControllerType)
            End If
        Next
        Return lst
    End Function
    ''' <summary>
    ''' Linear search that stops at the first entry of the requested type.
    ''' </summary>
    Public Shared Function DemoTemplateExist(ByVal controller_type As ControllerType) As Boolean

        For Each drSite As ControllerInfoForDemo In DemoFoundHouses
            If drSite.ControllerData.ControllerType = controller_type Then
                Return True
            End If
        Next

        Return False
    End Function
    ''' <summary>
    ''' Returns one major.minor.revision string per found house of that type, so versions 3, 12 and
    ''' 7 give 3.12.7; duplicates are kept, and the list is empty when the type is absent.
    ''' </summary>
    Public Shared Function ExistDemoTemplatesVersions(ByVal controller_type As ControllerType) As List(Of String)
        Dim lst As New List(Of String)
        ' Starts as Nothing, which & treats as an empty string, and is reset after each entry so
        ' that versions do not run together.
        Dim version As String
        If DemoTemplateExist(controller_type) Then
            For Each drSite As ControllerInfoForDemo In DemoFoundHouses
                If drSite.ControllerData.ControllerType = controller_type Then
                    version &= drSite.ControllerData.ControllerVersionMajor.ToString & "."
                    version &= drSite.ControllerData.ControllerVersionMinor.ToString & "."
                    version &= drSite.ControllerData.ControllerVersionRevision.ToString
                    lst.Add(version)
                    version = ""
                End If
            Next
        End If

        Return lst
    End Function
    Public Shared Function PingDemo(ByVal controller_to_search As Byte, ByRef DeviceInfo As DeviceProtocolPreferences) As Boolean
        Dim doc As XmlDocument = New XmlDocument
        ' Clearing XmlResolver stops the document from fetching external DTDs or entities while it
        ' loads.
        doc.XmlResolver = Nothing
        doc.Load(modConsts.LogsFolder & "DemoFile.xml")
        Dim xpathquery As String = "//Controller[@House='" & controller_to_search & "']"
        If doc.SelectSingleNode(xpathquery) IsNot Nothing Then
            Return True
        Else
            Return False
        End If


    End Function
    ''' <summary>
    ''' Copies the controller and communication version bytes of the matching house and type into
    ''' ControllerVersionInfo, which must hold at least six elements. If several entries match, the
    ''' last one wins; if none matches, the array is left unchanged.
    ''' </summary>
    Public Shared Function DemoGetControllerVersion(ByVal controller_to_search As Byte, ByVal controller_type As ControllerType, ByRef ControllerVersionInfo() As Byte) As Byte
        Dim is_found As Boolean = False
        For Each drSite As ControllerInfoForDemo In DemoFoundHouses
            ' And evaluates both sides; the CType to Byte below throws OverflowException for any
            ' version part above 255.
            If drSite.ControllerData.ControllerID = controller_to_search And drSite.ControllerData.ControllerType = CByte(controller_type) Then
                ControllerVersionInfo(0) = CType(drSite.ControllerData.ControllerVersionMajor, Byte)
                ControllerVersionInfo(1) = CType(drSite.ControllerData.ControllerVersionMinor, Byte)
                ControllerVersionInfo(2) = CType(drSite.ControllerData.ControllerVersionRevision, Byte)
                ControllerVersionInfo(3) = CType(drSite.communication_major_version, Byte)
                ControllerVersionInfo(4) = CType(drSite.communication_minor_version, Byte)
                ControllerVersionInfo(5) = CType(drSite.communication_revision_version, Byte)
            End If
        Next


        ' The result travels through the ByRef array; Nothing returned as a Byte is 0.
        Return Nothing
    End Function
    ''' <summary>
    ''' Enabling loads the stored buffer file first, so new saves add to its earlier content instead
    ''' of replacing it.
    ''' </summary>
    Public Shared Sub EnableDisableSavingControllerBuffer(Optional ByVal enable_disable As Boolean = False)
        save_controller_buffer = enable_disable
        If enable_disable Then
            Utilities.LoadDemoData()
        End If
    End Sub
    ''' <summary>
    ''' Reports the flag set by EnableDisableSavingControllerBuffer; this function saves nothing.
    ''' </summary>
    Public Shared Function SaveControllerBuffer() As Boolean
        Return save_controller_buffer
    End Function
    ''' <summary>
    ''' Save a byte der (buffer) for specific table.
    ''' </summary>
    ''' <param name="buffer">Byte der {get} or {set}.</param>
    ''' <param name="mode">{"Received", "Sent"}</param>
    ''' <remarks>
    ''' If the table_cmd is MAIN_SCREEN_DATA/MAIN_SCREEN_EXTREMA_DATA,
    ''' is already exist in the DEMO_Data we simple not update the file.
    ''' </remarks>
    Public Shared Sub SaveBufferToXml(ByVal buffer() As Byte, ByVal table_cmd As Integer, ByVal TotalTableDataSize As Integer, ByVal mode As String, ByVal tableName As String, ByVal house As Byte, Optional ByVal controllerType As ControllerType = ControllerType.NONE, Optional ByVal createOfflineFile As Boolean = False, Optional ByVal controller_info As Object = Nothing)
        ' Unless createOfflineFile is set, commands 121 and 5 are saved only while
        ' update_buffer_with_main_Screen_data is True, and command 2 is never saved.
        If (table_cmd = 121 Or table_cmd = 5) And Not createOfflineFile Then
            If Not update_buffer_with_main_Screen_data Then Exit Sub

        End If
        If table_cmd = 2 And Not createOfflineFile Then
            ' To many rows if saved.
            Exit Sub
        End If
        Dim dt As New DataTable()
        ' write to file only 1 time
        Dim columnNames() As String = {"HouseNumber", "ControllerType", "Table_Name", "Table_CMD", "TotalTableDataSize", "Buffer_Length", "Data Direction"}
        Dim info() As String = {house, controllerType, tableName, table_cmd.ToString, TotalTableDataSize.ToString, buffer.Length, mode}
        ' Online tables are named after tableName and the command, so Alarms with 40 gives Alarms
        ' (40); offline tables use only the command number, here 40.
        dt.TableName = tableName & " (" & table_cmd & ")"
        If createOfflineFile Then dt.TableName = CType(table_cmd, String)
        ' A repeated online name gets the next free History_cnt suffix. With the counter at 3 and
        ' Alarms (40)_3 unused, the table becomes Alarms (40)_3 and the counter moves to 4.
        If DEMO_Data.Tables.Contains(dt.TableName) And Not createOfflineFile Then
            'Fixing the save history only one time bug
            Dim baseName As String = dt.TableName
            Do
                dt.TableName = baseName & "_" & History_cnt.ToString
                History_cnt += 1
            Loop While DEMO_Data.Tables.Contains(dt.TableName)
        ElseIf DEMO_Data.Tables.Contains(dt.TableName) And createOfflineFile Then
            For Each ta As DataTable In DEMO_Data.Tables
                If ta.TableName = dt.TableName Then
                    If ta.Rows(0)(0) = house And ta.Rows(0)(1) = controllerType Then
                        Exit Sub
                    End If
                End If
            Next
            ' The name is already held for another house or type, and only one table per command is kept.
            Exit Sub

        End If

        ' Name the columns.
        Dim dc As DataColumn
        ' Each table has two columns: Info holds a label and Data holds its value.
        dc = New DataColumn("Info")
        dt.Columns.Add(dc)
        dc = New DataColumn("Data")
        dt.Columns.Add(dc)

        ' Write the initial rows with the column information
        Dim j As Integer
        Dim drTable As DataRow
        ' Seven labelled header rows come first, then Write_Time, then one data row per buffer
        ' byte, so a 4-byte buffer gives 12 rows.
        For j = 0 To info.Length - 1
            drTable = dt.NewRow()
            drTable(0) = columnNames(j)
            drTable(1) = info(j)
            dt.Rows.Add(drTable)
        Next
        ' record's moment of save
        drTable = dt.NewRow
        drTable(0) = "Write_Time"
        ' Stores TimeString plus the milliseconds, for example 14:05:09:347, which separates saves
        ' made within the same second.
        drTable(1) = TimeString & ":" & Now.Millisecond.ToString
        dt.Rows.Add(drTable)

        For j = 0 To buffer.Length - 1
            drTable = dt.NewRow()
            drTable(0) = "data"
            drTable(1) = buffer(j)
            dt.Rows.Add(drTable)
        Next
        DEMO_Data.Tables.Add(dt)
        ' The whole DataSet, including every earlier table, is rewritten on each call, so the file
        ' size and write time grow with every saved buffer.
        DEMO_Data.WriteXml(modConsts.LogsFolder & "ControllerBuffer.xml")
        ' With keep_update_buffer_with_main_Screen_data False, the first buffer saved for any
        ' command turns off later main-screen saves.
        If Not keep_update_buffer_with_main_Screen_data Then
            If update_buffer_with_main_Screen_data Then update_buffer_with_main_Screen_data = False
        End If

    End Sub
    ''' <summary>
    ''' Per-controller variant: it records the controller in SiteInfo and stores one table per
    ''' command, house and type, without the command filters of the other overloads.
    ''' </summary>
    Public Shared Sub SaveBufferToXml(ByVal buffer() As Byte, ByVal table_cmd As Integer, ByVal TotalTableDataSize As Integer, ByVal mode As String, ByVal tableName As String, ByVal controller_info As ControllerInfoForDemo)
        Dim dt As New DataTable()

        ' write to file only 1 time
        Dim fileWrited As Boolean = True
        Dim columnNames() As String = {"HouseNumber", "ControllerType", "Table_Name", "Table_CMD", "TotalTableDataSize", "Buffer_Length", "Data Direction"}
        Dim info() As String = {CType(controller_info.ControllerData.ControllerID, String), CType(controller_info.ControllerData.ControllerType, String), tableName, table_cmd.ToString, TotalTableDataSize.ToString, buffer.Length, mode}
        ' Joins command, house number and type text with underscores, so command 40 for house 3
        ' starts as 40_3_ followed by the type.
        dt.TableName = CType(table_cmd, String) & "_" & CType(controller_info.ControllerData.ControllerID, String) & "_" & CType(controller_info.ControllerData.ControllerType, String)
        ' Passing updatefile False keeps the SiteInfo change in memory; the file is written below,
        ' either on the early return or after the new table is added.
        WriteControllerInfoForDemo(controller_info, False, fileWrited)
        ' The duplicate check runs for every controller, since all versions share one table name.
        If DEMO_Data.Tables.Contains(dt.TableName) Then
            For Each ta As DataTable In DEMO_Data.Tables
                If ta.TableName = dt.TableName Then
                    If ta.Rows(0)(0) = controller_info.ControllerData.ControllerID And ta.Rows(0)(1) = controller_info.ControllerData.ControllerType Then
                        ' When the buffer table already exists, the file is written only if a
                        ' SiteInfo row was added, so an unchanged DataSet is not rewritten.
                        If fileWrited Then DEMO_Data.WriteXml(modConsts.LogsFolder & "ControllerBuffer.xml")
                        Exit Sub
                    End If
                End If
            Next
        End If
        ' Name the columns.
        Dim dc As DataColumn
        dc = New DataColumn("Info")
        dt.Columns.Add(dc)
        dc = New DataColumn("Data")
        dt.Columns.Add(dc)

        ' Write the initial rows with the column information
        Dim j As Integer
        Dim drTable As DataRow
        ' Uses the same row layout as the first overload: seven labelled header rows, then
        ' Write_Time, then one data row per byte.
        For j = 0 To info.Length - 1
            drTable = dt.NewRow()
            drTable(0) = columnNames(j)
            drTable(1) = info(j)
            dt.Rows.Add(drTable)
        Next
        ' record's moment of save
        drTable = dt.NewRow
        drTable(0) = "Write_Time"
        drTable(1) = TimeString & ":" & Now.Millisecond.ToString
        dt.Rows.Add(drTable)

        For j = 0 To buffer.Length - 1
            drTable = dt.NewRow()
            drTable(0) = "data"
            drTable(1) = buffer(j)
            dt.Rows.Add(drTable)
        Next
        DEMO_Data.Tables.Add(dt)
        ' Rewrites the whole file, which also saves any SiteInfo row added above.
        DEMO_Data.WriteXml(modConsts.LogsFolder & "ControllerBuffer.xml")
        If Not keep_update_buffer_with_main_Screen_data Then
            If update_buffer_with_main_Screen_data Then update_buffer_with_main_Screen_data = False
        End If

    End Sub
    ''' <summary>
    ''' Variant without house or type: here only command 121 depends on the main-screen flag, and
    ''' command 2 is always dropped.
    ''' </summary>
    Public Shared Sub SaveBufferToXml(ByVal buffer() As Byte, ByVal table_cmd As Integer, ByVal TotalTableDataSize As Integer, ByVal mode As String, ByVal tableName As String)
        If table_cmd = 121 Then
            If Not update_buffer_with_main_Screen_data Then Exit Sub

        End If
        If table_cmd = 2 Then
            ' To many rows if saved.
            Exit Sub
        End If

        Dim dt As New DataTable()
        Dim columnNames() As String = {"Table_Name", "Table_CMD", "TotalTableDataSize", "Buffer_Length", "Data Direction"}
        Dim info() As String = {tableName, table_cmd.ToString, TotalTableDataSize.ToString, buffer.Length, mode}
        ' Being Static, one list lives for the whole run. Listed commands get a History_cnt
        ' suffix; others are added on first use, so command 40 is saved as Alarms (40) first and
        ' with an _n suffix afterwards, while 83 is suffixed from the start.
        Static tbl_cmd As String = ",83,84,88,89,71,126,85,87,91,96,"
        dt.TableName = tableName & " (" & table_cmd & ")"
        ' The surrounding commas keep a command such as 8 from matching inside 83.
        If tbl_cmd.Contains("," & table_cmd & ",") Then
            dt.TableName &= "_" & History_cnt.ToString
            History_cnt += 1
        Else
            tbl_cmd &= table_cmd & ","
        End If

        Dim dc As DataColumn
        dc = New DataColumn("Info")
        dt.Columns.Add(dc)
        dc = New DataColumn("Data")
        dt.Columns.Add(dc)

        Dim j As Integer
        Dim drTable As DataRow
        For j = 0 To info.Length - 1
            drTable = dt.NewRow()
            drTable(0) = columnNames(j)
            drTable(1) = info(j)
            dt.Rows.Add(drTable)
        Next
        ' record's moment of save
        drTable = dt.NewRow
        drTable(0) = "Write_Time"
        drTable(1) = TimeString & ":" & Now.Millisecond.ToString
        dt.Rows.Add(drTable)

        For Each bt As Byte In buffer
            drTable = dt.NewRow()
            ' Byte rows leave Info empty here, unlike the data label used by the other overloads.
            drTable(0) = ""
            drTable(1) = bt
            dt.Rows.Add(drTable)

        Next
        ' An existing table of the same name is replaced rather than kept.
        If DEMO_Data.Tables.Contains(dt.TableName) Then
            DEMO_Data.Tables.Remove(dt.TableName)
        End If
        DEMO_Data.Tables.Add(dt)
        DEMO_Data.WriteXml(modConsts.LogsFolder & "ControllerBuffer.xml")
        If Not keep_update_buffer_with_main_Screen_data Then
            If update_buffer_with_main_Screen_data Then update_buffer_with_main_Screen_data = False
        End If


    End Sub
End Class

#Region "API Declaretions"
Partial Class Utilities
    ''' <summary>
    ''' Win32 call that replaces the system cursor identified by id with the cursor handle hCursor.
    ''' </summary>
    Private Declare Function SetSystemCursor Lib "user32.dll" (ByVal hCursor As IntPtr, ByVal id As Integer) As Boolean
    ''' <summary>
    ''' ANSI entry point that loads a cursor from a .cur or .ani file and returns its handle, or
    ''' zero on failure.
    ''' </summary>
    Private Declare Function LoadCursorFromFile Lib "user32.dll" Alias "LoadCursorFromFileA" (ByVal lpFileName As String) As IntPtr
    ''' <summary>
    ''' Standard Win32 system cursor IDs, usable as the id argument of SetSystemCursor.
    ''' </summary>
    Private Const IDC_APPSTARTING As UInt32 = 32650
    Private Const IDC_ARROW As UInt32 = 32512
    Private Const IDC_HAND As UInt32 = 32649
    Private Const IDC_CROSS As UInt32 = 32515
    Private Const IDC_HELP As UInt32 = 32651
    Private Const IDC_IBEAM As UInt32 = 32513
    Private Const IDC_NO As UInt32 = 32648
    Private Const IDC_SIZEALL As UInt32 = 32646
    Private Const IDC_SIZENESW As UInt32 = 32643
    Private Const IDC_SIZENS As UInt32 = 32645
    Private Const IDC_SIZENWSE As UInt32 = 32642
    Private Const IDC_SIZEWE As UInt32 = 32644
    Private Const IDC_UP As UInt32 = 32516
    Private Const IDC_WAIT As UInt32 = 32514
    Private Shared SavedCursor As Icon


End Class
#End Region
