' Edits a table of 30 ventilation levels. Each row holds a temperature difference, on and off
' seconds, and a two-bit working mode for each exhaust and tunnel fan, and shows the resulting air
' capacity and, for tunnel levels, a chill range. CopyData moves each level between the binary
' buffer conv_buf and a LevelData_Struct kept in m_objListAllLevelsData.
' ConvertDataFromStructureToDataTable and UpdateStruct move the editable values between that list
' and the grid table, and ValueValidationVer5 checks each edit. GetActualDevices must fill the
' exhaust and tunnel lists before CopyData reads levels or SetRowsAndColsNum lays out columns,
' because array sizes and column indexes come from their counts. Clicking a fan cell runs
' ChangeImages, which cycles the mode, recomputes capacities through SetLevelDevicesData and hands
' the new cells to the upper level.
Imports DalnoMex.modConsts
Imports DalnoMex.Utilities

Public Class LevelsOfVentilation
    Inherits SolnoLio.cPlatinumTable

#Region "Delclarations"
    ''' <summary>
    ''' One level's settings and derived values. DeviceID, DeviceFanModes and DevicesAirCapacity are
    ''' parallel arrays holding all exhaust devices first and then all tunnel devices, in the order
    ''' of m_listEnumExhausts and m_listEnumTunnels. Only the times, the two masks and the diff
    ''' travel in the buffer; capacity, rotate and chill fields are derived by SetLevelDevicesData.
    ''' </summary>
    Protected Structure LevelData_Struct
        Public LevelDiffTemperature As Single
        Public LevelOnSeconds As Int16
        Public LevelOffSeconds As Int16
        ''' <summary>
        ''' Packed fan modes, two bits per device at bit position 2 times (relay minus EXH_FAN1); a
        ''' 32-bit Integer has room for 16 such fields.
        ''' </summary>
        Public LevelExhaustTotalMode As Integer
        ''' <summary>
        ''' Same packing for tunnel fans, with the position counted from TUN_FAN1.
        ''' </summary>
        Public LevelTunnelTotalMode As Integer
        Public LevelContainsDevicesInRotateMode As Boolean
        Public LevelTotalRotatesCapacity As Single
        Public LevelTotalCapacity As Single
        Public LevelTotalDeviceInRotateMode As Integer
        Public LevelChillRangeMin As Single
        Public LevelChillRangeMax As Single
        Public DeviceID() As Integer
        Public DeviceFanModes() As FanWorkingMode
        Public DevicesAirCapacity() As Single
        Public IsTunnelLevel As Boolean

        ''' <summary>
        ''' Sizes the three device arrays to numOfDevice entries; with 0 they become empty arrays.
        ''' Mode entries start at 0, which is None.
        ''' </summary>
        Public Sub New(ByVal numOfDevice As Integer)

            ReDim DeviceFanModes(numOfDevice - 1)
            ReDim DevicesAirCapacity(numOfDevice - 1)
            ReDim DeviceID(numOfDevice - 1)

        End Sub

    End Structure
    ''' <summary>
    ''' Values 0 to 3 fit the two-bit fields of the packed masks and double as indexes into
    ''' FanModeImages, so their order must match the icon order in FanModeIcons.
    ''' </summary>
    Protected Enum FanWorkingMode
        None = 0
        Continues = 1
        Cycle = 2
        Rotate = 3
    End Enum

    Protected Const ARRAY_SIZE As Integer = 31
    ''' <summary>
    ''' Passed as the chill argument of UpdateChillrange to produce LevelChillRangeMin; MAX_CHILL
    ''' produces LevelChillRangeMax.
    ''' </summary>
    Private Const MIN_CHILL As Integer = 28
    Private Const MAX_CHILL As Integer = 49
    ''' <summary>
    ''' Number of levels, and so of grid rows and of records read and written by CopyData.
    ''' </summary>
    Protected Const MAX_LEVEL As Integer = 30

#End Region

#Region "Members"

    ''' <summary>
    ''' Column indexes whose right-hand dividers are widened in PrepareGridForDisplay: before the
    ''' first device column, after the last exhaust column and before the capacity column.
    ''' </summary>
    Private seperator1 As Integer
    Private seperator2 As Integer
    Private seperator3 As Integer
    ''' <summary>
    ''' Default layout is 0 level, 1 diff, 2 on, 3 off, 4 first device. SetRowsAndColsNum shifts
    ''' START_EXH_COL, AIR_CAPACITY_COLUMN and WIND_CHILL_COLUMN by adding and subtracting, so a
    ''' second call would shift them again.
    ''' </summary>
    Private START_EXH_COL As Byte = 4
    Private DIFF_COLUMN As Byte = 1
    Private ON_COLUMN As Byte = 2
    Private OFF_COLUMN As Byte = 3
    Private AIR_CAPACITY_COLUMN As Byte = 5
    Private WIND_CHILL_COLUMN As Byte = 6

    Protected m_objSysVentilationLevels As Object
    Private m_objFanAirCapacity As FanAirCapacity
    Private m_objHouseDimensions As HouseDimensions
    ''' <summary>
    ''' Loaded into FanModeImages in array order by the constructor, so an image index equals the
    ''' FanWorkingMode value.
    ''' </summary>
    Private FanModeIcons() As Icon = {New Icon(DalnoMex.modConsts.SkinFolder & "\CommonIcons\Vent1.ico"), _
                                      New Icon(DalnoMex.modConsts.SkinFolder & "\CommonIcons\Vent2.ico"), _
                                      New Icon(DalnoMex.modConsts.SkinFolder & "\CommonIcons\Vent3.ico"), _
                                      New Icon(DalnoMex.modConsts.SkinFolder & "\CommonIcons\Vent4.ico")}
    Protected FanModeImages As New ImageList

    ''' <summary>
    ''' One LevelData_Struct per level at index level minus 1, filled by CopyData and updated by
    ''' UpdateStruct and ChangeImages.
    ''' </summary>
    Protected m_objListAllLevelsData As New List(Of Object)

    ''' <summary>
    ''' Relays found by GetActualDevices, in enum order; their counts fix the device array size and
    ''' the device column range.
    ''' </summary>
    Private m_listEnumExhausts As New List(Of Relays)
    Private m_listEnumTunnels As New List(Of Relays)
    Private m_boolIsOffColumnDisplayed As Boolean = True
    ''' <summary>
    ''' When True, the On and Off columns are left out of the layout, the table and the edits.
    ''' </summary>
    Protected m_boolByWeightLevelControl As Boolean = False

    ''' <summary>
    ''' Working copy of one level, typed Object so its fields are reached by late binding.
    ''' </summary>
    Protected m_structLevelCompleteInfo As Object
    ''' <summary>
    ''' Shared event definition list kept from RegisterForGridEvents; ChangeImages writes its
    ''' results into entry 0.
    ''' </summary>
    Protected m_objTableGridEventListObject As List(Of DalnoMex.TableGridEventsHandlerDefinition)

#End Region

#Region "Life"
    Public Sub New()

        ' A record size of 16 matches one level in CopyData: two Int16 fields, two Integer masks
        ' and one Single (2+2+4+4+4).
        Me.m_intTableCommandID = 46
        Me._ShowColumnsHeader = True
        Me.enable_send_to = True


        Me.m_intRecordSize = 16

        ' Adds Vent1 to Vent4 at image indexes 0 to 3, matching None, Continues, Cycle and Rotate.
        For x As Int16 = 0 To 3
            Me.FanModeImages.Images.Add(Me.FanModeIcons(x))
        Next
        seperator1 = START_EXH_COL - 1
        Me.m_boolShowVentPanel = True
        Me.m_boolShowUpLabel = True

        ' The panel properties start without their lists (cTable declares them without New).
        Me.m_structVentPanelProperties = New DalnoMex.VentPanelProperties(0)
        ' One flag per fan mode, matching the four helper strings SetVentPanelProperties adds.
        Me.m_structVentPanelProperties.ShowCycleHelpers.AddRange(New Boolean() {True, True, True, True})

        Me.m_structVentPanelProperties.ShowCapacityHelper = True
    End Sub

#End Region

#Region "Functions"

    Public Overrides Sub RegisterForGridEvents(ByRef TableGridEventListObject As System.Collections.Generic.List(Of DalnoMex.TableGridEventsHandlerDefinition))

        ' Routes clicks on content cells to ChangeImages and asks the upper level to update cells
        ' of its grid. The column, row and data lists here are only starting values, which
        ' ChangeImages clears and refills on each click.
        Dim t_class As New DalnoMex.TableGridEventsHandlerDefinition

        t_class.GridEvent = DalnoMex.DataGridViewEvents.CellContentClick
        t_class.EventHandler = AddressOf ChangeImages
        t_class.PerformActionInUpperLevel = True
        t_class.ActionToPerform = DalnoMex.ActionToPerformInUpperLevel.PerformActionOnGridUpperCell

        t_class.ActionColumns = New List(Of Integer)(New Integer() {1})
        t_class.ActionRows = New List(Of Integer)(New Integer() {1})

        t_class.ActionData = New List(Of Object)(New Object() {1})

        ' Stored so ChangeImages can fill entry 0; that entry is this definition only if the list
        ' was empty before the Add below.
        m_objTableGridEventListObject = TableGridEventListObject
        TableGridEventListObject.Add(t_class)
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Picks related objects by runtime type name; if a type appears more than once, the last
        ' one wins.
        For x As Integer = 0 To _RelatedObjects.Count - 1

            Select Case _RelatedObjects(x).GetType().Name
                Case "Sys_VentilationLevels"
                    Me.m_objSysVentilationLevels = _RelatedObjects(x)
                Case "FanAirCapacity"
                    Me.m_objFanAirCapacity = _RelatedObjects(x)
                Case "HouseDimensions"
                    Me.m_objHouseDimensions = _RelatedObjects(x)
            End Select

        Next

        Me.m_strUpperInfoLabelText = Me.Language("PP_VentLevels_Msg")
        SetVentPanelProperties()

        ' Runs last and appends to the device lists, so calling InitializeTable again would add
        ' each relay a second time.
        GetActualDevices()
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        Dim i As Integer
        Dim j As Integer
        ' Level records start at offset 17 of conv_buf. One index variable is passed to every
        ' ElementConverterA call of every level, in the field order below.
        Dim index As Integer = 17
        Dim helparray32 As Single
        j = 1

        For j = 1 To MAX_LEVEL
            i = 0

            ' Reading creates a fresh struct sized for every detected device. Writing takes the
            ' stored level and converts its diff from view to transmit units into helparray32.
            If data_direction = DalnoMex.DataDirection.FromDataTableToStruct Then
                m_structLevelCompleteInfo = New LevelData_Struct(Me.m_listEnumExhausts.Count + m_listEnumTunnels.Count)
            Else
                m_structLevelCompleteInfo = Me.m_objListAllLevelsData.Item(j - 1)
                helparray32 = Me.DiffToTransmit(m_structLevelCompleteInfo.LevelDiffTemperature)
            End If

            ' Field order in the buffer is on seconds, off seconds, tunnel mask, exhaust mask,
            ' diff; both directions use the same order.
            ElementConverterA(conv_buf, m_structLevelCompleteInfo.LevelOnSeconds, data_direction, index)
            ElementConverterA(conv_buf, m_structLevelCompleteInfo.LevelOffSeconds, data_direction, index)
            ElementConverterA(conv_buf, m_structLevelCompleteInfo.LevelTunnelTotalMode, data_direction, index)
            ElementConverterA(conv_buf, m_structLevelCompleteInfo.LevelExhaustTotalMode, data_direction, index)
            ElementConverterA(conv_buf, helparray32, data_direction, index)

            If data_direction = DalnoMex.DataDirection.FromDataTableToStruct Then
                m_structLevelCompleteInfo.LevelDiffTemperature = Me.DiffToView(helparray32)
                ' j is the 1-based level. With FirstTunnelLevel 0 the test j >= 0 holds for every
                ' level, so all levels are flagged as tunnel levels and get a chill range.
                m_structLevelCompleteInfo.IsTunnelLevel = IIf(j >= m_objSysVentilationLevels.FirstTunnelLevel, True, False)
                ' Decodes the packed masks into per-device modes and capacities before storing.
                ' The list is appended to, so a second read adds 30 more entries.
                Me.SetLevelDevicesData(m_structLevelCompleteInfo)
                m_objListAllLevelsData.Add(m_structLevelCompleteInfo)
            End If

        Next

    End Sub

#End Region

#Region "Table Creation and Display"
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Const ExtraColumn As Integer = 1
        Const MinimalColForAdd As Integer = 1
        Dim i As Integer

        ' Hidden while columns and cells are built, then shown again before the header colours are
        ' set.
        dg_display.TheDataGrid.Visible = False

        ' Adds one column per device plus air capacity and chill range. With 3 exhausts and 2
        ' tunnels, EndDataCol is 6 and the loop from 0 to 6 adds 7 columns.
        Dim EndDataCol As Integer = m_listEnumExhausts.Count + m_listEnumTunnels.Count + MinimalColForAdd + ExtraColumn - 1
        AddImageAndCalculatedDataCellsToGrid(dg_display, EndDataCol)
        dg_display.TheDataGrid.Refresh()

        ' Level, capacity and chill cells are computed, not typed.
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True
        dg_display.TheDataGrid.Columns.Item(AIR_CAPACITY_COLUMN).ReadOnly = True
        dg_display.TheDataGrid.Columns.Item(WIND_CHILL_COLUMN).ReadOnly = True
        For i = 1 To START_EXH_COL - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next i

        dg_display.ColumnFormat(Me.DIFF_COLUMN) = "{0:0.0}"
        ' The marker strings equal the raw upper limits 55.5, 999 and 9999 that
        ' ValueValidationVer5 uses for these columns.
        dg_display.ColumnSpecialPresentation(DIFF_COLUMN, "55.5") = DalnoMex.Column_Special_Presentation.DashesForValueFour
        dg_display.ColumnSpecialPresentation(ON_COLUMN, "999") = DalnoMex.Column_Special_Presentation.DashesForValueFour
        dg_display.ColumnSpecialPresentation(OFF_COLUMN, "9999") = DalnoMex.Column_Special_Presentation.DashesForValueFour

        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Level")
        dg_display.TheDataGrid.Columns(Me.DIFF_COLUMN).HeaderText = Language("PP_P_Venets_Levels2")
        ' Frozen columns stay visible while the device columns scroll horizontally.
        dg_display.TheDataGrid.Columns(0).Frozen = True
        dg_display.TheDataGrid.Columns(Me.DIFF_COLUMN).Frozen = True
        If m_boolByWeightLevelControl = False Then
            dg_display.TheDataGrid.Columns(ON_COLUMN).HeaderText = Language("PP_ONN")
            dg_display.TheDataGrid.Columns(ON_COLUMN).Frozen = True

            If m_boolIsOffColumnDisplayed Then
                dg_display.TheDataGrid.Columns(OFF_COLUMN).HeaderText = Language("PP_P_Venets_Levels9")
                dg_display.TheDataGrid.Columns(OFF_COLUMN).Frozen = True
            End If

        End If

        dg_display.TheDataGrid.Columns(Me.AIR_CAPACITY_COLUMN).HeaderText = Language("AirCapacity")
        dg_display.TheDataGrid.Columns(WIND_CHILL_COLUMN).HeaderText = Language("ChillRange")

        'Create the EXHUAST Columns
        Dim col_ind As Integer = START_EXH_COL
        Dim tmpStr As String


        ' One column per device, in level 0's DeviceID order. The header is E or T plus the number
        ' taken from the relay's display name, and the column counts as a tunnel once col_ind
        ' passes the exhaust columns.
        For dev_ind As Integer = 0 To Me.m_objListAllLevelsData.Item(0).DeviceID.Length - 1
            tmpStr = Language("LevelOfVent_E")


            If col_ind >= START_EXH_COL + m_listEnumExhausts.Count Then
                tmpStr = Language("LevelOfVent_T")
            End If
            dg_display.TheDataGrid.Columns(col_ind).HeaderText = _
            tmpStr & GetDeviceNumber(GetRelayLanguageString(Me.m_objListAllLevelsData.Item(0).DeviceID(dev_ind)))
            dg_display.ColumnAlignment(col_ind) = DataGridViewContentAlignment.MiddleCenter

            ' Every row gets the mode image for this device, and its capacity and chill text are
            ' rewritten; Fix truncates the capacity toward zero.
            For i = 0 To Me.m_intTableTotalRows - 1
                m_structLevelCompleteInfo = Me.m_objListAllLevelsData.Item(i)
                dg_display.TheDataGrid.Rows(i).Cells(col_ind) = Me.PutImages(m_structLevelCompleteInfo.DeviceFanModes(dev_ind))
                dg_display.TheDataGrid.Rows(i).Cells(Me.AIR_CAPACITY_COLUMN).Value = Fix(m_structLevelCompleteInfo.LevelTotalCapacity)
                dg_display.TheDataGrid.Rows(i).Cells(Me.WIND_CHILL_COLUMN).Value = m_structLevelCompleteInfo.LevelChillRangeMin.ToString & "-" & m_structLevelCompleteInfo.LevelChillRangeMax.ToString

                ' Row header colours mark tunnel levels in salmon and the others in green, but
                ' only when a first tunnel level is set.
                If Me.m_objSysVentilationLevels.FirstTunnelLevel > 0 Then
                    m_structVentPanelProperties.ShowTunnelHelper = True

                    If m_structLevelCompleteInfo.IsTunnelLevel Then
                        dg_display.TheDataGrid.Rows(i).HeaderCell.Style.BackColor = Color.LightSalmon
                    Else
                        dg_display.TheDataGrid.Rows(i).HeaderCell.Style.BackColor = Color.LightSeaGreen
                    End If
                End If

            Next
            col_ind += 1

        Next

        ' FirstTunnelLevel is 1-based, so row FirstTunnelLevel-1 is the first tunnel level; its
        ' diff shows dashes and cannot be edited.
        If (m_objSysVentilationLevels.FirstTunnelLevel > 0) Then
            dg_display.TheDataGrid.Rows(m_objSysVentilationLevels.FirstTunnelLevel - 1).Cells(Me.DIFF_COLUMN).Value = "-----"
            dg_display.TheDataGrid.Rows(m_objSysVentilationLevels.FirstTunnelLevel - 1).Cells(Me.DIFF_COLUMN).ReadOnly = True
        End If
        dg_display.TheDataGrid.Visible = True

        Try

            ' Exhaust headers span START_EXH_COL to START_EXH_COL+E-1; tunnel headers span the
            ' rest, up to the column before air capacity.
            If Me.m_listEnumExhausts.Count Then
                For i = START_EXH_COL To m_listEnumExhausts.Count - 1 + START_EXH_COL
                    dg_display.TheDataGrid.Columns(i).HeaderCell.Style.BackColor = Color.LightSeaGreen
                Next
            End If
            If Me.m_listEnumTunnels.Count Then
                For i = START_EXH_COL + m_listEnumExhausts.Count - 1 + 1 To AIR_CAPACITY_COLUMN - 1
                    dg_display.TheDataGrid.Columns(i).HeaderCell.Style.BackColor = Color.LightSalmon
                Next

            End If

        Catch ex As Exception
            ' A failure here is logged and reported as False, with the grid already visible.
            WriteErrorToFile("LevelsOfVentilation", "DisplayDataGridVer5", m_intControllerID, m_intTableCommandID, "While Showing Tunnel Tunnels" & vbCrLf & ex.ToString)
            Return False
        End Try

        ' DividerWidth widens the line to the right of a column. With 3 exhausts and 2 tunnels,
        ' seperator1 is 3, seperator2 is 6 and seperator3 is 8, framing the exhaust and tunnel
        ' groups.
        dg_display.TheDataGrid.Columns.Item(Me.seperator1).DividerWidth = 4
        If Me.m_listEnumExhausts.Count Then

            dg_display.TheDataGrid.Columns.Item(Me.seperator2).DividerWidth = 4
            dg_display.TheDataGrid.Columns.Item(Me.seperator3).DividerWidth = 4

        End If

        Return True

    End Function

    ''' <summary>
    ''' Takes the text after the last space. Without a space it takes the last two characters, or
    ''' the last one if those two are not numeric. Any non-numeric result becomes an empty string:
    ''' 'Fan 12' gives '12' and 'Fan3' gives '3'.
    ''' </summary>
    Protected Function GetDeviceNumber(ByVal DeviceName As String) As String
        Dim Index As Integer

        Index = DeviceName.LastIndexOf(" ")
        If Index > -1 Then
            GetDeviceNumber = DeviceName.Substring(Index + 1)
        Else
            GetDeviceNumber = DeviceName.Substring(DeviceName.Length - 2)
            If Not IsNumeric(GetDeviceNumber) Then
                GetDeviceNumber = DeviceName.Substring(DeviceName.Length - 1)
            End If
        End If
        If Not IsNumeric(GetDeviceNumber) Then GetDeviceNumber = ""
    End Function

    ''' <summary>
    ''' Builds the column indexes from the device counts. Example without weight control, with
    ''' CycleTimeSec 0, 3 exhausts and 2 tunnels: START_EXH_COL stays 4, AIR_CAPACITY_COLUMN becomes
    ''' 5+2+2 = 9 and WIND_CHILL_COLUMN 10. With CycleTimeSec above 0 the Off column is dropped and
    ''' each index falls by one.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalRows = MAX_LEVEL
        m_intTableTotalColumns = 4

        'Hide the On and Off columns
        If m_boolByWeightLevelControl = True Then
            m_intTableTotalColumns -= 2

            START_EXH_COL -= 2
            AIR_CAPACITY_COLUMN -= 2
            WIND_CHILL_COLUMN -= 2

        ElseIf m_objSysVentilationLevels.CycleTimeSec > 0 Then
            m_boolIsOffColumnDisplayed = False
            m_intTableTotalColumns -= 1

            START_EXH_COL -= 1
            AIR_CAPACITY_COLUMN -= 1
            WIND_CHILL_COLUMN -= 1
        End If

        'Exhausts
        If m_listEnumExhausts.Count Then
            seperator1 = START_EXH_COL - 1
            seperator2 = seperator1 + m_listEnumExhausts.Count

            ' Capacity starts one past the first device column, so E exhausts push it by E-1. With
            ' no exhausts it moves back by one to START_EXH_COL before tunnels are added.
            AIR_CAPACITY_COLUMN += m_listEnumExhausts.Count - 1
            WIND_CHILL_COLUMN += m_listEnumExhausts.Count - 1
        Else

            AIR_CAPACITY_COLUMN -= 1
            WIND_CHILL_COLUMN -= 1
            seperator1 = START_EXH_COL - 1
        End If


        'Tunnels
        'Process the tunnel for column seperators indexes.
        If m_listEnumTunnels.Count Then
            If m_listEnumExhausts.Count > 10 Then
                seperator2 = seperator1 + 10
            End If

            AIR_CAPACITY_COLUMN += m_listEnumTunnels.Count
            WIND_CHILL_COLUMN += m_listEnumTunnels.Count
        End If

        ' The last device column, or START_EXH_COL-1 when there are no devices.
        seperator3 = AIR_CAPACITY_COLUMN - 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer

        ' Fills the grid table with level number, diff and, unless hidden, on and off seconds;
        ' device, capacity and chill cells are set in PrepareGridForDisplay instead.
        Dim LevelInfo As New LevelData_Struct
        For i = 0 To Me.m_intTableTotalRows - 1
            LevelInfo = Me.m_objListAllLevelsData.Item(i)
            dg_table.AddData(i + 1, i, CSng(0)) 'Level Num

            dg_table.AddData(LevelInfo.LevelDiffTemperature, i, Me.DIFF_COLUMN)

            If Not Me.m_boolByWeightLevelControl Then
                dg_table.AddData(LevelInfo.LevelOnSeconds, i, Me.ON_COLUMN)
                If Me.m_boolIsOffColumnDisplayed Then dg_table.AddData(LevelInfo.LevelOffSeconds, i, Me.OFF_COLUMN)
            End If
        Next i

        ' Called once the table holds the loaded values; ValueValidationVer5 falls back to
        ' help_array whenever an edit is rejected.
        UpdateHelpArray(dg_table)

    End Sub
#End Region

    ''' <summary>
    ''' Copies edited diff, on and off values from the grid table back into each level. The entry is
    ''' removed and reinserted at the same index, so list order and length are kept. Derived
    ''' capacities are not recomputed here.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Integer

        Try
            For i = 0 To Me.m_intTableTotalRows - 1
                m_structLevelCompleteInfo = m_objListAllLevelsData.Item(i)
                m_objListAllLevelsData.RemoveAt(i)

                ' LevelDiffTemperature is kept in view units; CopyData converts it when writing
                ' the record.
                If IsNumeric(dg_table.Item(i, Me.DIFF_COLUMN)) Then m_structLevelCompleteInfo.LevelDiffTemperature = CSng(dg_table.Item(i, Me.DIFF_COLUMN))
                ' On seconds are copied as they stand, off seconds only when the cell holds a
                ' value, and the diff only when numeric.
                If Not Me.m_boolByWeightLevelControl Then
                    m_structLevelCompleteInfo.LevelOnSeconds = dg_table.Item(i, Me.ON_COLUMN)
                    If Me.m_boolIsOffColumnDisplayed Then If dg_table.Item(i, Me.OFF_COLUMN) IsNot DBNull.Value Then m_structLevelCompleteInfo.LevelOffSeconds = dg_table.Item(i, Me.OFF_COLUMN)
                End If
                m_objListAllLevelsData.Insert(i, m_structLevelCompleteInfo)

            Next

        Catch ex As Exception
            Throw
        End Try

    End Sub

#Region "Validations"

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ValueValidationVer5(row_num, col_num, dg_table)
    End Sub

    ''' <summary>
    ''' Rejects empty, non-numeric or CheckMinus-failing input by restoring the help_array value. An
    ''' accepted value is reformatted and becomes the new help_array entry.
    ''' </summary>
    Private Sub ValueValidationVer5(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        'row_num Row that the cell value was changed in it.
        'col_num Col that the cell value was changed in it.
        Dim value As Object
        Dim LowerRange As Object = 0
        Dim HigherRange As Object = 0
        Dim k2 As Byte
        Dim k3 As Byte

        value = dg_table(row_num, col_num)
        Try
            If dg_table(row_num, col_num).ToString() = "" Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If
            If Not CheckMinus(value) Or Not IsNumeric(value) Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If
            Select Case col_num

                ' The diff lower bound depends on the level group. Without tunnel levels it is the
                ' previous row (0 for row 0). With tunnel levels, earlier rows use the largest of
                ' rows 0 to row-1, and tunnel rows use the largest from row FirstTunnelLevel to
                ' row-1, skipping the dashed row. With FirstTunnelLevel 10, row 12 is bounded by
                ' max(row 10, row 11), and row 10 by its own new value.
                Case Me.DIFF_COLUMN
                    ' temper diff
                    If Me.m_objSysVentilationLevels.FirstTunnelLevel = 0 Or row_num = 0 Then
                        If row_num = 0 Then
                            LowerRange = 0
                        Else
                            LowerRange = dg_table(row_num - 1, col_num)
                        End If
                    Else
                        If row_num < Me.m_objSysVentilationLevels.FirstTunnelLevel - 1 Then
                            LowerRange = dg_table(0, col_num)
                            For k2 = 1 To CByte(row_num - 1)
                                If LowerRange < dg_table(k2, col_num) Then
                                    LowerRange = dg_table(k2, col_num)
                                End If
                            Next
                        Else
                            LowerRange = dg_table(Me.m_objSysVentilationLevels.FirstTunnelLevel, col_num)
                            For k3 = CByte(Me.m_objSysVentilationLevels.FirstTunnelLevel + 1) To CByte(row_num - 1)
                                If LowerRange < dg_table(k3, col_num) Then
                                    LowerRange = dg_table(k3, col_num)
                                End If
                            Next
                        End If
                    End If
                    ' The upper bound is the 55.5 limit converted to view units.
                    HigherRange = Me.DiffToView(55.5)
                    If CheckMinMaxValue(value, LowerRange, HigherRange) Then
                        dg_table(row_num, col_num) = String.Format("{0:0.0}", value)
                        help_array(row_num, col_num) = dg_table(row_num, col_num)
                    Else
                        ShowMinMaxMsg(Language("PP_Message5"), LowerRange, HigherRange)
                        dg_table(row_num, col_num) = String.Format("{0:0.0}", help_array(row_num, col_num))
                    End If
                    Exit Sub
                ' On seconds accept whole values from 0 to 999; off seconds below accept 0 to
                ' 9999.
                Case Me.ON_COLUMN
                    LowerRange = 0
                    HigherRange = 999

                    If CheckMinMaxValue(value, LowerRange, HigherRange) Then
                        dg_table(row_num, col_num) = String.Format("{0:0}", value)
                        help_array(row_num, col_num) = dg_table(row_num, col_num)
                    Else
                        ShowMinMaxMsg(Language("PP_Message5"), LowerRange, HigherRange)
                        dg_table(row_num, col_num) = String.Format("{0:0}", help_array(row_num, col_num))
                    End If
                    Exit Sub
                Case Me.OFF_COLUMN

                    LowerRange = 0
                    HigherRange = 9999

                    If CheckMinMaxValue(value, LowerRange, HigherRange) Then
                        dg_table(row_num, col_num) = String.Format("{0:0}", value)
                        help_array(row_num, col_num) = dg_table(row_num, col_num)
                    Else
                        ShowMinMaxMsg(Language("PP_Message5"), LowerRange, HigherRange)
                        dg_table(row_num, col_num) = String.Format("{0:0}", help_array(row_num, col_num))
                    End If
                    Exit Sub

            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "VentilationLevels::ValueValidationVer1")
        End Try

    End Sub

#End Region

#Region "IGenericDataGridTable Implemantation"

    ''' <summary>
    ''' Adds NumberOfColumnToAdd+1 columns named from 4 upward, with the running index as header
    ''' text, and counts each in m_intTableTotalColumns. PrepareGridForDisplay replaces the device
    ''' headers afterwards.
    ''' </summary>
    Protected Sub AddImageAndCalculatedDataCellsToGrid(ByRef dg_display As DalnoMex.datagridDisplay, _
                                          ByVal NumberOfColumnToAdd As Integer)
        Dim i As Integer

        Try

            For i = 0 To NumberOfColumnToAdd
                dg_display.TheDataGrid.Columns.Add(i + 4, i)
                m_intTableTotalColumns = m_intTableTotalColumns + 1

            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "VentilationLevels::CreateNewGrid")
        End Try
    End Sub

    ''' <summary>
    ''' FanMode is used directly as the image index, 0 to 3.
    ''' </summary>
    Protected Function PutImages(ByVal FanMode As Byte) As DataGridViewImageCell
        Dim ImageCell As New DataGridViewImageCell

        ImageCell.Value = FanModeImages.Images.Item(FanMode)

        Return ImageCell

    End Function


#End Region

    ''' <summary>
    ''' True when value is a column index inside the exhaust column range.
    ''' </summary>
    Private Function CheckCell(ByVal value As Integer) As Boolean
        If value >= START_EXH_COL And value <= START_EXH_COL + m_listEnumExhausts.Count - 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Handles a click on a device cell. It advances that device's mode through None, Continues,
    ''' Cycle, Rotate and back to None, writes it into the level's packed mask, and recomputes the
    ''' level. The new image, capacity and chill text go to the upper level through entry 0 of the
    ''' event list. The action lists are cleared first, so a click that changes nothing leaves them
    ''' empty.
    ''' </summary>
    Protected Overridable Sub ChangeImages(ByVal GridData As DalnoMex.GridProperties)
        Dim FanMode As FanWorkingMode
        Dim row As Integer = GridData.EditedCellRow
        Dim col As Integer = GridData.EditedCellColumn
        Dim DeviceIndex As Integer
        ' Device columns start at START_EXH_COL, so this offset indexes the level's parallel
        ' device arrays.
        DeviceIndex = col - START_EXH_COL
        Try

            With m_objTableGridEventListObject(0)
                If Not .ActionColumns Is Nothing Then
                    m_objTableGridEventListObject(0).ActionColumns.Clear()
                End If
                If Not .ActionRows Is Nothing Then
                    m_objTableGridEventListObject(0).ActionRows.Clear()
                End If
                If Not .ActionData Is Nothing Then
                    m_objTableGridEventListObject(0).ActionData.Clear()
                End If

                If col >= START_EXH_COL Then
                    m_structLevelCompleteInfo = Me.m_objListAllLevelsData.Item(row)

                    ' Devices after TUN_FAN16 up to TUN_FAN20 are not toggled.
                    If m_structLevelCompleteInfo.DeviceID(DeviceIndex) > Relays.TUN_FAN16 And m_structLevelCompleteInfo.DeviceID(DeviceIndex) <= Relays.TUN_FAN20 Then
                        Return
                    End If

                    ' Removed here and reinserted at the same row after the update, keeping the
                    ' list order.
                    Me.m_objListAllLevelsData.RemoveAt(row)
                    FanMode = m_structLevelCompleteInfo.DeviceFanModes(DeviceIndex)
                    FanMode += 1
                    If FanMode > 3 Then
                        FanMode = FanWorkingMode.None
                    End If

                    m_structLevelCompleteInfo.DeviceFanModes(DeviceIndex) = FanMode
                    ' Indexes below the exhaust count are exhausts. The bit position comes from
                    ' the relay's offset to EXH_FAN1 or TUN_FAN1, the same offsets
                    ' SetLevelDevicesData decodes with.
                    If DeviceIndex < m_listEnumExhausts.Count Then
                        'LevelExhaustTotalMode
                        UpdateDeviceFanMode(FanMode, m_structLevelCompleteInfo.DeviceID(DeviceIndex) - Relays.EXH_FAN1, m_structLevelCompleteInfo.LevelExhaustTotalMode)
                    Else
                        'LevelTunnelTotalMode
                        UpdateDeviceFanMode(FanMode, m_structLevelCompleteInfo.DeviceID(DeviceIndex) - Relays.TUN_FAN1, m_structLevelCompleteInfo.LevelTunnelTotalMode)
                    End If

                    ' Decodes modes again from the masks, so UpdateDeviceFanMode must run first or
                    ' the click would be lost.
                    Me.SetLevelDevicesData(m_structLevelCompleteInfo)
                    m_objListAllLevelsData.Insert(row, m_structLevelCompleteInfo)

                    ' Three parallel entries: the clicked cell, then this row's capacity and chill
                    ' range cells.
                    m_objTableGridEventListObject(0).ActionColumns.AddRange(New Integer() {col, AIR_CAPACITY_COLUMN, WIND_CHILL_COLUMN})
                    m_objTableGridEventListObject(0).ActionRows.AddRange(New Integer() {row, row, row})
                    m_objTableGridEventListObject(0).ActionData.AddRange(New Object() {PutImages(FanMode), m_structLevelCompleteInfo.LevelTotalCapacity, m_structLevelCompleteInfo.LevelChillRangeMin.ToString + "-" + m_structLevelCompleteInfo.LevelChillRangeMax.ToString})

                End If

            End With

        Catch ex As Exception
            WriteErrorToFile("LevelOfVentilation", "ChangeImages", 0, m_intTableCommandID, "RowIndex:" & row.ToString & ", ColumnIndex:" & col.ToString & vbCrLf & ex.ToString)
        End Try

    End Sub

    'The formula to calculate the Min - Max Chill
    Private Function UpdateChillrange(ByVal air_cap As Single, ByVal chill As Integer) As Single
        ' The result rises with air_cap, falls as m_objHouseDimensions.GetArea or the chill
        ' argument grows, and is clamped at 0 below.
        UpdateChillrange = ((air_cap / m_objHouseDimensions.GetArea / 18.29 / (chill / 1.25) - 3.3333) / 1.8)

        If (UpdateChillrange) < 0 Then UpdateChillrange = 0

    End Function

    ''' <summary>
    ''' Adds one helper string per FanWorkingMode, keyed by the enum name, in the same order as the
    ''' mode icons. It also sets the tunnel label and a capacity caption ending in M3/h or CFM
    ''' according to CapacityUnit.
    ''' </summary>
    Protected Overrides Sub SetVentPanelProperties()

        For i As FanWorkingMode = FanWorkingMode.None To FanWorkingMode.Rotate
            Me.m_structVentPanelProperties.CycleHelperStrings.Add(Me.Language("PP_FanWorkingMode_" & i.ToString()))
        Next

        Me.m_structVentPanelProperties.TunnelHelperString = Me.Language("PP_TunnelLevel")
        Me.m_structVentPanelProperties.CapacityHelperString = Me.Language("PP_CapacityUnit") & ": "

        If Me.CapacityUnit = DalnoMex.CapcityUnits.Metric Then
            Me.m_structVentPanelProperties.CapacityHelperString += "(M3/h)"
        Else
            Me.m_structVentPanelProperties.CapacityHelperString += "(CFM)"
        End If

    End Sub

    ''' <summary>
    ''' Scans EXH_FAN1 to EXH_FAN10 and TUN_FAN1 to TUN_FAN20 and keeps the relays present in the
    ''' layout; the resulting order sets device array positions and column order.
    ''' </summary>
    Protected Overridable Sub GetActualDevices()
        Dim i As Relays

        i = Relays.EXH_FAN1
        While i <= Relays.EXH_FAN10
            If Me.RelayExist(i) Then
                m_listEnumExhausts.Add(i)
            End If
            i += 1S
        End While

        i = Relays.TUN_FAN1

        While i <= Relays.TUN_FAN20
            If Me.RelayExist(i) Then
                m_listEnumTunnels.Add(i)
            End If
            i += 1S
        End While

    End Sub

    ''' <summary>
    ''' Recomputes a level's per-device data and totals. When GetFanMode is True each mode is
    ''' decoded from the packed masks; otherwise the modes already in DeviceFanModes are used.
    ''' Continuous and cycling fans add their own capacity. Rotating fans add nothing individually
    ''' and are pooled into LevelTotalRotatesCapacity, which SetLevelTotalCapacityForRotate scales
    ''' before it joins the total.
    ''' </summary>
    Protected Overridable Sub SetLevelDevicesData(ByRef LevelCompleteInfo As Object, Optional ByVal GetFanMode As Boolean = True)


        Dim i As Integer
        ' Runs across exhausts and then tunnels, starting at 0, as the position in the parallel
        ' device arrays.
        Dim index As Integer
        Dim EnumDeviceFanMode As FanWorkingMode
        ' Totals start from zero so that repeated calls do not accumulate.
        LevelCompleteInfo.LevelContainsDevicesInRotateMode = False
        LevelCompleteInfo.LevelTotalRotatesCapacity = 0
        LevelCompleteInfo.LevelTotalCapacity = 0
        LevelCompleteInfo.LevelTotalRotatesCapacity = 0

        LevelCompleteInfo.LevelTotalDeviceInRotateMode = 0

        'go over all the exhaust devices
        For i = 0 To m_listEnumExhausts.Count - 1
            If GetFanMode Then
                EnumDeviceFanMode = GetDeviceFanMode(LevelCompleteInfo.LevelExhaustTotalMode, m_listEnumExhausts(i) - Relays.EXH_FAN1)

                LevelCompleteInfo.DeviceFanModes(index) = EnumDeviceFanMode
            End If

            EnumDeviceFanMode = LevelCompleteInfo.DeviceFanModes(index)
            LevelCompleteInfo.DevicesAirCapacity(index) = GetDeviceCalculatedAirCapacity(m_listEnumExhausts(i), EnumDeviceFanMode, LevelCompleteInfo.LevelOnSeconds, LevelCompleteInfo.LevelOffSeconds)
            LevelCompleteInfo.LevelTotalCapacity += LevelCompleteInfo.DevicesAirCapacity(index)
            LevelCompleteInfo.DeviceID(index) = m_listEnumExhausts(i)

            ' The capacity is tested as a condition, so a rotating fan with zero capacity is
            ' neither counted nor added.
            If EnumDeviceFanMode = FanWorkingMode.Rotate And Me.CapacityToView(Me.m_objFanAirCapacity(LevelCompleteInfo.DeviceID(index))) Then
                LevelCompleteInfo.LevelContainsDevicesInRotateMode = True
                LevelCompleteInfo.LevelTotalRotatesCapacity += Me.CapacityToView(Me.m_objFanAirCapacity(LevelCompleteInfo.DeviceID(index)))
                LevelCompleteInfo.LevelTotalDeviceInRotateMode += 1
            End If
            index += 1

        Next

        'go over all the tunnel devices
        For i = 0 To m_listEnumTunnels.Count - 1
            If GetFanMode Then
                EnumDeviceFanMode = FanWorkingMode.None
                ' Only tunnel relays below TUN_FAN_SERIAL_MODE take a mode from the mask; for the
                ' rest DeviceFanModes keeps its current entry.
                If m_listEnumTunnels(i) < Relays.TUN_FAN_SERIAL_MODE Then
                    EnumDeviceFanMode = GetDeviceFanMode(LevelCompleteInfo.LevelTunnelTotalMode, m_listEnumTunnels(i) - Relays.TUN_FAN1)
                    LevelCompleteInfo.DeviceFanModes(index) = EnumDeviceFanMode
                End If
            End If

            EnumDeviceFanMode = LevelCompleteInfo.DeviceFanModes(index)
            LevelCompleteInfo.DevicesAirCapacity(index) = GetDeviceCalculatedAirCapacity(m_listEnumTunnels(i), EnumDeviceFanMode, LevelCompleteInfo.LevelOnSeconds, LevelCompleteInfo.LevelOffSeconds)
            LevelCompleteInfo.LevelTotalCapacity += LevelCompleteInfo.DevicesAirCapacity(index)
            LevelCompleteInfo.DeviceID(index) = m_listEnumTunnels(i)

            If EnumDeviceFanMode = FanWorkingMode.Rotate And Me.CapacityToView(Me.m_objFanAirCapacity(LevelCompleteInfo.DeviceID(index))) Then
                LevelCompleteInfo.LevelContainsDevicesInRotateMode = True
                LevelCompleteInfo.LevelTotalRotatesCapacity += Me.CapacityToView(Me.m_objFanAirCapacity(LevelCompleteInfo.DeviceID(index)))
                LevelCompleteInfo.LevelTotalDeviceInRotateMode += 1

            End If
            index += 1
        Next

        ' Called only when at least one rotating fan was counted, so the average in
        ' SetLevelTotalCapacityForRotate never divides by zero.
        If LevelCompleteInfo.LevelContainsDevicesInRotateMode Then SetLevelTotalCapacityForRotate(LevelCompleteInfo)

        LevelCompleteInfo.LevelTotalCapacity += LevelCompleteInfo.LevelTotalRotatesCapacity

        'Min - Max Chill only for Tunnel levels.
        'Calculating the Chill Range according to percentage capacity - convert the Capacity to transmission first
        If LevelCompleteInfo.IsTunnelLevel Then
            ' The formula's result is brought back to view units by DiffToView.
            LevelCompleteInfo.LevelChillRangeMin = Me.DiffToView(Me.UpdateChillrange(Me.CapacityToTransmit(LevelCompleteInfo.LevelTotalCapacity), MIN_CHILL))
            LevelCompleteInfo.LevelChillRangeMax = Me.DiffToView(UpdateChillrange(Me.CapacityToTransmit(LevelCompleteInfo.LevelTotalCapacity), MAX_CHILL))
        End If

    End Sub

    ''' <summary>
    ''' Rotating fans count as one average fan running for the level's on fraction. Two rotating
    ''' fans of 1000 and 2000 average 1500. With CycleTimeSec 0, on 60 and off 240, the pool becomes
    ''' 1500 x 60/300 = 300; with CycleTimeSec 600 it is 1500 x 60/600 = 150.
    ''' </summary>
    Private Sub SetLevelTotalCapacityForRotate(ByRef LevelCompleteInfo As LevelData_Struct)
        Dim AVGrotateCapacity As Single
        AVGrotateCapacity = LevelCompleteInfo.LevelTotalRotatesCapacity / LevelCompleteInfo.LevelTotalDeviceInRotateMode

        'If cycle time equal 0% - Treat it as On seconds
        If Me.m_objSysVentilationLevels.CycleTimeSec = 0 Then
            ' A zero on+off sum gives 0 instead of dividing by zero.
            If CShort((LevelCompleteInfo.LevelOnSeconds + LevelCompleteInfo.LevelOffSeconds)) Then
                LevelCompleteInfo.LevelTotalRotatesCapacity = AVGrotateCapacity * (LevelCompleteInfo.LevelOnSeconds / CShort(LevelCompleteInfo.LevelOnSeconds + _
                                                        LevelCompleteInfo.LevelOffSeconds))
            Else
                LevelCompleteInfo.LevelTotalRotatesCapacity = 0
            End If
        Else
            LevelCompleteInfo.LevelTotalRotatesCapacity = AVGrotateCapacity * (LevelCompleteInfo.LevelOnSeconds / Me.m_objSysVentilationLevels.CycleTimeSec)
        End If
    End Sub
    ''' <summary>
    ''' Returns a device's contribution rounded to Integer. Continues gives the full viewed
    ''' capacity, and Cycle gives capacity times on/(on+off), or times on/CycleTimeSec when that is
    ''' set. None and Relays.NONE give 0, and so does Rotate, which has no Return. Example: capacity
    ''' 3000, CycleTimeSec 0, on 30, off 90 gives 3000 x 30/120 = 750.
    ''' </summary>
    Private Function GetDeviceCalculatedAirCapacity(ByVal DeviceRelayType As Relays, ByVal DeviceFanMode As FanWorkingMode, ByVal LevelOnSec As Integer, ByVal LevelOffSec As Integer) As Integer
        Dim TempCapacity As Integer = 0

        If DeviceRelayType = Relays.NONE Then Return 0

        TempCapacity = Me.CapacityToView(Me.m_objFanAirCapacity(DeviceRelayType))

        Select Case DeviceFanMode
            Case FanWorkingMode.None
                Return 0
            Case FanWorkingMode.Continues
                Return TempCapacity
            Case FanWorkingMode.Cycle
                If Me.m_objSysVentilationLevels.CycleTimeSec = 0 Then
                    If (LevelOnSec + LevelOffSec) = 0 Then
                        Return 0
                    Else
                        Return (TempCapacity * (LevelOnSec / CInt((LevelOnSec + LevelOffSec))))
                    End If
                Else
                    Return CInt((TempCapacity * (LevelOnSec / Me.m_objSysVentilationLevels.CycleTimeSec)))
                End If
            Case FanWorkingMode.Rotate
        End Select
    End Function

#Region "Relays"

    ''' <summary>
    ''' SearchedValue is set first because the predicate given to Array.FindIndex receives only the
    ''' array element.
    ''' </summary>
    Protected Function RelayExist(ByVal relay As Relays) As Boolean
        SearchedValue = relay
        If Array.FindIndex(_RelaysLayout, AddressOf FindItemInArray) >= 0 Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Extracts the two bits at position fan_num*2. Example: val 48 (binary 110000) with fan_num 2
    ''' gives 48 &gt;&gt; 4 = 3, which is Rotate.
    ''' </summary>
    Protected Function GetDeviceFanMode(ByVal val As Integer, ByVal fan_num As Integer) As Byte
        Return (val >> (fan_num * 2) And &H3)

    End Function

    ''' <summary>
    ''' Clears the two bits at DeviceIndex*2 and writes NewMode there; the result is returned
    ''' through ByRef TotalDevicesMode. Example: total 15 (1111), index 1, mode 2 gives 15 And Not
    ''' 12 = 3, then 3 Or 8 = 11 (1011).
    ''' </summary>
    Public Function UpdateDeviceFanMode(ByVal NewMode As Integer, ByVal DeviceIndex As Integer, _
                                        ByRef TotalDevicesMode As Integer) As Integer

        TotalDevicesMode = TotalDevicesMode And Not (&H3 << (DeviceIndex * 2))
        TotalDevicesMode = TotalDevicesMode Or (NewMode << (DeviceIndex * 2))

    End Function

#End Region

End Class
