#Region " Imports "

Imports DalnoMex

#End Region ' ------------------------------------- Imports --------------------------------------


''' <summary>
''' Controller for RSC2 weighing scales. A broiler has one scale and one curve type; a breeder has
''' two scales, each with its own curve setting.
''' </summary>
Public Class cControl_RSC2
    Inherits EmptyController

#Region " Const & Enums "

    ''' <summary>
    ''' Default number of rows in the Sensor table to read or display.
    ''' </summary>
    Protected default_nof_sensors_rows As Short = 9
    ''' <summary>
    ''' Default number of rows in the Switch table to read or display.
    ''' </summary>
    Protected default_nof_status_rows As Short = 9
    Protected Const ALARM_MAINSCREEN_INDEX As Byte = 0
    ''' <summary>
    ''' Only the broiler curve type is compared with this; breeder scales use a greater-than-1 test
    ''' instead.
    ''' </summary>
    Protected Const CURVE_TYPE_AUTO As Byte = 0

#End Region ' Const & Enums


#Region " Variables & Objects "


    'Version 7
    Protected m_enumRSC2ype As RSC2_TYPES
    ''' <summary>
    ''' Set from the main screen read and from UpdateVariables. Read by GetCurveType,
    ''' ControlMenuTables and InitiateTablePreferences.
    ''' </summary>
    Protected m_byteRSC2CurveType As Byte
    Protected m_byteRSC2CurveScale1 As Byte
    Protected m_byteRSC2CurveScale2 As Byte


#End Region ' Variables & Objects

#Region " Constructor & Finalizer "

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="_objCommincationMessageAssembly"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal _objCommincationMessageAssembly As Object)
        MyBase.New(_objCommincationMessageAssembly)

        ' Any configurator left by the base constructor is disposed and replaced with the RSC2
        ' type, which carries the curve and type fields.
        Utilities.DisposeObject(m_objTablesConfigurator)
        m_objTablesConfigurator = New RSC2TablesPreferencesInitiatorObj(_objCommincationMessageAssembly)

    End Sub

#End Region ' Constructor & Finalizer


#Region " Properties "


    ''' <summary>
    ''' Initiate Table Configurator.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub InitiateTablePreferences()
        Try
            ' The base preferences are set first; the RSC2 fields are copied afterwards.
            MyBase.InitiateTablePreferences()

            m_objTablesConfigurator.ControllerType = m_enumControllerType
            m_objTablesConfigurator.ControllerVersionMajor = m_intControllerVerMajor
            m_objTablesConfigurator.ControllerVersionMinor = m_intControllerVerMinor
            m_objTablesConfigurator.ControllerVersionRevision = m_intControllerVerRevision


            m_objTablesConfigurator.RSC2Type = m_enumControllerType
            m_objTablesConfigurator.RSC2Curve = m_byteRSC2CurveType
            m_objTablesConfigurator.RSC2CurveBreScale1 = m_byteRSC2CurveScale1
            m_objTablesConfigurator.RSC2CurveBreScale2 = m_byteRSC2CurveScale2


        Catch ex As Exception
            ' Don't throw the error if fail to initiate this property.
            Utilities.WriteErrorToFile("Controller_RSC2", "InitiateTablePreferences", m_intControllerNumber, , ex.ToString)
        End Try

    End Sub


    Public Overrides Function ReadAndDisplayMainScreenData() As MainScreenTableReadProcessStates

        Try

            ' On failure nothing on the main screen grid is updated.
            If Not ReadMainScreenTable() Then
                Return MainScreenTableReadProcessStates.ReadTableFailed
            End If

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.AlarmStatus, m_objMainScreen.AlarmStatus, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Day, m_objMainScreen.Growth_Day, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.LocalMachineTime, m_objMainScreen.ttime, m_intControllerNumber)


            'Version 7

            Select Case m_enumRSC2ype
                Case RSC2_TYPES.RSC2BROILER

                    'Version 7
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Weight_1_1, m_objMainScreen.AvWeight_1, m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Reference_Weight_1_1, m_objMainScreen.ReferenceWeight_1, m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Uniformity_1_1, m_objMainScreen.Uniformity_1, m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Daily_Gain_1_1, m_objMainScreen.Daily_Gain_1, m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Curve_value_1_1, m_objMainScreen.C_V_1, m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_SD_1_1, m_objMainScreen.S_D_1, m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Number_of_weights_1, m_objMainScreen.NoOfWeights_1, m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Last_Weight_1_1, m_objMainScreen.LastWeight_1, m_intControllerNumber)
                    ' The curve type is stored before GetCurveType is called, because GetCurveType
                    ' reads this field rather than the main screen object. The same field decides
                    ' whether the Curve table may open and which Reference table opens.
                    m_byteRSC2CurveType = m_objMainScreen.Curve
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Curve_Type_Auto_1_1, GetCurveType(), m_intControllerNumber)

                Case RSC2_TYPES.RSC2BREEDER

                    'Version 7
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_SCALE_Type_1_1, m_objMainScreen.ScaleType_1(m_enumControllerType), m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Weight_1_1, m_objMainScreen.AvWeight_1, m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Reference_Weight_1_1, m_objMainScreen.ReferenceWeight_1, m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Uniformity_1_1, m_objMainScreen.Uniformity_1, m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Daily_Gain_1_1, m_objMainScreen.Daily_Gain_1, m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Curve_value_1_1, m_objMainScreen.C_V_1, m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_SD_1_1, m_objMainScreen.S_D_1, m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Number_of_weights_1, m_objMainScreen.NoOfWeights_1, m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Last_Weight_1_1, m_objMainScreen.LastWeight_1, m_intControllerNumber)

                    ' Scale 1 is stored first because GetCurveType with no argument reads
                    ' m_byteRSC2CurveScale1 for any type other than RSC2B.
                    m_byteRSC2CurveScale1 = m_objMainScreen.CurveBreScale1
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Curve_Type_Scale1, GetCurveType(), m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_SCALE_Type_1_2, m_objMainScreen.ScaleType_2(m_enumControllerType), m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Weight_1_2, m_objMainScreen.AvWeight_2, m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Reference_Weight_1_2, m_objMainScreen.ReferenceWeight_2, m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Uniformity_1_2, m_objMainScreen.Uniformity_2, m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Daily_Gain_1_2, m_objMainScreen.Daily_Gain_2, m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Curve_value_1_2, m_objMainScreen.C_V_2, m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_SD_1_2, m_objMainScreen.S_D_2, m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Number_of_weights_2, m_objMainScreen.NoOfWeights_2, m_intControllerNumber)
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Last_Weight_1_2, m_objMainScreen.LastWeight_2, m_intControllerNumber)

                    m_byteRSC2CurveScale2 = m_objMainScreen.CurveBreScale2
                    ' The literal "SCALE 2" must match the one tested in GetCurveType exactly; any
                    ' other text returns the scale 1 curve name.
                    m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RSC_Curve_Type_Scale2, GetCurveType("SCALE 2"), m_intControllerNumber)
            End Select

            'Load data to Main Screen grid
            LoadMainScreenParametersToGrid()

            Return MainScreenTableReadProcessStates.DisplayTable

        Catch ex As Exception
            Utilities.WriteErrorToFile("cControl-RSC2", "ReadMainScreen", Me.ControlNumber, , ex.ToString)
            Return MainScreenTableReadProcessStates.DisplayCommunicationError

        End Try

    End Function
    ''' <summary>
    ''' Read Main Screen Table.
    ''' </summary>
    ''' <returns></returns>
    Protected Function ReadMainScreenTable() As Boolean
        Dim returnStatus As Boolean = True
        Dim ret As Boolean
        ' The reload flag is passed to the read and then cleared whether or not the read
        ' succeeded. A protocol reload is therefore requested on one read only.
        ret = m_objMainScreen.ReadMainScreen(CByte(m_intControllerNumber), modGlobals.config_set.comm_set.ReloadProtocolConfig)
        If Not ret Then
            returnStatus = False
        End If
        If modGlobals.config_set.comm_set.ReloadProtocolConfig Then
            modGlobals.config_set.comm_set.ReloadProtocolConfig = False
        End If
        If (Not returnStatus) Then Return False
        ' Values are copied to the view only after a successful read; after a failure the view
        ' keeps the previous values.
        Call m_objMainScreen.CopyData(DalnoMex.DataDirection.DeviceToView)
        KeepTableForOffline(m_objMainScreen)
        Return True
    End Function
    ''' <summary>
    ''' Creates main screen object
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub CreateMainScreenObject()
        m_objMainScreen = New RSC2_Tables.MainScreen
    End Sub

    ''' <summary>
    ''' Get Current Curve Type Multilanguage Name.
    ''' </summary>
    ''' <param name="forScale">Only for Breeder to indicate which scale is being used.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function GetCurveType(Optional ByVal forScale As String = "") As String
        Dim returnValue As String = ""
        ' The branch keys on m_enumControllerType, not m_enumRSC2ype, so every type other than
        ' RSC2B takes the breeder path.
        If (m_enumControllerType = ControllerType.RSC2B) Then
            ' The raw byte is cast to the enum and its ToString is the language key. A value with
            ' no enum member gives its digits, for example "7", as the key.
            Dim curveType As eBroilerCurveTypes = m_byteRSC2CurveType
            returnValue = m_objLanguageControl(curveType.ToString())
        Else
            Dim curveScaleType As eBreederCurveTypes = m_byteRSC2CurveScale1

            If forScale = "SCALE 2" Then
                curveScaleType = m_byteRSC2CurveScale2
            End If

            returnValue = m_objLanguageControl(curveScaleType.ToString())
        End If
        Return returnValue
    End Function

#End Region ' Properties

#Region " Public Functions "


    Public Overrides Sub ReceiveOnce()

        ' Initialize the table object.
        InitMainScreenTableData()


        ' Declared As Object, so the calls below are late-bound and their member names are checked
        ' only at run time.
        Dim objControllerReciveOnce As Object

        objControllerReciveOnce = New RSC2_Tables.ReciveOnce

        Call objControllerReciveOnce.InitializeTable(m_objTablesConfigurator)

        m_boolLoadConfigProcessSucceded = objControllerReciveOnce.ReadData(m_intControllerNumber, 0)

        If (m_boolLoadConfigProcessSucceded) Then

            Call objControllerReciveOnce.CopyData(DalnoMex.DataDirection.DeviceToView)


            ' The same raw Type value is cast into both enums, so RSC2_TYPES and ControllerType
            ' must use the same number for the same model.
            m_enumRSC2ype = CType(objControllerReciveOnce.Type, RSC2_TYPES)
            m_enumControllerType = CType(objControllerReciveOnce.Type, ControllerType)
            m_objTablesConfigurator.ControllerType = m_enumRSC2ype
            m_objTablesConfigurator.WeightUnit = objControllerReciveOnce.Unit
            KeepTableForOffline(objControllerReciveOnce)

            ' The reference is released only on a successful read.
            objControllerReciveOnce = Nothing
        Else
            ' A failed read leaves the load failed, so StartConfigurationLoadProcess stops before the menu.
            m_boolLoadConfigProcessSucceded = False

        End If


    End Sub

    ''' <summary>
    ''' Set Reference To Requested Controller Table object.
    ''' </summary>
    ''' <param name="MenuName">Menu Name in Uppercase</param>
    ''' <param name="RequestedTableKey">Requested table name</param>
    ''' <param name="RequestedTableLangaugeName">Requested table language name.</param>
    ''' <remarks></remarks>
    Public Overrides Sub SetReferenceToRequestedControllerTable(ByVal MenuName As String, ByVal RequestedTableKey As String, ByVal RequestedTableLangaugeName As String, ByRef GridEventsRequest As List(Of TableGridEventsHandlerDefinition))


        Try

            ' Initiate modGlobals.TableObj object.
            ' Cause of relocation and dispose events.
            If modGlobals.TableObj Is Nothing = False Then
                ' The handlers are removed before the reference is dropped, so the old table
                ' raises no more events into the form.
                modGlobals.TableObj.Remove_Handler()
                modGlobals.TableObj = Nothing
            End If

            ' Clear the list of the table realted object.
            ClearTableRelatedObjectsList()

            ' Save the requested table values in variable.
            m_strHistoryTableRequestedKey = RequestedTableKey
            m_strRequestedTableMultiLanguageName = RequestedTableLangaugeName

            ' Open table acoording to requested menu.
            Select Case MenuName.ToUpper
                ' MenuName is upper-cased before the match, but RequestedTableKey is matched
                ' case-sensitively in ControlMenuTables.
                Case "CONTROL"
                    ' Set object to show control table.
                    Me.ControlMenuTables(RequestedTableKey)

                Case "HISTORY"
                    'create history table

                    ' Set save history table method.
                    If m_objHistoryDBManager Is Nothing Then m_objHistoryDBManager = New clsHistoryDBManager(HistoryFolder, modGlobals.config_set.global_set.Item(modGlobals.config_set.comm_set.conn_type), ControllerInfo)
                    CType(Me.m_objTablesConfigurator, SolnoLio.TablesPreferencesInitiator).SaveHistoryTableDatabaseFunction = AddressOf m_objHistoryDBManager.SaveHistoryDB
                    m_objHistoryDBManager.GetTable(m_strHistoryTableRequestedKey, m_strRequestedTableMultiLanguageName)

                    ' History tables are built by the history DB manager and skip the generic
                    ' initialisation below.
                    Exit Sub

            End Select

            'In case of the requested table is unknown, you should continue the flow.
            If modGlobals.TableObj Is Nothing = False Then

                'This Call initialize "m_objRelatedTableList" variable, and i can use it in any other code for adding related-tables objects 
                Me.InitiateRelatedTable()

                ' Initialized the requested table.
                m_objTablesConfigurator.TableCaption = RequestedTableLangaugeName
                Call modGlobals.TableObj.InitializeTable(m_objTablesConfigurator, _TableRelatedObjectList)

                ' The language is set after InitializeTable.
                CType(modGlobals.TableObj.LangCollection, MyCol).CurrentSelectedLanguage = modGlobals.config_set.global_set.languageIndex
                ' The graph button follows the table just opened.
                modGlobals.g_frmMainForm.btnGraph.Enabled = TableObj.EnableDisableGraph

                InitializeRequestedTableObject(modGlobals.TableObj, m_strRequestedTableMultiLanguageName)

                ' Prepare the table to show.
                Call Me.PrepareToShowTable()

                ' Start read table process.
                Call Me.StartReadTableProcess()
            End If

        Catch ex As Exception
            Utilities.WriteErrorToFile("cControlRFS6", "Set_Reference", m_intControllerNumber, , ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Condition re control menu table.
    ''' </summary>
    ''' <param name="RequestedTableKey"></param>
    ''' <remarks></remarks>
    Protected Overridable Sub ControlMenuTables(ByVal RequestedTableKey As String)
        ' Set object to show control table.
        Select Case RequestedTableKey


#Region " 4.00 RSC2 Condition "


            Case "Flock"

                Select Case m_enumControllerType
                    Case ControllerType.RSC2B
                        TableObj = New RSC2_Tables.FlockBroiler
                    Case ControllerType.RSC2BRE
                        TableObj = New RSC2_Tables.FlockBreeder
                End Select

            Case "System"
                ' One System table serves both broiler and breeder.
                TableObj = New RSC2_Tables.SystemBro
            Case "System Parameter"
                Select Case m_enumControllerType
                    Case ControllerType.RSC2B
                        TableObj = New RSC2_Tables.SystemParameter
                    Case ControllerType.RSC2BRE
                        TableObj = New RSC2_Tables.SystemParameterBre
                End Select

            Case "Curve"
                If m_byteRSC2CurveType <> CURVE_TYPE_AUTO Then

                    TableObj = New RSC2_Tables.Curve
                Else
                    ' Do not open the table.
                    TableObj = Nothing

                    'bug 335 the curve is in Auto mode in the controller configuration
                    MessageBox.Show(m_objLanguageControl("RCS2_Massage_CurveinAutoMode"), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    ' TableObj is left Nothing, so the caller skips initialisation and no table is
                    ' shown.
                    Exit Sub
                End If

            Case "Curve Scale 1"
                ' Breeder scales open their curve only above 1, so scale values 0 and 1 both show
                ' the auto-mode message. The broiler check above compares against 0 only.
                If m_byteRSC2CurveScale1 > 1 Then
                    TableObj = New RSC2_Tables.Curve
                Else
                    ' Do not open the table.
                    TableObj = Nothing
                    MessageBox.Show(m_objLanguageControl("RCS2_Massage_CurveinAutoMode"), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            Case "Curve Scale 2"
                If m_byteRSC2CurveScale2 > 1 Then
                    TableObj = New RSC2_Tables.CurveBre
                Else
                    ' Do not open the table.
                    TableObj = Nothing
                    MessageBox.Show(m_objLanguageControl("RCS2_Massage_CurveinAutoMode"), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Exit Sub
                End If
            Case "Reference"
                ' Curve type 0 (auto) selects the Auto reference table; any other value selects
                ' the curve-based one.
                If m_byteRSC2CurveType = CURVE_TYPE_AUTO Then
                    TableObj = New RSC2_Tables.ReferenceBroAuto
                Else
                    TableObj = New RSC2_Tables.ReferenceBroCurve
                End If

            Case "Reference Scale1"
                ' The same threshold as the curve check: 0 and 1 select the Auto reference table.
                If m_byteRSC2CurveScale1 > 1 Then
                    TableObj = New RSC2_Tables.ReferenceBreScale1Curve
                Else
                    TableObj = New RSC2_Tables.ReferenceBreScale1Auto
                End If
            Case "Reference Scale2"
                If m_byteRSC2CurveScale2 > 1 Then
                    TableObj = New RSC2_Tables.ReferenceBreScale2Curve
                Else
                    TableObj = New RSC2_Tables.ReferenceBreScale2Auto
                End If

            Case "Weighting Time"
                ' Weighting Time exists only for breeders; a broiler gets no table and no message.
                If m_enumControllerType = ControllerType.RSC2BRE Then
                    TableObj = New RSC2_Tables.WeightingTime
                Else
                    ' Do not open the table.
                    TableObj = Nothing
                End If
            Case "Active Range"

                If m_enumControllerType = ControllerType.RSC2BRE Then
                    TableObj = New RSC2_Tables.ActiveRangeBreeder
                Else
                    TableObj = New RSC2_Tables.ActiveRangeBroiler
                End If
            Case "Range Mode"
                If m_enumControllerType = ControllerType.RSC2BRE Then
                    TableObj = New RSC2_Tables.RangeModeBreeder
                Else
                    TableObj = New RSC2_Tables.RangeModeBroiler
                End If

#End Region ' 4.00 RSC2 Condition


        End Select

    End Sub

#Region " Set Reference Table Command "

    ''' <summary>
    ''' Set Reference To History DB Property Command.
    ''' </summary>
    ''' <param name="_TableObj"></param>
    ''' <remarks></remarks>
    Public Overrides Sub SetReferenceToHistoryDBPropertyCommand(ByRef _TableObj As SolnoLio.cTable, ByRef RequestedTableKey As String)
        ' Whatever the stored key was, a non-Nothing RequestedTableKey ends up stored. When both
        ' are Nothing, nothing is initialised.
        If IsNothing(m_strHistoryTableRequestedKey) Then m_strHistoryTableRequestedKey = RequestedTableKey

        If IsNothing(m_strHistoryTableRequestedKey) Then Exit Sub

        m_strHistoryTableRequestedKey = RequestedTableKey

        ' Only "History" replaces the passed table; any other key initialises the object that came
        ' in.
        Select Case RequestedTableKey
            Case "History"
                _TableObj = New RSC2_Tables.HistoryRSC2Indexes
        End Select

        _TableObj.InitializeTable(m_objTablesConfigurator, Nothing)

    End Sub

    ''' <summary>
    ''' Set Reference To History Table Command.
    ''' </summary>
    ''' <param name="_TableObj"></param>
    ''' <remarks></remarks>
    Public Overrides Sub SetReferenceToHistoryCommand(ByRef _TableObj As SolnoLio.cTable, ByRef RequestedTableKey As String)

        Select Case RequestedTableKey
            Case "History"
                ' Any other type leaves _TableObj as passed, and the casts below then require it
                ' to already be a cHistoryTable.
                Select Case m_enumControllerType
                    Case ControllerType.RSC2B
                        _TableObj = New RSC2_Tables.HistoryRSC2
                    Case ControllerType.RSC2BRE
                        _TableObj = New RSC2_Tables.HistoryRSC2Bre
                End Select

        End Select

        ' The history table is the table on show, read with the house's preferences.
        _TableObj.InitializeTable(m_objTablesConfigurator, Nothing)
        modGlobals.TableObj = _TableObj
        CType(_TableObj, SolnoLio.cHistoryTable).CurrentControllerTableIndex = m_intRequestedControlleHistoryTableCurrentIndex
        CType(_TableObj, SolnoLio.cHistoryTable).StartReadProcess()
        CType(_TableObj, SolnoLio.cHistoryTable).LogReadHistory = m_boolLogReadHistory

        ' Initialized the requested table.

        InitializeRequestedTableObject(_TableObj, m_strRequestedTableMultiLanguageName)

        ' Prepare the table to show.
        Call Me.PrepareToShowTable()

    End Sub

#End Region ' Set Reference Table Command

    ''' <summary>
    ''' Build the Control Menu.
    ''' </summary>
    ''' <returns>True if succeed else False.</returns>
    ''' <remarks></remarks>
    Public Overrides Function BuildMenu() As Boolean
        Dim returnValue As Boolean = False

        Try
            ' Every type except RSC2BRE and RSC2T gets the broiler menu.
            Dim menuControllerType As ControllerType = ControllerType.RSC2B
            If (m_enumControllerType = ControllerType.RSC2BRE) Then menuControllerType = ControllerType.RSC2BRE

            If m_enumControllerType = ControllerType.RSC2T Then menuControllerType = ControllerType.RSC2T

            ' A zero major version returns False from inside the Try, so no menu is built and
            ' SetAvailableTablesForCollect is skipped.
            If m_intControllerVerMajor = 0 Then Return False

            m_objControllerMenus = New SolnoLio.clsControllerMenu(m_strControlTypeLanguageFile)
            ' Don't need to connect to the access DB.
            returnValue = m_objControllerMenus.BuildMenu(menuControllerType, {m_intControllerVerMajor, m_intControllerVerMinor, m_intControllerVerRevision}, "")

        Catch ex As Exception
            returnValue = False
        End Try

        ' Collect tables are set only after a successful menu build.
        If returnValue Then SetAvailableTablesForCollect()

        Return returnValue
    End Function

    ''' <summary>
    ''' The system parameters tables fill the list in the order curve type, scale 1, scale 2; the
    ''' other tables leave it empty and change no curve.
    ''' </summary>
    Public Overrides Sub UpdateVariables()
        Dim variablesList As New List(Of Object)
        Call TableObj.UpdateVariables(variablesList)
        If variablesList.Count = 0 Then Exit Sub
        m_byteRSC2CurveType = variablesList(0)
        m_byteRSC2CurveScale1 = variablesList(1)
        m_byteRSC2CurveScale2 = variablesList(2)
    End Sub

    ''' <summary>
    ''' Create the object related to the supplied list.
    ''' </summary>
    ''' <param name="ListCollectTables">Tables list to read in collect process.</param>
    ''' <remarks></remarks>
    Public Sub Collect_CreateTablesObjects(ByRef ListCollectTables As List(Of Object))
        Try

            ' Clear the list of the table realted object.
            ClearTableRelatedObjectsList()
            ' Clearing first keeps repeated collect runs from accumulating tables.
            m_objListCollectTables.Clear()

            Select Case m_enumControllerType

                ' 4.00 RSC2 select case for collect process.
                Case ControllerType.RSC2B
                    If Me.IsTableSelectForCollect("History") Then AddCollectTableToCollectList(ListCollectTables, "History", New RSC2_Tables.HistoryRSC2)
                Case ControllerType.RSC2BRE
                    If Me.IsTableSelectForCollect("History") Then AddCollectTableToCollectList(ListCollectTables, "History", New RSC2_Tables.HistoryRSC2Bre)

            End Select

            ' Initiate all the table related objects and referenced them.
            For i As Integer = 0 To ListCollectTables.Count - 1

                ' Initiate the table related objects.
                InitiateRelatedTable()

                ListCollectTables(i).InitializeTable(m_objTablesConfigurator, _TableRelatedObjectList)

            Next

            ' verify is list is not nothing before trying to clear it.
            If _TableRelatedObjectList IsNot Nothing Then _TableRelatedObjectList.Clear()

        Catch ex As Exception
            ' The original exception type is lost; callers receive a plain Exception whose message
            ' is the full original text.
            Throw New Exception(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Get Collect History Tables list that were selected in the UI.
    ''' </summary>
    ''' <returns>list of objects to start read from them history table.</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetCollectHistoryTablesList() As List(Of Object)
        Dim returnedList As New List(Of Object)

        Me.Collect_CreateTablesObjects(returnedList)

        Return returnedList
    End Function

    ''' <summary>
    ''' Get Collect None History Tables list that selected in the UI.
    ''' </summary>
    ''' <returns>list of objects to read table data.</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetCollectNoneHistoryTablesList() As List(Of Object)
        ' No non-history tables are collected for this controller; the list is always empty.
        Dim returnList As New List(Of Object)

        Return returnList
    End Function

    ''' <summary>
    ''' The settings tables: the Control menu's flock and system tables (and the breeder's weighting
    ''' time). The curves and references follow the curve mode; Active Range and Range Mode are left
    ''' out.
    ''' </summary>
    Public Overrides Sub DownloadControllerSettings_CreateTablesList(ByRef Tables() As SolnoLio.cTable)
        Dim listTables As New List(Of SolnoLio.cTable)
        Dim objShown As Object = TableObj
        For Each strKey As String In {"Flock", "System", "System Parameter", "Weighting Time"}
            TableObj = Nothing
            Me.ControlMenuTables(strKey)
            If TableObj IsNot Nothing Then
                Me.InitiateRelatedTable()
                TableObj.InitializeTable(m_objTablesConfigurator, _TableRelatedObjectList)
                TableObj.TableName = strKey
                listTables.Add(TableObj)
            End If
        Next
        TableObj = objShown
        Tables = listTables.ToArray
    End Sub

    Public Overrides Function SaveAndLoadWhereClauseQuery() As List(Of String)
        Return New List(Of String)({"RSC2"})
    End Function

    Public Overrides Function TablesAssemblyName() As String
        Return "RSC2 Tables"
    End Function

    Public Overrides Sub Set_Refernce(ByVal table_caption As String)
        ' No actions needed for RSC2 controller.
    End Sub

    ''' <summary>
    ''' This controller never supports the net alarm command.
    ''' </summary>
    Public Overrides Function IsSupportNetAlarmCommand() As Boolean
        Return False
    End Function

#End Region ' Public Functions


#Region " Nested Objects "

    ''' <summary>
    ''' RSC first version preferences initiator.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Class RSC2TablesPreferencesInitiatorObj
        Inherits SolnoLio.TablesPreferencesInitiator

        ' Grow Controller Preferences.        
        Public ControllerType As Int16
        Public ControllerVersionMajor As Int32
        Public ControllerVersionMinor As Int32
        Public ControllerVersionRevision As Int32
        Public RSC2Type As Byte
        Public RSC2Curve As Byte
        Public RSC2CurveBreScale1 As Byte
        Public RSC2CurveBreScale2 As Byte

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        ''' <param name="_objCommincationMessageAssembly"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal _objCommincationMessageAssembly As Object)
            MyBase.New(_objCommincationMessageAssembly)
        End Sub

    End Class

#End Region ' Nested Objects

End Class
