' Keeps 21 cooling pad program records and moves them between the raw buffer conv_buf and a
' 20-row, 7-column grid. CopyData fills or reads the array one record at a time.
' ConvertDataFromStructureToDataTable writes entries 1 to 20 into grid rows 0 to 19, and
' UpdateStruct copies edited rows back the same way. Every override except ValueValidation acts
' only when Table_Version is 1, and the grid loops take their bounds from the counts
' SetRowsAndColsNum sets.
Imports DalnoMex

Public Class CoolPad
    Inherits SolnoLio.cTable

    ''' <summary>
    ''' The array has upper bound 20, so it holds 21 entries: entry 0 plus the 20 entries the grid
    ''' rows use.
    ''' </summary>
    Dim ARRAY_SIZE As Short = 21
    Dim Cool_Pad(ARRAY_SIZE - 1) As CoolPad_Struct
    Public Sub New()
        m_intTableCommandID = 43
        _ShowColumnsHeader = True
        m_strTableName = "Menu_2_4P"
        enable_send_to = True
        ' This length is the same stride CopyDataVer1 steps by, so changing CoolPad_Struct changes
        ' both.
        m_intRecordSize = Len(Cool_Pad(0))
    End Sub

   
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer
        Dim Gj As Integer
        Gj = 0
        index = 1
        ' With record length R, pass k starts at i = 1 + k*R and fills Cool_Pad(k). The first
        ' buffer record therefore lands in entry 0, which no grid row shows.
        For i As Integer = 1 To m_intTotalTableDataSize Step Len(Cool_Pad(1))
            ' All seven calls share one index variable and the IsBigEndian flag. The order of
            ' calls fixes the field order in conv_buf, with From_Temp last, which differs from the
            ' grid, where From_Temp is column 3.
            Utilities.ElementConverter(conv_buf, Cool_Pad(Gj).Day, data_direction, index, IsBigEndian)
            Utilities.ElementConverter(conv_buf, Cool_Pad(Gj).start, data_direction, index, IsBigEndian)
            Utilities.ElementConverter(conv_buf, Cool_Pad(Gj).P_End, data_direction, index, IsBigEndian)
            Utilities.ElementConverter(conv_buf, Cool_Pad(Gj).To_Hum, data_direction, index, IsBigEndian)
            Utilities.ElementConverter(conv_buf, Cool_Pad(Gj).P_On, data_direction, index, IsBigEndian)
            Utilities.ElementConverter(conv_buf, Cool_Pad(Gj).Off, data_direction, index, IsBigEndian)
            Utilities.ElementConverter(conv_buf, Cool_Pad(Gj).From_Temp, data_direction, index, IsBigEndian)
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
            ' Headers come from the language keys PPE_Cool_Pad0 to PPE_Cool_Pad6, one per column.
            dg_display.TheDataGrid.Columns(i).HeaderText = Language("PPE_Cool_Pad" & i)
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        dg_display.ColumnFormat(0) = "{0:0}"
        ' The literal colon splits a numeric value into two two-digit groups, so 930 shows as
        ' 09:30.
        dg_display.ColumnFormat(1) = "{0:00:00}"
        dg_display.ColumnFormat(2) = "{0:00:00}"
        dg_display.ColumnFormat(3) = "{0:0.0}"
        dg_display.ColumnFormat(4) = "{0:0}"
        dg_display.ColumnFormat(5) = "{0:0}"
        dg_display.ColumnFormat(6) = "{0:0}"
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Me.Table_Version = 1 Then ' Version 1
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
            ' Grid row i reads Cool_Pad(i + 1), so row 0 shows entry 1 and row 19 shows entry 20.
            ' UpdateStructVer1 uses the same offset, so the two must change together.
            dg_table.AddData(Cool_Pad(i + 1).Day, i, 0)
            dg_table.AddData(Utilities.FromNumToTime(Cool_Pad(i + 1).start), i, 1)
            dg_table.AddData(Utilities.FromNumToTime(Cool_Pad(i + 1).P_End), i, 2)
            dg_table.AddData(DiffToView(Cool_Pad(i + 1).From_Temp), i, 3)
            dg_table.AddData(Cool_Pad(i + 1).To_Hum, i, 4)
            dg_table.AddData(Cool_Pad(i + 1).P_On, i, 5)
            dg_table.AddData(Cool_Pad(i + 1).Off, i, 6)
        Next
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 1 Then
            UpdateStructVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable)
        For i As Integer = 0 To m_intTableTotalRows - 1
            ' This reverses UpdateDataGridVer1 column by column. Times pass through FromTimeToNum
            ' and column 3 through DiffToTransmit, so each column must keep the same field as on
            ' the way out.
            Cool_Pad(i + 1).Day = dg_table(i, 0)
            Cool_Pad(i + 1).start = DalnoMex.Utilities.FromTimeToNum(dg_table(i, 1))
            Cool_Pad(i + 1).P_End = DalnoMex.Utilities.FromTimeToNum(dg_table(i, 2))
            Cool_Pad(i + 1).From_Temp = DiffToTransmit(dg_table(i, 3))
            Cool_Pad(i + 1).To_Hum = dg_table(i, 4)
            Cool_Pad(i + 1).P_On = dg_table(i, 5)
            Cool_Pad(i + 1).Off = dg_table(i, 6)
        Next
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ' Validation runs whatever Table_Version is.
        ValueValidationVer1(row_num, col_num, dg_table)
    End Sub
End Class
