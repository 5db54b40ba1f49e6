''' <summary>
''' Checks the 4.05 controller tables without any connection. TablePreferences supplies the fields
''' the tables read by name, along with a MessageAssembly that only records clones of what it is
''' given, so a send can be checked byte for byte. SystemSubTables and ShowSystemParameters build
''' the system parameters chain in a fixed order: initialize each sub-table, size the rows and
''' columns, add them to the grid, fill the grid from the structures, then attach a display grid.
''' Tests edit grid or display cells, then call UpdateStruct, and often CopyData toward the
''' controller, to see what would be packed or sent.
''' </summary>
Public Class Controller405TablesTests

    ''' <summary>
    ''' The table preferences fields the tables take by name; MessageAssembly keeps what a table
    ''' transmits.
    ''' </summary>
    Public Class TablePreferences
        Public Table_Version As Integer = 2
        Public NumberOfSilos As Byte = 2
        Public FeedInventory As Single() = {0, 0}
        ''' <summary>
        ''' There are 81 relay layout entries and 8 analog outputs, all zero. Tests overwrite single
        ''' entries to give a relay a function.
        ''' </summary>
        Public RelaysLayout As Object() = Enumerable.Repeat(Of Object)(CShort(0), 81).ToArray
        Public AnalogOutputs As Object() = Enumerable.Repeat(Of Object)(CByte(0), 8).ToArray
        Public LangCollection As New DalnoMex.LanguageCollection
        Public SetRelayLanguageGetStringFunction As SolnoLio.cPlatinumTable.GetRelayLanguageStringDelegate = Function(intRelay) "Relay" & intRelay
        Public CommunicationMessageAssembly As New MessageAssembly
    End Class

    Public Class MessageAssembly
        Public Sent As New List(Of Byte())
        Public Function TransmitMessage(ByVal buffer() As Byte, ByVal primary As Byte, ByVal command As Integer, ByVal size As Integer, ByVal offset As Integer, ByVal version As Object, ByVal record_size As Integer) As Boolean
            ' The buffer is cloned, so later changes to the table's buffer cannot alter what the
            ' test sees was sent. The method always returns True.
            Sent.Add(CType(buffer.Clone, Byte()))
            Return True
        End Function
    End Class

    ''' <summary>
    ''' Positions in the list matter. Index 1, the radiant heaters table, is passed to every
    ''' sub-table as its related table. Index 14 is the alarm setting table that a later test reads
    ''' back.
    ''' </summary>
    Private Function SystemSubTables(ByVal objPreferences As TablePreferences) As List(Of Object)
        Dim objTables As New List(Of Object) From {
            New Controller_403_Tables.Sys_Temp_Curve, New Ralsator.Sys_RadiantHeaters, New Ralsator.Sys_VentilationLevels,
            New Ralsator.Sys_StirFan, New Controller_405_Tables.Sys_StaticPressure, New Ralsator.Sys_CoolPad, New Ralsator.Sys_Foggers,
            New Ralsator.Sys_Humidity, New Ralsator.Sys_SoftMinMaxLevel, New Controller_405_Tables.Sys_VentAndCurtainLevels,
            New Controller_405_Tables.Sys_Light, New Ralsator.FeedQuantityUpdate, New Ralsator.ActiveSilo, New Ralsator.Sys_EmergencySet,
            New Ralsator.Sys_Alarm_Setting, New Ralsator.Sys_MinimumVentTimer, New Controller_403_Tables.Sys_CO2,
            New Controller_403_Tables.Sys_WaterAndFeed}
        ' The curve table sends the radiant heaters table with it.
        ' The 4.05 pressure table is version 5 (with the second pressure fan).
        For Each objTable As SolnoLio.cTable In objTables
            ' InitializeTable reads Table_Version, so it must be set before each call. Static
            ' pressure gets 5 and every other table gets 2.
            objPreferences.Table_Version = If(TypeOf objTable Is Controller_405_Tables.Sys_StaticPressure, 5, 2)
            objTable.InitializeTable(objPreferences, New List(Of Object) From {objTables(1)})
        Next
        ' Restores the class default of 2, which SystemParameters is then initialized with.
        objPreferences.Table_Version = 2
        Return objTables
    End Function

    ''' <summary>
    ''' Shows the system parameters over the given sub-tables in the given layout; the display
    ''' grid holds 0 in every row.
    ''' </summary>
    Private Function ShowSystemParameters(ByVal objPreferences As TablePreferences, ByVal objTables As List(Of Object), ByVal intMode As DalnoMex.VentMode, ByRef objGrid As DalnoMex.datagridTable, ByRef objDisplay As DalnoMex.datagridDisplay) As Controller_405_Tables.SystemParameters
        Dim objTable As New Controller_405_Tables.SystemParameters
        objTable.InitializeTable(objPreferences, objTables)
        objTable.VentMode = intMode
        objGrid = New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        ' The order matters here. Rows and columns are sized, then added to the grid, and only
        ' then filled from the structures.
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        Dim objView As New System.Windows.Forms.DataGridView
        objView.ColumnCount = 2
        For i As Integer = 0 To objGrid.GetDataTable.Rows.Count - 1
            ' Column 1 of every display row gets 0, so each choice row starts at its first index.
            objView.Rows.Add("", 0)
        Next
        objDisplay = New DalnoMex.datagridDisplay
        objDisplay.Initialize(objView)
        Return objTable
    End Function

    <Fact>
    Public Sub SystemParametersShowsTheTemperatureCurveReadAndPacksAnEditedOffset()
        Dim objPreferences As New TablePreferences
        Dim objTables As List(Of Object) = SystemSubTables(objPreferences)
        Dim objCurve As Controller_403_Tables.Sys_Temp_Curve = objTables(0)
        ' Byte 0 is left empty; min tunnel fans 3, min heater 1, comp 50 %, pad; offset 1.5,
        ' reminder 2, then four zero differences.
        Dim strRead As String = "00" & "03" & "01" & "32" & "00" & "0000C03F" & "00000040" & New String("0"c, 32)
        objCurve.ConvertSettingHexStringToByteBuffer(strRead)
        ' DATA_TO_PC moves the loaded buffer into the curve's structure. SystemParameters reads
        ' that structure when it fills the grid.
        objCurve.CopyData(DalnoMex.DataDirection.DATA_TO_PC)

        Dim objTable As New Controller_405_Tables.SystemParameters
        objTable.InitializeTable(objPreferences, objTables)
        Dim objGrid As New DalnoMex.datagridTable
        objGrid.Initialize(New System.Data.DataTable)
        objTable.SetRowsAndColsNum()
        objTable.AddRowsAndColumnsToDatatable(objGrid)
        objTable.ConvertDataFromStructureToDataTable(objGrid)
        Dim intRow As Integer = DalnoMex.Utilities.GetRowNumFromGridByName(objGrid, "Sys_TempCurve_Struct.Offset")
        Assert.Equal(1.5, CDbl(objGrid(intRow, 1)))
        Assert.Equal(2.0, CDbl(objGrid(DalnoMex.Utilities.GetRowNumFromGridByName(objGrid, "Sys_TempCurve_Struct.Reminder"), 1)))

        ' The offset edited to 2.5; the display grid holds the choice rows' indexes.
        objGrid(intRow, 1) = 2.5
        Dim objView As New System.Windows.Forms.DataGridView
        objView.ColumnCount = 2
        For i As Integer = 0 To objGrid.GetDataTable.Rows.Count - 1
            ' Numeric grid values are copied into the display, and any other value becomes 0.
            objView.Rows.Add("", If(IsNumeric(objGrid(i, 1)), objGrid(i, 1), 0))
        Next
        ' Min heater is a choice row, so UpdateStruct takes its value from the display. Setting it
        ' to 1 keeps the 01 that was read.
        objView.Rows(DalnoMex.Utilities.GetRowNumFromGridByName(objGrid, "Sys_TempCurve_Struct.Min_Heater")).Cells(1).Value = 1
        Dim objDisplay As New DalnoMex.datagridDisplay
        objDisplay.Initialize(objView)
        objTable.UpdateStruct(objGrid, objDisplay)
        objCurve.CopyData(DalnoMex.DataDirection.DATA_TO_CONTROLLER)
        ' The 26 hex characters cover byte 0, the four single-byte fields, the offset and the
        ' reminder. Only the offset's four bytes change, now encoding 2.5.
        Assert.Equal("00" & "03" & "01" & "32" & "00" & "00002040" & "00000040", objCurve.ConvertTableBufferToHexString.Substring(0, 26))
    End Sub

    <Fact>
    Public Sub SystemParametersOfATwoSiloHouseTakesTheRowsAfterTheBins()
        ' Two silos show two bin rows; the alarm mode, after the bins, is taken in both layouts.
        For Each intMode As DalnoMex.VentMode In {DalnoMex.VentMode.PRECISION, DalnoMex.VentMode.STANDARD}
            Dim objPreferences As New TablePreferences
            Dim objTables As List(Of Object) = SystemSubTables(objPreferences)
            ' These are appended after the 18 system tables, so index 14 still holds the alarm
            ' setting.
            objTables.AddRange({New Controller_405_Tables.Sys_STDFoggers, New Controller_405_Tables.Sys_STDVar_Speed})
            Dim objGrid As DalnoMex.datagridTable = Nothing
            Dim objDisplay As DalnoMex.datagridDisplay = Nothing
            Dim objTable As Controller_405_Tables.SystemParameters = ShowSystemParameters(objPreferences, objTables, intMode, objGrid, objDisplay)
            ' The Advanced row is a choice row, so it is set in the display, where UpdateStruct
            ' reads it.
            objDisplay.Item(DalnoMex.Utilities.GetRowNumFromGridByName(objGrid, "Sys_Alarm_Setting_Struct.Advanced"), 1) = 1
            objTable.UpdateStruct(objGrid, objDisplay)
            Assert.Equal(CByte(1), CType(objTables(14), Ralsator.Sys_Alarm_Setting).AlarmMode)
        Next
    End Sub

    <Fact>
    Public Sub SystemParametersStopsTheSendWhenAnEditedValueDoesNotFit()
        ' A compensation of 300 % does not fit its byte: the copy stops there, and the send with it.
        Dim objPreferences As New TablePreferences
        Dim objGrid As DalnoMex.datagridTable = Nothing
        Dim objDisplay As DalnoMex.datagridDisplay = Nothing
        Dim objTable As Controller_405_Tables.SystemParameters = ShowSystemParameters(objPreferences, SystemSubTables(objPreferences), DalnoMex.VentMode.PRECISION, objGrid, objDisplay)
        ' 300 is outside a byte's range of 0 to 255. UpdateStruct throws OverflowException, and no
        ' CopyData or send follows.
        objGrid(DalnoMex.Utilities.GetRowNumFromGridByName(objGrid, "Sys_TempCurve_Struct.Temp_Comp_Percent"), 1) = 300
        Assert.Throws(Of OverflowException)(Sub() objTable.UpdateStruct(objGrid, objDisplay))
    End Sub

    <Fact>
    Public Sub RelaysTestSendsTheRelayStateSet()
        Dim objPreferences As New TablePreferences
        Dim objTable As New Controller_405_Tables.RelaysTest
        objTable.InitializeTable(objPreferences)
        ' SetRelayState transmits at once through the preferences' MessageAssembly. Single proves
        ' exactly one buffer was sent.
        Assert.True(objTable.SetRelayState(3, DalnoMex.RelayStatus.ON_Manual))
        ' Records of 14 bytes from byte 1, record 0 first: relay 3's state leads record 3.
        Dim byteSent() As Byte = objPreferences.CommunicationMessageAssembly.Sent.Single
        ' 1 + 3 * 14 = 43 is the first byte of record 3. The first byte of record 2, at 1 + 2 * 14
        ' = 29, stays 0.
        Assert.Equal(CByte(DalnoMex.RelayStatus.ON_Manual), byteSent(1 + 3 * 14))
        Assert.Equal(0, byteSent(1 + 2 * 14))
        ' RelaysData holds relay 3's state at index 2.
        Assert.Equal(CByte(DalnoMex.RelayStatus.ON_Manual), objTable.RelaysData(2))
    End Sub

    <Fact>
    Public Sub RelaysTestGivesEachRelayTheFunctionOfItsOwnLayoutEntry()
        ' Relay 1 is heater 1 and relay 2 tunnel fan 1 (65).
        Dim objPreferences As New TablePreferences
        ' Entries 1 and 2 give relays 1 and 2 their functions, while entry 0 stays 0.
        objPreferences.RelaysLayout(1) = CShort(1)
        objPreferences.RelaysLayout(2) = CShort(65)
        Dim objTable As New Controller_405_Tables.RelaysTest
        objTable.InitializeTable(objPreferences)
        ' One leading byte plus 81 records of 14 bytes, all zero, at two hex characters per byte.
        objTable.ConvertSettingHexStringToByteBuffer("00" & New String("0"c, 81 * 14 * 2))
        objTable.CopyData(DalnoMex.DataDirection.DATA_TO_PC)
        ' Two entries per relay, Low then High: relay 1's first, then relay 2's.
        Assert.Equal({1S, 1S, 65S, 65S}, objTable.RelaysInfo.Take(4).Select(Function(o) CShort(o.relay_function)).ToArray)
    End Sub

End Class
