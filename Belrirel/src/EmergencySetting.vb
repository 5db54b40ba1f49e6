' Holds ten Day, Operation and Diff records for the relays at relay-layout entries 31 to 40. It
' moves them between a raw conversion buffer, a five-column grid and back. Which rows exist and
' which cells are editable depend on whether switch-card slots 7 and 8 hold a PH4_AirLFNR card,
' and on each entry's relay number. Slot 7 always owns entries 31 to 35 and records 0 to 4, and
' slot 8 always owns entries 36 to 40 and records 5 to 9, whatever grid rows they land on.
' InitializeTable must run first, because every later step reads the objects it collects.
Imports DalnoMex.Utilities

Public Class EmergencySetting
    Inherits SolnoLio.cPlatinumTable
    Private Const ARRAY_SIZE As Int16 = 10
    ''' <summary>
    ''' Index 0 to 4 holds slot 7's relays and index 5 to 9 holds slot 8's.
    ''' </summary>
    Private emerg_set(ARRAY_SIZE - 1) As EmergencySetting_Struct

    ''' <summary>
    ''' Set by InitializeTable and read by later steps without a Nothing check, so the
    ''' related-objects list has to carry one instance of each type.
    ''' </summary>
    Dim m_objSwitchCards As SwitchCards
    Dim m_objRelayLayout As RelayLayout
    Dim m_objSys_EmergencySet As Sys_EmergencySet

    ''' <summary>
    ''' Fixes the table's identity for the base class: command 50, the Menu_2_11P name, column
    ''' headers, send-to and the upper label, whose text CopyDataVer1 builds.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 50
        _ShowColumnsHeader = True
        m_strTableName = "Menu_2_11P"
        enable_send_to = True
        m_boolShowUpLabel = True

    End Sub

    Public Overloads Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Dim i As Integer
        ' Matching uses the runtime type's short name, so a subclass is not picked up, and if a
        ' type appears twice the last one wins.
        For i = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType().Name
                Case "SwitchCards"
                    m_objSwitchCards = _RelatedObjects(i)
                Case "RelayLayout"
                    m_objRelayLayout = _RelatedObjects(i)
                Case "Sys_EmergencySet"
                    m_objSys_EmergencySet = _RelatedObjects(i)
            End Select
        Next

    End Sub
    Public Overloads Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' Converts each record's fields in the fixed order Day, Operation, Diff, and uses the same
    ''' order in both directions, so that order is the buffer layout.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim k As Integer
        Dim j As Integer = 1
        Dim i As Integer = 0
        ' k only counts records and steps by one record's byte size, so a data size of exactly N
        ' records gives N passes with i running 0 to N-1. j is the buffer position shared by every
        ' ElementConverter call and starts at 1.
        For k = 1 To m_intTotalTableDataSize Step Len(emerg_set(0))
            ElementConverter(conv_buf, emerg_set(i).Day, data_direction, j, Me.IsBigEndian)
            ElementConverter(conv_buf, emerg_set(i).Operation, data_direction, j, Me.IsBigEndian)
            ElementConverter(conv_buf, emerg_set(i).Diff, data_direction, j, Me.IsBigEndian)
            i = i + 1
        Next

        ' Rebuilt after every copy from the system object's LowDiff and HighDiff, each with one
        ' decimal, so 2 shows as 2.0.
        m_strUpperInfoLabelText = Me.Language(("PPE_Message_Backup0")) & " - " & Me.Language(("PPE_Message_Backup1")) & "  " & String.Format("{0:0.0}", m_objSys_EmergencySet.LowDiff) & "  " & Me.Language(("PPE_Message_Backup2")) & "  " & (String.Format("{0:0.0}", m_objSys_EmergencySet.HighDiff))
    End Sub
    ''' <summary>
    ''' For any other version the function ends without a Return and yields False, the Boolean
    ''' default.
    ''' </summary>
    Public Overloads Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Me.Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else

        End If
    End Function

    ''' <summary>
    ''' Returns False after a message box when no emergency card exists. Otherwise it locks and
    ''' greys cells per row, using the same row-to-entry mapping as UpdateDataGridVer1.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim air_start_index As Integer
        Dim ctr_line_start_index As Integer
        Dim k As Integer

        Dim gray_color As Color
        Dim relay_check As modConsts.Relays
        If m_objSwitchCards.EmergencyCardExist = False Then
            MessageBox.Show(Me.Language(("PPE_Massage_Backup")))
            Return False

        End If
        dg_display.TheDataGrid.Columns(0).HeaderText = Me.Language(("PPE_Emergency_Setting0"))
        dg_display.TheDataGrid.Columns(1).HeaderText = Me.Language(("PPE_Emergency_Setting1"))
        dg_display.TheDataGrid.Columns(2).HeaderText = Me.Language(("PPE_Emergency_Setting2"))
        dg_display.TheDataGrid.Columns(3).HeaderText = Me.Language(("PPE_Emergency_Setting3"))
        dg_display.TheDataGrid.Columns(4).HeaderText = Me.Language(("PPE_Emergency_Setting4"))
        For k = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(k) = DataGridViewContentAlignment.MiddleCenter
        Next
        ' Columns are centred first, then the relay-name column alone is left-aligned. Diff in
        ' column 2 shows one decimal.
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnFormat(2) = "{0:0.0}"
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(1).ReadOnly = True

        ctr_line_start_index = 0
        If m_objSwitchCards(7) = DalnoMex.RelayCardType.PH4_AirLFNR Then
            For k = 0 To 4
                relay_check = m_objRelayLayout(31 + k)
                ' Column 2 is Diff, 3 is Day and 4 is Operation. NONE locks all three. Relays 1 to
                ' 40 and 89 to 96 keep only Diff. Relays 41 to 87 keep all three and make
                ' Operation a combo fed with PPE_Backup3 and PPE_Backup4. Relays 101 to 185 keep
                ' only Operation, fed with PPE_Backup1 and PPE_Backup2. Other numbers, such as 88
                ' or 97 to 100, leave the row unchanged.
                If relay_check = modConsts.Relays.NONE Then
                    dg_display.TheDataGrid.Rows(k).Cells(2).ReadOnly = True
                    dg_display.TheDataGrid.Rows(k).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(k).Cells(4).ReadOnly = True

                    dg_display.TheDataGrid.Rows(k).Cells(2).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(k).Cells(3).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(k).Cells(4).Style.BackColor = Color.LightGray
                ElseIf relay_check >= 1 And relay_check <= 40 Then
                    dg_display.TheDataGrid.Rows(k).Cells(4).ReadOnly = True
                    dg_display.TheDataGrid.Rows(k).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(k).Cells(3).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(k).Cells(4).Style.BackColor = Color.LightGray
                ElseIf relay_check >= 41 And relay_check <= 87 Then
                    dg_display.CellPresentation(k, 4) = New DataGridViewComboBoxCell
                    dg_display.ComboCellList(k, 4) = Me.Language(("PPE_Backup3"))
                    dg_display.ComboCellList(k, 4) = Me.Language(("PPE_Backup4"))

                ElseIf relay_check >= 89 And relay_check <= 96 Then
                    dg_display.TheDataGrid.Rows(k).Cells(4).ReadOnly = True
                    dg_display.TheDataGrid.Rows(k).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(k).Cells(3).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(k).Cells(4).Style.BackColor = Color.LightGray

                ElseIf relay_check >= 101 And relay_check <= 185 Then
                    dg_display.CellPresentation(k, 4) = New DataGridViewComboBoxCell
                    dg_display.ComboCellList(k, 4) = Me.Language(("PPE_Backup1"))
                    dg_display.ComboCellList(k, 4) = Me.Language(("PPE_Backup2"))

                    dg_display.TheDataGrid.Rows(k).Cells(2).ReadOnly = True
                    dg_display.TheDataGrid.Rows(k).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(k).Cells(2).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(k).Cells(3).Style.BackColor = Color.LightGray
                End If
                ' Ends at 5 when slot 7 holds the card and stays 0 otherwise. It serves as slot
                ' 8's first row and decides air_start_index.
                ctr_line_start_index = ctr_line_start_index + 1
            Next

        End If
        ' Keeps slot 8 on entries 36 to 40. With slot 7 present, rows 5 to 9 plus 31 give 36 to
        ' 40; without it, rows 0 to 4 plus 36 give the same entries.
        If ctr_line_start_index = 0 Then
            air_start_index = 36
        Else
            air_start_index = 31
        End If
        If m_objSwitchCards(8) = DalnoMex.RelayCardType.PH4_AirLFNR Then
            ' m_intTableTotalRows is 10 only when both slots hold the card and 5 otherwise, so
            ' this covers rows 5 to 9 or 0 to 4.
            For k = ctr_line_start_index To m_intTableTotalRows - 1
                relay_check = m_objRelayLayout(air_start_index + k)
                If relay_check = modConsts.Relays.NONE Then
                    dg_display.TheDataGrid.Rows(k).Cells(2).ReadOnly = True
                    dg_display.TheDataGrid.Rows(k).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(k).Cells(4).ReadOnly = True

                    dg_display.TheDataGrid.Rows(k).Cells(2).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(k).Cells(3).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(k).Cells(4).Style.BackColor = Color.LightGray
                ElseIf relay_check >= 1 And relay_check <= 40 Then
                    dg_display.TheDataGrid.Rows(k).Cells(4).ReadOnly = True
                    dg_display.TheDataGrid.Rows(k).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(k).Cells(3).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(k).Cells(4).Style.BackColor = Color.LightGray
                ElseIf relay_check >= 41 And relay_check <= 87 Then
                    dg_display.CellPresentation(k, 4) = New DataGridViewComboBoxCell
                    dg_display.ComboCellList(k, 4) = Me.Language(("PPE_Backup3"))
                    dg_display.ComboCellList(k, 4) = Me.Language(("PPE_Backup4"))

                ElseIf relay_check >= 89 And relay_check <= 96 Then
                    dg_display.TheDataGrid.Rows(k).Cells(4).ReadOnly = True
                    dg_display.TheDataGrid.Rows(k).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(k).Cells(3).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(k).Cells(4).Style.BackColor = Color.LightGray

                ElseIf relay_check >= 101 And relay_check <= 185 Then
                    dg_display.CellPresentation(k, 4) = New DataGridViewComboBoxCell
                    dg_display.ComboCellList(k, 4) = Me.Language(("PPE_Backup1"))
                    dg_display.ComboCellList(k, 4) = Me.Language(("PPE_Backup2"))

                    dg_display.TheDataGrid.Rows(k).Cells(2).ReadOnly = True
                    dg_display.TheDataGrid.Rows(k).Cells(3).ReadOnly = True
                    dg_display.TheDataGrid.Rows(k).Cells(2).Style.BackColor = Color.LightGray
                    dg_display.TheDataGrid.Rows(k).Cells(3).Style.BackColor = Color.LightGray
                End If
            Next


        End If
        Return True
    End Function
    Public Overloads Overrides Sub SetRowsAndColsNum()

        If Me.Table_Version = 1 Then
            SetRowsAndColsNumVer1()
        End If

    End Sub
    ''' <summary>
    ''' Gives ten rows when both slots 7 and 8 hold a PH4_AirLFNR card and five otherwise, always
    ''' with five columns. Without an emergency card the earlier counts stay.
    ''' </summary>
    Private Sub SetRowsAndColsNumVer1()
        If m_objSwitchCards.EmergencyCardExist = False Then
            Exit Sub
        End If
        If m_objSwitchCards(7) = DalnoMex.RelayCardType.PH4_AirLFNR And m_objSwitchCards(8) = DalnoMex.RelayCardType.PH4_AirLFNR Then
            m_intTableTotalRows = 10
        Else
            m_intTableTotalRows = 5
        End If
        m_intTableTotalColumns = 5

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub


    ''' <summary>
    ''' Column 0 gets the entry number, column 1 the relay name, and columns 2 to 4 Diff, Day and
    ''' Operation. Cells that do not apply to the relay class get empty strings.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Dim air_start_index As Integer
        Dim ctr_line_start_index As Integer
        Dim i, line_number As Integer
        If m_objSwitchCards.EmergencyCardExist = False Then
            Exit Sub
        End If
        ctr_line_start_index = 0


        If m_objSwitchCards(7) = DalnoMex.RelayCardType.PH4_AirLFNR Then
            For i = 0 To 4
                dg_table.AddData(i + 31, i, 0)
                dg_table.AddData(Me.GetRelayLanguageString(m_objRelayLayout(31 + i)), i, 1)
                ' Diff and Day are shown only for relays up to 96 other than NONE.
                If m_objRelayLayout(31 + i) <= 96 And (m_objRelayLayout(31 + i) <> modConsts.Relays.NONE) Then
                    dg_table.AddData(DiffToView(emerg_set(i).Diff), i, 2)
                    If m_objRelayLayout(31 + i) <= 40 Then 'V115
                        ' The written value is read back with Val and replaced negated, so a
                        ' DiffToView result of 1.5 appears as -1.5. UpdateStructVer1 negates it
                        ' again.
                        dg_table.AddData(Val(dg_table.Item(i, 2)) * (-1), i, 2)
                    End If
                    If m_objRelayLayout(31 + i) > 40 And m_objRelayLayout(31 + i) < 89 Then
                        dg_table.AddData(emerg_set(i).Day, i, 3)
                    Else
                        dg_table.AddData("", i, 3)

                    End If

                Else
                    dg_table.AddData("", i, 2)
                    dg_table.AddData("", i, 3)

                End If

                ' Because + binds tighter than &, the key is PPE_Backup followed by Operation plus
                ' an offset. Above 96, Operation 0 gives PPE_Backup1. For 41 to 88 the offset is
                ' 3, so 0 gives PPE_Backup3, matching the display's combo lists.
                If m_objRelayLayout(31 + i) > 96 Then
                    dg_table.AddData((Me.Language("PPE_Backup" & emerg_set(i).Operation + 1)), i, 4)
                Else
                    If (m_objRelayLayout(31 + i) > 40 And m_objRelayLayout(31 + i) < 89) Then
                        dg_table.AddData((Me.Language("PPE_Backup" & emerg_set(i).Operation + 3)), i, 4)
                    Else
                        dg_table.AddData("", i, 4)
                    End If

                End If
                ctr_line_start_index = ctr_line_start_index + 1
            Next

        End If
        If ctr_line_start_index = 0 Then
            air_start_index = 36
        Else
            air_start_index = 31
        End If
        ' Slot 8 always reads records 5 to 9, counted apart from the grid row, so with slot 8
        ' alone, row 0 shows record 5 for entry 36.
        line_number = 5 'remark in each loop
        If m_objSwitchCards(8) = DalnoMex.RelayCardType.PH4_AirLFNR Then
            For i = ctr_line_start_index To m_intTableTotalRows - 1
                dg_table.AddData(i + air_start_index, i, 0)
                dg_table.AddData(Me.GetRelayLanguageString(m_objRelayLayout(air_start_index + i)), i, 1)
                If m_objRelayLayout(air_start_index + i) <= 96 And (m_objRelayLayout(air_start_index + i) <> modConsts.Relays.NONE) Then
                    dg_table.AddData(DiffToView(emerg_set(line_number).Diff), i, 2)
                    If m_objRelayLayout(air_start_index + i) <= 40 Then 'V115
                        dg_table.AddData(Val(dg_table.Item(i, 2)) * (-1), i, 2)
                    End If

                    If m_objRelayLayout(air_start_index + i) > 40 And m_objRelayLayout(air_start_index + i) < 89 Then
                        dg_table.AddData(emerg_set(line_number).Day, i, 3)
                    Else
                        dg_table.AddData("", i, 3)

                    End If


                Else
                    dg_table.AddData("", i, 2)
                    dg_table.AddData("", i, 3)

                End If

                If m_objRelayLayout(air_start_index + i) > 96 Then
                    dg_table.AddData((Me.Language("PPE_Backup" & emerg_set(line_number).Operation + 1)), i, 4)
                Else
                    If (m_objRelayLayout(air_start_index + i) > 40 And m_objRelayLayout(air_start_index + i) < 89) Then
                        dg_table.AddData((Me.Language("PPE_Backup" & emerg_set(line_number).Operation + 3)), i, 4)
                    Else
                        dg_table.AddData("", i, 4)
                    End If

                End If
                line_number = line_number + 1
            Next
        End If
        ' help_array is what ValueValidationVer1 restores rejected cells from, so it is handed the
        ' table only after every cell is filled.
        UpdateHelpArray(dg_table)

        m_objSys_EmergencySet.TemperatureUnit = temp_unit
    End Sub

    ''' <summary>
    ''' AbortTransmit is ignored, and other versions leave the records unchanged.
    ''' </summary>
    Public Overloads Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub

    ''' <summary>
    ''' Reverses UpdateDataGridVer1 with the same mapping. Diff and Day come from the data table and
    ''' Operation from the display grid. Only fields shown for the relay class are overwritten, so
    ''' NONE rows keep their old values.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        Dim air_start_index As Integer
        Dim ctr_line_start_index As Integer
        Dim i, line_number As Integer
        ctr_line_start_index = 0

        If m_objSwitchCards(7) = DalnoMex.RelayCardType.PH4_AirLFNR Then
            For i = 0 To 4
                If m_objRelayLayout(31 + i) <= 96 And (m_objRelayLayout(31 + i) <> modConsts.Relays.NONE) Then
                    emerg_set(i).Diff = DiffToTransmit(dg_table(i, 2))
                    If m_objRelayLayout(31 + i) <= 40 Then 'V115
                        ' Undoes the display negation, so the stored sign matches what was read
                        ' from the buffer.
                        emerg_set(i).Diff = emerg_set(i).Diff * -1
                    End If

                    If m_objRelayLayout(31 + i) > 40 And m_objRelayLayout(31 + i) < 89 Then
                        emerg_set(i).Day = dg_table(i, 3)
                    End If


                End If

                ' Operation is stored only for the two classes that show it as a combo: above 96,
                ' and 41 to 88.
                If m_objRelayLayout(31 + i) > 96 Then
                    emerg_set(i).Operation = dg_display.Item(i, 4)
                Else
                    If ((m_objRelayLayout(31 + i) > 40 And m_objRelayLayout(31 + i) < 89)) Then
                        emerg_set(i).Operation = dg_display.Item(i, 4)

                    End If

                End If
                ctr_line_start_index = ctr_line_start_index + 1
            Next

        End If
        If ctr_line_start_index = 0 Then
            air_start_index = 36
        Else
            air_start_index = 31
        End If
        line_number = 5 'remark in each loop
        If m_objSwitchCards(8) = DalnoMex.RelayCardType.PH4_AirLFNR Then
            For i = ctr_line_start_index To m_intTableTotalRows - 1
                If m_objRelayLayout(air_start_index + i) <= 96 And (m_objRelayLayout(air_start_index + i) <> modConsts.Relays.NONE) Then
                    emerg_set(line_number).Diff = DiffToTransmit(dg_table(i, 2))
                    If m_objRelayLayout(air_start_index + i) <= 40 Then 'V115
                        emerg_set(line_number).Diff = emerg_set(line_number).Diff * -1
                    End If

                    If m_objRelayLayout(air_start_index + i) > 40 And m_objRelayLayout(air_start_index + i) < 89 Then
                        emerg_set(line_number).Day = dg_table(i, 3)
                    End If


                End If

                If m_objRelayLayout(air_start_index + i) > 96 Then
                    emerg_set(line_number).Operation = dg_display.Item(i, 4)
                Else
                    If ((m_objRelayLayout(air_start_index + i) > 40 And m_objRelayLayout(air_start_index + i) < 89)) Then
                        emerg_set(line_number).Operation = dg_display.Item(i, 4)

                    End If

                End If
                line_number = line_number + 1
            Next
        End If
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If

    End Sub

    ''' <summary>
    ''' An empty, non-numeric or CheckMinus-failing entry is silently replaced from help_array. A
    ''' number outside its class's range shows the range and is replaced. An accepted value becomes
    ''' the new help_array entry.
    ''' </summary>
    Private Sub ValueValidationVer1(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim min As Object = 0
        Dim max As Object = 0
        Dim ps As modConsts.Relays
        Dim cs As modConsts.Relays
        Select Case dg_table(row_num, col_num).ToString
            Case ""
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
        End Select
        ' With slot 7's card the entry is row + 31, so rows 5 to 9 reach 36 to 40; otherwise it is
        ' row + 36.
        Select Case m_objSwitchCards(7)
            Case DalnoMex.RelayCardType.PH4_AirLFNR
                ps = m_objRelayLayout(row_num + 31)
                ' Relays 0 to 40 expose only the negated Diff, so the range is DiffToView(-25) to
                ' 0 whatever column arrives.
                If ps >= 0 And ps <= 40 Then
                    If (Not CheckMinus(dg_table(row_num, col_num)) Or Not IsNumeric(dg_table(row_num, col_num))) Then
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                        Exit Sub
                    End If
                    max = 0
                    min = DiffToView(-25)
                Else
                    ' Diff must lie between DiffToView(0) and DiffToView(25) and Day between 0 and
                    ' 999. Operation, a combo choice, is not checked.
                    Select Case col_num
                        Case 2
                            If Not CheckMinus(dg_table(row_num, col_num)) Or Not IsNumeric(dg_table(row_num, col_num)) Then
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If
                            max = DiffToView(25)
                            min = DiffToView(0)
                        Case 3
                            If Not CheckMinus(dg_table(row_num, col_num)) Or Not IsNumeric(dg_table(row_num, col_num)) Then
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If
                            min = 0
                            max = 999
                        Case 4
                            Exit Sub

                    End Select
                End If
            Case Else
                ' Applies the same rules, with the entry at row + 36, which covers slot 8's rows
                ' when slot 7 has no card.
                cs = m_objRelayLayout(row_num + 36)
                If cs >= 0 And cs <= 40 Then
                    If (Not CheckMinus(dg_table(row_num, col_num)) Or Not IsNumeric(dg_table(row_num, col_num))) Then
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                        Exit Sub
                    End If
                    max = 0
                    min = DiffToView(-25)
                Else
                    Select Case col_num
                        Case 2
                            If Not CheckMinus(dg_table(row_num, col_num)) Or Not IsNumeric(dg_table(row_num, col_num)) Then
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If
                            max = DiffToView(25)
                            min = DiffToView(0)
                        Case 3
                            If Not CheckMinus(dg_table(row_num, col_num)) Or Not IsNumeric(dg_table(row_num, col_num)) Then
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If
                            min = 0
                            max = 999
                        Case 4
                            Exit Sub

                    End Select
                End If

        End Select

        ' For example, for relay 50, entering 1200 as Day fails 0 to 999, the message names both
        ' limits, and the cell reverts.
        If Not CheckMinMaxValue(dg_table(row_num, col_num), min, max) Then
            ShowMinMaxMsg(Language("PPE_Message3"), min, max)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = dg_table(row_num, col_num)

        End If

    End Sub


End Class
