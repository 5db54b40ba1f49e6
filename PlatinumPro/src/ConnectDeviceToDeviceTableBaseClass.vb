' Maps each master device to at most one slave device from a single slave group and shows the
' pairs in a three-column grid: master name, a None/group combo, and the slave number. Rows are
' received as pairs of integer IDs. ReadChaneData turns each slave ID into a display number, and
' UpdateStruct turns display numbers back into IDs before CopyDataForTransmit writes them. Two
' sorted sets split the slave group's existing numbers into taken and still free. Loading, the
' combo handler and ValueValidation all keep that split in step. help_array holds each cell's last
' accepted value, and edits that fail validation are reverted to it.
Imports DalnoMex

Public Class ConnectDeviceToDeviceTableBaseClass
    Inherits cPlatinumProTable

    'Master data structure
    Structure structDevicesChangeData
        Public mMasterDeviceID As Integer
        Public mSlaveDeviceID As Integer
    End Structure

    'Table structure
    Structure structChaneDevicesSetup

        ''' <summary>
        ''' The only part of a row that is sent or received; the other member is derived from it on
        ''' receive.
        ''' </summary>
        Dim mStructDatacesChangeData As structDevicesChangeData
        'Below members used Only for display and not state in the structure
        Dim mSlaveDeviceNumber As Byte

    End Structure

    Protected m_listStructTableSetup As New List(Of structChaneDevicesSetup)
    Protected m_structTableSetup As structChaneDevicesSetup

    ''' <summary>
    ''' Slave numbers currently assigned to some master; a number may appear here at most once for
    ''' validation to reject duplicates.
    ''' </summary>
    Protected m_listintSelecteSelaveDeviceNumbers As New List(Of Short)
    ''' <summary>
    ''' Every slave number that exists in the slave group, filled once in InitializeTable.
    ''' </summary>
    Protected m_listExistSlaveDevicesNumber As SortedSet(Of Short)
    ''' <summary>
    ''' Existing numbers not yet assigned; being sorted, its first element is the lowest free
    ''' number.
    ''' </summary>
    Protected m_listAvailbleSlaveDevicesNumber As SortedSet(Of Short)

    Protected Const MASTER_DEVICE_COLUMN As Byte = 0
    Protected Const SLAVE_DEVICE_SELECT_COLUMN As Byte = 1
    Protected Const SLAVE_DEVICE_NUMBER_COLUMN As Byte = 2

    Protected MASTER_DEVICE_COLUMN_HEADER_TEXT As String
    Protected SLAVE_DEVICE_SELECT_COLUMN_HEADER_TEXT As String
    Protected DEVICE_NUMBER_COLUMN_HEADER_TEXT As String = ""
    Protected NONE_STRING As String

    ''' <summary>
    ''' Predicate used by the combo handler to decide whether a cell value means "slave selected".
    ''' </summary>
    Protected SlaveSelected As Func(Of Object, Boolean)
    Protected m_listStrMasterDevicesGroups As New List(Of String)
    Protected m_strSlaveDeviceGroupName As String
    Protected m_strSlaveDeviceGroupDisplayName As String
    Protected m_enumSlaveDeviceCardKind As CARD_KIND

    ''' <summary>
    ''' Chooses how rows per master group are counted: maximum devices (first bank) when True,
    ''' connected devices (second bank) when False.
    ''' </summary>
    Protected m_boolDisplayMasterMaxDevices As Boolean = False

    Public Sub New()
        DisposeObject(m_objDtForDownGrid)
        m_boolShowDownGrid = False
        SlaveSelected = AddressOf IsSlaveSelected
        ' Record size is taken from the two Integer IDs only, so the display-only slave number
        ' never counts toward the record length.
        m_intRecordSize = Len(m_structTableSetup.mStructDatacesChangeData)
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' m_strSlaveDeviceGroupName and m_enumSlaveDeviceCardKind must already be set by the
        ' derived class before this runs.
        m_listExistSlaveDevicesNumber = New SortedSet(Of Short)(m_objDevicesGroupsManager.GroupDevicesNumbers(m_strSlaveDeviceGroupName, m_enumSlaveDeviceCardKind, True))
        ' Starts with every existing number free; ReadChaneData then removes those already in use.
        m_listAvailbleSlaveDevicesNumber = New SortedSet(Of Short)(m_listExistSlaveDevicesNumber)
        NONE_STRING = Language.Item("PP_NONE")
        m_intTotalTableDataSize = 0
        ' One row per device across all master groups, e.g. groups of 4 and 3 devices give 7 rows
        ' and, with 8-byte records, a data size of 56.
        For Each masterDeviceGroup As String In m_listStrMasterDevicesGroups
            If m_boolDisplayMasterMaxDevices Then
                m_intTableTotalRows += m_objDevicesGroupsManager.MaxDevicesInGroup(masterDeviceGroup, TypeOfIO.FirstBank)
            Else
                m_intTableTotalRows += m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup(masterDeviceGroup, TypeOfIO.SecondBank)
            End If
        Next
        m_intTotalTableDataSize = m_intTableTotalRows * m_intRecordSize
    End Sub

    Protected Overrides Sub CopyDataForReceive()


        ' The same index is passed ByRef to every read, so all rows are read one after another
        ' from one buffer position.
        Dim local_index As Integer = 1

        For row As Integer = 0 To m_intTableTotalRows - 1
            m_structTableSetup = New structChaneDevicesSetup
            ReadChaneData(m_structTableSetup, local_index)
            m_listStructTableSetup.Add(m_structTableSetup)
        Next

    End Sub

    ''' <summary>
    ''' Fills both IDs from the receive buffer, master first and then slave, so the field order must
    ''' match WriteChaneData.
    ''' </summary>
    Protected Sub ReadChaneData(ByRef ChaneDataStruct As structChaneDevicesSetup, ByRef index As Integer)

        ElementConverterA(conv_buf, ChaneDataStruct.mStructDatacesChangeData.mMasterDeviceID, DataDirection.FromStructToTable, index)
        ElementConverterA(conv_buf, ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID, DataDirection.FromStructToTable, index)
        Dim slaveDeviceII As Integer = ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID
        Dim noneDeviceID As Integer = m_objDevicesGroupsManager.NONE_DEVICE_ID

        ' A slave ID counts as real only if it is positive and not NONE_DEVICE_ID, and only when
        ' the slave group has any devices; otherwise the slave number stays 0 and the row shows
        ' None.
        If (m_listExistSlaveDevicesNumber.Count > 0) AndAlso (ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID > 0 And ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID <> m_objDevicesGroupsManager.NONE_DEVICE_ID) Then
            m_listintSelecteSelaveDeviceNumbers.Add(m_objDevicesGroupsManager.DeviceNumber(ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID))
            m_listAvailbleSlaveDevicesNumber.Remove(m_objDevicesGroupsManager.DeviceNumber(ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID))
            ChaneDataStruct.mSlaveDeviceNumber = m_objDevicesGroupsManager.DeviceNumber(ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID)
        End If


    End Sub

    Protected Sub WriteChaneData(ChaneDataStruct As structChaneDevicesSetup, ByRef index As Integer)

        ' Both 0 and NONE_DEVICE_ID are written out as NONE_DEVICE_ID, so an unassigned slave
        ' always goes out in one form.
        If ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID <> 0 And ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID <> m_objDevicesGroupsManager.NONE_DEVICE_ID Then
            ElementConverterA(conv_buf, ChaneDataStruct.mStructDatacesChangeData.mMasterDeviceID, DataDirection.FromTableToStruct, index)
            ElementConverterA(conv_buf, ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID, DataDirection.FromTableToStruct, index)
        Else
            ElementConverterA(conv_buf, ChaneDataStruct.mStructDatacesChangeData.mMasterDeviceID, DataDirection.FromTableToStruct, index)
            ElementConverterA(conv_buf, m_objDevicesGroupsManager.NONE_DEVICE_ID, DataDirection.FromTableToStruct, index)
        End If
    End Sub

    ''' <summary>
    ''' Relies on m_listStructTableSetup holding one entry per row, which UpdateStruct should have
    ''' refreshed from the grid first.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        Dim local_index As Integer = 1

        For row As Integer = 0 To m_intTableTotalRows - 1
            m_structTableSetup = m_listStructTableSetup(row)
            WriteChaneData(m_structTableSetup, local_index)
        Next

    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.TheDataGrid.Columns(0).HeaderText = MASTER_DEVICE_COLUMN_HEADER_TEXT
        dg_display.TheDataGrid.Columns(1).HeaderText = SLAVE_DEVICE_SELECT_COLUMN_HEADER_TEXT
        dg_display.TheDataGrid.Columns(2).HeaderText = DEVICE_NUMBER_COLUMN_HEADER_TEXT

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        For col As Integer = 1 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(col) = DataGridViewContentAlignment.MiddleCenter
        Next
        ' The select column becomes a combo whose items are filled per row below.
        dg_display.ColumnPresentation(SLAVE_DEVICE_SELECT_COLUMN) = New DataGridViewComboBoxCell

        ' Extra yes/no combo columns depend on memory version, table command and table version;
        ' column 6 or 5 is chosen by table version and platinum type.
        If MyBase.MemoryVersion >= 17 Then
            If m_intTableCommandID = 54 Then
                If MyBase.Table_Version = 3 And MyBase.PlatinumType <> 1103 Then

                    dg_display.ColumnPresentation(6) = New DataGridViewComboBoxCell
                    For row As Integer = 0 To m_intTableTotalRows - 1
                        dg_display.ComboCellList(row, 6) = Language("PP_Yes_No0")
                        dg_display.ComboCellList(row, 6) = Language("PP_Yes_No1")
                    Next
                Else

                    dg_display.ColumnPresentation(5) = New DataGridViewComboBoxCell
                    For row As Integer = 0 To m_intTableTotalRows - 1
                        dg_display.ComboCellList(row, 5) = Language("PP_Yes_No0")
                        dg_display.ComboCellList(row, 5) = Language("PP_Yes_No1")
                    Next
                End If
            Else

                dg_display.ColumnPresentation(6) = New DataGridViewComboBoxCell
                dg_display.ComboCellList(0, 6) = Language("PP_Yes_No0")
                dg_display.ComboCellList(0, 6) = Language("PP_Yes_No1")
            End If
        End If



        ' Every row offers None; the slave group name is offered only when the group has devices,
        ' so an empty group can only show None.
        For row As Integer = 0 To m_intTableTotalRows - 1
            dg_display.ComboCellList(row, SLAVE_DEVICE_SELECT_COLUMN) = NONE_STRING

            If m_listExistSlaveDevicesNumber.Count > 0 Then
                dg_display.ComboCellList(row, SLAVE_DEVICE_SELECT_COLUMN) = m_strSlaveDeviceGroupDisplayName
            End If
        Next

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' The slave number column is locked when no device of the slave group is connected; DB438
        ' cards are checked on the second bank, other cards on the first.
        If m_enumSlaveDeviceCardKind = dalnoMex.CARD_KIND.DB438 Then
            If (Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(m_strSlaveDeviceGroupName, TypeOfIO.SecondBank)) Then
                dg_display.TheDataGrid.Columns(2).ReadOnly = True
            End If
        Else
            If (Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(m_strSlaveDeviceGroupName, TypeOfIO.FirstBank)) Then
                dg_display.TheDataGrid.Columns(2).ReadOnly = True
            End If
        End If

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 3

    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)


        For row As Integer = 0 To m_intTableTotalRows - 1
            m_structTableSetup = m_listStructTableSetup(row)
            AddChaneDataToTable(m_structTableSetup, dg_table, row)
        Next

        MyBase.UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Master column shows the group display name followed directly by the device number, with no
    ''' separator added here; slave number 0 shows None in the combo column.
    ''' </summary>
    Protected Sub AddChaneDataToTable(ChaneDataStruct As structChaneDevicesSetup, ByRef dg_table As datagridTable, row As Short)

        dg_table.AddData(m_objDevicesGroupsManager.GroupNameForDisplay(ChaneDataStruct.mStructDatacesChangeData.mMasterDeviceID) & m_objDevicesGroupsManager.DeviceNumber(ChaneDataStruct.mStructDatacesChangeData.mMasterDeviceID), row, MASTER_DEVICE_COLUMN)

        If ChaneDataStruct.mSlaveDeviceNumber = 0 Then
            dg_table.AddData(NONE_STRING, row, SLAVE_DEVICE_SELECT_COLUMN)
        Else
            dg_table.AddData(m_strSlaveDeviceGroupDisplayName, row, SLAVE_DEVICE_SELECT_COLUMN)
        End If

        dg_table.AddData(ChaneDataStruct.mSlaveDeviceNumber, row, SLAVE_DEVICE_NUMBER_COLUMN)

    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        ' List(Of structure) returns a copy from its indexer, so each row is taken out, changed
        ' ByRef and put back at the same position.
        For row As Integer = 0 To m_intTableTotalRows - 1
            m_structTableSetup = m_listStructTableSetup(row)
            m_listStructTableSetup.RemoveAt(row)
            UpdateStructWithChaneData(m_structTableSetup, dg_table, dg_display, row)
            m_listStructTableSetup.Insert(row, m_structTableSetup)
        Next

    End Sub


    ''' <summary>
    ''' Rebuilds only the slave ID from the slave number cell; the master ID is left as received.
    ''' </summary>
    Protected Sub UpdateStructWithChaneData(ByRef ChaneDataStruct As structChaneDevicesSetup, ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, ByVal row As Short)

        ChaneDataStruct.mSlaveDeviceNumber = dg_table.Item(row, SLAVE_DEVICE_NUMBER_COLUMN)
        ' Defaults to NONE_DEVICE_ID, so a number of 0 or less stores no slave.
        ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID = m_objDevicesGroupsManager.NONE_DEVICE_ID
        If ChaneDataStruct.mSlaveDeviceNumber > 0 Then

            ' The device number is turned into an ID with IO type AOPower for DB438 cards and DC
            ' for all others.
            If m_enumSlaveDeviceCardKind = dalnoMex.CARD_KIND.DB438 Then
                ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID = m_objDevicesGroupsManager.ToDeviceID(m_strSlaveDeviceGroupName, ChaneDataStruct.mSlaveDeviceNumber, DeviceIOType.AOPower)
            Else
                ChaneDataStruct.mStructDatacesChangeData.mSlaveDeviceID = m_objDevicesGroupsManager.ToDeviceID(m_strSlaveDeviceGroupName, ChaneDataStruct.mSlaveDeviceNumber, DeviceIOType.DC)
            End If
        End If
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        'validate the value the user inserted to the datagrid
        Dim min As Object, max As Object
        min = 0 : max = 0
        Dim current_val As Object
        current_val = dg_table(row_num, col_num)

        Dim slave As Object
        slave = dg_table(row_num, 2)

        ' Combo changes have their own handler and skip the numeric checks below.
        If col_num = SLAVE_DEVICE_SELECT_COLUMN Then
            ValidateSlaveComboSelection(row_num, col_num, dg_table)
            Exit Sub
        End If

        ' An empty, negative or non-numeric entry is reverted to the last accepted value in
        ' help_array.
        If current_val.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        'check for minus
        If CheckMinus(current_val) = False Or Not IsNumeric(current_val) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        Select Case col_num

            Case SLAVE_DEVICE_NUMBER_COLUMN
                min = 0

                ' For the group named "Auger" the upper limit is the count of connected
                ' second-bank devices; for other groups it is the group's first-bank maximum.
                If m_strSlaveDeviceGroupName = "Auger" Then
                    max = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup(m_strSlaveDeviceGroupName, TypeOfIO.SecondBank)
                Else
                    max = m_objDevicesGroupsManager.MaxDevicesInGroup(m_strSlaveDeviceGroupName, TypeOfIO.FirstBank)
                End If
                ' Rejects a number already assigned to any row, then one not in the group at all,
                ' before checking the range.
                If (m_listintSelecteSelaveDeviceNumbers.Contains(CType(current_val, Short))) Then
                    MsgBox(m_strSlaveDeviceGroupName & " device is already assign")
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If
                If (Not m_listExistSlaveDevicesNumber.Contains(CType(current_val, Short))) Then
                    MsgBox("Device is not Defined")
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If

                If CheckMinMaxValue(current_val, min, max) = False Then
                    ShowMinMaxMsg(Language("PP_Message5"), min, max)
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If

                ' On acceptance the new number moves from free to taken, and the row's previous
                ' number, if non-zero and different, moves back; e.g. changing 2 to 5 takes 5 and
                ' frees 2.
                m_listintSelecteSelaveDeviceNumbers.Add(CType(current_val, Short))
                m_listAvailbleSlaveDevicesNumber.Remove(CType(current_val, Short))

                If help_array(row_num, col_num) <> 0 And help_array(row_num, col_num) <> current_val Then
                    m_listAvailbleSlaveDevicesNumber.Add(help_array(row_num, col_num))
                    m_listintSelecteSelaveDeviceNumbers.Remove(CType(help_array(row_num, col_num), Short))
                End If

            ' Any other editable column is limited to 0 to 999.
            Case Else
                min = 0 : max = 999
        End Select

        'show an error massage to inform the user about the min and max values
        If CheckMinMaxValue(current_val, min, max) = False Then
            ShowMinMaxMsg(Language("PP_Message5"), min, max)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        Else
            ' Only values that pass every check become the new revert value for this cell.
            help_array(row_num, col_num) = current_val
        End If

    End Sub

    ''' <summary>
    ''' A numeric value means selected only when it equals 1; any other value only when it equals
    ''' the slave group's display name.
    ''' </summary>
    Private Function IsSlaveSelected(value As Object) As Boolean
        If (IsNumeric(value)) Then
            Return value = 1
        Else
            Return value = m_strSlaveDeviceGroupDisplayName
        End If
    End Function

    Private Sub ValidateSlaveComboSelection(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)

        Dim currentSelection As Object = dg_table(row_num, col_num)
        Dim slaveNumber As Object = dg_table(row_num, SLAVE_DEVICE_NUMBER_COLUMN)

        ' Selecting keeps a row's existing non-zero number; otherwise the lowest free number is
        ' assigned, e.g. free {2,5,7} gives 2.
        If SlaveSelected(currentSelection) Then
            'user select slave device for master using combo box
            If (slaveNumber <> 0) Then
                Return
            End If
            'Check if there is an available device to connect
            If (m_listAvailbleSlaveDevicesNumber.Count = 0) Then
                ' With no free number left, an error naming the group is shown and the combo
                ' reverts.
                MessageBox.Show(Language("NO_FREE_NUMBER_AVAILABLE").ToString.Replace("#", m_strSlaveDeviceGroupDisplayName), My.Application.Info.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Return
            End If
            dg_table(row_num, SLAVE_DEVICE_NUMBER_COLUMN) = m_listAvailbleSlaveDevicesNumber(0)
            help_array(row_num, SLAVE_DEVICE_NUMBER_COLUMN) = m_listAvailbleSlaveDevicesNumber(0)
            help_array(row_num, SLAVE_DEVICE_SELECT_COLUMN) = m_strSlaveDeviceGroupDisplayName
            m_listintSelecteSelaveDeviceNumbers.Add(m_listAvailbleSlaveDevicesNumber(0))
            ' col_num + 1 is the slave number column, so this removes the number just written to
            ' the row.
            m_listAvailbleSlaveDevicesNumber.Remove(dg_table(row_num, col_num + 1))

        Else
            'user deselect slave device for master using combo box
            If (SlaveSelected(help_array(row_num, col_num)) And slaveNumber <> 0) Then
                m_listintSelecteSelaveDeviceNumbers.Remove(slaveNumber)
                m_listAvailbleSlaveDevicesNumber.Add(slaveNumber)
                dg_table(row_num, SLAVE_DEVICE_NUMBER_COLUMN) = 0
                help_array(row_num, SLAVE_DEVICE_NUMBER_COLUMN) = 0
                help_array(row_num, col_num) = NONE_STRING

            End If

        End If

    End Sub


End Class
