' Holds twelve curtain records, each an open value and a close value, and moves them between the
' table buffer conv_buf, a three-column grid and back. All public overrides act only when
' Table_Version is 4; for any other version they do nothing, and PrepareGridForDisplay returns
' False. Grid row n shows record n-1: a read-only 1-based row number in column 0, the open value
' in column 1 and the close value in column 2. Each edited cell is checked against help_array,
' which holds the last accepted value and is put back on bad input, and UpdateStruct copies the
' grid back into the records.
Imports System.Windows.Forms

Public Class CurtainSetup
    Inherits SolnoLio.cTable

    ''' <summary>
    ''' Twelve records, indexes 0 to 11, matching the 12 rows set by SetRowsAndColsNum.
    ''' </summary>
    Private curtain_setup(11) As CurtainSetup_Struct

    Public Sub New()
        m_intTableCommandID = 66
        _ShowColumnsHeader = True
        m_strTableName = "Menu_8_6P"
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 4 Then
            CopyDataVer4(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer4(ByVal data_direction As DalnoMex.DataDirection)
        Dim byte_in_buf As Integer = 1
        Dim data_num As Integer = 0
        Dim record_size As Integer = Len(curtain_setup(0))
        Dim byte_max As Integer = m_intTotalTableDataSize
        Dim byte_cnt As Integer = 1

        ' With record_size positive, the condition reduces to byte_cnt <= byte_max. With a 4-byte
        ' record and 48 data bytes, byte_cnt runs 1, 5, ..., 45, which gives twelve records. The
        ' count comes from m_intTotalTableDataSize, so it has to agree with the twelve array
        ' entries.
        While Math.Sign(record_size) * byte_cnt <= Math.Sign(record_size) * byte_max
            ' Open is converted before Close in each record, and this order must match the buffer
            ' layout.
            DalnoMex.Utilities.ElementConverter(conv_buf, curtain_setup(data_num).Curtain_Open, data_direction, byte_in_buf, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, curtain_setup(data_num).Curtain_Close, data_direction, byte_in_buf, IsBigEndian)

            data_num += 1
            byte_cnt += record_size
        End While
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Table_Version = 4 Then
            Return DisplayDataGridVer4(dg_display)
        End If
    End Function

    Private Function DisplayDataGridVer4(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.TheDataGrid.Columns.Item(0).HeaderText = Language("PPE_Curtain_Setup0")
        dg_display.TheDataGrid.Columns.Item(1).HeaderText = Language("PPE_Curtain_Setup1")
        dg_display.TheDataGrid.Columns.Item(2).HeaderText = Language("PPE_Curtain_Setup2")
        ' Centres every column, including the row number column.
        For col_num As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(col_num) = DataGridViewContentAlignment.MiddleCenter
        Next
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 4 Then
            m_intTableTotalRows = 12
            m_intTableTotalColumns = 3
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 4 Then
            UpdateDataGridVer4(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer4(ByRef dg_table As DalnoMex.datagridTable)
        For cnt As Integer = 0 To m_intTableTotalRows - 1
            dg_table.AddData(cnt + 1, cnt, 0)
            dg_table.AddData(curtain_setup(cnt).Curtain_Open, cnt, 1)
            dg_table.AddData(curtain_setup(cnt).Curtain_Close, cnt, 2)
        Next
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 4 Then
            UpdateStructVer4(dg_table, dg_display)
        End If
    End Sub

    Private Sub UpdateStructVer4(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        For cnt As Integer = 0 To m_intTableTotalRows - 1
            ' Cells are read by position, so column 1 must stay Open and column 2 must stay Close,
            ' as UpdateDataGridVer4 writes them.
            curtain_setup(cnt).Curtain_Open = dg_table.Item(cnt, 1)
            curtain_setup(cnt).Curtain_Close = dg_table.Item(cnt, 2)
        Next
    End Sub


    'update help array
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ' For any version other than 4, no check runs on the edited cell.
        If Table_Version = 4 Then
            ValueValidationVer4(row_num, col_num, dg_table)
        End If
    End Sub

    Private Sub ValueValidationVer4(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim min_value, max_value As Object
        min_value = 0 : max_value = 0
        Dim current_value As Object = dg_table.Item(row_num, col_num)

        ' An emptied cell reverts to its last accepted value without a message.
        If current_value.ToString = "" Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        If (DalnoMex.Utilities.CheckMinus(current_value) = False) Or IsNumeric(current_value) = False Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        ' Open and close values must lie between 0 and 999. For example, 1200 shows the range
        ' message and the cell reverts.
        min_value = 0 : max_value = 999
        If DalnoMex.Utilities.CheckMinMaxValue(current_value, min_value, max_value) = False Then
            DalnoMex.Utilities.ShowMinMaxMsg(CStr(Language("PPE_Message3")), min_value, max_value)
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        ' Only a value that passed every check becomes the new restore point for this cell.
        help_array(row_num, col_num) = current_value
    End Sub

End Class
