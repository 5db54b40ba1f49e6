''' <summary>
''' Base of the controller families that read their main screen as one table (RSC2 and the like),
''' and the house the scan shows when the class of its controller type is not in the build.
''' </summary>
Public Class EmptyController
    Inherits cController

    ''' <summary>
    ''' The family's main screen table (late bound: each family has its own).
    ''' </summary>
    Protected m_objMainScreen As Object
    Protected m_objListCollectTables As New List(Of Object)
    ''' <summary>
    ''' The menu file of the controller type, in the language folder.
    ''' </summary>
    Protected m_strControlTypeLanguageFile As String

    Public Sub New(ByVal _objCommincationMessageAssembly As Object)
        MyBase.New(_objCommincationMessageAssembly)
        m_strControlTypeLanguageFile = modConsts.LanguageFolder & TablesAssemblyName().Replace(" ", "_") & "_MENU.CSV"
    End Sub

    ''' <summary>
    ''' The main screen table (made by CreateMainScreenObject) gets the preferences it reads with.
    ''' </summary>
    Protected Overrides Sub InitMainScreenTableData()
        MyBase.InitMainScreenTableData()
        If m_objMainScreen IsNot Nothing Then m_objMainScreen.InitializeTable(m_objTablesConfigurator)
    End Sub

End Class
