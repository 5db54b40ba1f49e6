''' <summary>
''' Fills the feed inventory grid from the records, the reverse of UpdateStructVer1: row i shows
''' record i + 1 as its number, its date ("-   -" for none) and the two silos in weight units.
''' </summary>
Partial Public Class FeedInventory
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        For i As Integer = 0 To 98
            dg_table(i, 0) = i + 1
            If feed_inv(i + 1).D_Date = 0 Then
                dg_table(i, 1) = "-   -"
            Else
                ' Convert_Date_To_Unsign packs the date as (year - 2000) * 512 + month * 32 + day.
                Dim packed As Integer = feed_inv(i + 1).D_Date And &HFFFF
                dg_table(i, 1) = New Date(2000 + (packed >> 9), (packed >> 5) And 15, packed And 31).ToShortDateString
            End If
            dg_table(i, 2) = WeightToView(feed_inv(i + 1).Feed_Silo(0))
            dg_table(i, 3) = WeightToView(feed_inv(i + 1).Feed_Silo(1))
        Next
        UpdateHelpArray(dg_table)
    End Sub
End Class
