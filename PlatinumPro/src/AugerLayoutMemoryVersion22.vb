' Lets the user assign an auger to each silo row, and on some platform types also a vehicle type,
' and moves those assignments to and from the controller. InitializeTable fills the auger name and
' ID lists and decides whether 4 or 8 silo records are read. SetRowsAndColsNum sizes the grid from
' that count, so it depends on InitializeTable having run first. Received records land in
' m_listObjstructSilo, which ConvertDataFromStructureToDataTable shows as text and UpdateStruct
' rewrites from combo indexes. CopyDataForTransmit then sends them back in the same field order.
' ValueValidation tracks the chosen augers per row in m_listOfConnectedAuger and restores rejected
' cells from help_array.
Imports System.Windows.Forms
Imports DalnoMex

Public Class AugerLayoutMemoryVersion22
    Inherits cPlatinumProTable

    ' This table let you choose the Auger and type for each Silo
    ' This table used only on VHC and above version
    ' Auger table version 22 is used only on BFC

#Region "Subs"
    Public Sub New()
        m_intTableCommandID = 215
        enable_send_to = True
        m_boolReadTableSizeFromController = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_intTotalSilo = m_objDevicesGroupsManager.MaxDevicesInGroup("Auger", TypeOfIO.IN) 'Maximum silo

        m_listStrType.Clear()
        ' The order matters: a silo's mType is used directly as an index into this list, so 0 is
        ' none, 1 female, 2 male and 3 both, and the same order fills the type combo.
        m_listStrType.AddRange({Language.Item("PP_NONE"), Language.Item("PP_Female"), Language.Item("PP_Male"), Language.Item("PP_Both")}) 'Type of sensitive Vehicle

        m_listObjstructSilo.Clear()

        m_listOfAuger.Clear() 'Clear the list
        ' Each display name is the group display name followed by the device number, so device 3
        ' shows as that name plus "3"; the column 1 combo lists these after PP_NONE.
        m_listOfAuger.AddRange(m_objDevicesGroupsManager.GroupDevicesNumbers("Auger", CARD_KIND.auger_card, True).Select(Function(x As Short) m_objDevicesGroupsManager.GroupNameForDisplay("Auger", CARD_KIND.auger_card) & x.ToString))

        m_intComboList.Clear()
        ' Auger device IDs for the same group; UpdateStruct maps combo index k to entry k - 1 of
        ' this list, so its order has to line up with m_listOfAuger entry for entry.
        m_intComboList.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs("Auger", TypeOfIO.IN, True))

        m_listOfConnectedAuger.Clear()

        ' Four silo records are read by default; on the listed platform types with advance feed
        ' on, any auger whose device number exceeds 4 raises this to 8, e.g. augers numbered 1 to
        ' 6 give 8 rows.
        DynamicSiloToRead = 4
        With m_enumPlatinumType
            Select Case m_enumPlatinumType
                Case 1102, 1109, 1113, 1116
                    If m_objProgramSetup.AdvanceFeed Then 'Check if that advance feeed mode is on
                        For i As Integer = 0 To m_intComboList.Count - 1
                            If m_objDevicesGroupsManager.DeviceNumber(m_intComboList.Item(i)) > 4 Then
                                DynamicSiloToRead = 8
                            End If
                        Next
                    End If
            End Select
        End With
    End Sub

    Protected Overrides Sub CopyDataForReceive()
        ' The same index is passed to every conversion, so the records are read as consecutive
        ' triples of silo ID, auger ID and type, the order in which CopyDataForTransmit writes
        ' them.
        Dim index As Integer = 1
        Try
            Dim i As Integer


            ' m_listObjstructSilo and m_listOfConnectedAuger are only cleared in InitializeTable;
            ' this loop appends DynamicSiloToRead entries to each.
            For i = 0 To DynamicSiloToRead - 1
                m_objstructSilo = New structSilo
                With m_objstructSilo
                    ElementConverterA(conv_buf, .SiloDeviceID, DataDirection.from_controller, index)
                    ElementConverterA(conv_buf, .AugerDeviceID, DataDirection.from_controller, index)
                End With
                ' Records the auger's device number per row; ValueValidation compares against
                ' these to stop one auger from being chosen for two silos.
                m_listOfConnectedAuger.Add(m_objDevicesGroupsManager.DeviceNumber(m_objstructSilo.AugerDeviceID))
                ElementConverterA(conv_buf, m_objstructSilo.mType, DataDirection.from_controller, index)
                m_listObjstructSilo.Add(m_objstructSilo)
            Next i
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Protected Overrides Sub CopyDataForTransmit()
        Dim index As Integer = 1 'Initial
        Try
            ' Sends every record in the list, each as silo ID, auger ID and type, matching the
            ' read order.
            For i As Integer = 0 To m_listObjstructSilo.Count - 1
                m_objstructSilo = m_listObjstructSilo.Item(i)
                ElementConverterA(conv_buf, m_objstructSilo.SiloDeviceID, DataDirection.to_controller, index)
                ElementConverterA(conv_buf, m_objstructSilo.AugerDeviceID, DataDirection.to_controller, index)
                ElementConverterA(conv_buf, m_objstructSilo.mType, DataDirection.to_controller, index)
            Next i
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True
        ' Header texts come from PP_AugerTable0, PP_AugerTable1 and, when the type column exists,
        ' PP_AugerTable2.
        For x As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns.Item(x).HeaderText = Language.Item("PP_AugerTable" & x)
        Next x
        dg_display.ColumnPresentation(1) = New DataGridViewComboBoxCell
        dg_display.ColumnPresentation(2) = New DataGridViewComboBoxCell

        ' Each row's auger combo begins with PP_NONE, so combo index 0 means no auger and index k
        ' means the k-th auger name.
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_display.ComboCellList(i, 1) = Language.Item("PP_NONE") 'This will add none to all the cells
            For j As Short = 0 To m_listOfAuger.Count - 1
                dg_display.ComboCellList(i, 1) = m_listOfAuger.Item(j) 'Add all the auger devices to the cell combo box item
            Next j
        Next i

        ' The type combo is filled for every row even when SetRowsAndColsNum shows only two
        ' columns.
        For i As Integer = 0 To m_intTableTotalRows - 1
            For j As Integer = 0 To m_listStrType.Count - 1
                dg_display.ComboCellList(i, 2) = m_listStrType.Item(j) 'Adding the Vehicle type to the combo cell
            Next j
        Next i

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

        ' The row count follows DynamicSiloToRead, so this must run after InitializeTable; the
        ' third, type column appears only on the listed platform types with advance feed on.
        m_intTableTotalRows = DynamicSiloToRead
        m_intTableTotalColumns = 2
        With m_enumPlatinumType
            Select Case m_enumPlatinumType
                Case 1102, 1109, 1113, 1116
                    If m_objProgramSetup.AdvanceFeed Then
                        m_intTableTotalColumns += 1
                    End If
            End Select
        End With
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        ' All branches write the silo device number in column 0, and in column 1 either the
        ' Relay_layout_Auger text plus the auger's device number or PP_NONE; only the advance feed
        ' branch also fills the type column.
        With m_enumPlatinumType 'Copy data from structure to data table
            Select Case m_enumPlatinumType
                Case 1102, 1109, 1113, 1116
                    If m_objProgramSetup.AdvanceFeed Then
                        For i As Integer = 0 To m_intTableTotalRows - 1
                            dg_table.item(i, 0) = m_objDevicesGroupsManager.DeviceNumber(m_listObjstructSilo.Item(i).SiloDeviceID)
                            If m_listObjstructSilo.Item(i).AugerDeviceID <> m_objDevicesGroupsManager.NONE_DEVICE_ID Then
                                dg_table.item(i, 1) = Language.Item("Relay_layout_Auger") & m_objDevicesGroupsManager.DeviceNumber(m_listObjstructSilo.Item(i).AugerDeviceID)
                                ' mType indexes m_listStrType directly, so it has to be 0 to 3.
                                dg_table.item(i, 2) = m_listStrType.Item(m_listObjstructSilo.Item(i).mType) 'We convert first from the list to string value from the datagrid 1 to 1,2 to 2 and so on'
                            Else
                                dg_table.item(i, 1) = Language.Item("PP_NONE")
                                ' A silo without an auger shows no type either.
                                dg_table.item(i, 2) = Language.Item("PP_NONE")
                            End If
                        Next i
                    Else
                        For i As Integer = 0 To m_intTableTotalRows - 1
                            dg_table.item(i, 0) = m_objDevicesGroupsManager.DeviceNumber(m_listObjstructSilo.Item(i).SiloDeviceID)
                            If m_listObjstructSilo.Item(i).AugerDeviceID <> m_objDevicesGroupsManager.NONE_DEVICE_ID Then
                                dg_table.item(i, 1) = Language.Item("Relay_layout_Auger") & m_objDevicesGroupsManager.DeviceNumber(m_listObjstructSilo.Item(i).AugerDeviceID)
                            Else
                                dg_table.item(i, 1) = Language.Item("PP_NONE")
                            End If
                        Next i
                    End If
                Case Else
                    For i As Integer = 0 To m_intTableTotalRows - 1
                        dg_table.item(i, 0) = m_objDevicesGroupsManager.DeviceNumber(m_listObjstructSilo.Item(i).SiloDeviceID)
                        If m_listObjstructSilo.Item(i).AugerDeviceID <> m_objDevicesGroupsManager.NONE_DEVICE_ID Then
                            dg_table.item(i, 1) = Language.Item("Relay_layout_Auger") & m_objDevicesGroupsManager.DeviceNumber(m_listObjstructSilo.Item(i).AugerDeviceID)
                        Else
                            dg_table.item(i, 1) = Language.Item("PP_NONE")
                        End If
                    Next i
            End Select
        End With
        ' Keeps a snapshot of the shown values so ValueValidation can restore a cell when an edit
        ' is rejected.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try
            ' Collects the auger IDs already given to earlier rows in this pass.
            m_intCompareList.Clear()

            'the value of each device was written twice on the screen by changing one vaule second one is erased
            With m_enumPlatinumType
                Select Case m_enumPlatinumType
                    Case 1102, 1109, 1113, 1116
                        If m_objProgramSetup.AdvanceFeed Then
                            For i As Integer = 0 To m_intTableTotalRows - 1
                                m_objstructSilo = m_listObjstructSilo.Item(i)
                                ' Column 1 holds the combo index: 0 selects none, any other k
                                ' selects m_intComboList(k - 1). If an earlier row already took
                                ' that auger, this row gets none, e.g. rows 0 and 1 both choosing
                                ' index 2 leave row 0 with m_intComboList(1) and row 1 with
                                ' NONE_DEVICE_ID.
                                If dg_display.Item(i, 1) = 0 Then
                                    m_objstructSilo.AugerDeviceID = m_objDevicesGroupsManager.NONE_DEVICE_ID
                                Else
                                    If m_intCompareList.Contains(m_intComboList(dg_display.Item(i, 1) - 1)) Then
                                        m_objstructSilo.AugerDeviceID = m_objDevicesGroupsManager.NONE_DEVICE_ID
                                    Else
                                        m_objstructSilo.AugerDeviceID = m_intComboList(dg_display.Item(i, 1) - 1)
                                    End If
                                End If
                                m_intCompareList.Add(m_objstructSilo.AugerDeviceID)
                                ' structSilo is a value type, so the edited copy has to be written
                                ' back; removing and reinserting at i keeps the record in its
                                ' place.
                                m_listObjstructSilo.RemoveAt(i)
                                ' The type combo index becomes mType, in the same order as
                                ' m_listStrType.
                                m_objstructSilo.mType = dg_display.Item(i, 2)
                                m_listObjstructSilo.Insert(i, m_objstructSilo)
                            Next i
                        Else
                            For i As Integer = 0 To m_intTableTotalRows - 1
                                m_objstructSilo = m_listObjstructSilo.Item(i)
                                If dg_display.Item(i, 1) = 0 Then
                                    m_objstructSilo.AugerDeviceID = m_objDevicesGroupsManager.NONE_DEVICE_ID
                                Else
                                    If m_intCompareList.Contains(m_intComboList(dg_display.Item(i, 1) - 1)) Then
                                        m_objstructSilo.AugerDeviceID = m_objDevicesGroupsManager.NONE_DEVICE_ID
                                    Else
                                        m_objstructSilo.AugerDeviceID = m_intComboList(dg_display.Item(i, 1) - 1)
                                    End If
                                End If
                                m_intCompareList.Add(m_objstructSilo.AugerDeviceID)
                                m_listObjstructSilo.RemoveAt(i)
                                m_listObjstructSilo.Insert(i, m_objstructSilo)
                            Next i
                        End If
                    Case Else
                        For i As Integer = 0 To m_intTableTotalRows - 1
                            m_objstructSilo = m_listObjstructSilo.Item(i)
                            If dg_display.Item(i, 1) = 0 Then
                                m_objstructSilo.AugerDeviceID = m_objDevicesGroupsManager.NONE_DEVICE_ID
                            Else
                                If m_intCompareList.Contains(m_intComboList(dg_display.Item(i, 1) - 1)) Then
                                    m_objstructSilo.AugerDeviceID = m_objDevicesGroupsManager.NONE_DEVICE_ID
                                Else
                                    m_objstructSilo.AugerDeviceID = m_intComboList(dg_display.Item(i, 1) - 1)
                                End If
                            End If
                            m_intCompareList.Add(m_objstructSilo.AugerDeviceID)
                            m_listObjstructSilo.RemoveAt(i)
                            m_listObjstructSilo.Insert(i, m_objstructSilo)
                        Next i
                End Select
            End With

        Catch ex As Exception : Throw
        End Try
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim obj_check_value As Object = dg_table.item(row_num, col_num)

        Select Case col_num
            Case 1
                If obj_check_value <> Language.Item("PP_NONE") Then
                    Dim str_temp As String
                    ' Column 1 text is checked by its last character, e.g. an auger name ending in
                    ' 3 gives "3", which is compared with the device numbers recorded per row; a
                    ' match means that auger is already in use, so the previous value is restored.
                    str_temp = Right(obj_check_value, 1)
                    If m_listOfConnectedAuger.Contains(str_temp) Then
                        dg_table.item(row_num, col_num) = help_array(row_num, col_num)
                        Exit Sub
                    Else
                        ' Otherwise this row's entry is replaced with the new number so later
                        ' checks see it.
                        m_listOfConnectedAuger.RemoveAt(row_num)
                        m_listOfConnectedAuger.Insert(row_num, str_temp)
                    End If

                Else
                    ' Choosing none clears this row's recorded auger, and where the type column
                    ' exists it also resets the type to none, storing both in help_array.
                    dg_table.item(row_num, col_num) = Language.Item("PP_NONE")
                    help_array(row_num, col_num) = dg_table.item(row_num, col_num)
                    m_listOfConnectedAuger.Item(row_num) = String.Empty
                    With m_enumPlatinumType
                        Select Case m_enumPlatinumType
                            Case 1102, 1109, 1113, 1116
                                If m_objProgramSetup.AdvanceFeed Then
                                    dg_table.item(row_num, col_num + 1) = Language.Item("PP_NONE")
                                    help_array(row_num, col_num + 1) = dg_table.item(row_num, col_num + 1)
                                End If
                        End Select
                    End With
                End If
            Case 2
                ' A type may only be set on a row that has an auger; otherwise the previous type
                ' is restored.
                If dg_table.item(row_num, col_num - 1) = Language.Item("PP_NONE") Then
                    dg_table.item(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If
        End Select
    End Sub

#End Region

#Region "Structures"
    ''' <summary>
    ''' One record per silo; the three fields travel in this order in both directions, and mType
    ''' indexes m_listStrType.
    ''' </summary>
    Structure structSilo
        Dim SiloDeviceID As Integer
        Dim AugerDeviceID As Integer
        Dim mType As Integer
    End Structure
#End Region

#Region "Fields & Properties"
    ''' <summary>
    ''' Working copy shared by the methods; as a structure, its changes reach m_listObjstructSilo
    ''' only when it is put back into the list.
    ''' </summary>
    Private m_objstructSilo As structSilo
    Private m_listObjstructSilo As New List(Of structSilo)
    Private m_intTotalSilo As Byte
    ''' <summary>
    ''' Number of silo records read and grid rows shown: 4, or 8 as set in InitializeTable.
    ''' </summary>
    Private DynamicSiloToRead As Byte
    Private m_listStrType As New List(Of String)
    Private m_listOfAuger As New List(Of String)
    Private m_intComboList As New List(Of Integer)
    ''' <summary>
    ''' Rebuilt on each UpdateStruct call to catch duplicate auger selections.
    ''' </summary>
    Private m_intCompareList As New List(Of Integer)
    ''' <summary>
    ''' One entry per row holding the connected auger's device number as text, or empty after the
    ''' user picks none.
    ''' </summary>
    Private m_listOfConnectedAuger As New List(Of String)
#End Region

End Class
