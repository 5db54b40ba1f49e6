' Shared Utilities helpers that read and write per-controller settings in XML files, load a busy
' cursor from the skin folder, and save or load objects as .xml files with XmlSerializer. Two file
' layouts are handled. In one, Controller elements carry an ID built as
' Type_ID_Major_Minor_Revision and hold Table elements with table_name and table_cmd attributes
' and Table_Version, Table_Length and Table_Data children. In the other, elements carry a tableNum
' attribute and a Data child. WriteValueToDataTag appends the Table entries that the
' ReadDataTagValue overloads later find by command, version and length; every loader sets
' XmlResolver to Nothing before Load, so external resources named in the file are not fetched.
' Methods with a Try log through WriteErrorToFile and report failure in their return value; the
' others let exceptions reach the caller.
Imports System.Xml
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class Utilities


    Public Enum CursorType
        BusyCursor
        ArrowCursor
        DefaultCursor
    End Enum

#Region "Controllers methods "

    ''' <summary>
    ''' Adds the House number of each Controller element whose Type and Major_Version match an
    ''' item's ControllerData, adding each number only once. Numbers already in controllers_list are
    ''' kept, and an empty site_controllers_info leaves the list unchanged. The items are reached by
    ''' late binding, so each must expose ControllerData.ControllerType and
    ''' ControllerData.ControllerVersionMajor.
    ''' </summary>
    Public Shared Sub GetControllersListFromXMLSettingFile(ByVal file_path As String, ByVal site_controllers_info As List(Of Object), ByRef controllers_list As List(Of Integer))
        Dim xmlDoc As New XmlDocument
        Dim conditions_select_str As String = ""

        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(file_path)

        For Each controller_info In site_controllers_info
            ' The XPath compares attribute text, so the stored major version must match the
            ' object's value converted to a string; type text X and version 4 give
            ' //Controller[@Type='X' and @Major_Version='4'].
            conditions_select_str = "//Controller[@Type='" & controller_info.ControllerData.ControllerType.ToString & "' and @Major_Version='" & controller_info.ControllerData.ControllerVersionMajor & "']"

            For Each control_Element_Node As XmlNode In xmlDoc.SelectNodes(conditions_select_str)
                ' Item receives the SettingAttribute value, which converts to the Integer 2, so
                ' this reads the element's third attribute by position rather than one named
                ' House. The attributes must therefore come in the order ID, Type, House for this
                ' to be the house number. CInt throws on non-numeric text, and nothing here
                ' catches it.
                If Not controllers_list.Contains(CInt(control_Element_Node.Attributes.Item(SettingAttribute.House).Value)) Then
                    controllers_list.Add(CInt(control_Element_Node.Attributes.Item(SettingAttribute.House).Value))
                End If
            Next

        Next

    End Sub

#End Region

#Region "Site properties"

    ''' <summary>
    ''' Rs232 and Net add no values: they share Serial's 1 and Internet's 3, while Usb and Blueteeth
    ''' continue after OffLine (5) as 6 and 7.
    ''' </summary>
    Public Enum TransportDevices
        None
        Serial
        Modem
        Internet
        Demo
        OffLine
        ' Names of SolnoLio NamesTable; a USB or Bluetooth link reads names.mdb.
        Usb
        Blueteeth
        Rs232 = Serial
        Net = Internet
    End Enum

#End Region

    ''' <summary>
    ''' These numbers (ID 0, Type 1, House 2, Major_Version 3, Minor_Version 4, Revision_Version 5)
    ''' serve as attribute positions in GetControllersListFromXMLSettingFile, so they must follow
    ''' the attribute order in the setting file.
    ''' </summary>
    Public Enum SettingAttribute
        ID
        Type
        House
        Major_Version
        Minor_Version
        Revision_Version
    End Enum

#Region "Functions "

    ''' <summary>
    ''' Appends a Table element with Table_Version, Table_Length and Table_Data, in that order,
    ''' under the Controller whose ID is Type_House_Major_Minor_Revision (as AddControllerToSettingFile
    ''' writes it), then saves the file. On any
    ''' failure it logs, returns False and does not save.
    ''' </summary>
    Public Shared Function WriteValueToDataTag(ByVal table_name As String, ByVal TableCommandID As Byte, _
                                                ByVal table_version As TableVersion, _
                                                ByVal TotalTableDataSize As UInt16, ByVal data_value As String, _
                                                ByVal file_path As String, ByVal controller_info As Object) As Boolean
        Dim xmlDoc As New XmlDocument
        Dim controller_id_str As String = ""
        Dim controller_settting_tag_str() As String = {"Table_Version", "Table_Length", "Table_Data"}
        Dim controller_element_node As XmlElement
        Dim nodes As XmlNodeList
        Dim ElementName_Node(2) As XmlElement
        Dim ElementValue_Node(2) As XmlText
        Dim select_str As String
        Dim main_contorller_table_element_node As XmlElement

        Try

            ' The ID takes the form Type_ControllerID_Major_Minor_Revision; type text X, ID 3 and
            ' version 4.1.0 give X_3_4_1_0, which must equal the ID attribute already in the file.
            controller_id_str &= controller_info.ControllerType.ToString & "_"
            controller_id_str += controller_info.ControllerID & "_"
            controller_id_str += controller_info.ControllerVersionMajor & "_"
            controller_id_str += controller_info.ControllerVersionMinor & "_"
            controller_id_str &= controller_info.ControllerVersionRevision.ToString

            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(file_path)

            'all controller nodes
            nodes = xmlDoc.SelectNodes("//Controller")
            'Controller[@ID=""]
            select_str = "//Controller[@ID='" & controller_id_str & "']"
            'select controller node
            controller_element_node = xmlDoc.SelectSingleNode(select_str)
            'create the controller table node
            main_contorller_table_element_node = xmlDoc.CreateElement("Table")
            ' Each call adds a new Table element even when one with the same table_cmd exists; the
            ' XmlElement-based ReadDataTagValue reads only the first such element in document
            ' order.
            main_contorller_table_element_node.SetAttribute("table_name", table_name)
            main_contorller_table_element_node.SetAttribute("table_cmd", CStr(TableCommandID))
            'append table node to the controller node
            controller_element_node.AppendChild(main_contorller_table_element_node)
            'set elements node
            ElementName_Node(0) = xmlDoc.CreateElement(controller_settting_tag_str(0))
            ElementName_Node(1) = xmlDoc.CreateElement(controller_settting_tag_str(1))
            ElementName_Node(2) = xmlDoc.CreateElement(controller_settting_tag_str(2))
            'set values text node
            ElementValue_Node(0) = xmlDoc.CreateTextNode(CShort(table_version))
            ElementValue_Node(1) = xmlDoc.CreateTextNode(TotalTableDataSize.ToString)
            ElementValue_Node(2) = xmlDoc.CreateTextNode(data_value)
            'append elements
            main_contorller_table_element_node.AppendChild(ElementName_Node(0))
            ' LastChild is the element just appended, so each text node goes inside its own tag.
            ' Table_Data is added last, which is what lets the array-based ReadDataTagValue take
            ' LastChild.InnerText as the data.
            main_contorller_table_element_node.LastChild.AppendChild(ElementValue_Node(0))
            main_contorller_table_element_node.AppendChild(ElementName_Node(1))
            main_contorller_table_element_node.LastChild.AppendChild(ElementValue_Node(1))
            main_contorller_table_element_node.AppendChild(ElementName_Node(2))
            main_contorller_table_element_node.LastChild.AppendChild(ElementValue_Node(2))


            ' Save runs only after every node is built, so a failure part-way through leaves the
            ' file on disk untouched.
            xmlDoc.Save(file_path)

            Return True
        Catch ex As Exception
            WriteErrorToFile("Functions", "WriteValueToDataTag", _
                             controller_info.ControllerID, TableCommandID, _
                             ex.ToString, 0, False, "")

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Finds the first element under the root whose tableNum attribute equals table_number,
    ''' replaces the text of its Data child with data_value, and rewrites the whole file. There is
    ''' no Try, so load and write errors reach the caller.
    ''' </summary>
    Public Shared Sub WriteValueToDataTag(ByVal table_number As Byte, ByVal data_value As String, ByVal file_path As String)
        Dim EncodingFormat As System.Text.Encoding = System.Text.Encoding.Default
        Dim data_value_counter As Integer = 0
        Dim nodeGlobalsNavigator As System.Xml.XPath.XPathNavigator
        Dim nodeGlobal As System.Xml.XPath.XPathNodeIterator
        Dim xmlDoc As New XmlDocument
        Dim xmlwtGlobals As System.Xml.XmlTextWriter

        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(file_path)
        nodeGlobalsNavigator = xmlDoc.CreateNavigator()

        ' The whole document is already in memory, so the file is deleted and recreated from it.
        ' The writer uses the system default ANSI code page and indented layout, so the rewritten
        ' file's encoding and formatting can differ from the one it replaces.
        System.IO.File.Delete(file_path)
        xmlwtGlobals = New Xml.XmlTextWriter(file_path, EncodingFormat)

        xmlwtGlobals.Formatting = Xml.Formatting.Indented
        xmlwtGlobals.WriteStartDocument()

        ' Moves from the document node to the root element; the iterator then walks that element's
        ' element children, which are the candidates carrying tableNum.
        nodeGlobalsNavigator.MoveToChild(System.Xml.XPath.XPathNodeType.Element)
        nodeGlobal = nodeGlobalsNavigator.SelectChildren(System.Xml.XPath.XPathNodeType.Element)


        Do While nodeGlobal.MoveNext()

            Dim tableNum As String = nodeGlobal.Current.GetAttribute("tableNum", nodeGlobal.Current.NamespaceURI)

            ' table_number becomes decimal text for the comparison, so tableNum='7' matches 7 but
            ' '07' does not.
            If StrComp(tableNum, table_number, CompareMethod.Text) = 0 Then
                nodeGlobal.Current.MoveToFirstChild()

                ' Steps through siblings from the first child until one is named Data or 11 steps
                ' are taken. When no sibling remains, MoveToNext fails and the navigator stays put
                ' while the counter still rises.
                Do While StrComp(nodeGlobal.Current.Name, "Data", CompareMethod.Text) <> 0 And data_value_counter < 11

                    nodeGlobal.Current.MoveToNext()
                    data_value_counter += 1
                Loop

                ' The counter equals the position of Data among the children (first child 0), so
                ' only a Data node within the first ten children is written. A later one, or none,
                ' shows the error box and leaves the value unchanged, yet the file is still
                ' rewritten below.
                If data_value_counter < 10 Then
                    nodeGlobal.Current.SetValue(data_value)
                Else
                    MessageBox.Show("Could not find the data tag", "System error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

                nodeGlobal.Current.MoveToParent()

                ' Only the first element with a matching tableNum is changed.
                Exit Do

            End If

        Loop

        ' MoveToRoot returns to the document node, so WriteSubtree writes the whole document,
        ' including the edit, into the new file; Close then flushes it.
        nodeGlobal.Current.MoveToRoot()
        nodeGlobal.Current.WriteSubtree(xmlwtGlobals)

        xmlwtGlobals.Close()

    End Sub

    ''' <summary>
    ''' Reads the Data text of the first element under the root whose tableNum equals table_number,
    ''' with the same ten-child limit as the writer. It returns an empty string when no element
    ''' matches, and also after showing the error box when Data is not found.
    ''' </summary>
    Public Shared Function ReadDataTagValue(ByVal table_number As Byte, ByVal file_path As String) As String
        Dim data_value As String = ""
        Dim data_value_counter As Integer = 0
        Dim nodeGlobalsNavigator As System.Xml.XPath.XPathNavigator
        Dim nodeGlobal As System.Xml.XPath.XPathNodeIterator
        Dim xmlDoc As New XmlDocument
        Dim EncodingFormat As System.Text.Encoding = System.Text.Encoding.Default

        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(file_path)
        nodeGlobalsNavigator = xmlDoc.CreateNavigator()

        nodeGlobalsNavigator.MoveToFirstChild()
        nodeGlobal = nodeGlobalsNavigator.SelectChildren(System.Xml.XPath.XPathNodeType.Element)


        Do While nodeGlobal.MoveNext()

            Dim tableNum As String = nodeGlobal.Current.GetAttribute("tableNum", nodeGlobal.Current.NamespaceURI)
            If StrComp(tableNum, table_number, CompareMethod.Text) = 0 Then
                nodeGlobal.Current.MoveToFirstChild()

                Do While StrComp(nodeGlobal.Current.Name, "Data", CompareMethod.Text) <> 0 And data_value_counter < 11

                    nodeGlobal.Current.MoveToNext()
                    data_value_counter += 1
                Loop

                If data_value_counter < 10 Then
                    ' Value is the concatenated text of the Data element and its descendants.
                    data_value = nodeGlobal.Current.Value
                Else
                    MessageBox.Show("Could not find the data tag", "System error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If

                Exit Do

            End If

        Loop

        Return data_value

    End Function

#Region "Read data tag value in setting file"

    ''' <summary>
    ''' Joins controller_info with underscores into the controller ID, then selects the Table under
    ''' that Controller whose table_cmd, Table_Version and Table_Length all match. It returns the
    ''' text of that Table's last child, which WriteValueToDataTag makes Table_Data, or ERROR:
    ''' Incorrect Data when nothing matches.
    ''' </summary>
    Public Shared Function ReadDataTagValue(ByVal table_cmd As Byte, ByVal table_version As TableVersion, ByVal TotalTableDataSize As Integer, ByVal controller_info() As String, ByVal file_path As String, ByVal controller_setting_to_load As Integer) As String
        Dim controller_element_node As XmlElement
        Dim xmlDoc As New XmlDocument
        Dim controller_id_str As String = ""
        Dim table_data As String = "ERROR: Incorrect Data"
        Dim setting_node_selector_str As String

        ' For example {X, 3, 4, 1, 0} gives X_3_4_1_0; an empty array gives an empty ID, which
        ' matches only a Controller with ID=''.
        For i As Short = 0 To controller_info.Length - 1
            If controller_id_str <> "" Then controller_id_str &= "_"
            controller_id_str &= controller_info(i)
        Next i

        xmlDoc.XmlResolver = Nothing
        xmlDoc.Load(file_path)

        ' Table_Version and Table_Length are compared as strings, so the stored text must be plain
        ' decimal with no padding or spaces: version 3 and length 120 need exactly 3 and 120.
        setting_node_selector_str = "//Controller[@ID='" & controller_id_str & "']/Table[@table_cmd='" & table_cmd & _
                                    "' and Table_Version='" & CType(table_version, Integer).ToString & _
                                    "' and Table_Length ='" & TotalTableDataSize & "']"
        controller_element_node = xmlDoc.SelectSingleNode(setting_node_selector_str)

        If Not controller_element_node Is Nothing Then table_data = controller_element_node.LastChild.InnerText

        Return table_data

    End Function

    ''' <summary>
    ''' Looks up a Table among the direct children of the given Controller element by table_cmd
    ''' alone, and returns its Table_Data text when its Table_Version equals table_version. Other
    ''' outcomes set error_type to Table_Not_Found, Table_Ver_Mismatch (with the stored version in
    ''' src) or General_Error on any exception, and each returns an empty string. On success
    ''' error_type is left as the caller passed it, so it should start at None.
    ''' </summary>
    Public Shared Function ReadDataTagValue(ByVal table_cmd As Byte, _
                                     ByVal table_version As TableVersion, _
                                     ByVal TotalTableDataSize As Integer, _
                                     ByVal controller_setting As Object, _
                                     Optional ByRef error_type As DOWNLOAD_UPLOAD_SETTING_MESSAGES = _
                                     DOWNLOAD_UPLOAD_SETTING_MESSAGES.None, _
                                     Optional ByRef src As String = "") As String

        Dim table_data As String = ""
        Dim setting_node_selector_str As String = ""
        Dim controller_element_node As XmlElement
        Dim table_node As XmlElement
        Dim table_element_node As XmlNodeList

        Try
            ' Throws InvalidCastException when controller_setting is not an XmlElement, which the
            ' Catch turns into General_Error.
            controller_element_node = CType(controller_setting, XmlElement)
            ' A relative path, so only Table elements directly under this Controller are searched;
            ' with duplicates, the first in document order is used.
            setting_node_selector_str = "Table[@table_cmd='" & table_cmd & "']"
            table_node = controller_setting.SelectSingleNode(setting_node_selector_str)
            table_element_node = controller_setting.SelectNodes(setting_node_selector_str)
            If Not table_node Is Nothing Then
                ' Under late binding the text and the number are compared numerically, so version
                ' text 3 equals 3. Non-numeric text throws, and so does a missing Table_Version
                ' (Item(0) is Nothing); both end as General_Error.
                If (table_node.GetElementsByTagName("Table_Version").Item(0).InnerText = CType(table_version, Integer)) Then
                    table_data = table_node.GetElementsByTagName("Table_Data").Item(0).InnerText
                Else
                    ' src receives the version stored in the file, so the caller can report it
                    ' beside the expected one.
                    src = table_node.GetElementsByTagName("Table_Version").Item(0).InnerText
                    error_type = DOWNLOAD_UPLOAD_SETTING_MESSAGES.Table_Ver_Mismatch
                End If
            Else
                error_type = DOWNLOAD_UPLOAD_SETTING_MESSAGES.Table_Not_Found
            End If


            Return table_data

        Catch ex As Exception
            error_type = DOWNLOAD_UPLOAD_SETTING_MESSAGES.General_Error
            WriteErrorToFile("Functions", "ReadDataTagValue", _
                                  0, 0, ex.ToString, 0, False, "")
            Return ""
        End Try

    End Function

#End Region

#End Region

#Region "Busy Cursor"
    ''' <summary>
    ''' Loads busyCursor.cur from the Cursors folder under SpecialSkinFolder and returns it as a
    ''' Cursor. When LoadCursorFromFile gives a zero handle, the failure is logged and the default
    ''' cursor is returned instead.
    ''' </summary>
    Public Shared Function SetBusyCursor() As System.Windows.Forms.Cursor
        Dim fileName As String
        Dim cursorHandle As IntPtr

        fileName = SpecialSkinFolder & "\Cursors\busyCursor.cur"
        'Make the call to load the cursor. LoadCursorFromFile returns an IntPtr to the cursor.
        cursorHandle = LoadCursorFromFile(fileName)

        ' Runs before the handle is checked, so every call replaces SavedCursor with an Icon over
        ' a copy of the default cursor's handle, whether or not the file loaded.
        SavedCursor = Icon.FromHandle(System.Windows.Forms.Cursors.Default.CopyHandle())

        'Check for valid handle.
        If cursorHandle = IntPtr.Zero Then
            WriteErrorToFile("Functions", "SetBusyCursor", _
                                              0, 0, "Error loading cursor from file.", 0, False, "")
            Return Cursors.Default
        Else
            Return New System.Windows.Forms.Cursor(cursorHandle)
        End If
    End Function

    ''' <summary>
    ''' Returns the default cursor directly; SavedCursor is not consulted.
    ''' </summary>
    Public Shared Function SetDefaultCursor() As System.Windows.Forms.Cursor
        Return Cursors.Default
    End Function

#End Region

#Region "XML files"


#Region "Serialization"
    ''' <summary>
    ''' Writes obj as XML to file_name with .xml appended, overwriting any existing file, so callers
    ''' pass the name without an extension. ObjType must match obj's type for the serializer.
    ''' Failures are only logged, so callers cannot tell whether the file was written.
    ''' </summary>
    Public Shared Sub SerializeObjectToXMLFile(ByVal ObjType As System.Type, ByVal obj As Object, ByVal file_name As String)
        Dim xmlSerial As System.Xml.Serialization.XmlSerializer
        Dim swWriter As System.IO.StreamWriter = Nothing

        Try
            xmlSerial = New System.Xml.Serialization.XmlSerializer(ObjType)
            swWriter = New System.IO.StreamWriter(file_name & ".xml")

            xmlSerial.Serialize(swWriter, obj)
            swWriter.Close()
        Catch ex As Exception
            WriteErrorToFile("clsXml", "SerializeObjectToXMLFile", _
                            0, 0, "In Saving " & file_name & " in " & ex.ToString, 0, False, "")
        Finally
            ' Closing a second time does nothing when the Try already closed the writer; this
            ' covers the path where Serialize throws.
            If swWriter IsNot Nothing Then swWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reads file_name plus .xml into obj and returns True. On any failure the error is logged,
    ''' False is returned and obj keeps its previous value.
    ''' </summary>
    Public Shared Function DeserializeXMLFileToObject(ByVal ObjType As System.Type, ByRef obj As Object, ByVal file_name As String) As Boolean
        Dim xmlSerial As System.Xml.Serialization.XmlSerializer
        Dim fsReadFile As System.IO.FileStream = Nothing

        Try
            xmlSerial = New System.Xml.Serialization.XmlSerializer(ObjType)
            fsReadFile = New System.IO.FileStream(file_name & ".xml", _
            System.IO.FileMode.Open, System.IO.FileAccess.Read)
            obj = xmlSerial.Deserialize(fsReadFile)
            fsReadFile.Close()
            Return True
        Catch ex As Exception
            Dim error_message As String = ex.Message
            ' XmlSerializer reports parse problems as an outer exception with the detail in
            ' InnerException, so the inner message is logged when present.
            If ex.InnerException IsNot Nothing Then error_message = ex.InnerException.Message
            WriteErrorToFile("clsXml", "DeserializeXMLFileToObject", _
                           0, 0, "In Reading " & file_name & " in " & error_message, 0, False, "")
            Return False
        Finally
            If fsReadFile IsNot Nothing Then fsReadFile.Close()
        End Try
    End Function
#End Region

#End Region

End Class

#Region "Site properties"

''' <summary>
''' Serializable lets runtime serialization store all four public fields as they are, Login_Password
''' included.
''' </summary>
<Serializable()> _
Public Structure Internet_Account
    Public Account_Name As String
    Public Login_Name As String
    Public Login_Password As String
    Public In_use As Boolean
End Structure

''' <summary>
''' Byte-based, so every value must fit 0 to 255, with NONE at 255. ControllerType_Smart4 has value
''' 4 (Controller_Smart_6C) and ControllerType_Smart6 has 6 (Controller_Smart_8C), so compare by
''' value rather than by the digits in the names.
''' </summary>
Public Enum ControllerSubType As Byte
    Controller_Smart_4C = 2
    Controller_Smart_4CV = 3
    Controller_Smart_6C = 4
    Controller_Smart_6CV = 5
    Controller_Smart_8C = 6
    Controller_Smart_8CV = 7
    ' Names the Smart tables (Smart) use; codes 2/4/6 are the 4, 6 and 8 relay models.
    eSMART_4 = Controller_Smart_4C
    eSMART_6 = Controller_Smart_6C
    eSMART_8 = Controller_Smart_8C
    ControllerType_Smart = Controller_Smart_4C
    ControllerType_Smart4 = Controller_Smart_6C
    ControllerType_Smart6 = Controller_Smart_8C
    NONE = 255
End Enum

#End Region
