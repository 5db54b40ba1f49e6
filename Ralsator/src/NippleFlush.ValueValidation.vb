''' <summary>
''' Validation of the nipple flush grid (version 7): the on time in column 1 must be a number
''' from 0 to 999; a rejected entry gets the last accepted value back. The start time (column 0)
''' and the status combo (column 2) are not range-checked.
''' </summary>
Partial Public Class NippleFlush
    Private Sub ValueValidationVer7(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If col_num <> 1 Then Exit Sub
        Dim cell_value As Object = dg_table.Item(row_num, col_num)
        If Not IsNumeric(cell_value) OrElse Not Utilities.CheckMinMaxValue(cell_value, 0, 999) Then
            Utilities.ShowMinMaxMsg(Language.Item("PB_Message5"), 0, 999)
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = cell_value
        End If
    End Sub
End Class
