' Holds five relay bytes, copies them through conv_buf and shows them as a five-row numeric grid,
' for Table_Version 1. Edits pass through ValueValidationVer1, which keeps each value between 0
' and 40 or restores the last accepted one from help_array. UpdateStruct copies the table's value
' column back into NC_Relays. The loops over m_intTableTotalRows rely on SetRowsAndColsNum having
' set it to 5, matching the array's five entries.
Imports DalnoMex

Public Class Sys_RelayLayout
    Inherits SolnoLio.cTable
    ''' <summary>
    ''' A bound of 4 gives indexes 0 to 4, which is five bytes.
    ''' </summary>
    Dim NC_Relays(4) As Byte

    Sub New()
        MyBase.New()
        m_intTableCommandID = 61
        Me._ShowColumnsHeader = False
        Me.m_strTableName = ""

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
#Region "Table_Version = 1"

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim offset As Integer = 1

        For i = 0 To 4
            ' The five bytes are converted in index order after index 0 of conv_buf.
            ElementConverter(conv_buf, Me.NC_Relays(i), data_direction, offset, IsBigEndian)
        Next


    End Sub 'CopyDataVer1


#End Region

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Table_Version = 1 Then
            ' For any other version the function yields the default False.
            Return Me.DisplayDataGridVer1(dg_display)
        End If
    End Function

#Region "Table_Version = 1"
    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        For i = 0 To m_intTableTotalRows - 1
            ' Each value cell is formatted as a whole number.
            dg_display.CellFormat(i, 1) = "{0:0}"
        Next

        Return True
    End Function 'DisplayDataGridVer1
#End Region
    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            Me.m_intTableTotalColumns = 2
            Me.m_intTableTotalRows = 5
        End If
    End Sub 'SetRowsAndColsNum

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

#Region "Table_Version = 1"
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        For i = 0 To m_intTableTotalRows - 1
            ' Row labels use keys PPE_Set_Relays0 to PPE_Set_Relays4.
            dg_table.Item(i, 0) = Language("PPE_Set_Relays" & i)
            dg_table.Item(i, 1) = NC_Relays(i)
        Next

        UpdateHelpArray(dg_table)
    End Sub 'UpdateDataGridVer1

#End Region
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub

#Region "Table_Version = 1"
    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        For i = 0 To m_intTableTotalRows - 1
            ' Unlike the other tables, values are read from dg_table rather than dg_display, and
            ' narrowed to Byte. Validation keeps them within 0 to 40, which fits in a Byte.
            NC_Relays(i) = dg_table.Item(i, 1)
        Next
    End Sub
#End Region

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub
#Region "Table_Version = 1"
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim min As Object = 0
        Dim max As Object = 0
        Dim value As Object = dg_table.Item(row_num, col_num)
        ' An empty entry restores the previous value from help_array.
        If (value.ToString = "") Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Return
        End If

        ' Input that fails CheckMinus or IsNumeric is reverted without the range message; Or
        ' evaluates both checks.
        If (CheckMinus(value) = False Or IsNumeric(value) = False) Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Return
        End If
        min = 0
        max = 40

        ' Example: 45 is outside 0 to 40, so the message is shown and the cell reverts. A value of
        ' 12 passes and becomes the new restore point.
        If CheckMinMaxValue(value, min, max) = False Then
            ShowMinMaxMsg(Language("PPE_Message3"), min, max)
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)

        Else
            help_array(row_num, col_num) = value
        End If
    End Sub
#End Region

End Class
