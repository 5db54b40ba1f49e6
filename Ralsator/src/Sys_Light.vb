' Holds the lighting settings for table command 111 in a Sys_Light_Struct and moves them between
' the PLC buffer and a six-row, two-column grid. Each override branches on Table_Version, and only
' version 4 has a body. The buffer order and the grid row order differ, so each Ver4 routine
' carries its own mapping of fields to positions. One buffer field, Dummy, is copied but never
' shown. Validation ties rows 3 and 4 together so that neither can cross the other.
Option Explicit On
Imports DalnoMex.Utilities

Public Class Sys_Light
    Inherits SolnoLio.cTable

#Region "The table properties"
    Private light As Sys_Light_Struct
#End Region
#Region "Table initialization"
    Public Sub New()
        m_intTableCommandID = 111
        _ShowColumnsHeader = False
        m_strTableName = ""
    End Sub
#End Region

#Region "Table processing"
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Select Case Table_Version
            Case 4
                CopyDataVer4(data_direction)
            Case Else
        End Select
    End Sub
    Private Sub CopyDataVer4(ByVal data_direction As DalnoMex.DataDirection)
        ' The calls must follow the buffer layout exactly, since moving one shifts every later
        ' field. Dummy takes its slot in the buffer but has no grid row.
        ElementConverterA(conv_buf, light.Sunrise, data_direction, 1)
        ElementConverterA(conv_buf, light.Sunset, data_direction, 1)
        ElementConverterA(conv_buf, light.Increase_Addition, data_direction, 1)
        ElementConverterA(conv_buf, light.Dummy, data_direction, 1)
        ElementConverterA(conv_buf, light.Increase_Day, data_direction, 1)
        ElementConverterA(conv_buf, light.Increase_Cycle, data_direction, 1)
        ElementConverterA(conv_buf, light.Increase_Time, data_direction, 1)
    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Select Case Table_Version
            Case 4
                Return DisplayDataGridVer4(dg_display)
            Case Else
                ' Nothing becomes False here, so versions other than 4 report the grid as not
                ' prepared.
                Return Nothing
        End Select
    End Function
    Private Function DisplayDataGridVer4(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        'set the alignment for column one
        dg_display.ColumnAlignment(1) = _
                            DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(m_colPds).ReadOnly = True
        ' Needs SetRowsAndColsNum to have set six rows first; every value cell gets a whole-number
        ' format.
        For i = 0 To m_intTableTotalRows - 1
            dg_display.CellFormat(i, 1) = "{0:0}"
        Next
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        Select Case Table_Version
            Case 4
                m_intTableTotalColumns = 2
                m_intTableTotalRows = 6
        End Select
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Select Case Table_Version
            Case 4
                UpdateDataGridVer4(dg_table)
        End Select
    End Sub
    Private Sub UpdateDataGridVer4(ByRef dg_table As DalnoMex.datagridTable)
        For i = 0 To m_intTableTotalRows - 1
            ' The + operator binds tighter than &, so i is added to 46 before concatenation. Row 0
            ' uses key PP_S_Set_Points46 and row 5 uses PP_S_Set_Points51.
            dg_table.AddData(Language("PP_S_Set_Points" & i + 46), i, m_colPds)
        Next
        ' Grid rows run Sunrise, Sunset, Increase_Day, Increase_Cycle, Increase_Time,
        ' Increase_Addition, which differs from the buffer order in CopyDataVer4.
        dg_table.Data(0, 1) = light.Sunrise
        dg_table.Data(1, 1) = light.Sunset
        dg_table.Data(2, 1) = light.Increase_Day
        dg_table.Data(3, 1) = light.Increase_Cycle
        dg_table.Data(4, 1) = light.Increase_Time
        dg_table.Data(5, 1) = light.Increase_Addition

        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Table_Version
            Case 4
                UpdateStructVer4(dg_table, dg_display)
        End Select

    End Sub
    Private Sub UpdateStructVer4(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        ' Rows 0 to 3 are read from dg_table and rows 4 and 5 from dg_display, each into the field
        ' shown on that row. Dummy keeps whatever was last copied from the buffer.
        light.Sunrise = dg_table.Data(0, 1)
        light.Sunset = dg_table.Data(1, 1)
        light.Increase_Day = dg_table.Data(2, 1)
        light.Increase_Cycle = dg_table.Data(3, 1)
        light.Increase_Time = dg_display(4, 1)
        light.Increase_Addition = dg_display(5, 1)
    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Select Case Table_Version
            Case 4
                ValueValidationVer4(row_num, col_num, dg_table)
        End Select

    End Sub
    Private Sub ValueValidationVer4(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim max_value As Object = 0
        Dim min_value As Object = 0
        Dim temp As Object = dg_table(row_num, col_num)
        If temp.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        ' Every row must be numeric and pass CheckMinus; otherwise the cell reverts to its
        ' help_array value.
        If Not CheckMinus(temp) Or Not IsNumeric(temp) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If
        Select Case row_num
            Case 0, 1
                ' &H63 is 99, so rows 0 and 1 get bounds 0 to 99.
                max_value = &H63
                min_value = 0
            Case 2
                max_value = 999
                min_value = 0
            Case 3
                max_value = 999
                ' Rows 3 and 4 bound each other through their current cells: row 3's minimum is
                ' row 4's value, and row 4's maximum is row 3's value. For example, with row 3 at
                ' 20, row 4 is checked against 0 to 20.
                min_value = dg_table(row_num + 1, col_num)
            Case 4
                min_value = 0
                max_value = dg_table(row_num - 1, col_num)
            Case 5
                max_value = 100
                min_value = 0
        End Select
        ' Rejected input shows the bounds and reverts. Accepted input becomes the new revert point
        ' in help_array.
        If Not CheckMinMaxValue(temp, min_value, max_value) Then
            ShowMinMaxMsg(Language("PP_Message5"), min_value, max_value)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = temp
        End If
    End Sub
#End Region
End Class
