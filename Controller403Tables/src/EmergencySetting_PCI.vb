
''' <summary>
''' Emergency backup of the relays on the PCI emergency card (command 60): one row per relay, ten
''' relays from the card's slot (slot n gives relays n * 5 - 4 to n * 5 + 5, set by
''' SetIndexesForRelays). Heaters and cooling keep a difference, fans a difference, day and
''' operation, curtains and the rest an operation only.
''' </summary>
Public Class EmergencySetting_PCI
    Inherits SolnoLio.cPlatinumTable

    Protected Const NOF_RELAYS As Integer = 10
    ''' <summary>
    ''' One record per shown row: row i holds the relay at layout index m_intFirstRelayIndex + i.
    ''' </summary>
    Protected m_structEmergency(NOF_RELAYS - 1) As Ralsator.EmergencySetting_Struct
    ''' <summary>
    ''' Relay range of the shown card; it stays at 1 to 10 until SetRowsAndColsNum finds an
    ''' emergency card.
    ''' </summary>
    Protected m_intFirstRelayIndex As Integer = 1
    Protected m_intLastRelayIndex As Integer = NOF_RELAYS

    Public Sub New()
        m_intTableCommandID = 60
        _ShowColumnsHeader = True
        enable_send_to = True
        m_boolShowUpLabel = True
    End Sub

    ''' <summary>
    ''' Example: slot 2 gives relays 6 to 15 and slot 1 relays 1 to 10. Rows are found from the
    ''' first index alone.
    ''' </summary>
    Protected Sub SetIndexesForRelays(ByVal FirstRelayIndex As Integer, ByVal LastRelayIndex As Integer)
        m_intFirstRelayIndex = FirstRelayIndex
        m_intLastRelayIndex = LastRelayIndex
    End Sub

    Private Function RelayAt(ByVal row_num As Integer) As Ralsator.modConsts.Relays
        ' Example: with first index 6, row 0 reads _RelaysLayout(6) and row 9 reads
        ' _RelaysLayout(15).
        Return CType(_RelaysLayout(m_intFirstRelayIndex + row_num), Ralsator.modConsts.Relays)
    End Function

    Private Function IsFan(ByVal relay As Ralsator.modConsts.Relays) As Boolean
        ' Relies on the fan relays lying between TUN_FAN1 and STIRFAN15 in the Relays enumeration.
        Return relay >= Ralsator.modConsts.Relays.TUN_FAN1 AndAlso relay <= Ralsator.modConsts.Relays.STIRFAN15
    End Function

    Private Function HasDiff(ByVal relay As Ralsator.modConsts.Relays) As Boolean
        ' Every relay value up to FOGGER4 except NONE carries a difference.
        Return relay <> Ralsator.modConsts.Relays.NONE AndAlso relay <= Ralsator.modConsts.Relays.FOGGER4
    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Each relay sends Day, Operation and Diff in that order, starting at index 1. This order
        ' is the table's byte layout, so the three calls must stay in it.
        Dim index As Integer = 1
        For i As Integer = 0 To NOF_RELAYS - 1
            ElementConverterA(conv_buf, m_structEmergency(i).Day, data_direction, index)
            ElementConverterA(conv_buf, m_structEmergency(i).Operation, data_direction, index)
            ElementConverterA(conv_buf, m_structEmergency(i).Diff, data_direction, index)
        Next
    End Sub

    ''' <summary>Without an emergency card there is nothing to edit.</summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If m_intArrayEmergencyCardSlotLocation.Count = 0 Then
            MessageBox.Show(CStr(Language("Emergency_Card_Not_Exist")))
            Return False
        End If
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_R_Layout0")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_R_Layout1")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_P_Venets_Levels2")
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("PP_Install_Setup_His_Res12")
        dg_display.TheDataGrid.Columns(4).HeaderText = Language("PP_Backup_Caption2")
        ' The difference column shows one decimal.
        dg_display.ColumnFormat(2) = "{0:0.0}"
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(1).ReadOnly = True
        For i As Integer = 0 To NOF_RELAYS - 1
            ' Fans are tested before HasDiff, so a fan gets the fan combo even when HasDiff also
            ' holds. Relays with a difference edit column 2 only, and the rest edit only the
            ' operation combo.
            If RelayAt(i) = Ralsator.modConsts.Relays.NONE Then
                dg_display.TheDataGrid.Rows(i).ReadOnly = True
            ElseIf IsFan(RelayAt(i)) Then
                ' The fan choices PP_Backup3 and PP_Backup4 match the Operation + 3 lookup in
                ' ConvertDataFromStructureToDataTable.
                dg_display.CellPresentation(i, 4) = New DataGridViewComboBoxCell
                dg_display.ComboCellList(i, 4) = Language("PP_Backup3")
                dg_display.ComboCellList(i, 4) = Language("PP_Backup4")
            ElseIf HasDiff(RelayAt(i)) Then
                dg_display.TheDataGrid.Rows(i).Cells(3).ReadOnly = True
                dg_display.TheDataGrid.Rows(i).Cells(4).ReadOnly = True
            Else
                ' Other relays choose between PP_Backup1 and PP_Backup2, matching the Operation +
                ' 1 lookup.
                dg_display.CellPresentation(i, 4) = New DataGridViewComboBoxCell
                dg_display.ComboCellList(i, 4) = Language("PP_Backup1")
                dg_display.ComboCellList(i, 4) = Language("PP_Backup2")
                dg_display.TheDataGrid.Rows(i).Cells(2).ReadOnly = True
                dg_display.TheDataGrid.Rows(i).Cells(3).ReadOnly = True
            End If
        Next
        Return True
    End Function

    ''' <summary>The first emergency card's slot picks the ten relays shown.</summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = NOF_RELAYS
        m_intTableTotalColumns = 5
        If m_intArrayEmergencyCardSlotLocation.Count > 0 Then
            ' Example: a card in slot 3 shows relays 11 to 20.
            SetIndexesForRelays(m_intArrayEmergencyCardSlotLocation(0) * 5 - 4, m_intArrayEmergencyCardSlotLocation(0) * 5 + 5)
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim relay As Ralsator.modConsts.Relays
        For i As Integer = 0 To NOF_RELAYS - 1
            relay = RelayAt(i)
            ' Column 0 shows the absolute relay number, not the row.
            dg_table(i, 0) = m_intFirstRelayIndex + i
            dg_table(i, 1) = GetRelayLanguageString(relay)
            ' Cells that do not apply to the relay stay empty. A fan's operation 0 shows
            ' PP_Backup3, another relay's operation 0 shows PP_Backup1.
            dg_table(i, 2) = IIf(HasDiff(relay), DiffToView(m_structEmergency(i).Diff), "")
            dg_table(i, 3) = IIf(IsFan(relay), m_structEmergency(i).Day, "")
            If IsFan(relay) Then
                dg_table(i, 4) = Language("PP_Backup" & CStr(m_structEmergency(i).Operation + 3))
            ElseIf relay <> Ralsator.modConsts.Relays.NONE AndAlso Not HasDiff(relay) Then
                dg_table(i, 4) = Language("PP_Backup" & CStr(m_structEmergency(i).Operation + 1))
            Else
                dg_table(i, 4) = ""
            End If
        Next
        ' Snapshots the shown values so ValueValidation can restore a rejected entry.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim relay As Ralsator.modConsts.Relays
        For i As Integer = 0 To NOF_RELAYS - 1
            relay = RelayAt(i)
            ' Only the fields that ConvertDataFromStructureToDataTable showed are written back,
            ' and the rest keep the values last read. The operation comes from dg_display rather
            ' than dg_table, under the same relay test that decided its display.
            If HasDiff(relay) Then m_structEmergency(i).Diff = DiffToTransmit(CSng(dg_table(i, 2)))
            If IsFan(relay) Then m_structEmergency(i).Day = CShort(dg_table(i, 3))
            If relay <> Ralsator.modConsts.Relays.NONE AndAlso (IsFan(relay) OrElse Not HasDiff(relay)) Then
                m_structEmergency(i).Operation = CShort(dg_display.Item(i, 4))
            End If
        Next
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ' Column 4 holds a combo choice and is accepted as is. Other columns must be numeric,
        ' otherwise the value saved in help_array is put back.
        If col_num = 4 OrElse IsNumeric(dg_table(row_num, col_num)) Then
            help_array(row_num, col_num) = dg_table(row_num, col_num)
        Else
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        End If
    End Sub
End Class
