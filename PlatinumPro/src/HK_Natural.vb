' Decodes a controller record of natural-ventilation entry conditions, sensor readings and
' per-curtain stage data from conv_buf, and shows it in an upper 4x4 grid and a lower grid.
' InitializeTable sizes the record from the connected CurtainOpen and TunnelOpen devices. CopyData
' then walks the buffer with one running position, reading curtain blocks only when IsAtNatural is
' 1 and tunnel blocks only when NaturalAsTunnel is also 1. ConvertDataFromStructureToDataTable
' fills the upper grid and calls UpdateDownGrid. UpdateDownGrid shows either the entry conditions
' or one column per curtain and tunnel slot. The Refresh_Grid flag tells UpdateDownGrid when to
' rebuild the lower table's shape instead of only overwriting its cells.
Imports DalnoMex
Imports ControllerConfiguration
Public Class HK_Natural
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Groups the three parts of the record so m_structHK holds the values from the last CopyData.
    ''' Its curtain part is reused as a scratch area for each device block in turn.
    ''' </summary>
    Private Structure p
        Public Natural_Conditions As HK_Natural_Conditions
        Public Natural_Sensors As HK_Natural_Sensors
        Public Natural_Curtains As HK_Natural_Curtains
    End Structure
    Private m_structHK As p
    ''' <summary>
    ''' Entry conditions for natural mode, shown by UpdateDownGrid only while IsAtNatural is 0. The
    ''' order in which CopyData reads these fields, not their declaration order, is what must match
    ''' the buffer.
    ''' </summary>
    Private Structure HK_Natural_Conditions
        Public Low_In_Temp_Target_Diff As Single
        Public High_In_Temp_Target_Diff As Single
        Public Low_Out_Temp_Target_Diff As Single
        Public High_Out_Temp_Target_Diff As Single

        ''' <summary>
        ''' Shown together in lower-grid row 4 as "min -- max", each passed through WindSpeedView
        ''' and given one decimal.
        ''' </summary>
        Public Min_Wind_Speed_to_Enter As Single
        Public Max_Wind_Speed_to_Exit As Single

        ''' <summary>
        ''' Days are shown as "From_Day -- To_Day". When From_Time and To_Time are both 0, the time
        ''' row reads as 24 hours instead of a range.
        ''' </summary>
        Public From_Day As Short
        Public To_Day As Short
        Public From_Time As Short
        Public To_Time As Short
    End Structure

    ''' <summary>
    ''' One block per connected curtain or tunnel device, read in CopyData and shown as one column
    ''' of the lower grid. Because this is a Structure, adding it to a List stores a copy, so
    ''' reusing the scratch field for the next device does not change entries already added.
    ''' </summary>
    Protected Structure HK_Natural_Curtains
        Public FunctionID As UInteger
        Public TimeToNextStage As Integer
        Public AverageTemp As Single
        Public CurtainPos As Single
        Public MaxPos As Single
        Public StepOpenTemp As Single
        Public StepOpenPos As Single
        Public StepCloseTemp As Single
        Public StepClosePos As Single
        ''' <summary>
        ''' A Byte, unlike the Single positions, so its buffer width differs. It is shown in
        ''' lower-grid row 8, with MaxPos in row 9.
        ''' </summary>
        Public MinPos As Byte
        ''' <summary>
        ''' Its numeric value is appended to the key "PP_Yes_No", so a value of 1 looks up the text
        ''' for "PP_Yes_No1".
        ''' </summary>
        Public IsWindInfluensed As Byte
    End Structure
    ''' <summary>
    ''' Readings shown in the upper grid. IsAtNatural and NaturalAsTunnel also decide which blocks
    ''' CopyData reads after this part and which layout the lower grid takes.
    ''' </summary>
    Private Structure HK_Natural_Sensors
        Public WindDir As Integer
        Public HumIn As Integer
        Public HumOut As Integer
        ''' <summary>
        ''' A value of -1 is displayed as "- - -" instead of a number.
        ''' </summary>
        Public WindSpeed As Single
        Public OutTemp As Single
        Public AvgTemp As Single
        Public TargetTemp As Single
        Public IsRain As Byte
        Public IsAtNatural As Byte
        Public NaturalAsTunnel As Byte
    End Structure
    ''' <summary>
    ''' Copies of the two flags from the previous CopyData, starting at the Byte default of 0.
    ''' CopyData compares them with the new readings before overwriting them.
    ''' </summary>
    Private m_IsNatural As Byte
    Private m_NaturalAsTunnel As Byte

    Private m_objDownGridProperties As New GridProperties

    ''' <summary>
    ''' Filled by CopyData in buffer order: connected curtains by index, then connected tunnels.
    ''' UpdateDownGrid takes entries with its own counter in that same order, so both methods must
    ''' visit devices in the same sequence and skip the same unconnected ones.
    ''' </summary>
    Protected m_listObjCurtainSet As New List(Of HK_Natural_Curtains)

    ''' <summary>
    ''' Counts and data are read from m_objDtForDownGrid on every access, so callers see the current
    ''' table even after UpdateDownGrid has replaced it with a new one.
    ''' </summary>
    Public Overrides ReadOnly Property DownGridProperties As GridProperties
        Get
            m_objDownGridProperties.TotalColumns = m_objDtForDownGrid.Columns.Count
            m_objDownGridProperties.TotalRows = m_objDtForDownGrid.Rows.Count
            m_objDownGridProperties.Data = m_objDtForDownGrid
            m_objDownGridProperties.IsReadOnly = True
            m_objDownGridProperties.ShowColumnsHeaders = False
            m_objDownGridProperties.ShowCaption = False
            Return m_objDownGridProperties
        End Get
    End Property
    ''' <summary>
    ''' True when the lower table must be recreated with new columns and rows. UpdateDownGrid clears
    ''' it after each pass.
    ''' </summary>
    Dim Refresh_Grid As Boolean
    ''' <summary>
    ''' Runs the base initialization first, then forces the first UpdateDownGrid to build its layout
    ''' by starting with an empty lower table. The total data size is the fixed record plus one
    ''' curtain block for each connected device in both groups.
    ''' </summary>
    Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTableCommandID = 127 ' a choice, as no file gives its command (README)

        Refresh_Grid = True
        m_boolShowDownGrid = True
        m_objDtForDownGrid = New DataTable

        ' Covers only the conditions and sensors parts. The variable-length curtain blocks are
        ' added to the total below.
        m_intRecordSize = Utilities.sizeof(m_structHK.Natural_Conditions) + Utilities.sizeof(m_structHK.Natural_Sensors)
        ' Counts connected CurtainOpen and TunnelOpen devices together, because both kinds use the
        ' same curtain block layout.
        Dim curtains_total As Byte = 0
        For curtain_index As Byte = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("CurtainOpen", DalnoMex.TypeOfIO.Analog)
            If m_objDevicesGroupsManager.IsDeviceConnected("CurtainOpen", curtain_index, DalnoMex.TypeOfIO.Analog) Then
                curtains_total += 1
            End If
        Next
        For tunnel_index As Byte = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelOpen", DalnoMex.TypeOfIO.Analog)
            If m_objDevicesGroupsManager.IsDeviceConnected("TunnelOpen", tunnel_index, DalnoMex.TypeOfIO.Analog) Then
                curtains_total += 1
            End If
        Next
        ' For example, 3 connected curtains and 2 connected tunnels give 5 times the curtain block
        ' size plus m_intRecordSize.
        m_intTotalTableDataSize = curtains_total * Utilities.sizeof(m_structHK.Natural_Curtains) + m_intRecordSize
    End Sub

    ''' <summary>
    ''' The same sequence of ElementConverterA calls serves both data directions, and each call is
    ''' given the shared pos. The order of calls here therefore defines the buffer layout, and pos
    ''' starts at 1.
    ''' </summary>
    Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim pos As Integer = 1
        ' Emptied on every call, so the list holds only this read's devices. It stays empty when
        ' IsAtNatural is not 1.
        m_listObjCurtainSet.Clear()
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Conditions.Low_In_Temp_Target_Diff, data_direction, pos)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Conditions.High_In_Temp_Target_Diff, data_direction, pos)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Conditions.Low_Out_Temp_Target_Diff, data_direction, pos)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Conditions.High_Out_Temp_Target_Diff, data_direction, pos)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Conditions.Min_Wind_Speed_to_Enter, data_direction, pos)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Conditions.Max_Wind_Speed_to_Exit, data_direction, pos)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Conditions.From_Day, data_direction, pos)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Conditions.To_Day, data_direction, pos)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Conditions.From_Time, data_direction, pos)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Conditions.To_Time, data_direction, pos)

        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Sensors.WindDir, data_direction, pos)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Sensors.HumIn, data_direction, pos)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Sensors.HumOut, data_direction, pos)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Sensors.WindSpeed, data_direction, pos)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Sensors.OutTemp, data_direction, pos)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Sensors.AvgTemp, data_direction, pos)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Sensors.TargetTemp, data_direction, pos)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Sensors.IsRain, data_direction, pos)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Sensors.IsAtNatural, data_direction, pos)
        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Sensors.NaturalAsTunnel, data_direction, pos)

        ' These are kept apart from the structure so UpdateDownGrid chooses its layout from the
        ' last buffer read; a change of either changes that layout, which is then built anew.
        If m_IsNatural <> m_structHK.Natural_Sensors.IsAtNatural OrElse m_NaturalAsTunnel <> m_structHK.Natural_Sensors.NaturalAsTunnel Then Refresh_Grid = True
        m_IsNatural = m_structHK.Natural_Sensors.IsAtNatural
        m_NaturalAsTunnel = m_structHK.Natural_Sensors.NaturalAsTunnel

        ' Curtain blocks follow the sensors part only when the controller reports natural mode.
        If m_IsNatural = 1 Then
            For curtain As Short = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("CurtainOpen", DalnoMex.TypeOfIO.Analog)
                If m_objDevicesGroupsManager.IsDeviceConnected("CurtainOpen", curtain, DalnoMex.TypeOfIO.Analog) Then
                    Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.FunctionID, data_direction, pos)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.TimeToNextStage, data_direction, pos)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.AverageTemp, data_direction, pos)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.CurtainPos, data_direction, pos)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.MaxPos, data_direction, pos)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.StepOpenTemp, data_direction, pos)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.StepOpenPos, data_direction, pos)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.StepCloseTemp, data_direction, pos)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.StepClosePos, data_direction, pos)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.MinPos, data_direction, pos)
                    Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.IsWindInfluensed, data_direction, pos)

                    ' Positions above 100 are capped at 100 before the block is stored, while
                    ' lower values are kept as read. For example, a read of 104 is shown as 100.
                    If m_structHK.Natural_Curtains.CurtainPos > 100 Then
                        m_structHK.Natural_Curtains.CurtainPos = 100
                    End If
                    m_listObjCurtainSet.Add(m_structHK.Natural_Curtains)
                End If
            Next
            ' Tunnel blocks come after all curtain blocks, and only when both flags are 1.
            If m_NaturalAsTunnel = 1 Then
                For Tunnel As Short = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelOpen", DalnoMex.TypeOfIO.Analog)
                    If m_objDevicesGroupsManager.IsDeviceConnected("TunnelOpen", Tunnel, DalnoMex.TypeOfIO.Analog) Then
                        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.FunctionID, data_direction, pos)
                        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.TimeToNextStage, data_direction, pos)
                        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.AverageTemp, data_direction, pos)
                        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.CurtainPos, data_direction, pos)
                        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.MaxPos, data_direction, pos)
                        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.StepOpenTemp, data_direction, pos)
                        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.StepOpenPos, data_direction, pos)
                        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.StepCloseTemp, data_direction, pos)
                        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.StepClosePos, data_direction, pos)
                        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.MinPos, data_direction, pos)
                        Utilities.ElementConverterA(conv_buf, m_structHK.Natural_Curtains.IsWindInfluensed, data_direction, pos)
                        If m_structHK.Natural_Curtains.CurtainPos > 100 Then
                            m_structHK.Natural_Curtains.CurtainPos = 100
                        End If
                        m_listObjCurtainSet.Add(m_structHK.Natural_Curtains)
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Columns 0 and 2 hold labels and are left-aligned. Columns 1 and 3 hold the matching values
    ''' and are centered.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.ReadOnly = True
        Return True
    End Function

    ''' <summary>
    ''' Matches the 4x4 layout that ConvertDataFromStructureToDataTable fills.
    ''' </summary>
    Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        m_intTableTotalRows = 4
    End Sub
    ''' <summary>
    ''' The first index is the row and the second is the column. Columns 0 and 2 are labels, each
    ''' followed by its value in the next column, so every row holds two label and value pairs.
    ''' </summary>
    Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        dg_table(0, 0) = Language("PP_Wind_Speed")
        dg_table(1, 0) = Language("PP_Wind_Direction")
        dg_table(2, 0) = Language("PP_Out_Temp")
        dg_table(3, 0) = Language("PP_Avg_Temp")

        ' IIf evaluates both branches, so WindSpeedView is called even when the reading is -1.
        ' Only the displayed text depends on the test.
        dg_table(0, 1) = IIf(m_structHK.Natural_Sensors.WindSpeed = -1, "- - -", String.Format("{0:0.0}", WindSpeedView(m_structHK.Natural_Sensors.WindSpeed)))
        dg_table(1, 1) = HumToView(m_structHK.Natural_Sensors.WindDir)
        dg_table(2, 1) = TempToView(m_structHK.Natural_Sensors.OutTemp)
        dg_table(3, 1) = TempToView(m_structHK.Natural_Sensors.AvgTemp)

        dg_table(0, 2) = Language("PP_Target_Temp")
        dg_table(1, 2) = Language("PP_Rain")
        dg_table(2, 2) = Language("PP_Hum_In") & " %"
        dg_table(3, 2) = Language("PP_Hum_Out") & " %"

        dg_table(0, 3) = TempToView(m_structHK.Natural_Sensors.TargetTemp)
        dg_table(1, 3) = RainToView(m_structHK.Natural_Sensors.IsRain)
        dg_table(2, 3) = HumToView(m_structHK.Natural_Sensors.HumIn)
        dg_table(3, 3) = HumToView(m_structHK.Natural_Sensors.HumOut)

        ' The row count is taken before UpdateDownGrid runs. Right after InitializeTable the lower
        ' table is empty, so that first pass builds the table without invoking the lower-grid
        ' callback, and later passes do invoke it.
        UpdateDownGrid(m_objDtForDownGrid.Rows.Count > 0)

    End Sub
    ''' <summary>
    ''' Builds or refreshes the lower table from the last CopyData, then passes it to the lower-grid
    ''' callback when UpdateGrid is True.
    ''' </summary>
    Private Sub UpdateDownGrid(Optional ByVal UpdateGrid As Boolean = True)
        Dim cnt As Short
        Dim TunnelNum, curtains_count As Short
        Dim index1 As Byte = 0
        Dim row As DataRow
        ' Replaces the table object itself, not only its contents. DownGridProperties and the
        ' callback therefore pick up the new object through m_objDtForDownGrid.
        If Refresh_Grid Then m_objDtForDownGrid = New DataTable
        ' Not at natural: a 2-column, 5-row table of entry conditions, with labels in column 0 and
        ' ranges in column 1.
        If m_IsNatural = 0 Then
            ' Refresh_Grid is set by InitializeTable and by CopyData when the layout changes, so
            ' columns and rows are created anew only then. Other calls only overwrite cell values.
            If Refresh_Grid Then
                m_objDtForDownGrid.Columns.Add()
                m_objDtForDownGrid.Columns.Add()
                For rows As Short = 0 To 4
                    'Add a row for the downgrid
                    row = m_objDtForDownGrid.NewRow()
                    m_objDtForDownGrid.Rows.Add(row)
                Next
            End If

            m_objDtForDownGrid.Rows(0)(0) = Language("PP_Between_Growth_Days") & " : "
            m_objDtForDownGrid.Rows(1)(0) = Language("PP_Time_Frame") & " : "
            m_objDtForDownGrid.Rows(2)(0) = Language("PP_Between_InTemp") & " : "
            m_objDtForDownGrid.Rows(3)(0) = Language("PP_Between_OutTemp") & " : "
            m_objDtForDownGrid.Rows(4)(0) = Language("PP_Between_Wind_Speed") & " : "

            m_objDtForDownGrid.Rows(0)(1) = m_structHK.Natural_Conditions.From_Day & " -- " & m_structHK.Natural_Conditions.To_Day
            If m_structHK.Natural_Conditions.From_Time = 0 And m_structHK.Natural_Conditions.To_Time = 0 Then
                m_objDtForDownGrid.Rows(1)(1) = Language("PP_24_Hours")
            Else
                m_objDtForDownGrid.Rows(1)(1) = Utilities.FromNumToTime(m_structHK.Natural_Conditions.From_Time) & " -- " & Utilities.FromNumToTime(m_structHK.Natural_Conditions.To_Time)
            End If
            m_objDtForDownGrid.Rows(2)(1) = TempToView(m_structHK.Natural_Conditions.Low_In_Temp_Target_Diff) & " -- " & TempToView(m_structHK.Natural_Conditions.High_In_Temp_Target_Diff)
            m_objDtForDownGrid.Rows(3)(1) = TempToView(m_structHK.Natural_Conditions.Low_Out_Temp_Target_Diff) & " -- " & TempToView(m_structHK.Natural_Conditions.High_Out_Temp_Target_Diff)
            m_objDtForDownGrid.Rows(4)(1) = String.Format("{0:0.0}", WindSpeedView(m_structHK.Natural_Conditions.Min_Wind_Speed_to_Enter)) & " -- " & String.Format("{0:0.0}", WindSpeedView(m_structHK.Natural_Conditions.Max_Wind_Speed_to_Exit))
        Else
            ' At natural: row 0 holds device headers and rows 1 to 10 hold the stage labels in
            ' column 0. Column 0 of row 0 is left empty.
            If Refresh_Grid Then
                'Set first column in the downgrid empty
                m_objDtForDownGrid.Columns.Add()

                For rows As Byte = 0 To 10
                    'Add a row for the downgrid
                    row = m_objDtForDownGrid.NewRow()
                    m_objDtForDownGrid.Rows.Add(row)
                    If rows = 0 Then
                        m_objDtForDownGrid.Rows(rows).Item(0) = String.Empty
                    Else
                        ' The key suffix is rows - 1, so row 1 gets "PP_Natural_HotKey0" and row
                        ' 10 gets "PP_Natural_HotKey9".
                        m_objDtForDownGrid.Rows(rows).Item(0) = Language("PP_Natural_HotKey" & CStr(rows - 1))
                    End If
                Next

                'Add columns for the downgrid
                For cnt1 As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("CurtainOpen", DalnoMex.TypeOfIO.Analog)
                    m_objDtForDownGrid.Columns.Add()
                Next

                ' One column is created for every device slot up to the group maximum, whether
                ' connected or not. For example, 4 curtain slots and 2 tunnel slots give 7 columns
                ' including the label column.
                If m_NaturalAsTunnel = 1 Then
                    For cnt2 As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelOpen", DalnoMex.TypeOfIO.Analog)
                        m_objDtForDownGrid.Columns.Add()
                    Next
                End If
            End If

            ' Curtain cnt goes in column cnt because column 0 holds the labels. index1 advances
            ' only for connected curtains, matching the order CopyData added them.
            For cnt = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("CurtainOpen", DalnoMex.TypeOfIO.Analog)
                m_objDtForDownGrid.Rows(0)(cnt) = "Curt" & cnt
                If m_objDevicesGroupsManager.IsDeviceConnected("CurtainOpen", cnt, DalnoMex.TypeOfIO.Analog) = True Then
                    m_objDtForDownGrid.Rows(1)(cnt) = TempToView(m_listObjCurtainSet.Item(index1).AverageTemp)
                    m_objDtForDownGrid.Rows(2)(cnt) = String.Format("{0:0}", m_listObjCurtainSet.Item(index1).CurtainPos)
                    m_objDtForDownGrid.Rows(3)(cnt) = String.Format("{0:0}", m_listObjCurtainSet.Item(index1).TimeToNextStage)
                    m_objDtForDownGrid.Rows(4)(cnt) = String.Format("{0:0}", TempToView(m_listObjCurtainSet.Item(index1).StepOpenTemp))
                    m_objDtForDownGrid.Rows(5)(cnt) = String.Format("{0:0}", m_listObjCurtainSet.Item(index1).StepOpenPos)
                    m_objDtForDownGrid.Rows(6)(cnt) = String.Format("{0:0}", TempToView(m_listObjCurtainSet.Item(index1).StepCloseTemp))
                    m_objDtForDownGrid.Rows(7)(cnt) = String.Format("{0:0}", m_listObjCurtainSet.Item(index1).StepClosePos)
                    m_objDtForDownGrid.Rows(8)(cnt) = String.Format("{0:0}", m_listObjCurtainSet.Item(index1).MinPos)
                    m_objDtForDownGrid.Rows(9)(cnt) = String.Format("{0:0}", m_listObjCurtainSet.Item(index1).MaxPos)
                    m_objDtForDownGrid.Rows(10)(cnt) = Language("PP_Yes_No" & m_listObjCurtainSet.Item(index1).IsWindInfluensed)
                    index1 += 1
                Else
                    ' Slots with no connected device get dashes in rows 1 to 10 while still
                    ' keeping their header.
                    For cnt3 As Byte = 1 To 10
                        m_objDtForDownGrid.Rows(cnt3)(cnt) = "- - -"
                    Next
                End If

            Next

            If m_NaturalAsTunnel = 1 Then
                ' Tunnel columns start after every curtain slot. For example, with 4 curtain
                ' slots, tunnel 2 goes in column 6.
                curtains_count = m_objDevicesGroupsManager.MaxDevicesInGroup("CurtainOpen", DalnoMex.TypeOfIO.Analog)
                For TunnelNum = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelOpen", DalnoMex.TypeOfIO.Analog)
                    m_objDtForDownGrid.Rows(0)(TunnelNum + curtains_count) = "Tun" & TunnelNum
                    If m_objDevicesGroupsManager.IsDeviceConnected("TunnelOpen", TunnelNum, DalnoMex.TypeOfIO.Analog) = True Then
                        ' index1 continues from the curtain loop, so tunnel entries are taken from
                        ' the list right after the curtain entries.
                        m_objDtForDownGrid.Rows(1)(TunnelNum + curtains_count) = TempToView(m_listObjCurtainSet.Item(index1).AverageTemp)
                        m_objDtForDownGrid.Rows(2)(TunnelNum + curtains_count) = String.Format("{0:0}", m_listObjCurtainSet.Item(index1).CurtainPos)
                        m_objDtForDownGrid.Rows(3)(TunnelNum + curtains_count) = String.Format("{0:0}", m_listObjCurtainSet.Item(index1).TimeToNextStage)
                        m_objDtForDownGrid.Rows(4)(TunnelNum + curtains_count) = String.Format("{0:0}", TempToView(m_listObjCurtainSet.Item(index1).StepOpenTemp))
                        m_objDtForDownGrid.Rows(5)(TunnelNum + curtains_count) = String.Format("{0:0}", m_listObjCurtainSet.Item(index1).StepOpenPos)
                        m_objDtForDownGrid.Rows(6)(TunnelNum + curtains_count) = String.Format("{0:0}", TempToView(m_listObjCurtainSet.Item(index1).StepCloseTemp))
                        m_objDtForDownGrid.Rows(7)(TunnelNum + curtains_count) = String.Format("{0:0}", m_listObjCurtainSet.Item(index1).StepClosePos)
                        m_objDtForDownGrid.Rows(8)(TunnelNum + curtains_count) = String.Format("{0:0}", m_listObjCurtainSet.Item(index1).MinPos)
                        m_objDtForDownGrid.Rows(9)(TunnelNum + curtains_count) = String.Format("{0:0}", m_listObjCurtainSet.Item(index1).MaxPos)
                        m_objDtForDownGrid.Rows(10)(TunnelNum + curtains_count) = Language("PP_Yes_No" & m_listObjCurtainSet.Item(index1).IsWindInfluensed)
                        index1 += 1
                    Else
                        For cnt3 As Byte = 1 To 10
                            m_objDtForDownGrid.Rows(cnt3)(TunnelNum + curtains_count) = "- - -"
                        Next
                    End If
                Next
            End If
        End If

        ' Cleared so that later calls only overwrite cells, until InitializeTable or a flag change
        ' in CopyData sets it again.
        Refresh_Grid = False
        ' Errors raised while handing the table to the lower grid are written to the error file
        ' with the controller ID instead of being passed to the caller.
        Try
            m_objDownGridProperties.ShowColumnsHeaders = False
            m_objDownGridProperties.Data = m_objDtForDownGrid

            If UpdateGrid = True Then
                m_objUpdateLowerGridMethod.Invoke(m_objDownGridProperties)
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("HotKey - Natural", "UpdateDownGrid", CByte(m_intControllerID), 0, ex.ToString)
        End Try
    End Sub
End Class
