Partial Public Class ManagmentAlarmTime
    ''' <summary>
    ''' Both cells hold times; an entry that is no time of day goes back to the last accepted value.
    ''' </summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        dg_table(row_num, col_num, -1) = Utilities.Check_Time(dg_table(row_num, col_num, -1), help_array(row_num, col_num))
        help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
    End Sub
End Class
