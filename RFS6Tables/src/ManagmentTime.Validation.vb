Partial Public Class ManagmentTime
    ''' <summary>
    ''' Only the time cell (row 0, column 1) is typed into; the date comes from the calendar.
    ''' </summary>
    Private Sub ValueValidationVer2(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If row_num <> 0 OrElse col_num <> 1 Then Exit Sub
        dg_table(row_num, col_num, -1) = Utilities.Check_Time(dg_table(row_num, col_num, -1), help_array(row_num, col_num))
        help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
    End Sub
End Class
