' Keeps 21 fogger program records and converts them between conv_buf and a 20-row, 7-column grid.
' CopyData moves whole records using fixed field offsets. ConvertDataFromStructureToDataTable
' shows entries 1 to 20 as rows 0 to 19, with times and the temperature difference converted for
' display, and UpdateStruct writes edited rows back through FromTimeToNum and DiffToTransmit.
' Every override acts only when Table_Version is 1.
Imports DalnoMex

Public Class Foggers
    Inherits SolnoLio.cTable

    Dim ARRAY_SIZE As Short = 21
    ''' <summary>
    ''' The upper bound is 20, giving entry 0 plus the 20 entries used by grid rows.
    ''' </summary>
    Dim fogg(ARRAY_SIZE - 1) As Foggers_Struct
    Public Sub New()
        m_intTableCommandID = 44
        _ShowColumnsHeader = True
        m_strTableName = "Menu_2_5P"
        enable_send_to = True
        m_intRecordSize = Len(fogg(0))
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim Gj As Integer = 0
        ' With record length R, pass k starts at i = 1 + k*R and fills fogg(k), so the first
        ' buffer record goes to entry 0, which no grid row uses.
        For i As Integer = 1 To m_intTotalTableDataSize Step Len(fogg(1))
            ' Each field sits two bytes after the previous one, counted from the record start i.
            ' For the first record the fields are at 1, 3, 5, 7, 9, 11 and 13. Unlike the CoolPad
            ' table, no byte-order flag is passed.
            Utilities.ElementConverter(conv_buf, fogg(Gj).Day, data_direction, i)
            Utilities.ElementConverter(conv_buf, fogg(Gj).Start_Time, data_direction, i + 2)
            Utilities.ElementConverter(conv_buf, fogg(Gj).end_time, data_direction, i + 4)
            Utilities.ElementConverter(conv_buf, fogg(Gj).To_Hum, data_direction, i + 6)
            Utilities.ElementConverter(conv_buf, fogg(Gj).On_Sec, data_direction, i + 8)
            Utilities.ElementConverter(conv_buf, fogg(Gj).Off_Sec, data_direction, i + 10)
            ' From_Temp is last in the buffer but appears as grid column 3.
            Utilities.ElementConverter(conv_buf, fogg(Gj).From_Temp, data_direction, i + 12)
            Gj = Gj + 1
        Next
    End Sub

    ''' <summary>
    ''' Any version other than 1 falls through and returns False, the default Boolean value.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Me.Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        End If
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        For i As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(i).HeaderText = Language("PPE_Foggers" & i)
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        dg_display.ColumnFormat(0) = "{0:0}"
        ' The literal colon in the format splits a numeric value into two-digit groups, so 1745
        ' shows as 17:45.
        dg_display.ColumnFormat(1) = "{0:00:00}"
        dg_display.ColumnFormat(2) = "{0:00:00}"
        dg_display.ColumnFormat(3) = "{0:0.0}"
        dg_display.ColumnFormat(4) = "{0:0}"
        dg_display.ColumnFormat(5) = "{0:0}"
        dg_display.ColumnFormat(6) = "{0:0}"
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Me.Table_Version = 1 Then
            ' Twenty rows match entries 1 to 20, and seven columns match the seven struct fields.
            m_intTableTotalRows = 20
            m_intTableTotalColumns = 7
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        For i As Integer = 0 To m_intTableTotalRows - 1
            ' Row i reads fogg(i + 1), so row 0 shows entry 1 and row 19 shows entry 20.
            dg_table.AddData(fogg(i + 1).Day, i, 0)
            dg_table.AddData(Utilities.FromNumToTime(fogg(i + 1).Start_Time), i, 1)
            dg_table.AddData(Utilities.FromNumToTime(fogg(i + 1).end_time), i, 2)
            dg_table.AddData(DiffToView(fogg(i + 1).From_Temp), i, 3)
            dg_table.AddData(fogg(i + 1).To_Hum, i, 4)
            dg_table.AddData(fogg(i + 1).On_Sec, i, 5)
            dg_table.AddData(fogg(i + 1).Off_Sec, i, 6)
        Next
        ' This runs once, after every row and column has been written.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 1 Then
            UpdateStructVer1(dg_table)
        End If
    End Sub

 
    ''' <summary>
    ''' This method is Public, so a direct call skips the Table_Version check made in UpdateStruct.
    ''' Counting from 1 pairs fogg(i) with grid row i - 1, which is the same mapping as
    ''' UpdateDataGridVer1 written with a different index base.
    ''' </summary>
    Public Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable)
        For i As Integer = 1 To m_intTableTotalRows
            fogg(i).Day = dg_table(i - 1, 0)
            fogg(i).Start_Time = DalnoMex.Utilities.FromTimeToNum(dg_table(i - 1, 1))
            fogg(i).end_time = DalnoMex.Utilities.FromTimeToNum(dg_table(i - 1, 2))
            ' Column 3 goes through DiffToTransmit on the way in, matching DiffToView on the way
            ' out.
            fogg(i).From_Temp = DiffToTransmit(dg_table(i - 1, 3))
            fogg(i).To_Hum = dg_table(i - 1, 4)
            fogg(i).On_Sec = dg_table(i - 1, 5)
            fogg(i).Off_Sec = dg_table(i - 1, 6)
        Next
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub
End Class
