' Keeps a feeders-and-drinkers settings record in step with a transfer buffer and a two-column
' grid, for table version 7 only. CopyData moves the five fields to or from conv_buf.
' ConvertDataFromStructureToDataTable writes labels and values and refreshes help_array, and
' ValueValidation later checks edits against help_array. UpdateStruct reads column 1 back into
' feed_drink, which is the state all steps share. Any other table_version makes every step do
' nothing.
Imports System.Windows.Forms
Imports DalnoMex
Imports SolnoLio

Partial Public Class Sys_FeedersAndDrinkers
    Inherits cTable

    ''' <summary>
    ''' Shown in grid rows 0 adjust time, 2 feed of line, 3 feeder time, 5 feed line time and 7
    ''' drinker time, an order that differs from the buffer order.
    ''' </summary>
    Private feed_drink As Sys_FeedersAndDrinkers_Struct
    Private install_setup As Setup


    Sub New()
        MyBase.New()
        m_intTableCommandID = 138
        _ShowColumnsHeader = False
        m_strTableName = "PP_Set_Feeders_Drinkers"
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Select Case table_version
            Case 7
                CopyDataVer7(data_direction)
        End Select

    End Sub

    Private Sub CopyDataVer7(ByVal data_direction As DataDirection)
        ' The same index i, starting at 1, is handed to each conversion in turn, so this call
        ' sequence fixes where each field sits in conv_buf in both directions.
        Dim i As Integer = 1
        ElementConverterA(conv_buf, feed_drink.feed_of_line, data_direction, i)
        ElementConverterA(conv_buf, feed_drink.feeder_time, data_direction, i)
        ElementConverterA(conv_buf, feed_drink.drinker_time, data_direction, i)
        ElementConverterA(conv_buf, feed_drink.feed_line_time, data_direction, i)
        ElementConverterA(conv_buf, feed_drink.adjust_time, data_direction, i)
    End Sub


    ' display data grid: update grid format (number of cols & rows, ...)
    ' return value: true = ok, false = error
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' Any other version falls through and returns the default False.
        If table_version = 7 Then
            Return DisplayDataGridVer7(dg_display)
        End If
    End Function


    Private Function DisplayDataGridVer7(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.CellFormat(0, 1) = "{0:00:00}"
        dg_display.CellFormat(2, 1) = "{0:0}"
        dg_display.CellFormat(3, 1) = "{0:0}"
        dg_display.CellFormat(5, 1) = "{0:0}"
        dg_display.CellFormat(7, 1) = "{0:0}"
        ' Rows 1, 4 and 6 carry no value and serve as section headers between the value rows.
        dg_display.SetRowAsHeader(1, 0)
        dg_display.SetRowAsHeader(4, 0)
        dg_display.SetRowAsHeader(6, 0)
        Return True
    End Function

    ' set table_total_rows & table_total_columns
    Public Overrides Sub SetRowsAndColsNum()
        Select Case table_version
            Case 7
                m_intTableTotalColumns = 2
                m_intTableTotalRows = 8
        End Select
    End Sub

    ' convert data stored in external memory to data table (used to fill the data grid)
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        Select Case table_version
            Case 7
                UpdateDataGridVer7(dg_table)
        End Select

    End Sub


    Private Sub UpdateDataGridVer7(ByRef dg_table As datagridTable)
        Dim i As Integer
        For i = 0 To m_intTableTotalRows - 1
            ' Every row first gets its own label key, PP_Set_Feeders_Drinkers0 to 7; rows 5 and 7
            ' are overwritten just below.
            dg_table(i, 0, -1) = Language("PP_Set_Feeders_Drinkers" & i)
        Next


        ' With metres both rows 5 and 7 show key PP_Set_Feeders_Drinkers8, otherwise both show key
        ' 7, so the label first placed on row 7 is always replaced.
        If (length_unit = LengthUnits.m) Then
            dg_table(5, 0, -1) = Language("PP_Set_Feeders_Drinkers8")
            dg_table(7, 0, -1) = Language("PP_Set_Feeders_Drinkers8")
        Else
            dg_table(5, 0, -1) = Language("PP_Set_Feeders_Drinkers7")
            dg_table(7, 0, -1) = Language("PP_Set_Feeders_Drinkers7")
        End If

        dg_table(0, 1, -1) = FromNumToTime(feed_drink.adjust_time)
        dg_table(2, 1, -1) = feed_drink.feed_of_line
        dg_table(3, 1, -1) = feed_drink.feeder_time
        dg_table(5, 1, -1) = feed_drink.feed_line_time
        dg_table(7, 1, -1) = feed_drink.drinker_time

        ' Records the freshly filled values in help_array, the baseline that ValueValidationVer7
        ' passes to its checks.
        UpdateHelpArray(dg_table)

    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Select Case table_version
            Case 7
                UpdateStructVer7(dg_table, dg_display)
        End Select

    End Sub


    Private Sub UpdateStructVer7(dg_table As datagridTable, dg_display As datagridDisplay)

        With feed_drink
            ' Reads back the exact cells UpdateDataGridVer7 filled; the adjust time text goes
            ' through FromTimeToNum, the other values through CByte.
            .adjust_time = FromTimeToNum(CStr(dg_table(0, 1, -1)))
        End With

        With feed_drink
            .feed_of_line = CByte(dg_table(2, 1, -1))
        End With
        With feed_drink
            .feeder_time = CByte(dg_table(3, 1, -1))
        End With
        With feed_drink
            .feed_line_time = CByte(dg_table(5, 1, -1))
        End With
        With feed_drink
            .drinker_time = CByte(dg_table(7, 1, -1))
        End With

    End Sub

    ' value validation
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Select Case table_version

            Case 7
                ValueValidationVer7(row_num, col_num, dg_table)

        End Select

    End Sub
    ''' <summary>Row 0 is the adjust time; rows 2, 3, 5 and 7 are counts and times from 0 to 999.</summary>
    Private Sub ValueValidationVer7(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ' Column 0 holds read-only labels, so only column 1 edits are checked; header rows 1, 4
        ' and 6 fall through the Select unchecked.
        If col_num <> 1 Then Exit Sub
        Select Case row_num
            Case 0 : CheckTimeCell(dg_table, help_array, row_num, col_num)
            Case 2, 3, 5, 7 : CheckNumberCell(dg_table, help_array, row_num, col_num, 0, 999, CStr(Language.Item("PB_Message5")))
        End Select
    End Sub

End Class
