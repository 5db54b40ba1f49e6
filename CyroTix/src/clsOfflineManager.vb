Imports DalnoMex.Utilities
Imports DalnoMex
''' <summary>
''' Keeps controller setups in XML files under OfflineFolder: one file per controller type plus one
''' mixed file. The constructor creates missing files and then loads the existing ones.
''' </summary>
Public Class clsOfflineManager
    ''' <summary>
    ''' One stored table: its key fields and its data as a hex string.
    ''' </summary>
    Private Structure OfflineTableInfo
        Public mStrTableName As String
        Public mIntTableCommand As Integer
        Public mIntTableVersion As Integer
        Public mStrVentMode As String
        Public mStrScaleMode As String
        Public mstrTableDataAsHexString As String
        ''' <summary>
        ''' Create information structure about table that ready for save
        ''' </summary>
        Public Sub New(TableName As String, TableCommand As Integer, TableVersion As Integer, Data As String, VentType As String, ScaleMode As String)
            mStrTableName = TableName
            mIntTableCommand = TableCommand
            mIntTableVersion = TableVersion
            mStrVentMode = VentType
            mStrScaleMode = ScaleMode
            mstrTableDataAsHexString = Data
        End Sub
    End Structure
    Public Enum ControllerVentMode
        PRECISION
        STANDARD
        BREEDER
        BROILER
        GP
    End Enum
    Public Enum NetworkTemplate
        SingleType
        Mixed
    End Enum
    ''' <summary>
    ''' Folde contains all offline information
    ''' </summary>
    Private m_strOfflineFolder As String = OfflineFolder

    ''' <summary>
    ''' One loaded template file: its root element and the controllers parsed from it.
    ''' </summary>
    Private Structure OfflineTemplateDef
        Public mTypeOfControllerInTemplate As String
        Public mMainElement As XElement
        Public mCurrentController As XElement
        Public mlistExistController As List(Of ControllerInfoForDemo)
    End Structure
    ''' <summary>
    ''' Template selected by user
    ''' </summary>
    Private m_strTemplateFileName As String
    Private m_enumNetworkTemplate As NetworkTemplate
    Private m_objControllerInfo As ControllerInfoForDemo
    Private m_objTableInfo As OfflineTableInfo

    '''This section contains information from working template
    Private m_objTemplateElement As XElement
    Private m_objControllerNodeElement As XElement
    Private m_objTableElementNode As XElement
    Private m_objTableDataElementNode As XElement
    Private m_listObjExistTemplates As New List(Of OfflineTemplateDef)
    Private m_objCurrentTemplate As OfflineTemplateDef
    Public Sub New()
        CreateEmptyTemplates()
        LoadTemplates()
    End Sub


    Private Sub CreateEmptyTemplates()
        Try
            Try
                m_strTemplateFileName = NetworkTemplate.Mixed.ToString & "NetworkTemplate.xml"
                CreateTemplateFile()
                For Each tType As Short In [Enum].GetValues(GetType(ControllerType))
                    Dim CT As ControllerType = tType
                    ' The enum member with value 0 gets no template file, nor the models past a
                    ' byte (a controller reports its type in one byte).
                    If CT <> 0 AndAlso tType <= Byte.MaxValue Then
                        m_strTemplateFileName = CT.ToString & "_Template.xml"
                        CreateTemplateFile()
                    End If
                Next
            Catch ex As Exception
                ' Errors are only logged, so construction goes on to LoadTemplates.
                WriteErrorToFile("clsOfflineManager", "CreateTemplate", 0, 0, ex.ToString)
            End Try
        Catch ex As Exception
            WriteErrorToFile("clsOfflineManager", "CreateTemplate", 0, 0, ex.ToString)
        End Try
    End Sub
    Private Sub CreateTemplateFile()
        m_objTemplateElement = New XElement("Template")
        m_objTemplateElement.SetAttributeValue("CreateDate", Format(Now, "MM_dd_yy"))
        ' For the mixed file, the Replace finds nothing, so the attribute holds the whole name
        ' "MixedNetworkTemplate.xml".
        m_objTemplateElement.SetAttributeValue("ControllerTypeTemplate", m_strTemplateFileName.Replace("_Template.xml", ""))
        ' An existing file is never overwritten, but the new empty root still replaces
        ' m_objTemplateElement in memory.
        If Not IO.File.Exists(m_strOfflineFolder & m_strTemplateFileName) Then
            m_objTemplateElement.Save(m_strOfflineFolder & m_strTemplateFileName)
        End If
    End Sub
    ''' <summary>
    ''' Add empty controller element to current template
    ''' </summary>
    Private Sub AddEmptyControllerElement()
        Dim EmptyControllerInfo As New ControllerInfoForDemo
        With EmptyControllerInfo.ControllerData
            .ControllerID = 0
            .ControllerName = "EMPTY ELEMENT"
            .ControllerType = "NONE"
            .ControllerVersionMajor = 0
            .ControllerVersionMinor = 0
            .ControllerVersionRevision = 0
        End With
        EmptyControllerInfo.VentMode = ""
        ' The placeholder is written in place of the controller being added, which then follows it.
        Dim objControllerInfo As ControllerInfoForDemo = m_objControllerInfo
        m_objControllerInfo = EmptyControllerInfo
        AddControllerToTemplate()
        m_objControllerInfo = objControllerInfo
    End Sub
    Private Sub AddElementToTemplate(ByRef parent As XElement, ByRef child As XElement, Optional ByVal DoSave As Boolean = False)
        parent.Add(child)
        ' Saving writes the whole current template to the current file name.
        If DoSave Then Save()
    End Sub
    Private Function AddControllerToTemplate() As Boolean
        Dim strControllerDetailsAsKey As String = ""

        Try
            ' With True, a matching controller is detached with all its tables removed, so
            ' re-adding it replaces the old entry instead of duplicating it.
            FindControllerInTemplate(True)
            ' Key is Type_ID_Major_Minor_Revision, for example "NONE_0_0_0_0" for type "NONE", ID
            ' 0, version 0.0.0.
            strControllerDetailsAsKey &= m_objControllerInfo.ControllerData.ControllerType.ToString & "_"
            strControllerDetailsAsKey &= m_objControllerInfo.ControllerData.ControllerID & "_"
            strControllerDetailsAsKey &= m_objControllerInfo.ControllerData.ControllerVersionMajor & "_"
            strControllerDetailsAsKey &= m_objControllerInfo.ControllerData.ControllerVersionMinor & "_"
            strControllerDetailsAsKey &= m_objControllerInfo.ControllerData.ControllerVersionRevision.ToString
            ' A matched element is replaced (its tables were removed): it takes this controller's ID,
            ' house number and revision.
            m_objControllerNodeElement.SetAttributeValue("ID", strControllerDetailsAsKey)
            m_objControllerNodeElement.SetAttributeValue("Type", m_objControllerInfo.ControllerData.ControllerType)
            m_objControllerNodeElement.SetAttributeValue("IsBigEndian", m_objControllerInfo.IsBigEndian)
            m_objControllerNodeElement.SetAttributeValue("ProtocolVersion", m_objControllerInfo.ProtocolVersion)
            m_objControllerNodeElement.SetAttributeValue("HouseNumber", m_objControllerInfo.ControllerData.ControllerID)
            m_objControllerNodeElement.SetAttributeValue("MajorVersion", m_objControllerInfo.ControllerData.ControllerVersionMajor)
            m_objControllerNodeElement.SetAttributeValue("MinorVersion", m_objControllerInfo.ControllerData.ControllerVersionMinor)
            m_objControllerNodeElement.SetAttributeValue("RevisionVersion", m_objControllerInfo.ControllerData.ControllerVersionRevision)
            m_objControllerNodeElement.SetAttributeValue("ControllerVentMode", m_objControllerInfo.VentMode)
            AddElementToTemplate(m_objTemplateElement, m_objControllerNodeElement, True)

            m_objControllerNodeElement = Nothing
        Catch ex As Exception
            WriteErrorToFile("SaveAndLoad", "AddControllerToSettingFile", 0, 0, ex.ToString)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Order matters: the table goes under the controller before the controller is re-added to the
    ''' template and the file is saved.
    ''' </summary>
    Private Sub AddTableToTemplate()
        FindTableInTemplate(True)

        If Not m_objTableElementNode.HasAttributes Then
            m_objTableElementNode.SetAttributeValue("TableName", m_objTableInfo.mStrTableName)
            m_objTableElementNode.SetAttributeValue("TableCommand", m_objTableInfo.mIntTableCommand)
            m_objTableElementNode.SetAttributeValue("TableVersion", m_objTableInfo.mIntTableVersion)
            m_objTableElementNode.SetAttributeValue("VentMode", m_objTableInfo.mStrVentMode)
            m_objTableElementNode.SetAttributeValue("ScaleMode", m_objTableInfo.mStrScaleMode)
        End If
        ' Table contents are stored as a hex string in the Data element.
        m_objTableDataElementNode = New XElement("Data", m_objTableInfo.mstrTableDataAsHexString)
        AddElementToTemplate(m_objTableElementNode, m_objTableDataElementNode)

        AddElementToTemplate(m_objControllerNodeElement, m_objTableElementNode)
        AddElementToTemplate(m_objTemplateElement, m_objControllerNodeElement, True)

    End Sub
    ''' <summary>
    ''' Creates the folder when it is missing and reports False; any error also gives False.
    ''' </summary>
    Private Function TemplatesExists() As Boolean
        Try
            If Not IO.Directory.Exists(OfflineFolder) Then
                IO.Directory.CreateDirectory(OfflineFolder)
                Return False
            End If
            If IO.Directory.GetFiles(OfflineFolder, "*.xml").Length < 1 Then Return False
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Find controller in current template
    ''' </summary>
    ''' <remarks>True if found</remarks>
    Private Function FindControllerInTemplate(Optional ByVal RemoveAllTablesFromControllerElement As Boolean = False) As Boolean
        ' Controllers match on Type, MajorVersion, MinorVersion and ControllerVentMode only;
        ' revision and house number are ignored. An element missing any of these attributes makes
        ' the query throw.
        Dim Controllers = From el As XElement In m_objTemplateElement.Elements()
                          Where (el.Attribute("Type").Value = m_objControllerInfo.ControllerData.ControllerType.ToString And
                                 el.Attribute("MajorVersion").Value = m_objControllerInfo.ControllerData.ControllerVersionMajor And
                                 el.Attribute("MinorVersion").Value = m_objControllerInfo.ControllerData.ControllerVersionMinor And
                                 el.Attribute("ControllerVentMode").Value = m_objControllerInfo.VentMode) _
                         Select el
        If Controllers.Count > 0 Then
            m_objControllerNodeElement = Controllers(0)
            ' The match is detached from the template here, so every caller must add it back (as
            ' AddControllerToTemplate does) or it is missing from the tree on the next Save.
            m_objControllerNodeElement.Remove()
            If RemoveAllTablesFromControllerElement Then m_objControllerNodeElement.Elements.Remove()

            Return True
        Else
            ' A new element has no attributes, which makes AddControllerToTemplate fill them in.
            m_objControllerNodeElement = New XElement("Controller")
            Return False
        End If
    End Function
    Private Function FindTableInTemplate(Optional ByVal RemoveData As Boolean = False) As Boolean
        'find Controller Node;

        FindControllerInTemplate()

        ' A new detached Table element is the default when no stored table matches.
        m_objTableElementNode = New XElement("Table")
        Dim Tables = From el As XElement In m_objControllerNodeElement.Elements()
                     Where (el.Attribute("TableCommand").Value = m_objTableInfo.mIntTableCommand And
                            el.Attribute("TableVersion").Value = m_objTableInfo.mIntTableVersion And
                            el.Attribute("VentMode").Value = m_objTableInfo.mStrVentMode And
                            el.Attribute("ScaleMode").Value = m_objTableInfo.mStrScaleMode) _
                        Select el
        If Tables.Count > 0 Then
            m_objTableElementNode = Tables(0)
            m_objTableElementNode.Remove()
            ' Only the Data child is removed; the table's attributes stay, so AddTableToTemplate
            ' does not rewrite them.
            If RemoveData Then m_objTableElementNode.RemoveNodes()
        End If

    End Function
    ''' <summary>
    ''' Find controller with same type, hard/software versions and Vent Mode and detach it from template.
    ''' </summary>
    ''' <remarks>Use with networks that look like same controllers with different VentModes (same as usr in 4.06).
    ''' This function used to find if same controllers saved with different Vent Mode.
    ''' Fro example cntroller with 4.03 soft/hardware version saved with Standard Vent Mode on connect to unit and
    ''' saved with Breeder Vent Mode on connect to unit.
    ''' </remarks>
    Private Sub CountControllersInTemplate()
        Dim Controllers = From el As XElement In m_objTemplateElement.Elements()
                          Where (el.Attribute("Type").Value = m_objControllerInfo.ControllerData.ControllerType.ToString And
                                 el.Attribute("MajorVersion").Value = m_objControllerInfo.ControllerData.ControllerVersionMajor And
                                 el.Attribute("MinorVersion").Value = m_objControllerInfo.ControllerData.ControllerVersionMinor And
                                 el.Attribute("ControllerVentMode").Value = m_objControllerInfo.VentMode) _
                         Select el
        If Controllers.Count > 0 Then
            m_objControllerNodeElement = Controllers(0)
            m_objControllerNodeElement.Remove()
        End If
    End Sub
    ''' <summary>
    ''' Find controller with given index in active template
    ''' </summary>
    ''' <param name="ControllerIndex">Index of controller under template node</param>
    Private Sub FindControllerInActiveTemplate(ControllerIndex As Integer)
        ' Loads only when ControllerIndex is a position in the list; an index past its end leaves
        ' the current controller and element as they were.
        If m_objCurrentTemplate.mlistExistController.Count > ControllerIndex Then
            m_objControllerNodeElement = m_objCurrentTemplate.mMainElement.Elements().ElementAtOrDefault(ControllerIndex)
            m_objControllerInfo = m_objCurrentTemplate.mlistExistController(ControllerIndex)
        End If
    End Sub
    Private Sub Save()
        m_objTemplateElement.Save(m_strOfflineFolder & m_strTemplateFileName)
    End Sub
    Private Sub LoadTemplates()
        ' Unlike TemplatesExists, this does not create the folder; GetFiles throws if it is
        ' missing.
        Dim FilesAtFolder() As String = IO.Directory.GetFiles(OfflineFolder, "*.xml")
        Dim E As Integer
        Dim strCurrentTemplate As String
        Dim controller As XElement
        m_listObjExistTemplates.Clear()
        ' Entry 0 is a default definition, so GetExistsTemplates always returns Nothing as its
        ' first item.
        m_listObjExistTemplates.Add(Nothing)
        For Each strCurrentTemplate In FilesAtFolder

            LoadTemplateFromFile(strCurrentTemplate)
            If m_objTemplateElement IsNot Nothing Then
                ' Templates without controller elements are not listed.
                If m_objTemplateElement.Elements().Count > 0 Then
                    m_objCurrentTemplate = Nothing
                    m_objCurrentTemplate.mMainElement = m_objTemplateElement
                    m_objCurrentTemplate.mTypeOfControllerInTemplate = m_objTemplateElement.Attribute("ControllerTypeTemplate")
                    ' ControllerID is not read from the file; it is set from increase(E), with E
                    ' restarting at 1 for each template.
                    E = 1 : m_objCurrentTemplate.mlistExistController = New List(Of ControllerInfoForDemo)
                    For Each controller In m_objTemplateElement.Elements()
                        ParseControllerDataFromControllerElement(controller)
                        m_objControllerInfo.ControllerData.ControllerID = increase(E)
                        m_objCurrentTemplate.mlistExistController.Add(m_objControllerInfo)
                    Next

                    m_listObjExistTemplates.Add(m_objCurrentTemplate)
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Load template file to memery and set m_objTemplateElement with root element
    ''' </summary>
    ''' <remarks>File always contains one root element, which is "Template", with different controllers as child nodes</remarks>
    Private Sub LoadTemplateFromFile(TemplateFileName As String)
        Try
            If IO.File.Exists(TemplateFileName) Then
                Dim XmlDoc As XDocument = XDocument.Load(TemplateFileName)
                ' If the file does not exist, m_objTemplateElement keeps the root of the
                ' previously loaded file; only a load error sets it to Nothing.
                m_objTemplateElement = XmlDoc.Root
            End If
        Catch ex As Exception
            m_objTemplateElement = Nothing
        End Try
    End Sub
    Private Sub ParseControllerDataFromControllerElement(ControllerElement As XElement)
        m_objControllerInfo = New ControllerInfoForDemo
        m_objControllerInfo.ControllerData.ControllerType = ControllerElement.Attribute("Type")
        m_objControllerInfo.ControllerData.ControllerVersionMajor = CInt(ControllerElement.Attribute("MajorVersion"))
        m_objControllerInfo.ControllerData.ControllerVersionMinor = CInt(ControllerElement.Attribute("MinorVersion"))
        m_objControllerInfo.ControllerData.ControllerVersionRevision = CInt(ControllerElement.Attribute("RevisionVersion"))
        m_objControllerInfo.VentMode = ControllerElement.Attribute("ControllerVentMode")
        m_objControllerInfo.IsBigEndian = ControllerElement.Attribute("IsBigEndian")
        m_objControllerInfo.ProtocolVersion = ControllerElement.Attribute("ProtocolVersion")
    End Sub
    ''' <summary>
    ''' Writes to the mixed template and then to the controller type's own template; both file names
    ''' depend on m_objControllerInfo.
    ''' </summary>
    Private Sub UpdateElementInTemplate(ByRef parent As XElement, ByRef child As XElement)
        SetWorkingTemplate(NetworkTemplate.Mixed)
        FindControllerInTemplate()
        parent.Add(child)
        m_objTemplateElement.Save(m_strOfflineFolder & m_strTemplateFileName)
        SetWorkingTemplate(NetworkTemplate.SingleType)
        FindControllerInTemplate()
        parent.Add(child)
        m_objTemplateElement.Save(m_strOfflineFolder & m_strTemplateFileName)
    End Sub
    ''' <summary>
    ''' Add controller to selected Template
    ''' </summary>
    ''' <param name="fControllerInfo">Information about controller</param>
    ''' <remarks> Duplications can be accured because of differnt VentModes</remarks>
    Public Sub AddController(fControllerInfo As ControllerInfoForDemo)
        m_objControllerInfo = fControllerInfo
        SetWorkingTemplate(NetworkTemplate.SingleType)
        ' A template with no controllers gets a placeholder controller first.
        If m_objTemplateElement.Elements.Count = 0 Then
            AddEmptyControllerElement()
        End If
        AddControllerToTemplate()
    End Sub
    ''' <summary>
    ''' Set active template on mainelement (XElement from XDocument) and controller type
    ''' </summary>
    Public Sub SetWorkingTemplate(Optional SelectedNetwotkTemplate As NetworkTemplate = NetworkTemplate.SingleType)

        m_enumNetworkTemplate = SelectedNetwotkTemplate
        Try
            If m_enumNetworkTemplate = NetworkTemplate.Mixed Then
                m_strTemplateFileName = NetworkTemplate.Mixed.ToString & "NetworkTemplate.xml"
            Else
                ' Single-type file name is "<ControllerType>_Template.xml", so m_objControllerInfo
                ' must be set before this call.
                m_strTemplateFileName = m_objControllerInfo.ControllerData.ControllerType & "_Template.xml"
            End If
            Dim XmlDoc As XDocument = XDocument.Load(m_strOfflineFolder & m_strTemplateFileName)
            m_objTemplateElement = XmlDoc.Root
        Catch ex As Exception
            WriteErrorToFile("clsOfflineManager", "SetWorkingTemplate", 0, 0, ex.ToString)
            ' A file missing or unreadable starts as an empty template of its own, not the one
            ' loaded before.
            CreateTemplateFile()
        End Try
    End Sub
    Public Function GetExistsTemplates() As List(Of String)
        Dim ReturnedList As New List(Of String)
        Try
            For Each temp As OfflineTemplateDef In m_listObjExistTemplates
                ReturnedList.Add(temp.mTypeOfControllerInTemplate)
            Next
        Catch ex As Exception
        End Try
        Return ReturnedList
    End Function
    ''' <summary>
    ''' The house number saved with the controller OfflinePing found.
    ''' </summary>
    Public ReadOnly Property HouseNumber() As Integer
        Get
            Return CInt(m_objControllerNodeElement.Attribute("HouseNumber"))
        End Get
    End Property
    Public Sub OfflinePing(ByVal DeviceID As Integer, ByRef DeviceInfo As DeviceProtocolPreferences)

        FindControllerInActiveTemplate(DeviceID)
        ' ControllerType must be the name of a ControllerType member or Enum.Parse throws;
        ' DeviceID is used as an index into the controller list.
        DeviceInfo.DeviceType = [Enum].Parse(GetType(ControllerType), m_objControllerInfo.ControllerData.ControllerType)
        DeviceInfo.IsBigEndian = m_objControllerInfo.IsBigEndian
        DeviceInfo.ProtocolVersion = m_objControllerInfo.ProtocolVersion
    End Sub
    ''' <summary>
    ''' The table's saved buffer, for cTable's offline read (called as cTable calls it: no offset).
    ''' The controller and table elements found are put back into the working template; a table not
    ''' saved gives False.
    ''' </summary>
    Public Overridable Function ReadData(ByRef buffer As Byte(), Primary As Byte, TableCommand As Byte, TableSize As UInt16, TableVersion As TableVersion, ScaleMode As String) As Boolean
        ' ReDim gives TableSize + 1 bytes (TableSize 10 gives 11), but the buffer is then
        ' replaced, so its final length comes from the stored hex data.
        ReDim buffer(TableSize)
        ' Primary is the house's number: its controller is the first kept under that number (none:
        ' past the end, so the one OfflinePing found stays).
        FindControllerInActiveTemplate(m_objCurrentTemplate.mMainElement.Elements().TakeWhile(Function(el) CInt(el.Attribute("HouseNumber")) <> Primary).Count())
        m_objTableInfo = New OfflineTableInfo("", TableCommand, TableVersion, "", "", ScaleMode)
        FindTableInTemplate()
        m_objTableDataElementNode = m_objTableElementNode.Element("Data")
        If m_objTableDataElementNode IsNot Nothing Then AddElementToTemplate(m_objControllerNodeElement, m_objTableElementNode)
        If m_objControllerNodeElement.HasAttributes Then AddElementToTemplate(m_objTemplateElement, m_objControllerNodeElement)
        If m_objTableDataElementNode Is Nothing Then Return False
        buffer = HexToBytes(m_objTableDataElementNode.Value)
        Return True
    End Function

    ''' <summary>
    ''' Saves a table's buffer, as read from the controller, under the controller last added with
    ''' AddController, in its type's template.
    ''' </summary>
    Public Sub AddTable(TableName As String, TableCommand As Byte, TableVersion As TableVersion, Buffer As Byte(), ScaleMode As String)
        m_objTableInfo = New OfflineTableInfo(TableName, TableCommand, TableVersion, BytesToHex(Buffer), "", ScaleMode)
        ' The template is read again: another house's manager may have saved its controller in it since.
        SetWorkingTemplate()
        AddTableToTemplate()
    End Sub


End Class
