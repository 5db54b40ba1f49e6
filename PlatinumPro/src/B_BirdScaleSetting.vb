Imports DalnoMex

''' <summary>
''' The value checks of BirdScaleSetting, one per layout: rows 0 and 1 are the weighing hours, the
''' range rows are percents (0 to 100) and the reference weights are not negative.
''' </summary>
Partial Public Class BirdScaleSetting

    Private Sub CheckValidationForSexed(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Select Case row_num
            Case 0, 1 : CheckTime(row_num, col_num, dg_table)
            Case 2, 3 : CheckRange(row_num, col_num, dg_table, 0, 100)
            Case Else : CheckRange(row_num, col_num, dg_table, 0, Single.MaxValue)
        End Select
    End Sub

    Private Sub CheckValidationForMixed(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Select Case row_num
            Case 0, 1 : CheckTime(row_num, col_num, dg_table)
            Case 3, 4, 6, 7 : CheckRange(row_num, col_num, dg_table, 0, 100)
        End Select
    End Sub

    Private Sub CheckValidationForFM(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Select Case row_num
            Case 0, 1 : CheckTime(row_num, col_num, dg_table)
            Case 2, 3 : CheckRange(row_num, col_num, dg_table, 0, 100)
        End Select
    End Sub
End Class
