' Shows and edits a controller's per-relay temperature on/off thresholds and timers as one grid
' sorted by on-temperature. Device records in timer_set hold offsets from the set temperature.
' SetRowsAndColsNumVer1 turns them into absolute display rows in P_Set, adding tunnel,
' natural-vent and set-temperature rows taken from the related STD object. UpdateDataGridVer1
' fills the grid from P_Set and caches each row's stage in Stage. UpdateStructVer1 later uses that
' cache to turn edited values back into offsets in timer_set and STD. InitializeTable must run
' before SetRowsAndColsNum, because that method reads both _Setup and _STD.
Imports System.Drawing
Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex

Public Class TempTimerSettings
    Inherits cPlatinumTable

    ''' <summary>
    ''' Raw device records, one per relay index, holding Stage (1 when the relay is in use), Timer
    ''' and the On/Off offsets from the set temperature; CopyDataVer1 reads and writes this array.
    ''' </summary>
    Dim timer_set() As TempTimerSettings_Struct = New TempTimerSettings_Struct(135) {}
    ''' <summary>
    ''' Display rows built from timer_set and STD, kept in sorted order; row n of the grid is
    ''' P_Set(n).
    ''' </summary>
    Dim P_Set() As TempTimerSettings_Struct = New TempTimerSettings_Struct(138) {}
    ''' <summary>
    ''' Scratch record used only as the swap temporary in the sort of SetRowsAndColsNumVer1.
    ''' </summary>
    Dim Sett As TempTimerSettings_Struct
    ''' <summary>
    ''' Stage of each grid row, cached by UpdateDataGridVer1 so that UpdateStructVer1 knows which
    ''' record or STD field each row writes back to.
    ''' </summary>
    Dim Stage(139) As Relays
    Dim set_temp As Single
    Private _STD As STD
    Private _Setup As Setup
    ''' <summary>
    ''' Added to the special stage codes 252, 253 and 254 to give the codes that mark the
    ''' natural-vent, tunnel and set-temperature rows.
    ''' </summary>
    Private _ConstShiftForVer300AndDown As Integer = 1
    ''' <summary>
    ''' Relay-number shift applied by ConvertRelayID and its reverse; InitializeTable sets it to 0
    ''' for 301-and-up devices, which turns the conversion off.
    ''' </summary>
    Private _RelaysIDShiftVer300AndDown As Integer = 32
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 27
        _ShowColumnsHeader = True
        enable_send_to = True
        ' Record size is the in-memory length of one structure, so the layouts in CopyDataVer1 and
        ' in TempTimerSettings_Struct must agree.
        m_intRecordSize = Len(timer_set(0))
    End Sub
    Default Public ReadOnly Property Item(index As Integer) As TempTimerSettings_Struct
        Get
            ' Indexes the sorted display rows, not the raw device records.
            Return P_Set(index)
        End Get
    End Property
    Public ReadOnly Property RowsNumber As Integer
        Get
            Return 138
        End Get
    End Property
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Related objects are matched by runtime type name; an object of any other type is
        ' ignored.
        For i As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "Setup"
                    _Setup = _RelatedObjects(i)
                Case "STD"
                    _STD = _RelatedObjects(i)
            End Select
        Next
        If m_boolPlatinumVersion301AndUp = True Then
            ' 301-and-up devices send 139 records, numbered 0 to 138, in place of the default 136.
            ReDim timer_set(138)
            _RelaysIDShiftVer300AndDown = 0
        End If
    End Sub
    Public Overrides Function TransmitData(Primery As Byte, Secondery As Byte, offset As UShort) As Boolean
        ' When STD is present the returned value is true only if both transmissions succeed.
        Dim result As Boolean = MyBase.TransmitData(Primery, Secondery, offset)
        If (_STD IsNot Nothing) Then
            ' STD values changed in UpdateStructVer1 (set temperature, tunnel and natural offsets)
            ' are packed into its buffer first, so that they go out with this table.
            _STD.CopyData(DataDirection.TO_TABLE)
            result = _STD.TransmitData(Primery, Secondery, 0) And result
        End If
        Return result
    End Function
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Versions below 1 leave the structures untouched.
        If Table_Version < 1 Then
            Exit Sub
        End If
        CopyDataVer1(data_direction)
    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim index As Integer = 0
        Dim bytes As Integer = 1
        ' Walks the received block one record at a time, so the record count is the total data
        ' size divided by the record size.
        For s As Integer = 1 To m_intTotalTableDataSize Step Len(timer_set(0))
            ' Field order Stage, Timer, P_On, Off sets the record layout. bytes starts at 1 and is
            ' the shared buffer position handed to every conversion of every record.
            ElementConverterA(conv_buf, timer_set(index).Stage, data_direction, bytes)
            ElementConverterA(conv_buf, timer_set(index).Timer, data_direction, bytes)
            ElementConverterA(conv_buf, timer_set(index).P_On, data_direction, bytes)
            ElementConverterA(conv_buf, timer_set(index).Off, data_direction, bytes)
            index += 1
        Next
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version < 1 Then
            ' Returns Nothing as a Boolean, which reaches the caller as False.
            Return Nothing
        End If
        Return DisplayDataGridVer1(dg_display)
    End Function
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        With dg_display
            .TheDataGrid.Columns(0).HeaderText = Language("PP_Tepm_Timer_Setting_Stage")
            .TheDataGrid.Columns(1).HeaderText = Language("PP_ONN")
            .TheDataGrid.Columns(2).HeaderText = Language("PP_OFF")
            .TheDataGrid.Columns(3).HeaderText = Language("PP_Timer")

            .ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
            .ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
            .ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
            .ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter

            .TheDataGrid.Columns(0).ReadOnly = True
            .ColumnFormat(1) = "{0:0.0}"
            .ColumnFormat(2) = "{0:0.0}"
            ' On and Off cells get the range presentation; the "XXXX" key is passed as it stands.
            .ColumnSpecialPresentation(1, "XXXX") = Column_Special_Presentation.MaxMinInRangeTT
            .ColumnSpecialPresentation(2, "XXXX") = Column_Special_Presentation.MaxMinInRangeTT

            For row_index As Integer = 0 To m_intTableTotalRows - 1
                ' Chooses editability by row kind; this uses P_Set, so SetRowsAndColsNum must
                ' already have built the rows.
                Select Case P_Set(row_index).Stage
                    ' The set-temperature row is fully locked. Only its On column keeps the normal
                    ' colour, because that column shows the set temperature itself.
                    Case 254 + _ConstShiftForVer300AndDown
                        .TheDataGrid.Rows(row_index).Cells(1).ReadOnly = True
                        .TheDataGrid.Rows(row_index).Cells(2).ReadOnly = True
                        .TheDataGrid.Rows(row_index).Cells(3).ReadOnly = True
                        .TheDataGrid.Rows(row_index).Cells(2).Style.BackColor = Color.LightGray
                        .TheDataGrid.Rows(row_index).Cells(3).Style.BackColor = Color.LightGray
                    ' Tunnel, natural-vent and relays 1 to 63 (except 40) have no timer, so column
                    ' 3 is locked and greyed.
                    Case 1 To 8, 9 To 16, 253 + _ConstShiftForVer300AndDown, 252 + _ConstShiftForVer300AndDown
                        .TheDataGrid.Rows(row_index).Cells(3).ReadOnly = True
                        .TheDataGrid.Rows(row_index).Cells(3).Style.BackColor = Color.LightGray
                    Case 17 To 39, 41 To 63
                        .TheDataGrid.Rows(row_index).Cells(3).ReadOnly = True
                        .TheDataGrid.Rows(row_index).Cells(3).Style.BackColor = Color.LightGray
                    ' Every other relay, including 40, gets a six-entry combo list PP_Timers0 to
                    ' PP_Timers5, whose positions match the Timer values 0 to 5.
                    Case Else

                        .CellPresentation(row_index, 3) = New DataGridViewComboBoxCell
                        .ComboCellList(row_index, 3) = Language("PP_Timers0")
                        .ComboCellList(row_index, 3) = Language("PP_Timers1")
                        .ComboCellList(row_index, 3) = Language("PP_Timers2")
                        .ComboCellList(row_index, 3) = Language("PP_Timers3")
                        .ComboCellList(row_index, 3) = Language("PP_Timers4")
                        .ComboCellList(row_index, 3) = Language("PP_Timers5")

                End Select
            Next

            For row As Integer = 0 To m_intTableTotalRows - 1
                For col As Integer = 0 To m_intTableTotalColumns - 1
                    ' A timer shown as the PP_Timers0 text is blanked so that "no timer" appears
                    ' as an empty cell.
                    If .Item(row, col).ToString = Language("PP_Timers0") Then
                        .Item(row, col) = ""
                    End If
                Next
            Next
        End With
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version < 1 Then Exit Sub
        SetRowsAndColsNumVer1()
    End Sub
    Private Sub SetRowsAndColsNumVer1()

        m_intTableTotalColumns = 4
        Dim temp_relays() As Relays
        Dim index As Integer = 1
        ' Scans relay indexes 0 to 135 on 301-and-up devices, or 0 to 103 when the shift is 32,
        ' keeping only records whose Stage is 1.
        For i As Integer = 0 To 136 - _RelaysIDShiftVer300AndDown - 1
            If timer_set(i).Stage = 1 Then
                ReDim Preserve temp_relays(index - 1)
                ' The row stores the relay ID shifted for older devices, and the grid shows that
                ' ID's name.
                P_Set(index - 1).Stage = ConvertRelayID(i)
                temp_relays(index - 1) = P_Set(index - 1).Stage
                ' Stored offsets become absolute temperatures; for example, set 24.0 and offset
                ' 2.5 give an On of 26.5.
                P_Set(index - 1).P_On = _STD.m_structSTD.Set_Temperature + timer_set(i).P_On
                P_Set(index - 1).Off = _STD.m_structSTD.Set_Temperature + timer_set(i).Off
                P_Set(index - 1).Timer = timer_set(i).Timer
                index += 1
            End If
        Next
        ' Tunnel and natural-vent rows appear only when Setup enables them, and their thresholds
        ' come from STD offsets rather than relay records.
        If _Setup.Tunnel = 1 Then
            P_Set(index - 1).Stage = 253 + _ConstShiftForVer300AndDown
            P_Set(index - 1).P_On = _STD.m_structSTD.Set_Temperature + _STD.m_structSTD.Tunnel_On
            P_Set(index - 1).Off = _STD.m_structSTD.Set_Temperature + _STD.m_structSTD.Tunnel_Off
            index += 1
        End If
        If _Setup.NaturalVent = 1 Then
            P_Set(index - 1).Stage = 252 + _ConstShiftForVer300AndDown
            P_Set(index - 1).P_On = _STD.m_structSTD.Set_Temperature + _STD.m_structSTD.Natural_On
            P_Set(index - 1).Off = _STD.m_structSTD.Set_Temperature + _STD.m_structSTD.Natural_Off
            index += 1
        End If
        ' The set-temperature row always comes last before sorting. Its On is nudged 0.01 above
        ' the set point so that it sorts above any relay whose On offset is exactly zero.
        P_Set(index - 1).Stage = 254 + _ConstShiftForVer300AndDown
        P_Set(index - 1).P_On = _STD.m_structSTD.Set_Temperature + 0.01

        ' Clears the entry after the last row so that data left from an earlier, longer build does
        ' not count as a row.
        If index + 1 < 106 Then
            P_Set(index).Stage = 0
            P_Set(index).P_On = 0
        End If

        Dim not_done As Boolean = True

        ' Bubble sort into descending P_On order that moves zero-On entries to the end: [24.01,
        ' 26.5, 0] becomes [26.5, 24.01, 0]. It repeats until a pass makes no swap.
        Do While not_done

            not_done = False
            For i As Integer = 1 To index - 1
                If P_Set(i - 1).P_On < P_Set(i).P_On Or P_Set(i - 1).P_On = 0 Then
                    If Not P_Set(i).P_On = 0 Then
                        Sett = P_Set(i - 1)
                        P_Set(i - 1) = P_Set(i)
                        P_Set(i) = Sett
                        not_done = True
                    End If

                End If
            Next
        Loop
        ' index stays on the set-temperature row and is not incremented after it, so index equals
        ' the number of filled rows.
        m_intTableTotalRows = index
    End Sub
    Private Function ConvertRelayID(sensor As Relays, Optional ByRef sensor_num As String = "") As Relays
        ' Only pre-301 devices, where the shift is non-zero, renumber relays: one enum range moves
        ' up by 8 and a later range up to 168 moves up by the shift.
        If _RelaysIDShiftVer300AndDown Then
            If sensor >= Relays.FOGGER And sensor <= Relays.FILTER_SHAKER_OUT Then
                sensor = sensor + 8
            ElseIf sensor >= Relays.EXT_FAN_DRY_FLOOR_LOW And sensor <= 168 Then
                sensor = sensor + _RelaysIDShiftVer300AndDown
            End If
        End If
        Return sensor
    End Function
    Private Function ReverseConvertRelayID(sensor As Relays, Optional ByRef sensor_num As String = "") As Relays
        ' Undoes ConvertRelayID so that a grid row maps back to its position in timer_set.
        If _RelaysIDShiftVer300AndDown Then
            If sensor >= Relays.FOGGER And sensor <= Relays.CO2_FOR_HEAT Then
                sensor = sensor - 8
            ElseIf sensor >= Relays.EXT_FAN_DRY_FLOOR_LOW And sensor <= 168 Then
                sensor = sensor - _RelaysIDShiftVer300AndDown
            End If
        End If
        Return sensor
    End Function
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version < 1 Then Exit Sub
        UpdateDataGridVer1(dg_table)
    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        For i As Integer = 0 To m_intTableTotalRows - 1
            Stage(i) = P_Set(i).Stage
            ' Column 0 takes the relay's language name with any " L" removed; column 1 always
            ' holds the On temperature in view units.
            dg_table.AddData(GetRelayLanguageString(Stage(i)), i, 0)
            dg_table.AddData(TempToView(P_Set(i).P_On), i, 1)
            If dg_table(i, 0).ToString.Contains(" L") Then
                dg_table(i, 0) = dg_table(i, 0).ToString.Replace(" L", "")
            End If
            Select Case P_Set(i).Stage
                Case 254 + _ConstShiftForVer300AndDown
                    ' Keeps the displayed set temperature for ValueValidationVer1, which uses it
                    ' as a bound for relay On values.
                    m_intSetTemperature = dg_table(i, 1)
                    dg_table.AddData("", i, 2)
                    dg_table.AddData("", i, 3)
                Case 252 + _ConstShiftForVer300AndDown
                    ' Tunnel and natural-vent rows get an uppercase "Setting" suffix after their
                    ' name and show no timer.
                    dg_table(i, 0) = dg_table(i, 0) + (" " & Language("Setting").ToString.ToUpper)
                    dg_table.AddData(TempToView(P_Set(i).Off), i, 2)
                    dg_table.AddData("", i, 3)
                Case 253 + _ConstShiftForVer300AndDown
                    dg_table(i, 0) = dg_table(i, 0) + (" " & Language("Setting").ToString.ToUpper)
                    dg_table.AddData(TempToView(P_Set(i).Off), i, 2)
                    dg_table.AddData("", i, 3)
                Case 1 To 8, 9 To 16
                    dg_table.AddData(TempToView(P_Set(i).Off), i, 2)
                    dg_table.AddData("", i, 3)
                Case 17 To 39, 41 To 63
                    dg_table.AddData(TempToView(P_Set(i).Off), i, 2)
                    dg_table.AddData("", i, 3)

                Case Else
                    dg_table.AddData(TempToView(P_Set(i).Off), i, 2)
                    ' The timer text comes from the language key "PP_Timers" plus the number, so
                    ' Timer 3 shows PP_Timers3 and 0 shows PP_Timers0.
                    If Not P_Set(i).Timer = 0 Then dg_table.AddData(Language("PP_Timers" & CStr(P_Set(i).Timer)), i, 3) Else dg_table.AddData(Language("PP_Timers0"), i, 3)
            End Select
        Next
        ' Snapshots the grid into help_array, which validation uses to restore a cell after bad
        ' input.
        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version < 1 Then Exit Sub
        UpdateStructVer1(dg_table, dg_display)
    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, dg_display As datagridDisplay)
        Dim set_temp As Single
        Dim index As Integer
        Dim r_stage As Relays
        Dim r_id As Integer

        ' Finds the edited set temperature first, because every other row is saved as an offset
        ' from it. If no such row exists, set_temp stays 0.
        For row_num As Integer = 0 To m_intTableTotalRows - 1
            If Stage(row_num) = 254 + _ConstShiftForVer300AndDown Then
                set_temp = dg_table(row_num, 1)
                Exit For
            End If
        Next

        index = 1
        For row_num As Integer = 0 To m_intTableTotalRows - 1
            ' Maps the displayed relay ID back to its record index in timer_set.
            r_id = ReverseConvertRelayID(Stage(row_num))
            r_stage = Stage(row_num)

            Select Case r_stage
                Case 252 + _ConstShiftForVer300AndDown
                    ' Offsets are the grid value minus the set point; for example, Natural On 26.0
                    ' with set 24.0 sends DiffToTransmit(2.0).
                    _STD.m_structSTD.Natural_On = DiffToTransmit(CSng(dg_table(row_num, 1)) - set_temp)
                    _STD.m_structSTD.Natural_Off = DiffToTransmit(CSng(dg_table(row_num, 2)) - set_temp)
                Case 253 + _ConstShiftForVer300AndDown
                    _STD.m_structSTD.Tunnel_On = DiffToTransmit(CSng(dg_table(row_num, 1)) - set_temp)
                    _STD.m_structSTD.Tunnel_Off = DiffToTransmit(CSng(dg_table(row_num, 2)) - set_temp)
                Case 254 + _ConstShiftForVer300AndDown
                    _STD.m_structSTD.Set_Temperature = TempToTransmit(CSng(dg_table(row_num, 1)))
                ' Relays without a timer are saved with Timer 0 whatever the grid shows.
                Case 1 To 8, 9 To 16, 17 To 39, 41 To 63
                    ' Any non-zero stage marks the record as in use.
                    If Stage(row_num) Then
                        timer_set(r_id).Stage = 1
                    Else
                        timer_set(r_id).Stage = 0
                    End If
                    timer_set(r_id).P_On = DiffToTransmit(CSng(dg_table(row_num, 1)) - set_temp)
                    timer_set(r_id).Off = DiffToTransmit(CSng(dg_table(row_num, 2)) - set_temp)
                    timer_set(r_id).Timer = 0

                Case Else
                    If Stage(row_num) Then
                        timer_set(r_id).Stage = 1
                    Else
                        timer_set(r_id).Stage = 0
                    End If
                    timer_set(r_id).P_On = DiffToTransmit(CSng(dg_table(row_num, 1)) - set_temp)
                    timer_set(r_id).Off = DiffToTransmit(CSng(dg_table(row_num, 2)) - set_temp)
                    ' Reads the timer from the display cell. Records for relays not in the grid
                    ' keep their previous values.
                    timer_set(r_id).Timer = dg_display.Item(row_num, 3)
            End Select

        Next

    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version < 1 Then Exit Sub
        ValueValidationVer1(row_num, col_num, dg_table)
    End Sub

    Private Sub ValueValidationVer1(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        Dim max_limit As Object = 0
        Dim min_limit As Object = 0
        Dim value As Object = dg_table(row_num, col_num)

        ' An empty cell is put back to its last accepted value.
        If value.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If


        ' The timer column is a combo list, so it gets no numeric check.
        If col_num = 3 Then Exit Sub

        If Not CheckMinus(value) Or Not IsNumeric(value) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        Select Case temp_unit
            Case TempUnits.Farenhit
                max_limit = 32.9
            Case Else
                max_limit = TempToView(0)
        End Select
        min_limit = TempToView(50)

        ' 0.3 in the temperature difference units, as shown, is the smallest allowed gap between
        ' On and Off.
        Dim delta As Single = DiffToView(0.3)

        Select Case P_Set(row_num).Stage
            ' For relays 1 to 63 (except 40), Off must be above On; for all other rows, Off must
            ' be below On.
            Case 1 To 8, 9 To 16, 17 To 39, 41 To 63
                Select Case col_num - 1
                    Case 1
                        min_limit = TempToView(50)
                        max_limit = CSng(dg_table(row_num, col_num - 1)) + delta
                    Case 0
                        ' The On bound for these relays is the set temperature saved by
                        ' UpdateDataGridVer1.
                        min_limit = String.Format("{0:0.0}", m_intSetTemperature)
                        max_limit = TempToView(0.5)
                End Select
            Case Else
                Select Case col_num - 1
                    Case 1
                        min_limit = CSng(dg_table(row_num, col_num - 1)) - delta
                        max_limit = TempToView(0.5)
                    Case 0
                        min_limit = TempToView(50)
                        max_limit = TempToView(0.5)
                End Select
        End Select

        If CheckMinMaxValue(value, max_limit, min_limit) Then
            Select Case P_Set(row_num).Stage
                Case 1 To 8, 9 To 16, 17 To 39, 41 To 63
                    Select Case col_num - 1
                        Case 0
                            ' An On value above the set temperature is rejected with a message and
                            ' reverted.
                            If Val(dg_table(row_num, col_num)) > m_intSetTemperature Then
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                MessageBox.Show(Language("PB_Message1"))
                                Exit Sub
                            Else
                                ' If On comes within delta of Off, Off is pushed up: On 22.0 with
                                ' Off 22.2 gives 22.0 ≥ 21.9, so Off becomes 22.3.
                                If Val(dg_table(row_num, col_num)) >= Val(dg_table(row_num, 2)) - delta Then
                                    dg_table(row_num, 2) = Val(dg_table(row_num, col_num)) + delta
                                    help_array(row_num, 2) = Val(dg_table(row_num, 2))
                                    Exit Sub
                                End If
                            End If
                        Case 1
                            ' An Off value that is not at least On plus delta is reverted.
                            If Val(dg_table(row_num, col_num)) < Val(dg_table(row_num, 1)) + delta Then
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If
                    End Select
                Case Else
                    Select Case col_num - 1
                        Case 0
                            ' For the other rows, Off is pushed down: On 26.0 with Off 25.9 gives
                            ' 26.0 ≤ 26.2, so Off becomes 25.7.
                            If Val(dg_table(row_num, col_num)) <= Val(dg_table(row_num, 2)) + delta Then
                                dg_table(row_num, 2) = Val(dg_table(row_num, col_num)) - delta
                                help_array(row_num, 2) = Val(dg_table(row_num, 2))
                                Exit Sub
                            End If
                        Case 1
                            ' An Off value that is not at least delta below On is reverted.
                            If Val(dg_table(row_num, col_num)) > Val(dg_table(row_num, 1)) - delta Then
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If
                    End Select
            End Select
            ' An accepted value becomes the new restore point for this cell.
            help_array(row_num, col_num) = dg_table(row_num, col_num)
        Else
            ' Out of range values show the limits and revert to the last accepted value.
            ShowMinMaxMsg(Language("PB_Message5"), max_limit, min_limit)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        End If
    End Sub
End Class
