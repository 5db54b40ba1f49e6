' Edits five feeder and drinker settings for table command 138. CopyDataVer moves them through
' conv_buf in a fixed order, UpdateDataGridVer lays them out in an eight-row, two-column grid, and
' UpdateStructVer reads them back. adjust_time is shown as time text through FromNumToTime and
' FromTimeToNum, and the others are shown as whole numbers. Rows 1, 4 and 6 are header rows with
' no value, and the value rows are 0, 2, 3, 5 and 7, so display, fill, read-back and validation
' must all agree on those rows. UpdateHelpArray snapshots the filled grid so CheckCell can put
' back the last accepted value when an edit is refused.
Imports DalnoMex

''' <summary>
''' Feeders and Drinkers
''' </summary>
Partial Public Class Sys_FeedersAndDrinkers
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Holds the five values that are moved through conv_buf and shown in the grid.
    ''' </summary>
    Public m_structFeedDrink As Sys_FeedersAndDrinkers_Struct

    Private install_setup As Setup

#Region "Constructor"

    Sub New()

        m_intTableCommandID = 138
        enable_send_to = True
        _ShowColumnsHeader = False

        m_strTableName = "PP_Set_Feeders_Drinkers"

    End Sub

#End Region

#Region "Copy Data"
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        CopyDataVer(data_direction)

    End Sub

    Private Sub CopyDataVer(ByVal data_direction As DataDirection)
        ' All five fields pass through conv_buf with the shared position v in this order, so the
        ' sequence must match on both directions.
        Dim v As Integer = 1

        ElementConverterA(conv_buf, m_structFeedDrink.feed_of_line, data_direction, v)
        ElementConverterA(conv_buf, m_structFeedDrink.feeder_time, data_direction, v)
        ElementConverterA(conv_buf, m_structFeedDrink.drinker_time, data_direction, v)
        ElementConverterA(conv_buf, m_structFeedDrink.feed_line_time, data_direction, v)
        ElementConverterA(conv_buf, m_structFeedDrink.adjust_time, data_direction, v)
    End Sub
#End Region

#Region "Display Grid"

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        Dim ok As Boolean

        ok = DisplayDataGridVer(dg_display)

        Return ok
    End Function

    Private Function DisplayDataGridVer(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' Row 0 is the time cell, and rows 2, 3, 5 and 7 are whole-number cells, matching the rows
        ' filled in UpdateDataGridVer.
        dg_display.CellFormat(0, 1) = "{0:00:00}"
        dg_display.CellFormat(2, 1) = "{0:0}"
        dg_display.CellFormat(3, 1) = "{0:0}"
        dg_display.CellFormat(5, 1) = "{0:0}"
        dg_display.CellFormat(7, 1) = "{0:0}"

        ' Rows 1, 4 and 6 carry only a label and are styled as headers that split the grid into
        ' sections.
        dg_display.SetRowAsHeader(1, 0)
        dg_display.SetRowAsHeader(4, 0)
        dg_display.SetRowAsHeader(6, 0)

        Return True

    End Function
#End Region

#Region "Grid From Structure"

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 8
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        UpdateDataGridVer(dg_table)

    End Sub

    Private Sub UpdateDataGridVer(ByRef dg_table As datagridTable)

        Dim i As Integer
        ' Labels come from the consecutive language keys PP_Set_Feeders_Drinkers0 to
        ' PP_Set_Feeders_Drinkers7, one per row.
        For i = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = Language("PP_Set_Feeders_Drinkers" & i.ToString)
        Next

        ' Rows 5 and 7 then get a label that depends on the length unit: key 8 for feet and key 7
        ' otherwise. This overrides the text the loop wrote for row 5.
        If length_unit = LengthUnits.units_Feet Then
            dg_table(5, 0) = Language("PP_Set_Feeders_Drinkers8")
            dg_table(7, 0) = Language("PP_Set_Feeders_Drinkers8")
        Else
            dg_table(5, 0) = Language("PP_Set_Feeders_Drinkers7")
            dg_table(7, 0) = Language("PP_Set_Feeders_Drinkers7")
        End If

        dg_table(0, 1) = FromNumToTime(m_structFeedDrink.adjust_time)
        dg_table(2, 1) = m_structFeedDrink.feed_of_line
        dg_table(3, 1) = m_structFeedDrink.feeder_time
        dg_table(5, 1) = m_structFeedDrink.feed_line_time
        dg_table(7, 1) = m_structFeedDrink.drinker_time

        ' Snapshot of the values just written, used by CheckCell as the fallback for each cell.
        UpdateHelpArray(dg_table)
    End Sub
#End Region

#Region "Grid To Structure"
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        UpdateStructVer(dg_table, dg_display)
    End Sub

    Private Sub UpdateStructVer(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        ' Reverses the mapping in UpdateDataGridVer: the time text goes back through
        ' FromTimeToNum, and the number cells are assigned by implicit conversion.
        m_structFeedDrink.adjust_time = FromTimeToNum(dg_table(0, 1))
        m_structFeedDrink.feed_of_line = dg_table(2, 1)
        m_structFeedDrink.feeder_time = dg_table(3, 1)
        m_structFeedDrink.feed_line_time = dg_table(5, 1)
        m_structFeedDrink.drinker_time = dg_table(7, 1)

    End Sub
#End Region

#Region "TableSpecificFunctions"

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ValueValidationVer(row_num, col_num, dg_table)
    End Sub


#End Region
    Private Sub ValueValidationVer(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ' Only the value column is checked. Row 0 is validated as a time, the four number rows as
        ' 0 to 999, and header rows are ignored.
        If col_num <> 1 Then Exit Sub
        Select Case row_num
            Case 0 : CheckCell(dg_table, row_num, col_num, True)
            Case 2, 3, 5, 7 : CheckCell(dg_table, row_num, col_num, False)
        End Select
    End Sub
    ''' <summary>
    ''' A refused entry gets the last accepted value (help_array) back; an accepted one becomes the
    ''' new fallback. Time cells take hh:mm, number cells 0 to 999.
    ''' </summary>
    Private Sub CheckCell(ByRef dg_table As datagridTable, ByVal row_num As Integer, ByVal col_num As Integer, ByVal is_time As Boolean)
        Dim cell_value As Object = dg_table.Item(row_num, col_num)
        ' DBNull and Nothing become empty text, which fails both the time and the number check, so
        ' the fallback is restored.
        Dim text As String = If(IsDBNull(cell_value) OrElse cell_value Is Nothing, "", CStr(cell_value))
        Dim ok As Boolean
        If is_time Then
            Dim parts() As String = text.Split(":"c)
            ' Example: "7:30" splits into 7 and 30 and passes. "24:00" fails the hour range, and
            ' "7" or "7:30:00" fail the two-part count.
            ok = parts.Length = 2 AndAlso IsNumeric(parts(0)) AndAlso IsNumeric(parts(1)) AndAlso Val(parts(0)) >= 0 AndAlso Val(parts(0)) <= 23 AndAlso Val(parts(1)) >= 0 AndAlso Val(parts(1)) <= 59
        ElseIf IsNumeric(text) AndAlso Utilities.CheckMinus(text) Then
            ok = Utilities.CheckMinMaxValue(text, 0, 999)
            If Not ok Then Utilities.ShowMinMaxMsg(Language.Item("PB_Message5"), 0, 999)
        End If
        If ok Then
            ' An accepted entry becomes the fallback for the next refused edit of this cell.
            help_array(row_num, col_num) = cell_value
        Else
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
        End If
    End Sub
End Class
