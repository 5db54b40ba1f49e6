' Three grid-editable tables built on cSmartTable: a set of on/off cycle times, a pair of
' temperature alarm limits with a delay, and a single growth-day count. Each class keeps its
' values in one private field, which all of its methods share. CopyData moves that field to or
' from conv_buf. ConvertDataFromStructureToDataTable writes it into column 1 of the edit table and
' then snapshots the table with UpdateHelpArray. ValueValidation checks each edited cell against
' that snapshot, and UpdateStruct reads column 1 back into the field. Every overridden method does
' work only when Table_Version is 1.
Imports SolnoLio
Imports DalnoMex

Public Class ControlCycle
    Inherits cSmartTable
    ''' <summary>
    ''' The on and off times are kept as parallel arrays. On_Sec(k) and Off_Sec(k) form cycle pair
    ''' k, for k from 1 to 4.
    ''' </summary>
    Public Structure Cycle_Struct
        Public On_Sec() As Short
        Public Off_Sec() As Short

        ''' <summary>
        ''' ReDim(4) gives each array five elements, 0 to 4. Only elements 1 to 4 are read or
        ''' written in this file.
        ''' </summary>
        Public Sub initialize()
            ReDim On_Sec(4)
            ReDim Off_Sec(4)
        End Sub
    End Structure

    ''' <summary>
    ''' Holds the values that are shared between the buffer (CopyData), the edit table
    ''' (UpdateDataGridVer1) and the user's edits (UpdateStructVer1).
    ''' </summary>
    Private m_structCycle As Cycle_Struct
    Private m_dgt As datagridTable

    Public Sub New()
        ' The arrays have to exist before CopyData or UpdateStruct index into them, so they are
        ' sized here.
        m_structCycle.initialize()
        m_intTableCommandID = 27
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' All eight values are transferred whatever the curve is. The buffer layout is On_Sec 1 to 4
    ''' and then Off_Sec 1 to 4. The shared index makes the call order define that layout, so
    ''' reordering these lines changes what is read or written.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        Utilities.ElementConverter(conv_buf, m_structCycle.On_Sec(1), data_direction, index, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structCycle.On_Sec(2), data_direction, index, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structCycle.On_Sec(3), data_direction, index, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structCycle.On_Sec(4), data_direction, index, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structCycle.Off_Sec(1), data_direction, index, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structCycle.Off_Sec(2), data_direction, index, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structCycle.Off_Sec(3), data_direction, index, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structCycle.Off_Sec(4), data_direction, index, IsBigEndian)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Column 0 holds read-only labels and column 1 holds the values. A curve that is not listed
    ''' gets no labels.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True

        ' Label rows follow the same on/off interleave as UpdateDataGridVer1, and their count
        ' matches the row count set in SetRowsAndColsNum.
        Select Case m_enumSmartCurve
            Case C_SMART_ENUM.SMART_INC_FAN_CURVE
                dg_display.Item(0, 0) = Language.Item("SM_Cycle_Table4").ToString
                dg_display.Item(1, 0) = Language.Item("SM_Cycle_Table5").ToString
            Case C_SMART_ENUM.SMART_INC_FILL_CURVE
                dg_display.Item(0, 0) = Language.Item("SM_Cycle_Table0").ToString
                dg_display.Item(1, 0) = Language.Item("SM_Cycle_Table1").ToString
                dg_display.Item(2, 0) = Language.Item("SM_Cycle_Table2").ToString
                dg_display.Item(3, 0) = Language.Item("SM_Cycle_Table3").ToString
            Case C_SMART_ENUM.SMART_INC_STIR_CURVE
                dg_display.Item(0, 0) = Language.Item("SM_Cycle_Table14").ToString
                dg_display.Item(1, 0) = Language.Item("SM_Cycle_Table15").ToString
                dg_display.Item(2, 0) = Language.Item("SM_Cycle_Table16").ToString
                dg_display.Item(3, 0) = Language.Item("SM_Cycle_Table17").ToString
                dg_display.Item(4, 0) = Language.Item("SM_Cycle_Table18").ToString
                dg_display.Item(5, 0) = Language.Item("SM_Cycle_Table19").ToString
                dg_display.Item(6, 0) = Language.Item("SM_Cycle_Table20").ToString
                dg_display.Item(7, 0) = Language.Item("SM_Cycle_Table21").ToString
        End Select

        Return True
    End Function

    ''' <summary>
    ''' Fan uses one cycle pair (2 rows), fill uses two pairs (4 rows) and stir uses four pairs (8
    ''' rows). Any other curve leaves the previous counts unchanged.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Select Case m_enumSmartCurve
            Case C_SMART_ENUM.SMART_INC_FAN_CURVE
                m_intTableTotalColumns = 2
                m_intTableTotalRows = 2
            Case C_SMART_ENUM.SMART_INC_FILL_CURVE
                m_intTableTotalColumns = 2
                m_intTableTotalRows = 4
            Case C_SMART_ENUM.SMART_INC_STIR_CURVE
                m_intTableTotalColumns = 2
                m_intTableTotalRows = 8
        End Select
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Row 2(k-1) holds On_Sec(k) and row 2(k-1)+1 holds Off_Sec(k). For example, stir row 5 is
    ''' Off_Sec(3) and row 6 is On_Sec(4). This interleave differs from the buffer order in
    ''' CopyDataVer1.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Select Case m_enumSmartCurve
            Case C_SMART_ENUM.SMART_INC_FAN_CURVE
                dg_table.AddData(m_structCycle.On_Sec(1), 0, 1)
                dg_table.AddData(m_structCycle.Off_Sec(1), 1, 1)
            Case C_SMART_ENUM.SMART_INC_FILL_CURVE
                dg_table.AddData(m_structCycle.On_Sec(1), 0, 1)
                dg_table.AddData(m_structCycle.Off_Sec(1), 1, 1)
                dg_table.AddData(m_structCycle.On_Sec(2), 2, 1)
                dg_table.AddData(m_structCycle.Off_Sec(2), 3, 1)
            Case C_SMART_ENUM.SMART_INC_STIR_CURVE
                dg_table.AddData(m_structCycle.On_Sec(1), 0, 1)
                dg_table.AddData(m_structCycle.Off_Sec(1), 1, 1)
                dg_table.AddData(m_structCycle.On_Sec(2), 2, 1)
                dg_table.AddData(m_structCycle.Off_Sec(2), 3, 1)
                dg_table.AddData(m_structCycle.On_Sec(3), 4, 1)
                dg_table.AddData(m_structCycle.Off_Sec(3), 5, 1)
                dg_table.AddData(m_structCycle.On_Sec(4), 6, 1)
                dg_table.AddData(m_structCycle.Off_Sec(4), 7, 1)
        End Select
        ' This has to run after the values are added, so that help_array holds the values that
        ' ValueValidation falls back to when a later edit is rejected.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub

    ''' <summary>
    ''' Reverses the row mapping in UpdateDataGridVer1. Pairs the current curve does not show are
    ''' left as they are, so CopyData passes them through unchanged. CShort fails on text or on
    ''' values outside the Short range, which is why validation keeps cells between 0 and 9999.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        Select Case m_enumSmartCurve
            Case C_SMART_ENUM.SMART_INC_FAN_CURVE
                m_structCycle.On_Sec(1) = CShort(dg_table.Item(0, 1))
                m_structCycle.Off_Sec(1) = CShort(dg_table.Item(1, 1))
            Case C_SMART_ENUM.SMART_INC_FILL_CURVE
                m_structCycle.On_Sec(1) = CShort(dg_table.Item(0, 1))
                m_structCycle.Off_Sec(1) = CShort(dg_table.Item(1, 1))
                m_structCycle.On_Sec(2) = CShort(dg_table.Item(2, 1))
                m_structCycle.Off_Sec(2) = CShort(dg_table.Item(3, 1))
            Case C_SMART_ENUM.SMART_INC_STIR_CURVE
                m_structCycle.On_Sec(1) = CShort(dg_table.Item(0, 1))
                m_structCycle.Off_Sec(1) = CShort(dg_table.Item(1, 1))
                m_structCycle.On_Sec(2) = CShort(dg_table.Item(2, 1))
                m_structCycle.Off_Sec(2) = CShort(dg_table.Item(3, 1))
                m_structCycle.On_Sec(3) = CShort(dg_table.Item(4, 1))
                m_structCycle.Off_Sec(3) = CShort(dg_table.Item(5, 1))
                m_structCycle.On_Sec(4) = CShort(dg_table.Item(6, 1))
                m_structCycle.Off_Sec(4) = CShort(dg_table.Item(7, 1))
        End Select
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub

    ''' <summary>
    ''' A rejected entry is replaced in the cell by its help_array value. An accepted entry becomes
    ''' the new help_array value, so every rejection reverts to the last accepted value.
    ''' </summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim Min_limit As Object = 0
        Dim Max_limit As Object = 0
        Dim val As Object = dg_table.Item(row_num, col_num)
        ' Or evaluates both checks. A cell that fails either one is restored silently, with no
        ' message.
        If Utilities.CheckMinus(val) = False Or IsNumeric(val) = False Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Return
        End If
        ' Every row of every curve shares the same range. For example, 12000 shows the range
        ' message and reverts, while 9999 is accepted.
        Min_limit = 0
        Max_limit = 9999
        If Utilities.CheckMinMaxValue(val, Min_limit, Max_limit) = False Then
            Utilities.ShowMinMaxMsg(CStr(Language.Item("Smart_Msg0")), Min_limit, Max_limit)
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Return
        End If
        help_array(row_num, col_num) = val
        Return
    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Return True
    End Function

    Private Sub ChangeChartValues(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub
End Class

Public Class ControlAlarm : Inherits cSmartTable
    ''' <summary>
    ''' The field order here matches the transfer order in CopyDataVer1. Dummy takes part only in
    ''' that transfer and never appears in the grid.
    ''' </summary>
    Public Structure Alarm_Struct
        Public delay As Short
        Public Dummy As Short
        Public Hi_Temp As Single
        Public Lo_Temp As Single
    End Structure
    Private m_structAlarm As Alarm_Struct
    Private m_dgt As datagridTable

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 23
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' The shared index makes the call order fix the buffer layout: delay, Dummy, Hi_Temp, Lo_Temp.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        Utilities.ElementConverter(conv_buf, m_structAlarm.delay, data_direction, index, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structAlarm.Dummy, data_direction, index, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structAlarm.Hi_Temp, data_direction, index, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_structAlarm.Lo_Temp, data_direction, index, IsBigEndian)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else
            Return True
        End If
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True
        dg_display.Item(0, 0) = Language.Item("SM_Alarm_Table0").ToString
        dg_display.Item(1, 0) = Language.Item("SM_Alarm_Table1").ToString
        dg_display.Item(2, 0) = Language.Item("SM_Alarm_Table2").ToString
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 3
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' The grid order (Hi_Temp, Lo_Temp, delay) differs from the buffer order. Both temperatures go
    ''' through DiffToView before display.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        dg_table.AddData(DiffToView(m_structAlarm.Hi_Temp), 0, 1)
        dg_table.AddData(DiffToView(m_structAlarm.Lo_Temp), 1, 1)
        dg_table.AddData(m_structAlarm.delay, 2, 1)
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        ' DiffToTransmit is applied on the way back, the counterpart to the DiffToView applied
        ' when the grid is filled.
        m_structAlarm.Hi_Temp = DiffToTransmit(CSng(dg_table.Item(0, 1)))
        m_structAlarm.Lo_Temp = DiffToTransmit(CSng(dg_table.Item(1, 1)))
        m_structAlarm.delay = CShort(dg_table.Item(2, 1))
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Same revert-or-accept scheme as the cycle table, but each row has its own range.
    ''' </summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim Min_limit As Object = 0
        Dim Max_limit As Object = 0
        Dim val As Object = dg_table.Item(row_num, col_num)
        If Utilities.CheckMinus(val) = False Or IsNumeric(val) = False Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Return
        End If
        ' The temperature limits pass through DiffToView so they are compared in the same units as
        ' the values displayed by UpdateDataGridVer1. Row 0 accepts DiffToView(1) to
        ' DiffToView(99), row 1 accepts DiffToView(-99) to DiffToView(-1), and row 2 (the delay)
        ' accepts 10 to 999.
        Select Case row_num
            Case 0
                Max_limit = DiffToView(99.0F)
                Min_limit = DiffToView(1.0F)
            Case 1
                Min_limit = DiffToView(-99.0F)
                Max_limit = DiffToView(-1.0F)
            Case 2
                Max_limit = 999
                Min_limit = 10
        End Select
        If Utilities.CheckMinMaxValue(val, Min_limit, Max_limit) = False Then
            Utilities.ShowMinMaxMsg(CStr(Language.Item("Smart_Msg0")), Min_limit, Max_limit)
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Return
        End If
        help_array(row_num, col_num) = val
        Return
    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Return True
    End Function

    Private Sub ChangeChartValues(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub

End Class

''' <summary>
''' A one-row table that holds a single growth-day value. Setting that value to 0 requires the
''' user's confirmation.
''' </summary>
Public Class ControlGrowthDay : Inherits cSmartTable
    Private Growth_Day As Integer
    Private m_dgt As datagridTable

    Public Sub New()
        m_intTableCommandID = 24
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' A single Integer makes up the whole transfer.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        Utilities.ElementConverter(conv_buf, Growth_Day, data_direction, index, IsBigEndian)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else
            Return True
        End If
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True
        dg_display.Item(0, 0) = Language.Item("Menu_Item_9").ToString
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        dg_table.AddData(Growth_Day, 0, 1)
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        ' CInt fails on non-numeric text, which validation keeps out by restoring rejected cells.
        Growth_Day = CInt(dg_table.Item(0, 1))
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub

    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim Min_limit As Object = 0
        Dim Max_limit As Object = 0
        Dim val As Object = dg_table.Item(row_num, col_num)
        If Utilities.CheckMinus(val) = False Or IsNumeric(val) = False Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Return
        End If
        ' Accepted values run from 0 to 999. For example, 1000 shows the range message and reverts
        ' the cell.
        Max_limit = 999
        Min_limit = 0
        If Utilities.CheckMinMaxValue(val, Min_limit, Max_limit) = False Then
            Utilities.ShowMinMaxMsg(CStr(Language.Item("Smart_Msg0")), Min_limit, Max_limit)
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Return
        End If
        ' A zero that passes the range check is not accepted directly. The user is asked to
        ' confirm it with the SM_New_Group text in a Yes/No box.
        If val = 0 Then
            Dim massage As String
            Dim response As Integer
            massage = CStr(Language.Item("SM_New_Group")) ' Define message.
            response = CInt(System.Windows.Forms.MessageBox.Show(massage, My.Application.Info.ProductName, System.Windows.Forms.MessageBoxButtons.YesNo))  ' Display message.
            ' Yes makes 0 the new fallback value. No puts the previous accepted value back into
            ' the cell and leaves help_array unchanged.
            If response = System.Windows.Forms.DialogResult.Yes Then    ' User chose Yes.
                help_array(row_num, col_num) = val
            Else   ' User chose No.
                val = help_array(row_num, col_num)
                dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            End If
            Return
        End If
        help_array(row_num, col_num) = val
        Return
    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Return True
    End Function

    Private Sub ChangeChartValues(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)

    End Sub
End Class
