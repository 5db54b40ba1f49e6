' Shows the controller's emergency-card relay table as an editable grid and converts it to and
' from the controller's binary records. InitializeTable must run first: it finds the
' Sys_EmergencySet related object, loads the combo texts and sizes the table from the emergency
' cards and channels. CopyDataForReceive then decodes each record into a TableRowData and sorts
' its device into HEAT, FAN, COOL or OTHER by group key name. ConvertDataFromStructureToDataTable
' and PrepareGridForDisplay fill and style the grid by group, ValueValidation writes accepted
' edits back into m_listStructRowsData, and CopyDataForTransmit encodes that list in the same
' field order. The group helpers read the shared m_structRowsData field, so each caller loads the
' current row into it first.
Imports System.ComponentModel
Imports System.Collections.Generic
Imports SolnoLio
Imports DevicesGroupsManager
Imports DalnoMex


Public Class EmergencySetting



    Inherits cPlatinumProTable

#Region "Private Declarations"

    ''' <summary>
    ''' Grid column indices, also used as the second index into help_array.
    ''' </summary>
    Private Const RELAY_COLUMN As Byte = 0
    Private Const DEVICE_NAME_COLUMN As Byte = 1
    Private Const DIFF_COLUMN As Byte = 2
    Private Const DAY_COLUMN As Byte = 3
    Private Const OPERATE_COLUMN As Byte = 4
    ''' <summary>
    ''' Column count handed to the base table by SetRowsAndColsNum.
    ''' </summary>
    Private Const TOTAL_COLUMNS As Byte = 5

    ''' <summary>
    ''' One entry per table row in record order, so list index equals grid row; rebuilt by
    ''' CopyDataForReceive and changed one row at a time by ValueValidation.
    ''' </summary>
    Private m_listStructRowsData As New List(Of TableRowData)
    ''' <summary>
    ''' Combo texts of the operate column: index = mOperation (OTHER rows: off/on; FAN rows: by
    ''' minimum ventilation/by temperature).
    ''' </summary>
    Private m_listStrOnOff As New List(Of String)
    ''' <summary>
    ''' Empty until InitializeTable fills it from language texts.
    ''' </summary>
    Private m_listStrMinVentTemp As New List(Of String)
    ''' <summary>
    ''' Shared "current row" scratch value; the Is...Group helpers and GetDeviceGroup read its
    ''' DeviceName, so it must hold the row being handled.
    ''' </summary>
    Private m_structRowsData As TableRowData
    ''' <summary>
    ''' Set in InitializeTable only when a related object's runtime type name is Sys_EmergencySet;
    ''' PrepareGridForDisplay reads its LowDiff and HighDiff for the info label.
    ''' </summary>
    Private m_objSysEmergencySet As Sys_EmergencySet

    Private m_objEmergencyDevices As Dictionary(Of Short, EmergencyDevicesData)
    Private m_listIntEmergencySlotAndRelaysNumbers As Dictionary(Of Short, List(Of Short)) 'Key = Slot number, Items = Relays numbers

    Private m_enumRelayGroup As RelayGroup
    ''' <summary>
    ''' Maps a group to the device key names that belong to it; NONE and OTHER have no entry, and
    ''' OTHER is whatever matches none of the lists.
    ''' </summary>
    Private m_listStrobjRelayGroupName As New Dictionary(Of RelayGroup, List(Of String)) 'listStr = List Of Group Devices Name

#End Region

#Region "Struct Declarations"

    ''' <summary>
    ''' NONE marks empty channels (device id 0 or NONE_DEVICE_ID); OTHER marks any assigned device
    ''' whose key name is in none of the lists.
    ''' </summary>
    Private Enum RelayGroup
        NONE = 0
        FAN = 1
        HEAT = 2
        COOL = 3
        CLIMATE = 4
        OTHER = 5
    End Enum

    ''' <summary>
    ''' EmergencyData holds the record in view form after receive, while NonConvertDiff keeps the
    ''' diff exactly as read or as last edited for sending.
    ''' </summary>
    Private Structure TableRowData
        Public EmergencyData As structEmergencySetting
        Public mRelayGroup As RelayGroup
        Public DeviceName As String
        Public DisplayName As String
        Public mDay As String
        Public mOperate As String
        Public NonConvertDiff As Single
    End Structure

    ''' <summary>
    ''' Field order here is the record layout: the record size is taken from this structure and both
    ''' copy methods convert the fields in this order.
    ''' </summary>
    Public Structure structEmergencySetting
        Public mDeviceID As Integer
        Public mDiff As Single
        Public mRelayNumber As Short
        Public mDay As Short
        Public mSlotNumber As Byte
        Public mOperation As Byte
    End Structure

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Memory versions 19 and above use table command 291; older ones use 60.
    ''' </summary>
    Public Sub New(ByVal memory_version As Memory_Version)
        MyBase.New()

        If memory_version >= 19 Then                                'c version
            m_intTableCommandID = 291
        Else                                                        'b version
            m_intTableCommandID = 60
        End If

        _ShowColumnsHeader = True
        enable_send_to = True
        m_boolShowUpLabel = True
        m_boolReadTableSizeFromController = True
        ' Per-record byte size, later multiplied by the row count to get the whole table size.
        m_intRecordSize = Utilities.sizeof(m_structRowsData.EmergencyData)

        ' CLIMATE is the union of the HEAT, FAN and COOL names, so IsClimateDevicesGroup is true
        ' for a device in any of the three.
        m_listStrobjRelayGroupName.Add(RelayGroup.CLIMATE, New List(Of String)({"Heat", "RadiantLow", "RadiantHigh", "RadiantIgnition", "TunnelFan", "ExhaustFan", "StirFan", "Cool", "CoolPad", "Fogger"}))
        m_listStrobjRelayGroupName.Add(RelayGroup.HEAT, New List(Of String)({"Heat", "RadiantLow", "RadiantHigh", "RadiantIgnition"}))
        m_listStrobjRelayGroupName.Add(RelayGroup.FAN, New List(Of String)({"TunnelFan", "ExhaustFan", "StirFan"}))
        m_listStrobjRelayGroupName.Add(RelayGroup.COOL, New List(Of String)({"Cool", "CoolPad", "Fogger"}))

    End Sub

#End Region

#Region "Protected & Public Methods"

    ''' <summary>
    ''' Must run before CopyDataForReceive, which indexes the combo lists built here and loops over
    ''' the row count set here.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_listStrOnOff = New List(Of String)({CStr(Language("PP_On_Off0")), CStr(Language("PP_On_Off1"))})
        m_listStrMinVentTemp = New List(Of String)({CStr(Language("PP_Emergency_MinVent")), CStr(Language("PP_Emergency_Temp"))})

        ' Matches related objects by runtime type name; if several match, the last one is kept.
        For objectCount As Integer = 0 To _RelatedObjects.Count - 1               'run on all related objects and get the saved data from Controller Configuration
            Select Case _RelatedObjects(objectCount).GetType.Name
                Case "Sys_EmergencySet"
                    m_objSysEmergencySet = CType(_RelatedObjects(objectCount), Sys_EmergencySet)
            End Select
        Next

        ' One row per emergency channel, e.g. 2 cards with 8 channels each give 16 rows.
        m_intTableTotalRows = CInt(m_objConfigurator.TotalEmergencyCard * m_objConfigurator.NumberOfChannelsPerCard(CARD_KIND.EMM))
        m_intTotalTableDataSize = CInt(m_intRecordSize * m_intTableTotalRows)

        m_objEmergencyDevices = m_objDevicesGroupsManager.EmergencyCardDevices()

    End Sub

    Protected Overrides Sub CopyDataForReceive()

        ' One index runs across all rows and fields, so the conversion order below must match
        ' structEmergencySetting and CopyDataForTransmit.
        Dim objIndex As Integer = 1

        m_listStructRowsData.Clear()

        For rowCount As Integer = 1 To m_intTableTotalRows
            ' Reset so names and strings from the previous row cannot carry into an empty channel.
            m_structRowsData = Nothing
            ElementConverterA(conv_buf, m_structRowsData.EmergencyData.mDeviceID, DataDirection.FromSTMtoPC, objIndex)
            ElementConverterA(conv_buf, m_structRowsData.EmergencyData.mDiff, DataDirection.FromSTMtoPC, objIndex)
            ElementConverterA(conv_buf, m_structRowsData.EmergencyData.mRelayNumber, DataDirection.FromSTMtoPC, objIndex)
            ElementConverterA(conv_buf, m_structRowsData.EmergencyData.mDay, DataDirection.FromSTMtoPC, objIndex)
            ElementConverterA(conv_buf, m_structRowsData.EmergencyData.mSlotNumber, DataDirection.FromSTMtoPC, objIndex)
            ElementConverterA(conv_buf, m_structRowsData.EmergencyData.mOperation, DataDirection.FromSTMtoPC, objIndex)

            m_structRowsData.NonConvertDiff = m_structRowsData.EmergencyData.mDiff
            ' The raw diff is kept before DiffToView replaces mDiff with the value shown in the
            ' grid.
            m_structRowsData.EmergencyData.mDiff = DiffToView(m_structRowsData.EmergencyData.mDiff)

            m_structRowsData.mRelayGroup = RelayGroup.NONE
            ' Day is text for every row at first and is blanked below for HEAT and COOL rows.
            m_structRowsData.mDay = m_structRowsData.EmergencyData.mDay.ToString
            m_structRowsData.mOperate = ""

            ' Rows with no device stay NONE with empty names, which PrepareGridForDisplay locks
            ' and greys.
            If m_structRowsData.EmergencyData.mDeviceID <> 0 And m_structRowsData.EmergencyData.mDeviceID <> m_objDevicesGroupsManager.NONE_DEVICE_ID Then

                m_structRowsData.DeviceName = m_objDevicesGroupsManager.GroupKeyName(CUInt(m_structRowsData.EmergencyData.mDeviceID))
                ' Display name is the group's display name followed by the device number, e.g. "X"
                ' and number 2 give "X2".
                m_structRowsData.DisplayName = m_objDevicesGroupsManager.GroupNameForDisplay(CUInt(m_structRowsData.EmergencyData.mDeviceID)) & CStr((m_objDevicesGroupsManager.DeviceNumber(m_structRowsData.EmergencyData.mDeviceID)))

                ' GetDeviceGroup reads DeviceName through m_structRowsData, so DeviceName must be
                ' set first.
                m_structRowsData.mRelayGroup = GetDeviceGroup()

                If m_structRowsData.mRelayGroup = RelayGroup.HEAT Or m_structRowsData.mRelayGroup = RelayGroup.COOL Then
                    m_structRowsData.mDay = ""
                    m_structRowsData.mOperate = ""

                    If m_structRowsData.mRelayGroup = RelayGroup.HEAT Then
                        ' HEAT diffs are shown negated, e.g. a view value of 3.0 appears as -3.0,
                        ' matching the HEAT range in ValueValidation that runs from
                        ' DiffToView(-25) to 0.
                        m_structRowsData.EmergencyData.mDiff *= -1
                    End If

                End If

                If m_structRowsData.mRelayGroup = RelayGroup.FAN Then
                    ' mOperation picks the combo text: 0 is the minimum-ventilation text, 1 the
                    ' temperature text.
                    m_structRowsData.mOperate = m_listStrMinVentTemp(m_structRowsData.EmergencyData.mOperation)
                End If

                If m_structRowsData.mRelayGroup = RelayGroup.OTHER Then
                    m_structRowsData.mOperate = m_listStrOnOff(m_structRowsData.EmergencyData.mOperation)
                End If

            End If

            m_listStructRowsData.Add(m_structRowsData)
        Next

    End Sub

    Protected Overrides Sub CopyDataForTransmit()

        Dim objIndex As Integer = 1

        ' Walks m_intTableTotalRows entries, so the list must already hold that many rows from
        ' CopyDataForReceive.
        For rowCount As Short = 0 To m_intTableTotalRows - 1
            m_structRowsData = m_listStructRowsData(rowCount)

            ElementConverterA(conv_buf, m_structRowsData.EmergencyData.mDeviceID, DataDirection.FromPCtoSTM, objIndex)

            'the following code checks if an actual diff change has been done, if not the original value is restored

            If m_structRowsData.NonConvertDiff <> m_structRowsData.EmergencyData.mDiff Then
                ' After receive mDiff holds the converted, and for HEAT negated, value, so
                ' whenever the two differ the raw NonConvertDiff is sent; after an edit both are
                ' equal, so either way NonConvertDiff is what the controller gets.
                m_structRowsData.EmergencyData.mDiff = m_structRowsData.NonConvertDiff
            End If


            ElementConverterA(conv_buf, m_structRowsData.EmergencyData.mDiff, DataDirection.FromPCtoSTM, objIndex)
            ElementConverterA(conv_buf, m_structRowsData.EmergencyData.mRelayNumber, DataDirection.FromPCtoSTM, objIndex)
            ElementConverterA(conv_buf, m_structRowsData.EmergencyData.mDay, DataDirection.FromPCtoSTM, objIndex)
            ElementConverterA(conv_buf, m_structRowsData.EmergencyData.mSlotNumber, DataDirection.FromPCtoSTM, objIndex)
            ElementConverterA(conv_buf, m_structRowsData.EmergencyData.mOperation, DataDirection.FromPCtoSTM, objIndex)
        Next

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.TheDataGrid.Columns(RELAY_COLUMN).HeaderText = CStr(Language("PP_R_Layout0"))
        dg_display.TheDataGrid.Columns(DEVICE_NAME_COLUMN).HeaderText = CStr(Language("PP_R_Layout1"))
        dg_display.TheDataGrid.Columns(DIFF_COLUMN).HeaderText = CStr(Language("PP_P_Venets_Levels2"))
        dg_display.TheDataGrid.Columns(DAY_COLUMN).HeaderText = CStr(Language("PP_Install_Setup_His_Res12"))
        dg_display.TheDataGrid.Columns(OPERATE_COLUMN).HeaderText = CStr(Language("PP_Backup_Caption2"))

        ' Every column is centred first; the device name column is then switched to left.
        For num As Short = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(num) = DataGridViewContentAlignment.MiddleCenter
        Next

        dg_display.ColumnAlignment(DEVICE_NAME_COLUMN) = DataGridViewContentAlignment.MiddleLeft
        ' Diff is shown with one decimal, as in the info label.
        dg_display.ColumnFormat(DIFF_COLUMN) = "{0:0.0}"

        '=========== making  number cell and relay Read Only================
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(1).ReadOnly = True

        Try
            For rowCount As Integer = 0 To m_listStructRowsData.Count - 1
                m_structRowsData = m_listStructRowsData(rowCount)

                ' NONE locks diff, day and operate; FAN gets an operate combo with diff and day
                ' editable; HEAT and COOL lock day and operate; OTHER gets an operate combo and
                ' locks diff and day.
                Select Case m_structRowsData.mRelayGroup
                    Case RelayGroup.NONE
                        dg_display.TheDataGrid.Rows(rowCount).Cells(DIFF_COLUMN).ReadOnly = True
                        dg_display.TheDataGrid.Rows(rowCount).Cells(DAY_COLUMN).ReadOnly = True
                        dg_display.TheDataGrid.Rows(rowCount).Cells(OPERATE_COLUMN).ReadOnly = True
                        dg_display.TheDataGrid.Rows(rowCount).Cells(DIFF_COLUMN).Style.BackColor = Color.LightGray
                        dg_display.TheDataGrid.Rows(rowCount).Cells(DAY_COLUMN).Style.BackColor = Color.LightGray
                        dg_display.TheDataGrid.Rows(rowCount).Cells(OPERATE_COLUMN).Style.BackColor = Color.LightGray

                    Case RelayGroup.FAN
                        ' Combo items are added in list order, so an item's position matches the
                        ' mOperation value it stands for.
                        dg_display.CellPresentation(rowCount, OPERATE_COLUMN) = New DataGridViewComboBoxCell
                        dg_display.ComboCellList(rowCount, OPERATE_COLUMN) = m_listStrMinVentTemp(0)
                        dg_display.ComboCellList(rowCount, OPERATE_COLUMN) = m_listStrMinVentTemp(1)

                    Case RelayGroup.HEAT
                        dg_display.TheDataGrid.Rows(rowCount).Cells(OPERATE_COLUMN).ReadOnly = True
                        dg_display.TheDataGrid.Rows(rowCount).Cells(DAY_COLUMN).ReadOnly = True
                        dg_display.TheDataGrid.Rows(rowCount).Cells(DAY_COLUMN).Style.BackColor = Color.LightGray
                        dg_display.TheDataGrid.Rows(rowCount).Cells(OPERATE_COLUMN).Style.BackColor = Color.LightGray

                    Case RelayGroup.COOL
                        dg_display.TheDataGrid.Rows(rowCount).Cells(OPERATE_COLUMN).ReadOnly = True
                        dg_display.TheDataGrid.Rows(rowCount).Cells(DIFF_COLUMN).ReadOnly = False
                        dg_display.TheDataGrid.Rows(rowCount).Cells(DAY_COLUMN).ReadOnly = True
                        dg_display.TheDataGrid.Rows(rowCount).Cells(DAY_COLUMN).Style.BackColor = Color.LightGray
                        dg_display.TheDataGrid.Rows(rowCount).Cells(OPERATE_COLUMN).Style.BackColor = Color.LightGray

                    Case RelayGroup.OTHER
                        dg_display.CellPresentation(rowCount, OPERATE_COLUMN) = New DataGridViewComboBoxCell
                        dg_display.ComboCellList(rowCount, OPERATE_COLUMN) = m_listStrOnOff(0)
                        dg_display.ComboCellList(rowCount, OPERATE_COLUMN) = m_listStrOnOff(1)
                        dg_display.TheDataGrid.Rows(rowCount).Cells(DIFF_COLUMN).ReadOnly = True
                        dg_display.TheDataGrid.Rows(rowCount).Cells(DAY_COLUMN).ReadOnly = True
                        dg_display.TheDataGrid.Rows(rowCount).Cells(DIFF_COLUMN).Style.BackColor = Color.LightGray
                        dg_display.TheDataGrid.Rows(rowCount).Cells(DAY_COLUMN).Style.BackColor = Color.LightGray
                End Select
            Next
        Catch ex As Exception
            ' A failure while styling rows returns False before the info label is built.
            Return False
        End Try

        'Upper information label
        m_strUpperInfoLabelText = CStr(Language("PP_Message_Backup") & " - " & Language("PP_Message_Backup1"))
        ' Info label ends with the system low and high diffs, each with one decimal.
        m_strUpperInfoLabelText &= CStr("  " & String.Format("{0:0.0}", m_objSysEmergencySet.LowDiff) & "  " & Language("PP_Message_Backup2"))
        m_strUpperInfoLabelText &= CStr("  " & String.Format("{0:0.0}", m_objSysEmergencySet.HighDiff))

        Return True
    End Function

    ''' <summary>
    ''' Only the column count is set here; the row count comes from InitializeTable.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = TOTAL_COLUMNS

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim rowCount As Integer

        Try
            For rowCount = 0 To m_intTableTotalRows - 1
                m_structRowsData = m_listStructRowsData(rowCount)

                dg_table.AddData(m_structRowsData.EmergencyData.mRelayNumber, rowCount, RELAY_COLUMN)
                dg_table.AddData(m_structRowsData.DisplayName, rowCount, DEVICE_NAME_COLUMN)

                ' Only heat, fan and cool rows show diff and day; OTHER and empty rows get blank
                ' cells.
                If IsClimateDevicesGroup() Then
                    dg_table.AddData(m_structRowsData.EmergencyData.mDiff, rowCount, DIFF_COLUMN)
                    dg_table.AddData(m_structRowsData.mDay, rowCount, DAY_COLUMN)
                Else
                    dg_table.AddData("", rowCount, DIFF_COLUMN)
                    dg_table.AddData("", rowCount, DAY_COLUMN)
                End If

                dg_table.AddData(m_structRowsData.mOperate, rowCount, OPERATE_COLUMN)
            Next
        Catch ex As Exception
            ' A failure is logged and the rows after the failing one stay unfilled, but the helper
            ' array below is still updated.
            WriteErrorToFile("Emergency Setting", "ConvertDataFromStructureToDataTable", 0, 0, ex.ToString)
        End Try

        ' ValueValidation restores rejected cells from help_array, so it is refreshed once the
        ' grid is filled.
        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' Rejects an empty or non-numeric entry, or one out of range, by putting back the help_array
    ''' value; otherwise it stores the text in help_array and the value in the row, then puts the
    ''' row back in the list.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim value As Object
        Dim minVal As Object = 0
        Dim maxVal As Object = 0
        ' Sign multiplier for the stored diff: -1 for HEAT rows to undo the negation shown on
        ' screen, 1 for all others.
        Dim minMaxVal As Short = 1

        value = dg_table.Item(row_num, col_num, -1)

        If value.ToString = "" Then ' checking empty cell
            dg_table.Item(row_num, col_num, -1) = help_array(row_num, col_num)
            Return
        End If

        If col_num = DIFF_COLUMN Or col_num = DAY_COLUMN Then
            ' Diff and day entries must pass both CheckMinus and IsNumeric before any range check.
            If Utilities.CheckMinus(value) = False Or IsNumeric(value) = False Then
                dg_table.Item(row_num, col_num, -1) = help_array(row_num, col_num)
                Return
            End If
        End If
        m_structRowsData = m_listStructRowsData(row_num)

        Select Case col_num

            Case DIFF_COLUMN

                ' For HEAT an entry such as -2.0 must lie between DiffToView(-25) and 0, and is
                ' stored as DiffToTransmit(-2.0) times -1.
                If m_structRowsData.mRelayGroup = RelayGroup.HEAT Then
                    minMaxVal = -1
                    maxVal = 0
                    minVal = DiffToView(-25)
                Else
                    maxVal = DiffToView(25)
                    minVal = DiffToView(0)
                End If

                If CheckMinMaxValue(value, minVal, maxVal) = False Then
                    ShowMinMaxMsg(CStr(Language("PB_Message5")), minVal, maxVal)
                    dg_table.Item(row_num, col_num, -1) = help_array(row_num, col_num)
                    Return
                End If

                help_array(row_num, col_num) = value

                ' Only climate-group rows take the new diff; NonConvertDiff is set to the same
                ' value so CopyDataForTransmit sends the edit.
                If IsClimateDevicesGroup() Then
                    m_structRowsData.EmergencyData.mDiff = DiffToTransmit(CSng(value)) * minMaxVal
                    m_structRowsData.NonConvertDiff = m_structRowsData.EmergencyData.mDiff

                End If

            Case DAY_COLUMN
                minVal = 0
                ' Day accepts 0 to 999 but is stored only for FAN rows; minMaxVal is still 1 here,
                ' so there is no sign change.
                maxVal = 999
                If CheckMinMaxValue(value, minVal, maxVal) = False Then
                    ShowMinMaxMsg(CStr(Language("PB_Message5")), minVal, maxVal)
                    dg_table.Item(row_num, col_num, -1) = help_array(row_num, col_num)
                    Return
                End If

                help_array(row_num, col_num) = value

                If m_structRowsData.mRelayGroup = RelayGroup.FAN And IsClimateDevicesGroup() Then
                    m_structRowsData.EmergencyData.mDay = CShort(value * minMaxVal)
                End If

            Case OPERATE_COLUMN

                If m_structRowsData.mRelayGroup = RelayGroup.FAN Then
                    ' The chosen combo text is turned back into its list position, which becomes
                    ' mOperation.
                    m_structRowsData.EmergencyData.mOperation = CByte(m_listStrMinVentTemp.IndexOf(CStr(dg_table.Item(row_num, col_num, -1))))
                End If

                If m_structRowsData.mRelayGroup = RelayGroup.OTHER Then
                    m_structRowsData.EmergencyData.mOperation = CByte(m_listStrOnOff.IndexOf(CStr(dg_table.Item(row_num, col_num, -1))))
                End If

        End Select

        ' The row is a structure, so the edited copy in m_structRowsData must be written back to
        ' the list to take effect.
        m_listStructRowsData.RemoveAt(row_num)
        m_listStructRowsData.Insert(row_num, m_structRowsData)

    End Sub

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' These checks test the DeviceName of whatever row m_structRowsData holds at the time of the
    ''' call.
    ''' </summary>
    Protected Function IsClimateDevicesGroup() As Boolean
        Return m_listStrobjRelayGroupName(RelayGroup.CLIMATE).Contains(m_structRowsData.DeviceName)
    End Function

    Protected Function IsHeateGroup() As Boolean
        Return m_listStrobjRelayGroupName(RelayGroup.HEAT).Contains(m_structRowsData.DeviceName)
    End Function

    Protected Function IsFanGroup() As Boolean
        Return m_listStrobjRelayGroupName(RelayGroup.FAN).Contains(m_structRowsData.DeviceName)
    End Function

    Protected Function IsCoolGroup() As Boolean
        Return m_listStrobjRelayGroupName(RelayGroup.COOL).Contains(m_structRowsData.DeviceName)
    End Function

    ''' <summary>
    ''' Checks HEAT, then FAN, then COOL; a name in none of these lists falls through to OTHER.
    ''' </summary>
    Private Function GetDeviceGroup() As RelayGroup

        If IsHeateGroup() Then
            Return RelayGroup.HEAT
        End If

        If IsFanGroup() Then
            Return RelayGroup.FAN
        End If

        If IsCoolGroup() Then
            Return RelayGroup.COOL
        End If

        Return RelayGroup.OTHER
    End Function


#End Region

End Class
