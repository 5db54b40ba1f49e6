Imports Ralsator

''' <summary>
''' Same layout as the other Pro water history, plus a block of extra columns near the end. Their
''' headers come from a separate range of language keys.
''' </summary>
Public Class HistoryWaterProAC20003G
    Inherits HistoryWater

    Sub New()
        MyBase.New()

    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)


    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        'This function is for the table history grid
        'here we set the headers and with of each column based on the table format
        Try

            Dim cnt_column As Integer

            Select Case Table_Version

                Case 1, 2

                    ' Column 1 takes header 0 (column index minus one). The extra block and the
                    ' last column are handled separately.
                    For cnt_column = 1 To m_strListDBTableColumnsNames.Count - 6

                        dg_display.ColumnAlignment(cnt_column) = DataGridViewContentAlignment.MiddleCenter
                        dg_display.TheDataGrid.Columns(cnt_column).HeaderText = Language("WaterHistoryColumnHeader_" & CStr(cnt_column - 1))

                    Next


                    ' Extra block: column 7 takes header 42, so the key is the column index plus
                    ' 35.
                    For cnt_column = 7 To m_strListDBTableColumnsNames.Count - 2

                        dg_display.ColumnAlignment(cnt_column) = DataGridViewContentAlignment.MiddleCenter
                        dg_display.TheDataGrid.Columns(cnt_column).HeaderText = Language("WaterHistoryColumnHeader_" & CStr(cnt_column + 35))

                    Next


                Case Else

                    ' first column is the event type. Always display if has a value, no need to ask if activated or not as when it is activated there is a text that is being displayed to this column
                    dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
                    dg_display.TheDataGrid.Columns(1).HeaderText = Language("WaterHistoryColumnHeader_46")

                    ' The event-type column at index 1 shifts everything right, so column 2 takes
                    ' header 0.
                    For cnt_column = 2 To m_strListDBTableColumnsNames.Count - 6

                        dg_display.ColumnAlignment(cnt_column) = DataGridViewContentAlignment.MiddleCenter
                        dg_display.TheDataGrid.Columns(cnt_column).HeaderText = Language("WaterHistoryColumnHeader_" & CStr(cnt_column - 2))

                    Next

                    ' Here the extra block starts one column later than in formats 1 and 2. Column
                    ' 8 still takes header 42, hence plus 34.
                    For cnt_column = 8 To m_strListDBTableColumnsNames.Count - 2

                        dg_display.ColumnAlignment(cnt_column) = DataGridViewContentAlignment.MiddleCenter
                        dg_display.TheDataGrid.Columns(cnt_column).HeaderText = Language("WaterHistoryColumnHeader_" & CStr(cnt_column + 34))

                    Next

            End Select

            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleCenter
            dg_display.TheDataGrid.Columns(0).HeaderText = m_strListLanguageColumnsNames(0)


            ' make the table read only so that user won't be able to delete of change table records, also we dont keep history records reports for changes in this table
            ' and do not provide change value option for this table
            dg_display.TheDataGrid.ReadOnly = True
            ' make the first column freezed, very used when scrolling horizontaly
            dg_display.TheDataGrid.Columns(0).Frozen = True
            ' The wider divider marks where the frozen column ends.
            dg_display.TheDataGrid.Columns(0).DividerWidth = 3
            Return True
        Catch ex As Exception
            ' On failure the grid may be only partly set up. False tells the caller it was not
            ' prepared.
            DalnoMex.Utilities.WriteErrorToFile("WaterHistoryPro", "PrepareGridForDisplay", m_intControllerID, m_intTableCommandID, ex.ToString)
            Return False
        End Try

    End Function

End Class
