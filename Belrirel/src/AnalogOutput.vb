' Holds eight analog output records, each a function code, a spare field and two voltage values,
' and moves them between the raw table buffer conv_buf, a four-column grid and back. CopyData
' converts between buffer and records in the direction it is given.
' ConvertDataFromStructureToDataTable fills the grid from the records, and UpdateStruct copies
' edited cells back into them. Every public override acts only when Table_Version is 6; for other
' versions it does nothing, and PrepareGridForDisplay returns False. help_array keeps the last
' accepted value of each cell, so ValueValidation can undo a bad edit.
Imports System.Windows.Forms

Public Class AnalogOutput
    Inherits SolnoLio.cTable

    Private Const ARRAY_SIZE As Short = 8

    ''' <summary>
    ''' Records here are zero-based, while the default property and the grid's row numbers count
    ''' from 1.
    ''' </summary>
    Private analog_output(ARRAY_SIZE - 1) As AnalogOutput_Struct

    Public Sub New()
        m_intTableCommandID = 65
        _ShowColumnsHeader = True

        For cnt As Integer = 0 To ARRAY_SIZE - 1
            analog_output(cnt).Initialize()
        Next
        m_strTableName = "Menu_8_5P"
        enable_send_to = False
    End Sub

    ''' <summary>
    ''' Takes a 1-based index, so AnalogOut(1) is the function code of record 0. Valid indexes are 1
    ''' to 8.
    ''' </summary>
    Default Public ReadOnly Property AnalogOut(ByVal index As Integer) As Byte
        Get
            Return analog_output(index - 1).Func
        End Get
    End Property

    Public ReadOnly Property AnalogOutCount() As Byte
        Get
            Return ARRAY_SIZE
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 6 Then
            CopyDataVer6(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer6(ByVal data_direction As DalnoMex.DataDirection)
        Dim byte_in_buf As Integer = 1
        Dim data_num As Integer = 0
        ' Used only to step byte_cnt. Every element is the same structure, so any index gives the
        ' same size.
        Dim record_size As Integer = Len(analog_output(1))
        Dim byte_max As Integer = m_intTotalTableDataSize
        Dim byte_cnt As Integer = 1

        ' record_size is positive, so the sign factors cancel and the loop runs while byte_cnt <=
        ' byte_max. With a 6-byte record and 48 data bytes, byte_cnt goes 1, 7, ..., 43, which
        ' gives eight records. The record count therefore follows m_intTotalTableDataSize, not
        ' ARRAY_SIZE.
        While Math.Sign(record_size) * byte_cnt <= Math.Sign(record_size) * byte_max

            ' The four conversions run in the order Func, Dummy, V_Out(0), V_Out(1) for each
            ' record, using the same byte_in_buf and endianness flag. This order must match the
            ' record layout in conv_buf.
            DalnoMex.Utilities.ElementConverter(conv_buf, analog_output(data_num).Func, data_direction, byte_in_buf, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, analog_output(data_num).Dummy, data_direction, byte_in_buf, IsBigEndian)

            DalnoMex.Utilities.ElementConverter(conv_buf, analog_output(data_num).V_Out(0), data_direction, byte_in_buf, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, analog_output(data_num).V_Out(1), data_direction, byte_in_buf, IsBigEndian)

            data_num += 1
            byte_cnt += record_size
        End While
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Table_Version = 6 Then
            Return DisplayDataGridVer6(dg_display)
        End If
    End Function

    Private Function DisplayDataGridVer6(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(3) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).HeaderText = CStr(Language("PPE_Analog_Output0").ToString)
        dg_display.TheDataGrid.Columns(1).HeaderText = CStr(Language("PPE_Analog_Output1").ToString)
        dg_display.TheDataGrid.Columns(2).HeaderText = CStr(Language("PPE_Analog_Output2").ToString)
        dg_display.TheDataGrid.Columns(3).HeaderText = CStr(Language("PPE_Analog_Output3").ToString)

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' Column 1 becomes a drop-down. Its choices are the 27 texts whose keys end in 0 to 26,
        ' the same keys UpdateDataGridVer6 uses to name a stored Func code.
        dg_display.ColumnPresentation(1) = New DataGridViewComboBoxCell

        dg_display.ColumnFormat(2) = "{0:0.0}"
        dg_display.ColumnFormat(3) = "{0:0.0}"
        For row_num As Integer = 0 To m_intTableTotalRows - 1
            For data_num As Integer = 0 To 26
                dg_display.ComboCellList(row_num, 1) = CStr(Language("PPE_Install_Analog_Out_Combo" & data_num).ToString)
            Next
        Next
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 6 Then
            m_intTableTotalColumns = 4
            m_intTableTotalRows = 8
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 6 Then
            UpdateDataGridVer6(dg_table)
        End If

    End Sub

    Private Sub UpdateDataGridVer6(ByRef dg_table As DalnoMex.datagridTable)
        For row_num As Integer = 0 To m_intTableTotalRows - 1
            dg_table.AddData(row_num + 1, row_num, 0)
            ' Shows the function code as its language text rather than as a number. For example,
            ' Func 3 shows the text for key PPE_Install_Analog_Out_Combo3.
            dg_table.AddData(Language("PPE_Install_Analog_Out_Combo" & analog_output(row_num).Func), row_num, 1)

            dg_table.AddData(analog_output(row_num).V_Out(0), row_num, 2)
            dg_table.AddData(analog_output(row_num).V_Out(1), row_num, 3)
        Next
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 6 Then
            UpdateStructVer6(dg_table, dg_display)
        End If
    End Sub

    Private Sub UpdateStructVer6(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        For row_num As Integer = 0 To m_intTableTotalRows - 1
            ' The function code is read from column 1 of dg_display, the drop-down column, while
            ' the two voltages are read from dg_table.
            analog_output(row_num).Func = dg_display.Item(row_num, 1)
            analog_output(row_num).V_Out(0) = dg_table.Item(row_num, 2)
            analog_output(row_num).V_Out(1) = dg_table.Item(row_num, 3)
        Next
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim min_value, max_value As Object
        min_value = 0 : max_value = 0
        Dim current_value As Object = dg_table.Item(row_num, col_num)

        Select Case col_num
            ' Only the two voltage columns are checked. The row number column is read-only, and
            ' the function column is a fixed choice list.
            Case 2, 3
                ' Non-numeric input, or input that CheckMinus rejects, is replaced by the cell's
                ' last accepted value without a message.
                If (DalnoMex.Utilities.CheckMinus(current_value) = False) Or IsNumeric(current_value) = False Then
                    dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If
                ' Voltages must lie between 0 and 10. For example, 12.5 shows the range message
                ' and the cell reverts.
                min_value = 0 : max_value = 10
                If DalnoMex.Utilities.CheckMinMaxValue(current_value, min_value, max_value) = False Then
                    DalnoMex.Utilities.ShowMinMaxMsg(CStr(Language("PPE_Message3")), min_value, max_value)
                    dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If
                ' A value that passes both checks becomes the new restore point for this cell.
                help_array(row_num, col_num) = current_value
        End Select
    End Sub

    ''' <summary>
    ''' Returns the eight function codes converted to strings, so Func 3 becomes "3"; the language
    ''' texts are not used.
    ''' </summary>
    Public Function ToArray() As String()
        Dim ret_array(ARRAY_SIZE - 1) As String
        Dim cnt As Integer
        For cnt = 0 To ARRAY_SIZE - 1
            ret_array(cnt) = analog_output(cnt).Func
        Next

        Return ret_array
    End Function

End Class
