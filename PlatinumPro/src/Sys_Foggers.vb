' Presents fogger settings as a two-column grid whose layout follows Table_Version: version 1 uses
' m_structFoggers and four rows, and version 2 uses m_structFoggers_New and six rows, adding a
' rotation choice and a difference. CopyData, SetRowsAndColsNum, the grid fill and UpdateStruct
' each switch on Table_Version, so the version must stay the same from buffer read through grid
' fill to write-back. Any other version makes these switches do nothing. Validation is one rule
' set for both versions and keeps rows 2 and 3, the minimum and maximum level, in order.
Imports DalnoMex.Utilities

Public Class Sys_Foggers
    Inherits cPlatinumProTable


    ''' <summary>
    ''' Only the structure matching Table_Version is read or written.
    ''' </summary>
    Public m_structFoggers As Ralsator.Sys_Foggers_Struct
    Public m_structFoggers_New As Sys_Foggers_Struct_Ver2

    Public Sub New()

        m_intTableCommandID = 107
        enable_send_to = True
        _ShowColumnsHeader = False
        m_strTableName = ""
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Select Case Table_Version
            Case 1
                CopyDataVerVer1(data_direction)
            Case 2
                CopyDataVerVer2(data_direction)
        End Select

    End Sub

    ''' <summary>
    ''' Version 1 buffer order puts the levels first, then the hysteresis values, unlike the grid
    ''' rows.
    ''' </summary>
    Private Sub CopyDataVerVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer = 1
        ElementConverterA(conv_buf, m_structFoggers.FoggMinLevel, data_direction, index)
        ElementConverterA(conv_buf, m_structFoggers.FoggMaxLevel, data_direction, index)

        'structure and table compatible
        ElementConverterA(conv_buf, m_structFoggers.Foog_Temp_Hyst, data_direction, index)
        ElementConverterA(conv_buf, m_structFoggers.Foog_Hum_Hyst, data_direction, index)
    End Sub

    ''' <summary>
    ''' Version 2 order differs again and ends with one byte held in a local, so the position moves
    ''' past it; a read discards that byte and a write sends the local's default of 0.
    ''' </summary>
    Private Sub CopyDataVerVer2(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer = 1
        'structure and table compatible

        Dim byte_not_used As Byte

        ElementConverterA(conv_buf, m_structFoggers_New.Foog_Temp_Hyst, data_direction, index)
        ElementConverterA(conv_buf, m_structFoggers_New.Foog_Hum_Hyst, data_direction, index)
        ElementConverterA(conv_buf, m_structFoggers_New.Fogg_Diff, data_direction, index)

        ElementConverterA(conv_buf, m_structFoggers_New.FoggMinLevel, data_direction, index)
        ElementConverterA(conv_buf, m_structFoggers_New.FoggMaxLevel, data_direction, index)
        ElementConverterA(conv_buf, m_structFoggers_New.EnableRotation, data_direction, index)
        ElementConverterA(conv_buf, byte_not_used, data_direction, index)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Return DisplayDataGridVer(dg_display)
    End Function

    Private Function DisplayDataGridVer(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        ' Column 0 holds labels and is locked; the temperature hysteresis shows one decimal, and
        ' the humidity hysteresis and both levels show whole numbers.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        dg_display.CellFormat(0, 1) = "{0:0.0}"
        dg_display.CellFormat(1, 1) = "{0:0}"
        dg_display.CellFormat(2, 1) = "{0:0}"
        dg_display.CellFormat(3, 1) = "{0:0}"

        Select Case Table_Version
            Case 1
            Case 2
                ' Version 2 makes row 4 a combo listing PP_Yes_No0 then PP_Yes_No1, so list
                ' position matches the stored EnableRotation value; row 5, the difference, gets
                ' one decimal.
                dg_display.CellPresentation(4, 1) = New DataGridViewComboBoxCell()

                dg_display.ComboCellList(4, 1).Add(Language.Item("PP_Yes_No0"))
                dg_display.ComboCellList(4, 1).Add(Language.Item("PP_Yes_No1"))

                dg_display.CellFormat(5, 1) = "{0:0.0}"
        End Select

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 2

        ' Version 1 has rows 0 to 3 only, so rows 4 and 5 of the shared validation never come up
        ' for it.
        Select Case Table_Version
            Case 1
                m_intTableTotalRows = 4
            Case 2
                m_intTableTotalRows = 6
        End Select


    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)


        Select Case Table_Version
            Case 1
                UpdateDataGridVer1(dg_table)

            Case 2
                UpdateDataGridVer2(dg_table)


        End Select
    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)

        For row_num As Integer = 0 To m_intTableTotalRows - 1
            ' Label keys run from PP_Set_Points56 for row 0 to PP_Set_Points59 for row 3.
            dg_table.Cell(row_num, 0) = Language.Item("PP_Set_Points" & row_num + 56)
        Next
        dg_table.Cell(0, 1) = DiffToView(m_structFoggers.Foog_Temp_Hyst)
        dg_table.Cell(1, 1) = m_structFoggers.Foog_Hum_Hyst
        dg_table.Cell(2, 1) = m_structFoggers.FoggMinLevel
        dg_table.Cell(3, 1) = m_structFoggers.FoggMaxLevel

        UpdateHelpArray(dg_table)
    End Sub
    Private Sub UpdateDataGridVer2(ByRef dg_table As DalnoMex.datagridTable)

        For row_num As Integer = 0 To m_intTableTotalRows - 3
            dg_table.Cell(row_num, 0) = Language.Item("PP_Set_Points" & row_num + 56)
        Next

        ' The per-field keys replace the labels just written for rows 0 to 3 and add labels for
        ' rows 4 and 5.
        dg_table.Cell(0, 0) = Language.Item("Sys_Foggers_Struct.Foog_Temp_Hyst")
        dg_table.Cell(1, 0) = Language.Item("Sys_Foggers_Struct.Foog_Hum_Hyst")
        dg_table.Cell(2, 0) = Language.Item("Sys_Foggers_Struct.FoggMinLevel")
        dg_table.Cell(3, 0) = Language.Item("Sys_Foggers_Struct.FoggMaxLevel")
        dg_table.Cell(4, 0) = Language.Item("Sys_Foggers_Struct.EnableRotation")
        dg_table.Cell(5, 0) = Language.Item("Sys_Foggers_Struct.Fogg_Diff")

        dg_table.Cell(0, 1) = DiffToView(m_structFoggers_New.Foog_Temp_Hyst)
        dg_table.Cell(1, 1) = m_structFoggers_New.Foog_Hum_Hyst
        dg_table.Cell(2, 1) = m_structFoggers_New.FoggMinLevel
        dg_table.Cell(3, 1) = m_structFoggers_New.FoggMaxLevel
        ' The flag is appended to the key, so a value of 1 gives PP_Yes_No1, the second combo
        ' item.
        dg_table.Cell(4, 1) = Language.Item("PP_Yes_No" & m_structFoggers_New.EnableRotation)
        dg_table.Cell(5, 1) = DiffToView(m_structFoggers_New.Fogg_Diff)

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        ' Both versions reverse their grid fill row for row, and only the difference rows pass
        ' through DiffToTransmit.
        Select Case Table_Version
            Case 1
                UpdateStructVer1(dg_table, dg_display)

            Case 2
                UpdateStructVer2(dg_table, dg_display)
        End Select
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        m_structFoggers.Foog_Temp_Hyst = DiffToTransmit(dg_table.Cell(0, 1))
        m_structFoggers.Foog_Hum_Hyst = dg_table.Cell(1, 1)
        m_structFoggers.FoggMinLevel = dg_table.Cell(2, 1)
        m_structFoggers.FoggMaxLevel = dg_table.Cell(3, 1)

    End Sub

    Private Sub UpdateStructVer2(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        m_structFoggers_New.Foog_Temp_Hyst = DiffToTransmit(dg_table.Cell(0, 1))
        m_structFoggers_New.Foog_Hum_Hyst = dg_table.Cell(1, 1)
        m_structFoggers_New.FoggMinLevel = dg_table.Cell(2, 1)
        m_structFoggers_New.FoggMaxLevel = dg_table.Cell(3, 1)
        ' EnableRotation is read from the display at the combo row, while every other value comes
        ' from dg_table.
        m_structFoggers_New.EnableRotation = dg_display.Item(4, 1)
        m_structFoggers_New.Fogg_Diff = DiffToTransmit(dg_table.Cell(5, 1))
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        ValueValidationVer(row_num, col_num, dg_table)

    End Sub


    Private Sub ValueValidationVer(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim min As Object = 0
        Dim max As Object = 0

        Dim cell_value As Object = dg_table.Cell(row_num, col_num)

        ' Row 4, the rotation combo, skips all checks, returning even before the empty-value test.
        If row_num = 4 Then
            Return
        End If


        ' Empty, non-numeric or CheckMinus-rejected input reverts silently to help_array, the last
        ' accepted value.
        If cell_value.ToString = "" Then
            dg_table.Cell(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If


        If CheckMinus(cell_value) = False Or IsNumeric(cell_value) = False Then
            dg_table.Cell(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        Select Case row_num

            ' Row 0 allows DiffToView(0.2) to DiffToView(10); row 1 allows 1 to 10.
            Case 0
                min = DiffToView(0.2)
                max = DiffToView(10)

            Case 1
                max = 10
                min = 1

            ' The minimum level, 1 to 30, is finished here: if it exceeds row 3's maximum, the
            ' maximum is raised to it and both fallbacks are updated, so a minimum of 25 over a
            ' maximum of 20 leaves both cells at 25.
            Case 2
                max = 30
                min = 1

                If CheckMinMaxValue(cell_value, min, max) = True Then
                    If Val(cell_value) > Val(dg_table.Cell(row_num + 1, col_num)) Then
                        dg_table.Cell(row_num + 1, col_num) = cell_value
                        help_array(row_num, col_num) = cell_value
                        help_array(row_num + 1, col_num) = cell_value
                    Else
                        help_array(row_num, col_num) = cell_value
                    End If
                Else
                    ShowMinMaxMsg(Language.Item("PP_Message5"), min, max)
                    dg_table.Cell(row_num, col_num) = help_array(row_num, col_num)

                End If
                Exit Sub

            Case 3
                ' The maximum's lower limit is the current minimum in row 2, so with a minimum of
                ' 12 a maximum of 10 is rejected, keeping the pair ordered through edits.
                min = dg_table.Cell(row_num - 1, 1)
                max = 30
            ' Row 5 allows DiffToView(0) to DiffToView(20).
            Case 5
                min = DiffToView(0.0)
                max = DiffToView(2 * 10)

        End Select

        ' Rows 0, 1, 3 and 5 end here; accepted input becomes the new fallback, and rejected input
        ' shows the limits and reverts.
        If CheckMinMaxValue(cell_value, min, max) = True Then
            help_array(row_num, col_num) = cell_value
        Else
            ShowMinMaxMsg(Language.Item("PP_Message5"), min, max)
            dg_table.Cell(row_num, col_num) = help_array(row_num, col_num)

        End If

    End Sub

End Class
