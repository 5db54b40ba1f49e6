''' <summary>
''' One house's controller, found by the scan. The controller classes of each family inherit it:
''' the scan creates one per controller number that answers its ping, then CheckPassword,
''' StartConfigurationLoadProcess and, while the house is on show, ReadAndDisplayMainScreenData.
''' </summary>
Public Class cController
    Implements IDisposable

#Region " Variables & Objects "

    Protected m_objCommincationMessageAssembly As Object
    Protected m_intControllerNumber As Integer
    Protected m_enumControllerType As ControllerType
    Protected m_intControllerVerMajor As Integer
    Protected m_intControllerVerMinor As Integer
    Protected m_intControllerVerRevision As Integer
    Protected _IsBigEndian As Boolean
    Protected m_intGrowthDay As Integer
    Protected m_strControllerName As String = ""
    ''' <summary>
    ''' Late bound: each family puts its own TablesPreferencesInitiator here.
    ''' </summary>
    Protected m_objTablesConfigurator As Object
    Protected m_objMainScreenParametersManager As clsMainScreenParametersManager
    Protected m_objLanguageControl As Object
    Protected m_objControllerMenus As SolnoLio.clsControllerMenu
    Protected m_objHistoryDBManager As clsHistoryDBManager
    Protected _TableRelatedObjectList As List(Of Object)
    Protected m_objRelatedTableList As List(Of Object)
    Protected m_boolLoadConfigProcessSucceded As Boolean
    Protected m_boolLogReadHistory As Boolean
    Protected m_strHistoryTableRequestedKey As String
    Protected m_strRequestedTableMultiLanguageName As String
    Protected m_intRequestedControlleHistoryTableCurrentIndex As Integer
    Protected _RelaysLayout As Object()
    ''' <summary>
    ''' The controller's passwords: 0 owner, 1 to 5 users, 6 visitor (DalnoMex.PasswordLevel).
    ''' </summary>
    Protected control_pass(PasswordLevel.VISITOR) As Integer
    Protected m_listAvailableTablesForCollect As New List(Of String)

    Public PasswordRequired As Boolean
    ''' <summary>
    ''' Set by CheckPassword when the controller has a password the user must give.
    ''' </summary>
    Public AskUserForPWD As Boolean
    Public PasswordLevel As PasswordLevel
    Public MainPassword As Integer

#End Region

#Region " Constructor & Finalizer "

    Public Sub New(ByVal _objCommincationMessageAssembly As Object)
        m_objCommincationMessageAssembly = _objCommincationMessageAssembly
        m_objTablesConfigurator = New SolnoLio.TablesPreferencesInitiator(_objCommincationMessageAssembly)
        m_objMainScreenParametersManager = New clsMainScreenParametersManager
        m_objLanguageControl = modGlobals.Language
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ClearTableRelatedObjectsList()
            m_objTablesConfigurator = Nothing
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#Region " Properties "

    Public Property ControlNumber() As Integer
        Get
            Return m_intControllerNumber
        End Get
        Set(ByVal value As Integer)
            m_intControllerNumber = value
        End Set
    End Property

    Public ReadOnly Property ControllerType() As ControllerType
        Get
            Return m_enumControllerType
        End Get
    End Property

    Public ReadOnly Property LanguageControl() As Object
        Get
            Return m_objLanguageControl
        End Get
    End Property

    ''' <summary>
    ''' The controller's menu (built by BuildMenu), shown in the main window.
    ''' </summary>
    Public ReadOnly Property ControllerMenus() As SolnoLio.clsControllerMenu
        Get
            Return m_objControllerMenus
        End Get
    End Property

    Public ReadOnly Property MainScreenParametersManager() As clsMainScreenParametersManager
        Get
            Return m_objMainScreenParametersManager
        End Get
    End Property

    ''' <summary>
    ''' The password of one access level (DalnoMex.PasswordLevel).
    ''' </summary>
    Default Public ReadOnly Property Password(ByVal Level As Integer) As Integer
        Get
            Return control_pass(Level)
        End Get
    End Property

    Public ReadOnly Property ControllerInfo() As ControllerInfo
        Get
            Dim info As ControllerInfo
            info.ControllerID = m_intControllerNumber
            info.ControllerType = m_enumControllerType.ToString
            info.ControllerName = m_strControllerName
            info.ControllerVersionMajor = m_intControllerVerMajor
            info.ControllerVersionMinor = m_intControllerVerMinor
            info.ControllerVersionRevision = m_intControllerVerRevision
            Return info
        End Get
    End Property

#End Region

#Region " Scan "

    ''' <summary>
    ''' What the ping told of the controller.
    ''' </summary>
    Public Overridable Sub SetPingData(ByVal ControllerNumber As Integer, ByVal Type As Integer, ByVal ProtocolVersion As Integer, ByVal IsBigEndian As Boolean)
        m_intControllerNumber = ControllerNumber
        m_enumControllerType = CType(Type, ControllerType)
        m_intControllerVerMajor = ProtocolVersion
        _IsBigEndian = IsBigEndian
    End Sub

    ''' <summary>
    ''' Reads the controller's passwords and sets AskUserForPWD when one must be given. A family
    ''' without passwords asks none.
    ''' </summary>
    Public Overridable Sub CheckPassword()
        PasswordRequired = False
        AskUserForPWD = False
    End Sub

    ''' <summary>
    ''' Reads what the controller is (ReceiveOnce), then builds its menu and table preferences.
    ''' </summary>
    Public Overridable Function StartConfigurationLoadProcess() As Boolean
        m_boolLoadConfigProcessSucceded = False
        CreateMainScreenObject()
        ReceiveOnce()
        LoadMainScreenParameters()
        If Not m_boolLoadConfigProcessSucceded Then Return False
        InitiateTablePreferences()
        BuildMenu()
        Return True
    End Function

    Public Overridable Function GetControllerSignature(Optional ByVal UpdateSignature As Boolean = False, Optional ByVal FirstLoad As Boolean = False) As Boolean
        Return True
    End Function

    Public Overridable Sub ReceiveOnce()
        m_boolLoadConfigProcessSucceded = True
    End Sub

    Public Overridable Sub CreateMainScreenObject()
    End Sub

    Public Overridable Function ReadAndDisplayMainScreenData() As MainScreenTableReadProcessStates
        Return MainScreenTableReadProcessStates.DisplayTable
    End Function

    ''' <summary>
    ''' The main screen values of this controller type and version, from the main screen parameters
    ''' file of the language folder (the column of the settings' language names them).
    ''' </summary>
    Protected Sub LoadMainScreenParameters()
        Dim strFile As String = modConsts.LanguageFolder & modGlobals.MAIN_SCREEN_PARAMETERS_FILE
        If Not IO.File.Exists(strFile) Then Exit Sub
        m_objMainScreenParametersManager = New clsMainScreenParametersManager(strFile, modGlobals.config_set.global_set.languageIndex)
        m_objMainScreenParametersManager.LoadSpecificTypes(New List(Of Object)({New Object() {m_enumControllerType, m_intControllerVerMajor, m_intControllerVerMinor, m_intControllerVerRevision}}))
    End Sub

    Public Overridable Sub InitiateTablePreferences()
        m_objTablesConfigurator.IsBigEndian = _IsBigEndian
        m_objTablesConfigurator.DeviceID = m_intControllerNumber
        m_objTablesConfigurator.LangCollection = m_objLanguageControl
        m_objTablesConfigurator.CurrentUserPassword = PasswordLevel
        m_objTablesConfigurator.SetForm = modGlobals.g_frmMainForm
        m_objTablesConfigurator.EventManager = modGlobals.EventManagerObj
    End Sub

    Public Overridable Function BuildMenu() As Boolean
        Return False
    End Function

    Public Overridable Function TablesAssemblyName() As String
        Return ""
    End Function

#End Region

#Region " Tables "

    Public Overridable Sub SetReferenceToRequestedControllerTable(ByVal MenuName As String, ByVal RequestedTableKey As String, ByVal RequestedTableLangaugeName As String, ByRef GridEventsRequest As List(Of TableGridEventsHandlerDefinition))
    End Sub

    Public Overridable Sub SetReferenceToHistoryDBPropertyCommand(ByRef _TableObj As SolnoLio.cTable, ByRef RequestedTableKey As String)
    End Sub

    Public Overridable Sub SetReferenceToHistoryCommand(ByRef _TableObj As SolnoLio.cTable, ByRef RequestedTableKey As String)
    End Sub

    Public Overridable Sub Set_Refernce(ByVal table_caption As String)
    End Sub

    ''' <summary>
    ''' Reads back from the table on show the values this controller keeps (btnSet sends them).
    ''' </summary>
    Public Overridable Sub UpdateVariables()
    End Sub

    Protected Sub ClearTableRelatedObjectsList()
        If _TableRelatedObjectList IsNot Nothing Then _TableRelatedObjectList.Clear()
    End Sub

    ''' <summary>
    ''' The related tables the caller put in _TableRelatedObjectList (a new list when there is none)
    ''' take the preferences, pointed at each in turn, and the list, in which they find by type name
    ''' the related tables they read with; the preferences then point at the list. Callers set the
    ''' preferences of their own table again after it.
    ''' </summary>
    Protected Overridable Sub InitiateRelatedTable()
        If _TableRelatedObjectList Is Nothing Then _TableRelatedObjectList = New List(Of Object)
        m_objRelatedTableList = _TableRelatedObjectList
        For Each objTable As Object In _TableRelatedObjectList
            m_objTablesConfigurator.TableName = objTable.TableName
            m_objTablesConfigurator.TableCaption = objTable.TableCaption
            objTable.InitializeTable(m_objTablesConfigurator, _TableRelatedObjectList)
        Next
        m_objTablesConfigurator.RelatedTables = _TableRelatedObjectList
    End Sub

    ''' <summary>
    ''' The preferences the main screen table reads before the table preferences are complete.
    ''' </summary>
    Protected Overridable Sub InitMainScreenTableData()
        m_objTablesConfigurator.IsBigEndian = _IsBigEndian
        m_objTablesConfigurator.LangCollection = m_objLanguageControl
        m_objTablesConfigurator.DeviceID = m_intControllerNumber
    End Sub

    Protected Sub InitializeRequestedTableObject(ByVal _TableObj As Object, ByVal TableMultiLanguageName As String)
        _TableObj.TableLangaugeName = TableMultiLanguageName
        _TableObj.IsBigEndian = _IsBigEndian
        _TableObj.GrowthDay = m_intGrowthDay
    End Sub

    ''' <summary>
    ''' The table becomes the one btnSet sends.
    ''' </summary>
    Protected Overridable Sub PrepareToShowTable()
        modGlobals.SetTableObj = modGlobals.TableObj
    End Sub

    Protected Overridable Sub StartReadTableProcess()
        If modGlobals.TableObj Is Nothing Then Exit Sub
        If ReadRequestedTable() Then
            modGlobals.TableObj.CopyData(DataDirection.DeviceToView)
        ElseIf IsOffline Then
            ShowNoOfflineTable()
        End If
    End Sub

    ''' <summary>
    ''' A table the house's offline template does not hold has no values: none is on show, and the
    ''' message line says so.
    ''' </summary>
    Protected Sub ShowNoOfflineTable()
        modGlobals.TableObj = Nothing
        If modGlobals.g_frmMainForm IsNot Nothing Then modGlobals.g_frmMainForm.DisplayUserMessage(modGlobals.Language("COMMON_Offline_No_Table"), m_intControllerNumber, True, False, True)
    End Sub

    ''' <summary>
    ''' The house's history database, opened once.
    ''' </summary>
    Public ReadOnly Property HistoryDBManager As clsHistoryDBManager
        Get
            If m_objHistoryDBManager Is Nothing Then m_objHistoryDBManager = New clsHistoryDBManager(HistoryFolder, modGlobals.config_set.global_set.Item(modGlobals.config_set.comm_set.conn_type), ControllerInfo)
            Return m_objHistoryDBManager
        End Get
    End Property

    ''' <summary>
    ''' Reads the table on show; True when it read.
    ''' </summary>
    Protected Overridable Function ReadRequestedTable() As Boolean
        Return modGlobals.TableObj.ReadData(CByte(m_intControllerNumber), 0)
    End Function

    Protected Sub LoadMainScreenParametersToGrid()
        If modGlobals.g_frmMainForm IsNot Nothing Then modGlobals.g_frmMainForm.ShowMainScreen(Me)
    End Sub

#End Region

#Region " Collect and settings "

    Public Overridable Function GetCollectHistoryTablesList() As List(Of Object)
        Return New List(Of Object)
    End Function

    Public Overridable Function GetCollectNoneHistoryTablesList() As List(Of Object)
        Return New List(Of Object)
    End Function

    Public Overridable Function SaveAndLoadWhereClauseQuery() As List(Of String)
        Return New List(Of String)
    End Function

    Public Overridable Function IsSupportNetAlarmCommand() As Boolean
        Return False
    End Function

    ''' <summary>
    ''' The house's history folder: its history database, and its Excel files in EXCEL_Files.
    ''' </summary>
    Public ReadOnly Property HistoryFolder() As String
        Get
            Return IO.Path.Combine(modConsts.HistoryFolder, modGlobals.config_set.global_set.Item(modGlobals.config_set.comm_set.conn_type), "House" & m_intControllerNumber)
        End Get
    End Property

    ''' <summary>
    ''' Reads into a history table the records its controller holds past those saved in the house's
    ''' history database: the index table of its key tells how many there are, then block by block,
    ''' each block's records added on a task that saves the table at the end. A table that is no
    ''' history table keeps the records it has.
    ''' </summary>
    Public Overridable Function ReadHistoryTable(ByVal Table As Object) As Boolean
        Dim objHistory As SolnoLio.cHistoryTable = TryCast(Table, SolnoLio.cHistoryTable)
        If objHistory Is Nothing Then Return True
        ' A table that holds no records (the Platinum history setup) is read whole.
        If TypeOf Table Is PlatinumPro.cPlatinumProHistoryTable AndAlso Not CType(Table, PlatinumPro.cPlatinumProHistoryTable).IsHistoryTable Then
            Dim byteArrayTable(objHistory.TableSize) As Byte
            ' Offline, the buffer kept when it was read; online, in blocks of whole items, each its selected flag and group (2 bytes).
            If IsOffline Then
                If Not m_objTablesConfigurator.OfflineManager.ReadData(byteArrayTable, CByte(m_intControllerNumber), CByte(Table.TableCmd), CUShort(Table.TableSize), Table.Table_Version, CStr(Table.ScaleMode)) Then
                    ' Not kept: as a table the template does not hold, the setup on show shows none.
                    If modGlobals.TableObj Is Table Then ShowNoOfflineTable()
                    Return False
                End If
            ElseIf Not m_objCommincationMessageAssembly.ReadMessage(byteArrayTable, CByte(m_intControllerNumber), CUShort(objHistory.TableCmd), CUShort(objHistory.TableSize), CUShort(0), CByte(objHistory.Table_Version), 2) Then
                Return False
            End If
            objHistory.ConvertSettingHexStringToByteBuffer(Utilities.BytesToHex(byteArrayTable))
            objHistory.CopyData(DataDirection.Receive)
            KeepTableForOffline(objHistory)
            Return True
        End If
        HistoryDBManager.LoadHistoryDB(objHistory)
        objHistory.SaveHistoryTableDatabaseFunction = AddressOf m_objHistoryDBManager.SaveHistoryDB
        Dim objIndex As SolnoLio.cTable = Nothing
        SetReferenceToHistoryDBPropertyCommand(objIndex, objHistory.TableName)
        If objIndex Is Nothing OrElse Not objIndex.ReadData(CByte(m_intControllerNumber), CUShort(0)) Then Return False
        objIndex.CopyData(DataDirection.Receive)
        objHistory.CurrentControllerTableIndex = CType(objIndex, Object).CurrentControllerTableIndex
        objHistory.StartReadProcess()
        Dim objSaving As Task = Task.Factory.StartNew(AddressOf objHistory.DequeueData)
        Dim boolRead As Boolean = True
        Do Until objHistory.DoneReadProcess()
            boolRead = objHistory.ReadData(CByte(m_intControllerNumber), 0, CUShort(0))
            If Not boolRead Then Exit Do
            objHistory.ProcessReceivedBlockOfData()
        Loop
        objSaving.Wait()
        Return boolRead
    End Function

    Protected Sub SetAvailableTablesForCollect()
        m_listAvailableTablesForCollect.Clear()
        For Each objTable As Object In GetCollectHistoryTablesList()
            m_listAvailableTablesForCollect.Add(objTable.TableName)
        Next
    End Sub

    Protected Function IsTableSelectForCollect(ByVal TableName As String) As Boolean
        Return m_listAvailableTablesForCollect.Count = 0 OrElse m_listAvailableTablesForCollect.Contains(TableName)
    End Function

    Protected Sub AddCollectTableToCollectList(ByRef ListCollectTables As List(Of Object), ByVal TableName As String, ByVal TableObject As Object)
        TableObject.TableName = TableName
        ListCollectTables.Add(TableObject)
    End Sub

    ''' <summary>
    ''' The house reads its tables from the buffers the offline manager saved, with no controller.
    ''' </summary>
    Public Sub SetOffline(ByVal OfflineManager As clsOfflineManager)
        m_objTablesConfigurator.OfflineMode = True
        m_objTablesConfigurator.OfflineManager = OfflineManager
    End Sub

    Public ReadOnly Property IsOffline() As Boolean
        Get
            Return m_objTablesConfigurator.OfflineMode
        End Get
    End Property

    Private m_objOfflineSaving As clsOfflineManager

    ''' <summary>
    ''' Keeps the buffer of a table read from the controller, and those of the related tables read
    ''' with it (not theirs: a related table may name the table again), in the house's offline
    ''' template, so the house opens offline with these values; a table with no command of its own
    ''' has none, and the template reads a command of one byte.
    ''' </summary>
    Public Sub KeepTableForOffline(ByVal Table As Object, Optional ByVal WithRelatedTables As Boolean = True)
        If IsOffline OrElse Table Is Nothing Then Exit Sub
        If WithRelatedTables AndAlso Table.RelatedObjects IsNot Nothing Then
            For Each objRelated As Object In Table.RelatedObjects
                KeepTableForOffline(objRelated, False)
            Next
        End If
        If Table.TableCmd = 0 OrElse Table.TableCmd > Byte.MaxValue Then Exit Sub
        Try
            ' A table that read nothing (a history with no record past those saved, a table that
            ' could not be set up) has no buffer to keep.
            If GetType(SolnoLio.cTable).GetField("conv_buf", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Table) Is Nothing Then Exit Sub
            KeepBufferForOffline(CStr(Table.TableName), CByte(Table.TableCmd), CType(Table.Table_Version, TableVersion), Utilities.HexToBytes(Table.ConvertTableBufferToHexString), CStr(Table.ScaleMode))
        Catch ex As Exception
            Utilities.WriteErrorToFile("cController", "KeepTableForOffline", CByte(m_intControllerNumber), , ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Keeps a buffer read from the controller under its command in the house's offline template
    ''' (a table's, or one read with no table, such as the Platinum commands list).
    ''' </summary>
    Protected Sub KeepBufferForOffline(ByVal Name As String, ByVal Command As Byte, ByVal Version As TableVersion, ByVal Buffer() As Byte, ByVal ScaleMode As String)
        If IsOffline Then Exit Sub
        Try
            If m_objOfflineSaving Is Nothing Then
                IO.Directory.CreateDirectory(modConsts.OfflineFolder)
                Dim objInfo As New ControllerInfoForDemo
                objInfo.ControllerData = ControllerInfo
                objInfo.VentMode = ""
                objInfo.IsBigEndian = _IsBigEndian
                objInfo.ProtocolVersion = m_intControllerVerMajor
                m_objOfflineSaving = New clsOfflineManager
                m_objOfflineSaving.AddController(objInfo)
            End If
            m_objOfflineSaving.AddTable(Name, Command, Version, Buffer, ScaleMode)
        Catch ex As Exception
            Utilities.WriteErrorToFile("cController", "KeepBufferForOffline", CByte(m_intControllerNumber), , ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The tables a settings file holds, one per box of frmLoadSettingTables.
    ''' </summary>
    Public Overridable Sub DownloadControllerSettings_CreateTablesList(ByRef Tables() As SolnoLio.cTable)
        Tables = New SolnoLio.cTable() {}
    End Sub

    Public Overridable Sub Arrange_Tables_To_Load_Form(ByVal TablesCheckBoxes() As CheckBox)
    End Sub

    Public Overridable Sub Mark_Tables(ByVal TablesCheckBoxes() As CheckBox, ByVal Index As Integer)
    End Sub

#End Region

End Class
