' Edits per-relay fan air capacities and, in table version 2, variable-speed fan capacities,
' moving them between a binary buffer and a two-column grid. SetRowsAndColsNum must run before the
' grid methods: it builds the ordered lists of installed relays and analog outputs that decide
' which rows exist, and both the grid fill and the write-back walk those lists in that same order.
' CopyData moves the raw arrays through conv_buf, ConvertDataFromStructureToDataTable shows them
' (divided by 1.699 unless the unit is RFM), and UpdateStruct stores edits back (multiplied by
' 1.699).
Imports System.Windows.Forms
Imports Belrirel.modConsts
Imports DalnoMex.Utilities
Public Class FanAirCapacity : Inherits SolnoLio.cPlatinumTable
    ''' <summary>
    ''' 32 slots, indexed by relay number minus 41, so they cover relay numbers 41 through 72; relay
    ''' 45 lives at index 4.
    ''' </summary>
    Private m_sngFanCapacity(31) As Single ' Indxes  (Relay-41)
    ''' <summary>
    ''' Installed fan relays in grid row order; row N of the fan section maps to element N here.
    ''' </summary>
    Private m_enumFanRelays As New List(Of Relays)
    ''' <summary>
    ''' Installed variable-speed outputs, shown after the fan relays; each value minus 1 indexes
    ''' m_sngVarSpeedCapacity.
    ''' </summary>
    Private m_enumVarSpeed As New List(Of VARIABLE_SPEED)
    ''' <summary>
    ''' Four slots, indexed by VARIABLE_SPEED value minus 1; only serialized and shown in table
    ''' version 2.
    ''' </summary>
    Public m_sngVarSpeedCapacity(3) As Single

    ''' <summary>
    ''' Set when SetRowsAndColsNum finds no rows, so the display method refuses to open an empty
    ''' table.
    ''' </summary>
    Private do_not_open As Boolean = False

    Default ReadOnly Property AirCap(ByVal relay_number As Integer) As Integer
        Get
            ' CInt rounds to the nearest integer with ties to even, so a stored 12.5 reads back as
            ' 12 and 13.5 as 14.
            Return CInt(m_sngFanCapacity(relay_number - 41))
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 68
        _ShowColumnsHeader = True
        m_strTableName = "Menu_8_8P"
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Any version other than 1 or 2 copies nothing.
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        ElseIf Table_Version = 2 Then
            CopyDataVer2(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer
        ' The buffer position starts at 1, not 0.
        Dim buffer_index As Integer = 1

        For index = 0 To m_sngFanCapacity.Length - 1
            ElementConverter(conv_buf, m_sngFanCapacity(index), data_direction, buffer_index, IsBigEndian)
        Next
    End Sub
    Private Sub CopyDataVer2(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer
        Dim buffer_index As Integer = 1

        For index = 0 To m_sngFanCapacity.Length - 1
            ElementConverter(conv_buf, m_sngFanCapacity(index), data_direction, buffer_index, IsBigEndian)
        Next
        ' Version 2 passes the same buffer_index on to the variable-speed loop, so these four
        ' values are converted after the 32 fan values.
        For index = 0 To m_sngVarSpeedCapacity.Length - 1
            ElementConverter(conv_buf, m_sngVarSpeedCapacity(index), data_direction, buffer_index, IsBigEndian)
        Next

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim tempVal As Boolean
        ' Below version 1 tempVal stays False and the grid is reported as not prepared.
        If Table_Version >= 1 Then
            tempVal = DisplayDataGridVer1(dg_display)
        End If
        Return tempVal
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' do_not_open is only set by SetRowsAndColsNum, so this check relies on that method having
        ' run first.
        If do_not_open Then
            MessageBox.Show(Language("PPE_Massage_Levels1") + vbCrLf + _
                            Language("PPE_Massage_Levels2") + vbCrLf + _
                            Language("PPE_Massage_Levels3"), m_strTableCaption)
            Return False
        End If

        dg_display.CaptionText = m_strTableCaption
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PPE_Fan_Air_Capacity").ToString
        ' The column 1 header names the unit the values are shown in, matching the conversion done
        ' when the grid is filled.
        If CapacityUnit = DalnoMex.CapcityUnits.RFM Then
            dg_display.TheDataGrid.Columns(1).HeaderText = Language("PPE_Fan_Air_Combo0").ToString
        Else
            dg_display.TheDataGrid.Columns(1).HeaderText = Language("PPE_Fan_Air_Combo1").ToString
        End If

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        ' Values are shown as whole numbers even though the stored and converted values are
        ' Single.
        dg_display.ColumnFormat(1) = "{0:0}"
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version >= 1 Then
            Dim index As Integer
            m_intTableTotalColumns = 2
            m_intTableTotalRows = 0
            ' SearchedValue is shared state read by FindItemInArray, so it must be set before each
            ' Array.Exists call; only relays present in _RelaysLayout get a row.
            For index = Relays.RF41 To Relays.RF56
                SearchedValue = index
                If Array.Exists(Of Object)(_RelaysLayout, AddressOf FindItemInArray) Then
                    m_intTableTotalRows += 1
                    m_enumFanRelays.Add(CType(index, Relays))
                End If
            Next
            For index = Relays.RF57 To Relays.RF72
                SearchedValue = index
                If Array.Exists(Of Object)(_RelaysLayout, AddressOf FindItemInArray) Then
                    m_intTableTotalRows += 1
                    m_enumFanRelays.Add(CType(index, Relays))
                End If
            Next
            ' Variable-speed rows exist only in version 2 and are counted after all fan relays,
            ' which fixes their place at the end of the grid.
            If Table_Version = 2 Then
                For index = VARIABLE_SPEED.FAN_2 To VARIABLE_SPEED.FAN_5
                    SearchedValue = index
                    If Array.Exists(Of Object)(m_arrayAnalogOutputs, AddressOf FindItemInArray) Then
                        m_intTableTotalRows += 1
                        m_enumVarSpeed.Add(CType(index, VARIABLE_SPEED))
                    End If
                Next
            End If
            ' With nothing installed, later display attempts show a message instead of an empty
            ' grid.
            If m_intTableTotalRows = 0 Then
                do_not_open = True
            End If
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        ElseIf Table_Version = 2 Then
            UpdateDataGridVer2(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Dim index As Integer
        ' In version 1 the row count equals the fan relay count, because no variable-speed rows
        ' are added.
        For index = 0 To m_intTableTotalRows - 1
            dg_table(index, 0) = GetRelayLanguageString(m_enumFanRelays(index))
            If capacity_unit = DalnoMex.CapcityUnits.RFM Then
                dg_table(index, 1) = m_sngFanCapacity(m_enumFanRelays(index) - 41)
            Else
                ' For display, non-RFM values are divided by 1.699: a stored 1699 shows as 1000.
                dg_table(index, 1) = m_sngFanCapacity(m_enumFanRelays(index) - 41) / 1.699
            End If
        Next
        ' help_array keeps each cell's last accepted value, which ValueValidation restores on bad
        ' input.
        UpdateHelpArray(dg_table)
    End Sub

    Private Sub UpdateDataGridVer2(ByRef dg_table As DalnoMex.datagridTable)
        Dim current_row As Integer
        For index = 0 To m_enumFanRelays.Count - 1
            dg_table(current_row, 0) = GetRelayLanguageString(m_enumFanRelays(index))
            If capacity_unit = DalnoMex.CapcityUnits.RFM Then
                dg_table(current_row, 1) = m_sngFanCapacity(m_enumFanRelays(index) - 41)
            Else
                dg_table(current_row, 1) = m_sngFanCapacity(m_enumFanRelays(index) - 41) / 1.699
            End If
            current_row += 1
        Next
        For index = 0 To m_enumVarSpeed.Count - 1
            ' The row label is built from the output's numeric value, e.g. FAN_2 looks up the
            ' combo string ending in its integer value.
            dg_table(current_row, 0) = Language("PPE_Install_Analog_Out_Combo" + CInt(m_enumVarSpeed(index)).ToString)
            If capacity_unit = DalnoMex.CapcityUnits.RFM Then
                dg_table(current_row, 1) = m_sngVarSpeedCapacity(CInt(m_enumVarSpeed(index)) - 1)
            Else
                dg_table(current_row, 1) = m_sngVarSpeedCapacity(CInt(m_enumVarSpeed(index)) - 1) / 1.699
            End If
            current_row += 1
        Next
        UpdateHelpArray(dg_table)
    End Sub

    Public Overloads Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        ElseIf Table_Version = 2 Then
            UpdateStructVer2(dg_table, dg_display)
        End If
    End Sub

    ''' <summary>
    ''' Reads rows in the same order the grid was filled, so row index maps back to m_enumFanRelays
    ''' element index.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        Dim index As Integer
        For index = 0 To m_intTableTotalRows - 1
            If capacity_unit = DalnoMex.CapcityUnits.RFM Then
                m_sngFanCapacity(m_enumFanRelays(index) - 41) = CSng(dg_table(index, 1))
            Else
                ' Inverse of the display conversion: a shown 1000 is stored as 1699.
                m_sngFanCapacity(m_enumFanRelays(index) - 41) = CSng(CSng(dg_table(index, 1)) * 1.699)
            End If
        Next
    End Sub
    Private Sub UpdateStructVer2(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        Dim current_row As Integer
        For index = 0 To m_enumFanRelays.Count - 1
            If capacity_unit = DalnoMex.CapcityUnits.RFM Then
                ' current_row equals index in this loop, so fan rows map one to one onto
                ' m_enumFanRelays.
                m_sngFanCapacity(m_enumFanRelays(current_row) - 41) = CSng(dg_table(current_row, 1))
            Else
                m_sngFanCapacity(m_enumFanRelays(current_row) - 41) = CSng(CSng(dg_table(current_row, 1)) * 1.699)
            End If
            current_row += 1
        Next
        ' current_row continues from the fan rows, so variable-speed values are read from the rows
        ' after the last fan relay.
        For index = 0 To m_enumVarSpeed.Count - 1
            If capacity_unit = DalnoMex.CapcityUnits.RFM Then
                m_sngVarSpeedCapacity(CInt(m_enumVarSpeed(index)) - 1) = CSng(dg_table(current_row, 1))
            Else
                m_sngVarSpeedCapacity(CInt(m_enumVarSpeed(index)) - 1) = CSng(CSng(dg_table(current_row, 1)) * 1.699)
            End If
            current_row += 1
        Next
    End Sub


    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version >= 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub

    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ' min_val and max_val are Objects because they are passed to CheckMinMaxValue and
        ' ShowMinMaxMsg.
        Dim min_val, max_val As Object
        min_val = 0
        max_val = 0
        Dim temp_val As Object = dg_table(row_num, col_num)
        ' An emptied cell reverts to its last accepted value instead of being treated as zero.
        If temp_val.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        ' A value failing CheckMinus or not numeric is reverted silently, with no message.
        If Not CheckMinus(temp_val) Or Not IsNumeric(temp_val) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' The limit applies to the displayed value, before unit conversion: in non-RFM units
        ' 999999 is stored as about 1698998.3.
        max_val = 999999
        min_val = 0
        If Not CheckMinMaxValue(temp_val, min_val, max_val) Then
            ShowMinMaxMsg(Language("PPE_Message3"), min_val, max_val)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        Else
            ' Only a value that passes every check becomes the new fallback for this cell.
            help_array(row_num, col_num) = temp_val
        End If
    End Sub

End Class
