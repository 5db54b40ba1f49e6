' Maps the humidity settings, a hysteresis value and a yes/no flag named Humidity_Below_heat,
' between the hum structure and a two-row grid, for table version 2 only. CopyData moves both
' fields through conv_buf. ConvertDataFromStructureToDataTable fills the grid and refreshes
' help_array, ValueValidation checks the hysteresis edit, and UpdateStruct writes the grid back.
' The flag row is a combo box of the language texts PP_Yes_No0 and PP_Yes_No1 and is not
' range-checked.
Imports DalnoMex
Imports SolnoLio
Public Class Sys_Humidity
    Inherits cTable

    'system-humidity
    Public hum As Sys_Humidity_struct

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 108
        _ShowColumnsHeader = False
        m_strTableName = ""
    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 2 Then CopyDataVer2(data_direction)
    End Sub

    ''' <summary>
    ''' Buffer order is the hysteresis, then the flag, one element each; the same calls serve both
    ''' directions.
    ''' </summary>
    Private Sub CopyDataVer2(ByVal data_direction As DataDirection)
        Dim num_elements As Int32 = 1
        Utilities.ElementConverterA(conv_buf, hum.Humidity_Hyst, data_direction, num_elements)
        Utilities.ElementConverterA(conv_buf, hum.Humidity_Below_heat, data_direction, num_elements)
    End Sub

    ''' <summary>
    ''' Versions other than 2 return False and the grid is not configured.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim bRet As Boolean
        If Table_Version = 2 Then
            bRet = DisplayDataGridVer2(dg_display)
        Else
            Return (bRet)
        End If
        Return (bRet)
    End Function
    Private Function DisplayDataGridVer2(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        ' Cell (1,1) becomes a combo box whose list gets the texts PP_Yes_No0 and PP_Yes_No1, the
        ' same keys UpdateDataGridVer2 uses to show the stored flag.
        dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell
        dg_display.ComboCellList(1, 1) = Language("PP_Yes_No0")
        dg_display.ComboCellList(1, 1) = Language("PP_Yes_No1")
        Return (True)
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 2 Then
            m_intTableTotalColumns = 2
            ' Two rows: hysteresis in row 0 and the flag in row 1.
            m_intTableTotalRows = 2
        End If
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 2 Then
            UpdateDataGridVer2(dg_table)
        End If
    End Sub


    Private Sub UpdateDataGridVer2(ByRef dg_table As datagridTable)
        For i As Int32 = 0 To m_intTableTotalRows - 1
            ' Labels use the keys PP_Set_Points14 and PP_Set_Points15, since i + 14 is added
            ' before the concatenation.
            dg_table(i, 0) = Language("PP_Set_Points" & i + 14)
        Next
        dg_table(0, 1) = hum.Humidity_Hyst
        ' The stored flag selects the text by suffix: 1 shows PP_Yes_No1 and 0 shows PP_Yes_No0.
        dg_table(1, 1) = Language("PP_Yes_No" & hum.Humidity_Below_heat)
        UpdateHelpArray(dg_table)
    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 2 Then UpdateStructVer2(dg_table, dg_display)
    End Sub

    Private Sub UpdateStructVer2(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        hum.Humidity_Hyst = dg_table.Item(0, 1)
        ' The flag is read from the display object's cell (1,1), not from dg_table as the
        ' hysteresis on the line above is.
        hum.Humidity_Below_heat = dg_display.Item(1, 1)
    End Sub


    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 2 Then
            ValueValidationVer2(row_num, col_num, dg_table)
        Else
            Return
        End If
    End Sub


    Private Sub ValueValidationVer2(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_val As Object = 0
        Dim max_val As Object = 0
        Dim cell_value As Object = dg_table(row_num, col_num)
        ' The flag row is a combo choice and is left out of the numeric check.
        If row_num = 1 Then Exit Sub
        ' Empty or non-numeric hysteresis input is restored from help_array without a message.
        ' Out-of-range input first shows PP_Message5 with the limits 1 and 10; for example, 12 is
        ' refused and the previous value returns.
        If cell_value.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        ElseIf Not Utilities.CheckMinus(cell_value) Or Not IsNumeric(cell_value) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            Select Case row_num
                Case 0
                    min_val = 1 : max_val = 10
            End Select
            If Not Utilities.CheckMinMaxValue(cell_value, min_val, max_val) Then
                Utilities.ShowMinMaxMsg(Language("PP_Message5"), min_val, max_val)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
            Else
                ' An accepted value becomes the new fallback for later bad edits of this cell.
                help_array(row_num, col_num) = cell_value
            End If
        End If
    End Sub

End Class
