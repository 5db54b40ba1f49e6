' Manages a table of 30 ventilation levels for a controller: each level has a temperature
' difference, on/off seconds and a working mode for every exhaust and tunnel fan.
' CopyDataForReceive unpacks the controller buffer into a list of structLevelData. For each level,
' SetLevelDevicesData computes the total air capacity and, for tunnel levels, a wind-chill range;
' SetRowsAndCols then derives the column layout. PrepareGridForDisplay and
' ConvertDataFromStructureToDataTable fill the grid from that list. ValueValidation checks edits,
' UpdateStruct writes them back, and CopyDataForTransmit packs the list in the same order it was
' read. Clicking a fan cell runs ChangeImages, which steps that fan's mode, recomputes the level
' and reports the cells to refresh through the registered grid event entry. Shared state (the
' current level in m_structLevelCompleteInfo, the device ID list and the column-to-device map)
' means InitializeTable must run before receiving, and receiving before display.
Imports DalnoMex

Public Class LevelsOfVentilation
    Inherits cPlatinumProTable

#Region "Constants"
    ''' <summary>
    ''' Upper bound for the On seconds column in ValidateOnOFF; the same 999 is registered as a
    ''' dash-presented marker value for that column in PrepareGridForDisplay.
    ''' </summary>
    Private Const ON_MAX_VAL As Short = 999
    ''' <summary>
    ''' Upper bound for the Off seconds column in ValidateOnOFF; 9999 is likewise registered as the
    ''' dash-presented marker for the Off column.
    ''' </summary>
    Private Const OFF_MAX_VAL As Short = 9999
    ''' <summary>
    ''' Chill inputs passed to UpdateChillrange; because chill divides the result, 28 yields the
    ''' larger value for the same capacity, so LevelChillRangeMin ends up holding the larger number.
    ''' </summary>
    Protected Const MIN_CHILL As Integer = 28
    Private Const MAX_CHILL As Integer = 49
    ''' <summary>
    ''' Fixed grid positions of the Diff, On and Off columns, with column 0 holding the 1-based
    ''' level number; these stay put even when SetRowsAndCols hides On or Off and moves the device
    ''' columns left.
    ''' </summary>
    Private Const DIFF_COLUMN As Byte = 1
    Private Const ON_COLUMN As Byte = 2
    Private Const OFF_COLUMN As Byte = 3
    ''' <summary>
    ''' Return values of DeviceIS; EXHAUST and TUNNEL also index DEVICE_COLUMN_COLOR, so their
    ''' values must match that array's order.
    ''' </summary>
    Private Const EXHAUST As Short = 0
    Private Const TUNNEL As Short = 1
    Private Const DEVICe_NOT_EXIST As Short = -1

    Private EXHAUST_COLOR As Color = Color.LightSeaGreen
    Private TUNNEL_COLOR As Color = Color.LightSalmon
    ''' <summary>
    ''' Header colours for device columns, indexed by the DeviceIS result: 0 for exhaust fans, 1 for
    ''' tunnel fans.
    ''' </summary>
    Private DEVICE_COLUMN_COLOR As Color() = {EXHAUST_COLOR, TUNNEL_COLOR}

#Region "Definitions of fan cycle options"
    ''' <summary>
    ''' Values 0 to 3 double as indexes into FanModeImages and as the step order in ChangeImages,
    ''' which wraps from Rotate back to None, so adding or reordering members changes both.
    ''' </summary>
    Enum FanCycleState As Byte
        None
        Continues
        Cycle
        Rotate
    End Enum
#End Region
#Region "Struct definitions"
    ''' <summary>
    ''' Pairs one fan's device ID with its working mode for one level; a new entry starts at None.
    ''' </summary>
    Structure structFanCycleStateData
        Dim DeviceID As Integer
        Dim CycleState As FanCycleState
        Public Sub New(_DeviceID As Integer)
            DeviceID = _DeviceID
            CycleState = FanCycleState.None
        End Sub
    End Structure
    ''' <summary>
    ''' Per-level data exchanged with the controller: diff temperature, on/off seconds and one
    ''' cycle-state entry per fan, kept in the order of the IDs given to the constructor, which is
    ''' also the order they are read and sent.
    ''' </summary>
    Structure structControllerLevelData
        Public mFansCycleStateInfo() As structFanCycleStateData
        Public mLevelDiffTemperature As Single
        Public mLevelOnSeconds As Short
        Public mLevelOffSeconds As Short

        Public Sub New(InstalledFansIDs As List(Of Integer))

            Dim FansInfo As New List(Of structFanCycleStateData)
            Dim aFanCycleState As structFanCycleStateData

            For Each aFanDevice In InstalledFansIDs
                aFanCycleState = New structFanCycleStateData(aFanDevice)
                FansInfo.Add(aFanCycleState)
            Next
            mFansCycleStateInfo = FansInfo.ToArray
        End Sub
        ''' <summary>
        ''' Sets the device fan cycle state
        ''' </summary>
        ''' <param name="FanDeviceID"></param>
        ''' <param name="CycleState"></param>
        ''' <remarks></remarks>
        Public Sub SetFanCycleState(FanDeviceID As Integer, CycleState As FanCycleState)

            ' An ID with no match makes FirstOrDefault return a default entry (ID 0, state None).
            Dim UpdatedStructObject As structFanCycleStateData = mFansCycleStateInfo.FirstOrDefault(Function(FanDevice) FanDevice.DeviceID = FanDeviceID)
            ' IndexOf on the copied list matches by structure value equality, so it finds the
            ' first entry equal in both ID and current state; the array element is then written
            ' directly because the value found here is only a copy.
            Dim FanIndex As Short = FansCycleStateInfo.IndexOf(UpdatedStructObject)
            UpdatedStructObject.CycleState = CycleState
            mFansCycleStateInfo(FanIndex).CycleState = CycleState
        End Sub
        ''' <summary>
        ''' Returns a new list built from the array, so changing the list or its elements does not
        ''' reach mFansCycleStateInfo; writes must go through SetFanCycleState.
        ''' </summary>
        Public ReadOnly Property FansCycleStateInfo() As List(Of structFanCycleStateData)
            Get
                Dim Fans As New List(Of structFanCycleStateData)(mFansCycleStateInfo)
                Return Fans
            End Get
        End Property
    End Structure
    ''' <summary>
    ''' Reference type holding one table row: ControllerData plus the values SetLevelDevicesData
    ''' derives from it (capacity totals, rotate counts, chill range). Because it is a class, list
    ''' entries and m_structLevelCompleteInfo share the same object.
    ''' </summary>
    Protected Class structLevelData
        Implements IDisposable
        Public ControllerData As structControllerLevelData
        Public LevelContainsDevicesInRotateMode As Boolean
        Public LevelTotalRotatesCapacity As Single
        Public LevelTotalCapacity As Single
        Public LevelTotalDeviceInRotateMode As Integer
        Public LevelChillRangeMin As Single
        Public LevelChillRangeMax As Single
        Public IsTunnelLevel As Boolean
        Public LevelNumber As Short
        ''' <summary>
        ''' These properties forward to ControllerData, so values set through them are exactly the
        ''' ones CopyDataForTransmit sends.
        ''' </summary>
        Public Property LevelOnSeconds() As Short
            Get
                Return ControllerData.mLevelOnSeconds
            End Get
            Set(ByVal value As Short)
                ControllerData.mLevelOnSeconds = value
            End Set
        End Property
        Public Property LevelOffSeconds() As Short
            Get
                Return ControllerData.mLevelOffSeconds
            End Get
            Set(ByVal value As Short)
                ControllerData.mLevelOffSeconds = value
            End Set
        End Property
        Public Property LevelDiffTemperature() As Single
            Get
                Return ControllerData.mLevelDiffTemperature
            End Get
            Set(ByVal value As Single)
                ControllerData.mLevelDiffTemperature = value
            End Set
        End Property
        ''' <summary>
        ''' Default indexer keyed by device ID, so level(deviceId) reads or sets that fan's mode; an
        ''' unknown ID reads as None because FirstOrDefault yields a default entry.
        ''' </summary>
        Default Public Property DeviceCycleState(ByVal DeviceID As Integer) As FanCycleState
            Get
                Dim CycleState As FanCycleState = ControllerData.FansCycleStateInfo.FirstOrDefault(Function(FanDevice) FanDevice.DeviceID = DeviceID).CycleState

                Return CycleState
            End Get
            Set(ByVal value As FanCycleState)
                ControllerData.SetFanCycleState(DeviceID, value)
            End Set
        End Property

        ''' <summary>
        ''' Creates one None entry per ID in DevicesExist, in list order.
        ''' </summary>
        Public Sub New(DevicesExist As List(Of Integer))
            ControllerData = New structControllerLevelData(DevicesExist)
        End Sub
        Private disposedValue As Boolean

        ' IDisposable
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' disposedValue makes every Dispose call after the first do nothing.
            If Not Me.disposedValue Then
                If disposing Then
                    DalnoMex.Utilities.DisposeObject(ControllerData)
                End If
            End If
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' Do not change or add Overridable to these methods.
        ' Put cleanup code in Dispose(ByVal disposing As Boolean).
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
    End Class
#End Region

#End Region
#Region "Variables, Types, Properties and Objects"
    Private seperator1 As Integer
    Private seperator2 As Integer
    Private seperator3 As Integer
    ''' <summary>
    ''' Represent the number of columns in the main table before exhaust columns start
    ''' </summary>
    ''' <remarks></remarks>
    Protected START_EXH_COL As Byte = 4
    ''' <summary>
    ''' Represent the air capacity column number
    ''' </summary>
    ''' <remarks></remarks>
    Protected AIR_CAPACITY_COLUMN As Byte = 5
    ''' <summary>
    ''' Represent the wind chill column number
    ''' </summary>
    ''' <remarks></remarks>
    Protected WIND_CHILL_COLUMN As Byte = 6
    ''' <summary>
    ''' Holds the level cycle time
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_intCycleTime As Integer
    ''' <summary>
    ''' Holds the house length+width
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_sngHouseDimention As Single
    ''' <summary>
    ''' Images of fans
    ''' </summary>
    ''' <remarks></remarks>
    Protected FanModeImages As New ImageList
    ''' <summary>
    ''' Holds all levels data for the current time for level or weight control.
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_objListAllLevelsData As New List(Of structLevelData)
    ''' <summary>
    ''' Holds the current level data
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_structLevelCompleteInfo As structLevelData
    ''' <summary>
    ''' In the tunnel version specify the tunnel temp
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_tunnelTemp As Single
    ''' <summary>
    ''' Holds all devices ID for each column.
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_listIntDevicesID As New List(Of Integer)
    ''' <summary>
    ''' Holds the object that specify which action to perform when changing values in grid
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_objTableGridEventListObject As List(Of TableGridEventsHandlerDefinition)
    ''' <summary>
    ''' Determines if the Off column is displayed in the table
    ''' </summary>
    ''' <remarks></remarks>
    Private m_boolIsOffColumnDisplayed As Boolean = True
    ''' <summary>
    ''' Holds the column number of all devices
    ''' </summary>
    ''' <remarks></remarks>
    Private m_listDevicesColumnsNumber As SortedList(Of Short, Integer) = New SortedList(Of Short, Integer)
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Loads icons Vent1 to Vent4 from the skin folder into FanModeImages in order, so image index
    ''' matches FanCycleState. A file that fails to load is skipped silently, which shifts later
    ''' icons to lower indexes.
    ''' </summary>
    Public Sub New()
        Dim index As Short
        _ShowColumnsHeader = True
        enable_send_to = True
        m_intRecordSize = 16
        For index = 1 To 4
            Try
                FanModeImages.Images.Add(New Icon(DalnoMex.modConsts.SkinFolder & "\CommonIcons\Vent" & index.ToString & ".ico"))
            Catch ex As Exception

            End Try
        Next
        ' With START_EXH_COL still at 4 the first divider sits on column 3, the last fixed column;
        ' SetRowsAndCols recomputes it after data is received.
        seperator1 = START_EXH_COL - 1
        m_boolShowVentPanel = True
        m_boolShowUpLabel = True
        m_intTableCommandID = 153
        m_intRecordSize = 2
    End Sub

#End Region
#Region "Public Methods"
    ''' <summary>
    ''' Registers ChangeImages for clicks on cell content and asks the upper level to invalidate
    ''' cells. The column, row and data lists set here are placeholders that ChangeImages clears and
    ''' refills on each click.
    ''' </summary>
    Public Overrides Sub RegisterForGridEvents(ByRef TableGridEventListObject As List(Of TableGridEventsHandlerDefinition))
        Dim RegisteredForEvents As New TableGridEventsHandlerDefinition
        With RegisteredForEvents
            .GridEvent = DataGridViewEvents.CellContentClick
            .EventHandler = AddressOf ChangeImages
            .PerformActionInUpperLevel = True
            .ActionToPerform = ActionToPerformInUpperLevel.InvalidateColumn
            .ActionColumns = New List(Of Integer)({1}) ' Set the column to be changed
            .ActionRows = New List(Of Integer)({1})
            .ActionData = New List(Of Object)({1})
        End With
        ' The list reference is kept because ChangeImages writes its results into element 0 of it,
        ' which is this entry only if the list was empty before the Add.
        m_objTableGridEventListObject = TableGridEventListObject
        TableGridEventListObject.Add(RegisteredForEvents)
    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' One cycle helper per FanCycleState member.
        m_structVentPanelProperties.ShowCycleHelpers.AddRange({True, True, True, True})
        m_structVentPanelProperties.ShowCapacityHelper = True
        m_strUpperInfoLabelText = Language("PP_VentLevels_Msg")
        m_listIntDevicesID.Clear()
        m_objListAllLevelsData.Clear()

        ' Exhaust fans are collected before tunnel fans; this order fixes the device columns, the
        ' per-level fan entries and the buffer layout.
        m_listIntDevicesID.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", TypeOfIO.OUT, True))
        m_listIntDevicesID.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", TypeOfIO.OUT, True))

        SetVentPanelProperties()
        ' A throwaway level built from the current device list is used only for measuring. The
        ' total size is cycle time plus house dimension plus 30 level records, and each record's
        ' size grows with the number of fans. The level is disposed right after.
        m_structLevelCompleteInfo = New structLevelData(m_listIntDevicesID)
        m_intTotalTableDataSize = Utilities.sizeof(m_intCycleTime)
        m_intTotalTableDataSize += Utilities.sizeof(m_sngHouseDimention)
        m_intTotalTableDataSize += Utilities.sizeof(m_structLevelCompleteInfo.ControllerData) * 30
        Utilities.DisposeObject(m_structLevelCompleteInfo)
    End Sub
    ''' <summary>
    ''' Reads the buffer in a fixed order: cycle time, house dimension, then 30 levels of diff, on
    ''' seconds, off seconds and one (ID, state) pair per fan. FanReceiveModeBufferIndex is the
    ''' running position for every converter call, so any change here must be mirrored in
    ''' CopyDataForTransmit.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()
        Dim DeviceID As Integer
        Dim CycleState As FanCycleState
        Dim FanReceiveModeBufferIndex As Integer = 1

        Try
            Utilities.ElementConverterA(conv_buf, m_intCycleTime, DataDirection.DAT_RECEIVE, FanReceiveModeBufferIndex)
            Utilities.ElementConverterA(conv_buf, m_sngHouseDimention, DataDirection.DAT_RECEIVE, FanReceiveModeBufferIndex)

            ' Each level gets a new object so list entries are distinct; levels are appended, so
            ' the list must be cleared before another receive, as InitializeTable does.
            For Level_Index As Integer = 1 To 30
                m_structLevelCompleteInfo = New structLevelData(m_listIntDevicesID)
                m_structLevelCompleteInfo.LevelNumber = Level_Index
                Utilities.ElementConverterA(conv_buf, m_structLevelCompleteInfo.LevelDiffTemperature, DataDirection.DAT_RECEIVE, FanReceiveModeBufferIndex)
                Utilities.ElementConverterA(conv_buf, m_structLevelCompleteInfo.LevelOnSeconds, DataDirection.DAT_RECEIVE, FanReceiveModeBufferIndex)
                Utilities.ElementConverterA(conv_buf, m_structLevelCompleteInfo.LevelOffSeconds, DataDirection.DAT_RECEIVE, FanReceiveModeBufferIndex)

                ' From here on the diff is kept in display units.
                m_structLevelCompleteInfo.LevelDiffTemperature = DiffToView(m_structLevelCompleteInfo.LevelDiffTemperature)
                ' Levels are 1-based and FirstTunnelLevel 0 means there are no tunnel levels; with
                ' FirstTunnelLevel = 25, levels 25 to 30 are tunnel levels.
                m_structLevelCompleteInfo.IsTunnelLevel = IIf(m_objProgramSetup.FirstTunnelLevel > 0 AndAlso Level_Index >= m_objProgramSetup.FirstTunnelLevel, True, False)

                ' The number of pairs read per level equals the current device count, so it must
                ' match how many fan entries the controller sends per level.
                For deviceIndex As Integer = 0 To (m_listIntDevicesID.Count - 1)
                    Utilities.ElementConverterA(conv_buf, DeviceID, DataDirection.DAT_RECEIVE, FanReceiveModeBufferIndex)
                    Utilities.ElementConverterA(conv_buf, CycleState, DataDirection.DAT_RECEIVE, FanReceiveModeBufferIndex)
                    Dim fanName As String = m_objDevicesGroupsManager.GroupKeyName(DeviceID)
                    m_structLevelCompleteInfo.ControllerData.SetFanCycleState(DeviceID, CycleState)
                Next
                ' Requires m_structLevelCompleteInfo to be the new level with on/off seconds and
                ' fan states already filled, since the capacities derive from them.
                SetLevelDevicesData()
                m_objListAllLevelsData.Add(m_structLevelCompleteInfo)
            Next

            ' The layout is computed after the data because it depends on the m_intCycleTime value
            ' just read.
            SetRowsAndCols()


        Catch ex As Exception
            ' Errors are logged and not rethrown, leaving whatever levels were read before the
            ' failure in the list.
            Utilities.WriteErrorToFile("LevelOfVentilation", "CopyDataForReceive", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", False)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the layout CopyDataForReceive reads: header values, then one level per list entry in
    ''' list order, each followed by one (ID, state) pair per fan entry.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        Dim FanTransmitModeBufferIndex = 1
        Dim FanCurrent As structFanCycleStateData
        Try
            Utilities.ElementConverterB(m_intCycleTime, FanTransmitModeBufferIndex)
            Utilities.ElementConverterB(m_sngHouseDimention, FanTransmitModeBufferIndex)

            For Each levelData As structLevelData In m_objListAllLevelsData

                Utilities.ElementConverterA(conv_buf, levelData.LevelDiffTemperature, DataDirection.DAT_SEND, FanTransmitModeBufferIndex)
                Utilities.ElementConverterA(conv_buf, levelData.LevelOnSeconds, DataDirection.DAT_SEND, FanTransmitModeBufferIndex)
                Utilities.ElementConverterA(conv_buf, levelData.LevelOffSeconds, DataDirection.DAT_SEND, FanTransmitModeBufferIndex)

                For deviceIndex As Integer = 0 To levelData.ControllerData.mFansCycleStateInfo.Count - 1
                    FanCurrent = levelData.ControllerData.mFansCycleStateInfo(deviceIndex)
                    Utilities.ElementConverterA(conv_buf, FanCurrent.DeviceID, DataDirection.DAT_SEND, FanTransmitModeBufferIndex)
                    Utilities.ElementConverterA(conv_buf, FanCurrent.CycleState, DataDirection.DAT_SEND, FanTransmitModeBufferIndex)
                Next
            Next

        Catch ex As Exception
            Utilities.WriteErrorToFile("LevelOfVentilation", "CopyDataForTransmit", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", False)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the extra grid columns and fills headers, fan images, capacity and chill text. It
    ''' relies on SetRowsAndCols having set START_EXH_COL, the separators, the calculated column
    ''' numbers and the column-to-device map.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim col_name As Integer
        Dim row_name As Integer
        Dim device_name As Integer
        Dim imageRowNumber As Integer = 1
        Dim calculatedDataRowNumber As Integer = 1
        Dim deviceName As String
        Dim totalNumOfColumnsToAdd As Integer

        dg_display.TheDataGrid.Visible = False
        ' Device count plus one. With 5 fans this is 6, and AddImageAndCalculatedDataCellsToGrid
        ' then adds 7 columns (0 to 6 inclusive): 5 device columns plus air capacity and wind
        ' chill.
        totalNumOfColumnsToAdd = (m_listIntDevicesID.Count + calculatedDataRowNumber + imageRowNumber - 1)
        AddImageAndCalculatedDataCellsToGrid(dg_display, totalNumOfColumnsToAdd)
        dg_display.TheDataGrid.Refresh()
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(AIR_CAPACITY_COLUMN).ReadOnly = True
        dg_display.TheDataGrid.Columns(WIND_CHILL_COLUMN).ReadOnly = True

        For col_name = 1 To START_EXH_COL - 1
            dg_display.ColumnAlignment(col_name) = DataGridViewContentAlignment.MiddleCenter
        Next
        dg_display.ColumnFormat(DIFF_COLUMN) = "{0:0.0}"
        ' Marker values for which the grid uses dash presentation: 55.5 in Diff and the On and Off
        ' maxima.
        dg_display.ColumnSpecialPresentation(DIFF_COLUMN, "55.5") = Column_Special_Presentation.Dashes
        dg_display.ColumnSpecialPresentation(ON_COLUMN, "999") = Column_Special_Presentation.Dashes
        dg_display.ColumnSpecialPresentation(OFF_COLUMN, "9999") = Column_Special_Presentation.Dashes
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Level")
        dg_display.TheDataGrid.Columns(DIFF_COLUMN).HeaderText = Language("PP_P_Venets_Levels2")
        dg_display.TheDataGrid.Columns(0).Frozen = True
        dg_display.TheDataGrid.Columns(DIFF_COLUMN).Frozen = True

        ' In weight control the On and Off headers are not set; when a cycle time is set, the Off
        ' column is left out as well.
        If Not ByWeight() Then
            dg_display.TheDataGrid.Columns(ON_COLUMN).HeaderText = Language("PP_ONN")
            dg_display.TheDataGrid.Columns(ON_COLUMN).Frozen = True
            If m_boolIsOffColumnDisplayed Then
                dg_display.TheDataGrid.Columns(OFF_COLUMN).HeaderText = Language("PP_P_Venets_Levels9")
                dg_display.TheDataGrid.Columns(OFF_COLUMN).Frozen = True
            End If
        End If
        dg_display.TheDataGrid.Columns(AIR_CAPACITY_COLUMN).HeaderText = Language("AirCapacity")
        dg_display.TheDataGrid.Columns(WIND_CHILL_COLUMN).HeaderText = Language("ChillRange")
        ' Device columns start at START_EXH_COL and follow the order of m_listIntDevicesID.
        col_name = START_EXH_COL
        ' Loop for name of devices
        For deviceNumber As Integer = 0 To (m_listIntDevicesID.Count - 1)
            ' device_name holds the device ID mapped to this column.
            device_name = m_listDevicesColumnsNumber(col_name)
            deviceName = Language("LevelOfVent_E")
            If DeviceIS(col_name) = TUNNEL Then
                deviceName = Language("LevelOfVent_T")
            End If
            dg_display.TheDataGrid.Columns(col_name).HeaderText = deviceName & m_objDevicesGroupsManager.DeviceNumber(device_name)
            dg_display.ColumnAlignment(col_name) = DataGridViewContentAlignment.MiddleCenter
            ' Loop for name of devices state and living cycle
            For row_name = 0 To m_intTableTotalRows - 1
                m_structLevelCompleteInfo = m_objListAllLevelsData(row_name)
                dg_display.TheDataGrid.Rows(row_name).Cells(col_name) = PutImages(m_structLevelCompleteInfo(device_name))
                ' Fix truncates toward zero, so 1234.7 shows as 1234.
                dg_display.TheDataGrid.Rows(row_name).Cells(AIR_CAPACITY_COLUMN).Value = Fix(m_structLevelCompleteInfo.LevelTotalCapacity)
                dg_display.TheDataGrid.Rows(row_name).Cells(WIND_CHILL_COLUMN).Value = m_structLevelCompleteInfo.LevelChillRangeMin.ToString & "-" & m_structLevelCompleteInfo.LevelChillRangeMax.ToString
                ' When tunnel levels exist, row headers are coloured salmon for tunnel levels and
                ' sea green for the rest, matching the device column colours.
                If m_objProgramSetup.FirstTunnelLevel > 0 Then
                    m_structVentPanelProperties.ShowTunnelHelper = True
                    If m_structLevelCompleteInfo.IsTunnelLevel Then
                        dg_display.TheDataGrid.Rows(row_name).HeaderCell.Style.BackColor = Color.LightSalmon
                    Else
                        dg_display.TheDataGrid.Rows(row_name).HeaderCell.Style.BackColor = Color.LightSeaGreen
                    End If
                End If
            Next
            col_name += 1
        Next
        If m_objProgramSetup.FirstTunnelLevel > 0 Then
            ' FirstTunnelLevel is 1-based, so level 25 is row 24; that row's Diff cell is shown as
            ' dashes and locked.
            dg_display.TheDataGrid.Rows(m_objProgramSetup.FirstTunnelLevel - 1).Cells(DIFF_COLUMN).Value = "-----"
            dg_display.TheDataGrid.Rows(m_objProgramSetup.FirstTunnelLevel - 1).Cells(DIFF_COLUMN).ReadOnly = True
        End If
        dg_display.TheDataGrid.Visible = True
        PaintDevicesColumns(dg_display)

        ''Set gaps
        dg_display.TheDataGrid.Columns(seperator1).DividerWidth = 4
        ' The exhaust and tunnel dividers are drawn only when the first device column holds an
        ' exhaust fan; with no devices, DeviceIS returns DEVICe_NOT_EXIST and they are skipped.
        If DeviceIS(START_EXH_COL) = EXHAUST Then
            dg_display.TheDataGrid.Columns(seperator2).DividerWidth = 4
            dg_display.TheDataGrid.Columns(seperator3).DividerWidth = 4
        End If
        Return True
    End Function
    ''' <summary>
    ''' Left empty; rows and columns are set by SetRowsAndCols at the end of CopyDataForReceive.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()

    End Sub
    ''' <summary>
    ''' Derives the layout: 30 rows and 4 fixed columns (level, Diff, On, Off). Weight control
    ''' reduces these to 2 and a set cycle time reduces them to 3; device columns start right after
    ''' the fixed ones.
    ''' </summary>
    Private Sub SetRowsAndCols()
        ' Calculates all columns and rows
        Dim TempExCount As Integer
        Dim exhaustIndex As Integer
        m_intTableTotalRows = 30
        m_intTableTotalColumns = 4
        If ByWeight() Then
            m_intTableTotalColumns -= 2
            ' START_EXH_COL is decremented from its current value, so this assumes it still holds
            ' its initial 4.
            START_EXH_COL -= 2
        Else
            If m_intCycleTime > 0 Then
                m_boolIsOffColumnDisplayed = False
                m_intTableTotalColumns -= 1
                START_EXH_COL -= 1
            End If
        End If

        seperator1 = START_EXH_COL - 1
        ' Example with START_EXH_COL 4, 3 exhaust and 2 tunnel fans: seperator1 = 3, seperator2 =
        ' 6 (last exhaust column), seperator3 = 4 + 3 + 2 - 1 = 8 (last tunnel column), air
        ' capacity 9, wind chill 10. These counts come from the group manager and must agree with
        ' m_listIntDevicesID for the columns to line up.
        seperator2 = seperator1 + m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.OUT)
        seperator3 = CShort(START_EXH_COL + m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.OUT)) + _
                                    m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelFan", TypeOfIO.OUT) - 1
        AIR_CAPACITY_COLUMN = CByte(seperator3 + 1)
        WIND_CHILL_COLUMN = CByte(AIR_CAPACITY_COLUMN + 1)

        TempExCount = START_EXH_COL
        ' Maps each device column to a device ID in list order; SortedList.Add throws if a key
        ' already exists.
        For exhaustIndex = 0 To m_listIntDevicesID.Count - 1
            m_listDevicesColumnsNumber.Add(START_EXH_COL + exhaustIndex, m_listIntDevicesID(exhaustIndex))
        Next
    End Sub
    ''' <summary>
    ''' Copies the 1-based level number, Diff, and On/Off where shown into the table; fan images and
    ''' calculated columns are filled by PrepareGridForDisplay instead.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' Declared as Object, so member access below is late bound.
        Dim levelDetails As Object
        For level = 0 To m_intTableTotalRows - 1
            levelDetails = m_objListAllLevelsData(level)
            dg_table.AddData(level + 1, level, 0)
            dg_table.AddData(levelDetails.LevelDiffTemperature, level, DIFF_COLUMN)
            If Not ByWeight() Then
                dg_table.AddData(levelDetails.LevelOnSeconds, level, ON_COLUMN)
                If m_boolIsOffColumnDisplayed Then
                    dg_table.AddData(levelDetails.LevelOffSeconds, level, OFF_COLUMN)
                End If
            End If

        Next
        ' The validators restore rejected cells from help_array.
        MyBase.UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' Updates the levels data from the specified grid table.
    ''' </summary>
    ''' <param name="dg_table"></param>
    ''' <param name="dg_display"></param>
    ''' <remarks></remarks>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Removing and reinserting each level at the same index keeps the list order; non-numeric
        ' Diff cells and DBNull Off cells leave the stored values unchanged.
        For level_index As Integer = 0 To m_intTableTotalRows - 1
            Try
                m_structLevelCompleteInfo = m_objListAllLevelsData(level_index)
                m_objListAllLevelsData.RemoveAt(level_index)
                ' The edited diff is converted with DiffToTransmit before being stored.
                If IsNumeric(dg_table(level_index, DIFF_COLUMN)) Then m_structLevelCompleteInfo.LevelDiffTemperature = DiffToTransmit(dg_table(level_index, DIFF_COLUMN))
                If Not ByWeight() Then
                    ' On is assigned without a numeric check, so an empty or non-numeric cell
                    ' raises a conversion error, which the Catch rethrows to the caller.
                    m_structLevelCompleteInfo.LevelOnSeconds = dg_table(level_index, ON_COLUMN)
                    If m_boolIsOffColumnDisplayed Then
                        If dg_table(level_index, OFF_COLUMN) IsNot DBNull.Value Then m_structLevelCompleteInfo.LevelOffSeconds = dg_table(level_index, OFF_COLUMN)
                    End If
                End If
                m_objListAllLevelsData.Insert(level_index, m_structLevelCompleteInfo)
            Catch ex As Exception
                Throw
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Only Diff, On and Off columns are checked, and only after GeneralValidationOK passes. On is
    ''' limited to 0 to 999 and Off to 0 to 9999. Errors are shown in a message box instead of
    ''' propagating.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim minDiff As Object = 0
        Dim maxVal As Object = 0
        Dim lastValue As Object = dg_table(row_num, col_num)

        If (New Short() {DIFF_COLUMN, ON_COLUMN, OFF_COLUMN}).Contains(col_num) Then
            Try
                If Not GeneralValidationOK(row_num, col_num, dg_table) Then Exit Sub
                Select Case col_num
                    Case DIFF_COLUMN
                        ValidateDIFF(row_num, col_num, dg_table)
                    Case ON_COLUMN, OFF_COLUMN
                        maxVal = ON_MAX_VAL
                        If col_num = OFF_COLUMN Then
                            maxVal = OFF_MAX_VAL
                        End If
                        ValidateOnOFF(row_num, col_num, dg_table, maxVal)
                End Select
            Catch ex As Exception
                MessageBox.Show(ex.Message, "VentilationLevels::ValueValidationVer1")
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Checks Diff against a bound taken from earlier rows and a second bound of 55.5 converted to
    ''' display units. The earlier-row bound is 0 for row 0 and the previous row's value when there
    ''' are no tunnel levels. With tunnel levels, rows before the first tunnel row use the highest
    ''' of all earlier rows, and later rows use the highest from row FirstTunnelLevel up to the row
    ''' above.
    ''' </summary>
    Private Sub ValidateDIFF(ByVal row_num As Integer, _
                             ByVal col_num As Integer, _
                             ByRef dg_table As datagridTable)
        Dim maxDiff As Object = 0
        Dim minDiff As Object = 0
        Dim currentDiff = dg_table(row_num, col_num)
        If m_objProgramSetup.FirstTunnelLevel = 0 Or row_num = 0 Then
            If row_num = 0 Then
                maxDiff = 0
            Else
                maxDiff = dg_table(row_num - 1, col_num)
            End If
        Else
            If row_num < m_objProgramSetup.FirstTunnelLevel - 1 Then
                maxDiff = dg_table(0, col_num)
                For row_index As Byte = 1 To row_num - 1
                    If maxDiff < (dg_table(row_index, col_num)) Then
                        maxDiff = dg_table(row_index, col_num)
                    End If
                Next
            Else
                ' Example: FirstTunnelLevel 25 makes rows 0 to 23 non-tunnel and row 24 the dashed
                ' row; editing row 27 takes the highest of rows 25 and 26, while for row 25 the
                ' loop is empty and the bound is that cell's own value.
                maxDiff = dg_table(m_objProgramSetup.FirstTunnelLevel, col_num)
                For row_index As Byte = m_objProgramSetup.FirstTunnelLevel + 1 To row_num - 1
                    If maxDiff < (dg_table(row_index, col_num)) Then
                        maxDiff = dg_table(row_index, col_num)
                    End If
                Next
            End If
        End If
        minDiff = DiffToView(55.5)

        ' An accepted value is formatted to one decimal and saved to help_array; a rejected one
        ' shows the limits and reverts to the last saved value.
        If Utilities.CheckMinMaxValue(currentDiff, maxDiff, minDiff) Then
            dg_table(row_num, col_num) = String.Format("{0:0.0}", currentDiff)
            help_array(row_num, col_num) = dg_table(row_num, col_num)
        Else
            Utilities.ShowMinMaxMsg(Language("PP_Message5"), maxDiff, minDiff)
            dg_table(row_num, col_num) = String.Format("{0:0.0}", help_array(row_num, col_num))
        End If
    End Sub
    ''' <summary>
    ''' Same accept-or-revert pattern as ValidateDIFF, with range 0 to maxVal and whole-number
    ''' formatting.
    ''' </summary>
    Private Sub ValidateOnOFF(ByVal row_num As Integer, _
                              ByVal col_num As Integer, _
                              ByRef dg_table As datagridTable, _
                              ByVal maxVal As Object)
        Dim minVal As Object = 0
        Dim value As Object = dg_table(row_num, col_num)
        If Utilities.CheckMinMaxValue(value, minVal, maxVal) Then
            dg_table(row_num, col_num) = String.Format("{0:0}", value)
            help_array(row_num, col_num) = dg_table(row_num, col_num)
        Else
            Utilities.ShowMinMaxMsg(Language("PP_Message5"), minVal, maxVal)
            dg_table(row_num, col_num) = String.Format("{0:0}", help_array(row_num, col_num))
        End If
    End Sub

    ''' <summary>
    ''' Adds NumberOfColumnToAdd + 1 columns because the loop bound is inclusive; each is named
    ''' index + 4 with header text index, and m_intTableTotalColumns grows to match.
    ''' </summary>
    Protected Sub AddImageAndCalculatedDataCellsToGrid(ByRef dg_display As datagridDisplay, ByVal NumberOfColumnToAdd As Integer)
        Try
            For index As Integer = 0 To NumberOfColumnToAdd  'ON and OFF and chillRange
                dg_display.TheDataGrid.Columns.Add(index + 4, index)
                m_intTableTotalColumns += 1
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "VentilationLevels::CreateNewGrid")
        End Try
    End Sub
    ''' <summary>
    ''' Flips the fan state to the next option
    ''' </summary>
    ''' <param name="GridData"></param>
    ''' <remarks></remarks>
    Protected Sub ChangeImages(ByVal GridData As GridProperties)
        Dim datagrid_cell_row As Integer
        Dim datagrid_cell_column As Integer
        Dim FanCycleState As FanCycleState

        Dim OperationFailed As Boolean = False
        Dim DeviceId As Integer
        datagrid_cell_row = GridData.EditedCellRow
        datagrid_cell_column = GridData.EditedCellColumn
        Try
            ' The action lists are cleared first, so a click outside device columns leaves nothing
            ' for the upper level to update.
            If m_objTableGridEventListObject(0).ActionColumns IsNot Nothing Then m_objTableGridEventListObject(0).ActionColumns.Clear()
            If m_objTableGridEventListObject(0).ActionRows IsNot Nothing Then m_objTableGridEventListObject(0).ActionRows.Clear()
            If m_objTableGridEventListObject(0).ActionData IsNot Nothing Then DirectCast(m_objTableGridEventListObject(0).ActionData, List(Of Object)).Clear()

            If datagrid_cell_column >= START_EXH_COL Then
                ' Only device columns react, and their device IDs come from the column-to-device
                ' map.
                DeviceId = (m_listDevicesColumnsNumber(datagrid_cell_column))
                m_structLevelCompleteInfo = m_objListAllLevelsData(datagrid_cell_row)
                m_objListAllLevelsData.RemoveAt(datagrid_cell_row)
                ' OperationFailed marks that the level has been taken out of the list, so the
                ' Catch puts it back if a later step throws.
                OperationFailed = True
                FanCycleState = m_structLevelCompleteInfo(DeviceId)
                ' Steps the mode None, Continues, Cycle, Rotate, then back to None.
                FanCycleState += 1
                If FanCycleState > FanCycleState.Rotate Then FanCycleState = FanCycleState.None
                ' Setting through the indexer updates ControllerData, then SetLevelDevicesData
                ' recomputes capacity and chill from the new mode.
                m_structLevelCompleteInfo(DeviceId) = FanCycleState
                SetLevelDevicesData()
                m_objListAllLevelsData.Insert(datagrid_cell_row, m_structLevelCompleteInfo)
                ' Three parallel entries for the same row: the clicked cell gets the new image,
                ' and the capacity and chill cells get the recalculated values.
                m_objTableGridEventListObject(0).ActionColumns.AddRange({datagrid_cell_column, AIR_CAPACITY_COLUMN, WIND_CHILL_COLUMN})
                m_objTableGridEventListObject(0).ActionRows.AddRange({datagrid_cell_row, datagrid_cell_row, datagrid_cell_row})
                DirectCast(m_objTableGridEventListObject(0).ActionData, List(Of Object)).AddRange({PutImages(FanCycleState), _
                                                                                                    Fix(m_structLevelCompleteInfo.LevelTotalCapacity), _
                                                                                                    m_structLevelCompleteInfo.LevelChillRangeMin.ToString & "-" & m_structLevelCompleteInfo.LevelChillRangeMax.ToString})
            End If
        Catch ex As Exception
            If OperationFailed Then
                m_objListAllLevelsData.Insert(datagrid_cell_row, m_structLevelCompleteInfo)
            End If
            Utilities.WriteErrorToFile("LevelOfVentilation", "ChangeImages", 0, m_intTableCommandID, "RowIndex:" & datagrid_cell_row.ToString & ", ColumnIndex:" & datagrid_cell_column.ToString & vbCrLf & ex.ToString, 0, False, "", False)
        End Try
    End Sub
    ''' <summary>
    ''' The mode value indexes FanModeImages directly, so it relies on the icons having been loaded
    ''' in FanCycleState order.
    ''' </summary>
    Protected Function PutImages(ByVal FanMode As Byte) As DataGridViewImageCell
        Dim TempImList As New ImageList
        Dim MCell As New DataGridViewImageCell
        MCell.Value = FanModeImages.Images(FanMode)
        Return MCell
    End Function
    ''' <summary>
    ''' Calculates the wind chill rane value
    ''' </summary>
    ''' <param name="air_cap"></param>
    ''' <param name="chill"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function UpdateChillrange(ByVal air_cap As Single, ByVal chill As Integer) As Single
        ' Capacity per unit of house dimension, divided by 18.29 and by chill/1.25, minus 3.3333,
        ' divided by 1.8, then floored at 0. Capacity 500000, dimension 100, chill 28 gives
        ' 5000/18.29 = 273.37, /22.4 = 12.20, -3.33 = 8.87, /1.8 ≈ 4.93; capacity 100000 goes
        ' negative and returns 0. A zero dimension yields infinity, or NaN when capacity is also
        ' 0, since / is floating division.
        Dim var As Single = ((((air_cap / m_sngHouseDimention) / 18.29) / (chill / 1.25) - 3.3333) / 1.8)
        If var < 0 Then
            var = 0
        End If
        Return var
    End Function
    Protected Overrides Sub SetVentPanelProperties()
        ' One helper string per FanCycleState, keyed by member name, in the same order as the
        ' images; CapacityUnit 0 selects M3/h and any other value CFM.
        For state As FanCycleState = FanCycleState.None To FanCycleState.Rotate
            m_structVentPanelProperties.CycleHelperStrings.Add(Language("PP_FanWorkingMode_" & state.ToString))
        Next
        m_structVentPanelProperties.TunnelHelperString = Language("PP_TunnelLevel")
        m_structVentPanelProperties.CapacityHelperString = Language("PP_CapacityUnit") & ": "
        If CapacityUnit = 0 Then
            m_structVentPanelProperties.CapacityHelperString += "(M3/h)"
        Else
            m_structVentPanelProperties.CapacityHelperString += "(CFM)"
        End If
    End Sub
    ''' <summary>
    ''' Set all level properties.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub SetLevelDevicesData()

        ' Works on m_structLevelCompleteInfo, so the caller must point that field at the level
        ' first. Non-rotating fans add their own capacity. Rotating fans with nonzero capacity are
        ' counted and summed separately, and that sum is then replaced by one averaged,
        ' duty-scaled share.
        m_structLevelCompleteInfo.LevelContainsDevicesInRotateMode = False
        m_structLevelCompleteInfo.LevelTotalRotatesCapacity = 0

        m_structLevelCompleteInfo.LevelTotalCapacity = 0
        m_structLevelCompleteInfo.LevelTotalDeviceInRotateMode = 0
        Dim currentDeviceAirCap As Single
        Dim currentFanID As Integer
        For currentFanDeviceIndex As Integer = 0 To m_listIntDevicesID.Count - 1
            currentFanID = m_listIntDevicesID(currentFanDeviceIndex)
            Dim fanGroupName = m_objDevicesGroupsManager.GroupKeyName(currentFanID)
            Dim fanNumber = m_objDevicesGroupsManager.DeviceNumber(currentFanID)
            Dim cycleState = m_structLevelCompleteInfo(currentFanID)
            currentDeviceAirCap = CalculateDeviceAirCapacity(currentFanID)
            m_structLevelCompleteInfo.LevelTotalCapacity += currentDeviceAirCap
            If cycleState = FanCycleState.Rotate AndAlso CInt(m_objProgramSetup.FanCapacity(currentFanID)) <> 0 Then
                m_structLevelCompleteInfo.LevelContainsDevicesInRotateMode = True
                m_structLevelCompleteInfo.LevelTotalRotatesCapacity += CInt(m_objProgramSetup.FanCapacity(currentFanID))
                m_structLevelCompleteInfo.LevelTotalDeviceInRotateMode += 1
            End If
        Next 'Device as Fan
        ' Example: rotating fans of 10000 and 20000 with on 60 s, off 240 s and no cycle time give
        ' an average of 15000 × 60/300 = 3000, which is added to the level total.
        If m_structLevelCompleteInfo.LevelContainsDevicesInRotateMode Then
            SetLevelTotalCapacityForRotate(m_structLevelCompleteInfo)
            m_structLevelCompleteInfo.LevelTotalCapacity += m_structLevelCompleteInfo.LevelTotalRotatesCapacity
        End If
        ' The chill range is set only for tunnel levels, and other levels keep their values (0 on
        ' a new level). Capacity goes through CapacityToTransmit before the formula, and the
        ' result through DiffToView.
        If m_structLevelCompleteInfo.IsTunnelLevel Then
            m_structLevelCompleteInfo.LevelChillRangeMin = DiffToView(UpdateChillrange(CapacityToTransmit(m_structLevelCompleteInfo.LevelTotalCapacity), MIN_CHILL))
            m_structLevelCompleteInfo.LevelChillRangeMax = DiffToView(UpdateChillrange(CapacityToTransmit(m_structLevelCompleteInfo.LevelTotalCapacity), MAX_CHILL))
        End If
    End Sub
    ''' <summary>
    ''' Calculates and set the total capacity for rotate devices
    ''' </summary>
    ''' <param name="LevelCompleteInfo"></param>
    ''' <remarks></remarks>
    Protected Sub SetLevelTotalCapacityForRotate(ByRef LevelCompleteInfo)
        ' The parameter is untyped, so it is Object and late bound. It is only called when at
        ' least one fan rotates, which keeps the divisor above 0. The duty fraction is on/(on+off)
        ' with no cycle time and on/cycle time otherwise; on+off of 0 gives 0.
        Dim devicesRotateCapacity As Single
        devicesRotateCapacity = (LevelCompleteInfo.LevelTotalRotatesCapacity / LevelCompleteInfo.LevelTotalDeviceInRotateMode)
        Dim rotate As Single
        If m_intCycleTime = 0 Then
            If (LevelCompleteInfo.LevelOnSeconds + LevelCompleteInfo.LevelOffSeconds) <> 0 Then
                rotate = devicesRotateCapacity * (LevelCompleteInfo.LevelOnSeconds / (LevelCompleteInfo.LevelOnSeconds + LevelCompleteInfo.LevelOffSeconds))
            Else
                rotate = 0
            End If
        Else
            rotate = (devicesRotateCapacity * (LevelCompleteInfo.LevelOnSeconds / m_intCycleTime))
        End If
        LevelCompleteInfo.LevelTotalRotatesCapacity = rotate
    End Sub
    ''' <summary>
    ''' Calculates the single fan capacity
    ''' </summary>
    ''' <param name="DeviceID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function CalculateDeviceAirCapacity(ByVal DeviceID As Integer) As Integer

        ' Capacity from setup depends on the fan's mode in m_structLevelCompleteInfo: None gives
        ' 0, Continues the full value, Rotate 0 (added later), and Cycle the duty-scaled value.
        ' For example, 12000 with on 30 and off 90 and no cycle time gives 3000, and with a 300
        ' cycle time and on 30 it gives 1200.
        Dim deviceCapacity As Integer = CInt(m_objProgramSetup.FanCapacity(DeviceID))
        Select Case m_structLevelCompleteInfo(DeviceID)
            Case FanCycleState.None
                deviceCapacity = 0
            Case FanCycleState.Rotate
                Return 0 'Rotating capacity calculates after all devices sums are calculated
            Case FanCycleState.Continues
                Return deviceCapacity
            Case FanCycleState.Cycle
                If m_intCycleTime = 0 Then
                    If CShort(m_structLevelCompleteInfo.LevelOnSeconds + m_structLevelCompleteInfo.LevelOffSeconds) = 0 Then
                        deviceCapacity = 0
                    Else
                        deviceCapacity = CInt((deviceCapacity * (m_structLevelCompleteInfo.LevelOnSeconds / CShort(m_structLevelCompleteInfo.LevelOnSeconds + m_structLevelCompleteInfo.LevelOffSeconds))))
                    End If
                Else
                    deviceCapacity = CInt(deviceCapacity * (m_structLevelCompleteInfo.LevelOnSeconds / m_intCycleTime))
                End If

        End Select
        Return deviceCapacity
    End Function
    Private Function ByWeight() As Boolean
        ' Weight control hides the On and Off columns in SetRowsAndCols and skips them in the
        ' table copy methods.
        Return m_objProgramSetup.LevelControl = DalnoMex.LevelControl.BY_WEIGHT
    End Function
    ''' <summary>
    ''' Returns DEVICe_NOT_EXIST for unmapped columns, TUNNEL for fans in group "TunnelFan", and
    ''' EXHAUST for any other group.
    ''' </summary>
    Private Function DeviceIS(ByVal Column As Short) As Short
        If Not m_listDevicesColumnsNumber.ContainsKey(Column) Then
            Return DEVICe_NOT_EXIST
        End If
        Dim deviceID As Integer = m_listDevicesColumnsNumber(Column)
        Dim deviceGroup As String = m_objDevicesGroupsManager.GroupKeyName(deviceID)

        If deviceGroup = "TunnelFan" Then
            Return TUNNEL
        End If
        Return EXHAUST
    End Function
    Private Sub PaintDevicesColumns(ByRef dg_display As datagridDisplay)
        Try
            ' Every key here is a mapped column, so DeviceIS returns only 0 or 1 and can index
            ' DEVICE_COLUMN_COLOR directly.
            For col As Integer = 0 To m_listDevicesColumnsNumber.Count - 1
                Dim col_name As Short = m_listDevicesColumnsNumber.Keys(col)
                Dim deviceID As Integer = m_listDevicesColumnsNumber(col_name)
                Dim fanType = DeviceIS(col_name)
                dg_display.TheDataGrid.Columns(col_name).HeaderCell.Style.BackColor = DEVICE_COLUMN_COLOR(fanType)
            Next
        Catch ex As Exception
            Utilities.WriteErrorToFile("LevelsOfVentilation", "PaintDevicesColumns", m_intControllerID, m_intTableCommandID, "While Showing Tunnel Tunnels" & vbCrLf & ex.ToString, 0, False, "", False)
        End Try
    End Sub
#End Region

End Class
