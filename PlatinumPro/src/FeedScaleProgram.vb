' Holds a 20-row feed scale program, where each row has a day, a feed amount per bird and four
' percentages, plus a total bird count, and moves it between a conversion buffer, the structure
' array and a seven-column grid. CopyData writes or reads TotalBirds and then every row's fields
' through one shared index. ConvertDataFromStructureToDataTable lays the rows out for the grid,
' and UpdateStruct reads the editable columns back. ValueValidation checks each edited cell
' against version-dependent ranges, restores the value from help_array when input is rejected, and
' keeps a row's four percentages summing to 100 by recalculating column 2.
Imports DalnoMex

Public Class FeedScaleProgram
    Inherits cPlatinumProTable

    ''' <summary>
    ''' One grid row, though in a different order: FeedPerBird is shown in column 1 and Percent1 to
    ''' Percent4 in columns 2 to 5.
    ''' </summary>
    Public Structure FeedScaleProgram_Struct
        Dim Day As Integer
        Dim Percent1 As Single
        Dim Percent2 As Single
        Dim Percent3 As Single
        Dim Percent4 As Single
        Dim FeedPerBird As Single
    End Structure

    ''' <summary>
    ''' Number of rows in the program. SetRowsAndColsNum hard-codes the same 20 separately.
    ''' </summary>
    Private Const ARRAY_SIZE As Short = 20
    ''' <summary>
    ''' Total that a row's four percentages must add up to.
    ''' </summary>
    Private Const PERCENT As Short = 100

    ''' <summary>
    ''' Upper bound ARRAY_SIZE - 1 gives indices 0 to 19, which is 20 rows.
    ''' </summary>
    Private FeedScaleStruct(ARRAY_SIZE - 1) As FeedScaleProgram_Struct
    ''' <summary>
    ''' Written before all rows in CopyDataVer1 and multiplied by FeedPerBird for grid column 6.
    ''' UpdateStructVer1 never assigns it from the grid.
    ''' </summary>
    Public TotalBirds As Integer

    Public Sub New()
        m_intTableCommandID = 194
        _ShowColumnsHeader = True
        enable_send_to = True
        FeedScaleStruct.Initialize()
        ' The record size is measured from a single row structure.
        m_intRecordSize = Len(FeedScaleStruct(0))
    End Sub


    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        CopyDataVer1(data_direction)
    End Sub
    Public Sub CopyDataVer1(data_direction As DalnoMex.DataDirection)
        Dim i, conv_index As Integer

        ' Every call shares conv_index, so the order of the calls below is the buffer layout in
        ' both directions. Reordering them would misplace every following field.
        conv_index = 1

        ' The bird count comes before the 20 rows, and each row is converted as Day, Percent1 to
        ' Percent4, then FeedPerBird.
        Utilities.ElementConverterA(conv_buf, TotalBirds, data_direction, conv_index)
        For i = 0 To ARRAY_SIZE - 1
            Utilities.ElementConverterA(conv_buf, FeedScaleStruct(i).Day, data_direction, conv_index)
            Utilities.ElementConverterA(conv_buf, FeedScaleStruct(i).Percent1, data_direction, conv_index)
            Utilities.ElementConverterA(conv_buf, FeedScaleStruct(i).Percent2, data_direction, conv_index)
            Utilities.ElementConverterA(conv_buf, FeedScaleStruct(i).Percent3, data_direction, conv_index)
            Utilities.ElementConverterA(conv_buf, FeedScaleStruct(i).Percent4, data_direction, conv_index)
            Utilities.ElementConverterA(conv_buf, FeedScaleStruct(i).FeedPerBird, data_direction, conv_index)
        Next i
    End Sub

    ''' <summary>
    ''' Sets localized headers, centering, read-only columns and number formats for the seven
    ''' columns.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_FeedScaleProgram0")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_FeedScaleProgram1")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_FeedScaleProgram2")
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("PP_FeedScaleProgram3")
        dg_display.TheDataGrid.Columns(4).HeaderText = Language("PP_FeedScaleProgram4")
        dg_display.TheDataGrid.Columns(5).HeaderText = Language("PP_FeedScaleProgram5")
        dg_display.TheDataGrid.Columns(6).HeaderText = Language("PP_FeedScaleProgram6")

        For col_num As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(col_num) = DataGridViewContentAlignment.MiddleCenter
        Next col_num

        ' Column 2 is recalculated by ValueValidation as 100 minus the other three percentages,
        ' and column 6 is derived from feed per bird times TotalBirds, so neither accepts direct
        ' edits.
        dg_display.TheDataGrid.Columns(2).ReadOnly = True
        dg_display.TheDataGrid.Columns(6).ReadOnly = True

        dg_display.ColumnFormat(0) = "{0:0}"
        ' Three decimals match the 0 to 9.999 range that ValueValidation enforces for feed per
        ' bird.
        dg_display.ColumnFormat(1) = "{0:0.000}"
        dg_display.ColumnFormat(2) = "{0:0}"
        dg_display.ColumnFormat(3) = "{0:0}"
        dg_display.ColumnFormat(4) = "{0:0}"
        dg_display.ColumnFormat(5) = "{0:0}"
        dg_display.ColumnFormat(6) = "{0:0}"
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Must stay equal to ARRAY_SIZE and to the seven columns PrepareGridForDisplay configures.
        m_intTableTotalRows = 20
        m_intTableTotalColumns = 7
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        ConvertDataFromStructureToDataTableVer1(dg_table)
    End Sub
    Public Sub ConvertDataFromStructureToDataTableVer1(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer

        For i = 0 To ARRAY_SIZE - 1
            dg_table.AddData(FeedScaleStruct(i).Day, i, 0)
            ' Column 1 is the converted per-bird weight. Column 6 is the flock total: for example,
            ' 1000 birds at a FeedPerBird of 0.125 gives 125 before WeightToView.
            dg_table.AddData(WeightToView(FeedScaleStruct(i).FeedPerBird, False), i, 1)
            dg_table.AddData(FeedScaleStruct(i).Percent1, i, 2)
            dg_table.AddData(FeedScaleStruct(i).Percent2, i, 3)
            dg_table.AddData(FeedScaleStruct(i).Percent3, i, 4)
            dg_table.AddData(FeedScaleStruct(i).Percent4, i, 5)
            dg_table.AddData(WeightToView(TotalBirds * FeedScaleStruct(i).FeedPerBird, False), i, 6)
        Next

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        UpdateStructVer1(dg_table, dg_display)
    End Sub
    ''' <summary>
    ''' Only columns 0 to 5 are read back, because column 6 is derived and is not stored in the
    ''' structure.
    ''' </summary>
    Public Sub UpdateStructVer1(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim j As Integer

        For j = 0 To ARRAY_SIZE - 1
            FeedScaleStruct(j).Day = dg_table(j, 0)
            ' Feed per bird passes through WeightToTransmit on the way in, mirroring the
            ' WeightToView used when filling the grid.
            FeedScaleStruct(j).FeedPerBird = WeightToTransmit(dg_table(j, 1))
            FeedScaleStruct(j).Percent1 = dg_table(j, 2)
            FeedScaleStruct(j).Percent2 = dg_table(j, 3)
            FeedScaleStruct(j).Percent3 = dg_table(j, 4)
            FeedScaleStruct(j).Percent4 = dg_table(j, 5)
        Next j
    End Sub

    ''' <summary>
    ''' Runs in stages: empty input, then numeric and sign checks, then column-specific ranges with
    ''' updates to dependent cells, then a final range check. Any failure writes the help_array
    ''' value back into the cell.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim min_val As Object = 0
        Dim max_val As Object = 0
        Dim entered_val As Object = dg_table(row_num, col_num)
        Dim other_percents As Integer = 0

        ' Clearing a cell counts as cancelling the edit, so the stored previous value is put back.
        If entered_val.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        Select Case Table_Version
            Case 1
                ' In version 1 every column, including Day, must be numeric and pass the minus
                ' check.
                If Not Utilities.CheckMinus(entered_val) Or Not IsNumeric(entered_val) Then
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If
            Case Else
                ' Outside version 1, Day skips the minus check so it can go below zero down to min_val.
                If Not IsNumeric(entered_val) OrElse ((col_num <> 0) AndAlso Not Utilities.CheckMinus(entered_val)) Then
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If
        End Select

        Select Case col_num
            Case 0
                ' The lowest allowed Day depends on the table version: 0 for version 1, -2 for
                ' version 65 and -7 otherwise. The highest is always 999.
                Select Case Table_Version
                    Case 1
                        min_val = 0
                    Case 65
                        min_val = -2
                    Case Else
                        min_val = -7
                End Select
                max_val = 999

                ' A previous Day of 0 means the row was unused. Its first valid nonzero Day starts it at
                ' 100 percent in column 2 (col_num + 2) and 0 in columns 3 to 5.
                If help_array(row_num, col_num) = 0 AndAlso entered_val <> 0 Then
                    If Not Utilities.CheckMinMaxValue(entered_val, min_val, max_val) Then
                        Utilities.ShowMinMaxMsg(Language("PB_Message5"), min_val, max_val)
                        ' An out-of-range first Day restores the old value, which is 0 on this
                        ' path.
                        dg_table(row_num, col_num) = Val(help_array(row_num, col_num))
                        Exit Sub
                    Else
                        dg_table(row_num, col_num + 2) = PERCENT
                        help_array(row_num, col_num + 2) = Val(dg_table(row_num, col_num + 2))
                        For i As Integer = 3 To 5
                            dg_table(row_num, col_num + i) = 0
                            help_array(row_num, col_num + i) = Val(dg_table(row_num, col_num + i))
                        Next i
                    End If
                ElseIf entered_val = 0 Then
                    ' Setting Day to 0 marks the row unused by zeroing all four percentages, in
                    ' both the grid and help_array.
                    For i As Integer = 2 To 5
                        dg_table(row_num, col_num + i) = 0
                        help_array(row_num, col_num + i) = Val(dg_table(row_num, col_num + i))
                    Next i
                End If


            Case 1
                min_val = 0
                ' Feed per bird is limited to 0 to 9.999.
                max_val = 9.999
                If Not Utilities.CheckMinMaxValue(entered_val, min_val, max_val) Then
                    Utilities.ShowMinMaxMsg(Language("PB_Message5"), min_val, max_val)
                    dg_table(row_num, col_num) = Val(help_array(row_num, col_num))
                    Exit Sub
                Else
                    ' The value is rounded to three decimals before the total is computed: an
                    ' entry of 0.1234 becomes "0.123", and 500 birds give 61.5 in column 6.
                    entered_val = String.Format("{0:0.000}", Val(entered_val))
                    dg_table(row_num, 6) = entered_val * TotalBirds
                    help_array(row_num, 6) = Val(dg_table(row_num, 6))
                End If

            Case 3
                ' The limit leaves room for the other two editable percentages. With column 4 at
                ' 20 and column 5 at 10, this column can take 0 to 70, and entering 30 sets column
                ' 2 to 100 - 30 - 30 = 40.
                Dim max_val_for_percent As Integer = CInt(PERCENT - Val(dg_table(row_num, 4)) - Val(dg_table(row_num, 5)))
                other_percents = CInt(Val(dg_table(row_num, 4)) + Val(dg_table(row_num, 5)))
                min_val = 0
                max_val = max_val_for_percent
                If Not Utilities.CheckMinMaxValue(entered_val, min_val, max_val) Then
                    Utilities.ShowMinMaxMsg(Language("PB_Message5"), min_val, max_val)
                    dg_table(row_num, col_num) = Val(help_array(row_num, col_num))
                    Exit Sub
                Else
                    dg_table(row_num, 2) = (PERCENT - entered_val - other_percents)
                    help_array(row_num, 2) = Val(dg_table(row_num, 2))
                End If

            Case 4
                ' Same balancing as column 3, with columns 3 and 5 as the other two percentages.
                Dim max_val_for_percent As Integer = CInt(PERCENT - Val(dg_table(row_num, 3)) - Val(dg_table(row_num, 5)))
                other_percents = CInt(Val(dg_table(row_num, 3)) + Val(dg_table(row_num, 5)))
                min_val = 0
                max_val = max_val_for_percent
                If Not Utilities.CheckMinMaxValue(entered_val, min_val, max_val) Then
                    Utilities.ShowMinMaxMsg(Language("PB_Message5"), min_val, max_val)
                    dg_table(row_num, col_num) = Val(help_array(row_num, col_num))
                    Exit Sub
                Else
                    dg_table(row_num, 2) = (PERCENT - entered_val - other_percents)
                    help_array(row_num, 2) = Val(dg_table(row_num, 2))
                End If

            Case 5
                ' Same balancing, with columns 3 and 4 as the other two percentages.
                Dim max_val_for_percent As Integer = CInt(PERCENT - Val(dg_table(row_num, 3)) - Val(dg_table(row_num, 4)))
                other_percents = CInt(Val(dg_table(row_num, 3)) + Val(dg_table(row_num, 4)))
                min_val = 0
                max_val = max_val_for_percent
                If Not Utilities.CheckMinMaxValue(entered_val, min_val, max_val) Then
                    Utilities.ShowMinMaxMsg(Language("PB_Message5"), min_val, max_val)
                    dg_table(row_num, col_num) = Val(help_array(row_num, col_num))
                    Exit Sub
                Else
                    dg_table(row_num, 2) = (PERCENT - entered_val - other_percents)
                    help_array(row_num, 2) = Val(dg_table(row_num, 2))
                End If
        End Select
        ' Repeats the range check using the limits chosen above. Columns with no case, such as the
        ' read-only columns 2 and 6, keep min_val and max_val at 0, so only 0 passes for them. For
        ' Day when the previous value was nonzero, this is the only range check.
        If Not Utilities.CheckMinMaxValue(entered_val, min_val, max_val) Then
            Utilities.ShowMinMaxMsg(Language("PB_Message5"), min_val, max_val)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        Else
            ' The accepted value becomes the new fallback. For column 1 it is the three-decimal
            ' formatted string.
            help_array(row_num, col_num) = entered_val
        End If
    End Sub

End Class
