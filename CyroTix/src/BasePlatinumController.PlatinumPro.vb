''' <summary>
''' The members of BasePlatinumController that name PlatinumPro types; built with
''' cControl_PlatinumPro once PlatinumPro compiles.
''' </summary>
Partial Public Class BasePlatinumController

#Region " Variables "

    Protected m_activeAlarm As PlatinumPro.ActiveAlarm
    Protected m_objControllerActiveAlarms As PlatinumPro.ActiveAlarm
    Protected m_listAlarmsNew As New List(Of String)
    Protected m_strVentAndCurtainsMsg As String = ""
    Protected m_boolVentAndCurtainTableCanOpen As Boolean
    ''' <summary>
    ''' The menu the requested table comes from (SetReferenceToRequestedControllerTable).
    ''' </summary>
    Protected m_strSelectedMenu As String = ""
    Protected m_intLastReminderDay As Short
    Protected m_intControllerReferenceSetTemperature As Single
    Protected m_intControllerCurrentSetTemperature As Single
    Protected m_intControllerCurrentTemperature As Single
    Protected m_intControllerPreviusTemperature As Single
    Protected m_floatTemperatueReminderChange As Single
    Protected m_intCurrentCFM As Integer
    Protected m_intCFMPercentage As Integer
    Protected m_frmRelaysTestLayout As frmRelaysLayout
    ''' <summary>
    ''' Set once the first main screen of the house has been shown; the reminder waits for it.
    ''' </summary>
    Protected DoneFirstLoadSession As Boolean
    Protected m_listRelaytedTablesForCollectedTable As New Dictionary(Of String, List(Of Object))
    Protected m_boolRelaytedTableAdded As Boolean
    Protected m_objFuncCreateReferenceToTableObject As Object
    Protected m_intAverageTemperatureGridIndex As Integer
    Protected m_floatTargetPressure As Single
    Protected m_boolSupportSignatureBL As Boolean
    Protected _RelaysStatus As Object
    Protected _IsWriteOffLineMode As Boolean
    ''' <summary>
    ''' Version and size of each command the controller lists (GetCommandSize).
    ''' </summary>
    Private m_dicCommandSizes As Dictionary(Of Short, KeyValuePair(Of Integer, Integer))

#End Region

    ''' <summary>
    ''' Reads the controller's active alarms into activeAlarms (the family overrides it).
    ''' </summary>
    Public Overridable Function ReadActiveAlarms(ByRef activeAlarms As PlatinumPro.ActiveAlarm)
        Return False
    End Function

#Region " Tables "

    ''' <summary>
    ''' True when Table is of the class named, and, with Captions, its table name holds one of them.
    ''' </summary>
    Protected Function CheckTableObjName(ByVal Table As Object, ByVal ClassName As String, ByVal Captions As List(Of String)) As Boolean
        If Table Is Nothing OrElse Table.GetType.Name <> ClassName Then Return False
        If Captions Is Nothing Then Return True
        Dim strName As String = CStr(Table.TableName)
        Return Captions.Any(Function(x) strName IsNot Nothing AndAlso strName.Contains(x))
    End Function

    ''' <summary>
    ''' Sets the table's size and version to those the controller gives its command (the commands
    ''' list). False when the controller names no such command.
    ''' </summary>
    Protected Function GetCommandSize(ByVal Table As cTable) As Boolean
        Dim intVersion As Integer, intSize As Integer
        If Table Is Nothing Then Return False
        GetCommandSize(Table.TableCmd, intVersion, intSize)
        If intSize <= 0 Then Return False
        Table.TableSize = intSize
        Table.Table_Version = intVersion
        Return True
    End Function

    ''' <summary>
    ''' The lookup the tables ask through their preferences (FuncGetTableSizeAndVersion): the size
    ''' and version of a command from the controller's commands list, read once per house.
    ''' </summary>
    Protected Sub GetCommandSize(ByVal CommandId As Short, ByRef Version As Integer, ByRef Size As Integer)
        If m_dicCommandSizes Is Nothing Then ReadCommandsList()
        If m_dicCommandSizes.ContainsKey(CommandId) Then
            Version = m_dicCommandSizes(CommandId).Key
            Size = m_dicCommandSizes(CommandId).Value
        End If
    End Sub

    ''' <summary>
    ''' The commands list (command COMMANDS_LIST): a count, then per command its number (2 bytes),
    ''' table version (1 byte) and size (2 bytes), low byte first.
    ''' </summary>
    Private Sub ReadCommandsList()
        Const COMMANDS_LIST As Byte = 250
        Const RECORD_BYTES As Integer = 5
        m_dicCommandSizes = New Dictionary(Of Short, KeyValuePair(Of Integer, Integer))
        Try
            Dim byteArrayList() As Byte = Nothing
            Dim intCount As Integer
            If IsOffline Then
                ' The list kept with the house's tables when it was read online.
                If Not m_objTablesConfigurator.OfflineManager.ReadData(byteArrayList, CByte(m_intControllerNumber), COMMANDS_LIST, CUShort(0), TableVersion.Ver_0, "0") Then Exit Sub
                intCount = (byteArrayList.Length - 1) \ RECORD_BYTES
            Else
                Dim byteArrayCount(2) As Byte
                If Not m_objCommincationMessageAssembly.ReadMessage(byteArrayCount, CByte(m_intControllerNumber), COMMANDS_LIST, CUShort(2), CUShort(0), CByte(0)) Then Exit Sub
                intCount = byteArrayCount(1) Or (CInt(byteArrayCount(2)) << 8)
                If intCount = 0 Then Exit Sub
                ReDim byteArrayList(intCount * RECORD_BYTES)
                If Not m_objCommincationMessageAssembly.ReadMessage(byteArrayList, CByte(m_intControllerNumber), COMMANDS_LIST, CUShort(intCount * RECORD_BYTES), CUShort(2), CByte(0), RECORD_BYTES) Then Exit Sub
                KeepBufferForOffline("Commands List", COMMANDS_LIST, TableVersion.Ver_0, byteArrayList, "0")
            End If
            For i As Integer = 1 To intCount * RECORD_BYTES Step RECORD_BYTES
                m_dicCommandSizes(CShort(byteArrayList(i) Or (CInt(byteArrayList(i + 1)) << 8))) =
                    New KeyValuePair(Of Integer, Integer)(byteArrayList(i + 2), byteArrayList(i + 3) Or (CInt(byteArrayList(i + 4)) << 8))
            Next
        Catch ex As Exception
            WriteErrorToFile("BasePlatinumController", "ReadCommandsList", m_intControllerNumber, 0, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The active alarm table: its size gives the number of alarm slots.
    ''' </summary>
    Protected Sub GetCommandSizeAlarm(ByVal Alarms As PlatinumPro.ActiveAlarm)
        GetCommandSize(Alarms)
    End Sub

    ''' <summary>
    ''' A table from the factory takes the preferences, its related tables (each set up first with
    ''' the version and size the controller gives its command) and the size the controller gives it
    ''' before it is read and shown.
    ''' </summary>
    Protected Overrides Sub PrepareToShowTable()
        If modGlobals.TableObj IsNot Nothing Then
            Dim strName As String = m_objTablesConfigurator.TableName
            If _TableRelatedObjectList IsNot Nothing Then _TableRelatedObjectList.ForEach(Sub(objTable) GetCommandSize(objTable))
            InitiateRelatedTable()
            If _TableRelatedObjectList IsNot Nothing Then _TableRelatedObjectList.ForEach(Sub(objTable) GetCommandSize(objTable))
            m_objTablesConfigurator.TableName = strName
            ' The table's caption is the menu item's name, as the tables that show their caption read it.
            m_objTablesConfigurator.TableCaption = m_strRequestedTableMultiLanguageName
            modGlobals.TableObj.InitializeTable(m_objTablesConfigurator, _TableRelatedObjectList)
            GetCommandSize(modGlobals.TableObj)
        End If
        MyBase.PrepareToShowTable()
    End Sub

    ''' <summary>
    ''' The table reads its own command, then its related tables, before it takes their values (the
    ''' related tables' result is not checked, as in CTable.DoRefresh).
    ''' </summary>
    Protected Overrides Function ReadRequestedTable() As Boolean
        If Not MyBase.ReadRequestedTable() Then Return False
        If modGlobals.TableObj.RelatedObjects IsNot Nothing Then modGlobals.TableObj.ReadRelatedTables()
        Return True
    End Function

    ''' <summary>
    ''' A menu table the family hands on: shown as it came from the factory.
    ''' </summary>
    Public Overrides Sub SetReferenceToRequestedControllerTable(ByVal MenuName As String, ByVal RequestedTableKey As String, ByVal RequestedTableLangaugeName As String, ByRef GridEventsRequest As List(Of TableGridEventsHandlerDefinition))
        If modGlobals.TableObj Is Nothing Then Exit Sub
        InitializeRequestedTableObject(modGlobals.TableObj, RequestedTableLangaugeName)
        modGlobals.TableObj.RegisterForGridEvents(GridEventsRequest)
        PrepareToShowTable()
        StartReadTableProcess()
    End Sub

    Protected Sub SaveHistoryDB(ByVal HistoryTable As System.Data.DataTable)
        If m_objHistoryDBManager IsNot Nothing Then m_objHistoryDBManager.SaveHistoryDB(HistoryTable)
    End Sub

    ''' <summary>
    ''' Keeps Table as a related table of the collected table TableName. False when it is Nothing.
    ''' </summary>
    Protected Function AddRelaytedTableToCollectTable(ByVal TableName As String, ByVal RelatedTableKey As String, ByVal Table As Object) As Boolean
        If Table Is Nothing Then Return False
        If Not m_listRelaytedTablesForCollectedTable.ContainsKey(TableName) Then
            m_listRelaytedTablesForCollectedTable(TableName) = New List(Of Object)
        End If
        m_listRelaytedTablesForCollectedTable(TableName).Add(Table)
        Return True
    End Function

#End Region

#Region " Main screen "

    ''' <summary>
    ''' Puts one value of the main screen table on the main screen; a value this table does not
    ''' hold leaves the item empty.
    ''' </summary>
    Private Sub ShowMainScreenValue(ByVal Key As MainScreenParametersKeys, ByVal Value As Func(Of Object))
        Try
            m_objMainScreenParametersManager.UpdateItemValueByKey(Key, Value(), m_intControllerNumber)
        Catch ex As Exception
            WriteLoggerFile("BasePlatinumController", "ShowMainScreenValue", m_intControllerNumber, 0, Key.ToString & ": " & ex.Message, 0, modGlobals.config_set.DebugSet.LogMainScreenThread)
        End Try
    End Sub

    Protected Sub ShowStatusParametersValuesInMainScreen()
        ShowMainScreenValue(MainScreenParametersKeys.Growth_Day, Function() MainScreen.Day)
        ShowMainScreenValue(MainScreenParametersKeys.Time, Function() MainScreen.Time)
        ShowMainScreenValue(MainScreenParametersKeys.Set_Temperature, Function() MainScreen.Set_Temperature)
        ShowMainScreenValue(MainScreenParametersKeys.TemperatureOffset, Function() MainScreen.OffsetTemperature)
        ShowMainScreenValue(MainScreenParametersKeys.Temperature_Curve, Function() MainScreen.TemperatureCurve)
        ShowMainScreenValue(MainScreenParametersKeys.House_Mode, Function() MainScreen.HouseMode)
        ShowMainScreenValue(MainScreenParametersKeys.Vent_Mode, Function() MainScreen.Vent_Mode)
        ShowMainScreenValue(MainScreenParametersKeys.Cycle, Function() MainScreen.Cycle)
        ShowMainScreenValue(MainScreenParametersKeys.Cycle_Status, Function() MainScreen.CycleStatus)
    End Sub

    Protected Sub ShowSensorsParametersValuesInMainScreen()
        ShowMainScreenValue(MainScreenParametersKeys.AVERAGE_TEMP, Function() MainScreen.AvrageTemperature)
        ShowMainScreenValue(MainScreenParametersKeys.Outside_Temperature, Function() MainScreen.OutsideTemperature)
        ShowMainScreenValue(MainScreenParametersKeys.Tunnel_Temperature, Function() MainScreen.TunnelTemperature)
        ShowMainScreenValue(MainScreenParametersKeys.Wind_Chill_Temperature, Function() MainScreen.WindChildTemperature)
        ShowMainScreenValue(MainScreenParametersKeys.Attic_Temperature, Function() MainScreen.AtticTemperature)
        ShowMainScreenValue(MainScreenParametersKeys.HUM_AVG, Function() MainScreen.Humidity_avg)
        ShowMainScreenValue(MainScreenParametersKeys.Daily_Water, Function() MainScreen.DailyWater)
        ShowMainScreenValue(MainScreenParametersKeys.Daily_Feed, Function() MainScreen.DailyFeed)
        ShowMainScreenValue(MainScreenParametersKeys.Average_Weight, Function() MainScreen.AvrageWeight)
        ShowMainScreenValue(MainScreenParametersKeys.Number_Of_Weights, Function() MainScreen.NumberOfWeights)
    End Sub

    ''' <summary>
    ''' Names the main screen items after this controller's device groups where the language
    ''' file holds a name for them (key "DeviceGroup_" and the key name).
    ''' </summary>
    Protected Sub SetControllerMainScreenUniqParametersNames()
        If m_objMainScreenParametersManager Is Nothing Then Exit Sub
        For Each enumKey As MainScreenParametersKeys In [Enum].GetValues(GetType(MainScreenParametersKeys))
            Dim strName As String = modGlobals.Language("DeviceGroup_" & enumKey.ToString)
            If strName <> "---" AndAlso strName <> "" Then m_objMainScreenParametersManager.UpdateItemNameByKey(enumKey, strName)
        Next
    End Sub

#End Region

#Region " Alarms "

    ''' <summary>
    ''' Marks the house as alarmed on the main window.
    ''' </summary>
    Protected Sub SetAlarmShow()
        If g_frmMainForm IsNot Nothing Then g_frmMainForm.DisplayUserMessage(modGlobals.Language("COMMON_Alarm_Status2") & " " & m_intControllerNumber, 0, True, True, True)
    End Sub

    ''' <summary>
    ''' The alarm visual cleared once the controller's alarms are: the alarm message line goes.
    ''' </summary>
    Public Sub ClearAlarmVisual()
        If g_frmMainForm IsNot Nothing Then g_frmMainForm.DisplayUserMessage("", m_intControllerNumber, True, False, True)
    End Sub

    ''' <summary>
    ''' Logs the active alarm messages read last (m_listAlarmsNew) with the house number.
    ''' </summary>
    Protected Sub DisplayAlarm(ByVal Alarms As PlatinumPro.ActiveAlarm)
        For Each strMessage As String In m_listAlarmsNew
            WriteLoggerFile("PlatinumPro", "DisplayAlarm", m_intControllerNumber, 0, strMessage, 0, True)
        Next
    End Sub

    ''' <summary>
    ''' The alarms of controllers before memory version 15, from the main screen's alarm part
    ''' (alarms count from 1): their texts go to the main screen's alarm item, and are logged when
    ''' they change.
    ''' </summary>
    Protected Sub CheckAlarm(ByVal NetAlarm As Object)
        If NetAlarm Is Nothing Then Exit Sub
        NetAlarm.LangCollection = modGlobals.Language_Alarm
        Dim listAlarms As New List(Of String)
        For i As Integer = 1 To NetAlarm.AlarmCount
            listAlarms.Add(NetAlarm.AlarmString(i))
        Next
        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Alarm_Status, If(listAlarms.Count = 0, ".....", String.Join(", ", listAlarms)), m_intControllerNumber)
        If listAlarms.SequenceEqual(m_listAlarmsNew) Then Exit Sub
        m_listAlarmsNew = listAlarms
        If m_listAlarmsNew.Count > 0 Then DisplayAlarm(Nothing)
    End Sub

#End Region

#Region " Relay test and reminder "

    Protected Sub CloseRelayTestForm()
        If m_frmRelaysTestLayout Is Nothing Then Exit Sub
        If Not m_frmRelaysTestLayout.IsDisposed Then m_frmRelaysTestLayout.Close()
        m_frmRelaysTestLayout = Nothing
    End Sub

    ''' <summary>
    ''' The house's relay test window goes with the house (Connect again, to this farm or another).
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then CloseRelayTestForm()
        MyBase.Dispose(disposing)
    End Sub

    Protected Function ReminderWindowIsActive() As Boolean
        Return m_frmTeperatureReminder IsNot Nothing AndAlso Not m_frmTeperatureReminder.IsDisposed AndAlso m_frmTeperatureReminder.Visible
    End Function

    ''' <summary>
    ''' A reminder is due when the controller asks for reminders and its set temperature moved
    ''' away from the one the user last confirmed.
    ''' </summary>
    Protected Function ConfirmReminder() As Boolean
        Return m_floatTemperatueReminderChange <> 0 AndAlso m_intControllerCurrentSetTemperature <> m_intControllerReferenceSetTemperature
    End Function

    ''' <summary>
    ''' Takes the day and the set temperature from the last main screen read.
    ''' </summary>
    Protected Sub GetUpdateReminderData(ByRef LastDay As Short, ByRef ReferenceSetTemperature As Single)
        If MainScreen Is Nothing Then Exit Sub
        m_intControllerCurrentSetTemperature = MainScreen.Set_Temperature_ForReminder
        LastDay = CShort(Val(MainScreen.Day))
        If ReferenceSetTemperature = 0 Then ReferenceSetTemperature = m_intControllerCurrentSetTemperature
    End Sub

    ''' <summary>
    ''' The reminder of memory version 15 and later: the targets the controller sent
    ''' (CheckReminderNew) in the reminder window.
    ''' </summary>
    Protected Sub ShowReminderNew()
        If ReminderWindowIsActive() Then Exit Sub
        m_frmTeperatureReminder = New frmTempReminder
        m_frmTeperatureReminder.last_day = m_intLastReminderDay
        m_frmTeperatureReminder.CurrentTemperature = m_intControllerCurrentTemperature
        m_frmTeperatureReminder.barn = m_intControllerNumber
        m_frmTeperatureReminder.TopMost = True
        If g_frmMainForm IsNot Nothing Then m_frmTeperatureReminder.Location = New Point(g_frmMainForm.Left + (g_frmMainForm.Width - m_frmTeperatureReminder.Width) \ 2, g_frmMainForm.Top + (g_frmMainForm.Height - m_frmTeperatureReminder.Height) \ 2)
        m_frmTeperatureReminder.Show()
    End Sub

#End Region

End Class
