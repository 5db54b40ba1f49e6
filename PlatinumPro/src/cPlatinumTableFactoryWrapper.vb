''' <summary>
''' A table that stands for a family of tables: the factory hands it out, and the controller then
''' calls CreateTable with its preferences to get the member of the family that fits the
''' controller (ControlMode, MinMaxLevel).
''' </summary>
Public Class cPlatinumTableFactoryWrapper
    Inherits cPlatinumProTable
    Implements IPlatinumTableFactory

    Protected m_objActiveObject As cTable
    Protected m_objTablePreferncesSet As Object
    Protected m_strTableContainerAssemblyName As String

    ''' <summary>
    ''' Name of the assembly that holds the tables (the controller's TablesAssemblyName).
    ''' </summary>
    Public Property TableContainerAssemblyName() As String
        Get
            Return m_strTableContainerAssemblyName
        End Get
        Set(value As String)
            m_strTableContainerAssemblyName = value
        End Set
    End Property

    Public Overridable Function CreateTable(ByVal TablePreferncesSet As Object) As cTable Implements IPlatinumTableFactory.CreateTable
        Return Nothing
    End Function

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        m_objTablePreferncesSet = TablePreferncesSet
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    ''' <summary>
    ''' Creates a table class by its name, from this assembly or, when FromContainerAssembly, from
    ''' the assembly named by TableContainerAssemblyName; Initialize hands it the preferences this
    ''' wrapper was initialized with.
    ''' </summary>
    Public Function CreateObjectReference(ByVal ClassName As String, ByVal FromContainerAssembly As Boolean, ByVal Initialize As Boolean) As Object
        Dim objAssembly As System.Reflection.Assembly = Me.GetType.Assembly
        If FromContainerAssembly AndAlso Not String.IsNullOrEmpty(m_strTableContainerAssemblyName) Then
            objAssembly = System.Reflection.Assembly.Load(m_strTableContainerAssemblyName)
        End If
        Dim objType As Type = objAssembly.GetType(Me.GetType.Namespace & "." & ClassName)
        If objType Is Nothing Then objType = objAssembly.GetExportedTypes.FirstOrDefault(Function(x) x.Name = ClassName)
        If objType Is Nothing Then Return Nothing
        Dim objTable As Object = Activator.CreateInstance(objType)
        If Initialize AndAlso TypeOf objTable Is cTable Then
            CType(objTable, cTable).InitializeTable(m_objTablePreferncesSet, _RelatedObjects)
        End If
        Return objTable
    End Function

End Class
