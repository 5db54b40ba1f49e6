' Two settings tables are shown as two-column grids of labels and values: one holds
' static-pressure set points and the other a bit mask of natural-curtain flags. Every override
' checks Table_Version first and acts only for version 1. CopyData moves the structure to or from
' conv_buf in the direction given. ConvertDataFromStructureToDataTable fills the grid table,
' ValueValidation checks each edited cell, and UpdateStruct reads the grid back into the
' structure. The pressure table keeps the last accepted value of each cell in help_array and
' restores it when an edit is rejected.
Imports DalnoMex

Public Class Sys_StaticPressure
    Inherits SolnoLio.cTable

    Public Sub New()
        ' Both classes set the same table name but different command IDs, 105 here and 115 for the
        ' curtain table.
        m_intTableCommandID = 105
        _ShowColumnsHeader = False
        m_strTableName = "PP_Test_Hardware4"
    End Sub

    ''' <summary>
    ''' Holds the working copy of the table: CopyData moves it to or from conv_buf, and the grid
    ''' methods read and write its fields.
    ''' </summary>
    Private pressure As Sys_StaticPressure_Struct

    ''' <summary>
    ''' Gives read-only access to the raw Tunnel_Press field, which the grid shows as a combo choice
    ''' in row 1.
    ''' </summary>
    Public ReadOnly Property TunnelPress() As Byte
        Get
            Return pressure.Tunnel_Press
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' For any other version nothing is copied and the structure keeps its current contents.
        If Me.Table_Version = 1 Then : Me.CopyDataVer1(data_direction) : End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i As Integer = 1
        ' All calls share the counter i, which starts at 1, and run in a fixed order that is not
        ' the grid row order. P_Dummy is converted here but has no grid row.
        Utilities.ElementConverter(conv_buf, pressure.Wind_Gust, data_direction, i, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, pressure.Tunnel_Press, data_direction, i, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, pressure.Transition_Tunnel, data_direction, i, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, pressure.Emergency_Open, data_direction, i, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, pressure.Min_Level_Low_Press, data_direction, i, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, pressure.Tunnel_Low_Press, data_direction, i, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, pressure.Press_Produce_Time, data_direction, i, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, pressure.P_Dummy, data_direction, i, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, pressure.Press_Emergency_Delay, data_direction, i, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, pressure.Pressure_Low_Temp, data_direction, i, Me.IsBigEndian)
        Utilities.ElementConverter(conv_buf, pressure.Pressure_High_Temp, data_direction, i, Me.IsBigEndian)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' For a version other than 1 the function falls through and returns the Boolean default,
        ' False.
        If Me.Table_Version = 1 Then : Return DisplayDataGridVer1(dg_display) : End If
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim i As Integer
        ' Column 0 holds the label text and is locked; only column 1 is edited, and rows 1 and 2
        ' become combo cells.
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(2, 1) = New DataGridViewComboBoxCell
        ' The two list entries use the same language keys, ending in 0 and 1, that
        ' UpdateDataGridVer1 builds from the field values.
        dg_display.ComboCellList(1, 1) = Language("PPE_Combo_Yes_No0")
        dg_display.ComboCellList(1, 1) = Language("PPE_Combo_Yes_No1")
        dg_display.ComboCellList(2, 1) = Language("PPE_Combo_Yes_No0")
        dg_display.ComboCellList(2, 1) = Language("PPE_Combo_Yes_No1")
        dg_display.CellFormat(0, 1) = "{0:0}"
        ' Rows 3 and 4 are temperatures and show one decimal; rows 0 and 5 to 9 show whole
        ' numbers.
        dg_display.CellFormat(3, 1) = "{0:0.0}"
        dg_display.CellFormat(4, 1) = "{0:0.0}"
        For i = 5 To Me.m_intTableTotalRows - 1
            dg_display.CellFormat(i, 1) = "{0:0}"
        Next i
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Me.Table_Version = 1 Then
            m_intTableTotalColumns = 2
            ' Ten rows match the ten displayed fields; the grid methods and validation index rows
            ' 0 to 9.
            m_intTableTotalRows = 10
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 1 Then : Me.UpdateDataGridVer1(dg_table) : End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer
        For i = 1 To m_intTableTotalRows
            ' The addition runs before the concatenation, so i = 1 gives key PPE_Set_Point24 for
            ' row 0 and i = 10 gives PPE_Set_Point33 for row 9.
            dg_table(i - 1, 0) = Language("PPE_Set_Point" & i + 23)
        Next i
        dg_table(0, 1) = pressure.Wind_Gust
        ' A field value of 0 picks PPE_Combo_Yes_No0 and 1 picks PPE_Combo_Yes_No1, the same
        ' strings listed in the combo cells.
        dg_table(1, 1) = Language("PPE_Combo_Yes_No" & pressure.Tunnel_Press)
        dg_table(2, 1) = Language("PPE_Combo_Yes_No" & pressure.Transition_Tunnel)
        ' Temperatures pass through TempToView here and through TempToTransmit in
        ' UpdateStructVer1, so the grid and the structure may hold different units.
        dg_table(3, 1) = Me.TempToView(pressure.Pressure_Low_Temp, False)
        dg_table(4, 1) = Me.TempToView(pressure.Pressure_High_Temp, False)
        dg_table(5, 1) = pressure.Press_Emergency_Delay
        dg_table(6, 1) = pressure.Emergency_Open
        dg_table(7, 1) = pressure.Min_Level_Low_Press
        dg_table(8, 1) = pressure.Tunnel_Low_Press
        dg_table(9, 1) = pressure.Press_Produce_Time
        ' Runs after every cell is filled so help_array starts from the values just shown, which
        ' ValueValidationVer1 restores on rejection.
        Me.UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 1 Then : Me.UpdateStructVer1(dg_table, dg_display) : End If
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        pressure.Wind_Gust = dg_table(0, 1)
        ' The combo rows are read from the display grid, not the table, while every numeric row
        ' comes from dg_table.
        pressure.Tunnel_Press = dg_display.Item(1, 1)
        pressure.Transition_Tunnel = dg_display.Item(2, 1)
        pressure.Pressure_Low_Temp = Me.TempToTransmit(dg_table(3, 1))
        pressure.Pressure_High_Temp = Me.TempToTransmit(dg_table(4, 1))
        pressure.Press_Emergency_Delay = dg_table(5, 1)
        pressure.Emergency_Open = dg_table(6, 1)
        pressure.Min_Level_Low_Press = dg_table(7, 1)
        pressure.Tunnel_Low_Press = dg_table(8, 1)
        pressure.Press_Produce_Time = dg_table(9, 1)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 1 Then : Me.ValueValidationVer1(row_num, col_num, dg_table) : End If
    End Sub

    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ' Declared without a type, so all three are Object and take whatever the cell holds.
        Dim min_value, max_value, new_value
        min_value = 0
        max_value = 0
        new_value = dg_table(row_num, col_num)
        Select Case row_num
            ' Rows 1 and 2 are combo cells and skip every check, leaving help_array untouched for
            ' them.
            Case 1, 2  'doesn't have help_array'
            Case Else
                ' An emptied cell gets back its last accepted value with no message.
                If new_value.ToString = "" Then
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If
                ' Or evaluates both tests, so CheckMinus runs even on non-numeric text.
                If Utilities.CheckMinus(new_value) = False Or IsNumeric(new_value) = False Then
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If
                Select Case row_num
                    Case 0
                        min_value = 0
                        max_value = 60
                    Case 3, 4
                        ' Limits are converted with TempToView so they match the display form used
                        ' in rows 3 and 4, -20 and 50 before conversion.
                        min_value = Me.TempToView(-20, False)
                        max_value = Me.TempToView(50, False)
                    Case 5
                        min_value = 10
                        max_value = 600
                    Case 6
                        min_value = 0
                        max_value = 100
                    Case 7, 8
                        min_value = 0
                        max_value = 30
                    Case 9
                        min_value = 6
                        max_value = 20
                End Select

                ' For example, 700 in row 5 is outside 10 to 600, so a message shows and the cell
                ' reverts.
                If Utilities.CheckMinMaxValue(new_value, min_value, max_value) = False Then
                    Utilities.ShowMinMaxMsg(Language("PPE_Message3"), min_value, max_value)
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If

                ' Only a value that passed every check becomes the new fallback for later
                ' rejections.
                help_array(row_num, col_num) = new_value
        End Select
    End Sub
End Class

Public Class Sys_NaturalCurtain
    Inherits SolnoLio.cTable

    Public Sub New()
        m_intTableCommandID = 115
        _ShowColumnsHeader = False
        m_strTableName = "PP_Test_Hardware4"
    End Sub

    Private nat_curt As Sys_NaturalCurtain_Struct

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Me.Table_Version = 1 Then : Me.CopyDataVer1(data_direction) : End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i As Integer = 1
        ' The whole table is a single field whose bits are the twelve grid rows.
        Utilities.ElementConverter(conv_buf, nat_curt.Curtain, data_direction, i, Me.IsBigEndian)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Me.Table_Version = 1 Then : Return DisplayDataGridVer1(dg_display) : End If
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim i As Integer
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        ' Every row is a combo cell with the same two entries, since each row is one bit.
        For i = 0 To Me.m_intTableTotalRows - 1
            dg_display.CellPresentation(i, 1) = New DataGridViewComboBoxCell
            dg_display.ComboCellList(i, 1) = Language("PPE_Combo_Yes_No0")
            dg_display.ComboCellList(i, 1) = Language("PPE_Combo_Yes_No1")
        Next i
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Me.Table_Version = 1 Then
            m_intTableTotalColumns = 2
            m_intTableTotalRows = 12
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 1 Then : Me.UpdateDataGridVer1(dg_table) : End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer
        For i = 1 To m_intTableTotalRows
            ' Rows 0 to 11 get label keys PPE_Set_Point35 to PPE_Set_Point46.
            dg_table(i - 1, 0) = Language("PPE_Set_Point" & i + 34)
            ' Row r shows bit r of Curtain. Shift binds tighter than And, so Curtain = 5 (binary
            ' 101) gives key suffix 1 for rows 0 and 2 and 0 for the rest.
            dg_table(i - 1, 1) = Language("PPE_Combo_Yes_No" & (nat_curt.Curtain >> (i - 1) And 1))
        Next i
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 1 Then : Me.UpdateStructVer1(dg_table, dg_display) : End If
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        Dim i As Integer
        Dim value As UInt16
        For i = 0 To m_intTableTotalRows - 1
            ' Each row's display value is weighted by 2^i and summed, so rows 0 and 2 set to 1
            ' give 1 + 4 = 5, reversing the bit split in UpdateDataGridVer1. Twelve rows give at
            ' most 4095, which fits UInt16.
            value += dg_display.Item(i, 1) * (2 ^ i)
        Next i
        nat_curt.Curtain = value
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        ' Both branches are empty, so edits to this table are never range-checked for any version.
        If Me.Table_Version = 1 Then
        Else
        End If
    End Sub
End Class
