' Holds, for each of 30 ventilation levels, a per-fan setting for every stir fan, and shows it in
' a grid. Records read as speed percentages get a whole-number column each, and the rest get an
' icon column showing their working mode. CopyDataForReceive unpacks controller records into
' StirDeviceDataStruct objects kept in a SortedList keyed by grid column (1, 2, ...), and
' CopyDataForTransmit writes the same objects back in key order. InitializeTable must run first,
' since it fixes how many records are read and where the icon columns begin. Speed edits arrive
' through ValueValidation, and clicks on icon cells go through the CellValueChanged handler from
' RegisterForGridEvents.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports DalnoMex

Public Class StirFanLevels
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Mode values 0 to 3 double as indexes into FanModeImages and into the cycle helper strings,
    ''' so their order must match the icon files and SetVentPanelProperties.
    ''' </summary>
    Protected Enum StirFanWorkingMode

        None
        Cycle
        CycleOn
        CycleOff
    End Enum

    ''' <summary>
    ''' Chooses which of the two per-level lists a StirDeviceDataStruct fills.
    ''' </summary>
    Private Enum StirDataType As Byte

        None
        FanMode
        SpeedPrecent
    End Enum

    ''' <summary>
    ''' One controller record: a device code plus 30 per-level bytes, held either as speed
    ''' percentages or as working modes by the data type given at construction; the type never
    ''' changes afterwards, so only one of the two lists is ever filled for an object.
    ''' </summary>
    Private Class StirDeviceDataStruct

        Private mDevice As UInteger

        Private mFanModePerLevel As List(Of StirFanWorkingMode)
        Private mFanValuePerLevel As List(Of Byte)
        Private mIsVariableDevice As Boolean
        Private mDeviceName As String
        Private mStirFanDataType As StirDataType

        Public Sub New(ByVal Device As UInteger, ByVal Name As String, ByVal StirDataType As StirDataType, ByVal IoType As DeviceIOType)

            mDeviceName = Name
            mDevice = Device

            mFanModePerLevel = New List(Of StirFanWorkingMode)
            mFanValuePerLevel = New List(Of Byte)
            mIsVariableDevice = False

            If IoType = DeviceIOType.IO_TYPE_AI Then

                mIsVariableDevice = True

            End If

            mStirFanDataType = StirDataType

        End Sub

        ''' <summary>
        ''' The getter reads the speed list when it has any entries and otherwise the mode list,
        ''' which works because each object fills only one. The setter appends while its list has
        ''' fewer than 30 entries and ignores ForLevel until then, so the 30 writes made during
        ''' receive land on levels 0 to 29 in order; once full, it overwrites the entry at ForLevel.
        ''' Reading a level the list does not yet hold throws.
        ''' </summary>
        Public Property Data(Optional ByVal ForLevel As Byte = 0) As Byte

            Get

                If mFanValuePerLevel.Count > 0 Then

                    Return mFanValuePerLevel.Item(ForLevel)

                Else

                    Return CByte(mFanModePerLevel.Item(ForLevel))

                End If

            End Get

            Set(ByVal value As Byte)

                If Me.mStirFanDataType = StirDataType.SpeedPrecent Then

                    If mFanValuePerLevel.Count < 30 Then

                        Me.mFanValuePerLevel.Add(value)

                    Else

                        Me.mFanValuePerLevel.Item(ForLevel) = value

                    End If

                Else

                    If mFanModePerLevel.Count < 30 Then

                        Me.mFanModePerLevel.Add(CType(value, StirFanWorkingMode))

                    Else

                        Me.mFanModePerLevel.Item(ForLevel) = CType(value, StirFanWorkingMode)

                    End If

                End If

            End Set

        End Property

        Public Property Device() As UInteger

            Get

                Return mDevice

            End Get

            Set(ByVal value As UInteger)

                mDevice = value

            End Set

        End Property

        Public ReadOnly Property DeviceName() As String

            Get

                Return mDeviceName

            End Get

        End Property

        Public ReadOnly Property IsSpeedPercentDataDevice() As Boolean

            Get

                If Me.mStirFanDataType = StirDataType.SpeedPrecent Then

                    Return True

                Else

                    Return False

                End If

            End Get

        End Property

    End Class

    Private Const LEVEL_COLUMN_INDEX As Byte = 0
    Private Const LEVEL_COLUMN As Byte = 1


    ''' <summary>
    ''' Grid column where the icon columns start: the number of speed-percent records plus one; zero
    ''' means InitializeTable matched no table version.
    ''' </summary>
    Dim m_intFirstImagesColumnNumber As Integer

    Private m_structStirDeviceData As StirDeviceDataStruct
    Private m_structStirDeviceDataAnalog As StirDeviceDataStruct
    ''' <summary>
    ''' Key is the 1-based grid column the device is shown in; column 0 is the level number.
    ''' </summary>
    Private m_listStructStirDeviceData As New SortedList(Of Integer, StirDeviceDataStruct)
    ''' <summary>
    ''' Number of stir fan records to read.
    ''' </summary>
    Private m_intTotalStirFan As Byte
    ''' <summary>
    ''' How many of the leading records hold speed percentages rather than modes.
    ''' </summary>
    Private m_intTotalStirFanAnalog As Byte
    Dim FanModeImages As New ImageList
    ''' <summary>
    ''' Kept from RegisterForGridEvents so ChangeImages can rewrite the definition added there.
    ''' </summary>
    Dim m_objTableGridEventListObject As List(Of TableGridEventsHandlerDefinition)

    ''' <summary>
    ''' Field initializers run after MyBase.New and before the rest of the constructor, so these
    ''' icons exist when the constructor copies them into FanModeImages; icon i is shown for mode
    ''' value i.
    ''' </summary>
    Dim FanModeIcons() As System.Drawing.Icon =
                        {New System.Drawing.Icon(SkinFolder & "\CommonIcons\Vent1.ico"), _
                         New System.Drawing.Icon(SkinFolder & "\CommonIcons\Vent2.ico"), _
                         New System.Drawing.Icon(SkinFolder & "\CommonIcons\Vent3.ico"), _
                         New System.Drawing.Icon(SkinFolder & "\CommonIcons\Vent4.ico")}

    ''' <summary>
    ''' Next SortedList key to assign while receiving; reset to 1 on each receive.
    ''' </summary>
    Private m_intColumnCounter As Int16 = 1

    Public Sub New()
        MyBase.New()

        Dim intImageCount As Int16

        Me.m_intTableCommandID = 30

        Me._ShowColumnsHeader = True

        Me.m_boolReadTableSizeFromController = True

        Me.enable_send_to = True
        Me.m_boolShowUpLabel = False


        Me.m_intFirstImagesColumnNumber = 0


        ' Images are added in index order 0 to 3 so PutImages can index the list by mode byte.
        For intImageCount = 0 To 3

            Me.FanModeImages.Images.Add(FanModeIcons(intImageCount))

        Next intImageCount

    End Sub

    Public Overrides Sub RegisterForGridEvents(ByRef TableGridEventListObject As List(Of TableGridEventsHandlerDefinition))

        Dim TableGridEventObj As TableGridEventsHandlerDefinition = New TableGridEventsHandlerDefinition

        TableGridEventObj.GridEvent = DataGridViewEvents.CellValueChanged
        ' The lambda lets the grid pass the edited cell's GridProperties on to ChangeImages.
        TableGridEventObj.EventHandler = Sub(e As Object) ChangeImages(CType(e, GridProperties))

        TableGridEventObj.PerformActionInUpperLevel = True

        TableGridEventObj.ActionToPerform = ActionToPerformInUpperLevel.ChangeImages
        ' Initial one-item lists (column 1, row 1, data 1); ChangeImages clears and refills them
        ' with the clicked cell and its new icon on each click.
        TableGridEventObj.ActionColumns = New List(Of Integer)(New Integer() {1})
        TableGridEventObj.ActionRows = New List(Of Integer)(New Integer() {1})
        TableGridEventObj.ActionData = New List(Of Object)(New Object() {1})

        ' ChangeImages writes to entry 0 of this list, so it relies on this definition being the
        ' first one in it.
        m_objTableGridEventListObject = TableGridEventListObject

        TableGridEventListObject.Add(TableGridEventObj)


    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, _
                                         Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)


        ' Each record is a device code followed by the 30 level bytes read in CopyDataForReceive.
        Me.m_intRecordSize = 34L

        ' Version 1 counts StirFan and VariableStirFan outputs together and treats the
        ' VariableStirFan outputs as the speed-percent records. Version 2 counts StirFan outputs
        ' and treats those on an analog card as speed-percent records. Example for version 2: 3
        ' StirFan outputs with 1 on an analog card give totals 3 and 1, and icon columns starting
        ' at column 2.
        Select Case MyBase.Table_Version

            Case 1

                Me.m_intTotalStirFan = CType(Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("StirFan", TypeOfIO.Output) + _
                     Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("VariableStirFan", TypeOfIO.Output), Byte)

                Me.m_intTotalStirFanAnalog = CType(Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("VariableStirFan", TypeOfIO.Output), Byte)


                Me.m_intFirstImagesColumnNumber = CType(Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("VariableStirFan", TypeOfIO.Output) + 1, Int16)


            Case 2

                Me.m_intTotalStirFan = CType(Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("StirFan", TypeOfIO.Output), Byte)

                Me.m_intTotalStirFanAnalog = CType(Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("StirFan", CARD_KIND.ANALOG_Card), Byte)


                Me.m_intFirstImagesColumnNumber = CType(Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("StirFan", CARD_KIND.ANALOG_Card) + 1, Int16)


        End Select

        ' The vent panel and its four mode captions are set up only when there is at least one
        ' stir fan; otherwise CopyDataForReceive may create the panel later.
        If (Me.m_intTotalStirFan > 0) Then

            Me.m_boolShowVentPanel = True
            Me.m_structVentPanelProperties = New VentPanelProperties(0)
            Me.SetVentPanelProperties()

        End If

        Me.m_strUpperInfoLabelText = Language.Item("PP_VentLevels_Msg")

    End Sub

    Protected Overrides Sub CopyDataForReceive()

        Dim j As Integer

        Dim uPData As UInteger = Nothing
        Dim d_in As Byte = Nothing
        Dim index_rel_to_start As Integer = 1
        Dim intMaxFanNumber As Short = Me.m_intTotalStirFan
        Dim enumStirDataType As StirDataType = StirDataType.SpeedPrecent


        ' From version 2 on, one extra record is read per analog-card fan: with 3 fans, 1 on an
        ' analog card, 4 records are read.
        If Me.m_enumTableVersion >= TableVersion.TABLE_VERSION_2 Then intMaxFanNumber = CType(Me.m_intTotalStirFan + Me.m_intTotalStirFanAnalog, Byte)

        ' Clearing and restarting the counter lets a repeated receive rebuild the keys from 1,
        ' where SortedList.Add would otherwise throw on a duplicate key.
        Me.m_listStructStirDeviceData.Clear()
        Me.m_intColumnCounter = 1

        Try

            For j = 1 To intMaxFanNumber Step 1

                Utilities.ElementConverterA(Me.conv_buf, uPData, DataDirection.FROM_CONTROLLER, index_rel_to_start)

                ' The first m_intTotalStirFanAnalog records are speed percentages; once j passes
                ' that count every later record is read as fan modes, since the type is never
                ' switched back within a receive.
                If j > m_intTotalStirFanAnalog Then enumStirDataType = StirDataType.FanMode


                ' The display name is the group name followed by the device number.
                Me.m_structStirDeviceData = New StirDeviceDataStruct(uPData, _
                                                                     Me.m_objDevicesGroupsManager.GroupNameForDisplay(uPData) & Me.m_objDevicesGroupsManager.DeviceNumber(uPData).ToString, _
                                                                     enumStirDataType, _
                                                                     Me.m_objDevicesGroupsManager.GroupIOType(uPData))

                ' Each record carries 30 level bytes; the setter appends them in level order while
                ' the list is short, so the index given here has no effect.
                For intCurrentLevel As Int16 = 1 To 30 Step 1
                    Utilities.ElementConverterA(Me.conv_buf, d_in, DataDirection.FROM_CONTROLLER, index_rel_to_start)
                    m_structStirDeviceData.Data(2) = d_in
                Next intCurrentLevel

                ' Records are keyed 1, 2, ... in controller order, which is the grid column they
                ' appear in.
                Me.m_listStructStirDeviceData.Add(Me.m_intColumnCounter, Me.m_structStirDeviceData)
                Me.m_intColumnCounter += 1S

            Next j


            ' Zero means InitializeTable matched neither table version, so the panel and the upper
            ' label are turned off.
            If Me.m_intFirstImagesColumnNumber = 0 Then

                Me.m_intFirstImagesColumnNumber = 0

                Me.m_boolShowVentPanel = False

                Me.m_boolShowUpLabel = False

            Else

                ' The panel is created here only if InitializeTable did not set it up.
                If Me.m_structVentPanelProperties.CycleHelperStrings Is Nothing Then

                    Me.m_structVentPanelProperties = New VentPanelProperties(0)
                    Me.m_structVentPanelProperties.ShowCapacityHelper = False

                End If

                ' One visibility flag per mode caption added in SetVentPanelProperties.
                Me.m_structVentPanelProperties.ShowCycleHelpers.AddRange(New Boolean() {True, True, True, True})
                Me.m_boolShowVentPanel = True
                Me.m_boolShowUpLabel = True

            End If

        Catch ex As Exception

            ' Rethrows so the caller sees receive failures.
            Throw

        End Try

    End Sub

    Protected Overrides Sub CopyDataForTransmit()

        Dim j As Integer

        Dim index_rel_to_start As Integer = 1
        Dim uPData As Integer

        Try

            ' Writes every record back in key order (column 1 first), 30 level bytes each, in the
            ' layout CopyDataForReceive reads.
            For j = 1 To Me.m_listStructStirDeviceData.Count Step 1

                m_structStirDeviceData = m_listStructStirDeviceData.Item(j)

                Utilities.ElementConverterB(uPData, index_rel_to_start)

                For i As Int16 = 0 To 29 Step 1

                    ' Data returns from the speed or the mode list, whichever the record holds.
                    Utilities.ElementConverterA(Me.conv_buf, m_structStirDeviceData.Data(CByte(i)), DataDirection.TO_CONTROLLER, index_rel_to_start)

                Next i

            Next j

        Catch ex As Exception

            Throw

        End Try

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        Dim m As Byte

        Dim intTotalDevices As Integer = Me.m_listStructStirDeviceData.Count

        Try

            ' The grid stays hidden while columns and cells are rebuilt and is shown again only
            ' when the whole build succeeds.
            dg_display.TheDataGrid.Visible = False

            ' Icon columns are appended before headers are set, because the loop below addresses
            ' columns up to the record count.
            Me.AddImageCellsToGrid(dg_display)

            dg_display.TheDataGrid.Refresh()

            dg_display.TheDataGrid.Columns(0).ReadOnly = True
            dg_display.TheDataGrid.Columns(0).Frozen = True
            ' the title of the first column

            dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_Level")
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter

            ' Column m shows the record with key m.
            For m = 1 To CType(intTotalDevices, Byte)

                m_structStirDeviceData = m_listStructStirDeviceData.Item(m)
                dg_display.TheDataGrid.Columns(m).HeaderText = m_structStirDeviceData.DeviceName

                dg_display.ColumnAlignment(m) = DataGridViewContentAlignment.MiddleCenter

                ' Speed columns show whole numbers and are frozen, so they stay in view when
                ' scrolling across the icon columns.
                If Me.m_structStirDeviceData.IsSpeedPercentDataDevice Then

                    dg_display.ColumnFormat(m) = "{0:0}"
                    dg_display.TheDataGrid.Columns(m).Frozen = True

                Else

                    ' A mode column whose device sits on an analog card gets a leading ~ in its
                    ' header.
                    If Me.m_objDevicesGroupsManager.GetDeviceCardType(m_structStirDeviceData.Device) = CARD_KIND.ANALOG_Card Then

                        dg_display.TheDataGrid.Columns(m).HeaderText = "~" & m_structStirDeviceData.DeviceName

                    End If

                    ' Each level's cell is replaced by an image cell built from that level's mode
                    ' byte.
                    For g As Integer = 0 To Me.m_intTableTotalRows - 1

                        dg_display.TheDataGrid.Rows(g).Cells(m) = PutImages(m_structStirDeviceData.Data(CByte(g)))

                    Next g

                End If

            Next m

            ' Levels from FirstTunnelLevel upward get a salmon row header; with FirstTunnelLevel
            ' 20 that is rows 19 to 29, levels 20 to 30.
            If Me.m_objProgramSetup.FirstTunnelLevel > 0 Then

                If Me.m_structVentPanelProperties.CycleHelperStrings Is Nothing Then

                    Me.m_structVentPanelProperties = New VentPanelProperties(0)
                    Me.m_structVentPanelProperties.ShowCapacityHelper = False

                End If

                Me.m_structVentPanelProperties.ShowTunnelHelper = True
                Me.m_boolShowVentPanel = True

                For intRowCounter As Int32 = 0 To Me.m_intTableTotalRows - 1

                    If (intRowCounter + 1) >= Me.m_objProgramSetup.FirstTunnelLevel Then

                        dg_display.TheDataGrid.Rows.Item(intRowCounter).HeaderCell.Style.BackColor = Color.LightSalmon

                    End If

                Next intRowCounter

            End If


            dg_display.TheDataGrid.Visible = True

            Return True

        Catch ex As Exception

            ' Any error is reported to the caller as False rather than thrown.
            Return False

        End Try

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        ' Thirty rows, one per level; the column count covers the level column and the speed
        ' columns, and AddImageCellsToGrid adds one per icon column.
        Me.m_intTableTotalRows = 30
        Me.m_intTableTotalColumns = Me.m_intFirstImagesColumnNumber

    End Sub

    Protected Function PutImages(ByVal FanMode As Byte) As DataGridViewImageCell

        Dim cell_img As DataGridViewImageCell
        Dim ImageList As New ImageList

        cell_img = New DataGridViewImageCell

        ' The mode byte indexes FanModeImages directly, so only 0 to 3 are valid; any other value
        ' makes the image collection throw.
        cell_img.Value = Me.FanModeImages.Images.Item(FanMode)

        Return cell_img

    End Function

    Protected Overrides Sub SetVentPanelProperties()

        ' Clearing first keeps repeated calls from duplicating the captions, which are added in
        ' StirFanWorkingMode order.
        Me.m_structVentPanelProperties.CycleHelperStrings.Clear()
        Me.m_structVentPanelProperties.TunnelHelperString = Language.Item("PP_TunnelLevel")
        Me.m_structVentPanelProperties.CycleHelperStrings.Add(Language.Item("PP_FanWorkingMode_None"))
        Me.m_structVentPanelProperties.CycleHelperStrings.Add(Language.Item("PP_FanWorkingMode_Continues"))
        Me.m_structVentPanelProperties.CycleHelperStrings.Add(Language.Item("PP_CycleOn"))
        Me.m_structVentPanelProperties.CycleHelperStrings.Add(Language.Item("PP_CycleOff"))


    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        Dim index_levels As Integer
        Dim indx_devices As Integer

        Try

            index_levels = 1
            ' Column 0 holds the level numbers 1 to 30.
            For j As Integer = 0 To 29 Step 1

                dg_table.AddData(index_levels, j, 0)
                index_levels = index_levels + 1

            Next j

            ' Only the speed columns go into the data table; mode columns are drawn as images in
            ' PrepareGridForDisplay. Example: 2 speed records give a first icon column of 3, so
            ' columns 1 and 2 are filled.
            For indx_devices = 1 To Me.m_intFirstImagesColumnNumber - 1 Step 1

                m_structStirDeviceData = m_listStructStirDeviceData.Item(indx_devices)

                For indx_levels As Integer = 0 To 29 Step 1

                    dg_table.AddData(CByte(m_structStirDeviceData.Data(CByte(indx_levels))), indx_levels, indx_devices)

                Next indx_levels

            Next indx_devices

            MyBase.UpdateHelpArray(dg_table)

        Catch ex As Exception

        End Try

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim byte_value As Byte = 0
        Dim bool_value As Boolean = 0
        Dim val As Object

        ' Column 0 is the level number, and mode columns are changed by ChangeImages, so only
        ' speed columns are checked here.
        If col_num <> 0 Then

            val = dg_table.Data(row_num, col_num)

            If Me.m_listStructStirDeviceData.Item(col_num).IsSpeedPercentDataDevice Then

                Try

                    ' An invalid percentage puts back the cell's previous value from help_array,
                    ' which is updated below after each accepted entry.
                    If Utilities.CheckPercentageValue(val) = False Then

                        dg_table.Data(row_num, col_num) = help_array(row_num, col_num)
                        Exit Sub

                    End If

                    dg_table.Data(row_num, col_num) = String.Format("{0:0}", val)

                    help_array(row_num, col_num) = dg_table.Data(row_num, col_num)
                    Me.m_structStirDeviceData = m_listStructStirDeviceData.Item(col_num)
                    m_listStructStirDeviceData.Remove(col_num)
                    ' CByte rounds a fractional entry to a whole number, e.g. 42.6 becomes 43.
                    m_structStirDeviceData.Data(CByte(row_num)) = CByte(val)
                    m_listStructStirDeviceData.Add(col_num, m_structStirDeviceData)

                Catch ex As Exception

                    ' Errors during validation are shown to the user rather than thrown.
                    MessageBox.Show(ex.Message, "VentilationLevels::ValueValidationVer1")

                End Try

            End If

        End If

    End Sub

    ''' <summary>
    ''' A click on a mode (icon) cell moves the fan of that column to its next working mode for the
    ''' clicked level (None, Cycle, CycleOn, CycleOff, then None again) and hands the new icon
    ''' to the upper level. Column m shows device m of m_listStructStirDeviceData.
    ''' </summary>
    Protected Sub ChangeImages(ByVal GridData As GridProperties)
        Dim row As Integer = GridData.EditedCellRow
        Dim col As Integer = GridData.EditedCellColumn
        Try
            ' Column 0 and rows outside the 30 levels are ignored.
            If col < 1 OrElse col >= m_listStructStirDeviceData.Count OrElse row < 0 OrElse row >= m_intTableTotalRows Then Exit Sub
            m_structStirDeviceData = m_listStructStirDeviceData.Item(col)
            If m_structStirDeviceData.IsSpeedPercentDataDevice Then Exit Sub
            ' Advances the mode by one; past CycleOff it wraps, e.g. CycleOff (3) becomes 4 and is
            ' reset to None (0).
            Dim mode As StirFanWorkingMode = CType(m_structStirDeviceData.Data(CByte(row)), StirFanWorkingMode) + 1
            If mode > StirFanWorkingMode.CycleOff Then mode = StirFanWorkingMode.None
            ' The mode list is full after receive, so this overwrites the clicked level.
            m_structStirDeviceData.Data(CByte(row)) = CByte(mode)
            ' Rewrites the shared event definition so the upper level places the new icon in just
            ' the clicked cell.
            With m_objTableGridEventListObject(0)
                .ActionColumns.Clear()
                .ActionRows.Clear()
                DirectCast(.ActionData, List(Of Object)).Clear()
                .ActionColumns.Add(col)
                .ActionRows.Add(row)
                DirectCast(.ActionData, List(Of Object)).Add(PutImages(CByte(mode)))
            End With
        Catch ex As Exception
            ' Errors are logged to file, not shown or rethrown.
            Utilities.WriteErrorToFile("StirFanLevels", "ChangeImages", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try
    End Sub

    Private Sub AddImageCellsToGrid(ByRef dg_display As datagridDisplay)

        Try

            ' Adds one column per StirFan output, named strifan plus its index, with the index as
            ' header until PrepareGridForDisplay sets the device name; each one also raises the
            ' column count.
            For i As Integer = 0 To Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("StirFan", TypeOfIO.Output) - 1 Step 1

                dg_display.TheDataGrid.Columns.Add("strifan" & i, i)

                Me.m_intTableTotalColumns += 1

            Next i

        Catch ex As Exception

            MessageBox.Show(ex.Message, "VentilationLevels::CreateNewGrid")

        End Try

    End Sub

End Class
