' Holds a unit's system-variable settings and moves them between a binary buffer, a two-column
' grid and back again. The layout depends on Table_Version and, for version 2, on whether the unit
' is single-line. CopyData reads or writes conv_buf field by field through ElementConverter.
' ConvertDataFromStructureToDataTable writes the struct into dg_table rows, and UpdateStruct reads
' edited rows back into the struct. SetRowsAndColsNum, PrepareGridForDisplay, the data methods and
' ValueValidation all use the same row numbering, so a row index changed in one of them must
' change in all.
Option Strict Off
Option Explicit On

Imports DalnoMex.Utilities
Public Class SysVar
    Inherits SolnoLio.cRFS6Table

    ''' <summary>
    ''' Row count for version 1 and single-line grids. It is also the row index of Auger2Time, the
    ''' first extra multi-line row, because rows 0 to 9 are shared by both layouts.
    ''' </summary>
    Private Const VAR_LINE As Integer = 10
    ''' <summary>
    ''' Row count for version 2 multi-line grids: the ten shared rows, plus Auger2Time at row 10 and
    ''' TravelTime at row 11.
    ''' </summary>
    Private Const VAR_LINE_MULTI As Integer = 12
    ''' <summary>
    ''' Auger2Time and TravelTime are used only by version 2. With version 1 they are never filled
    ''' from the buffer, shown or validated.
    ''' </summary>
    Public Structure SysVar_Struct
        Dim ValveCloseTime As Byte
        Dim MaxAugerTime As Byte
        Dim HouseNumber As Byte
        Dim BaudRate As Byte
        Dim Optimize As Byte
        Dim NotEmptyTime As UShort
        Dim MaxPortion As UShort
        Dim SiloLowLimit As Single
        Dim FeedTime As Single
        Dim StopDiff As Single
        Dim Auger2Time As Short
        Dim TravelTime As Short
    End Structure

    Dim m_structSysVar As SysVar_Struct
    Dim m_dgt As DalnoMex.datagridTable

    ''' <summary>
    ''' Table_Version and m_enumRFS6Type are not set here, yet every other method dispatches on
    ''' them.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 11
        enable_send_to = True
    End Sub

    ''' <summary>
    ''' Any Table_Version other than 1 or 2 makes this a no-op, so conv_buf is neither read nor
    ''' written.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        ElseIf Table_Version = 2 Then
            CopyDataVer2(data_direction)
        End If
    End Sub
    ''' <summary>
    ''' Buffer order is ValveCloseTime, MaxAugerTime, HouseNumber, BaudRate, Optimize, NotEmptyTime,
    ''' MaxPortion, SiloLowLimit, FeedTime, StopDiff. One call sequence serves both directions, so
    ''' reading and writing stay symmetric, and moving one call shifts every later field.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim c_fixed_length As Integer = 1
        ElementConverter(conv_buf, m_structSysVar.ValveCloseTime, data_direction, c_fixed_length, IsBigEndian)
        ElementConverter(conv_buf, m_structSysVar.MaxAugerTime, data_direction, c_fixed_length, IsBigEndian)
        ElementConverter(conv_buf, m_structSysVar.HouseNumber, data_direction, c_fixed_length, IsBigEndian)
        ElementConverter(conv_buf, m_structSysVar.BaudRate, data_direction, c_fixed_length, IsBigEndian)
        ElementConverter(conv_buf, m_structSysVar.Optimize, data_direction, c_fixed_length, IsBigEndian)
        ElementConverter(conv_buf, m_structSysVar.NotEmptyTime, data_direction, c_fixed_length, IsBigEndian)
        ElementConverter(conv_buf, m_structSysVar.MaxPortion, data_direction, c_fixed_length, IsBigEndian)
        ElementConverter(conv_buf, m_structSysVar.SiloLowLimit, data_direction, c_fixed_length, IsBigEndian)
        ElementConverter(conv_buf, m_structSysVar.FeedTime, data_direction, c_fixed_length, IsBigEndian)
        ElementConverter(conv_buf, m_structSysVar.StopDiff, data_direction, c_fixed_length, IsBigEndian)
    End Sub
    ''' <summary>
    ''' Same order as version 1, with Auger2Time and TravelTime inserted after MaxPortion and before
    ''' SiloLowLimit. There is no m_enumRFS6Type check here, so a version 2 single-line unit still
    ''' exchanges all twelve fields even though its grid shows only ten.
    ''' </summary>
    Private Sub CopyDataVer2(ByVal data_direction As DalnoMex.DataDirection)
        Dim c_fixed_length As Integer = 1
        ElementConverter(conv_buf, m_structSysVar.ValveCloseTime, data_direction, c_fixed_length, IsBigEndian)
        ElementConverter(conv_buf, m_structSysVar.MaxAugerTime, data_direction, c_fixed_length, IsBigEndian)
        ElementConverter(conv_buf, m_structSysVar.HouseNumber, data_direction, c_fixed_length, IsBigEndian)
        ElementConverter(conv_buf, m_structSysVar.BaudRate, data_direction, c_fixed_length, IsBigEndian)
        ElementConverter(conv_buf, m_structSysVar.Optimize, data_direction, c_fixed_length, IsBigEndian)
        ElementConverter(conv_buf, m_structSysVar.NotEmptyTime, data_direction, c_fixed_length, IsBigEndian)
        ElementConverter(conv_buf, m_structSysVar.MaxPortion, data_direction, c_fixed_length, IsBigEndian)
        ElementConverter(conv_buf, m_structSysVar.Auger2Time, data_direction, c_fixed_length, IsBigEndian)
        ElementConverter(conv_buf, m_structSysVar.TravelTime, data_direction, c_fixed_length, IsBigEndian)
        ElementConverter(conv_buf, m_structSysVar.SiloLowLimit, data_direction, c_fixed_length, IsBigEndian)
        ElementConverter(conv_buf, m_structSysVar.FeedTime, data_direction, c_fixed_length, IsBigEndian)
        ElementConverter(conv_buf, m_structSysVar.StopDiff, data_direction, c_fixed_length, IsBigEndian)
    End Sub

    ''' <summary>
    ''' Returns True without touching the grid when Table_Version is neither 1 nor 2.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        ElseIf Table_Version = 2 Then
            Return DisplayDataGridVer2(dg_display)
        End If

        Return True
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Return DisplayForSingle(dg_display)
    End Function
    ''' <summary>
    ''' Rows 5 and 6 (HouseNumber and the baud-rate text) are made read-only, and UpdateStructSingle
    ''' never reads them back. Row 7 gets a three-decimal format to match the StopDiff text, and row
    ''' 8 becomes a combo cell for Optimize.
    ''' </summary>
    Private Function DisplayForSingle(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("RFS_Sys_Var_Col0").ToString()
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("RFS_Sys_Var_Col1").ToString()
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.CellFormat(7, 1) = "{0:0.000}"
        dg_display.TheDataGrid.Rows(5).Cells(1).ReadOnly = True
        dg_display.TheDataGrid.Rows(6).Cells(1).ReadOnly = True
        dg_display.CellPresentation(8, 1) = New DataGridViewComboBoxCell()

        dg_display.Item(0, 0) = Language("RFS_Sys_Var0")
        dg_display.Item(1, 0) = Language("RFS_Sys_Var1")
        dg_display.Item(2, 0) = Language("RFS_Sys_Var2")
        dg_display.Item(3, 0) = Language("RFS_Sys_Var3")
        dg_display.Item(4, 0) = Language("RFS_Sys_Var4")
        dg_display.Item(5, 0) = Language("RFS_Sys_Var5")
        dg_display.Item(6, 0) = Language("RFS_Sys_Var6")
        dg_display.Item(7, 0) = Language("RFS_Sys_Var7")
        dg_display.Item(8, 0) = Language("RFS_Sys_Var8")
        dg_display.Item(9, 0) = Language("RFS_Sys_Var9")
        ' These keys match the ones UpdateDataSingle builds from Optimize; for example, Optimize 2
        ' is shown as Language("RFS_SysVar_Combo2").
        dg_display.ComboCellList(8, 1) = Language("RFS_SysVar_Combo0")
        dg_display.ComboCellList(8, 1) = Language("RFS_SysVar_Combo1")
        dg_display.ComboCellList(8, 1) = Language("RFS_SysVar_Combo2")

        Return True
    End Function
    ''' <summary>
    ''' Single-line units reuse the ten-row setup. Otherwise that setup is repeated here and rows 10
    ''' and 11 are labelled, so a change to a shared row must be made both here and in
    ''' DisplayForSingle.
    ''' </summary>
    Private Function DisplayDataGridVer2(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If (m_enumRFS6Type = DalnoMex.RFS6_TYPES.RFS6_SINGLE_LINE) Then
            DisplayForSingle(dg_display)
            Return True
        End If

        dg_display.TheDataGrid.Columns(0).HeaderText = Language("RFS_Sys_Var_Col0").ToString()
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("RFS_Sys_Var_Col1").ToString()
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.CellFormat(7, 1) = "{0:0.000}"
        dg_display.TheDataGrid.Rows(5).Cells(1).ReadOnly = True
        dg_display.TheDataGrid.Rows(6).Cells(1).ReadOnly = True
        dg_display.CellPresentation(8, 1) = New DataGridViewComboBoxCell

        dg_display.Item(0, 0) = Language("RFS_Sys_Var0")
        dg_display.Item(1, 0) = Language("RFS_Sys_Var1")
        dg_display.Item(2, 0) = Language("RFS_Sys_Var2")
        dg_display.Item(3, 0) = Language("RFS_Sys_Var3")
        dg_display.Item(4, 0) = Language("RFS_Sys_Var4")
        dg_display.Item(5, 0) = Language("RFS_Sys_Var5")
        dg_display.Item(6, 0) = Language("RFS_Sys_Var6")
        dg_display.Item(7, 0) = Language("RFS_Sys_Var7")
        dg_display.Item(8, 0) = Language("RFS_Sys_Var8")
        dg_display.Item(9, 0) = Language("RFS_Sys_Var9")
        dg_display.Item(VAR_LINE, 0) = Language("RFS_Sys_Var10")
        dg_display.Item(11, 0) = Language("RFS_Sys_Var11")
        dg_display.ComboCellList(8, 1) = Language("RFS_SysVar_Combo0")
        dg_display.ComboCellList(8, 1) = Language("RFS_SysVar_Combo1")
        dg_display.ComboCellList(8, 1) = Language("RFS_SysVar_Combo2")

        Return True
    End Function

    ''' <summary>
    ''' Example: version 2 multi-line gives 12 rows, while version 1 or version 2 single-line gives
    ''' 10. Any other version sets only the column count and leaves the row count as it was.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        If Table_Version = 1 Then
            m_intTableTotalRows = VAR_LINE
        ElseIf Table_Version = 2 Then
            If (m_enumRFS6Type = DalnoMex.RFS6_TYPES.RFS6_SINGLE_LINE) Then
                m_intTableTotalRows = VAR_LINE
            Else
                m_intTableTotalRows = VAR_LINE_MULTI
            End If
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then
            UpdateDataSingle(dg_table)
        ElseIf Table_Version = 2 Then
            UpdateDataGridVer2(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Grid row order differs from buffer order: row 0 is MaxPortion and row 9 is ValveCloseTime.
    ''' BaudRate and Optimize are shown as language text keyed by their numeric value; for example,
    ''' BaudRate 3 looks up "RFS_Baud_Rate3". StopDiff becomes a string such as "1.250" for 1.25,
    ''' formatted with the current culture. UpdateHelpArray runs only after every row is filled.
    ''' </summary>
    Private Sub UpdateDataSingle(ByRef dg_table As DalnoMex.datagridTable)
        dg_table.AddData(m_structSysVar.MaxPortion, 0, 1)
        dg_table.AddData(m_structSysVar.MaxAugerTime, 1, 1)
        dg_table.AddData(m_structSysVar.NotEmptyTime, 2, 1)
        dg_table.AddData(m_structSysVar.SiloLowLimit, 3, 1)
        dg_table.AddData(m_structSysVar.FeedTime, 4, 1)
        dg_table.AddData(m_structSysVar.HouseNumber, 5, 1)
        dg_table.AddData(Language(("RFS_Baud_Rate" & m_structSysVar.BaudRate)), 6, 1)
        dg_table.AddData(String.Format("{0:0.000}", m_structSysVar.StopDiff), 7, 1)
        dg_table.AddData(Language(("RFS_SysVar_Combo" & m_structSysVar.Optimize)), 8, 1)
        dg_table.AddData(m_structSysVar.ValveCloseTime, 9, 1)
        UpdateHelpArray(dg_table)
    End Sub
    Private Sub UpdateDataGridVer2(ByRef dg_table As DalnoMex.datagridTable)
        If (m_enumRFS6Type = DalnoMex.RFS6_TYPES.RFS6_SINGLE_LINE) Then
            UpdateDataSingle(dg_table)
        Else
            ' Rows 0 to 9 repeat UpdateDataSingle exactly, then Auger2Time and TravelTime go to
            ' rows 10 and 11.
            dg_table.AddData(m_structSysVar.MaxPortion, 0, 1)
            dg_table.AddData(m_structSysVar.MaxAugerTime, 1, 1)
            dg_table.AddData(m_structSysVar.NotEmptyTime, 2, 1)
            dg_table.AddData(m_structSysVar.SiloLowLimit, 3, 1)
            dg_table.AddData(m_structSysVar.FeedTime, 4, 1)
            dg_table.AddData(m_structSysVar.HouseNumber, 5, 1)
            dg_table.AddData(Language(("RFS_Baud_Rate" & m_structSysVar.BaudRate)), 6, 1)
            dg_table.AddData(String.Format("{0:0.000}", m_structSysVar.StopDiff), 7, 1)
            dg_table.AddData(Language(("RFS_SysVar_Combo" & m_structSysVar.Optimize)), 8, 1)
            dg_table.AddData(m_structSysVar.ValveCloseTime, 9, 1)
            dg_table.AddData(m_structSysVar.Auger2Time, VAR_LINE, 1)
            dg_table.AddData(m_structSysVar.TravelTime, 11, 1)
            UpdateHelpArray(dg_table)
        End If

    End Sub

    ''' <summary>
    ''' Dispatches the same way as ConvertDataFromStructureToDataTable; other versions leave the
    ''' struct untouched.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructSingle(dg_table, dg_display)
        ElseIf Table_Version = 2 Then
            UpdateStructVer2(dg_table, dg_display)
        End If
    End Sub

    ''' <summary>
    ''' Reads rows back by the same indices UpdateDataSingle wrote. Rows 5 and 6 are skipped, so
    ''' HouseNumber and BaudRate keep whatever CopyData last loaded. Optimize is read from the
    ''' display's row 8 combo cell, not from dg_table. Option Strict Off lets the cell values be
    ''' assigned to the Byte, UShort and Single fields without explicit conversion.
    ''' </summary>
    Private Sub UpdateStructSingle(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        m_structSysVar.MaxPortion = dg_table(0, 1, -1)
        m_structSysVar.MaxAugerTime = dg_table(1, 1, -1)
        m_structSysVar.NotEmptyTime = dg_table(2, 1, -1)
        m_structSysVar.SiloLowLimit = dg_table(3, 1, -1)
        m_structSysVar.FeedTime = dg_table(4, 1, -1)
        m_structSysVar.StopDiff = dg_table(7, 1, -1)
        m_structSysVar.Optimize = dg_display.Item(8, 1)
        m_structSysVar.ValveCloseTime = dg_table(9, 1, -1)
    End Sub

    Private Sub UpdateStructVer2(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        If (m_enumRFS6Type = DalnoMex.RFS6_TYPES.RFS6_SINGLE_LINE) Then
            UpdateStructSingle(dg_table, dg_display)
        Else
            ' Same assignments as UpdateStructSingle, plus rows 10 and 11 into Auger2Time and
            ' TravelTime.
            m_structSysVar.MaxPortion = dg_table(0, 1, -1)
            m_structSysVar.MaxAugerTime = dg_table(1, 1, -1)
            m_structSysVar.NotEmptyTime = dg_table(2, 1, -1)
            m_structSysVar.SiloLowLimit = dg_table(3, 1, -1)
            m_structSysVar.FeedTime = dg_table(4, 1, -1)
            m_structSysVar.StopDiff = dg_table(7, 1, -1)
            m_structSysVar.Optimize = dg_display.Item(8, 1)
            m_structSysVar.ValveCloseTime = dg_table(9, 1, -1)
            m_structSysVar.Auger2Time = dg_table(VAR_LINE, 1, -1)
            m_structSysVar.TravelTime = dg_table(11, 1, -1)
        End If
    End Sub
    ''' <summary>
    ''' Runs for each edited cell; versions other than 1 and 2 skip validation entirely.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then
            ValueValidationSingle(row_num, col_num, dg_table)
        ElseIf Table_Version = 2 Then
            ValueValidationVer2(row_num, col_num, dg_table)
        End If
    End Sub
    ''' <summary>
    ''' help_array keeps the last accepted value of each cell. A rejected entry is overwritten with
    ''' that value, and an accepted one replaces it.
    ''' </summary>
    Private Sub ValueValidationSingle(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim Low As Object = 0
        Dim High As Object = 0
        Dim cur_val As Object = dg_table(row_num, col_num, -1)

        ' Row 8 is the Optimize combo, so it is never range-checked and never recorded in
        ' help_array.
        If (row_num = 8) Then Exit Sub

        ' Non-numeric text, or anything CheckMinus rejects, is reverted silently, without the
        ' range message.
        If row_num <> 8 AndAlso (CheckMinus(cur_val) = False Or Not IsNumeric(cur_val)) Then
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Rows 5 and 6 match no case, so Low and High stay at 0; both rows are read-only in the
        ' grid. Example: row 4 (FeedTime) accepts 0 to 6500.
        Select Case row_num
            Case 0, 1
                Low = 0
                High = 60
            Case 2
                Low = 0
                High = 1000
            Case 3
                Low = 0
                High = 65000
            Case 4
                Low = 0
                High = 6500
            ' Row 7 bounds are passed as the formatted strings "0.000" and "8.000" rather than
            ' numbers, matching the text form in which StopDiff is shown.
            Case 7
                Low = String.Format("{0:0.000}", 0)
                High = String.Format("{0:0.000}", 8)
            Case 9
                Low = 0
                High = 30
        End Select

        ' Example: entering 45 on row 9 fails the 0 to 30 check, shows RFS_Msg0 with 0 and 30, and
        ' restores the previous value from help_array.
        If CheckMinMaxValue(cur_val, Low, High) = False Then
            ShowMinMaxMsg(Language("RFS_Msg0"), Low, High)
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
            Exit Sub
        End If

        help_array(row_num, col_num) = cur_val
    End Sub
    ''' <summary>
    ''' Multi-line rules are the single-line ones, plus rows 10 and 11 limited to 0 to 999, which
    ''' fits the Short fields Auger2Time and TravelTime.
    ''' </summary>
    Private Sub ValueValidationVer2(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If (m_enumRFS6Type = DalnoMex.RFS6_TYPES.RFS6_SINGLE_LINE) Then
            ValueValidationSingle(row_num, col_num, dg_table)
        Else
            Dim Low As Object = 0
            Dim High As Object = 0
            Dim cur_val As Object = dg_table(row_num, col_num, -1)

            If (row_num = 8) Then Exit Sub

            If row_num <> 8 AndAlso (CheckMinus(cur_val) = False Or Not IsNumeric(cur_val)) Then
                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                Exit Sub
            End If

            Select Case row_num
                Case 0, 1
                    Low = 0
                    High = 60
                Case 2
                    Low = 0
                    High = 1000
                Case 3
                    Low = 0
                    High = 65000
                Case 4
                    Low = 0
                    High = 6500
                Case 7
                    Low = String.Format("{0:0.000}", 0)
                    High = String.Format("{0:0.000}", 8)
                Case 9
                    Low = 0
                    High = 30
                Case 10, 11
                    Low = 0
                    High = 999
            End Select

            If CheckMinMaxValue(cur_val, Low, High) = False Then
                ShowMinMaxMsg(Language("RFS_Msg0"), Low, High)
                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                Exit Sub
            End If
            ' Only a value that passed both checks becomes the new fallback for this cell.
            help_array(row_num, col_num) = cur_val
        End If
    End Sub
End Class
