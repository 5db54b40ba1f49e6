' Edits current-sense limits for relays that sit on current-sense switch cards. CopyData moves 80
' fixed relay slots between the controller buffer and a sorted list keyed by relay number, and
' keeps only the current-sense slots. SetRowsAndColsNum, ConvertDataFromStructureToDataTable and
' UpdateStruct map row i to the i-th key of that list. PrepareGridForDisplay shapes the grid, and
' ValueValidation keeps edited Min and Max within bands around Nominal. The list's ascending key
' order is what keeps grid rows and controller slots lined up.
Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio

Public Class RelayCurrent
    Inherits cPlatinumTable


    ''' <summary>
    ''' Keyed by RelayNumber (slot index + 1), so iterating Keys gives relays in slot order;
    ''' CopyData's write direction depends on that.
    ''' </summary>
    Protected m_objListRelayCurrent As New SortedList(Of Integer, CompleteRelayCurrentRecord)
    ''' <summary>
    ''' Working record shared by all methods; since it is a Structure, reading it out of the list
    ''' yields a copy that must be put back after changes.
    ''' </summary>
    Protected m_objRelayCurrentData As CompleteRelayCurrentRecord

    ''' <summary>
    ''' The index into this list is the stored Voltage byte: 0 shows "110", 1 shows "220".
    ''' </summary>
    Private m_listStrVoltCombo As New List(Of String)() From {"110", "220"}
    ''' <summary>
    ''' Filled in InitializeTable; position matches the stored Alarm byte (0 and 1 are the yes/no
    ''' texts, 2 the no-alarm-at-zero text).
    ''' </summary>
    Private m_listStrAlarmCombo As New List(Of String)

    Private Const MIN_COLUMN As Byte = 2
    Private Const NOMINAL_COLUMN As Byte = 3
    Private Const MAX_COLUMN As Byte = 4
    Private Const ALARM_COLUMN As Byte = 5
    Private Const VOLT_COLUMN As Byte = 6

    Public Sub New()

        m_intTableCommandID = 25
        _ShowColumnsHeader = True
        enable_send_to = True

        ' Record size feeds SETTINGS_LENGTH in CopyData.
        m_intRecordSize = Len(New RelayCurrent_Struct())

    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Order matters: ConvertDataFromStructureToDataTable indexes this list directly by
        ' ControllerData.Alarm.
        m_listStrAlarmCombo = New List(Of String) From {CStr(Language("PP_Yes_No" & CStr(0))), CStr(Language("PP_Yes_No" & CStr(1))), CStr(Language("RelayCurrentNoAlarmAtZero"))}

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim relay_index As Integer
        Dim j As Byte
        ' Each slot occupies the record size plus 2 in the buffer.
        Dim SETTINGS_LENGTH As Integer = m_intRecordSize + 2

        Try

            If data_direction = DataDirection.ControllerToWindows Then
                ' Reading rebuilds the list from scratch, so only relays that are current-sense in
                ' the current card layout survive.
                m_objListRelayCurrent.Clear()
            End If

            ' The controller table always holds 80 slots, whether or not a slot is current-sense.
            For i As Integer = 0 To 79

                If data_direction = DataDirection.ControllerToWindows Then
                    ' Assigning Nothing to a Structure resets it to default values, giving a
                    ' zeroed record for the converters to fill.
                    m_objRelayCurrentData = Nothing
                Else
                    If m_enumListRelaySwitchCardType(i) = SWITCHED_CARD_TYPE.CURRENT_SENSE Then
                        ' We get the current relay number (which may not be the
                        ' Next item in our sort list (the switched relays.

                        m_objRelayCurrentData = m_objListRelayCurrent(m_objListRelayCurrent.Keys(relay_index))
                        ' relay_index walks the sorted list in step with slots; for example, if
                        ' only slots 3 and 7 are current-sense, keys 4 and 8 are taken at indexes
                        ' 0 and 1.
                        relay_index += 1
                    Else
                        ' Slots that are not current-sense are written as an all-default record.
                        m_objRelayCurrentData = Nothing
                    End If

                End If

                ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Calibrated, data_direction, SETTINGS_LENGTH)
                ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Alarm, data_direction, SETTINGS_LENGTH)
                ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Voltage, data_direction, SETTINGS_LENGTH)

                ' An unnamed byte sits between the three Byte fields and the Singles, so the four
                ' Singles start at offset 4.
                ElementConverterA(conv_buf, j, data_direction, SETTINGS_LENGTH)

                ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Cal_off, data_direction, SETTINGS_LENGTH)
                ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Cal_on, data_direction, SETTINGS_LENGTH)
                ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Nominal, data_direction, SETTINGS_LENGTH)
                ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Min, data_direction, SETTINGS_LENGTH)
                ElementConverterA(conv_buf, m_objRelayCurrentData.ControllerData.Max, data_direction, SETTINGS_LENGTH)

                ' NOTE: This is important, in order to read the correct relay number
                If m_enumListRelaySwitchCardType(i) = SWITCHED_CARD_TYPE.CURRENT_SENSE And _
                    data_direction = DataDirection.ControllerToWindows Then

                    m_objRelayCurrentData.RelayFunction = _RelaysLayout(i + 1)
                    m_objRelayCurrentData.RelayNumber = i + 1
                    ' Reset explicitly each time so only the auger range below sets it.
                    m_objRelayCurrentData.IsAuger = False

                    If _RelaysLayout(i + 1) >= Relays.AUGER1 And _
                        _RelaysLayout(i + 1) <= Relays.AUGER4 Then

                        m_objRelayCurrentData.IsAuger = True
                    End If

                    ' Add would fail if a relay number repeated; i + 1 is unique per pass and the
                    ' list was cleared first.
                    m_objListRelayCurrent.Add(m_objRelayCurrentData.RelayNumber, m_objRelayCurrentData)

                End If

            Next

        Catch ex As Exception
            Utilities.WriteErrorToFile("RelayCurrent", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString())
            ' Failures are logged with controller and command IDs, then passed on to the caller.
            Throw ex
        End Try


    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.TheDataGrid.Columns(0).HeaderText = CStr(Language("Relay"))
        dg_display.TheDataGrid.Columns(1).HeaderText = CStr(Language("Function"))
        dg_display.TheDataGrid.Columns(MIN_COLUMN).HeaderText = CStr(Language("PP_Min"))
        dg_display.TheDataGrid.Columns(NOMINAL_COLUMN).HeaderText = CStr(Language("PP_Nominal"))
        dg_display.TheDataGrid.Columns(MAX_COLUMN).HeaderText = CStr(Language("PP_Max"))
        dg_display.TheDataGrid.Columns(ALARM_COLUMN).HeaderText = CStr(Language("PP_Alarm"))
        dg_display.TheDataGrid.Columns(VOLT_COLUMN).HeaderText = CStr(Language("PP_Volt"))


        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(1).ReadOnly = True
        ' Nominal is display-only here; Min and Max are checked against it in ValueValidation.
        dg_display.TheDataGrid.Columns(NOMINAL_COLUMN).ReadOnly = True




        For col_num As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(col_num) = DataGridViewContentAlignment.MiddleCenter
        Next

        dg_display.ColumnFormat(MIN_COLUMN) = "{0:0.0}"
        dg_display.ColumnFormat(NOMINAL_COLUMN) = "{0:0.0}"
        dg_display.ColumnFormat(MAX_COLUMN) = "{0:0.0}"

        For i As Integer = 0 To m_intTableTotalRows - 1

            ' Each row gets its own combo cells for Alarm and Voltage, offered from the two option
            ' lists.
            dg_display.CellPresentation(i, ALARM_COLUMN) = New DataGridViewComboBoxCell()
            For k As Integer = 0 To m_listStrAlarmCombo.Count - 1
                dg_display.ComboCellList(i, ALARM_COLUMN) = m_listStrAlarmCombo(k)
            Next
            dg_display.CellPresentation(i, VOLT_COLUMN) = New DataGridViewComboBoxCell()
            For j As Integer = 0 To m_listStrVoltCombo.Count - 1
                dg_display.ComboCellList(i, VOLT_COLUMN) = m_listStrVoltCombo(j)
            Next
        Next


        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

        ' One row per current-sense relay read in CopyData.
        m_intTableTotalRows = m_objListRelayCurrent.Count
        m_intTableTotalColumns = 7

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)


        For i As Integer = 0 To m_intTableTotalRows - 1

            m_objRelayCurrentData = m_objListRelayCurrent(m_objListRelayCurrent.Keys(i))

            dg_table.AddData(m_objRelayCurrentData.RelayNumber, i, 0)
            dg_table.AddData(GetRelayLanguageString(m_objRelayCurrentData.RelayFunction), i, 1)

            dg_table.AddData(m_objRelayCurrentData.ControllerData.Min, i, MIN_COLUMN)
            dg_table.AddData(m_objRelayCurrentData.ControllerData.Nominal, i, NOMINAL_COLUMN)
            dg_table.AddData(m_objRelayCurrentData.ControllerData.Max, i, MAX_COLUMN)

            ' Alarm and Voltage bytes are used as list indexes to show their texts.
            dg_table.AddData(m_listStrAlarmCombo(m_objRelayCurrentData.ControllerData.Alarm), i, ALARM_COLUMN)
            dg_table.AddData(m_listStrVoltCombo(m_objRelayCurrentData.ControllerData.Voltage), i, VOLT_COLUMN)

        Next

        ' Stores the shown values so ValueValidation can restore them when an edit is rejected.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        For i As Integer = 0 To m_intTableTotalRows - 1

            m_objRelayCurrentData = m_objListRelayCurrent(m_objListRelayCurrent.Keys(i))
            ' The copy is edited and re-added under the same key, so row order stays the same.
            m_objListRelayCurrent.Remove(m_objListRelayCurrent.Keys(i))

            m_objRelayCurrentData.ControllerData.Min = CSng(dg_table.item(i, MIN_COLUMN))
            m_objRelayCurrentData.ControllerData.Nominal = CSng(dg_table.item(i, NOMINAL_COLUMN))
            m_objRelayCurrentData.ControllerData.Max = CSng(dg_table.item(i, MAX_COLUMN))

            ' Alarm and Voltage come from the display rather than the table, converted to bytes.
            m_objRelayCurrentData.ControllerData.Alarm = CByte(dg_display.item(i, ALARM_COLUMN))
            m_objRelayCurrentData.ControllerData.Voltage = CByte(dg_display.item(i, VOLT_COLUMN))

            m_objListRelayCurrent.Add(m_objRelayCurrentData.RelayNumber, m_objRelayCurrentData)

        Next

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim secure_min As Object = 0
        Dim secure_max As Object = 0
        Dim val As Object = 0
        Dim nominal As Object = 0
        Dim relayCurrentStruct As CompleteRelayCurrentRecord
        Dim isAugerCurrentChecking As Boolean

        ' Only columns up to MAX_COLUMN are checked; Alarm and Voltage edits pass through.
        If col_num > NOMINAL_COLUMN + 1 Then Exit Sub

        val = dg_table.item(row_num, col_num)
        nominal = dg_table.item(row_num, NOMINAL_COLUMN)
        relayCurrentStruct = m_objListRelayCurrent(m_objListRelayCurrent.Keys(row_num))
        isAugerCurrentChecking = relayCurrentStruct.IsAuger

        ' Empty or rejected input puts back the last accepted value from help_array.
        If val.ToString = "" Then
            dg_table.item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        If Not CheckMinus(val) Then
            dg_table.item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        If Not CheckMinus(val) Or Not IsNumeric(val) Then
            dg_table.item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        Select Case col_num
            Case MIN_COLUMN
                ' Auger relays may go down to 0; other relays must stay at or above 70% of
                ' Nominal.
                If isAugerCurrentChecking Then
                    secure_min = 0
                Else
                    secure_min = String.Format("{0:0.0}", (nominal * 0.7))
                End If
                secure_max = String.Format("{0:0.0}", 0.9 * nominal)
            ' With Nominal 10.0, Min must lie in 7.0–9.0 (0–9.0 for augers) and Max in 11.0–13.0.
            Case MAX_COLUMN
                secure_min = String.Format("{0:0.0}", (1.1 * nominal))
                secure_max = String.Format("{0:0.0}", (1.3 * nominal))
        End Select

        If Not CheckMinMaxValue(val, secure_min, secure_max) Then

            ShowMinMaxMsg(CStr(Language("PB_Message5")), secure_min, secure_max)

            dg_table.item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' The accepted value becomes the new restore point for later rejected edits.
        help_array(row_num, col_num) = val

    End Sub

    ''' <summary>
    ''' Field order matches the read and write order in CopyData.
    ''' </summary>
    Protected Structure RelayCurrent_Struct
        Public Calibrated As Byte
        Public Alarm As Byte
        Public Voltage As Byte

        Public Cal_off As Single
        Public Cal_on As Single
        Public Nominal As Single
        Public Min As Single
        Public Max As Single
    End Structure

    ''' <summary>
    ''' Pairs controller data with values derived in CopyData from the relay layout, which are not
    ''' part of the record size.
    ''' </summary>
    Protected Structure CompleteRelayCurrentRecord
        Public ControllerData As RelayCurrent_Struct
        Public RelayFunction As Integer
        Public RelayNumber As Integer
        Public IsAuger As Boolean
    End Structure

End Class
