' Shows and edits a controller's ventilation-level table: up to MAX_LEVEL_NEW levels, each with a
' temperature difference, on/off seconds and a working mode per exhaust or tunnel fan.
' CopyDataForReceive unpacks the controller buffer into one structLevelData per level and then
' fixes the grid layout through SetRowsAndCols. PrepareGridForDisplay and
' ConvertDataFromStructureToDataTable then build and fill the grid. Clicks on fan cells go through
' ChangeImages, edits through ValueValidation and UpdateStruct, and CopyDataForTransmitVer2 packs
' the levels back in the same byte order. Many methods share m_structLevelCompleteInfo as the
' "current level", so SetLevelDevicesData and CalculateDeviceAirCapacity act on whichever level
' was last assigned to it.
Imports DalnoMex
Imports System.Drawing
Imports System.Windows.Forms
Public Class LevelsOfVentilationNew
    Inherits cPlatinumProTable

    ''' <summary>
    ''' InsertPos of datagridTable.Item: the cell itself, no new row.
    ''' </summary>
    Private Enum DataGridPartOfRowIndex
        MainColumn = -1
    End Enum
    ''' <summary>
    ''' Upper bounds passed to ValidateOnOFF for the on and off columns. Both start at 0, so an on
    ''' value of 1000 or an off value of 10000 is rejected.
    ''' </summary>
    Private Const ON_MAX_VAL As Short = 999
    Private Const OFF_MAX_VAL As Short = 9999
    ''' <summary>
    ''' Chill arguments that UpdateChillrange receives when SetLevelDevicesData fills
    ''' LevelChillRangeMin and LevelChillRangeMax of a tunnel level.
    ''' </summary>
    Protected Const MIN_CHILL As Integer = 28
    Private Const MAX_CHILL As Integer = 49
    ''' <summary>
    ''' Fixed grid columns. Column 0 holds the level number. The device columns start at
    ''' START_EXH_COL, which SetRowsAndCols moves left when the on or off column is not shown.
    ''' </summary>
    Private Const DIFF_COLUMN As Byte = 1
    Private Const ON_COLUMN As Byte = 2
    Private Const OFF_COLUMN As Byte = 3
    ''' <summary>
    ''' Values returned by DeviceIS. EXHAUST and TUNNEL also index DEVICE_COLUMN_COLOR, so the two
    ''' must stay 0 and 1.
    ''' </summary>
    Private Const EXHAUST As Short = 0
    Private Const TUNNEL As Short = 1
    Private Const DEVICe_NOT_EXIST As Short = -1
    Private EXHAUST_COLOR As Color = Color.LightSeaGreen
    Private TUNNEL_COLOR As Color = Color.LightSalmon
    Private DEVICE_COLUMN_COLOR() As Color = {EXHAUST_COLOR, TUNNEL_COLOR}

    ''' <summary>
    ''' Columns that PrepareGridForDisplay gives a wider divider. They are the last column before
    ''' the devices, the last exhaust column and the last device column.
    ''' </summary>
    Private seperator1 As Integer
    Private seperator2 As Integer
    Private seperator3 As Integer

    ''' <summary>
    ''' Defaults for a grid that shows both the on and off columns. SetRowsAndCols shifts all three
    ''' once the received cycle time and level control are known.
    ''' </summary>
    Protected START_EXH_COL As Byte = 4
    Protected AIR_CAPACITY_COLUMN As Byte = 5
    Protected WIND_CHILL_COLUMN As Byte = 6
    Protected FanModeImages As New System.Windows.Forms.ImageList

    ''' <summary>
    ''' Working mode and variable percentage of one fan for one level. The constructor leaves the
    ''' mode None and the percentage 0.
    ''' </summary>
    Public Structure structFanCycleStateData
        Public DeviceID As Integer
        Public CycleState As FanCycleState
        Public VarPercentage As Byte
        Sub New(ByVal _DeviceID As Integer)
            DeviceID = _DeviceID
            CycleState = FanCycleState.None

        End Sub
    End Structure
    ''' <summary>
    ''' Per-level record that is exchanged with the controller. It holds one structFanCycleStateData
    ''' for each installed fan, in the order of the ID list it was built from.
    ''' </summary>
    Public Structure structControllerLevelData
        Public mFansCycleStateInfo() As structFanCycleStateData
        Public mLevelDiffTemperature As Single
        Public mLevelOnSeconds As Short
        Public mLevelOffSeconds As Short
        ''' <summary>
        ''' With IDs {7, 9, 12}, the array gets three entries, for fans 7, 9 and 12, all None. An
        ''' empty list gives an empty array.
        ''' </summary>
        Sub New(ByVal InstalledFansIDs As List(Of Integer))
            Dim CycleStateList As New List(Of structFanCycleStateData)
            Dim CycleState As structFanCycleStateData
            For Each fanDev In InstalledFansIDs
                CycleState = New structFanCycleStateData(fanDev)
                CycleStateList.Add(CycleState)
            Next
            mFansCycleStateInfo = CycleStateList.ToArray
        End Sub

        ''' <summary>
        ''' Finds the entry for FanDeviceID and rewrites its mode and percentage in place. A call
        ''' without VarPercentage resets that fan's percentage to 0.
        ''' </summary>
        Public Sub SetFanCycleState(ByVal FanDeviceID As Integer, ByVal CycleState As FanCycleState,
                               Optional ByVal VarPercentage As Byte = 0)
            ' Because the structure is a value type, tmp is only a copy. The change reaches the
            ' array only through the indexed writes on mFansCycleStateInfo below.
            Dim tmp As structFanCycleStateData = mFansCycleStateInfo.FirstOrDefault(Function(x) x.DeviceID = FanDeviceID)
            Dim Index As Short = FansCycleStateInfo.IndexOf(tmp)
            tmp.CycleState = CycleState
            mFansCycleStateInfo(Index).CycleState = CycleState
            mFansCycleStateInfo(Index).VarPercentage = VarPercentage
        End Sub
        ''' <summary>
        ''' Returns a new list each time. Changing its elements or the list itself leaves
        ''' mFansCycleStateInfo untouched, so writes must go through SetFanCycleState.
        ''' </summary>
        Public ReadOnly Property FansCycleStateInfo As List(Of structFanCycleStateData)
            Get
                Return (New List(Of structFanCycleStateData)(mFansCycleStateInfo))
            End Get
        End Property

    End Structure
    ''' <summary>
    ''' Reference wrapper around one level's controller data plus the values worked out for display.
    ''' ControllerData is a field, not a property, so the setters below change the stored structure
    ''' directly.
    ''' </summary>
    Protected Class structLevelData : Implements IDisposable
        Public ControllerData As structControllerLevelData
        Public Property LevelOnSeconds As Short
            Get
                Return ControllerData.mLevelOnSeconds
            End Get
            Set(value As Short)
                ControllerData.mLevelOnSeconds = value
            End Set
        End Property
        Public Property LevelOffSeconds As Short
            Get
                Return ControllerData.mLevelOffSeconds
            End Get
            Set(value As Short)
                ControllerData.mLevelOffSeconds = value
            End Set
        End Property
        Public Property LevelDiffTemperature As Single
            Get
                Return ControllerData.mLevelDiffTemperature
            End Get
            Set(value As Single)
                ControllerData.mLevelDiffTemperature = value
            End Set
        End Property
        ''' <summary>
        ''' Default indexed property. For an ID that has no entry, FirstOrDefault gives a default
        ''' structure, so the result is 0.
        ''' </summary>
        Default Public ReadOnly Property VarPercentage(ByVal DeviceID As Integer) As Byte
            Get
                Return ControllerData.FansCycleStateInfo.FirstOrDefault(Function(x) x.DeviceID = DeviceID).VarPercentage
            End Get
        End Property
        ''' <summary>
        ''' The getter gives None for an unknown ID. The setter keeps the fan's current
        ''' VarPercentage, because SetFanCycleState would otherwise reset it to 0.
        ''' </summary>
        Public Property DeviceCycleState(ByVal DeviceID As Integer) As FanCycleState
            Get
                Return ControllerData.FansCycleStateInfo.FirstOrDefault(Function(x) x.DeviceID = DeviceID).CycleState
            End Get
            Set(value As FanCycleState)
                ControllerData.SetFanCycleState(DeviceID, value, VarPercentage(DeviceID))
            End Set
        End Property


        ''' <summary>
        ''' Results filled by SetLevelDevicesData. They are not part of the transmitted data.
        ''' </summary>
        Public LevelContainsDevicesInRotateMode As Boolean
        Public LevelTotalRotatesCapacity As Single
        Public LevelTotalCapacity As Single
        Public LevelTotalDeviceInRotateMode As Integer
        Public LevelChillRangeMin As Single
        Public LevelChillRangeMax As Single
        Public IsTunnelLevel As Boolean
        ''' <summary>
        ''' 1-based level number, set on receive. CalculateDeviceAirCapacity uses it to choose this
        ''' level's pressure entry.
        ''' </summary>
        Public LevelNumber As Short
        Public MDTPressForLevel As Byte
        Sub New(ByVal DevicesExist As List(Of Integer))
            ControllerData = New structControllerLevelData(DevicesExist)
        End Sub
#Region "IDisposable Support"
        Private disposedValue As Boolean ' To detect redundant calls

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                    DisposeObject(ControllerData)

                End If

            End If
            Me.disposedValue = True
        End Sub

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class
    ''' <summary>
    ''' Fan working modes in the order a click steps through them. The numeric values 0 to 3 are
    ''' also the indexes into FanModeImages used by PutImages.
    ''' </summary>
    Public Enum FanCycleState As Byte
        None
        Continues
        Cycle
        Rotate
    End Enum
    ''' <summary>
    ''' All levels in row order. Row i of the grid always refers to item i, which is why edits
    ''' remove and reinsert an item at the same index.
    ''' </summary>
    Protected m_objListAllLevelsData As New List(Of structLevelData)
    Protected m_structLevelCompleteInfo As structLevelData
    Protected m_intCycleTime As Integer
    Protected m_sngHouseDimention As Single
    Protected m_tunnelTemp As Single
    ''' <summary>
    ''' Installed fan IDs: exhaust fans first, then tunnel fans. This order fixes the order of the
    ''' device columns and of the fan entries in each level.
    ''' </summary>
    Protected m_listIntDevicesID As New List(Of Integer)
    Protected m_objTableGridEventListObject As List(Of TableGridEventsHandlerDefinition)
    Private m_boolIsOffColumnDisplayed As Boolean = True

    ''' <summary>
    ''' Maps a grid column number to the fan device ID shown in that column. SetRowsAndCols fills
    ''' it.
    ''' </summary>
    Private m_listDevicesColumnsNumber As New SortedList(Of Short, Integer)

    ''' <summary>
    ''' Loads Vent1 to Vent4 from the skin folder as the images for the four fan modes. A file that
    ''' fails to load is skipped silently.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = True
        enable_send_to = True
        m_intRecordSize = 16
        For i As Short = 1 To 4
            Try
                FanModeImages.Images.Add(New Icon(DalnoMex.modConsts.SkinFolder & "\CommonIcons\Vent" & i.ToString & ".ico"))
            Catch ex As Exception
            End Try
        Next
        seperator1 = START_EXH_COL - 1
        m_boolShowVentPanel = True
        m_boolShowUpLabel = True
        m_intTableCommandID = 153
        m_intRecordSize = 2
    End Sub
    ''' <summary>
    ''' Registers one cell-click handler that calls ChangeImages. The column, row and data lists
    ''' here only seed the entry, because ChangeImages clears them and refills them on every click.
    ''' </summary>
    Public Overrides Sub RegisterForGridEvents(ByRef TableGridEventListObject As List(Of TableGridEventsHandlerDefinition))
        Dim GridEventHandler As New TableGridEventsHandlerDefinition
        GridEventHandler.GridEvent = DataGridViewEvents.CellClick
        GridEventHandler.EventHandler = Sub(GridData) ChangeImages(CType(GridData, GridProperties))
        GridEventHandler.PerformActionInUpperLevel = True
        GridEventHandler.ActionToPerform =
            ActionToPerformInUpperLevel.RaiseValuesChangedEvent
        GridEventHandler.ActionColumns =
            New List(Of Integer)(New Integer() {1})
        GridEventHandler.ActionRows =
            New List(Of Integer)(New Integer() {1})
        GridEventHandler.ActionData =
            New List(Of Object)(New Object() {1})
        ' Kept so that ChangeImages can later rewrite the action lists of the registered handler.
        m_objTableGridEventListObject = TableGridEventListObject
        TableGridEventListObject.Add(GridEventHandler)

    End Sub
    ''' <summary>
    ''' Fan count and the two related objects that InitializeTable picks out of _RelatedObjects by
    ''' runtime type name. The JalberaDrive and SpeedFanLevels objects are used late-bound in
    ''' CalculateDeviceAirCapacity.
    ''' </summary>
    Dim TotalFans As Integer
    Private m_objJalberaDrive As Object
    Private m_objSpeedFanLevels As Object
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Matches on the runtime type name only. An object of any other type is ignored, and a
        ' second object of the same type replaces the first.
        For ind As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(ind).GetType.Name
                Case "JalberaDrive"
                    m_objJalberaDrive = _RelatedObjects(ind)
                Case "SpeedFanLevels"
                    m_objSpeedFanLevels = _RelatedObjects(ind)
            End Select
        Next
        ' This must be set before any receive, because both the level loop and the total data size
        ' depend on it.
        MAX_LEVEL_NEW = 30

        m_structVentPanelProperties = New VentPanelProperties(0)
        m_structVentPanelProperties.ShowCycleHelpers.AddRange(New Boolean() {True, True, True, True})
        m_structVentPanelProperties.ShowCapacityHelper = True
        m_strUpperInfoLabelText = Language("PP_VentLevels_Msg")
        m_listIntDevicesID.Clear()
        m_objListAllLevelsData.Clear()
        ' Exhaust IDs are added before tunnel IDs. SetRowsAndCols and the separator columns rely
        ' on exhaust columns coming first.
        m_listIntDevicesID.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", TypeOfIO.Outputs, True))
        m_listIntDevicesID.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", TypeOfIO.Outputs, True))
        TotalFans = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.Outputs) +
            m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelFan", TypeOfIO.Outputs)
        SetVentPanelProperties()
        ' Builds a temporary level only so that sizeof can measure one ControllerData for the
        ' current fan count. With three header fields and 30 levels, the total is their sizes plus
        ' 30 times that record size.
        m_structLevelCompleteInfo = New structLevelData(m_listIntDevicesID)
        m_intTotalTableDataSize = Utilities.sizeof(m_intCycleTime) +
            Utilities.sizeof(m_sngHouseDimention) +
            Utilities.sizeof(m_tunnelTemp) +
            Utilities.sizeof(m_structLevelCompleteInfo.ControllerData) * MAX_LEVEL_NEW
        DisposeObject(m_structLevelCompleteInfo)


    End Sub
    ''' <summary>
    ''' Only table versions 2 and 66 are unpacked. For any other version the levels list and the
    ''' layout are left unchanged.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()
        Select Case Table_Version
            Case 2, 66
                CopyDataForReceiveVer2()
        End Select

    End Sub
    ''' <summary>
    ''' Reads the buffer in this fixed order: cycle time, house dimension, tunnel temperature, then
    ''' for each level the diff, on seconds and off seconds, followed by one device ID, mode and
    ''' percentage triple per installed fan. The read index runs 1-based from the start of conv_buf.
    ''' </summary>
    Protected Sub CopyDataForReceiveVer2()
        Dim LevelIndex As Integer
        Dim fanDeviceID As Integer
        Dim cycleState As FanCycleState
        Dim varPercentage As Byte
        Dim bufIndex As Integer = 1
        Try
            ElementConverterA(conv_buf, m_intCycleTime, DataDirection.Receive, bufIndex)
            ElementConverterA(conv_buf, m_sngHouseDimention, DataDirection.Receive, bufIndex)
            ElementConverterA(conv_buf, m_tunnelTemp, DataDirection.Receive, bufIndex)
            ' Each level gets a fresh record. The shared current-level field points to it while
            ' SetLevelDevicesData computes its totals, and the record is then appended.
            For LevelIndex = 1 To MAX_LEVEL_NEW
                m_structLevelCompleteInfo = New structLevelData(m_listIntDevicesID)
                m_structLevelCompleteInfo.LevelNumber = LevelIndex
                With m_structLevelCompleteInfo
                    ElementConverterA(conv_buf, .LevelDiffTemperature, DataDirection.Receive, bufIndex)
                    ElementConverterA(conv_buf, .LevelOnSeconds, DataDirection.Receive, bufIndex)
                    ElementConverterA(conv_buf, .LevelOffSeconds, DataDirection.Receive, bufIndex)

                End With
                ' The diff arrives in controller units and is converted to display units here.
                ' CopyDataForTransmitVer2 sends LevelDiffTemperature as it is, and UpdateStruct
                ' converts it back with DiffToTransmit.
                m_structLevelCompleteInfo.LevelDiffTemperature = DiffToView(m_structLevelCompleteInfo.LevelDiffTemperature)
                ' LevelIndex is 1-based. With FirstTunnelLevel 5, levels 5 to 30 are tunnel
                ' levels. With FirstTunnelLevel 0 no level is a tunnel level.
                m_structLevelCompleteInfo.IsTunnelLevel = CType(IIf(m_objProgramSetup.FirstTunnelLevel > 0 AndAlso LevelIndex >= m_objProgramSetup.FirstTunnelLevel, True, False), Boolean)
                ' One triple is read for each installed fan. The fan it applies to comes from the
                ' device ID inside the triple, not from its position in the loop.
                For fanInd As Integer = 0 To m_listIntDevicesID.Count - 1
                    ElementConverterA(conv_buf, fanDeviceID, DataDirection.Receive, bufIndex)
                    ElementConverterA(conv_buf, cycleState, DataDirection.Receive, bufIndex)
                    ElementConverterA(conv_buf, varPercentage, DataDirection.Receive, bufIndex)
                    Me.m_objDevicesGroupsManager.GroupKeyName(fanDeviceID)
                    m_structLevelCompleteInfo.ControllerData.SetFanCycleState(fanDeviceID, cycleState, varPercentage)
                Next
                ' This needs the mode, the on/off seconds and IsTunnelLevel already set on the
                ' current level, because the capacity and chill range are derived from them.
                SetLevelDevicesData()
                m_objListAllLevelsData.Add(m_structLevelCompleteInfo)
            Next
            ' This must come after the read, because the column layout depends on the received
            ' m_intCycleTime. A failure mid-read is logged, which leaves the levels read so far
            ' in the list and this call unrun.
            SetRowsAndCols()
        Catch ex As Exception
            DalnoMex.Utilities.WriteErrorToFile("LevelOfVentilation", "CopyDataForReceive", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", False)
        End Try

    End Sub
    Protected Overrides Sub CopyDataForTransmit()
        Select Case Table_Version
            Case 2, 66
                CopyDataForTransmitVer2()
        End Select

    End Sub
    ''' <summary>
    ''' Writes the same layout that CopyDataForReceiveVer2 reads. The header fields use
    ''' ElementConverterB and the level fields use ElementConverterA, walking m_objListAllLevelsData
    ''' in row order.
    ''' </summary>
    Protected Sub CopyDataForTransmitVer2()
        Dim bufIndex As Integer = 1
        Dim FanInfo As structFanCycleStateData
        Try
            ElementConverterB(m_intCycleTime, bufIndex)
            ElementConverterB(m_sngHouseDimention, bufIndex)
            ElementConverterB(m_tunnelTemp, bufIndex)
            For Each levelData In m_objListAllLevelsData
                With levelData
                    ElementConverterA(conv_buf, .LevelDiffTemperature,
                                      DataDirection.Transmit, bufIndex)
                    ElementConverterA(conv_buf, .LevelOnSeconds, DataDirection.Transmit, bufIndex)
                    ElementConverterA(conv_buf, .LevelOffSeconds, DataDirection.Transmit, bufIndex)


                End With
                ' Fans are written in array order, each with its own device ID, so the receiver
                ' can match them by ID.
                For FanIND As Integer = 0 To levelData.ControllerData.mFansCycleStateInfo.Count - 1

                    FanInfo = levelData.ControllerData.mFansCycleStateInfo(FanIND)

                    ElementConverterA(conv_buf, FanInfo.DeviceID, DataDirection.Transmit, bufIndex)
                    ElementConverterA(conv_buf, FanInfo.CycleState, DataDirection.Transmit, bufIndex)
                    ElementConverterA(conv_buf, FanInfo.VarPercentage, DataDirection.Transmit, bufIndex)
                Next
            Next
        Catch ex As Exception
            DalnoMex.Utilities.WriteErrorToFile("LevelOfVentilation", "CopyDataForTransmit", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", False)
        End Try

    End Sub
    ''' <summary>
    ''' Builds the display grid. It adds one column per fan plus the capacity and chill-range
    ''' columns, sets headers and formats, fills fan images and computed values per row, marks the
    ''' tunnel rows and paints the device columns.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim devexhnum As Integer
        Dim EXH_COLUMN_NUM As Integer = 1
        Dim TRN_COLUMN_NUM As Integer = 1

        dg_display.TheDataGrid.Visible = False
        ' With five fans, fansNum is 5 + 1 + 1 - 1 = 6. AddImageAndCalculatedDataCellsToGrid loops
        ' 0 to 6 inclusive and adds seven columns: five device columns plus capacity and chill
        ' range.
        Dim fansNum As Integer = m_listIntDevicesID.Count + TRN_COLUMN_NUM + EXH_COLUMN_NUM - 1
        AddImageAndCalculatedDataCellsToGrid(dg_display, fansNum)
        dg_display.TheDataGrid.Refresh()
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(AIR_CAPACITY_COLUMN).ReadOnly = True
        dg_display.TheDataGrid.Columns(WIND_CHILL_COLUMN).ReadOnly = True

        ' Centers every column between the level number and the first device column, whichever of
        ' diff, on and off are present.
        For i As Integer = 1 To START_EXH_COL - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next

        dg_display.ColumnFormat(DIFF_COLUMN) = "{0:0.0}"

        ' REG_OFF_UP is set for each input column with the value given here: "55.5" for the diff,
        ' and ON_MAX_VAL and OFF_MAX_VAL for on and off.
        dg_display.ColumnSpecialPresentation(DIFF_COLUMN, "55.5") = Column_Special_Presentation.REG_OFF_UP
        dg_display.ColumnSpecialPresentation(ON_COLUMN, ON_MAX_VAL.ToString) = Column_Special_Presentation.REG_OFF_UP
        dg_display.ColumnSpecialPresentation(OFF_COLUMN, OFF_MAX_VAL.ToString) = Column_Special_Presentation.REG_OFF_UP

        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Level")

        dg_display.TheDataGrid.Columns(DIFF_COLUMN).HeaderText = Language("PP_P_Venets_Levels2")
        dg_display.TheDataGrid.Columns(0).Frozen = True
        dg_display.TheDataGrid.Columns(1).Frozen = True

        ' In weight-based level control the on and off columns are not labeled. SetRowsAndCols has
        ' already removed them from the layout.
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
        ' devexhnum walks the device columns from START_EXH_COL. m_listDevicesColumnsNumber turns
        ' each column into the device ID whose mode is drawn there.
        devexhnum = START_EXH_COL
        Dim DeviceNumber As Integer
        For DevInd As Integer = 0 To m_listIntDevicesID.Count - 1
            DeviceNumber = m_listDevicesColumnsNumber(devexhnum)
            Dim resx As String = Language("LevelOfVent_E")
            If DeviceIS(devexhnum) = TUNNEL Then
                resx = Language("LevelOfVent_T")
            End If
            dg_display.TheDataGrid.Columns(devexhnum).HeaderText = resx & CStr(m_objDevicesGroupsManager.DeviceNumber(DeviceNumber))
            dg_display.ColumnAlignment(devexhnum) = DataGridViewContentAlignment.MiddleCenter
            ' This runs for every device column and rewrites the capacity, chill-range and
            ' row-header cells each time. The final values are the same for each pass.
            For i As Integer = 0 To m_intTableTotalRows - 1
                m_structLevelCompleteInfo = m_objListAllLevelsData.Item(i)
                dg_display.TheDataGrid.Rows(i).Cells(devexhnum) =
                        PutImages(m_structLevelCompleteInfo.DeviceCycleState(DeviceNumber))
                dg_display.TheDataGrid.Rows(i).Cells(AIR_CAPACITY_COLUMN).Value = Fix(m_structLevelCompleteInfo.LevelTotalCapacity)
                dg_display.TheDataGrid.Rows(i).Cells(WIND_CHILL_COLUMN).Value =
                    m_structLevelCompleteInfo.LevelChillRangeMin.ToString & "-" & m_structLevelCompleteInfo.LevelChillRangeMax.ToString
                ' When a tunnel level is set, tunnel rows get a salmon header and the others a
                ' sea-green one, matching the device column colors.
                If m_objProgramSetup.FirstTunnelLevel > 0 Then
                    m_structVentPanelProperties.ShowTunnelHelper = True
                    If m_structLevelCompleteInfo.IsTunnelLevel Then
                        dg_display.TheDataGrid.Rows(i).HeaderCell.Style.BackColor = Color.LightSalmon
                    Else
                        dg_display.TheDataGrid.Rows(i).HeaderCell.Style.BackColor = Color.LightSeaGreen
                    End If

                End If
            Next
            devexhnum += 1
        Next
        ' The row at FirstTunnelLevel - 1 is the first tunnel level. Depending on
        ' m_intMemoryVersion, its diff cell shows dashes (1 to 9) or the tunnel temperature (10
        ' and above).
        If m_objProgramSetup.FirstTunnelLevel > 0 Then
            Select Case m_intMemoryVersion
                Case 1 To 9

                    dg_display.TheDataGrid.Rows(m_objProgramSetup.FirstTunnelLevel - 1).Cells(1).Value = "-----"
                Case 10 To 19

                    dg_display.TheDataGrid.Rows(m_objProgramSetup.FirstTunnelLevel - 1).Cells(1).Value = TempToView(m_tunnelTemp, False)
                Case Else
                    dg_display.TheDataGrid.Rows(m_objProgramSetup.FirstTunnelLevel - 1).Cells(1).Value = TempToView(m_tunnelTemp, False)
                    ' From memory version 20 on, the later tunnel rows show dashes when chill is
                    ' enabled and their diff otherwise.
                    For CellLine As Integer = m_objProgramSetup.FirstTunnelLevel To m_intTableTotalRows - 1
                        If m_objProgramSetup.EnableChill Then
                            dg_display.TheDataGrid.Rows(CellLine).Cells(1).Value = "-----"
                        Else
                            dg_display.TheDataGrid.Rows(CellLine).Cells(1).Value = m_objListAllLevelsData(CellLine).LevelDiffTemperature
                        End If
                    Next
            End Select
        Else
            ' This branch runs when FirstTunnelLevel is not positive, so the loop starts at that
            ' value and covers every row. Each diff cell shows dashes when chill is enabled and
            ' the level diff otherwise.
            For CellLine As Integer = m_objProgramSetup.FirstTunnelLevel To m_intTableTotalRows - 1
                If m_objProgramSetup.EnableChill Then
                    dg_display.TheDataGrid.Rows(CellLine).Cells(1).Value = "-----"
                Else
                    dg_display.TheDataGrid.Rows(CellLine).Cells(1).Value = m_objListAllLevelsData(CellLine).LevelDiffTemperature
                End If
            Next
        End If
        dg_display.ColumnFormat(1) = "{0:0.0}"
        dg_display.TheDataGrid.Visible = True
        ' Headers are colored by device type. The dividers below split the parameter columns from
        ' the fans and the exhaust fans from the tunnel fans.
        PaintDevicesColumns(dg_display)
        dg_display.TheDataGrid.Columns(seperator1).DividerWidth = 4
        ' The exhaust/tunnel and end-of-devices dividers are only drawn when the first device
        ' column holds an exhaust fan.
        If DeviceIS(START_EXH_COL) = EXHAUST Then
            dg_display.TheDataGrid.Columns(seperator2).DividerWidth = 4
            dg_display.TheDataGrid.Columns(seperator3).DividerWidth = 4
        End If

        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()

    End Sub
    ''' <summary>
    ''' Fixes the column layout from the received data. With the defaults, ByWeight drops the on and
    ''' off columns (devices start at 2), and a positive cycle time drops only the off column
    ''' (devices start at 3).
    ''' </summary>
    Private Sub SetRowsAndCols()
        Dim CalcStartColIndex As Short
        Dim ColumnIND As Integer
        m_intTableTotalRows = MAX_LEVEL_NEW
        m_intTableTotalColumns = 4
        ' ByWeight is checked first. In weight mode the cycle time is ignored and
        ' m_boolIsOffColumnDisplayed keeps its value.
        If ByWeight() Then
            m_intTableTotalColumns -= 2
            START_EXH_COL -= 2

        ElseIf m_intCycleTime > 0 Then
            m_boolIsOffColumnDisplayed = False
            m_intTableTotalColumns -= 1
            START_EXH_COL -= 1
        End If

        ' Example with START_EXH_COL 4, three exhaust fans and two tunnel fans: seperator1 = 3,
        ' seperator2 = 6 (the last exhaust column), seperator3 = 8 (the last device column),
        ' capacity column 9 and chill column 10.
        seperator1 = START_EXH_COL - 1
        seperator2 = seperator1 + m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.Outputs)
        seperator3 = START_EXH_COL + m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.Outputs) +
            m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelFan", TypeOfIO.Outputs) - 1

        AIR_CAPACITY_COLUMN = seperator3 + 1
        WIND_CHILL_COLUMN = AIR_CAPACITY_COLUMN + 1

        CalcStartColIndex = START_EXH_COL
        ' Device i of m_listIntDevicesID goes to column START_EXH_COL + i. With the example above,
        ' columns 4 to 8 map to the five fan IDs in list order.
        For ColumnIND = 0 To m_listIntDevicesID.Count - 1
            m_listDevicesColumnsNumber.Add(START_EXH_COL + ColumnIND, m_listIntDevicesID(ColumnIND))
        Next

    End Sub



    ''' <summary>
    ''' Puts the level number (1-based) in column 0 and the diff, on and off values in their
    ''' columns. It skips the on and off columns in the same cases where SetRowsAndCols removed
    ''' them.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim indx As Integer
        For indx = 0 To m_intTableTotalRows - 1
            Dim levelData As Object = m_objListAllLevelsData.Item(indx)
            dg_table.AddData(indx + 1, indx, 0)
            dg_table.AddData(levelData.LevelDiffTemperature, indx, DIFF_COLUMN)
            If Not ByWeight() Then
                dg_table.AddData(levelData.LevelOnSeconds, indx, ON_COLUMN)
                If m_boolIsOffColumnDisplayed Then
                    dg_table.AddData(levelData.LevelOffSeconds, indx, OFF_COLUMN)
                End If
            End If
        Next
        ' Takes a copy of the values just loaded. The validators use it to restore a cell after a
        ' rejected entry.
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Copies the edited grid values back into each level. Numeric diffs are converted with
    ''' DiffToTransmit, a DBNull off value keeps the old seconds, and the on value is assigned
    ''' without a check.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim indx As Integer
        For indx = 0 To m_intTableTotalRows - 1
            Dim levelRemoved As Boolean = False
            Try
                ' The level leaves the list while it is changed and goes back in at the same
                ' index. If anything throws, the catch puts it back before rethrowing, so the list
                ' keeps its length and row order.
                m_structLevelCompleteInfo = m_objListAllLevelsData.Item(indx)
                m_objListAllLevelsData.RemoveAt(indx)
                levelRemoved = True
                If IsNumeric(dg_table(indx, DIFF_COLUMN, DataGridPartOfRowIndex.MainColumn)) Then
                    m_structLevelCompleteInfo.LevelDiffTemperature = DiffToTransmit(dg_table(indx, DIFF_COLUMN, DataGridPartOfRowIndex.MainColumn))
                End If
                If Not ByWeight() Then
                    m_structLevelCompleteInfo.LevelOnSeconds = dg_table(indx, ON_COLUMN, DataGridPartOfRowIndex.MainColumn)
                    If m_boolIsOffColumnDisplayed Then
                        If dg_table(indx, OFF_COLUMN, DataGridPartOfRowIndex.MainColumn) IsNot DBNull.Value Then
                            m_structLevelCompleteInfo.LevelOffSeconds = dg_table(indx, OFF_COLUMN, DataGridPartOfRowIndex.MainColumn)
                        End If
                    End If
                End If

                m_objListAllLevelsData.Insert(indx, m_structLevelCompleteInfo)
            Catch ex As Exception
                If levelRemoved Then m_objListAllLevelsData.Insert(indx, m_structLevelCompleteInfo)
                Throw
            End Try

        Next
    End Sub



    ''' <summary>
    ''' Only the diff, on and off columns are checked. A failure in GeneralValidationOK stops here,
    ''' and any exception is shown in a message box instead of being passed on.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim value As Object
        Dim min_val As Object = 0
        Dim max_val As Object = 0

        value = dg_table(row_num, col_num, DataGridPartOfRowIndex.MainColumn)
        If New Short() {DIFF_COLUMN, ON_COLUMN, OFF_COLUMN}.Contains(CShort(col_num)) Then
                Try
                    If Not GeneralValidationOK(row_num, col_num, dg_table) Then Exit Sub

                    Select Case col_num
                        Case DIFF_COLUMN
                            ValidateDIFF(row_num, col_num, dg_table)
                            Exit Sub
                        Case ON_COLUMN, OFF_COLUMN
                            max_val = ON_MAX_VAL
                            If col_num = OFF_COLUMN Then max_val = OFF_MAX_VAL

                            ValidateOnOFF(row_num, col_num, dg_table, max_val)
                            ' A valid on value is also written into the level at once, because
                            ' capacity calculations read LevelOnSeconds. Off edits only reach the
                            ' level through UpdateStruct.
                            If col_num = ON_COLUMN Then
                                m_objListAllLevelsData.Item(row_num).LevelOnSeconds = dg_table(row_num, col_num, DataGridPartOfRowIndex.MainColumn)
                            End If
                    End Select
                Catch ex As Exception
                    MessageBox.Show(ex.Message, "VentilationLevels::ValueValidationVer1")
                End Try

        End If

    End Sub
    ''' <summary>
    ''' Accepts a diff between a lower bound and DiffToView(55.5). Within a group of levels the
    ''' lower bound is the highest diff above the row, so the diffs cannot fall as the level rises.
    ''' </summary>
    Private Sub ValidateDIFF(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_val As Object = 0
        Dim max_val As Object = 0
        Dim value As Object
        Dim indexLevel As Byte
        value = dg_table(row_num, col_num, DataGridPartOfRowIndex.MainColumn)

        ' Without tunnel levels, row 0 has a lower bound of 0 and every other row is bounded by
        ' the row directly above it. For example, row 3 with 1.5 in row 2 must be at least 1.5.
        If (m_objProgramSetup.FirstTunnelLevel = 0) Or row_num = 0 Then
            If row_num = 0 Then
                min_val = 0
            Else
                min_val = dg_table(row_num - 1, col_num, DataGridPartOfRowIndex.MainColumn)
            End If
        ElseIf row_num < m_objProgramSetup.FirstTunnelLevel - 1 Then '##first-level
            ' A non-tunnel row takes the largest diff among the rows above it. With rows 0 to 2
            ' holding 1.0, 2.5 and 2.0, row 3 must be at least 2.5.
            min_val = dg_table(0, col_num, DataGridPartOfRowIndex.MainColumn)
            For indexLevel = 1 To row_num - 1
                If min_val < dg_table(indexLevel, col_num, DataGridPartOfRowIndex.MainColumn) Then
                    min_val = dg_table(indexLevel, col_num, DataGridPartOfRowIndex.MainColumn)
                End If
            Next
        Else
            ' Tunnel rows start a new group. With FirstTunnelLevel 5, row 5 may go down to 0, and
            ' row 7 must be at least the larger of rows 5 and 6.
            If row_num = m_objProgramSetup.FirstTunnelLevel Then
                min_val = 0
            Else
                min_val = dg_table(m_objProgramSetup.FirstTunnelLevel, col_num, DataGridPartOfRowIndex.MainColumn)
                For indexLevel = m_objProgramSetup.FirstTunnelLevel + 1 To row_num - 1
                    If min_val < dg_table(indexLevel, col_num, DataGridPartOfRowIndex.MainColumn) Then
                        min_val = dg_table(indexLevel, col_num, DataGridPartOfRowIndex.MainColumn)
                    End If
                Next
            End If

        End If
        max_val = DiffToView(55.5)
        ' On success the value is stored with one decimal and copied to help_array. On failure the
        ' bounds are shown and the last accepted value is put back.
        If CheckMinMaxValue(value, min_val, max_val) Then
            dg_table(row_num, col_num, DataGridPartOfRowIndex.MainColumn) = String.Format("{0:0.0}", value)
            help_array(row_num, col_num) = dg_table(row_num, col_num, DataGridPartOfRowIndex.MainColumn)
        Else
            ShowMinMaxMsg(Language("PP_Message5"), min_val, max_val)
            dg_table(row_num, col_num, DataGridPartOfRowIndex.MainColumn) = String.Format("{0:0.0}", help_array(row_num, col_num))
        End If
    End Sub
    ''' <summary>
    ''' Same accept-or-restore flow as ValidateDIFF, with a fixed range from 0 to maxVal and
    ''' whole-number formatting.
    ''' </summary>
    Private Sub ValidateOnOFF(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable, ByVal maxVal As Object)
        Dim min_val As Object = 0

        Dim value As Object
        value = dg_table(row_num, col_num, DataGridPartOfRowIndex.MainColumn)
        If CheckMinMaxValue(value, min_val, maxVal) Then
            dg_table(row_num, col_num, DataGridPartOfRowIndex.MainColumn) = String.Format("{0:0}", value)
            help_array(row_num, col_num) = dg_table(row_num, col_num, DataGridPartOfRowIndex.MainColumn)
        Else
            ShowMinMaxMsg(Language("PP_Message5"), min_val, maxVal)
            dg_table(row_num, col_num, DataGridPartOfRowIndex.MainColumn) = String.Format("{0:0}", help_array(row_num, col_num))
        End If
    End Sub
    ''' <summary>
    ''' Appends NumberOfColumnToAdd + 1 columns, because the loop bound is inclusive. Each one also
    ''' raises m_intTableTotalColumns, so the column count follows the grid.
    ''' </summary>
    Protected Sub AddImageAndCalculatedDataCellsToGrid(ByRef dg_display As datagridDisplay, ByVal NumberOfColumnToAdd As Integer)
        Dim i As Integer
        Try
            For i = 0 To NumberOfColumnToAdd
                dg_display.TheDataGrid.Columns.Add(CStr(i + 4), CStr(i))
                m_intTableTotalColumns += 1
            Next
        Catch ex As Exception
            MessageBox.Show(ex.Message, "VentilationLevels::CreateNewGrid")
        End Try
    End Sub

    ''' <summary>
    ''' Moves a clicked fan cell to its next mode and recomputes that level's totals. The first
    ''' registered handler's action lists are then filled with three parallel entries, so the upper
    ''' level can update the image, capacity and chill-range cells of that row.
    ''' </summary>
    Protected Sub ChangeImages(ByVal GridData As GridProperties)
        Dim FanCycleMode As FanCycleState
        Dim cycle_device As Integer
        Dim cycle_relay_num As Integer
        Dim cycle_row_indx As Integer
        Dim cycle_col_indx As Integer
        Dim flagDataChanged As Boolean
        cycle_row_indx = GridData.EditedCellRow
        cycle_col_indx = GridData.EditedCellColumn
        flagDataChanged = False
        Try
            ' The lists are cleared on every click, so a click outside the device columns leaves
            ' them empty and nothing is sent upward.
            If m_objTableGridEventListObject(0).ActionColumns IsNot Nothing Then
                m_objTableGridEventListObject(0).ActionColumns.Clear()
            End If
            If m_objTableGridEventListObject(0).ActionRows IsNot Nothing Then
                m_objTableGridEventListObject(0).ActionRows.Clear()
            End If
            If m_objTableGridEventListObject(0).ActionData IsNot Nothing Then
                m_objTableGridEventListObject(0).ActionData.Clear()
            End If
            If cycle_col_indx >= START_EXH_COL Then
                cycle_relay_num = m_listDevicesColumnsNumber(cycle_col_indx)
                cycle_device = cycle_relay_num
                ' flagDataChanged marks that the level has been taken out of the list, so the
                ' catch can put it back at the same row.
                m_structLevelCompleteInfo = m_objListAllLevelsData.Item(cycle_row_indx)
                m_objListAllLevelsData.RemoveAt(cycle_row_indx)
                flagDataChanged = True
                FanCycleMode = m_structLevelCompleteInfo.DeviceCycleState(cycle_device)
                ' Steps through the modes None, Continues, Cycle, Rotate and back. Rotate (3) plus
                ' one is 4, which wraps to None.
                FanCycleMode += 1
                If CInt(FanCycleMode) > 3 Then
                    FanCycleMode = FanCycleState.None
                End If

                ' The setter keeps the fan's variable percentage. SetLevelDevicesData then reads
                ' the new mode from the shared current level.
                m_structLevelCompleteInfo.DeviceCycleState(cycle_device) = FanCycleMode
                SetLevelDevicesData()
                m_objListAllLevelsData.Insert(cycle_row_indx, m_structLevelCompleteInfo)
                ' Index k of the column, row and data lists describes one cell. The device cell
                ' gets the new image, and the capacity and chill cells get the recomputed text.
                m_objTableGridEventListObject(0).ActionColumns.AddRange(
                                New Integer() {cycle_col_indx, AIR_CAPACITY_COLUMN, WIND_CHILL_COLUMN})
                m_objTableGridEventListObject(0).ActionRows.AddRange(
                            New Integer() {cycle_row_indx, cycle_row_indx, cycle_row_indx})
                m_objTableGridEventListObject(0).ActionData.AddRange(
                            New Object() {PutImages(FanCycleMode), Fix(m_structLevelCompleteInfo.LevelTotalCapacity),
                            m_structLevelCompleteInfo.LevelChillRangeMin.ToString & "-" & m_structLevelCompleteInfo.LevelChillRangeMax.ToString})

            End If
        Catch ex As Exception
            If flagDataChanged Then _
                m_objListAllLevelsData.Insert(cycle_row_indx, m_structLevelCompleteInfo)
            DalnoMex.Utilities.WriteErrorToFile("LevelOfVentilation", "ChangeImages", 0, m_intTableCommandID, "RowIndex:" & cycle_row_indx.ToString & _
                                                     ", ColumnIndex:" & cycle_col_indx.ToString & vbNewLine & ex.ToString, 0, False, "", False)
        End Try


    End Sub


    ''' <summary>
    ''' Builds a new image cell for a mode value. The value indexes FanModeImages, whose images
    ''' follow the FanCycleState values 0 to 3.
    ''' </summary>
    Protected Function PutImages(ByVal FanMode As Byte) As DataGridViewImageCell
        Dim imglist As New ImageList
        Dim cell As New DataGridViewImageCell()
        cell.Value = FanModeImages.Images.Item(FanMode)
        Return cell
    End Function
    ''' <summary>
    ''' Computes a chill value from the capacity per house dimension and a chill argument, and
    ''' clamps negative results to 0.
    ''' </summary>
    Protected Function UpdateChillrange(ByVal air_cap As Single, ByVal chill As Integer) As Single
        Dim chillSec As Single
        ' The intermediate value is (air_cap / house) / 18.29 / (chill / 1.25). If it comes to 5,
        ' the result is (5 - 3.3333) / 1.8, about 0.93. Anything at or below 3.3333 ends as 0.
        chillSec = (((air_cap / m_sngHouseDimention) / 18.29 / (chill / 1.25) - 3.3333) / 1.8)

        If chillSec < 0 Then
            chillSec = 0
        End If
        Return chillSec
    End Function

    ''' <summary>
    ''' Number of levels, set in InitializeTable. It bounds the receive loop and the data size.
    ''' </summary>
    Private MAX_LEVEL_NEW As Byte
    ''' <summary>
    ''' Adds one helper string per fan mode, looked up as "PP_FanWorkingMode_" plus the mode name
    ''' (for example PP_FanWorkingMode_Cycle). It also builds the capacity label with an M3/h or CFM
    ''' suffix.
    ''' </summary>
    Protected Overrides Sub SetVentPanelProperties()
        For i As FanCycleState = FanCycleState.None To FanCycleState.Rotate
            m_structVentPanelProperties.CycleHelperStrings.Add(Language("PP_FanWorkingMode_" & i.ToString))
        Next
        m_structVentPanelProperties.TunnelHelperString = Language("PP_TunnelLevel")
        m_structVentPanelProperties.CapacityHelperString = Language("PP_CapacityUnit") & ": "
        If CapacityUnit = CapcityUnits.M3H Then
            m_structVentPanelProperties.CapacityHelperString &= "(M3/h)"
        Else
            m_structVentPanelProperties.CapacityHelperString &= "(CFM)"
        End If

    End Sub
    Dim CheckRotate As Integer
    Dim RotateGotValue As Integer
    ''' <summary>
    ''' Recomputes the totals of m_structLevelCompleteInfo. Callers must point that field at the
    ''' level first, as CopyDataForReceiveVer2 and ChangeImages do.
    ''' </summary>
    Protected Sub SetLevelDevicesData()
        Dim sngFanAirCap As Single
        Dim rotateFix As Single = 0
        Dim FanCycleMode As FanCycleState
        Dim deviceNumber As Integer

        ' The totals are reset first, so repeated calls on one level do not pile up.
        m_structLevelCompleteInfo.LevelContainsDevicesInRotateMode = False
        m_structLevelCompleteInfo.LevelTotalRotatesCapacity = 0
        m_structLevelCompleteInfo.LevelTotalCapacity = 0
        m_structLevelCompleteInfo.LevelTotalDeviceInRotateMode = 0
        CheckRotate = 0
        For fanInd As Integer = 0 To m_listIntDevicesID.Count - 1
            deviceNumber = m_listIntDevicesID(fanInd)
            m_objDevicesGroupsManager.GroupKeyName(deviceNumber)
            m_objDevicesGroupsManager.DeviceNumber(deviceNumber)
            FanCycleMode = m_structLevelCompleteInfo.DeviceCycleState(deviceNumber)
            ' A fan in None contributes nothing and skips the capacity lookup.
            If FanCycleMode = FanCycleState.None Then
                sngFanAirCap = 0
                GoTo DeviceNotInOperation
            ElseIf FanCycleMode = FanCycleState.Rotate Then
                sngFanAirCap = CalculateDeviceAirCapacity(deviceNumber)
                If sngFanAirCap > 0 Then
                    m_structLevelCompleteInfo.LevelTotalDeviceInRotateMode += 1
                End If
            Else
                sngFanAirCap = CalculateDeviceAirCapacity(deviceNumber)
            End If
DeviceNotInOperation:
            ' Rotating fans with nonzero capacity are pooled and counted together as one fan's
            ' share. The Single capacity acts as a Boolean here: any nonzero value is True.
            If (FanCycleMode = FanCycleState.Rotate) And sngFanAirCap Then
                m_structLevelCompleteInfo.LevelContainsDevicesInRotateMode = True
                rotateFix += sngFanAirCap
            Else
                m_structLevelCompleteInfo.LevelTotalCapacity += sngFanAirCap
            End If
        Next
        ' The pooled rotate capacity is averaged over the rotating fans and truncated. For
        ' example, a continuous 1000 plus rotating 600 and 400 gives 1000 + Fix(1000 / 2) = 1500.
        If rotateFix > 0 Then
            rotateFix = Fix(rotateFix / m_structLevelCompleteInfo.LevelTotalDeviceInRotateMode)
            m_structLevelCompleteInfo.LevelTotalCapacity += rotateFix
        End If
        ' Only tunnel levels get a chill range, from the total converted with CapacityToTransmit.
        ' Other levels keep their current range values.
        If m_structLevelCompleteInfo.IsTunnelLevel Then
            m_structLevelCompleteInfo.LevelChillRangeMin = _
                        DiffToView(UpdateChillrange(CapacityToTransmit(m_structLevelCompleteInfo.LevelTotalCapacity), MIN_CHILL))
            m_structLevelCompleteInfo.LevelChillRangeMax = _
                        DiffToView(UpdateChillrange(CapacityToTransmit(m_structLevelCompleteInfo.LevelTotalCapacity), MAX_CHILL))
        End If
    End Sub
    ''' <summary>
    ''' Starts from the fan's configured capacity. Jalbera-drive and analog cards replace it with a
    ''' speed-dependent value, and the result is then scaled by the fan's mode on the current level.
    ''' </summary>
    Protected Function CalculateDeviceAirCapacity(ByVal DeviceID As Integer) As Integer
        Dim x As Short
        Dim CalculatedFanCapacity As Integer
        Dim sngFanAirCap As Integer
        Dim fanCycleMode As FanCycleState
        Dim cardType = m_objDevicesGroupsManager.GetDeviceCardType(DeviceID)
        CalculatedFanCapacity = CInt(m_objProgramSetup.FanCapacity(DeviceID))
        ' For a Jalbera-drive fan, the fan type comes from the drive entry whose FanDev matches,
        ' and the pressure comes from this level's PressureList entry. That entry's text from
        ' index 2, two characters long, is appended to "e0_" to name the FAN_PRESSURE value.
        If cardType = CARD_KIND.JALBERA_DRIVE Then
            Dim varPercentage As Integer = m_structLevelCompleteInfo.VarPercentage(DeviceID)
            Dim MD_Calc As New JalberaDriveFanAirCapCalc
            For i As Integer = 0 To m_objJalberaDrive.JalberaDriveList.Count - 1
                If DeviceID = m_objJalberaDrive.JalberaDriveList(i).FanDev Then x = m_objJalberaDrive.JalberaDriveList(i).FanType
            Next
            Dim SpeedLevelEntry = m_objSpeedFanLevels.PressureList()
            Dim SpeedLevelValue = m_objSpeedFanLevels.FansCodeList()
            Dim PressureValue As FAN_PRESSURE = [Enum].Parse(GetType(FAN_PRESSURE), "e0_" & SpeedLevelEntry(m_structLevelCompleteInfo.LevelNumber - 1).ToString.Substring(2, 2))
            CalculatedFanCapacity = MD_Calc.GetFanProfile_CFM(x, PressureValue, varPercentage, m_objProgramSetup.CapacityUnit)
        End If
        ' An analog card scales the configured capacity by the level's variable percentage. For
        ' example, 10000 at 55 gives 5500.
        If cardType = CARD_KIND.ANALOG_CONTROL_CARD Then
            CalculatedFanCapacity = CInt(m_objProgramSetup.FanCapacity(DeviceID))
            Dim variableVal As Integer = m_structLevelCompleteInfo.VarPercentage(DeviceID)
            CalculatedFanCapacity = CInt(CInt(CalculatedFanCapacity) * (variableVal / 100))
        End If
        ' None gives 0 and Continues returns the full value. Rotate and Cycle both scale by the on
        ' share, using on / (on + off) when the cycle time is 0 and on / cycle time otherwise.
        fanCycleMode = m_structLevelCompleteInfo.DeviceCycleState(DeviceID)
        Select Case fanCycleMode
            Case FanCycleState.None
                CalculatedFanCapacity = 0

            Case FanCycleState.Rotate
                ' With no cycle time, on 30 and off 90 give 30 / 120 = 0.25 of the capacity, and
                ' on plus off equal to 0 gives 0. With a cycle time of 240, on 60 also gives 0.25.
                If m_intCycleTime = 0 Then
                    If CShort(m_structLevelCompleteInfo.LevelOnSeconds + m_structLevelCompleteInfo.LevelOffSeconds) = 0 Then
                        CalculatedFanCapacity = 0
                    Else
                        CalculatedFanCapacity = CInt(CalculatedFanCapacity * (CShort(m_structLevelCompleteInfo.LevelOnSeconds) / CShort(m_structLevelCompleteInfo.LevelOnSeconds + m_structLevelCompleteInfo.LevelOffSeconds)))
                    End If
                Else
                    CalculatedFanCapacity = CInt(CalculatedFanCapacity * (CShort(m_structLevelCompleteInfo.LevelOnSeconds) / m_intCycleTime))
                End If


            Case FanCycleState.Continues
                sngFanAirCap = CalculatedFanCapacity
                Return sngFanAirCap

            Case FanCycleState.Cycle
                If m_intCycleTime = 0 Then
                    If CShort(m_structLevelCompleteInfo.LevelOnSeconds + m_structLevelCompleteInfo.LevelOffSeconds) = 0 Then
                        CalculatedFanCapacity = 0
                    Else
                        CalculatedFanCapacity = CInt(CalculatedFanCapacity * (CShort(m_structLevelCompleteInfo.LevelOnSeconds) / CShort(m_structLevelCompleteInfo.LevelOnSeconds + m_structLevelCompleteInfo.LevelOffSeconds)))
                    End If

                Else
                    CalculatedFanCapacity = CInt(CalculatedFanCapacity * (CShort(m_structLevelCompleteInfo.LevelOnSeconds) / m_intCycleTime))
                End If

        End Select

        sngFanAirCap = CalculatedFanCapacity
        Return sngFanAirCap

    End Function
    ''' <summary>
    ''' True in weight-based PWM level control. There the on and off columns are left out of the
    ''' layout, the headers and the data exchange with the grid.
    ''' </summary>
    Private Function ByWeight() As Boolean
        Return (m_objProgramSetup.LevelControl = DalnoMex.LevelControl.Ventilation_by_Weight_PWM)
    End Function


    ''' <summary>
    ''' Classifies a grid column by the group of the device mapped to it. Columns with no device
    ''' give DEVICe_NOT_EXIST, and any group other than TunnelFan counts as exhaust.
    ''' </summary>
    Private Function DeviceIS(ByVal Column As Short) As Short
        Dim devNum As Integer
        If Not m_listDevicesColumnsNumber.ContainsKey(Column) Then Return DEVICe_NOT_EXIST
        devNum = m_listDevicesColumnsNumber(Column)
        If m_objDevicesGroupsManager.GroupKeyName(devNum) = "TunnelFan" Then
            Return TUNNEL
        Else
            Return EXHAUST
        End If
    End Function
    ''' <summary>
    ''' Colors each device column header from DEVICE_COLUMN_COLOR, picked by DeviceIS. Errors are
    ''' logged and not shown.
    ''' </summary>
    Private Sub PaintDevicesColumns(ByRef dg_display As datagridDisplay)
        Try
            Dim deviceNum As Integer
            Dim deviceColumn As Short
            Dim deviceIndex As Short
            For i As Integer = 0 To m_listDevicesColumnsNumber.Count - 1
                deviceColumn = m_listDevicesColumnsNumber.Keys(i)
                deviceNum = m_listDevicesColumnsNumber(deviceColumn)
                deviceIndex = DeviceIS(deviceColumn)
                dg_display.TheDataGrid.Columns(deviceColumn).HeaderCell.Style.BackColor = DEVICE_COLUMN_COLOR(deviceIndex)


            Next

        Catch ex As Exception
            WriteErrorToFile("LevelsOfVentilationNew", "PaintDevicesColumns", m_intControllerID, m_intTableCommandID, "While Showing Tunnel Tunnels" & vbCrLf & ex.ToString, 0, False, "", False)
        End Try
    End Sub
End Class
