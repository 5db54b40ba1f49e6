' Keeps one record per input/output card channel, each holding a fan ID, an assigned device and a
' type, and moves these records between the controller frame, a data grid and back.
' CopyDataForReceive fills m_listStructJalberaDrive from conv_buf.
' ConvertDataFromStructureToDataTable renders the list into four grid columns, and ValueValidation
' checks edits to the device columns against devices already connected in each group and devices
' chosen in other rows. UpdateStruct writes the grid back into the list, and CopyDataForTransmit
' writes the list into conv_buf in the same field order. m_structMDF is a scratch record shared by
' all of these steps, so after any call it holds only the last row processed.
Imports DalnoMex

Public Class JalberaDrive
    Inherits cPlatinumProTable

#Region "Structures"

    ' structure of Jalbera Drive Details
    Private Structure JalberaDriveStruct
        ''' <summary>
        ''' The send and receive routines convert these fields in declaration order. FanDev is a
        ''' combined device ID compared against NONE_DEVICE_ID, and FanType is used as an index into
        ''' m_strJalberaDriveType.
        ''' </summary>
        Dim FanID As Short
        Dim FanDev As Integer
        Dim FanType As Short
    End Structure

#End Region

    ''' <summary>
    ''' Working copy of one row, overwritten row by row in every loop of this class.
    ''' </summary>
    Private m_structMDF As JalberaDriveStruct

    Private m_listStructJalberaDrive As New List(Of JalberaDriveStruct)
    ''' <summary>
    ''' Type names looked up by FanType when the grid is filled; filled in the constructor with six
    ''' entries.
    ''' </summary>
    Private m_strJalberaDriveType() As String
    ''' <summary>
    ''' Device numbers already connected in the TunnelFan group, filled by GetConnectedDevices and
    ''' emptied at the end of ValueValidation.
    ''' </summary>
    Private m_listConnectedTunnelFans As New List(Of Short)
    ''' <summary>
    ''' Tunnel fan numbers typed into grid rows other than the one being validated, filled by
    ''' GetDtJalberaDriveDevices.
    ''' </summary>
    Private m_listDtJalberaDriveTunnelFans As New List(Of Short)
    Private m_listDtJalberaDriveExhaustFans As New List(Of Short)
    Private m_listConnectedExhaustFans As New List(Of Short)

    ''' <summary>
    ''' Counts returned by the devices manager; ValueValidation compares them with each group's
    ''' upper limit to decide whether a free number can still be picked.
    ''' </summary>
    Private NumberOfTunnelFansConnectedInGroup As Short
    Private NumberOfExhaustFansConnectedInGroup As Short

#Region "Properties"

    ' list of Jalbera Drives. used to send and ask for the controller for its definitions
    Public ReadOnly Property JalberaDriveList()
        Get
            ' Returns the list object itself, so a caller that changes it changes the rows this
            ' table sends and displays.
            Return m_listStructJalberaDrive
        End Get
    End Property

    Protected Property TableStructData() As Object

        Get
            Return m_structMDF
        End Get
        Set(ByVal Value)

        End Set
    End Property

#End Region

    ' constructor
    Public Sub New()
        m_intTableCommandID = 257
        _ShowColumnsHeader = True
        enable_send_to = True
        m_boolReadTableSizeFromController = True
        ' Len of the structure adds the field sizes: 2 for each Short and 4 for the Integer,
        ' giving 8.
        m_intRecordSize = Len(m_structMDF)
        ' ReDim with upper bound 5 creates six slots, indices 0 to 5.
        ReDim m_strJalberaDriveType(5)
        m_strJalberaDriveType(0) = "VX51HR"
        m_strJalberaDriveType(1) = "VX51HO"
        m_strJalberaDriveType(2) = "VX51HE"
        m_strJalberaDriveType(3) = "VX55HO"
        m_strJalberaDriveType(4) = "VX55HR"
        m_strJalberaDriveType(5) = "VX55HE"
    End Sub

#Region "Initialization Functions"
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

#End Region

#Region "Send & Receive Functions"
    ' get the Jalbera Drives from the controller (frame)
    Protected Overrides Sub CopyDataForReceive()

        ' Read position in conv_buf, starting at 1 and shared by all fields of all rows.
        Dim r As Integer = 1

        'get from frame - CONVERT must be in the same order as in the controller
        ' *** ATTENTION *** string type must be in the end
        m_intTableTotalRows = m_objConfigurator.TotalCardChannels(CARD_KIND.INPUT_OUTPUT_CARD)
        ' The row count comes from the number of input/output card channels, not from the frame
        ' itself.
        For i As Integer = 0 To m_intTableTotalRows - 1
            ' Resets every field to zero before the next row is read into it.
            m_structMDF = Nothing
            Utilities.ElementConverterA(conv_buf, m_structMDF.FanID, DataDirection.DataReceived, r)
            Utilities.ElementConverterA(conv_buf, m_structMDF.FanDev, DataDirection.DataReceived, r)
            Utilities.ElementConverterA(conv_buf, m_structMDF.FanType, DataDirection.DataReceived, r)
            ' Rows are appended to whatever the list already holds.
            m_listStructJalberaDrive.Add(m_structMDF)
        Next
    End Sub

    ' send the Jalbera Drives to the controller (frame)
    Protected Overrides Sub CopyDataForTransmit()
        Dim r As Integer = 1

        ' Uses the row count set on receive, so the list must hold at least m_intTableTotalRows
        ' entries or the indexer throws ArgumentOutOfRangeException.
        For i As Integer = 0 To m_intTableTotalRows - 1
            m_structMDF = m_listStructJalberaDrive(i) ' from arrived to transmit, because row and columns number are not arrived from the controller
            Utilities.ElementConverterA(conv_buf, m_structMDF.FanID, DataDirection.DataToBeSent, r)
            Utilities.ElementConverterA(conv_buf, m_structMDF.FanDev, DataDirection.DataToBeSent, r)
            Utilities.ElementConverterA(conv_buf, m_structMDF.FanType, DataDirection.DataToBeSent, r)
        Next
    End Sub
#End Region

#Region "Display Functions"

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        ' FanID comes from the controller and cannot be edited.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_JalberaDrive_FanID")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_JalberaDrive1") & "/" & Language("PP_JalberaDrive2")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_StirFanNumber")
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("PP_Type")
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.ColumnHeadersHeight = 25

        ' Columns 1 and 3 become drop-down cells; column 2 stays a free text cell whose value
        ' ValueValidation checks.
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_display.CellPresentation(i, 1) = New DataGridViewComboBoxCell
            dg_display.CellPresentation(i, 3) = New DataGridViewComboBoxCell
        Next

        'Dev Num
        For i As Integer = 0 To m_intTableTotalRows - 1
            ' The choices come from the keys PP_JalberaDrive0 to PP_JalberaDrive2. Key 0 is the
            ' text used for a row with no fan.
            For num_devs As Integer = 0 To 2
                dg_display.ComboCellList(i, 1) = Language("PP_JalberaDrive" & num_devs)
            Next
        Next

        'Type
        For i As Integer = 0 To m_intTableTotalRows - 1
            ' The type choices are the enum member names from VX51HR through VX55HE, in enum
            ' order.
            For kinds As JalberaDriveTypes = JalberaDriveTypes.VX51HR To JalberaDriveTypes.VX55HE
                dg_display.ComboCellList(i, 3) = kinds.ToString
            Next
        Next

        Return True
    End Function

#End Region

    Public Overrides Sub SetRowsAndColsNum()

        ' Only the column count is set here; the row count is set from the channel count in
        ' CopyDataForReceive.
        m_intTableTotalColumns = 4

    End Sub

#Region "Datagrid Functions"
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        'fill the table using AddData function
        For i As Integer = 0 To (m_intTableTotalRows - 1)
            m_structMDF = m_listStructJalberaDrive(i)
            dg_table.AddData(m_structMDF.FanID, i, 0)
            ' An assigned device shows its group name in column 1 and its device number in column
            ' 2, both looked up by the devices manager.
            If m_structMDF.FanDev <> m_objDevicesGroupsManager.NONE_DEVICE_ID Then
                dg_table.AddData(m_objDevicesGroupsManager.GroupNameForDisplay(m_structMDF.FanDev), i, 1)
                dg_table.AddData(m_objDevicesGroupsManager.DeviceNumber(m_structMDF.FanDev), i, 2)
            Else
                ' An unassigned fan shows the key 0 text and device number 0.
                dg_table.AddData(Language("PP_JalberaDrive" & 0), i, 1)
                dg_table.AddData(0, i, 2)
            End If
            ' FanType is used as an index into m_strJalberaDriveType, so it must be 0 to 5. Any
            ' other value throws IndexOutOfRangeException here.
            dg_table.AddData(m_strJalberaDriveType(m_structMDF.FanType), i, 3)
        Next

        'help array
        UpdateHelpArray(dg_table)

    End Sub

    'Convert table to data
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Dim rowIndex As Integer
        Dim destinationDeviceID As DeviceID

        For rowIndex = 0 To (m_intTableTotalRows - 1)
            m_structMDF = m_listStructJalberaDrive(rowIndex)
            ' Seeds the ID with the stored value; GroupID and DeviceNumber are then set on it
            ' before DeviceID is read back.
            destinationDeviceID.DeviceID = m_structMDF.FanDev
            ' The removal here and the Insert below replace the entry at the same index, so list
            ' order stays matched to grid rows.
            m_listStructJalberaDrive.RemoveAt(rowIndex)

            ' The column 1 text is compared with the literal "None".
            If dg_table.Item(rowIndex, 1).ToString() = "None" Then
                m_structMDF.FanDev = m_objDevicesGroupsManager.NONE_DEVICE_ID
                ' Nothing assigned to a Short gives 0.
                m_structMDF.FanType = Nothing
            Else
                ' Spaces are removed so a display name such as "Tunnel Fan" becomes "TunnelFan",
                ' the form used for group names in GetConnectedDevices.
                destinationDeviceID.GroupID = m_objDevicesGroupsManager.GetGroupID(dg_table.Item(rowIndex, 1).ToString().Replace(" ", ""), TypeOfIO.Input_Output_Card)
                ' The grid shows device numbers from 1, while the stored number starts at 0: a
                ' grid value of 3 is stored as 2.
                destinationDeviceID.DeviceNumber = dg_table.Item(rowIndex, 2) - 1
                m_structMDF.FanDev = destinationDeviceID.DeviceID
                m_structMDF.FanType = dg_display.Item(rowIndex, 3)
            End If

            'New list order is the same as in datagrid table
            m_listStructJalberaDrive.Insert(rowIndex, m_structMDF)
        Next
    End Sub

    'Used to get the number of connected (to the group) devices at the beginning of the group, 
    'and add each device number to a list in order to avoid the user option to duplicate the device number in the insert field (from datagrid)
    Protected Sub GetConnectedDevices()
        ' Asks the devices manager for each group's connected count and then, index by index, for
        ' each connected device number.
        NumberOfTunnelFansConnectedInGroup = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelFan", TypeOfIO.Input_Output_Card)
        NumberOfExhaustFansConnectedInGroup = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.Input_Output_Card)
        'Tunnel Fan
        For tunnelFanIndex As Integer = 0 To (NumberOfTunnelFansConnectedInGroup - 1)
            ' Entries are appended, so the lists must be emptied between calls; ValueValidation
            ' does this at its end.
            m_listConnectedTunnelFans.Add(m_objDevicesGroupsManager.ConnectedDeviceNumber("TunnelFan", tunnelFanIndex))
        Next
        'Exhaust Fan
        For exhaustFanIndex As Integer = 0 To (NumberOfExhaustFansConnectedInGroup - 1)
            m_listConnectedExhaustFans.Add(m_objDevicesGroupsManager.ConnectedDeviceNumber("ExhaustFan", exhaustFanIndex))
        Next
    End Sub

    'Get what devices are used in the datagrid table
    Protected Sub GetDtJalberaDriveDevices(ByVal row_num As Integer, ByRef dg_table As datagridTable)
        ' Skips row_num, so the edited row's own current number does not count as taken.
        For r As Integer = 0 To (m_intTableTotalRows - 1)
            If dg_table.Item(r, 1) = "Tunnel Fan" AndAlso r <> row_num Then
                m_listDtJalberaDriveTunnelFans.Add(dg_table.Item(r, 2))
            ElseIf dg_table.Item(r, 1) = "Exhaust Fan" AndAlso r <> row_num Then
                m_listDtJalberaDriveExhaustFans.Add(dg_table.Item(r, 2))
            End If
        Next
    End Sub

    'Limit the values to specific number range
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim minimal_value, maximal_value As Object
        ' Serves as the upper limit for exhaust fan numbers, 20.
        Dim minimalExhaust As Short = 20
        ' Reused below to hold the result of searching the other rows' numbers.
        Dim minimalTunnel As Short = 0
        Dim maximal As Short
        ' Device numbers start at 1; these two values are also what the range message shows.
        minimal_value = 1
        maximal_value = 0

        ' The tunnel fan limit is 20 on Platinum2000 and 30 on other controllers.
        If m_enumPlatinumType = ControllerType.Platinum2000 Then
            maximal = 20
        Else
            maximal = 30
        End If

        'Get the devices configured in the system
        GetConnectedDevices()
        ' Both helpers must run before the Select, because the search lists they fill are read in
        ' every branch.
        GetDtJalberaDriveDevices(row_num, dg_table)

        Select Case col_num
            Case 1
                Select Case CStr(dg_table.Item(row_num, 1))
                    Case "Exhaust Fan"
                        maximal_value = minimalExhaust
                        ' Changing the group in column 1 picks the lowest free number for column 2
                        ' automatically, provided the group is not already full.
                        If NumberOfExhaustFansConnectedInGroup < minimalExhaust Then
                            For deviceNum As Integer = 1 To minimalExhaust
                                ' List.Find returns 0 when nothing matches, and real numbers start
                                ' at 1, so 0 means free. Example: connected exhaust fans 1 and 2,
                                ' another row uses 3, so 4 is picked. If every number up to the
                                ' limit is taken, column 2 keeps its value.
                                Dim connection_flag As Short = m_listConnectedExhaustFans.Find(Function(x As Integer) x = deviceNum)
                                minimalTunnel = m_listDtJalberaDriveExhaustFans.Find(Function(x As Integer) x = deviceNum)
                                If connection_flag = 0 AndAlso minimalTunnel = 0 Then
                                    dg_table.Item(row_num, 2) = deviceNum
                                    help_array(row_num, 2) = deviceNum
                                    Exit For
                                End If
                            Next
                        Else
                            ' The group already has as many connected devices as its limit, so
                            ' only the allowed range is shown.
                            Utilities.ShowMinMaxMsg(Language("PP_Message5"), minimal_value, maximal_value)
                        End If
                    Case "Tunnel Fan"
                        maximal_value = maximal
                        If NumberOfTunnelFansConnectedInGroup < maximal Then
                            For deviceNum As Integer = 1 To maximal
                                Dim connection_flag As Short = m_listConnectedTunnelFans.Find(Function(x As Integer) x = deviceNum)
                                minimalTunnel = m_listDtJalberaDriveTunnelFans.Find(Function(x As Integer) x = deviceNum)
                                If connection_flag = 0 AndAlso minimalTunnel = 0 Then
                                    dg_table.Item(row_num, 2) = deviceNum
                                    help_array(row_num, 2) = deviceNum
                                    Exit For
                                End If
                            Next
                        Else
                            Utilities.ShowMinMaxMsg(Language("PP_Message5"), minimal_value, maximal_value)
                        End If
                    Case "None"
                        ' A row with no device always shows device number 0.
                        dg_table.Item(row_num, 2) = 0
                End Select
            Case 2
                Dim value As Object

                value = dg_table.Item(row_num, col_num)

                Select Case CStr(dg_table.Item(row_num, 1))
                    Case "Exhaust Fan"
                        maximal_value = minimalExhaust
                        ' The typed value must lie from 1 to 20; for example 25 shows the 1 to 20
                        ' message and the previous value comes back from help_array.
                        If (value <= minimalExhaust) AndAlso (value >= minimal_value) Then
                            Dim connection_flag As Short = m_listConnectedExhaustFans.Find(Function(x As Integer) x = value)
                            minimalTunnel = m_listDtJalberaDriveExhaustFans.Find(Function(x As Integer) x = value)
                            If (connection_flag = 0) AndAlso (minimalTunnel = 0) Then
                                dg_table.Item(row_num, 2) = value
                                help_array(row_num, col_num) = value
                            Else
                                ' A number already connected, or used by another row, is replaced
                                ' by the last accepted value without a message.
                                dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                            End If
                        Else
                            Utilities.ShowMinMaxMsg(Language("PP_Message5"), minimal_value, maximal_value)
                            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                        End If
                    Case "Tunnel Fan"
                        maximal_value = maximal
                        ' On Platinum2000 the limit is 20, so 25 is rejected; on other controllers
                        ' 25 passes the range check and only the taken check remains.
                        If (value <= maximal) AndAlso (value >= minimal_value) Then
                            Dim connection_flag As Short = m_listConnectedTunnelFans.Find(Function(x As Integer) x = value)
                            minimalTunnel = m_listDtJalberaDriveTunnelFans.Find(Function(x As Integer) x = value)
                            If (connection_flag = 0) AndAlso (minimalTunnel = 0) Then
                                dg_table.Item(row_num, 2) = value
                                help_array(row_num, col_num) = value
                            Else
                                dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                            End If
                        Else
                            Utilities.ShowMinMaxMsg(Language("PP_Message5"), minimal_value, maximal_value)
                            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                        End If
                    Case "None"
                        maximal_value = 0
                        minimal_value = 0
                        ' For a row with no device, any positive number shows a 0 to 0 range
                        ' message, and column 2 is set to 0 in either case.
                        If value > maximal_value Then
                            Utilities.ShowMinMaxMsg(Language("PP_Message5"), minimal_value, maximal_value)
                        End If
                        dg_table.Item(row_num, 2) = 0
                End Select
        End Select

        'Clearing the datalists after the datagrid finishes the action
        m_listConnectedTunnelFans.Clear()
        ' The helper routines only append, so without this clearing each later validation would
        ' also see the numbers collected for earlier edits.
        m_listDtJalberaDriveTunnelFans.Clear()
        m_listDtJalberaDriveExhaustFans.Clear()
        m_listConnectedExhaustFans.Clear()
    End Sub

#End Region

#Region "Variable Function"

    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))

    End Sub
#End Region

End Class
