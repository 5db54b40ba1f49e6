Partial Public Class ControlFeederTime
    ''' <summary>
    ''' Columns 1 and 2 hold times; an entry that is no time of day goes back to the last accepted
    ''' value. Column 0 is the row label and always goes back.
    ''' </summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If col_num = 0 Then
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
            Exit Sub
        End If
        dg_table(row_num, col_num, -1) = Utilities.Check_Time(dg_table(row_num, col_num, -1), help_array(row_num, col_num))
        help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
    End Sub
End Class
