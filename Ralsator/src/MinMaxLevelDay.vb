''' <summary>
''' Holds up to eleven per-day level records (day, cold_min, min, max, dummy) and moves them between
''' the raw conversion buffer, an editable grid and a draggable chart, using one of two layouts
''' chosen by LevelControl: CM_ByDay shows day/min/max, and CM_SoftMin also shows cold_min. CopyData
''' packs or unpacks the array against conv_buf, and SetRowsAndColsNum sizes the grid.
''' ConvertDataFromStructureToDataTable fills the grid and snapshots it into help_array,
''' ValueValidation checks each edited cell and keeps the row ordered, and UpdateStruct writes the
''' grid back into the array. LevelControl must be set before SetRowsAndColsNum and the display
''' calls, since each of them branches on it. Work is done only when Table_Version is 1.
''' </summary>
Public Class MinMaxLevelDay
    Inherits SolnoLio.cTable
    ''' <summary>
    ''' Number of records in min_max_level; valid indices are 0 to 10.
    ''' </summary>
    Private Const ARRAY_SIZE As Short = 11
    ''' <summary>
    ''' Record store. CopyDataVer1 fills it from index 0, but grid row r is exchanged with element r
    ''' + 1, so element 0 travels through the buffer without ever reaching the grid.
    ''' </summary>
    Private min_max_level(ARRAY_SIZE - 1) As MinMaxLevelDay_Struct
    ''' <summary>
    ''' Late-bound Set-point button found by SetTheSetPointButton; it stays Nothing when no such
    ''' control exists, and every use is guarded for that.
    ''' </summary>
    Dim set_button As Object
    ''' <summary>
    ''' Grid table kept by LoadChart so the chart MouseUp handler can write dragged values back and
    ''' validate them.
    ''' </summary>
    Dim my_dt As DalnoMex.datagridTable
    ''' <summary>
    ''' Selects the column layout and the validation rules; it is compared against CM_ByDay and
    ''' CM_SoftMin throughout, and any other value leaves most methods doing nothing.
    ''' </summary>
    Private _LevelControl As DalnoMex.LevelControl

    Public Sub New()
        ' Base-class settings are fixed here, so they are in place before InitializeTable or any
        ' grid call runs.
        m_intTableCommandID = 31
        _ShowColumnsHeader = True
        enable_send_to = True
    End Sub

    Public Property LevelControl() As DalnoMex.LevelControl
        Get
            Return _LevelControl
        End Get
        Set(ByVal value As DalnoMex.LevelControl)
            _LevelControl = value
        End Set
    End Property
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Only the soft-minimum layout replaces the caption; in any other mode the caption is left
        ' as the base initialisation set it.
        If _LevelControl = DalnoMex.LevelControl.CM_SoftMin Then m_strTableCaption = CStr(Language("Sys_Param_Soft_Level_Header"))
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Any other version leaves both the array and the buffer untouched.
        If Table_Version = 1 Then CopyDataVer1(data_direction)
    End Sub

    ''' <summary>
    ''' Walks the buffer one record at a time, starting at position 1, and converts each field in
    ''' the direction given. With record length L, record n starts at 1 + n*L: Day sits at offset 0
    ''' and cold_min, min, max and dummy at offsets 2 to 5.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim j As Integer
        Dim k As Integer
        Dim j1 As Integer
        j1 = 0
        k = 1
        ' The record length is taken from an element with VB Len, and it becomes the loop step, so
        ' the stride follows the structure layout.
        Dim my_len As Integer = Len(min_max_level(k))
        ' The loop continues while the record start is within m_intTotalTableDataSize, and j1
        ' advances one array element per record.
        For j = k To m_intTotalTableDataSize Step my_len
            DalnoMex.Utilities.ElementConverter(conv_buf, min_max_level(j1).Day, data_direction, j)
            DalnoMex.Utilities.ElementConverter(conv_buf, min_max_level(j1).cold_min, data_direction, j + 2)
            DalnoMex.Utilities.ElementConverter(conv_buf, min_max_level(j1).min, data_direction, j + 3)
            DalnoMex.Utilities.ElementConverter(conv_buf, min_max_level(j1).max, data_direction, j + 4)
            DalnoMex.Utilities.ElementConverter(conv_buf, min_max_level(j1).dummy, data_direction, j + 5)
            j1 += 1
        Next j
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' For any other version the function falls through and returns the default False.
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        End If
    End Function

    ''' <summary>
    ''' Configures the headers, number format and alignment for the active layout and toggles the
    ''' Set-point button. It returns True for either known layout and False otherwise. Column
    ''' indices here must match the column counts in SetRowsAndColsNum.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' The button is located first, so the Enabled changes below have a target whenever one
        ' exists.
        SetTheSetPointButton(dg_display)

        If _LevelControl = DalnoMex.LevelControl.CM_ByDay Then
            dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Day").ToString
            dg_display.TheDataGrid.Columns(1).HeaderText = Language("MinLevel").ToString
            dg_display.TheDataGrid.Columns(2).HeaderText = Language("MaxLevel").ToString

            ' Only the day column gets an explicit integer format.
            dg_display.ColumnFormat(0) = "{0:0}"
            For co As Integer = 0 To m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(co) = DataGridViewContentAlignment.MiddleCenter
            Next co

            ' In by-day mode the Set-point button is disabled.
            If Not set_button Is Nothing Then
                set_button.Enabled = False
            End If

            Return True
        End If


        If _LevelControl = DalnoMex.LevelControl.CM_SoftMin Then

            dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Day").ToString
            dg_display.TheDataGrid.Columns(1).HeaderText = Language("MinSoft").ToString

            dg_display.TheDataGrid.Columns(2).HeaderText = Language("MinLevel").ToString
            dg_display.TheDataGrid.Columns(3).HeaderText = Language("MaxLevel").ToString
            dg_display.ColumnFormat(0) = "{0:0}"
            For co As Integer = 0 To m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(co) = DataGridViewContentAlignment.MiddleCenter
            Next co

            ' In soft-minimum mode the Set-point button is enabled.
            If Not set_button Is Nothing Then
                set_button.Enabled = True
            End If

            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Both layouts use 10 rows. By-day has 3 columns and soft-min has 4, the extra one being
    ''' cold_min. Any other mode keeps whatever sizes were already set.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            If _LevelControl = DalnoMex.LevelControl.CM_ByDay Then
                m_intTableTotalColumns = 3
                m_intTableTotalRows = 10
            End If
            If _LevelControl = DalnoMex.LevelControl.CM_SoftMin Then
                m_intTableTotalColumns = 4
                m_intTableTotalRows = 10
            End If

        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If

    End Sub

    ''' <summary>
    ''' Copies array elements 1 to m_intTableTotalRows into grid rows 0 upward. Example: element 3
    ''' fills grid row 2.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Dim j1 As Integer

        If _LevelControl = DalnoMex.LevelControl.CM_ByDay Then
            For j1 = 1 To m_intTableTotalRows
                dg_table.AddData(min_max_level(j1).Day, j1 - 1, 0)
                dg_table.AddData(min_max_level(j1).min, j1 - 1, 1)
                dg_table.AddData(min_max_level(j1).max, j1 - 1, 2)

            Next j1
        ElseIf _LevelControl = DalnoMex.LevelControl.CM_SoftMin Then
            For j1 = 1 To m_intTableTotalRows
                dg_table.AddData(min_max_level(j1).Day, j1 - 1, 0)
                dg_table.AddData(min_max_level(j1).cold_min, j1 - 1, 1)

                dg_table.AddData(min_max_level(j1).min, j1 - 1, 2)
                dg_table.AddData(min_max_level(j1).max, j1 - 1, 3)

            Next j1
        End If
        ' Snapshots the grid just filled into help_array. ValueValidationVer1 restores a rejected
        ' cell from this snapshot, so it must be taken after the grid holds the record values.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Reverses UpdateDataGridVer1, so grid row r goes to element r + 1. dummy is always reset to
    ''' 0.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable)
        Dim j1 As Integer

        If _LevelControl = DalnoMex.LevelControl.CM_ByDay Then
            For j1 = 1 To m_intTableTotalRows
                min_max_level(j1).Day = dg_table.Item(j1 - 1, 0)
                min_max_level(j1).min = dg_table.Item(j1 - 1, 1)
                min_max_level(j1).max = dg_table.Item(j1 - 1, 2)
                ' By-day mode never edits cold_min directly, but it keeps the stored cold_min no
                ' higher than min. Example: cold_min 5 and a new min of 3 leave cold_min at 3; a
                ' new min of 8 leaves cold_min at 5.
                If (min_max_level(j1).min < min_max_level(j1).cold_min) Then
                    min_max_level(j1).cold_min = min_max_level(j1).min
                End If
                min_max_level(j1).dummy = 0
            Next j1
        ElseIf _LevelControl = DalnoMex.LevelControl.CM_SoftMin Then

            For j1 = 1 To m_intTableTotalRows
                min_max_level(j1).Day = dg_table.Item(j1 - 1, 0)
                min_max_level(j1).cold_min = dg_table.Item(j1 - 1, 1)
                min_max_level(j1).min = dg_table.Item(j1 - 1, 2)
                min_max_level(j1).max = dg_table.Item(j1 - 1, 3)
                min_max_level(j1).dummy = 0
            Next j1
        End If

    End Sub

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Checks one edited cell and either accepts it, recording it in help_array, or puts back the
    ''' last accepted value from help_array. Accepted values can change other cells in the same row
    ''' so that the day, level and ordering rules hold. ChangeChartValues also calls this after each
    ''' chart drag.
    ''' </summary>
    Public Sub ValueValidationVer1(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim j As Integer
        Dim j1 As Integer
        Dim my_min As Object = 0
        Dim my_max As Object = 0
        Dim my_val As Object = dg_table.Item(row_num, col_num)
        ' An emptied cell is treated as a cancelled edit and reverts to its snapshot value.
        If my_val.ToString() = "" Then
            dg_table.Item(row_num, col_num) = CObj(help_array(row_num, col_num))
            Exit Sub
        End If

        ' Values that fail CheckMinus or are not numeric also revert, without a message.
        If DalnoMex.Utilities.CheckMinus(my_val) = False Or IsNumeric(my_val) = False Then
            dg_table.Item(row_num, col_num) = CObj(help_array(row_num, col_num))
            Exit Sub
        End If

        ' By-day columns are 0 for the day, 1 for min and 2 for max.
        If _LevelControl = DalnoMex.LevelControl.CM_ByDay Then
            Select Case col_num
                Case 0
                    ' Day must be between 0 and 999.
                    my_min = 0
                    my_max = 999
                    If DalnoMex.Utilities.CheckMinMaxValue(my_val, my_min, my_max) Then
                        help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
                        ' A day of 0 blanks the row by zeroing both levels. LoadChart later stops
                        ' at the first row whose day is 0.
                        If Val(dg_table.Item(row_num, col_num)) = 0 Then
                            For j = 1 To 2
                                dg_table.Item(row_num, j) = 0
                                help_array(row_num, j) = 0
                            Next
                        Else

                            ' In the first row, a new non-zero day starts both levels at 1.
                            If row_num = 0 Then
                                For j = 1 To 2
                                    dg_table.Item(row_num, j) = 1
                                    help_array(row_num, j) = 1
                                Next
                            Else
                                ' Searches upward for the nearest earlier row whose min is
                                ' positive. If none of rows row_num-1 down to 1 qualifies, j ends
                                ' at 0, so row 0 is the row tested next.
                                For j = row_num - 1 To 1 Step -1
                                    If Val(dg_table.Item(j, 1)) > 0 Then
                                        Exit For
                                    End If
                                Next
                                ' The row takes the levels of the row found, or 1 when that row's
                                ' min is 0. Example: a day entered in row 3, with row 2 min 0 and
                                ' row 1 min 4 / max 6, gives row 3 the values 4 and 6.
                                If Val(dg_table.Item(j, 1)) = 0 Then
                                    For j1 = 1 To 2
                                        dg_table.Item(row_num, j1) = 1
                                        help_array(row_num, j1) = 1
                                    Next
                                Else
                                    For j1 = 1 To 2
                                        dg_table.Item(row_num, j1) = dg_table.Item(j, j1)
                                        help_array(row_num, j1) = dg_table.Item(j, j1)
                                    Next
                                End If
                            End If
                        End If
                    Else
                        DalnoMex.Utilities.ShowMinMaxMsg(CStr(Language("PB_Message5")), my_min, my_max)
                        dg_table.Item(row_num, col_num) = CObj(help_array(row_num, col_num))
                    End If

                    Exit Sub
                Case 1
                    ' Min must be between 1 and 30.
                    my_min = 1
                    my_max = 30
                    If DalnoMex.Utilities.CheckMinMaxValue(my_val, my_min, my_max) Then
                        ' Raising min above max drags max up with it. Example: min 12 with max 8
                        ' sets max to 12.
                        If Val(my_val) > Val(dg_table.Item(row_num, 2)) Then
                            dg_table.Item(row_num, 2) = dg_table.Item(row_num, col_num)
                            help_array(row_num, 2) = dg_table.Item(row_num, col_num)
                            help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
                        Else
                            help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
                        End If
                    Else
                        DalnoMex.Utilities.ShowMinMaxMsg(CStr(Language("PB_Message5")), my_min, my_max)
                        dg_table.Item(row_num, col_num) = CObj(help_array(row_num, col_num))
                    End If

                    Exit Sub
                Case 2
                    ' Max may not go below the row's current min and is capped at 30.
                    my_min = dg_table.Item(row_num, col_num - 1)
                    my_max = 30
                    If DalnoMex.Utilities.CheckMinMaxValue(my_val, my_min, my_max) Then
                        ' Values that pass the range check but are still below min are raised to
                        ' min.
                        If my_val < Val(dg_table.Item(row_num, 1)) Then
                            dg_table.Item(row_num, col_num) = dg_table.Item(row_num, 1)
                            help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
                        Else
                            help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
                        End If
                    Else
                        DalnoMex.Utilities.ShowMinMaxMsg(CStr(Language("PB_Message5")), my_min, my_max)
                        dg_table.Item(row_num, col_num) = CObj(help_array(row_num, col_num))
                    End If

                    Exit Sub
            End Select

        End If

        ' Soft-min columns are 0 for the day, 1 for cold_min, 2 for min and 3 for max, and the
        ' rule kept is cold_min <= min <= max.
        If _LevelControl = DalnoMex.LevelControl.CM_SoftMin Then
            Select Case col_num
                Case 0
                    ' The day handling matches by-day mode but covers three level columns.
                    my_min = 0
                    my_max = 999
                    If DalnoMex.Utilities.CheckMinMaxValue(my_val, my_min, my_max) Then
                        help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
                        If Val(dg_table.Item(row_num, col_num)) = 0 Then
                            For j = 1 To 3
                                dg_table.Item(row_num, j) = 0
                                help_array(row_num, j) = 0
                            Next
                        Else
                            If row_num = 0 Then
                                For j = 1 To 3
                                    dg_table.Item(row_num, j) = 1
                                    help_array(row_num, j) = 1
                                Next
                            Else
                                For j = row_num - 1 To 1 Step -1
                                    If Val(dg_table.Item(j, 1)) > 0 Then
                                        Exit For
                                    End If
                                Next
                                If Val(dg_table.Item(j, 1)) = 0 Then
                                    For j1 = 1 To 3
                                        dg_table.Item(row_num, j1) = 1
                                        help_array(row_num, j1) = 1
                                    Next
                                Else
                                    For j1 = 1 To 3
                                        dg_table.Item(row_num, j1) = dg_table.Item(j, j1)
                                        help_array(row_num, j1) = dg_table.Item(j, j1)
                                    Next
                                End If
                            End If

                        End If
                    Else
                        DalnoMex.Utilities.ShowMinMaxMsg(CStr(Language("PB_Message5")), my_min, my_max)
                        dg_table.Item(row_num, col_num) = CObj(help_array(row_num, col_num))
                    End If

                    Exit Sub

                Case 1
                    ' cold_min must be between 1 and 30.
                    my_min = 1
                    my_max = 30
                    If DalnoMex.Utilities.CheckMinMaxValue(my_val, my_min, my_max) Then
                        ' Raising cold_min above min pushes min up. max is pushed as well only
                        ' inside that branch, when it is also exceeded. Example: cold_min 15 with
                        ' min 10 and max 20 gives min 15 and max 20.
                        If Val(my_val) > Val(dg_table.Item(row_num, 2)) Then
                            dg_table.Item(row_num, 2) = dg_table.Item(row_num, col_num)
                            help_array(row_num, 2) = dg_table.Item(row_num, col_num)
                            If Val(my_val) > Val(dg_table.Item(row_num, 3)) Then
                                dg_table.Item(row_num, 3) = dg_table.Item(row_num, col_num)
                                help_array(row_num, 3) = dg_table.Item(row_num, col_num)
                            End If
                            help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
                        Else
                            help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
                        End If
                    Else
                        DalnoMex.Utilities.ShowMinMaxMsg(CStr(Language("PB_Message5")), my_min, my_max)
                        dg_table.Item(row_num, col_num) = CObj(help_array(row_num, col_num))
                    End If

                    Exit Sub
                Case 2
                    ' Min is bounded below by cold_min and above by 30.
                    my_min = dg_table.Item(row_num, col_num - 1)
                    my_max = 30
                    If DalnoMex.Utilities.CheckMinMaxValue(my_val, my_min, my_max) Then
                        If my_val < Val(dg_table.Item(row_num, 1)) Then
                            dg_table.Item(row_num, col_num) = dg_table.Item(row_num, 1)
                            help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
                        Else
                            help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
                        End If
                    Else
                        DalnoMex.Utilities.ShowMinMaxMsg(CStr(Language("PB_Message5")), my_min, my_max)
                        dg_table.Item(row_num, col_num) = CObj(help_array(row_num, col_num))
                    End If

                    Exit Sub
                Case 3
                    ' Max is bounded below by min and above by 30.
                    my_min = dg_table.Item(row_num, col_num - 1)
                    my_max = 30
                    If DalnoMex.Utilities.CheckMinMaxValue(my_val, my_min, my_max) Then
                        If my_val < Val(dg_table.Item(row_num, 2)) Then
                            dg_table.Item(row_num, col_num) = dg_table.Item(row_num, 2)
                            help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
                        Else

                            help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
                        End If
                    Else
                        DalnoMex.Utilities.ShowMinMaxMsg(CStr(Language("PB_Message5")), my_min, my_max)
                        dg_table.Item(row_num, col_num) = CObj(help_array(row_num, col_num))
                    End If

                    Exit Sub
            End Select
        End If


        ' Reached only when no case above handled the cell, such as an unknown mode or a column
        ' outside the layout. my_min and my_max are then still 0 from their initialisers.
        If DalnoMex.Utilities.CheckMinMaxValue(my_val, my_min, my_max) = False Then
            DalnoMex.Utilities.ShowMinMaxMsg(CStr(Language("PB_Message5")), my_min, my_max)
            dg_table.Item(row_num, col_num) = CObj(help_array(row_num, col_num))
            Exit Sub
        End If

        help_array(row_num, col_num) = my_val


    End Sub


    ''' <summary>
    ''' Builds a chart from a copy of the grid data and wires MouseUp so that dragging a point edits
    ''' and validates the grid.
    ''' </summary>
    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        m_objChart = Nothing
        Dim j As Integer
        Dim j1 As New DataTable
        Dim my_chart_size As Integer = 0

        j1 = dg_table.GetDataTable.Copy()

        ' The series length is the count of leading rows with a non-zero day, stopping at the
        ' first zero. Example: days 1, 5, 10, 0, 7 give 3 points.
        For j = 0 To j1.Rows.Count - 1
            If j1.Rows(j).Item(0) <> 0 Then
                my_chart_size += 1
            Else
                Exit For
            End If
        Next j

        m_objChart = New ZalviNo.Chart(j1, form_title, my_chart_size, file_path, TableCaption, 4, 0)
        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = True
        ' The Y-axis top of 30 matches the 30 upper bound used in validation.
        m_objChart.MaxYAxis = 30
        m_objChart.InitializeChart()
        For j = 0 To m_objChart.NumberOfSeries - 1
            ' The integer format matters: ChangeChartValues compares cells as text formatted this
            ' way.
            m_objChart.SeriesFormat(j) = "0"
        Next
        ' The live grid table is kept here, not the copy passed to the chart, so drag edits reach
        ' the grid.
        my_dt = dg_table
        AddHandler CType(m_objChart.ActiveChart, Dundas.Charting.WinControl.Chart).MouseUp, AddressOf ChangeChartValues
        m_objChart.ShowChart()
        Return True
    End Function

    ''' <summary>
    ''' After a mouse-up, finds the first point in any enabled series whose value, formatted with
    ''' that series' format, differs from its grid cell. Series j maps to grid column j+1 and point
    ''' i to row i. Only that one cell is written and validated, then every point is rebuilt from
    ''' the grid, so clamped or reverted values snap the chart back.
    ''' </summary>
    Private Sub ChangeChartValues(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim dund As Dundas.Charting.WinControl.Chart = CType(sender, Dundas.Charting.WinControl.Chart)
        Dim val_changed As Boolean = False
        For j As Integer = 0 To dund.Series.Count - 1
            If dund.Series.Item(j).Enabled Then
                Dim my_pointes As Dundas.Charting.WinControl.DataPointCollection = dund.Series.Item(j).Points
                For i As Integer = 0 To my_pointes.Count - 1
                    Dim p As Dundas.Charting.WinControl.DataPoint = my_pointes.Item(i)
                    Dim p_y() As Double = p.YValues()
                    ' Example: a point dragged to 12.6 formats as "13" under "0", so it counts as
                    ' a change only if the cell is not already "13".
                    If my_dt.Item(i, j + 1) <> String.Format("{0:" & m_objChart.SeriesFormat(j) & "}", p_y(0)) Then
                        my_dt.Item(i, j + 1) = String.Format("{0:" & m_objChart.SeriesFormat(j) & "}", p_y(0))
                        ValueValidation(i, j + 1, my_dt)
                        val_changed = True
                        ' Stops after the first differing point, so each mouse-up applies at most
                        ' one edit.
                        Exit For
                    End If
                Next i
            End If
            If val_changed Then
                Exit For
            End If
        Next j
        ' The rebuild covers all series, including disabled ones, and uses X = point index + 1.
        ' The chart is redrawn only when a value changed.
        For i As Integer = 0 To dund.Series.Count - 1
            For j As Integer = 0 To dund.Series.Item(i).Points.Count - 1
                Dim p As Dundas.Charting.WinControl.DataPoint = New Dundas.Charting.WinControl.DataPoint(j + 1, CDbl(my_dt.Item(j, i + 1)))
                dund.Series.Item(i).Points.Item(j) = p
                If val_changed Then
                    dund.Invalidate()
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Looks first for a btnSet item on a ToolStrip1 in the grid's grandparent, then for a
    ''' cmdSetPoint button in its parent. A failed lookup or cast is caught, and set_button stays
    ''' Nothing if neither control is found.
    ''' </summary>
    Private Sub SetTheSetPointButton(ByVal dg_display As DalnoMex.datagridDisplay)
        Try
            set_button = CType(dg_display.TheDataGrid.Parent.Parent.Controls("ToolStrip1"), ToolStrip).Items("btnSet")
        Catch ex As Exception
            set_button = Nothing
        End Try

        If set_button Is Nothing Then
            Try
                set_button = CType(dg_display.TheDataGrid.Parent.Controls("cmdSetPoint"), Button)
            Catch ex As Exception
                set_button = Nothing
            End Try
        End If
    End Sub
End Class
