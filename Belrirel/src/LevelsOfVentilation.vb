Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports SolnoLio.cPlatinumTable
Imports DalnoMex
Imports DalnoMex.Constants.VelvonoGeneralConstants
Imports DalnoMex.GlobalsModule
Imports DalnoMex.Utilities
Imports DalnoMex.Definitions

'************H E A D E R   D E S C R I P T I O N   **********
'FILE NAME: VentilationLevels
'FILE TYPE: cLS
'DESCRIPTION: Defines the ventilation levels of the internal logic of the EEV system during main or emergency cycles.
'************ END HEADER DESCRIPTION  ************************
Public Class LevelsOfVentilation
    Inherits cPlatinumTable


    'Define parameters SYS constants
    Private Const ARRAY_SIZE = 31
    Private Const MIN_CHILL = 28
    Private Const MAX_CHILL = 49
    Private Const MAX_LEVEL = 30

    'seperator1=Start_Exh_Col-1
    'seperator2=seperator1+Max_Exh_Number
    'seperator3=seperator2+Max_Tun_Number      

    Dim seperator1, seperator2, seperator3 As Integer

    ''' <summary>
    ''' These indices describe the layout with the OFF column shown. SetRowsAndColsNum shifts them
    ''' to the actual layout.
    ''' </summary>
    Dim START_EXH_COL = 4
    Private DIFF_COLUMN As Integer = 1
    Private ON_COLUMN As Integer = 2
    Private OFF_COLUMN As Integer = 3
    Dim AIR_CAPACITY_COLUMN As Integer = 5
    Dim WIND_CHILL_COLUMN As Integer = 6

    '********************** Define Class level variables and constants *********************
    '*** Start With Trailing M_ ****

    'General variables
    Private m_objSysVentilationLevels 'Sys_VentilationLevels
    Private m_objFanAirCapacity As FanAirCapacity               'In order to calculate the air capicity needed 
    Private m_objHouseDimensions As HouseDimensions                             'For the chill range colculation

    'Fan Mode Icons
    Private FanModeIcons() As System.Drawing.Icon = _
    {New Icon(SkinFolder & "\CommonIcons\Vent1.ico"), _
    New Icon(SkinFolder & "\CommonIcons\Vent2.ico"), _
    New Icon(SkinFolder & "\CommonIcons\Vent3.ico"), _
    New Icon(SkinFolder & "\CommonIcons\Vent4.ico")}
    Private FanModeImages As New ImageList()

    'A structure that will hold all the data of the Ventilation Levels
    Private m_objListAllLevelsData As New List(Of LevelData_Struct)

    Private m_listEnumExhausts As New List(Of Relays)
    Private m_listEnumTunnels As New List(Of Relays)

    Protected m_objTableGridEventListObject As List(Of TableGridEventsHandlerDefinition)

    '************************** Class Methods **************************

    'CONSTRUCTOR DESCRIPTION: Generates the ventilation level objects
    Public Sub New()
        Dim c As Short

        'Set Table Command ID
        m_intTableCommandID = 41
        _ShowColumnsHeader = True

        enable_send_to = True

        'Define the size of the relevant slice of the data packet (Byte Counting Strats from 9)
        m_intRecordSize = 16

        For c = 0 To 3
            ' Icons are added in mode order, so each image's index equals its fan mode value.
            FanModeImages.Images.Add(FanModeIcons(c))
        Next c

        m_boolShowVentPanel = True
        m_boolShowUpLabel = True

        m_structVentPanelProperties.ShowCycleHelpers.AddRange({True, True, True, True})
        m_structVentPanelProperties.ShowCapacityHelper = True
    End Sub

    Public Overrides Sub RegisterForGridEvents(ByRef TableGridEventListObject As List(Of TableGridEventsHandlerDefinition))

        'Handle changeing fan mode

        Dim TablePreGridEventObject As New TableGridEventsHandlerDefinition(0)

        TablePreGridEventObject.GridEvent = DataGridViewEvents.CellMouseDown
        TablePreGridEventObject.EventHandler = AddressOf ChangeImages
        TablePreGridEventObject.PerformActionInUpperLevel = True
        TablePreGridEventObject.ActionToPerform = ActionToPerformInUpperLevel.ChangeOwnerDisplayElement
        ' ChangeImages later writes into element 0 of this list, so this definition must be the
        ' first one in it.
        m_objTableGridEventListObject = TableGridEventListObject
        TablePreGridEventObject.ActionColumns = New List(Of Integer)({1})
        TablePreGridEventObject.ActionRows = New List(Of Integer)({1})
        TablePreGridEventObject.ActionData = New List(Of Object)({1}) 'set the cell new value to 1 for changing the coll to check box
        TableGridEventListObject.Add(TablePreGridEventObject)
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        Dim i As Integer 'Looping index 
        'Define the parameters so the grid can be build


        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' RelatedObjects must be passed; Nothing makes the Count call throw. Objects are matched
        ' by runtime type name, and a later object of the same type replaces an earlier one.
        For i = 0 To RelatedObjects.Count - 1
            Dim objectName As String = RelatedObjects(i).GetType.Name
            If objectName = "Sys_VentilationLevels" Then
                'Get the Sys_VentilationLevels Object
                m_objSysVentilationLevels = RelatedObjects(i)

            ElseIf objectName = "FanAirCapacity" Then
                'We need the fan air capacity to know the devices capacity
                m_objFanAirCapacity = CType(RelatedObjects(i), FanAirCapacity)
            ElseIf objectName = "HouseDimensions" Then
                'We need the Houses dimentions in order to show the chill range
                m_objHouseDimensions = CType(RelatedObjects(i), HouseDimensions)
            End If

        Next

        SetVentPanelProperties()

        m_strUpperInfoLabelText = CStr(Language("PP_VentLevels_Msg"))

    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Each level takes five fields in this order: on, off, tunnel modes, exhaust modes, diff.
        ' The order must match the packet layout, and start_pos is passed to every call.
        Dim start_pos As Integer = 17
        Dim LevelData As LevelData_Struct
        Dim dummy As Single
        Dim i As Integer
        Dim j As Integer
        'Handle data according to the given direction
        If data_direction = DataDirection.Transmit Then

            'Analyze the existing devices and Insert the relevant devices into the Enumeratuion list
            GetActualDevices()

        End If

        Try  ' Block Try Enclosed the complete function 

            'Loop throu all the levels
            For i = 1 To MAX_LEVEL
                'Handle data according to the given direction
                j = 0
                ' On Transmit the levels are built from the packet and appended to the list. In
                ' the other direction, existing list entries are written out.
                If data_direction = DataDirection.Transmit Then
                    'When transmitting a level we build a structure for the current level
                    LevelData = New LevelData_Struct(m_listEnumExhausts.Count + m_listEnumTunnels.Count)
                Else

                    'Get a separate levels structure
                    LevelData = m_objListAllLevelsData(i - 1)
                    ' The diff goes through a local variable so both directions use the same
                    ' converter call.
                    dummy = LevelData.LevelDiffTemperature
                End If

                'Converting the level data between the structure and the data packet
                ElementConverterA(conv_buf, LevelData.LevelOnSeconds, data_direction, start_pos)
                ElementConverterA(conv_buf, LevelData.LevelOffSeconds, data_direction, start_pos)
                ElementConverterA(conv_buf, LevelData.LevelTunnelTotalMode, data_direction, start_pos)
                ElementConverterA(conv_buf, LevelData.LevelExhaustTotalMode, data_direction, start_pos)
                ElementConverterA(conv_buf, dummy, data_direction, start_pos)

                If data_direction = DataDirection.Transmit Then
                    LevelData.LevelDiffTemperature = DiffToView(dummy)
                    LevelData.IsTunnelLevel = IIf(LevelVentType(i) = Belrirel.LevelVentType.Tunnel, True, False)
                    LevelData.IsNaturalLevel = IIf(LevelVentType(i) = Belrirel.LevelVentType.Natural, True, False)
                    SetLevelDevicesData(LevelData)
                    m_objListAllLevelsData.Add(LevelData)
                End If


            Next
        Catch ex As Exception

        End Try
    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer, j As Integer
        Dim LevelData As LevelData_Struct
        Dim dummy As Integer

        dg_display.TheDataGrid.Visible = False

        ' With no exhaust or tunnel relays the grid stays hidden and False is returned.
        If m_listEnumExhausts.Count + m_listEnumTunnels.Count = 0 Then
            MessageBox.Show(Language("PP_Massage_Levels1") & Chr(13) & _
                            Language("PP_Massage_Levels2") & Chr(13) & _
                            Language("PP_Massage_Levels3"), m_strTableCaption, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Return False
        End If
        'Adjust the columns, adding calculated data columns to the grid 
        AddImageAndCalculatedDataCellsToGrid(dg_display)
        'Adjust the columns, Maeging the cells of the inactives levels of the grid       
        dg_display.TheDataGrid.Refresh()

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(AIR_CAPACITY_COLUMN).ReadOnly = True
        dg_display.TheDataGrid.Columns(WIND_CHILL_COLUMN).ReadOnly = True

        For i = 1 To START_EXH_COL - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        dg_display.ColumnFormat(DIFF_COLUMN) = "{0:0.0}"

        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PPE_Vent_Levels0")
        dg_display.TheDataGrid.Columns(DIFF_COLUMN).HeaderText = Language("PPE_Vent_Levels1")
        dg_display.TheDataGrid.Columns(ON_COLUMN).HeaderText = Language("PPE_Vent_Levels2")

        dg_display.TheDataGrid.Columns(AIR_CAPACITY_COLUMN).HeaderText = Language("PPE_Vent_Levels7")
        dg_display.TheDataGrid.Columns(WIND_CHILL_COLUMN).HeaderText = Language("PPE_Vent_Levels8")

        dg_display.TheDataGrid.Columns(0).Frozen = True
        dg_display.TheDataGrid.Columns(DIFF_COLUMN).Frozen = True
        dg_display.TheDataGrid.Columns(ON_COLUMN).Frozen = True

        'If cycle time is 0 show the off column
        If m_objSysVentilationLevels.CycleTimeSec = 0 Then

            dg_display.TheDataGrid.Columns(OFF_COLUMN).HeaderText = Language("PPE_Vent_Levels3")
            dg_display.TheDataGrid.Columns(OFF_COLUMN).Frozen = True
        End If
        'Fill the given cell with the true data and adjust the cell caption to the language used
        m_structVentPanelProperties.ShowTunnelHelper = False
        m_structVentPanelProperties.ShowNaturalHelper = False
        dummy = START_EXH_COL
        ' Every level holds the same device order, so the first level supplies the headers. The
        ' list must already be filled by CopyData.
        LevelData = m_objListAllLevelsData(0)              'Same data type-->no matter For which level.
        For j = 0 To LevelData.DeviceID.Length - 1

            dg_display.TheDataGrid.Columns(dummy).HeaderText = GetRelayLanguageString(LevelData.DeviceID(j))
            dg_display.ColumnAlignment(dummy) = DataGridViewContentAlignment.MiddleCenter

            If j = LevelData.DeviceID.Length - 1 Then
                dg_display.TheDataGrid.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            End If
            For i = 0 To m_intTableTotalRows - 1
                LevelData = m_objListAllLevelsData(i)
                dg_display.TheDataGrid.Rows(i).Cells(dummy) = PutImages(LevelData.DeviceFanModes(j))
                dg_display.TheDataGrid.Rows(i).Cells(AIR_CAPACITY_COLUMN).Value = LevelData.LevelTotalCapacity
                dg_display.TheDataGrid.Rows(i).Cells(WIND_CHILL_COLUMN).Value = LevelData.LevelChillRangeMin.ToString + "-" + LevelData.LevelChillRangeMax.ToString

                If LevelData.IsTunnelLevel Then
                    dg_display.TheDataGrid.Rows(i).HeaderCell.Style.BackColor = Color.LightSalmon
                    m_structVentPanelProperties.ShowTunnelHelper = True
                End If

                If LevelData.IsNaturalLevel Then
                    dg_display.TheDataGrid.Rows(i).HeaderCell.Style.BackColor = Color.LightGreen
                    m_structVentPanelProperties.ShowNaturalHelper = True
                End If

            Next
            dummy = dummy + 1
        Next

        'If first tunnel>0 then the row of the level below it is marked as unused

        If m_objSysVentilationLevels.FirstTunnelLevel > 0 Then

            ' Rows are zero-based and show level i+1, so this row is the level numbered
            ' FirstTunnelLevel. Its diff cell is replaced with dashes and locked.
            dg_display.TheDataGrid.Rows(m_objSysVentilationLevels.FirstTunnelLevel - 1).Cells(1).Value = "-----"
            dg_display.TheDataGrid.Rows(m_objSysVentilationLevels.FirstTunnelLevel - 1).Cells(1).ReadOnly = True

        End If

        dg_display.TheDataGrid.Visible = True

        'Change the color of the exhaust and tunnel headers
        Try
            If Not m_listEnumExhausts.Count = 0 Then
                ' Exhaust columns start at START_EXH_COL. Tunnel columns follow them up to the
                ' column before capacity.
                For dummy = START_EXH_COL To m_listEnumExhausts.Count - 1 + START_EXH_COL
                    dg_display.TheDataGrid.Columns(dummy).HeaderCell.Style.BackColor = Color.LightSeaGreen
                Next
            End If
            If Not m_listEnumTunnels.Count = 0 Then

                For dummy = START_EXH_COL + m_listEnumExhausts.Count - 1 + 1 To AIR_CAPACITY_COLUMN - 1
                    dg_display.TheDataGrid.Columns(dummy).HeaderCell.Style.BackColor = Color.LightSalmon
                Next

            End If
        Catch ex As Exception
            WriteErrorToFile("LevelsOfVentilation", "DisplayDataGridVer5", m_intControllerID, m_intTableCommandID, "While Showing Tunnel Tunnels" & Chr(13) & Chr(10) & ex.ToString, 0, False, "")
            Return False
        End Try
        dg_display.TheDataGrid.Columns(seperator1).DividerWidth = 2

        If Not m_listEnumExhausts.Count = 0 Then

            dg_display.TheDataGrid.Columns(seperator2).DividerWidth = 1
            dg_display.TheDataGrid.Columns(seperator3).DividerWidth = 1
        End If

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = MAX_LEVEL
        m_intTableTotalColumns = 4  '2 labels, 2 diff+ON , variable number
        START_EXH_COL = 4
        AIR_CAPACITY_COLUMN = START_EXH_COL
        WIND_CHILL_COLUMN = START_EXH_COL + 1
        'Because the off time can be configured thoe the changeover parameter we must check this value before each grid display
        If m_objSysVentilationLevels.CycleTimeSec > 0 Then
            m_intTableTotalColumns = m_intTableTotalColumns - 1
            AIR_CAPACITY_COLUMN = AIR_CAPACITY_COLUMN - 1
            WIND_CHILL_COLUMN = WIND_CHILL_COLUMN - 1
            START_EXH_COL -= 1
        End If

        If Not m_listEnumExhausts.Count = 0 Then

            seperator1 = START_EXH_COL - 1
            seperator2 = seperator1 + m_listEnumExhausts.Count
            AIR_CAPACITY_COLUMN = AIR_CAPACITY_COLUMN + m_listEnumExhausts.Count
            WIND_CHILL_COLUMN = WIND_CHILL_COLUMN + m_listEnumExhausts.Count
        End If
        If Not m_listEnumTunnels.Count = 0 Then
            ' When tunnels are present, the second divider sits after at most ten exhaust columns.
            If m_listEnumExhausts.Count > 10 Then seperator2 = seperator1 + 10
            AIR_CAPACITY_COLUMN = AIR_CAPACITY_COLUMN + m_listEnumTunnels.Count
            WIND_CHILL_COLUMN = WIND_CHILL_COLUMN + m_listEnumTunnels.Count
        End If
        seperator3 = AIR_CAPACITY_COLUMN - 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim i As Integer
        Dim LevelData As LevelData_Struct

        For i = 0 To m_intTableTotalRows - 1

            LevelData = m_objListAllLevelsData(i)
            ' Column 0 shows the one-based level number.
            dg_table.AddData(i + 1, i, 0)
            dg_table.AddData(LevelData.LevelDiffTemperature, i, DIFF_COLUMN)
            dg_table.AddData(LevelData.LevelOnSeconds, i, ON_COLUMN)
            If m_objSysVentilationLevels.CycleTimeSec = 0 Then
                dg_table.AddData(LevelData.LevelOffSeconds, i, OFF_COLUMN)
            End If


        Next i

        ' Runs after every row is filled, so it sees the complete table.
        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Integer
        Dim LevelData As LevelData_Struct

        For i = 0 To m_intTableTotalRows - 1
            Try

                LevelData = m_objListAllLevelsData(i)             'Take the entire levels data
                m_objListAllLevelsData.RemoveAt(i)                'Remove the old data
                ' A non-numeric diff leaves the stored value unchanged. The OFF value is read only
                ' when its column exists.
                If IsNumeric(dg_table(i, DIFF_COLUMN)) Then
                    LevelData.LevelDiffTemperature = DiffToTransmit(dg_table(i, DIFF_COLUMN))
                End If
                LevelData.LevelOnSeconds = dg_table(i, ON_COLUMN)
                If m_objSysVentilationLevels.CycleTimeSec = 0 Then
                    LevelData.LevelOffSeconds = dg_table(i, OFF_COLUMN)
                End If
                m_objListAllLevelsData.Insert(i, LevelData)     'Add the new data
            Catch ex As Exception
                ' The exception is rethrown so the caller can stop the update.
                Throw
            End Try

        Next i

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ' Only the low six bits select the validation rules. Versions other than 5 are not
        ' range-checked.
        Select Case Table_Version And 63
            Case 5
                ValueValidationVer5(row_num, col_num, dg_table)
        End Select
    End Sub

    Private Sub ValueValidationVer5(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim cell_min, cell_max As Object
        cell_min = 0
        cell_max = 0
        Dim dummy As Object = (dg_table(row_num, col_num))  'compare by value (dg_table)
        Try
            ' An empty cell gets back the last accepted value from help_array.
            If dg_table(row_num, col_num).ToString = "" Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)  'The cell got no value,the default value will return(help_arry)
                Exit Sub
            End If

            If Not CheckMinus(dummy) Or Not IsNumeric(dummy) Then 'The subrutin check for value inside the range, or the value are type, number
                dg_table(row_num, col_num) = help_array(row_num, col_num)    ' The value are out of range,or its not numeric ,the cell will get the value in within the help array.
                Exit Sub
            End If

            Select Case col_num

                Case DIFF_COLUMN
                    cell_min = 0
                    ' The upper bound is given in transmit units and converted to the display
                    ' unit.
                    cell_max = DiffToView(55.5)
                    'Checking the rangs of value
                    If CheckMinMaxValue(dummy, cell_min, cell_max) Then
                        dg_table(row_num, col_num) = String.Format("{0:0.0}", dummy)
                        ' help_array is updated only on accepted input, so it always holds the
                        ' last valid value for the cell.
                        help_array(row_num, col_num) = dg_table(row_num, col_num)
                    Else
                        'It shows a short message in a pop-up window(marqee) If the min or the max value where over passed
                        ShowMinMaxMsg(Language("PP_Message5"), cell_min, cell_max)
                        dg_table(row_num, col_num) = String.Format("{0:0.0}", help_array(row_num, col_num))
                    End If
                    Exit Sub
                Case ON_COLUMN
                    cell_min = 0
                    cell_max = 999
                    'Checking the rangs of value
                    If CheckMinMaxValue(dummy, cell_min, cell_max) Then
                        dg_table(row_num, col_num) = String.Format("{0:0}", dummy)
                        help_array(row_num, col_num) = dg_table(row_num, col_num)
                    Else
                        'It shows a short message in a pop-up window(marqee) If the min or the max value where over passed
                        ShowMinMaxMsg(Language("PP_Message5"), cell_min, cell_max)
                        dg_table(row_num, col_num) = String.Format("{0:0}", help_array(row_num, col_num))
                    End If
                    Exit Sub

                Case OFF_COLUMN
                    cell_min = 0
                    cell_max = 9999
                    'Checking the rangs of value
                    If CheckMinMaxValue(dummy, cell_min, cell_max) Then
                        dg_table(row_num, col_num) = String.Format("{0:0}", dummy)
                        help_array(row_num, col_num) = dg_table(row_num, col_num)
                    Else
                        'It shows a short message in a pop-up window(marqee) If the min or the max value where over passed
                        ShowMinMaxMsg(Language("PP_Message5"), cell_min, cell_max)
                        dg_table(row_num, col_num) = String.Format("{0:0}", help_array(row_num, col_num))
                    End If
                    Exit Sub


            End Select
        Catch ex As Exception
            MessageBox.Show(ex.Message, "VentilationLevels::ValueValidationVer1")
        End Try
    End Sub

    Protected Overrides Sub SetVentPanelProperties()
        For fwm As FanWorkingMode = FanWorkingMode.None To FanWorkingMode.ManualFast
            m_structVentPanelProperties.CycleHelperStrings.Add(CStr(Language("PP_FanWorkingMode_" & fwm.ToString)))
        Next

        m_structVentPanelProperties.TunnelHelperString = CStr(Language("PP_TunnelLevel"))
        m_structVentPanelProperties.NaturalHelperString = CStr(Language("PP_NaturalLevel"))
        m_structVentPanelProperties.CapacityHelperString = CStr(Language("PP_CapacityUnit") & ": ")
        If Me.CapacityUnit = CapcityUnits.M3_H Then
            m_structVentPanelProperties.CapacityHelperString &= "(M3/h)"
        Else
            m_structVentPanelProperties.CapacityHelperString &= "(CFM)"
        End If

    End Sub


    Private Sub AddImageAndCalculatedDataCellsToGrid(ByRef dg_display As datagridDisplay)
        Dim i As Integer
        Dim calculated_data_column_num As Integer = 1
        Dim image_column_num As Integer = 1
        Try
            ' Adds one column per exhaust and tunnel, plus one image column and one calculated
            ' column. For example, 3 exhausts and 2 tunnels add 7 columns.
            For i = 0 To m_listEnumExhausts.Count + m_listEnumTunnels.Count + image_column_num + calculated_data_column_num - 1
                dg_display.TheDataGrid.Columns.Add(i + 4, i) 'Adding a column to header of the grid
                m_intTableTotalColumns += 1
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "VentilationLevels::CreateNewGrid")
        End Try

    End Sub

    Private Function PutImages(ByVal FanMode As FanWorkingMode) As System.Windows.Forms.DataGridViewImageCell

        Dim negationImageList As New ImageList()
        ' Displaying the fan mode images instead of numbers.
        ' Define Local variables
        Dim Cell As New DataGridViewImageCell()

        ' The image list is indexed by the mode value, so every mode value must be an index into
        ' the four icons added in the constructor.
        Cell.Value = Me.FanModeImages.Images(FanMode)

        Return Cell

    End Function

    Private Sub ChangeImages(ByVal GridData As GridProperties)
        Dim columnIndex As Integer
        Dim RowNum As Integer = GridData.EditedCellRow
        columnIndex = GridData.EditedCellColumn
        Dim ExhNum As Integer = columnIndex - START_EXH_COL

        Dim CurrentFanMode As FanWorkingMode, LevelConfig As LevelData_Struct

        Try
            ' The shared action lists are emptied first, so a click outside the device columns
            ' hands no stale actions to the owner.
            m_objTableGridEventListObject(0).ActionColumns.Clear()
            m_objTableGridEventListObject(0).ActionRows.Clear()
            m_objTableGridEventListObject(0).ActionData.Clear()

            If columnIndex >= START_EXH_COL Then

                ' The entry is removed here and inserted back at RowNum once edited, so the row
                ' order is kept.
                LevelConfig = m_objListAllLevelsData(RowNum)
                If LevelConfig.DeviceID(ExhNum) = Relays.TUN_DAMPER Then
                    Exit Sub
                End If
                m_objListAllLevelsData.RemoveAt(RowNum)

                CurrentFanMode = LevelConfig.DeviceFanModes(ExhNum)
                CurrentFanMode += 1
                ' Each click steps the mode forward and wraps from ManualFast back to None.
                If CurrentFanMode > FanWorkingMode.ManualFast Then CurrentFanMode = FanWorkingMode.None
                LevelConfig.DeviceFanModes(ExhNum) = CurrentFanMode


                If ExhNum < m_listEnumExhausts.Count Then
                    UpdateDeviceFanMode(CurrentFanMode, LevelConfig.DeviceID(ExhNum) - 57, LevelConfig.LevelExhaustTotalMode)
                Else
                    UpdateDeviceFanMode(CurrentFanMode, LevelConfig.DeviceID(ExhNum) - 41, LevelConfig.LevelTunnelTotalMode)
                End If

                SetLevelDevicesData(LevelConfig)

                m_objListAllLevelsData.Insert(RowNum, LevelConfig)

                ' The three lists are paired by index: column, row and value for the device image,
                ' the capacity and the chill range.
                m_objTableGridEventListObject(0).ActionColumns.AddRange({columnIndex, AIR_CAPACITY_COLUMN, WIND_CHILL_COLUMN})
                m_objTableGridEventListObject(0).ActionRows.AddRange({RowNum, RowNum, RowNum})
                m_objTableGridEventListObject(0).ActionData.AddRange({PutImages(CurrentFanMode), LevelConfig.LevelTotalCapacity, LevelConfig.LevelChillRangeMin.ToString & "-" & LevelConfig.LevelChillRangeMax.ToString})

            End If

        Catch ex As Exception
            WriteErrorToFile("LevelOfVentilation", "ChangeImages", 0, m_intTableCommandID, "RowIndex:" & RowNum.ToString & ", ColumnIndex:" & columnIndex.ToString & vbCrLf & ex.ToString, 0, False, "")
        End Try
    End Sub


    Private Function UPdateChillrange(ByVal air_cap As Single, ByVal chill As Integer) As Single
        Dim result As Single
        'AIR_CAPACITY=((AREA*FLOOR_THICKNESS/1000)*(OUTSIDE_TEMP-TEMP_SET_POINT)*1.2(KG/M3)*(1KCOL/HR/KG/M3))/1.163(W/KCOL/HR)
        ' *M3/HR*TO_CFM
        'AIR_CAPACITYCFM=AREA*18.29/CHILLFACTOR*TO_CFM

        result = ((air_cap / m_objHouseDimensions.GetArea / 18.29 / (chill / 1.25)) - 3.3333) / 1.8
        ' Small capacities make the formula negative, so the result is clamped to 0.
        If result < 0 Then
            result = 0
        End If
        Return result
    End Function


    Private Sub GetActualDevices()
        Dim i As Relays, j As Relays
        Dim res As Boolean
        ' Relays are scanned in enum order, and that order becomes the device column order. Both
        ' lists are appended to without being cleared.
        For i = Relays.EXH_FAN1 To Relays.EXH_DAMPER
            res = RelayExist(i)
            If res Then
                m_listEnumExhausts.Add(i)
            End If
        Next

        For j = Relays.TUN_FAN1 To Relays.TUN_DAMPER
            res = RelayExist(j)
            If res Then
                m_listEnumTunnels.Add(j)
            End If
        Next

    End Sub


    ''' <summary>
    ''' Getting the current fan mode manipulated from the build array of device fan modes
    ''' </summary>
    ''' <param name="LevelCompleteInfo"></param>
    ''' <remarks></remarks>
    Private Sub SetLevelDevicesData(ByRef LevelCompleteInfo As LevelData_Struct, Optional ByVal GetFanMode As Boolean = True)
        Dim i As Integer, j As Integer

        ' The totals are reset first, so recomputing a level after an edit does not add onto the
        ' previous result.
        LevelCompleteInfo.LevelContainsDevicesInRotateMode = False
        LevelCompleteInfo.LevelTotalRotatesCapacity = 0
        LevelCompleteInfo.LevelTotalCapacity = 0
        LevelCompleteInfo.LevelTotalRotatesCapacity = 0
        LevelCompleteInfo.LevelTotalDeviceInRotateMode = 0

        'Loop the exhausts of the level
        For i = 0 To m_listEnumExhausts.Count - 1
            'Extracts the current level's fan modes from the fans modes mapping stored in the strucutre
            If GetFanMode Then
                ' j is zero at the first call and is never reset between loops. Exhausts fill
                ' indices 0..n-1 and tunnels continue from n. This matches the exhaust-then-tunnel
                ' column order of the grid.
                LevelCompleteInfo.DeviceFanModes(j) = GetDeviceFanMode(LevelCompleteInfo.LevelExhaustTotalMode, m_listEnumExhausts(i) - Relays.exhaust_fan_on_off)
            End If

            LevelCompleteInfo.DevicesAirCapacity(j) = GetDeviceCalculatedAirCapacity(m_listEnumExhausts(i), LevelCompleteInfo.DeviceFanModes(j), LevelCompleteInfo.LevelOnSeconds, LevelCompleteInfo.LevelOffSeconds)
            LevelCompleteInfo.LevelTotalCapacity += LevelCompleteInfo.DevicesAirCapacity(j)
            LevelCompleteInfo.DeviceID(j) = m_listEnumExhausts(i)
            ' A rotating device is counted only if its capacity is nonzero; a zero capacity makes
            ' the condition False.
            If (LevelCompleteInfo.DeviceFanModes(j) = FanWorkingMode.Rotate) And CapacityToView(m_objFanAirCapacity(LevelCompleteInfo.DeviceID(j))) Then

                LevelCompleteInfo.LevelContainsDevicesInRotateMode = True
                LevelCompleteInfo.LevelTotalRotatesCapacity += CapacityToView(m_objFanAirCapacity(LevelCompleteInfo.DeviceID(j)))
                LevelCompleteInfo.LevelTotalDeviceInRotateMode += 1

            End If
            j = j + 1
        Next


        'Restart the loop for the tunnels (Entirly different set of parameters)
        For i = 0 To m_listEnumTunnels.Count - 1
            'Extracts the current level's fans modes from the fans modes mapping stored in the strucutre

            If GetFanMode Then
                Dim fanMode As FanWorkingMode = FanWorkingMode.None
                ' Entries at or above TUN_DAMPER are not read from the packed mode, so they keep
                ' whatever mode the structure already holds.
                If m_listEnumTunnels(i) < Relays.TUN_DAMPER Then
                    fanMode = GetDeviceFanMode(LevelCompleteInfo.LevelTunnelTotalMode, m_listEnumTunnels(i) - Relays.tunnel_fan_on_off)
                    LevelCompleteInfo.DeviceFanModes(j) = fanMode
                End If
            End If
            LevelCompleteInfo.DevicesAirCapacity(j) = GetDeviceCalculatedAirCapacity(m_listEnumTunnels(i), LevelCompleteInfo.DeviceFanModes(j), LevelCompleteInfo.LevelOnSeconds, LevelCompleteInfo.LevelOffSeconds)

            LevelCompleteInfo.LevelTotalCapacity += LevelCompleteInfo.DevicesAirCapacity(j)
            LevelCompleteInfo.DeviceID(j) = m_listEnumTunnels(i)


            If (LevelCompleteInfo.DeviceFanModes(j) = FanWorkingMode.Rotate) And CapacityToView(m_objFanAirCapacity(LevelCompleteInfo.DeviceID(j))) Then

                LevelCompleteInfo.LevelContainsDevicesInRotateMode = True
                LevelCompleteInfo.LevelTotalRotatesCapacity += CapacityToView(m_objFanAirCapacity(LevelCompleteInfo.DeviceID(j)))
                LevelCompleteInfo.LevelTotalDeviceInRotateMode += 1

            End If
            j = j + 1
        Next

        If LevelCompleteInfo.LevelContainsDevicesInRotateMode Then
            LevelCompleteInfo.LevelTotalCapacity -= LevelCompleteInfo.LevelTotalRotatesCapacity
            SetLevelTotalCapacityForRotate(LevelCompleteInfo)
        End If
        ' Rotating devices are counted once, through the averaged rotate share, in place of
        ' their full capacities.
        LevelCompleteInfo.LevelTotalCapacity = LevelCompleteInfo.LevelTotalCapacity + LevelCompleteInfo.LevelTotalRotatesCapacity

        ' Only tunnel levels get a chill range. Other levels keep the values they were created
        ' with.
        If LevelCompleteInfo.IsTunnelLevel Then
            LevelCompleteInfo.LevelChillRangeMin = DiffToView(UPdateChillrange(CapacityToTransmit(LevelCompleteInfo.LevelTotalCapacity), MIN_CHILL))
            LevelCompleteInfo.LevelChillRangeMax = DiffToView(UPdateChillrange(CapacityToTransmit(LevelCompleteInfo.LevelTotalCapacity), MAX_CHILL))
        End If

    End Sub

    Private Sub SetLevelTotalCapacityForRotate(ByRef LevelCompleteInfo As LevelData_Struct)
        Dim symetricalPartOfCap As Single
        Dim OnOffCapacity As Single
        ' Only runs when at least one rotating device was counted, so the divisor is never zero.
        ' All rotating fans share one averaged slot. For example, 10000 and 6000 average to 8000.
        symetricalPartOfCap = LevelCompleteInfo.LevelTotalRotatesCapacity / LevelCompleteInfo.LevelTotalDeviceInRotateMode
        ' With CycleTimeSec = 0 each level has its own on/off times. For example, 8000 with on 30
        ' and off 90 gives 8000 * 30 / 120 = 2000. A zero on+off sum gives 0 instead of dividing
        ' by zero.
        If m_objSysVentilationLevels.CycleTimeSec = 0 Then
            If (LevelCompleteInfo.LevelOnSeconds + LevelCompleteInfo.LevelOffSeconds) Then
                OnOffCapacity = symetricalPartOfCap * (LevelCompleteInfo.LevelOnSeconds / (LevelCompleteInfo.LevelOnSeconds + LevelCompleteInfo.LevelOffSeconds))
            Else
                OnOffCapacity = 0
            End If
        Else
            OnOffCapacity = symetricalPartOfCap * (LevelCompleteInfo.LevelOnSeconds / m_objSysVentilationLevels.CycleTimeSec)
        End If
        ' This replaces the sum of rotating capacities with one averaged, time-scaled share. The
        ' caller adds it on top of the non-rotating per-device capacities.
        LevelCompleteInfo.LevelTotalRotatesCapacity = OnOffCapacity
    End Sub


    ''' <summary>
    ''' Calculating the capacity when multiplaing by the on off duration
    ''' </summary>
    ''' <param name="DeviceRelayType"></param>
    ''' <param name="DeviceFanMode"></param>
    ''' <param name="LevelOnSec"></param>
    ''' <param name="LevelOffSec"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetDeviceCalculatedAirCapacity(ByVal DeviceRelayType As Relays, _
                                                    ByVal DeviceFanMode As FanWorkingMode, _
                                                    ByVal LevelOnSec As Integer, _
                                                    ByVal LevelOffSec As Integer) As Integer
        Dim CapacityFieldValue As Integer = 0
        If DeviceRelayType = Relays.NONE Then
            Return 0
        End If
        CapacityFieldValue = CapacityToView(CType(m_objFanAirCapacity(DeviceRelayType), Integer))

        Select Case DeviceFanMode

            Case FanWorkingMode.None

                Return 0

            Case FanWorkingMode.Rotate

                ' Rotate returns the full capacity here. The time scaling for rotating fans is
                ' applied at level level in SetLevelTotalCapacityForRotate.
                Return CapacityFieldValue

            ' Manual modes scale full capacity by the on fraction. For example, 5000 with on 60
            ' and off 60 gives 2500. When CycleTimeSec is nonzero, that fixed cycle replaces
            ' on+off as the divisor.
            Case FanWorkingMode.ManualSlow, FanWorkingMode.ManualFast
                If m_objSysVentilationLevels.CycleTimeSec = 0 Then
                    If LevelOnSec + LevelOffSec = 0 Then
                        Return 0
                    End If
                    Return CType(CapacityFieldValue * (LevelOnSec / (LevelOnSec + LevelOffSec)), Integer)
                End If

                Return CapacityFieldValue * (LevelOnSec / m_objSysVentilationLevels.CycleTimeSec)
        End Select

        Return 0

    End Function

    Private Function RelayExist(ByVal relay As Relays) As Boolean
        Dim relative_index_in_array As Integer

        'Set the searched value, then search an element that matches
        ' the conditions defined by the specified predicate.
        SearchedValue = relay
        relative_index_in_array = Array.FindIndex(_RelaysLayout, AddressOf FindItemInArray)

        If relative_index_in_array >= 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function GetDeviceFanMode(ByVal val As Integer, ByVal fan_num As Integer) As Byte
        Dim result As Byte
        ' Each device's mode takes two bits of the packed value, and fan_num picks the pair. For
        ' example, val = &H24 and fan_num = 1 give (&H24 >> 2) And 3 = 9 And 3 = 1.
        result = (val >> (fan_num * 2)) And &H3
        Return result
    End Function

    Public Function UpdateDeviceFanMode(ByVal NewMode As Integer, ByVal DeviceIndex As Integer, ByRef TotalDevicesMode As Integer) As Integer
        ' Clears the device's two bits before OR-ing in the new mode, so no bits from the old mode
        ' survive. For example, &H24 with DeviceIndex 2 and NewMode 3 becomes &H04, then &H34. The
        ' result comes back only through the ByRef TotalDevicesMode.
        TotalDevicesMode = TotalDevicesMode And Not (3 << (DeviceIndex * 2))   ' Resetting the two bits that represent the device mode
        TotalDevicesMode = TotalDevicesMode Or (NewMode << (DeviceIndex * 2))
    End Function

    Private Function LevelVentType(ByVal LevelNumber As Integer) As Belrirel.LevelVentType
        ' The natural range is checked first, so a level in both ranges is natural.
        ' FirstTunnelLevel = 0 means there are no tunnel levels.
        If LevelNumber >= m_objSysVentilationLevels.FirstNaturalLevel And LevelNumber <= m_objSysVentilationLevels.LastNaturalLevel Then
            Return Belrirel.LevelVentType.Natural
        ElseIf m_objSysVentilationLevels.FirstTunnelLevel > 0 And LevelNumber >= m_objSysVentilationLevels.FirstTunnelLevel Then
            Return Belrirel.LevelVentType.Tunnel
        Else
            Return Belrirel.LevelVentType.Minimum
        End If
    End Function

End Class
