' Holds a 30-level target position table for zone inlets, inlets, attics, tunnels and curtains,
' with one grid column per device, exchanged with the controller under table command 55.
' InitializeTable sizes it from the program setup and connected relay groups. CopyDataForReceive
' decodes the buffer into VentAndCurtain records and SetDevicesColumnIndex files them by grid
' column. ConvertDataFromStructureToDataTable fills the grid, ValueValidation checks each edit
' against 0 to 100, UpdateStruct writes grid values back, and CopyDataForTransmit re-encodes the
' records in the order received.
Imports DalnoMex

Public Class VentAndCurtainLevelsLayer
    Inherits cPlatinumProTable

#Region " --- MEMBERS --- "

    ''' <summary>
    ''' Records in the order read from the buffer, used for transmit. The copies here and in the
    ''' sorted list share each level list, so level edits made through the sorted list are what gets
    ''' transmitted.
    ''' </summary>
    Protected m_listStructVentAndCurtain As New List(Of VentAndCurtain)
    ''' <summary>
    ''' Keyed by grid column index. Display and update read it by key position, so Keys(i - 1) is
    ''' grid column i only while indices run from 1 without gaps.
    ''' </summary>
    Protected m_SortedstructVentAndCurtain As New SortedList(Of Short, VentAndCurtain)

    Protected m_intNumberOfZoneInlet As Short
    Protected m_intNumberOfCurtains As Short
    Protected m_intNumberOfTunnel As Short
    Protected m_intNumberOfAttic As Short
    Protected m_intNumberOfVent As Short

    Protected Const AVG_VENT As Short = -1
    Protected Const AVG_VENT_COLUMN As Short = 1
    Protected Const DEVICES_START_COLUMN As Byte = 1

    ''' <summary>
    ''' Each is recorded once, the first time a device of the group is read while the field is still
    ''' 0. SetDevicesColumnIndex compares against it to restart that group's column offset.
    ''' </summary>
    Protected m_intFirstZoneDeviceNumber As Short      ' Holds the device number of the first zone inlet of each zone
    Protected m_intFirstCurtainDeviceNumber As Short   ' Holds the device number of the first curtain of each zone
    Protected m_intFirstTunnelDeviceNumber As Short    ' Holds the device number of the first tunnel of each zone
    Protected m_intTotalDevicesForRead As Short
#End Region

    ''' <summary>
    ''' The table size is read from the controller, and the vent panel stays hidden until
    ''' PrepareGridForDisplay finds a first tunnel level.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 55
        _ShowColumnsHeader = True
        enable_send_to = True
        m_boolShowVentPanel = False
        m_boolReadTableSizeFromController = True
    End Sub

    ''' <summary>
    ''' One column for levels plus one per enabled, connected group. Zone inlet, inlet and attic
    ''' columns need minimum ventilation on; curtains need natural ventilation YES or AUTO; tunnels
    ''' need tunnel ventilation or tunnel side vents.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTableTotalColumns = 1 ' for the level column
        m_intRecordSize = 34  '30 + 4    ' Lengthe in Bytes

        If m_objProgramSetup.MinimumVentilation = YES_NO.YES Then
            If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("ZoneInletOpen", TypeOfIO.RELAY) Then
                m_intNumberOfZoneInlet = 1
                ' Zone inlets get one average column, and in apart mode each connected zone inlet
                ' adds its own; for example, 2 connected give 3 columns.
                If m_objProgramSetup.ZoneInletOpMode = ZoneInletOperationMode.ZONE_INLET_OP_APART Then
                    m_intNumberOfZoneInlet += m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ZoneInletOpen", TypeOfIO.RELAY)
                End If
                m_intTableTotalColumns += m_intNumberOfZoneInlet
            End If

            If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("InletOpen", TypeOfIO.RELAY) Then
                m_intNumberOfVent = 1
                m_intTableTotalColumns += m_intNumberOfVent
            End If
            If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("AtticOpen", TypeOfIO.RELAY) Then
                m_intNumberOfAttic = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("AtticOpen", TypeOfIO.RELAY)
                m_intTableTotalColumns += m_intNumberOfAttic
            End If
        End If

        If m_objProgramSetup.NaturalVentilation = YES_NO.YES Or
        m_objProgramSetup.NaturalVentilation = YES_NO.YES Or
        m_objProgramSetup.NaturalVentilation = YES_NO.AUTO Then
            If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("CurtainOpen", TypeOfIO.RELAY) Then
                m_intNumberOfCurtains = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("CurtainOpen", TypeOfIO.RELAY)
                m_intTableTotalColumns += m_intNumberOfCurtains
            End If
        End If

        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("TunnelOpen", TypeOfIO.RELAY) Then
            If m_objProgramSetup.TunnelVentilation = YES_NO.YES _
            Or m_objProgramSetup.SideVentSelection = SIDE_VENT.TUNNEL Then
                m_intNumberOfTunnel = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelOpen", TypeOfIO.RELAY)
                m_intTableTotalColumns += m_intNumberOfTunnel
            End If
        End If

        ' Each column is one 34-byte record: a 4-byte ID and 30 level bytes. The level column
        ' counts too, so there is one fewer record to read than there are columns. For example, 9
        ' columns give 306 bytes and 8 records.
        m_intTotalTableDataSize = (m_intTableTotalColumns * m_intRecordSize)
        m_intTotalDevicesForRead = m_intTableTotalColumns - 1
    End Sub
    ''' <summary>
    ''' The header is the group's display name plus a space and the device number, except for groups
    ''' whose key contains INLET but not ZONE. Those share one column and show the name alone. For
    ''' example, zone inlet number 2 gets its name followed by " 2".
    ''' </summary>
    Protected Sub GetGridColumnHeaderString(ByVal DeviceID As UInt32, ByRef ColumnHeader As String)
        Dim Space As String = " " & m_objDevicesGroupsManager.DeviceNumber(DeviceID)

        If m_objDevicesGroupsManager.GroupKeyName(DeviceID).ToUpper.Contains("INLET") _
        And Not m_objDevicesGroupsManager.GroupKeyName(DeviceID).ToUpper.Contains("ZONE") Then Space = ""
        ColumnHeader = m_objDevicesGroupsManager.GroupNameForDisplay(DeviceID) & Space
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        ' The receive, update and validation loops also assume exactly 30 levels per device.
        m_intTableTotalRows = 30   '30_LEVELS
    End Sub
    ''' <summary>
    ''' Reads m_intTotalDevicesForRead records from offset 1 of conv_buf, passing one running offset
    ''' to every read: an ID, then the targets for levels 1 to 30. A NOT_CONNECTED_IO ID marks the
    ''' zone-inlet average record, headed "Inlet Avg."; any other ID takes its header from
    ''' GetGridColumnHeaderString.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()

        Try
            Dim IndexInConvBuf As Integer = DEVICES_START_COLUMN
            Dim VentStructureIndex As Integer
            Dim ID As UInt32
            Dim level As Byte
            Dim DeviceGroup As String = ""
            Dim NewVentStruct As VentAndCurtain

            For VentStructureIndex = 0 To m_intTotalDevicesForRead - 1
                NewVentStruct = New VentAndCurtain(30)
                Utilities.ElementConverterA(conv_buf, ID, DataDirection.FromBufferToVariable, IndexInConvBuf)
                NewVentStruct.VentType = ID

                If NewVentStruct.VentType <> Utilities.NOT_CONNECTED_IO Then
                    DeviceGroup = m_objDevicesGroupsManager.GroupKeyName(NewVentStruct.VentType)
                End If
                ' The first device number seen in each group lets SetDevicesColumnIndex restart
                ' that group's offset.
                Select Case DeviceGroup
                    Case "ZoneInletOpen"
                        If m_intFirstZoneDeviceNumber = 0 Then
                            m_intFirstZoneDeviceNumber = m_objDevicesGroupsManager.DeviceNumber(NewVentStruct.VentType)
                        End If
                    Case "TunnelOpen"
                        If m_intFirstTunnelDeviceNumber = 0 Then
                            m_intFirstTunnelDeviceNumber = m_objDevicesGroupsManager.DeviceNumber(NewVentStruct.VentType)
                        End If
                    Case "CurtainOpen"
                        If m_intFirstCurtainDeviceNumber = 0 Then
                            m_intFirstCurtainDeviceNumber = m_objDevicesGroupsManager.DeviceNumber(NewVentStruct.VentType)
                        End If
                End Select

                For LevelIndex As Byte = 1 To 30
                    Utilities.ElementConverterA(conv_buf, level, DataDirection.FromBufferToVariable, IndexInConvBuf)
                    NewVentStruct.listTargetPosition.Add(level)
                Next

                If NewVentStruct.VentType <> Utilities.NOT_CONNECTED_IO Then
                    GetGridColumnHeaderString(NewVentStruct.VentType, NewVentStruct.DeviceColumnHeader)
                Else   ' average column
                    NewVentStruct.DeviceColumnHeader = "Inlet Avg."
                End If
                m_listStructVentAndCurtain.Add(NewVentStruct)
            Next

            ' set the column's index based on the devices group
            SetDevicesColumnIndex()
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors CopyDataForReceive: from offset 1, each record writes its ID and then its levels in
    ''' list order, so the layout matches what was received.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()

        Try
            Dim IndexInConvBuf As Integer = DEVICES_START_COLUMN
            Dim ID As Integer
            For Each VentAndCurtain As VentAndCurtain In m_listStructVentAndCurtain
                ID = VentAndCurtain.VentType
                Utilities.ElementConverterA(conv_buf, ID, DataDirection.FromVariableToBuffer, IndexInConvBuf)

                For Each Level As Byte In VentAndCurtain.listTargetPosition
                    Utilities.ElementConverterA(conv_buf, Level, DataDirection.FromVariableToBuffer, IndexInConvBuf)
                Next

            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Column 1 is the average record, zone inlets start at column 2, then attics, the single inlet
    ''' column, tunnels, and curtains last. AddingToIndex is one offset shared by zone inlets,
    ''' tunnels and curtains, and it restarts at 0 on each group's first device number. For example,
    ''' with 3 zone-inlet columns, 1 attic, the inlet, 2 tunnels and 1 curtain: the average goes to
    ''' 1, zone inlets to 2 and 3, the attic to 4, the inlet to 5, tunnels to 6 and 7, and the
    ''' curtain to 8. SortedList.Add throws on a repeated index.
    ''' </summary>
    Protected Overridable Sub SetDevicesColumnIndex()
        Dim column_index As Byte = 1
        Dim AddingToIndex As Byte
        Dim AtticAddingToIndex As Byte = 0
        Dim DeviceGroupKeyName As String = ""

        ' VentStructure is a copy of the list element, so DeviceColumnIndex is set only on the
        ' copy stored in the sorted list.
        For Each VentStructure As VentAndCurtain In m_listStructVentAndCurtain
            If VentStructure.VentType = Utilities.NOT_CONNECTED_IO Then
                column_index = 1
                DeviceGroupKeyName = ""
            Else
                DeviceGroupKeyName = m_objDevicesGroupsManager.GroupKeyName(VentStructure.VentType)
            End If
            Select Case DeviceGroupKeyName
                Case "ZoneInletOpen"
                    If m_objDevicesGroupsManager.DeviceNumber(VentStructure.VentType) = m_intFirstZoneDeviceNumber Then
                        AddingToIndex = 0
                    End If
                    column_index = 2 + AddingToIndex
                    AddingToIndex += 1
                Case "AtticOpen"
                    column_index = 1 + m_intNumberOfZoneInlet + AtticAddingToIndex
                    AtticAddingToIndex += 1
                Case "InletOpen"
                    column_index = 1 + m_intNumberOfZoneInlet + m_intNumberOfAttic
                Case "TunnelOpen"
                    If m_objDevicesGroupsManager.DeviceNumber(VentStructure.VentType) = m_intFirstTunnelDeviceNumber Then
                        AddingToIndex = 0
                    End If
                    column_index = m_intNumberOfZoneInlet + m_intNumberOfAttic + m_intNumberOfVent + 1 + AddingToIndex
                    AddingToIndex += 1
                Case "CurtainOpen"
                    If m_objDevicesGroupsManager.DeviceNumber(VentStructure.VentType) = m_intFirstCurtainDeviceNumber Then
                        AddingToIndex = 0
                    End If
                    column_index = m_intNumberOfZoneInlet + m_intNumberOfAttic + m_intNumberOfVent + m_intNumberOfTunnel + 1 + AddingToIndex
                    AddingToIndex += 1
            End Select
            VentStructure.DeviceColumnIndex = column_index
            m_SortedstructVentAndCurtain.Add(column_index, VentStructure)
        Next
    End Sub
    ''' <summary>
    ''' Gives every column centred whole-number formatting and makes column 0 the frozen, read-only
    ''' level column. Any failure returns False instead of throwing.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Try
            dg_display.TheDataGrid.Visible = False

            For j As Integer = 0 To m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(j) = DataGridViewContentAlignment.MiddleCenter
                dg_display.ColumnFormat(j) = "{0:0}"
            Next

            dg_display.TheDataGrid.Columns(0).ReadOnly = True
            dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_Level")
            dg_display.TheDataGrid.Columns(0).Frozen = True
            dg_display.TheDataGrid.Columns(0).DividerWidth = 2

            ' Grid column i is headed from the i-th key of the sorted list.
            For i As Integer = 1 To m_listStructVentAndCurtain.Count
                dg_display.TheDataGrid.Columns(i).HeaderText = _
                    m_SortedstructVentAndCurtain(m_SortedstructVentAndCurtain.Keys(i - 1)).DeviceColumnHeader
            Next

            ' When the setup has a first tunnel level, the vent panel is shown and rows from that
            ' level down get a salmon header. For example, a first tunnel level of 25 colours rows
            ' 24 to 29, which are levels 25 to 30.
            If m_objProgramSetup.FirstTunnelLevel > 0 Then
                m_boolShowVentPanel = True
                ' Panel properties are built only while no helper strings exist yet.
                If m_structVentPanelProperties.CycleHelperStrings Is Nothing Then
                    m_structVentPanelProperties = New VentPanelProperties(0)
                    m_structVentPanelProperties.TunnelHelperString = Language.Item("PP_TunnelLevel")
                End If
                m_structVentPanelProperties.ShowTunnelHelper = True
                For i As Integer = 0 To m_intTableTotalRows - 1
                    If i >= m_objProgramSetup.FirstTunnelLevel - 1 Then
                        dg_display.TheDataGrid.Rows(i).HeaderCell.Style.BackColor = Color.LightSalmon
                    End If

                Next

            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim row_IIndex As Integer
        Try
            ' A table with only the level column has no devices, so the grid is left as is.
            If m_intTableTotalColumns = 1 Then
                Exit Sub
            End If
            For Each VentAndCyurtainStruct As VentAndCurtain In m_SortedstructVentAndCurtain.Values
                ' Column 0 gets level numbers 1 to 30 only where a cell is empty. Each device then
                ' fills its own column by DeviceColumnIndex, with row r holding the level r + 1
                ' target.
                For row_IIndex = 0 To m_intTableTotalRows - 1
                    ' add level
                    If dg_table(row_IIndex, 0) Is DBNull.Value Then dg_table(row_IIndex, 0) = row_IIndex + 1

                    dg_table(row_IIndex, VentAndCyurtainStruct.DeviceColumnIndex) = VentAndCyurtainStruct.listTargetPosition(row_IIndex)
                Next row_IIndex
            Next VentAndCyurtainStruct

            MyBase.UpdateHelpArray(dg_table)
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Try
            Dim row_IIndex As Integer

            Dim newVentCurtainStruct As VentAndCurtain
            For g_intTableCurrentColumn As Integer = 1 To m_intTableTotalColumns - 1
                ' VentAndCurtain is a structure, so the indexer returns a copy. It is removed and
                ' re-added under the same key, which keeps its sorted position and leaves
                ' Keys(column - 1) valid for the next pass.
                newVentCurtainStruct = m_SortedstructVentAndCurtain(m_SortedstructVentAndCurtain.Keys(g_intTableCurrentColumn - 1))
                m_SortedstructVentAndCurtain.Remove(newVentCurtainStruct.DeviceColumnIndex)
                For row_IIndex = 0 To 29
                    ' CByte throws on blank, non-numeric or out-of-byte values; ValueValidation
                    ' keeps accepted entries within 0 to 100.
                    newVentCurtainStruct.listTargetPosition(row_IIndex) = CByte(dg_table(row_IIndex, newVentCurtainStruct.DeviceColumnIndex))
                Next row_IIndex
                m_SortedstructVentAndCurtain.Add(newVentCurtainStruct.DeviceColumnIndex, newVentCurtainStruct)
            Next g_intTableCurrentColumn
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' A rejected edit is undone by restoring the last accepted value from help_array. Blank
    ''' entries, non-numeric entries and entries failing CheckMinus are restored silently, while
    ''' values outside 0 to 100 first show a message. Accepted values are saved to help_array so
    ''' later rejections fall back to them.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_val As Object = 0
        Dim max_val As Object = 100
        Dim l_userValueEntered As Object = dg_table.Item(row_num, col_num)

        Try
            If l_userValueEntered.ToString = "" Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
            ElseIf Not Utilities.CheckMinus(l_userValueEntered) Or Not IsNumeric(l_userValueEntered) Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
            ElseIf Utilities.CheckMinMaxValue(l_userValueEntered, min_val, max_val) Then
                help_array(row_num, col_num) = dg_table(row_num, col_num)
                'update all the columns with the same valuse as the target line (the first and last
                If m_objProgramSetup.ZoneInletOpMode = ZoneInletOperationMode.ZONE_INLET_OP_APART And col_num = 1 Then
                    For iCounter As Integer = 1 To m_intNumberOfZoneInlet - 1
                        dg_table(row_num, col_num + iCounter) = l_userValueEntered
                        help_array(row_num, col_num + iCounter) = dg_table(row_num, col_num + iCounter)
                    Next
                End If
            Else
                Utilities.ShowMinMaxMsg(Language.Item("PB_Message5"), min_val, max_val)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' One device's record: its ID, its 30 level targets, its grid column and its header. Every
    ''' read from a list yields a copy; only listTargetPosition, being a reference, is shared
    ''' between copies.
    ''' </summary>
    Public Structure VentAndCurtain
        Public VentType As Int32
        Public listTargetPosition As List(Of Byte)
        Public DeviceColumnIndex As Byte
        Public DeviceColumnHeader As String
        ''' <summary>
        ''' Creates the level list; a default-constructed record has none, so CopyDataForReceive
        ''' builds records through this constructor.
        ''' </summary>
        Public Sub New(ByVal stam As Byte)
            listTargetPosition = New List(Of Byte)
        End Sub
        Public Sub SetColumnIndex(ByVal ColIndex As Byte)
            DeviceColumnIndex = ColIndex
        End Sub
    End Structure
End Class
