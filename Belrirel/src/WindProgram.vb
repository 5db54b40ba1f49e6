' Edits an eight-entry wind program, for table version 1 only; each entry holds a wind speed and
' four percentage limits. CopyData walks conv_buf one structure at a time.
' ConvertDataFromStructureToDataTable lays the entries out as eight rows whose first three columns
' are fixed labels and whose last five are the values, and UpdateStruct reads those five columns
' back. help_array is filled by UpdateHelpArray when the grid is built and updated on each
' accepted edit. It is the fallback ValueValidation restores when a cell is empty, non-numeric or
' out of range.
Imports DalnoMex
Imports SolnoLio

Public Class WindProgram
    Inherits cTable

    ''' <summary>
    ''' The entry count. SetRowsAndColsNum uses the same 8 as its row count, and grid rows index
    ''' this array directly.
    ''' </summary>
    Dim ARRAY_SIZE As Short = 8

    ''' <summary>
    ''' VB array bounds are upper indices, so ARRAY_SIZE - 1 gives indices 0 to 7.
    ''' </summary>
    Dim wind_prog(ARRAY_SIZE - 1) As WindProgram_Struct


    Public Sub New()

        'Menu Number and Export Page (not in use)
        m_intTableCommandID = 38

        For Index As Integer = 0 To ARRAY_SIZE - 1
            ' Each structure is initialized before CopyDataVer1 or the grid code touches its max
            ' elements.
            wind_prog(Index).Initialize()
        Next

        m_strTableName = "Menu_1_7P"

        Me.enable_send_to = True

    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        If (Me.Table_Version = 1) Then

            CopyDataVer1(data_direction)

        End If

    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)

        Dim element_index As Integer = 1
        Dim struct_index As Integer = 0
        ' The length of one structure is the loop stride, so the number of passes is the total
        ' data size divided by it, rounded up. For example, a total of 48 with a stride of 6 gives
        ' starts 1, 7, ..., 43: eight passes filling entries 0 to 7.
        Dim byte_size As Integer = Len(wind_prog(0))
        Dim start_index As Integer

        ' start_index only counts passes. element_index is never changed in this method, so the
        ' position in conv_buf advances only through ElementConverter.
        For start_index = 1 To m_intTotalTableDataSize Step byte_size

            ' Within each entry the buffer order is Speed, then max(0) to max(3).
            Utilities.ElementConverter(conv_buf, wind_prog(struct_index).Speed, data_direction, element_index, IsBigEndian)
            Utilities.ElementConverter(conv_buf, wind_prog(struct_index).max(0), data_direction, element_index, IsBigEndian)
            Utilities.ElementConverter(conv_buf, wind_prog(struct_index).max(1), data_direction, element_index, IsBigEndian)
            Utilities.ElementConverter(conv_buf, wind_prog(struct_index).max(2), data_direction, element_index, IsBigEndian)
            Utilities.ElementConverter(conv_buf, wind_prog(struct_index).max(3), data_direction, element_index, IsBigEndian)

            struct_index += 1

        Next

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        If (Me.Table_Version = 1) Then

            Return DisplayDataGridVer1(dg_display)

        End If

    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        ' Headers come from keys PPE_Wind_Rain_Program0 to 7, one per column.
        For c As Integer = 0 To (m_intTableTotalColumns - 1)

            dg_display.TheDataGrid.Columns(c).HeaderText = Language.Item("PPE_Wind_Rain_Program" & c).ToString()
            dg_display.ColumnAlignment(c) = DataGridViewContentAlignment.MiddleCenter

        Next

        ' Speed is shown with one decimal and the four limits as whole numbers.
        dg_display.ColumnFormat(3) = "{0:0.0}"
        dg_display.ColumnFormat(4) = "{0:0}"
        dg_display.ColumnFormat(5) = "{0:0}"
        dg_display.ColumnFormat(6) = "{0:0}"
        dg_display.ColumnFormat(7) = "{0:0}"

        ' Columns 0 to 2 are generated labels, so only columns 3 to 7 are editable. The wider
        ' divider after column 2 separates the two groups.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(1).ReadOnly = True
        dg_display.TheDataGrid.Columns(2).ReadOnly = True
        dg_display.TheDataGrid.Columns(2).DividerWidth = 3

        Return True

    End Function


    Public Overrides Sub SetRowsAndColsNum()

        If (Me.Table_Version = 1) Then

            m_intTableTotalColumns = 8
            m_intTableTotalRows = 8

        End If

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If (Me.Table_Version = 1) Then

            UpdateDataGridVer1(dg_table)

        End If

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)

        ' The three label columns spell each row index in binary: column 0 is r \ 4, column 1 is
        ' (r \ 2) Mod 2 and column 2 is r Mod 2. So row 5 (binary 101) reads Yes_No1, Yes_No0,
        ' Low_High1.
        For r As Integer = 0 To m_intTableTotalRows - 1
            Select Case (r)
                Case 0
                    dg_table(r, 0) = Language.Item("PPE_Combo_Yes_No0")
                    dg_table(r, 1) = Language.Item("PPE_Combo_Yes_No0")
                    dg_table(r, 2) = Language.Item("PPE_Low_High0")
                Case 1
                    dg_table(r, 0) = Language.Item("PPE_Combo_Yes_No0")
                    dg_table(r, 1) = Language.Item("PPE_Combo_Yes_No0")
                    dg_table(r, 2) = Language.Item("PPE_Low_High1")
                Case 2
                    dg_table(r, 0) = Language.Item("PPE_Combo_Yes_No0")
                    dg_table(r, 1) = Language.Item("PPE_Combo_Yes_No1")
                    dg_table(r, 2) = Language.Item("PPE_Low_High0")
                Case 3
                    dg_table(r, 0) = Language.Item("PPE_Combo_Yes_No0")
                    dg_table(r, 1) = Language.Item("PPE_Combo_Yes_No1")
                    dg_table(r, 2) = Language.Item("PPE_Low_High1")
                Case 4
                    dg_table(r, 0) = Language.Item("PPE_Combo_Yes_No1")
                    dg_table(r, 1) = Language.Item("PPE_Combo_Yes_No0")
                    dg_table(r, 2) = Language.Item("PPE_Low_High0")
                Case 5
                    dg_table(r, 0) = Language.Item("PPE_Combo_Yes_No1")
                    dg_table(r, 1) = Language.Item("PPE_Combo_Yes_No0")
                    dg_table(r, 2) = Language.Item("PPE_Low_High1")
                Case 6
                    dg_table(r, 0) = Language.Item("PPE_Combo_Yes_No1")
                    dg_table(r, 1) = Language.Item("PPE_Combo_Yes_No1")
                    dg_table(r, 2) = Language.Item("PPE_Low_High0")
                Case 7
                    dg_table(r, 0) = Language.Item("PPE_Combo_Yes_No1")
                    dg_table(r, 1) = Language.Item("PPE_Combo_Yes_No1")
                    dg_table(r, 2) = Language.Item("PPE_Low_High1")
            End Select
        Next


        For r As Integer = 0 To m_intTableTotalRows - 1

            ' Row r shows wind_prog(r), and the speed passes through WindSpeedView before display.
            dg_table(r, 3) = Me.WindSpeedView(wind_prog(r).Speed)
            dg_table(r, 4) = wind_prog(r).max(0)
            dg_table(r, 5) = wind_prog(r).max(1)
            dg_table(r, 6) = wind_prog(r).max(2)
            dg_table(r, 7) = wind_prog(r).max(3)

        Next

        ' Snapshot of the freshly filled grid, which ValueValidationVer1 uses as the value to
        ' restore.
        UpdateHelpArray(dg_table)

    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If (Me.Table_Version = 1) Then

            UpdateStructVer1(dg_table, dg_display)

        End If

    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        ' Only columns 3 to 7 are read back. The speed goes through WindSpeedTransmit, the
        ' counterpart of WindSpeedView above, and the limits are assigned from the cell objects
        ' with runtime conversion.
        For r As Integer = 0 To m_intTableTotalRows - 1

            wind_prog(r).Speed = Me.WindSpeedTransmit(dg_table(r, 3))
            wind_prog(r).max(0) = dg_table(r, 4)
            wind_prog(r).max(1) = dg_table(r, 5)
            wind_prog(r).max(2) = dg_table(r, 6)
            wind_prog(r).max(3) = dg_table(r, 7)

        Next

    End Sub


    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        If (Me.Table_Version = 1) Then

            ValueValidationVer1(row_num, col_num, dg_table)

        End If

    End Sub

    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim checkMinVal As Object = 0
        Dim checkMaxVal As Object = 0

        ' An empty cell is not treated as an error: it reverts to the last accepted value without
        ' a message.
        If (dg_table(row_num, col_num).ToString() = "") Then

            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub

        ElseIf (Utilities.CheckMinus(dg_table(row_num, col_num)) = False) Or (IsNumeric(dg_table(row_num, col_num)) = False) Then

            ' Text that fails CheckMinus or IsNumeric is also reverted silently.
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub

        End If

        ' checkMinVal and checkMaxVal stay 0 for columns 0 to 2, which are read-only.
        Select Case col_num
            Case 3      'Wind Speed
                ' Rows pair up as 0-1, 2-3, 4-5 and 6-7. The even row holds the lower speed of its
                ' pair and may range from WindSpeedView(0) up to its partner; the odd row ranges
                ' from its partner up to WindSpeedView(99.9). For example, row 2 must not exceed
                ' row 3, and row 3 must not fall below row 2.
                Select Case row_num
                    Case 0, 2, 4, 6 'One Line
                        checkMinVal = Me.WindSpeedView(0)
                        checkMaxVal = dg_table(row_num + 1, col_num)
                    Case 1, 3, 5, 7
                        checkMinVal = dg_table(row_num - 1, col_num)
                        checkMaxVal = Me.WindSpeedView(99.9)
                End Select
            ' The four limits are percentages from 0 to 100.
            Case 4, 5, 6, 7 'Wind Rain Proof Program
                checkMinVal = 0
                checkMaxVal = 100
        End Select

        ' An out-of-range value shows the bounds in PPE_Message3 and reverts. An accepted value
        ' becomes the new fallback in help_array.
        If (Utilities.CheckMinMaxValue(dg_table(row_num, col_num), checkMinVal, checkMaxVal) = False) Then

            Utilities.ShowMinMaxMsg(CType(Language.Item("PPE_Message3"), String), checkMinVal, checkMaxVal)
            dg_table(row_num, col_num) = help_array(row_num, col_num)

        Else

            help_array(row_num, col_num) = dg_table(row_num, col_num)

        End If

    End Sub

End Class
