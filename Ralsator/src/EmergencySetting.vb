' Keeps ten emergency-backup records (Day, Operation, Diff) for up to two emergency relay cards,
' and moves them between the conversion buffer, an editable five-column grid and back again.
' CopyData unpacks the buffer and records which of the two card positions hold an emergency card.
' That slot state then sets the row count, decides whether the grid can be shown, and maps each
' grid row to a relay layout position and a record. ConvertDataFromStructureToDataTable fills the
' grid, PrepareGridForDisplay locks or reshapes cells by relay type, ValueValidation checks each
' edit against help_array, and UpdateStruct writes the grid back into the records.
Option Explicit On

Imports SolnoLio.modules1
Imports DalnoMex.Utilities

Public Class EmergencySetting
    Inherits SolnoLio.cPlatinumTable
    ''' <summary>
    ''' Two cards of five relays each. Records 0 to 4 belong to the slot-6 card and records 5 to 9
    ''' to the slot-7 card, whichever cards are present.
    ''' </summary>
    Private Const ARRAY_SIZE As Int16 = 10
    Private emerg_set(ARRAY_SIZE - 1) As EmergencySetting_Struct 'ARRAY_SIZE-1 beacuse the array is 0 based.
    Private _Sys_EmergencySet As Sys_EmergencySet
    Private _SwitchCards As SwitchCards
    ''' <summary>
    ''' These two flags are set only by CopyDataVer1. Together with the slot list, they decide which
    ''' grid rows map to which relay positions and records.
    ''' </summary>
    Private m_boolEmergencyCardExistOnSlot6 As Boolean = False
    Private m_boolEmergencyCardExistOnSlot7 As Boolean = False
    ''' <summary>
    ''' The slot list is cleared here, so until CopyData runs, SetRowsAndColsNum leaves the sizes
    ''' alone and PrepareGridForDisplay reports that no emergency card exists.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 60
        _ShowColumnsHeader = True
        enable_send_to = True
        m_boolShowUpLabel = True
        m_intArrayEmergencyCardSlotLocation.Clear()
    End Sub

    ''' <summary>
    ''' Picks the settings object and the switch-card list out of the related objects by runtime
    ''' type name. Other objects are ignored, and a later object of the same type replaces an
    ''' earlier one. Both are read unguarded by CopyDataVer1 and the grid methods, so both must be
    ''' supplied.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        Dim i As Integer
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType().Name
                Case "Sys_EmergencySet"
                    _Sys_EmergencySet = CType(_RelatedObjects(i), Sys_EmergencySet)
                Case "SwitchCards"
                    _SwitchCards = CType(_RelatedObjects(i), SwitchCards)
                Case Else
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Other table versions leave the records and the card state unchanged.
    ''' </summary>
    Public Overloads Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' Unpacks the buffer record by record into emerg_set, then rebuilds the card-slot state that
    ''' every later grid method reads.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim size, j, k As Integer

        j = 0
        ' Len gives the record size in bytes, so k steps to the start of each record, with Day,
        ' Operation and Diff at offsets 0, 2 and 4. For example, if a record takes 6 bytes and
        ' there are 60 bytes of data, k runs 1, 7, ..., 55 and j runs 0 to 9.
        size = Len(emerg_set(0))
        For k = 1 To m_intTotalTableDataSize Step size
            ElementConverter(conv_buf, emerg_set(j).Day, data_direction, k)
            ElementConverter(conv_buf, emerg_set(j).Operation, data_direction, k + 2)
            ElementConverter(conv_buf, emerg_set(j).Diff, data_direction, k + 4)
            j = j + 1
        Next
        ' Switch card item 7 sets the slot-6 flag and item 8 the slot-7 flag. Each call rebuilds
        ' the slot list and both flags from the current cards.
        m_intArrayEmergencyCardSlotLocation.Clear()
        m_boolEmergencyCardExistOnSlot6 = False
        m_boolEmergencyCardExistOnSlot7 = False
        ' Item 7 is checked before item 8, so when both cards exist the list holds 7 then 8 and
        ' its Count is 2.
        If _SwitchCards(7) = DalnoMex.RelayCardType.BoosterCard_Emer_2DIFF Then
            m_intArrayEmergencyCardSlotLocation.Add(7)
            m_boolEmergencyCardExistOnSlot6 = True
        End If
        If _SwitchCards(8) = DalnoMex.RelayCardType.BoosterCard_Emer_2DIFF Then
            m_intArrayEmergencyCardSlotLocation.Add(8)
            m_boolEmergencyCardExistOnSlot7 = True
        End If

    End Sub

    ''' <summary>
    ''' Other table versions report that the grid cannot be shown.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Me.Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns False without touching the grid when no emergency card was found. Otherwise it sets
    ''' the headers, sets each cell's editability from the relay code at that row's layout position,
    ''' and builds the upper label text.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim i, temp, row_num2, slot7_first_relay_location As Integer
        Dim p As Object
        If m_intArrayEmergencyCardSlotLocation.Count = 0 Then
            MessageBox.Show(CStr(Language("Emergency_Card_Not_Exist")))
            Return False
        End If

        ' The columns hold relay position, relay name, Diff, Day and Operation, in the order
        ' UpdateDataGridVer1 fills them.
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_R_Layout0")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_R_Layout1")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_P_Venets_Levels2")
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("PP_Install_Setup_His_Res12")
        dg_display.TheDataGrid.Columns(4).HeaderText = Language("PP_Backup_Caption2")

        ' All columns are centred, then the relay names are left-aligned, and Diff is shown with
        ' one decimal.
        For i = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next i
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnFormat(2) = "{0:0.0}"
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(1).ReadOnly = True

        ' temp counts the rows taken by the slot-6 card, 5 if it exists and 0 if not. The slot-7
        ' loop starts at that row.
        temp = 0
        If m_boolEmergencyCardExistOnSlot6 Then
            For i = 0 To 4
                ' Grid rows 0 to 4 map to relay layout positions 31 to 35.
                p = _RelaysLayout(31 + i)
                ' Code 0 means no relay at this position, so Diff, Day and Operation are all
                ' locked and greyed.
                If p = 0 Then
                    dg_display.TheDataGrid.Rows(i).Cells(2).ReadOnly = True
                    dg_display.TheDataGrid.Rows(i).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(i).Cells(4).ReadOnly = True
                    dg_display.TheDataGrid.Rows(i).Cells(2).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(i).Cells(3).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(i).Cells(4).Style.BackColor = Color.LightGray
                ElseIf p >= Relays.HEAT1 AndAlso p <= Relays.RADIANT8IGNITION Then 'in case that the relay is heaters
                    dg_display.TheDataGrid.Rows(i).Cells(4).ReadOnly = True
                    dg_display.TheDataGrid.Rows(i).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(i).Cells(3).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(i).Cells(4).Style.BackColor = Color.LightGray
                ElseIf p >= Relays.TUN_FAN1 AndAlso p <= Relays.STIRFAN15 Then 'in case that the relay is tunnel fans
                    dg_display.CellPresentation(i, 4) = New DataGridViewComboBoxCell
                    dg_display.ComboCellList(i, 4) = Language("PP_Backup3")
                    dg_display.ComboCellList(i, 4) = Language("PP_Backup4")
                ElseIf p >= Relays.COOL1 AndAlso p <= Relays.FOGGER4 Then 'in case that the relay is cooling relay
                    dg_display.TheDataGrid.Rows(i).Cells(4).ReadOnly = True
                    dg_display.TheDataGrid.Rows(i).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(i).Cells(3).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(i).Cells(4).Style.BackColor = Color.LightGray
                ElseIf p >= Relays.CURT1_Op AndAlso p <= Relays.AS_RELAY_80 Then 'in case that the relay is Fresh Air
                    dg_display.CellPresentation(i, 4) = New DataGridViewComboBoxCell
                    dg_display.ComboCellList(i, 4) = Language("PP_Backup1")
                    dg_display.ComboCellList(i, 4) = Language("PP_Backup2")
                    dg_display.TheDataGrid.Rows(i).Cells(2).ReadOnly = True
                    dg_display.TheDataGrid.Rows(i).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(i).Cells(2).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(i).Cells(3).Style.BackColor = Color.LightGray
                End If
                temp = temp + 1
            Next
        End If
        ' Choosing 36 without the slot-6 card and 31 with it makes the slot-7 card always read
        ' positions 36 to 40. Alone, rows 0 to 4 give 36+0 to 36+4; after the slot-6 card, rows 5
        ' to 9 give 31+5 to 31+9.
        If temp = 0 Then
            slot7_first_relay_location = 36 '6 card
        Else
            slot7_first_relay_location = 31 ' 7 card
        End If

        If m_boolEmergencyCardExistOnSlot7 Then
            ' The loop runs to the last row set by SetRowsAndColsNum, so that method must have run
            ' after CopyData for the rows to match the detected cards.
            For row_num2 = temp To m_intTableTotalRows - 1
                ' Applies the same per-type locking as the slot-6 loop to the slot-7 card's rows.
                p = _RelaysLayout(slot7_first_relay_location + row_num2)
                If p = 0 Then
                    dg_display.TheDataGrid.Rows(row_num2).Cells(2).ReadOnly = True
                    dg_display.TheDataGrid.Rows(row_num2).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(row_num2).Cells(4).ReadOnly = True
                    dg_display.TheDataGrid.Rows(row_num2).Cells(2).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(row_num2).Cells(3).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(row_num2).Cells(4).Style.BackColor = Color.LightGray
                ElseIf p >= Relays.HEAT1 AndAlso p <= Relays.RADIANT8IGNITION Then 'in case that the relay is heaters relay
                    dg_display.TheDataGrid.Rows(row_num2).Cells(4).ReadOnly = True
                    dg_display.TheDataGrid.Rows(row_num2).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(row_num2).Cells(3).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(row_num2).Cells(4).Style.BackColor = Color.LightGray
                ElseIf p >= Relays.TUN_FAN1 AndAlso p <= Relays.STIRFAN15 Then 'in case that the relay is tunnel fans relay
                    dg_display.CellPresentation(row_num2, 4) = New DataGridViewComboBoxCell
                    dg_display.ComboCellList(row_num2, 4) = Language("PP_Backup3")
                    dg_display.ComboCellList(row_num2, 4) = Language("PP_Backup4")
                ElseIf p >= Relays.COOL1 AndAlso p <= Relays.FOGGER4 Then 'in case that the relay is Cooling relay
                    dg_display.TheDataGrid.Rows(row_num2).Cells(4).ReadOnly = True
                    dg_display.TheDataGrid.Rows(row_num2).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(row_num2).Cells(3).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(row_num2).Cells(4).Style.BackColor = Color.LightGray
                ElseIf p >= Relays.CURT1_Op AndAlso p <= Relays.AS_RELAY_80 Then 'in case that the relay is fresh air
                    dg_display.CellPresentation(row_num2, 4) = New DataGridViewComboBoxCell
                    dg_display.ComboCellList(row_num2, 4) = Language("PP_Backup1")
                    dg_display.ComboCellList(row_num2, 4) = Language("PP_Backup2")
                    dg_display.TheDataGrid.Rows(row_num2).Cells(2).ReadOnly = True
                    dg_display.TheDataGrid.Rows(row_num2).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(row_num2).Cells(2).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(row_num2).Cells(3).Style.BackColor = Color.LightGray
                End If
            Next
        End If
        ' The label shows the system LowDiff and HighDiff, each with one decimal, between
        ' translated captions.
        m_strUpperInfoLabelText = Language("PP_Message_Backup") & " - " & Language("PP_Message_Backup1")
        m_strUpperInfoLabelText &= "  " & String.Format("{0:0.0}", _Sys_EmergencySet.LowDiff) & "  " & Language("PP_Message_Backup2")
        m_strUpperInfoLabelText = m_strUpperInfoLabelText & "  " & String.Format("{0:0.0}", _Sys_EmergencySet.HighDiff)
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Me.Table_Version = 1 Then
            SetRowsAndColsNumVer1()
        End If
    End Sub
    ''' <summary>
    ''' Sets five rows per detected card, so one card gives 5 rows and two give 10. With no card,
    ''' the previous row and column counts are kept.
    ''' </summary>
    Private Sub SetRowsAndColsNumVer1()
        If m_intArrayEmergencyCardSlotLocation.Count = 0 Then
            Exit Sub
        End If
        m_intTableTotalRows = 5 * m_intArrayEmergencyCardSlotLocation.Count
        m_intTableTotalColumns = 5
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Fills the grid from emerg_set using the same row-to-position mapping as DisplayDataGridVer1.
    ''' The slot-6 card reads records 0 to 4 and the slot-7 card reads records 5 to 9.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Dim temp, row_num2, slot7_first_relay_location, col_num As Integer
        If m_intArrayEmergencyCardSlotLocation.Count = 0 Then
            Exit Sub
        End If
        temp = 0
        If m_boolEmergencyCardExistOnSlot6 Then
            For row_num2 = 0 To 4 Step 1
                ' Column 0 shows the layout position itself, 31 to 35, not the row index.
                dg_table.AddData(31 + row_num2, row_num2, 0)
                dg_table.AddData(GetRelayLanguageString(_RelaysLayout(31 + row_num2)), row_num2, 1)
                ' Codes up to FOGGER4 (heaters, fans and cooling) carry a Diff. Empty positions
                ' and codes above FOGGER4 get a blank Diff and Day.
                If _RelaysLayout(31 + row_num2) <= Relays.FOGGER4 And _RelaysLayout(31 + row_num2) <> 0 Then
                    dg_table.AddData(DiffToView(emerg_set(row_num2).Diff), row_num2, 2)
                    ' Heater Diffs are shown negated, so a record whose Diff converts to 2.5
                    ' appears as -2.5. UpdateStructVer1 negates the value again before storing it.
                    If _RelaysLayout(31 + row_num2) <= Relays.RADIANT8IGNITION Then
                        dg_table.AddData(Val(dg_table(row_num2, 2)) * -1, row_num2, 2)
                    End If
                    ' Only fan codes, between RADIANT8IGNITION and COOL1, show Day. Heater and
                    ' cooling rows leave Day blank.
                    If _RelaysLayout(31 + row_num2) > Relays.RADIANT8IGNITION And _RelaysLayout(31 + row_num2) < Relays.COOL1 Then
                        dg_table.AddData(emerg_set(row_num2).Day, row_num2, 3)
                    Else
                        dg_table.AddData("", row_num2, 3)
                    End If
                Else
                    dg_table.AddData("", row_num2, 2)
                    dg_table.AddData("", row_num2, 3)
                End If
                ' Operation is shown as a translated key. Above FOGGER4, Operation 0 or 1 gives
                ' PP_Backup1 or PP_Backup2; for fans it gives PP_Backup3 or PP_Backup4, so a fan
                ' with Operation 1 shows PP_Backup4. These keys match the drop-down options set in
                ' DisplayDataGridVer1.
                If _RelaysLayout(31 + row_num2) > Relays.FOGGER4 Then
                    dg_table.AddData(Language("PP_Backup" & (CStr(emerg_set(row_num2).Operation + 1))), row_num2, 4)
                ElseIf _RelaysLayout(31 + row_num2) > Relays.RADIANT8IGNITION And _RelaysLayout(31 + row_num2) < Relays.COOL1 Then
                    dg_table.AddData(Language("PP_Backup" & (CStr(emerg_set(row_num2).Operation + 3))), row_num2, 4)
                Else
                    dg_table.AddData("", row_num2, 4)
                End If
                temp = temp + 1
            Next

        End If
        ' Uses the same 36-or-31 choice as DisplayDataGridVer1, so the slot-7 card reads positions
        ' 36 to 40 in both layouts.
        If temp = 0 Then
            slot7_first_relay_location = 36 '6 card
        Else
            slot7_first_relay_location = 31 ' 7 card
        End If

        ' col_num indexes emerg_set, not the grid. The slot-7 card always starts at record 5, even
        ' when it fills rows 0 to 4 on its own.
        col_num = 5
        If m_boolEmergencyCardExistOnSlot7 Then
            For row_num2 = temp To m_intTableTotalRows - 1
                ' Column 0 gets 36 to 40 in both layouts, from the same sum used for the relay
                ' lookup.
                dg_table.AddData(row_num2 + slot7_first_relay_location, row_num2, 0)
                dg_table.AddData(GetRelayLanguageString(_RelaysLayout(slot7_first_relay_location + row_num2)), row_num2, 1)
                If _RelaysLayout(slot7_first_relay_location + row_num2) <= Relays.FOGGER4 And _RelaysLayout(slot7_first_relay_location + row_num2) <> 0 Then
                    dg_table.AddData(DiffToView(emerg_set(col_num).Diff), row_num2, 2)
                    If _RelaysLayout(slot7_first_relay_location + row_num2) <= Relays.RADIANT8IGNITION Then
                        dg_table.AddData(Val(dg_table(row_num2, 2)) * -1, row_num2, 2)
                    End If
                    If _RelaysLayout(slot7_first_relay_location + row_num2) > Relays.RADIANT8IGNITION And _RelaysLayout(slot7_first_relay_location + row_num2) < Relays.COOL1 Then
                        dg_table.AddData(emerg_set(col_num).Day, row_num2, 3)
                    Else
                        dg_table.AddData("", row_num2, 3)
                    End If
                Else
                    dg_table.AddData("", row_num2, 2)
                    dg_table.AddData("", row_num2, 3)
                End If
                If _RelaysLayout(slot7_first_relay_location + row_num2) > Relays.FOGGER4 Then
                    dg_table.AddData(Language("PP_Backup" & (CStr(emerg_set(col_num).Operation + 1))), row_num2, 4)
                ElseIf _RelaysLayout(slot7_first_relay_location + row_num2) > Relays.RADIANT8IGNITION And _RelaysLayout(slot7_first_relay_location + row_num2) < Relays.COOL1 Then
                    dg_table.AddData(Language("PP_Backup" & (CStr(emerg_set(col_num).Operation + 3))), row_num2, 4)
                Else
                    dg_table.AddData("", row_num2, 4)
                End If
                col_num += 1
            Next
        End If
        ' UpdateHelpArray is called only after every cell is filled. help_array is the source
        ' ValueValidationVer1 restores rejected edits from.
        UpdateHelpArray(dg_table)
        _Sys_EmergencySet.TemperatureUnit = temp_unit
    End Sub


    ''' <summary>
    ''' AbortTransmit is not passed on, so it keeps whatever value the caller gave it.
    ''' </summary>
    Public Overloads Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub


    ''' <summary>
    ''' Reverses UpdateDataGridVer1, with each row writing back into the record it was read from.
    ''' Heaters and cooling store Diff only, fans store Diff, Day and Operation, codes above FOGGER4
    ''' store Operation only, and empty positions leave their record untouched.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        Dim temp, row_num2, slot7_first_relay_location, col_num As Integer

        temp = 0
        If m_boolEmergencyCardExistOnSlot6 Then
            For row_num2 = 0 To 4 Step 1
                If _RelaysLayout(31 + row_num2) <= Relays.FOGGER4 And _RelaysLayout(31 + row_num2) <> 0 Then
                    emerg_set(row_num2).Diff = DiffToTransmit(dg_table(row_num2, 2))
                    ' Heater Diffs were shown negated, so the converted value is negated back
                    ' before it is stored.
                    If _RelaysLayout(31 + row_num2) <= Relays.RADIANT8IGNITION Then
                        emerg_set(row_num2).Diff = emerg_set(row_num2).Diff * -1
                    End If

                    If _RelaysLayout(31 + row_num2) > Relays.RADIANT8IGNITION And _RelaysLayout(31 + row_num2) < Relays.COOL1 Then
                        emerg_set(row_num2).Day = dg_table(row_num2, 3)
                    End If

                End If
                ' Operation is read from dg_display rather than dg_table. Only the two relay
                ' groups that have a column-4 drop-down store it.
                If _RelaysLayout(31 + row_num2) > Relays.FOGGER4 Then
                    emerg_set(row_num2).Operation = dg_display(row_num2, 4)
                ElseIf _RelaysLayout(31 + row_num2) > Relays.RADIANT8IGNITION And _RelaysLayout(31 + row_num2) < Relays.COOL1 Then
                    emerg_set(row_num2).Operation = dg_display(row_num2, 4)
                End If
                temp = temp + 1
            Next

        End If
        If temp = 0 Then
            slot7_first_relay_location = 36 '6 card
        Else
            slot7_first_relay_location = 31 ' 7 card
        End If

        ' Records 5 to 9 again belong to the slot-7 card, matching UpdateDataGridVer1.
        col_num = 5
        If m_boolEmergencyCardExistOnSlot7 Then
            ' Rows start after the slot-6 card's five rows when that card exists, mirroring the
            ' fill loop so each cell returns to its own record.
            For row_num2 = temp To m_intTableTotalRows - 1
                If _RelaysLayout(slot7_first_relay_location + row_num2) <= Relays.FOGGER4 And _RelaysLayout(slot7_first_relay_location + row_num2) <> 0 Then
                    emerg_set(col_num).Diff = DiffToTransmit(dg_table(row_num2, 2))
                    If _RelaysLayout(slot7_first_relay_location + row_num2) <= Relays.RADIANT8IGNITION Then
                        emerg_set(col_num).Diff = emerg_set(col_num).Diff * -1
                    End If
                    If _RelaysLayout(slot7_first_relay_location + row_num2) > Relays.RADIANT8IGNITION And _RelaysLayout(slot7_first_relay_location + row_num2) < Relays.COOL1 Then
                        emerg_set(col_num).Day = dg_table(row_num2, 3)
                    End If
                End If
                If _RelaysLayout(slot7_first_relay_location + row_num2) > Relays.FOGGER4 Then
                    emerg_set(col_num).Operation = dg_display(row_num2, 4)
                ElseIf _RelaysLayout(slot7_first_relay_location + row_num2) > Relays.RADIANT8IGNITION And _RelaysLayout(slot7_first_relay_location + row_num2) < Relays.COOL1 Then
                    emerg_set(col_num).Operation = dg_display(row_num2, 4)
                End If
                col_num += 1
            Next
        End If
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Checks one edited cell. A rejected value is replaced with its help_array copy, and an
    ''' accepted one becomes the new help_array copy.
    ''' </summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim min_val, max_val, p, k As Object
        min_val = 0
        max_val = 0
        ' An emptied cell is put back to its last accepted value.
        If dg_table(row_num, col_num).ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        ' With the slot-6 card present, row r maps to position r + 31, so rows 5 to 9 reach the
        ' slot-7 card at 36 to 40. Without it, only the slot-7 card exists and row r maps to r +
        ' 36.
        If m_boolEmergencyCardExistOnSlot6 Then
            p = _RelaysLayout(row_num + 31) 'slot location
            ' Empty positions and heaters use the negated Diff range, from DiffToView(-25) up to
            ' 0, to match the negated display.
            If p >= 0 AndAlso p <= Relays.RADIANT8IGNITION Then 'heater relays
                If Not CheckMinus(dg_table(row_num, col_num)) Or Not IsNumeric(dg_table(row_num, col_num)) Then
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If
                max_val = 0
                min_val = DiffToView(-25)
            Else
                ' For other relays, Diff ranges from DiffToView(0) to DiffToView(25) and Day from
                ' 0 to 999. Operation is a drop-down and skips the range check.
                Select Case col_num
                    Case 2
                        If Not CheckMinus(dg_table(row_num, col_num)) Or Not IsNumeric(dg_table(row_num, col_num)) Then
                            dg_table(row_num, col_num) = help_array(row_num, col_num)
                            Exit Sub
                        End If
                        max_val = DiffToView(25)
                        min_val = DiffToView(0)

                    Case 3 'day
                        If Not CheckMinus(dg_table(row_num, col_num)) Or Not IsNumeric(dg_table(row_num, col_num)) Then
                            dg_table(row_num, col_num) = help_array(row_num, col_num)
                            Exit Sub
                        End If
                        min_val = 0
                        max_val = 999
                    Case 4
                        Exit Sub
                End Select

            End If

        Else
            ' Applies the same rules as the slot-6 branch to the slot-7 card when it is alone, at
            ' positions 36 to 40.
            p = _RelaysLayout(row_num + 36) 'slot location
            If p >= 0 AndAlso p <= Relays.RADIANT8IGNITION Then 'heater relays
                If Not CheckMinus(dg_table(row_num, col_num)) Or Not IsNumeric(dg_table(row_num, col_num)) Then
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If
                max_val = 0
                min_val = DiffToView(-25)
            Else
                Select Case col_num
                    Case 2
                        If Not CheckMinus(dg_table(row_num, col_num)) Or Not IsNumeric(dg_table(row_num, col_num)) Then
                            dg_table(row_num, col_num) = help_array(row_num, col_num)
                            Exit Sub
                        End If

                        max_val = DiffToView(25)
                        min_val = DiffToView(0)


                    Case 3
                        If Not CheckMinus(dg_table(row_num, col_num)) Or Not IsNumeric(dg_table(row_num, col_num)) Then
                            dg_table(row_num, col_num) = help_array(row_num, col_num)
                            Exit Sub
                        End If
                        min_val = 0
                        max_val = 999

                    Case 4
                        Exit Sub
                End Select
            End If

        End If
        k = dg_table(row_num, col_num)
        ' When CheckMinMaxValue rejects k against min_val and max_val, the limits are shown and
        ' the cell reverts. Otherwise k becomes the new fallback in help_array.
        If Not CheckMinMaxValue(k, min_val, max_val) Then
            ShowMinMaxMsg(CStr(Language("PB_Message5")), min_val, max_val)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = k
        End If

    End Sub
End Class
