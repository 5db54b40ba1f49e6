' Builds the controller's menus and its list of history tables, checks that a requested
' installation table has what it needs, and prepares history, history-property and collected
' tables for reading. BuildMenu fills the history-table names through ListTableForCollect before
' it picks a menu source, and it publishes tables for collect only when the build succeeds. A
' History View depends on its History Setup table, which is read first because it gives the view
' its columns and record size. SetReferenceToHistoryCommand and ReadHistoryTable both follow this
' order. Shared state includes the related-object list, the tables configurator's name and
' caption, and the global TableObj, which InstallMenu clears to stop a table from opening.
Imports DalnoMex
Imports SolnoLio
Imports PlatinumPro
Imports DevicesGroupsManager
Imports ControllerConfiguration

Partial Public Class cControl_PlatinumPro
    Inherits BasePlatinumController

    ''' <summary>
    ''' Checks what a requested installation table needs before it opens. When a card or setting is
    ''' missing, it clears TableObj and shows a message, so no table is shown. Every branch empties
    ''' the caller's key through ByRef.
    ''' </summary>
    Protected Sub InstallMenu(ByRef RequestedTableKey As String)

        Select Case RequestedTableKey
            Case "Fans Air Capacity"
                RequestedTableKey = ""
                ' The table is blocked only when the fan relay group reports Installed. Any other
                ' status lets it open.
                If CheckRelayGroupExisiting(RelayGruop.Fan) = RelayGroupExistingStatus.Installed Then
                    TableObj = Nothing
                    MessageBox.Show(m_objLanguageControl("PP_Massage_Levels1") & vbCr &
                                    m_objLanguageControl("PP_Massage_Levels2") & vbCr &
                                    m_objLanguageControl("PP_Massage_Levels3").ToString.Replace(".", "") & vbCr &
                                    m_objLanguageControl("PP_Massage_Levels4"),
                                        My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Case "Analog Output", "Analog Sensors", "Digital Sensors", "Relay Layout"
                ' m_listenumCardsTypeMenus maps the menu key to the card kind it needs. The
                ' message puts the table's display name in place of "#".
                If Not m_objConfigurator.CardExist(Me.m_listenumCardsTypeMenus(RequestedTableKey)) Then
                    TableObj = Nothing
                    MessageBox.Show(m_objLanguageControl("PP_CardNoIstalled").ToString.Replace("#", m_strRequestedTableMultiLanguageName),
                                    My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)

                End If
                RequestedTableKey = ""
            Case "Curtain Setup", "Vent/Curtain Setup"
                RequestedTableKey = ""
                ' The flag is computed elsewhere. When it is False, the table is cleared and the
                ' message built from m_strVentAndCurtainsMsg is shown.
                If Not m_boolVentAndCurtainTableCanOpen Then
                    TableObj = Nothing
                    Dim strMsg As String = ""
                    ' From memory version Controller408Tables the message also names Analog Output as an option.
                    If m_objTablesConfigurator.MemoryVersion >= Memory_Version.Version_010 Then
                        strMsg = " Or Analog Output"
                    End If
                    MessageBox.Show(Language.Item(m_strVentAndCurtainsMsg) & strMsg, My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
            Case "Temp Definition"
                ' Temp Definition depends on the Analog Sensors card. When that card is present,
                ' an AnalogSensors object is queued as a related table instead of blocking.
                If Not m_objConfigurator.CardExist(Me.m_listenumCardsTypeMenus("Analog Sensors")) Then
                    TableObj = Nothing
                    MessageBox.Show(m_objLanguageControl("PP_CardNoIstalled").ToString.Replace("#", "Analog Sensors"),
                                    My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Else
                    _TableRelatedObjectList.Add(New AnalogSensors())
                End If
                RequestedTableKey = ""
            Case "Communication"
                RequestedTableKey = ""
                ' The LightDimmerComm related table is added only for memory version 8 or later,
                ' and never for AC2000_Breeder. Other cases open Communication with no extra
                ' table.
                If m_intControllerMemoryVersion >= 8 Then
                    If m_enumControllerType <> ControllerType.AC2000_Breeder Then
                        _TableRelatedObjectList.Add(New LightDimmerComm())
                    End If
                End If
            Case "Light Dimmer"
                ' A missing dimmer card shows its own message, which has no placeholder.
                If Not m_objConfigurator.CardExist(Me.m_listenumCardsTypeMenus("Light Dimmer")) Then
                    TableObj = Nothing
                    MessageBox.Show(m_objLanguageControl("PP_RledCardNoIstalled").ToString,
                                    My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Information)

                End If
                RequestedTableKey = ""
            Case Else
                RequestedTableKey = ""
        End Select
    End Sub

    ''' <summary>
    ''' Returns False when the major version is 0, when any step throws, or when the chosen menu
    ''' build fails. Only a True result calls SetAvailableTablesForCollect.
    ''' </summary>
    Public Overrides Function BuildMenu() As Boolean
        Dim Success As Boolean = False
        Try

            ' Init menus
            If Me.m_intControllerVerMajor > 0 Then 'Need Major version. 
                ' The history-table names are appended before the menus are built, whichever menu
                ' source follows.
                ListTableForCollect(m_enumControllerType)
                ' These two types read their menus from the CSV file in the language folder, keyed
                ' by type, the version triple and the vent mode. Every other type uses the base
                ' menu.
                If m_enumControllerType = ControllerType.Platinum_Plus_PLCB_60 Or m_enumControllerType = ControllerType.Platinum_Plus_Pro_FI_Single Then
                    Me.m_objControllerMenus = New SolnoLio.clsControllerMenu(DalnoMex.modConsts.LanguageFolder & "PP_PIGS_PRO_MENU.CSV")
                    Success = Me.m_objControllerMenus.BuildMenu(m_enumControllerType, {m_intControllerVerMajor, m_intControllerVerMinor, m_intControllerVerRevision}, m_objProgramConfigData.VentMode.ToString)
                Else
                    Success = MyBase.BuildMenu()
                    If Success Then
                        ' From major version 6 onward, the Emergency Setting entry under DEVICE
                        ' and the Emergency Status entry under TEST are removed.
                        If ControllerInfo.ControllerVersionMajor > 5 Then
                            m_objControllerMenus.RemoveMenus({"DEVICE", "Emergency Setting"}, {"TEST", "Emergency Status"})
                        End If
                        ' The Jalbera Drive installation menu is shown only when that card is
                        ' installed.
                        If Not m_objConfigurator.CardExist(CARD_KIND.Jalbera_Drive) Then
                            m_objControllerMenus.RemoveMenus({"INSTALLATION", "Jalbera Drive"}, {})
                        End If
                    End If
                End If

            End If
        Catch ex As Exception
            ' Any failure, including one inside the menu build, ends as False, so the tables for
            ' collect are not set.
            Success = False
        End Try

        If Success Then SetAvailableTablesForCollect()
        Return Success
    End Function
    ''' <summary>
    ''' Appends names to m_listStrHistoryTablesName without clearing it first, so a second call
    ''' repeats the names. The set depends on controller type and memory version.
    ''' </summary>
    Sub ListTableForCollect(Controller_Type As ControllerType)
        Select Case m_enumControllerType
            Case ControllerType.Platinum_Plus_PLCB_60, ControllerType.Platinum_Plus_Pro_FI_Single
                ' For the two single-menu types, memory version 18 adds Ammonia to the 12 common
                ' names. These types never get Scale History.
                If m_intControllerMemoryVersion >= 18 Then
                    m_listStrHistoryTablesName.AddRange({"Temperature", "Humidity", "CO2", "Water", "Feed", "Mortality", "Heaters", "Radiant Heaters",
                                                      "Alarms", "Table Of Events", "History View", "Power Consumption", "Ammonia"})
                Else
                    m_listStrHistoryTablesName.AddRange({"Temperature", "Humidity", "CO2", "Water", "Feed", "Mortality", "Heaters", "Radiant Heaters",
                                                      "Alarms", "Table Of Events", "History View", "Power Consumption"})
                End If
            Case Else
                ' Memory versions outside 1 to 17, including 0, take the Case Else branch with the
                ' newest lists.
                Select Case m_intControllerMemoryVersion
                    Case 1 To 16
                        m_listStrHistoryTablesName.AddRange({"Temperature", "Humidity", "CO2", "Water", "Feed", "Mortality", "Heaters", "Radiant Heaters",
                                                              "Scale History", "Alarms", "Table Of Events", "History View", "Power Consumption"})
                    ' At version 17, only the egg collector and broiler types add Egg Room and Egg
                    ' Belt. For example, AC2000_Broiler_Single gets 15 names.
                    Case 17
                        Select Case m_enumControllerType
                            Case ControllerType.AC2000_EggCollector_Single, ControllerType.AC2000_EggCollector_Twins,
                                         ControllerType.AC2000_Broiler_Single, ControllerType.AC2000_Broiler_Twins
                                m_listStrHistoryTablesName.AddRange({"Temperature", "Humidity", "CO2", "Water", "Feed", "Mortality", "Heaters", "Radiant Heaters",
                                                      "Scale History", "Alarms", "Table Of Events", "History View", "Power Consumption",
                                                      "Egg Room", "Egg Belt"})
                            Case Else
                                m_listStrHistoryTablesName.AddRange({"Temperature", "Humidity", "CO2", "Water", "Feed", "Mortality", "Heaters", "Radiant Heaters",
                                                      "Scale History", "Alarms", "Table Of Events", "History View", "Power Consumption"})
                        End Select
                    Case Else
                        Select Case m_enumControllerType
                            Case ControllerType.AC2000_EggCollector_Single, ControllerType.AC2000_EggCollector_Twins,
                                         ControllerType.AC2000_Broiler_Single, ControllerType.AC2000_Broiler_Twins
                                ' From version 18, the same AC2000_Broiler_Single type gets 17
                                ' names: the version 17 list plus Egg Counter and Ammonia.
                                m_listStrHistoryTablesName.AddRange({"Temperature", "Humidity", "CO2", "Water", "Feed", "Mortality", "Heaters", "Radiant Heaters",
                                                      "Scale History", "Alarms", "Table Of Events", "History View", "Power Consumption",
                                                      "Egg Room", "Egg Belt", "Egg Counter", "Ammonia"})
                            Case ControllerType.AC2000_Breeder_Twins, ControllerType.Platinum_Plus_PLCB_30_FI_Single,
                                      ControllerType.Platinum_Plus_PLCB_30_FI_Twins, ControllerType.Platinum_Plus_Pro_FI_Twins
                                m_listStrHistoryTablesName.AddRange({"Temperature", "Humidity", "CO2", "Water", "Feed", "Mortality", "Heaters", "Radiant Heaters",
                                                      "Scale History", "Alarms", "Table Of Events", "History View", "Power Consumption",
                                                      "Egg Counter", "Ammonia"})
                            Case Else
                                m_listStrHistoryTablesName.AddRange({"Temperature", "Humidity", "CO2", "Water", "Feed", "Mortality", "Heaters", "Radiant Heaters",
                                                      "Scale History", "Alarms", "Table Of Events", "History View", "Power Consumption",
                                                      "Ammonia"})
                        End Select
                End Select
        End Select
    End Sub
    ''' <summary>
    ''' The tables for this controller are looked up in the assembly with this name.
    ''' </summary>
    Public Overrides Function TablesAssemblyName() As String
        Return "PlatinumPro"
    End Function

    ''' <summary>
    ''' Builds the History View item names once. An existing list returns at once. Otherwise the
    ''' list starts empty, and a load failure leaves it empty.
    ''' </summary>
    Private Sub LoadHistoryViewItemsListFromFile()
        If m_objTablesConfigurator.HistoryViewItems IsNot Nothing Then
            Exit Sub
        End If
        m_objTablesConfigurator.HistoryViewItems = New List(Of String)

        Dim objXMLDOc As XElement = Nothing
        Dim items As IEnumerable(Of String) = Nothing
        Dim attributes As IEnumerable(Of Integer) = Nothing
        Dim attributesList As List(Of Integer) = Nothing
        Dim MemoryVersionsList As List(Of String) = Nothing
        Dim Attribute As String
        'first read the controller memory version
        Dim s As Short = m_intControllerMemoryVersion
        Dim CurrentIndex As Integer
        Dim TempIndex As Integer = -1
        Dim NewMemoryVersion As Short = 0
        Try
            'Load the xml document
            objXMLDOc = XElement.Load(DBFolder & "PlatinumProHistoryItems.xml")
            'Load the root elements that has the correct memory version
            attributes = (From i In objXMLDOc.Elements("MemoryVersion")
                  Let attr = i.Attribute("number").Value
                  Select CInt(attr)).ToList
            ' The numbers are sorted ascending so that the loop below ends on the largest version
            ' under the controller's.
            If attributes IsNot Nothing Then
                attributesList = attributes.ToList
                attributesList.Sort()
            End If
        Catch
            Exit Sub
        End Try
        ' An exact match is used as it is. Otherwise, for example, numbers {9, 12, 15} with
        ' controller version 14 give 12. With version 7, no number is smaller, so the value stays
        ' 0.
        If attributesList.Contains(ControllerInfo.ControllerMemoryVersion) Then
            NewMemoryVersion = ControllerInfo.ControllerMemoryVersion
        Else
            For i1 As Short = 0 To attributesList.Count - 1
                If attributesList(i1) < ControllerInfo.ControllerMemoryVersion Then
                    NewMemoryVersion = attributesList(i1)
                End If
            Next
        End If
        ' Versions below 9 are raised to 9, so the 0 above searches from 9 downward.
        If NewMemoryVersion < 9 Then
            NewMemoryVersion = 9
        End If
        CurrentIndex = 0
        TempIndex = -1
        Try
            Dim TempMemoryVer As Integer = attributesList(attributesList.Count - 1)
            ' Walks down from the chosen version until a Controller_Type whose name attribute text
            ' contains the controller type has child elements. Those elements' values become the
            ' items.
            For MemoryVersion As Integer = NewMemoryVersion To 1 Step -1
                Dim listItems As List(Of XElement) = objXMLDOc.Elements("MemoryVersion").Where(Function(x) (CInt(x.Attribute("number").Value) = MemoryVersion)).Elements("Controller_Type").Where(Function(x) (x.Attribute("name").ToString.Contains(ControllerInfo.strControllerType))).Elements.ToList
                items = listItems.Select(Function(o) o.Value).OfType(Of String)

                If items IsNot Nothing Then
                    If items.Count > 0 Then
                        ' total_temperature_sensors holds comma-separated entries. The first entry
                        ' that contains the controller type gives the sensor count, which is the
                        ' text after "=".
                        Attribute = objXMLDOc.Elements("MemoryVersion").Where(Function(x) (CInt(x.Attribute("number").Value) = MemoryVersion)).Elements("Controller_Type").Where(Function(x) (x.Attribute("name").ToString.Contains(ControllerInfo.strControllerType))).Attributes("total_temperature_sensors")(0).Value.Split(",").ToList.FirstOrDefault(Function(att) att.ToString.Contains(ControllerInfo.strControllerType))
                        If Attribute <> "" Then
                            TempIndex = Attribute.Substring(Attribute.IndexOf("=") + 1)
                        End If
                        ' Only the first version with items is used. When no version has items,
                        ' the last empty result is kept, and TempIndex stays -1.
                        Exit For
                    End If

                End If

            Next
            ' This line is reached without a throw only when the search ran. When it finds
            ' nothing, it leaves an empty list, and the insertion below is skipped.
            m_objTablesConfigurator.HistoryViewItems = items.ToList
        Catch ex As Exception
            ' After a throw, an empty list gets the default item names. A missing sensor count is
            ' chosen by the controller type's name: 36, 6 or 18.
            If m_objTablesConfigurator.HistoryViewItems.Count = 0 Then
                'default values
                m_objTablesConfigurator.HistoryViewItems = New List(Of String)({"GROWTH_DAY", "HISTORY_TIME", "TARGET_TEMP", "HOUSE_TEMP_MIN", "HOUSE_TEMP_AVG", "HOUSE_TEMP_MAX",
                                                                                "ATTIC_MIN", "ATTIC_AVG", "ATTIC_MAX", "OUTSIDE_MIN", "OUTSIDE_AVG", "OUTSIDE_MAX",
                                                                                "HUMIDITY_IN_1_MIN", "HUMIDITY_IN_1_AVG", "HUMIDITY_IN_1_MAX", "HUMIDITY_IN_2_MIN", "HUMIDITY_IN_2_AVG", "HUMIDITY_IN_2_MAX",
                                                                                "HUMIDITY_OUT_MIN", "HUMIDITY_OUT_AVG", "HUMIDITY_OUT_MAX", "CO2_MIN", "CO2_MAX", "CO2_AVG",
                                                                                "WATER_CON", "FEED_CON", "LEVEL"})
            End If
            If TempIndex = -1 Then
                If m_enumControllerType.ToString.Contains("PLATINUM_PLUS_PRO") Then
                    TempIndex = 36
                Else
                    If m_enumControllerType.ToString.Contains("AC2000") Then
                        TempIndex = 6
                    Else
                        TempIndex = 18

                    End If

                End If
            End If

        End Try
        If m_objTablesConfigurator.HistoryViewItems.Count > 0 Then
            ' Temperature sensor columns go after HOUSE_TEMP_MAX. When that name is absent,
            ' IndexOf gives -1, so the index is 0 and nothing is inserted.
            CurrentIndex = m_objTablesConfigurator.HistoryViewItems.IndexOf("HOUSE_TEMP_MAX") + 1
            If CurrentIndex = 0 Then Exit Sub

            ' Adds three names per sensor, so with 36 sensors 108 names join the list. A TempIndex
            ' of -1 or 0 runs no loop.
            For i As Integer = 1 To TempIndex
                m_objTablesConfigurator.HistoryViewItems.Insert(Utilities.increase(CurrentIndex), String.Format("TEMP_{0}_MIN", i))
                m_objTablesConfigurator.HistoryViewItems.Insert(Utilities.increase(CurrentIndex), String.Format("TEMP_{0}_AVG", i))
                m_objTablesConfigurator.HistoryViewItems.Insert(Utilities.increase(CurrentIndex), String.Format("TEMP_{0}_MAX", i))
            Next
        End If

    End Sub
#Region "History Control"
    ''' <summary>
    ''' Makes the property table for a history table. The first non-Nothing key is kept in
    ''' m_strHistoryTableRequestedKey and is not replaced by later calls.
    ''' </summary>
    Public Overrides Sub SetReferenceToHistoryDBPropertyCommand(ByRef _TableObj As SolnoLio.cTable, ByRef RequestedTableKey As String)
        If IsNothing(Me.m_strHistoryTableRequestedKey) Then
            m_strHistoryTableRequestedKey = RequestedTableKey
        End If
        ' This is still Nothing only when both the stored key and the given key were Nothing. Then
        ' no table is made.
        If IsNothing(Me.m_strHistoryTableRequestedKey) Then
            Exit Sub
        End If
        Select Case RequestedTableKey
            Case "Alarms"
                _TableObj = New AlarmHistoryPropertyTable
            Case "Table Of Events"
                _TableObj = New EventHistoryPropertyTable
            Case "History View"
                _TableObj = New PlatinumPro.HistoryViewHistoryPropertyTable
            ' Power Consumption and every key not listed share DailyHistoryPropertyTable.
            Case "Power Consumption"
                _TableObj = New PlatinumPro.DailyHistoryPropertyTable
            Case Else
                _TableObj = New PlatinumPro.DailyHistoryPropertyTable
        End Select
        ' Each class chosen above must derive from HistoryPropertyBaseTable, or this cast throws.
        CType(_TableObj, SolnoLio.HistoryPropertyBaseTable).LogReadHistory = m_boolLogReadHistory
        InitializeRequestedTableObject(_TableObj, m_strRequestedTableMultiLanguageName)
        ' The table is set up and then sized. GetCommandSize works on the initialized table.
        _TableObj.InitializeTable(m_objTablesConfigurator, Nothing)
        GetCommandSize(_TableObj)
    End Sub

    ''' <summary>
    ''' Creates the history table for the selected menu and key, publishes it in
    ''' modGlobals.TableObj, and starts its read. When the factory gives Nothing, the method stops
    ''' before any setup.
    ''' </summary>
    Public Overrides Sub SetReferenceToHistoryCommand(ByRef _TableObj As SolnoLio.cTable, ByRef RequestedTableKey As String)
        _TableObj = Me.m_objTablesFactory.CreateTable(m_strSelectedMenu, RequestedTableKey)
        modGlobals.TableObj = _TableObj
        If _TableObj Is Nothing Then Exit Sub
        ' The preferences name the table being set up (a collect leaves its last table's name there).
        m_objTablesConfigurator.TableName = _TableObj.TableName
        ' So does its caption, which titles its chart (a hot key leaves its own there).
        m_objTablesConfigurator.TableCaption = m_strRequestedTableMultiLanguageName
        ' For a History View, its History Setup is queued as the first related table, set up,
        ' sized and read before the view itself is touched.
        If RequestedTableKey = "History View" Then
            _TableRelatedObjectList.Add(New HistoryViewItemsDefinition())
            ' The items the controller logs (History Setup) give the view its columns and record size.
            InitiateRelatedTable()
            ' Index 0 is taken as the setup, so it must be the first entry in the related list.
            GetCommandSize(CType(_TableRelatedObjectList(0), cTable))
            ' Offline, a setup that was not kept leaves the view with no columns: none is on show, as for other tables.
            If Not ReadHistoryTable(_TableRelatedObjectList(0)) AndAlso IsOffline Then
                _TableObj = Nothing
                ShowNoOfflineTable()
                Exit Sub
            End If
            ' Names the table again after the setup work above.
            m_objTablesConfigurator.TableName = _TableObj.TableName
            RequestedTableKey = ""
            ' The view converts pressure values through the main screen's PressureToView.
            CType(_TableObj, HistoryView).PressureConvertFunction = AddressOf m_objMain_Screen.PressureToView
        End If

        ' Feed shows its growth days through the controller's time, as its collect does.
        If RequestedTableKey = "Feed" Then _TableRelatedObjectList.Add(New Ralsator.Time)
        ' The key is cleared once a table exists. The earlier Exit Subs make this always true
        ' here.
        If _TableObj IsNot Nothing Then
            RequestedTableKey = ""
        End If
        g_frmMainForm.btnSet.Enabled = False
        ' The factory's table must derive from cHistoryTable. Its table index and log flag are set
        ' before StartReadProcess.
        CType(_TableObj, SolnoLio.cHistoryTable).CurrentControllerTableIndex = Me.m_intRequestedControlleHistoryTableCurrentIndex
        CType(_TableObj, SolnoLio.cHistoryTable).LogReadHistory = m_boolLogReadHistory
        CType(_TableObj, SolnoLio.cHistoryTable).StartReadProcess()
        InitializeRequestedTableObject(_TableObj, m_strRequestedTableMultiLanguageName)
        ' A History View loads its related setup data only after the table is prepared for
        ' showing.
        PrepareToShowTable()
        If TypeOf _TableObj Is HistoryView Then CType(_TableObj, HistoryView).LoadRelatedTableData()
    End Sub


#End Region

#Region "Collects"
    ''' <summary>
    ''' A collected History View first reads the items the controller logs (its History Setup),
    ''' which give it its columns and record size.
    ''' </summary>
    Public Overrides Function ReadHistoryTable(ByVal Table As Object) As Boolean
        ' The setup is read first only for a view with no TableDB and a registered related list,
        ' using that list's last entry. A failed setup read returns False without reading the
        ' view.
        If TypeOf Table Is HistoryView AndAlso CType(Table, HistoryView).TableDB Is Nothing AndAlso m_listRelaytedTablesForCollectedTable.ContainsKey("History View") Then
            Dim objSetup As cTable = m_listRelaytedTablesForCollectedTable("History View").Last
            objSetup.InitializeTable(m_objTablesConfigurator)
            GetCommandSize(objSetup)
            If Not MyBase.ReadHistoryTable(objSetup) Then Return False
            ' Once the setup is loaded, the view is sized again, because its record size comes
            ' from the setup.
            CType(Table, HistoryView).LoadRelatedTableData()
            GetCommandSize(CType(Table, cTable))
        End If
        Return MyBase.ReadHistoryTable(Table)
    End Function

    ''' <summary>
    ''' Returns a new list on each call, filled by Collect_CreateTablesObjects.
    ''' </summary>
    Public Overrides Function GetCollectHistoryTablesList() As List(Of Object)
        Dim TablesHistoryList As New List(Of Object)()
        Me.Collect_CreateTablesObjects(TablesHistoryList, True)
        Return TablesHistoryList
    End Function

    ''' <summary>
    ''' The control tables read as they stand (the sensors database upload picks its tables by name),
    ''' each set up as a shown table is.
    ''' </summary>
    Public Overrides Function GetCollectNoneHistoryTablesList() As List(Of Object)
        ' Holds at most three tables, in key order. The factory creates each table under the
        ' CONTROL menu, and keys it cannot create are skipped.
        Dim TablesList As New List(Of Object)()
        For Each Key As String In {"Temperature Curve", "Humidity Treatment", "Static Pressure"}
            Dim objTable As Object = m_objTablesFactory.CreateTable("CONTROL", Key)
            If objTable Is Nothing Then Continue For
            ' Sets the name for each table before it is initialized, with an empty related-object
            ' list, and then sized.
            m_objTablesConfigurator.TableName = Key
            InitializeRequestedTableObject(objTable, Key)
            objTable.InitializeTable(m_objTablesConfigurator, New List(Of Object))
            GetCommandSize(objTable)
            TablesList.Add(objTable)
        Next
        Return TablesList
    End Function

#End Region

End Class
