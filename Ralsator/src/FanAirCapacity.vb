' Holds one air-capacity value for each relay from 65 to 94 and shows only the relays found in the
' relay layout, one grid row per relay. CopyDataVer5 moves the 30 Single values between conv_buf
' and fan_capacity. SetRowsAndColsNum must run first: it fills fan_relays, sets the row count and
' sets do_not_open, and the display, fill and write-back methods all depend on these. Each grid
' row then reads and writes the fan_capacity slot for its relay. Edits are checked against a range
' that depends on the capacity unit, and a rejected edit goes back to the last accepted value kept
' in help_array.
Imports SolnoLio
Imports DalnoMex
Imports DalnoMex.Utilities
Public Class FanAirCapacity
    Inherits cPlatinumTable
    ''' <summary>
    ''' Thirty Singles in relay order, index 0 for relay 65, which is how AirCap and CapacityData
    ''' read them.
    ''' </summary>
    Dim fan_capacity(29) As Single
    ''' <summary>
    ''' Holds the relays found in the layout in ascending order. Grid row i belongs to
    ''' fan_relays(i), and only the first m_intTableTotalRows entries are filled.
    ''' </summary>
    Dim fan_relays(29) As Relays
    Dim do_not_open As Boolean = False

    Public Sub New()
        MyBase.New()
        MyBase.m_intTableCommandID = &H42S
        MyBase._ShowColumnsHeader = True
        enable_send_to = True
    End Sub

#Region "CopyData"
    ''' <summary>
    ''' Relay 65 reads index 0 and relay 94 reads index 29. Any other number throws
    ''' IndexOutOfRangeException. CInt rounds the Single to the nearest whole number.
    ''' </summary>
    Default Public ReadOnly Property AirCap(ByVal relay_number As Integer) As Integer
        Get
            Return CInt(fan_capacity(relay_number - ((65S))))
        End Get
    End Property

    ''' <summary>
    ''' The capacities by relay (relay 65 first), as the Platinum program configuration keeps them (CyroTix).
    ''' </summary>
    Public ReadOnly Property CapacityData() As List(Of ControllerFanAirCapacityData)
        Get
            ' Every one of the 30 slots is returned with DeviceID 65 + i, whether or not that
            ' relay is in the layout.
            Return fan_capacity.Select(Function(x, i) New ControllerFanAirCapacityData With {.DeviceID = 65 + i, .AirCapacity = x}).ToList
        End Get
    End Property
    ''' <summary>
    ''' Below version 5 nothing is copied in either direction.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version >= 5 Then
            CopyDataVer5(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' Walks the buffer from position 1 in 4-byte steps and moves one Single per step. With a total
    ''' size of 120, count takes the values 1, 5, …, 117, which fills indexes 0 to 29.
    ''' </summary>
    Private Sub CopyDataVer5(ByVal data_direction As DalnoMex.DataDirection)
        Dim count As Integer
        Dim pointer_index As Integer = 0
        Dim cell_index As Integer = 1
        Dim total_size As Integer = MyBase.m_intTotalTableDataSize
        Dim alementry_len As Integer = 4
        count = cell_index
        Do While (count <= total_size)
            Utilities.ElementConverter(conv_buf, fan_capacity(pointer_index), data_direction, count)
            pointer_index += 1
            count += alementry_len
        Loop

    End Sub

#End Region


#Region "Displaying relevant datagrid"
    ''' <summary>
    ''' Below version 5 the Function ends without Return, so it gives False and the grid is not
    ''' shown.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version >= 5 Then
            Return DisplayDataGridVer5(dg_display)
        End If
    End Function

    Private Function DisplayDataGridVer5(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer
        ' do_not_open is set by SetRowsAndColsNum, so that method has to run before this one.
        If do_not_open Then
            System.Windows.Forms.MessageBox.Show(CStr(Language("PP_Massage_Levels1") + ControlChars.CrLf + Language("PP_Massage_Levels2")), CStr(Language(m_strTableName)))
            Return False
        End If
        dg_display.CaptionText = m_strTableCaption
        dg_display.TheDataGrid.Columns(0).HeaderText = (Language("PP_Fan_Cap0")).ToString
        ' The header follows the same CapacityUnit test that ValueValidationVer5 uses to choose
        ' its upper limit.
        If CapacityUnit = CapcityUnits.cubic_meter_per_hour Then
            dg_display.TheDataGrid.Columns(1).HeaderText = (Language("PP_Fan_Cap1")).ToString
        Else
            dg_display.TheDataGrid.Columns(1).HeaderText = (Language("PP_Fan_Cap2")).ToString
        End If
        For i = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        ' Column 0 holds relay names written by UpdateDataGridVer5, so it is locked. Column 1 is
        ' shown without decimals.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnFormat(1) = "{0:0}"
        Return True
    End Function
#End Region

#Region "Set Rows & Columns Amount"

    Public Overrides Sub SetRowsAndColsNum()
        Dim i_fan As Integer
        Dim relay_index As Integer

        m_intTableTotalColumns = 2
        m_intTableTotalRows = 0

        If Table_Version >= 5 Then
            'Fan relay layout come from Preferences' call
            If _RelaysLayout IsNot Nothing Then
                ' The loop covers the 30 relays that match the size of fan_capacity. Each relay
                ' found in the layout adds a row and is stored in fan_relays through
                ' Utilities.increase. Rows therefore follow ascending relay order, and relays
                ' missing from the layout are skipped.
                For i_fan = 65S To 94S
                    SearchedValue = CType(i_fan, Object)
                    If Array.Exists(_RelaysLayout, AddressOf FindItemInArray) Then
                        m_intTableTotalRows += 1
                        fan_relays(Utilities.increase(relay_index)) = CType(i_fan, Relays)
                    End If
                Next
            End If
            ' With no fan relays, the grid refuses to open and shows a message instead. The
            ' flag is cleared again once fan relays are found.
            If m_intTableTotalRows = 0 Then
                do_not_open = True
            Else
                do_not_open = False
            End If
        End If


    End Sub

#End Region

#Region "Copy Data From Structure To DataGrid"

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version >= 5 Then
            UpdateDataGridVer5(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer5(ByRef dg_table As datagridTable)
        Dim first_relay5 As Relays
        Dim fan_counter As Integer
        ' The base relay depends on whether a layout has been loaded. The slot index is the relay
        ' minus this base minus 1, the same formula as in UpdateStructVer5, so a row reads and
        ' writes the same slot.
        first_relay5 = If(_RelaysLayout Is Nothing, Relays.RADIANT8IGNITION, Relays.RADIANT16IGNITION)
        For fan_counter = 0 To m_intTableTotalRows - 1
            dg_table(fan_counter, 0) = Me.GetRelayLanguageString(CInt(fan_relays(fan_counter)))
            dg_table(fan_counter, 1) = CapacityToView(fan_capacity(CShort(CShort(fan_relays(fan_counter)) - CShort(first_relay5)) - 1S))
        Next
        ' Records the displayed values so that ValueValidationVer5 can put them back when an edit
        ' is rejected.
        UpdateHelpArray(dg_table)
    End Sub

#End Region


#Region "Copy Data From DataGrid To Structure"

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version >= 5 Then
            UpdateStructVer5(dg_table, dg_display)
        End If
    End Sub

    Private Sub UpdateStructVer5(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        Dim first_relay5 As Relays
        Dim fan_counter As Integer
        first_relay5 = If(_RelaysLayout Is Nothing, Relays.RADIANT8IGNITION, Relays.RADIANT16IGNITION)
        For fan_counter = 0 To m_intTableTotalRows - 1
            ' Only slots for displayed rows are rewritten, through CapacityToTransmit. All other
            ' slots keep the values last copied in.
            fan_capacity(CShort(CShort(fan_relays(fan_counter)) - CShort(first_relay5)) - 1S) = CapacityToTransmit(CSng(dg_table(fan_counter, 1)))
        Next
    End Sub

#End Region

#Region "Value Validation"

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version >= 5 Then
            ValueValidationVer5(row_num, col_num, dg_table)
        End If
    End Sub

    ''' <summary>
    ''' An empty, non-numeric or CheckMinus-rejected entry reverts silently to help_array. An
    ''' out-of-range entry shows a message first and then reverts. An accepted entry becomes the new
    ''' fallback. For example, 1000000 in cubic metres per hour is above 999999, so the message
    ''' appears and the old value returns.
    ''' </summary>
    Private Sub ValueValidationVer5(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim input_min, input_max As Object
        Dim var As Object
        input_min = 0
        input_max = 0
        var = dg_table(row_num, col_num)
        If var.ToString() = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        ElseIf CheckMinus(var) = False Or IsNumeric(var) = False Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            If CapacityUnit = CapcityUnits.cubic_meter_per_hour Then
                input_max = 999999
            Else
                input_max = 588581
            End If
            input_min = 0
            If Not CheckMinMaxValue(var, input_min, input_max) Then
                ShowMinMaxMsg(CStr(Language.Item("PP_Message5")), input_min, input_max)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
            Else
                help_array(row_num, col_num) = var
            End If
        End If
    End Sub
#End Region

End Class
