Imports System.ComponentModel
Imports System.Management
Imports System.Runtime.InteropServices
Imports System.Threading

Partial Public Class clsWMI
    Public Event DoneQuery(Successed As Boolean)
#Region "Declarations"
    Private _QueryNamespace As String
    Private _RecursiveSearch As Boolean
    Private _WMI_NameSpace As New List(Of WMI_NameSpace)
    Private _SearchedValue As Object
    Private _QueryThread As System.Threading.Thread
    Private _QueryStatus As QUERY_STATUS
    Private _QueryStr As String

    Public Enum QUERY_STATUS
        IDLE = 0
        RUNNING = 1
        DONE_OK = 2
        DONE_FAILED = 3
    End Enum
#End Region

    ''' <summary>
    ''' Templates are full WQL statements meant for the query argument of RunQuery. The third and
    ''' fifth narrow the first and fourth to modem-like and COM-port-like devices.
    ''' </summary>
    Private _QueryTemplates() As String = _
        {"SELECT * FROM Win32_POTSModem", _
         "SELECT * FROM Win32_SerialPort", _
         "SELECT * FROM Win32_POTSModem " & vbCrLf & _
         " WHERE " & vbCrLf & _
         " PNPDeviceID like '%MODEM%' or " & vbCrLf & _
         " DeviceID LIKE '%Modem%' or " & vbCrLf & _
         " Name LIKE '%Modem%'  or " & vbCrLf & _
         " Caption LIKE '%Modem%' or " & vbCrLf & _
         " DeviceType LIKE '%Modem%'", _
         "SELECT * FROM Win32_PnPEntity", _
         "SELECT * FROM Win32_PnPEntity " & vbCrLf & _
         " WHERE " & vbCrLf & _
         " Service = 'Ser2pl' or " & vbCrLf & _
         " Service = 'Serial'  or " & vbCrLf & _
         " Name like '%(COM%' "}
    ''' <summary>
    ''' The property returns the template array itself, so changes made by a caller change the
    ''' templates for this instance.
    ''' </summary>
    Public ReadOnly Property QueryTemplates() As String()
        Get
            Return _QueryTemplates
        End Get

    End Property

#Region "Class WMIClass"
    Private Structure WMIClass
        Public WMI_ClassName As String
        Public WMI_ClassProperties As List(Of String)
        ''' <summary>
        ''' Initialzie
        ''' </summary>
        ''' <param name="_WMI_ClassName">Class name</param>
        Public Sub Init(_WMI_ClassName As String)
            WMI_ClassName = _WMI_ClassName
            WMI_ClassProperties = New List(Of String)
        End Sub

    End Structure
#End Region

#Region "Namespace + class"
    Partial Private Structure WMI_NameSpace

        Public WMI_Namespace As String
        Public NamespaceClasses As List(Of WMIClass)

        ''' <summary>
        ''' Initialzie
        ''' </summary>
        ''' <param name="_WMI_Namespace">Namespace</param>
        Public Sub Init(_WMI_Namespace As String)
            WMI_Namespace = _WMI_Namespace
            NamespaceClasses = New List(Of WMIClass)
        End Sub

        ''' <summary>
        ''' Add class to namespace
        ''' </summary>
        ''' <param name="ClassName">Class name</param>
        Public Sub AddClass(ClassName As String)
            ' A WMIClass needs Init to create its property list. Without it WMI_ClassProperties
            ' stays Nothing.
            Dim cls As WMIClass
            cls = New WMIClass
            cls.Init(ClassName)
            NamespaceClasses.Add(cls)

        End Sub

        ''' <summary>
        ''' Find compares class names against this field, so it must be set before Find is used.
        ''' </summary>
        Public _SearchedValue As String
        ''' <summary>
        ''' Find class
        ''' </summary>
        ''' <param name="item">Class to check</param>
        ''' <returns>True if the class name is the searched value</returns>
        Private Function Find(item As WMIClass) As Boolean

            If item.WMI_ClassName = _SearchedValue Then
                Return True
            Else
                Return False
            End If
        End Function


        Public ReadOnly Property WMI_NamespaceClasses() As String()
            Get
                Dim lst As List(Of String)
                lst = New List(Of String)
                For Each itm In Me.NamespaceClasses
                    lst.Add(itm.WMI_ClassName)
                Next
                Return lst.ToArray
            End Get
        End Property


    End Structure
#End Region

#Region "New"
    ''' <summary>
    ''' New
    ''' </summary>
    Public Sub New()
        QueryStatus = QUERY_STATUS.IDLE
    End Sub
#End Region

    ''' <summary>
    ''' Retrieve all namespaces
    ''' </summary>
    ''' <value>List of namespaces</value>
    ''' <returns>Array of namespaces</returns>
    Public ReadOnly Property WMI_Namespaces As String()
        Get
            Dim lst As List(Of String)
            Dim itm As WMI_NameSpace
            lst = New List(Of String)
            For Each itm In _WMI_NameSpace
                lst.Add(itm.WMI_Namespace)
            Next
            Return lst.ToArray
        End Get
    End Property

    ''' <summary>
    ''' Retreive all classes relating to a namespace
    ''' </summary>
    ''' <param name="WMI_Namespace">Namespace</param>
    ''' <value>List of classes</value>
    ''' <returns>Array of classes</returns>
    Default Public ReadOnly Property WMI_NamespacesClasses(WMI_Namespace As String) As String()
        Get
            Dim f As Object
            Dim r As WMI_NameSpace
            ' Find takes only the item, so the target name reaches it through _SearchedValue,
            ' which must be set before List.Find runs.
            _SearchedValue = WMI_Namespace
            f = _WMI_NameSpace.Find(AddressOf Find)

            If f IsNot Nothing Then
                r = f
                ' List.Find returns a default WMI_NameSpace when nothing matches, and boxing it
                ' makes f non-Nothing, so this check is what returns Nothing for an unknown
                ' namespace.
                If r.NamespaceClasses Is Nothing Then Return Nothing
                Return r.WMI_NamespaceClasses

            Else
                Return Nothing

            End If


        End Get

    End Property

    Public ReadOnly Property WMI_ClassProperties(WMI_ClassName As String) As String()
        Get
            Dim f As Object
            Dim r As WMI_NameSpace
            _SearchedValue = WMI_ClassName
            f = FindClass(WMI_ClassName)

            If f IsNot Nothing Then
                r = f
                Return r.ClassProperties(WMI_ClassName)

            Else
                Return Nothing

            End If

        End Get
    End Property

    Public Property QueryStatus() As QUERY_STATUS
        Get
            Return _QueryStatus
        End Get
        Set(ByVal value As QUERY_STATUS)
            _QueryStatus = value
        End Set
    End Property

    ''' <summary>
    ''' The structure is passed ByRef so the caller's variable receives the changes made here.
    ''' </summary>
    Private Sub QueryNamespacesClasses(ByRef WMI_Namespace As WMI_NameSpace)
        Try

            ' meta_class returns class definitions, not instances, so this lists the schema of the
            ' namespace.
            Dim searcher As New ManagementObjectSearcher(New ManagementScope(WMI_Namespace.WMI_Namespace), New WqlObjectQuery("select * from meta_class"), Nothing)
            For Each classname As ManagementClass In searcher.Get()

                For Each qualifier As QualifierData In classname.Qualifiers
                    ' Only classes marked dynamic (served by a provider) or static (stored in the
                    ' repository) are listed. Abstract and system classes are skipped.
                    If qualifier.Name.Equals("dynamic") Or qualifier.Name.Equals("static") Then

                        WMI_Namespace.AddClass(classname("__CLASS"))

                        WMI_Namespace.ClassProperties(classname("__CLASS")) = QueryWMIClassesProperties(WMI_Namespace.WMI_Namespace, classname("__CLASS"))

                    End If
                Next
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Function QueryWMIClassesProperties(WMI_NameSpace As String, WMI_Class As String) As String()
        Dim managedClass As ManagementClass
        Dim mgo As ObjectGetOptions
        Dim lst As List(Of String)
        ' No context, no timeout and amended qualifiers on. An exception here goes to the Catch in
        ' QueryNamespacesClasses.
        mgo = New ObjectGetOptions(Nothing, TimeSpan.MaxValue, True)
        managedClass = New ManagementClass(WMI_NameSpace, WMI_Class, mgo)
        lst = New List(Of String)
        managedClass.Options.UseAmendedQualifiers = True
        For Each prop As PropertyData In managedClass.Properties
            lst.Add(prop.Name)

        Next
        Return lst.ToArray
    End Function

    ''' <summary>
    ''' Find a class
    ''' </summary>
    ''' <param name="ClassName">Class name</param>
    ''' <returns>Namespace class belongs</returns>
    Private Function FindClass(ClassName As String) As WMI_NameSpace

        ' With no match the function ends without a Return and yields a default WMI_NameSpace.
        For Each Isn As WMI_NameSpace In _WMI_NameSpace
            If Isn(ClassName) >= 0 Then
                Return Isn
            End If
        Next

    End Function

    ''' <summary>
    ''' Find namespace
    ''' </summary>
    ''' <param name="item">Namespace to check</param>
    ''' <returns>True if the namespace is the searched value</returns>
    Private Function Find(item As WMI_NameSpace) As Boolean

        If item.WMI_Namespace = _SearchedValue Then
            Return True
        Else
            Return False
        End If
    End Function

#Region "Query Namespaces"
    ''' <summary>
    ''' Query for namespaces recrusively
    ''' </summary>
    Private Sub QueryNamespaces()
        Try
            Dim nsClass As New System.Management.ManagementClass(New System.Management.ManagementScope(_QueryNamespace), New System.Management.ManagementPath("__namespace"), Nothing)
            Dim strParentNamespace As String = _QueryNamespace
            Dim Isn As WMI_NameSpace
            Isn = New WMI_NameSpace
            ' The entry is for the namespace being enumerated, added once whether or not it has
            ' children, and it is kept only when at least one class qualifies.
            Isn.Init(strParentNamespace)

            QueryNamespacesClasses(Isn)
            If Isn.NamespaceClasses.Count > 0 Then
                _WMI_NameSpace.Add(Isn)
            End If
            For Each ManagementObject As ManagementObject In nsClass.GetInstances
                With ManagementObject
                    ' The recursive call takes its path from _QueryNamespace rather than a
                    ' parameter, so the child's path is set here first, each sibling's from the
                    ' path of the namespace being enumerated.
                    _QueryNamespace = strParentNamespace & "\" & .Item("Name").ToString
                    If _RecursiveSearch Then QueryNamespaces()


                End With
            Next
            ' Every level of the recursion sets the status on exit, but keeps a failure a nested
            ' level set, so the outer levels do not report it as done OK.
            If QueryStatus <> QUERY_STATUS.DONE_FAILED Then QueryStatus = QUERY_STATUS.DONE_OK
        Catch ex As Exception
            QueryStatus = QUERY_STATUS.DONE_FAILED
        End Try
    End Sub
#End Region

    Private Function BuildQuery(class_to_query As String, Optional proprties() As String = Nothing) As String
        Dim str As String
        str = "SELECT * FROM " & class_to_query

        If proprties IsNot Nothing Then

        End If
        Return str
    End Function

#Region "Load Namespaces"
    ''' <summary>
    ''' Load namespaces
    ''' </summary>
    ''' <param name="WMI_Namespace">Root namespace</param>
    ''' <param name="RecursiveSearch">True to query recursivly for namespace</param>
    Public Sub LoadNamespaces(Optional ByVal WMI_Namespace As String = "root", Optional ByVal RecursiveSearch As Boolean = False)
        ' These fields must be set before the thread starts, because QueryNamespaces reads them.
        _QueryNamespace = WMI_Namespace
        _RecursiveSearch = RecursiveSearch
        QueryStatus = QUERY_STATUS.RUNNING
        _QueryThread = New System.Threading.Thread(New ThreadStart(AddressOf QueryNamespaces))
        _QueryThread.Start()
    End Sub

#End Region

    ''' <summary>
    ''' Run query
    ''' </summary>
    ''' <param name="namespace_to_query">Namespace</param>
    ''' <param name="class_to_query">Class</param>
    ''' <returns>Text of the query results, or the error text</returns>
    ''' <remarks>Without property names only Name and Caption are listed. To list other properties, pass a collection of property names ('properties').</remarks>
    Public Function RunQuery(namespace_to_query As String, class_to_query As String, Optional ByVal query As String = Nothing, Optional ByVal properties As Object = Nothing) As String
        Dim str As String
        Dim searcher As ManagementObjectSearcher
        searcher = New ManagementObjectSearcher(namespace_to_query, query)
        Dim rs As String = ""
        Try
            For Each classname As ManagementObject In searcher.Get()

                rs &= "-----------------------------------" & vbCrLf
                rs &= "-----------------------------------" & vbCrLf
                ' properties is late bound, so the object passed must expose Count and enumerate
                ' property names as strings.
                If properties IsNot Nothing AndAlso properties.count > 0 Then
                    For Each prop As String In properties
                        ' An unknown property name throws here, and the whole result becomes the
                        ' error text rather than partial output.
                        rs += prop + ": " + classname(prop) + vbCrLf
                    Next
                Else
                    ' Without property names only Name and Caption are printed for each object.
                    rs += "Name : " + classname("Name") + vbCrLf
                    rs += "Caption : " + classname("Caption") + vbCrLf

                End If
                rs += vbCrLf & vbCrLf
            Next
            ' If nothing matches, the result is an empty string, not an error.
            str = rs
        Catch ex As Exception
            str = "Error: " & ex.ToString
        End Try
        Return str

    End Function


End Class
