
''' <summary>
''' One-column grid helpers of the 4.03 system sub-tables: a label (the struct field's language key)
''' and its value per row.
''' </summary>
Public MustInherit Class cSystemSubTable
    Inherits SolnoLio.cPlatinumTable

    Public Sub New()
        ' No header row: column 0 holds the label and column 1 the value.
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' The value column is centred, and the labels cannot be edited.
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Each sub-table calls this and then sets its own row count.
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If IsNumeric(dg_table(row_num, col_num)) Then
            help_array(row_num, col_num) = dg_table(row_num, col_num)
        Else
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        End If
    End Sub
End Class

''' <summary>Feed cycle and water times (command 135); the feed cycle options are its language texts.</summary>
Public Class Sys_WaterAndFeed
    Inherits cSystemSubTable

    ''' <summary>
    ''' Holds the feed cycle, feed day and feed week bytes and two water from/to pairs; its
    ''' constructor allocates the two entries of each water array.
    ''' </summary>
    Public m_structWaterAndFeed As Sys_WaterAndFeed_Struct
    Protected m_strListCycleOptions As New List(Of String)
    ''' <summary>
    ''' Entry 0 is FeedWeek and entry 1 is FeedDays; both are refreshed by each CopyData.
    ''' </summary>
    Protected m_intSelectedFeedDays() As Byte = {0, 0}
    ''' <summary>
    ''' Set by CopyData to FeedCycle + 1: cycle 0 gives 1, cycle 1 gives 2, and cycle 6 gives 7.
    ''' </summary>
    Protected m_enumCycleDays As Integer

    Public Sub New()
        m_intTableCommandID = 135
        m_structWaterAndFeed = New Sys_WaterAndFeed_Struct
    End Sub

    ''' <summary>
    ''' Indexed like the feed cycle byte; an index outside 0 to Count - 1 makes the list throw.
    ''' </summary>
    Default Public ReadOnly Property FeedCycleOptions(ByVal index As Integer) As String
        Get
            Return m_strListCycleOptions.Item(index)
        End Get
    End Property

    Public ReadOnly Property NofFeedCycleOptions As Integer
        Get
            Return m_strListCycleOptions.Count
        End Get
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Seven texts, so positions 0 to 6 line up with the stored FeedCycle values, with position
        ' 0 being daily.
        m_strListCycleOptions.AddRange({CStr(Language("WeekDays_Daily")), CStr(Language("Skip_A_Day_Options_2_Day")), CStr(Language("Skip_A_Day_Options_3_Day")),
                                        CStr(Language("Skip_A_Day_Options_4_Day")), CStr(Language("Skip_A_Day_Options_5_Day")), CStr(Language("Skip_A_Day_Options_6_Day")),
                                        CStr(Language("Skip_A_Day_Options_Week"))})
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        ' The order is FeedCycle, FeedDays, FeedWeek, WaterFrom 0 and 1, WaterTo 0 and 1. The
        ' loops take their counts from the arrays, so the sizes set in Init fix the buffer layout.
        ElementConverterA(conv_buf, m_structWaterAndFeed.FeedCycle, data_direction, index)
        ElementConverterA(conv_buf, m_structWaterAndFeed.FeedDays, data_direction, index)
        ElementConverterA(conv_buf, m_structWaterAndFeed.FeedWeek, data_direction, index)
        For i As Integer = 0 To m_structWaterAndFeed.WaterFrom.Length - 1
            ElementConverterA(conv_buf, m_structWaterAndFeed.WaterFrom(i), data_direction, index)
        Next
        For i As Integer = 0 To m_structWaterAndFeed.WaterTo.Length - 1
            ElementConverterA(conv_buf, m_structWaterAndFeed.WaterTo(i), data_direction, index)
        Next
        ' These derived values are recomputed on every copy, whichever the direction.
        m_enumCycleDays = m_structWaterAndFeed.FeedCycle + 1
        m_intSelectedFeedDays(0) = m_structWaterAndFeed.FeedWeek
        m_intSelectedFeedDays(1) = m_structWaterAndFeed.FeedDays
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        MyBase.SetRowsAndColsNum()
        ' Only the feed cycle gets a row. The days, week and water values are carried in the
        ' buffer without a grid row.
        m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        dg_table(0, 0) = Language("Sys_WaterAndFeed_Struct.FeedCycle")
        ' The stored byte picks the option text. A FeedCycle of 7 or more has no option and makes
        ' FeedCycleOptions throw.
        dg_table(0, 1) = FeedCycleOptions(m_structWaterAndFeed.FeedCycle)
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        MyBase.PrepareGridForDisplay(dg_display)
        dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
        ' Combo entries are added in option order, so each entry's position equals the FeedCycle
        ' value it stands for.
        For Each strOption As String In m_strListCycleOptions
            dg_display.ComboCellList(0, 1) = strOption
        Next
        Return True
    End Function

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Read through dg_display.Item rather than dg_table, as every combo cell in these
        ' sub-tables is; only FeedCycle is written back.
        m_structWaterAndFeed.FeedCycle = CByte(dg_display.Item(0, 1))
    End Sub
End Class

''' <summary>CO2 treatment below heat (command 29): one yes/no byte.</summary>
Public Class Sys_CO2
    Inherits cSystemSubTable

    ''' <summary>
    ''' 0 means no and 1 means yes, matching the PP_Yes_No0 and PP_Yes_No1 texts.
    ''' </summary>
    Public m_intCO2Treatment As Byte

    Public Sub New()
        m_intTableCommandID = 29
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        ' A single byte, at conv_buf position 1.
        ElementConverterA(conv_buf, m_intCO2Treatment, data_direction, index)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        MyBase.SetRowsAndColsNum()
        m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        dg_table(0, 0) = Language("Sys_CO2Level_Struct.CO2TreatmentBelowHeat")
        ' The key is built from the byte, so a value of 1 gives "PP_Yes_No1".
        dg_table(0, 1) = Language("PP_Yes_No" & m_intCO2Treatment)
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        MyBase.PrepareGridForDisplay(dg_display)
        dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
        ' No is added first and yes second, so a list position equals the stored byte.
        dg_display.ComboCellList(0, 1) = Language("PP_Yes_No0")
        dg_display.ComboCellList(0, 1) = Language("PP_Yes_No1")
        Return True
    End Function

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        m_intCO2Treatment = CByte(dg_display.Item(0, 1))
    End Sub
End Class

''' <summary>
''' Light settings of the 4.03 controllers: sunrise and sunset, light spike, the signal light and
''' the light sensor. The light relay choices (m_strListLightsComboText) are the controller's own.
''' </summary>
Public Class Sys_Light
    Inherits cSystemSubTable

    ''' <summary>
    ''' The field order here, in CopyData and in m_strFields is the same: four Bytes, then five
    ''' Shorts, with Sensor last.
    ''' </summary>
    Public Structure Sys_Light_Struct
        Dim Sunrise As Byte
        Dim Sunset As Byte
        Dim SpikeAdd As Byte
        Dim Signal As Byte
        Dim SpikeDay As Short
        Dim SpikeCycle As Short
        Dim SpikeTime As Short
        Dim SignalBefore As Short
        Dim SignalDuring As Short
        Dim Sensor As Byte
    End Structure

    Public m_structSysLight As Sys_Light_Struct
    Protected m_strListLightsComboText As New List(Of String)
    ''' <summary>
    ''' Row i shows the field named by entry i. The names must match the structure fields exactly,
    ''' because CallByName finds them by name. Entry 3, Signal, is the combo row.
    ''' </summary>
    Private ReadOnly m_strFields() As String = {"Sunrise", "Sunset", "SpikeAdd", "Signal", "SpikeDay", "SpikeCycle", "SpikeTime", "SignalBefore", "SignalDuring", "Sensor"}

    Public Sub New()
        m_intTableCommandID = 111
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Entry 0 is none, followed by one text per value from LIGHT1 to LIGHT4, so a Signal of n
        ' picks entry n.
        m_strListLightsComboText.Add(Language.Item("PP_None"))
        For relay As Ralsator.modConsts.Relays = Ralsator.modConsts.Relays.LIGHT1 To Ralsator.modConsts.Relays.LIGHT4
            m_strListLightsComboText.Add(GetRelayLanguageString(relay))
        Next
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        ' The packing order follows the structure, starting from conv_buf byte 1.
        With m_structSysLight
            ElementConverterA(conv_buf, .Sunrise, data_direction, index)
            ElementConverterA(conv_buf, .Sunset, data_direction, index)
            ElementConverterA(conv_buf, .SpikeAdd, data_direction, index)
            ElementConverterA(conv_buf, .Signal, data_direction, index)
            ElementConverterA(conv_buf, .SpikeDay, data_direction, index)
            ElementConverterA(conv_buf, .SpikeCycle, data_direction, index)
            ElementConverterA(conv_buf, .SpikeTime, data_direction, index)
            ElementConverterA(conv_buf, .SignalBefore, data_direction, index)
            ElementConverterA(conv_buf, .SignalDuring, data_direction, index)
            ElementConverterA(conv_buf, .Sensor, data_direction, index)
        End With
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        MyBase.SetRowsAndColsNum()
        ' Ten rows, one per name.
        m_intTableTotalRows = m_strFields.Length
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        For i As Integer = 0 To m_strFields.Length - 1
            dg_table(i, 0) = Language("Sys_Light_Struct." & m_strFields(i))
            ' CallByName reads each field from the structure by its name.
            dg_table(i, 1) = CallByName(m_structSysLight, m_strFields(i), CallType.Get)
        Next
        ' The signal light shows as the chosen light relay.
        dg_table(3, 1) = m_strListLightsComboText(m_structSysLight.Signal)
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        MyBase.PrepareGridForDisplay(dg_display)
        ' The signal cell becomes a combo filled in list order, so a position equals the Signal
        ' value.
        dg_display.CellPresentation(3, 1) = New DataGridViewComboBoxCell
        For Each strText As String In m_strListLightsComboText
            dg_display.ComboCellList(3, 1) = strText
        Next
        Return True
    End Function

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Each field is assigned by hand because m_structSysLight is a Structure: CallByName with
        ' Let would write to a boxed copy and lose the value. Sys_VentAndCurtainLevels, whose data
        ' is a class, can use CallByName instead.
        With m_structSysLight
            .Sunrise = CByte(dg_table(0, 1))
            .Sunset = CByte(dg_table(1, 1))
            .SpikeAdd = CByte(dg_table(2, 1))
            ' Signal comes from the combo, read through dg_display.
            .Signal = CByte(dg_display.Item(3, 1))
            .SpikeDay = CShort(dg_table(4, 1))
            .SpikeCycle = CShort(dg_table(5, 1))
            .SpikeTime = CShort(dg_table(6, 1))
            .SignalBefore = CShort(dg_table(7, 1))
            .SignalDuring = CShort(dg_table(8, 1))
            .Sensor = CByte(dg_table(9, 1))
        End With
    End Sub
End Class

''' <summary>
''' Curtain and attic inlet settings (command 109). The attic stop fan is stored as a fan number
''' whose list each controller version gives through GetAtticStopFanDeviceString and
''' SetAtticStopFanDeviceCombo.
''' </summary>
Public Class Sys_VentAndCurtainLevels
    Inherits cSystemSubTable

    ''' <summary>
    ''' A class rather than a structure, so the CallByName Let in UpdateStruct writes into the one
    ''' instance.
    ''' </summary>
    Public Class Sys_CurtainsSetup_Struct
        Public Step_Size As Byte
        Public Curtain_Step As Byte
        Public Stage_Delay As Byte
        Public CurtRelayLock As Byte
        Public Attic_To_Level As Byte
        Public Inlet2_Level As Byte
        Public Inlet2_Calib As Byte
        Public Attic_Stop_Fan As Byte
        Public Power_Up_Calib As Byte
        ''' <summary>
        ''' Packed in the buffer but absent from m_strFields, so it has no row and keeps whatever
        ''' the controller sent.
        ''' </summary>
        Public dummy As Byte
        Public Attic_To_Day As Short
        Public Inlet2_Day As Short
        Public TR_Curt_Stop_Fan As Short
        Public Curt_Stop_Fan As Short
        Public AtticFromTime As Short
        Public AtticToTime As Short
        Public AtticMinTemp As Single
        Public MaxTempForAttic As Single
    End Class

    Public m_structSysCurtain As New Sys_CurtainsSetup_Struct
    ''' <summary>
    ''' Seventeen names in buffer order, without dummy. Positions 7, 15 and 16 get special handling
    ''' in the grid methods.
    ''' </summary>
    Private ReadOnly m_strFields() As String = {"Step_Size", "Curtain_Step", "Stage_Delay", "CurtRelayLock", "Attic_To_Level", "Inlet2_Level", "Inlet2_Calib", "Attic_Stop_Fan",
                                                "Power_Up_Calib", "Attic_To_Day", "Inlet2_Day", "TR_Curt_Stop_Fan", "Curt_Stop_Fan", "AtticFromTime", "AtticToTime", "AtticMinTemp", "MaxTempForAttic"}
    Private Const ATTIC_STOP_FAN_ROW As Integer = 7

    Public Sub New()
        m_intTableCommandID = 109
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        With m_structSysCurtain
            ElementConverterA(conv_buf, .Step_Size, data_direction, index)
            ElementConverterA(conv_buf, .Curtain_Step, data_direction, index)
            ElementConverterA(conv_buf, .Stage_Delay, data_direction, index)
            ElementConverterA(conv_buf, .CurtRelayLock, data_direction, index)
            ElementConverterA(conv_buf, .Attic_To_Level, data_direction, index)
            ElementConverterA(conv_buf, .Inlet2_Level, data_direction, index)
            ElementConverterA(conv_buf, .Inlet2_Calib, data_direction, index)
            ElementConverterA(conv_buf, .Attic_Stop_Fan, data_direction, index)
            ElementConverterA(conv_buf, .Power_Up_Calib, data_direction, index)
            ' dummy sits between the Bytes and the Shorts; removing it would shift every later
            ' field in the buffer.
            ElementConverterA(conv_buf, .dummy, data_direction, index)
            ElementConverterA(conv_buf, .Attic_To_Day, data_direction, index)
            ElementConverterA(conv_buf, .Inlet2_Day, data_direction, index)
            ElementConverterA(conv_buf, .TR_Curt_Stop_Fan, data_direction, index)
            ElementConverterA(conv_buf, .Curt_Stop_Fan, data_direction, index)
            ElementConverterA(conv_buf, .AtticFromTime, data_direction, index)
            ElementConverterA(conv_buf, .AtticToTime, data_direction, index)
            ElementConverterA(conv_buf, .AtticMinTemp, data_direction, index)
            ElementConverterA(conv_buf, .MaxTempForAttic, data_direction, index)
        End With
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        MyBase.SetRowsAndColsNum()
        ' 17 rows, one per name.
        m_intTableTotalRows = m_strFields.Length
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        For i As Integer = 0 To m_strFields.Length - 1
            dg_table(i, 0) = Language("Sys_CurtainsSetup_Struct." & m_strFields(i))
            dg_table(i, 1) = CallByName(m_structSysCurtain, m_strFields(i), CallType.Get)
        Next
        ' After the generic fill, the fan row is shown as text and the two temperatures are
        ' converted for display.
        dg_table(ATTIC_STOP_FAN_ROW, 1) = GetAtticStopFanDeviceString()
        dg_table(15, 1) = TempToView(m_structSysCurtain.AtticMinTemp)
        dg_table(16, 1) = TempToView(m_structSysCurtain.MaxTempForAttic)
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        MyBase.PrepareGridForDisplay(dg_display)
        dg_display.CellPresentation(ATTIC_STOP_FAN_ROW, 1) = New DataGridViewComboBoxCell
        SetAtticStopFanDeviceCombo(ATTIC_STOP_FAN_ROW, dg_display)
        Return True
    End Function

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        For i As Integer = 0 To m_strFields.Length - 1
            Select Case i
                Case ATTIC_STOP_FAN_ROW
                    ' The fan number comes from the combo and the temperatures are converted back
                    ' with TempToTransmit. Every other row is written by name, with late binding
                    ' converting the cell to the field's type.
                    m_structSysCurtain.Attic_Stop_Fan = CByte(dg_display.Item(i, 1))
                Case 15
                    m_structSysCurtain.AtticMinTemp = TempToTransmit(CSng(dg_table(i, 1)))
                Case 16
                    m_structSysCurtain.MaxTempForAttic = TempToTransmit(CSng(dg_table(i, 1)))
                Case Else
                    CallByName(m_structSysCurtain, m_strFields(i), CallType.Let, dg_table(i, 1))
            End Select
        Next
    End Sub

    ''' <summary>The stored fan number as a text: 0 is none, n is fan n.</summary>
    Protected Overridable Function GetAtticStopFanDeviceString() As String
        ' A value of 0 gives the none text, and 3 gives the tunnel fan text followed by 3.
        If m_structSysCurtain.Attic_Stop_Fan = 0 Then
            Return Language.Item("Relay_layout_None")
        End If
        Return Language.Item("Relay_layout_TunnelFan") & m_structSysCurtain.Attic_Stop_Fan
    End Function

    ''' <summary>List position equals the stored fan number.</summary>
    Protected Overridable Sub SetAtticStopFanDeviceCombo(ByVal AtticStopFanRow As Integer, ByRef dg_display As datagridDisplay)
        ' 21 entries: position 0 is none, and positions 1 to 20 are tunnel fans 1 to 20.
        dg_display.ComboCellList(AtticStopFanRow, 1) = Language.Item("Relay_layout_None")
        For i As Integer = 1 To 20
            dg_display.ComboCellList(AtticStopFanRow, 1) = Language.Item("Relay_layout_TunnelFan") & i
        Next
    End Sub
End Class

''' <summary>
''' Static pressure settings of the 4.03 controllers: the Ralsator table, whose second pressure fan
''' list each controller version gives through SetScondPressureDeviceCombo.
''' </summary>
Public Class Sys_StaticPressure
    Inherits Ralsator.Sys_StaticPressure

    ''' <summary>
    ''' Exposes the base table's data object, untyped, for callers that late-bind to its fields.
    ''' </summary>
    Public ReadOnly Property m_structSysPressure As Object
        Get
            Return m_objStaticPressureData
        End Get
    End Property

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' The second pressure device list is replaced only when row 10 exists and its value cell
        ' is a combo. The items are cleared first, so the version's list is the only one.
        If Not MyBase.PrepareGridForDisplay(dg_display) Then Return False
        Dim objCell As DataGridViewComboBoxCell = Nothing
        If dg_display.TheDataGrid.RowCount > 10 Then objCell = TryCast(dg_display.TheDataGrid.Rows(10).Cells(1), DataGridViewComboBoxCell)
        If objCell IsNot Nothing Then
            objCell.Items.Clear()
            SetScondPressureDeviceCombo(dg_display)
        End If
        Return True
    End Function

    ''' <summary>List position equals the stored value: none, tunnel fans 1-20, exhaust fans 1-10.</summary>
    Protected Overridable Sub SetScondPressureDeviceCombo(ByRef dg_display As datagridDisplay)
        ' 31 entries: 0 is none, 1 to 20 are tunnel fans 1 to 20, and 21 to 30 are exhaust fans 1
        ' to 10, so a stored 22 is exhaust fan 2.
        dg_display.ComboCellList(10, 1) = Language.Item("Relay_layout_None")
        For i As Integer = 1 To 20
            dg_display.ComboCellList(10, 1) = Language.Item("Relay_layout_TunnelFan") & i
        Next
        For i As Integer = 1 To 10
            dg_display.ComboCellList(10, 1) = Language.Item("Relay_layout_ExhFan") & i
        Next
    End Sub
End Class

''' <summary>
''' Temperature curve settings: the Ralsator table, told by the system parameters which radiant
''' heaters table sends with it.
''' </summary>
Public Class Sys_Temp_Curve
    Inherits Ralsator.Sys_Temp_Curve

    Public WriteOnly Property RadiantHeatersSetPointTable As Ralsator.Sys_RadiantHeaters
        Set(ByVal value As Ralsator.Sys_RadiantHeaters)
            ' Stored in the base field _Sys_RadiantHeaters; the property is write-only and has no
            ' getter.
            _Sys_RadiantHeaters = value
        End Set
    End Property
End Class

''' <summary>
''' Temperatures and humidity hot key: the Ralsator table, whose wind chill row the 4.03
''' controllers leave empty; a version that has it sets m_boolShowWindChill.
''' </summary>
Public Class HK_TempAndHumidity
    Inherits Ralsator.HK_TempAndHumidity

    ''' <summary>
    ''' False by default, so row 4 stays blank unless a version sets it.
    ''' </summary>
    Protected m_boolShowWindChill As Boolean

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        MyBase.ConvertDataFromStructureToDataTable(dg_table)
        ' The base fills the grid first, and then both cells of row 4 are emptied.
        If Not m_boolShowWindChill Then
            dg_table(4, 0) = ""
            dg_table(4, 1) = ""
        End If
    End Sub
End Class
