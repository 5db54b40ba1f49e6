' Keeps the fogger settings record in step with a byte buffer and a four-row grid, and acts only
' when Table_Version is 1. CopyData converts the four fields through conv_buf, the grid is filled
' with labels and values on load, each edit is range-checked, and UpdateStruct copies the grid
' back into the record. Validation links rows 2 and 3 so the minimum level never ends above the
' maximum level.
Imports DalnoMex
Imports SolnoLio
Imports SolnoLio.cTable

Public Class Sys_Foggers
    Inherits cTable

    Private foggers As Sys_Foggers_Struct

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 107
        _ShowColumnsHeader = False
        m_strTableName = ""
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        'Memory copy which handles BigEndian conversion
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        ' The buffer order is minimum level, maximum level, temperature hysteresis, then humidity
        ' hysteresis, which differs from the grid row order. The order of these calls sets it,
        ' because they share idx.
        Dim idx As Int32 = 1
        Dim tmp As Object

        tmp = foggers.FoggMinLevel
        Utilities.ElementConverter(conv_buf, tmp, data_direction, idx, IsBigEndian)
        foggers.FoggMinLevel = tmp

        tmp = foggers.FoggMaxLevel
        Utilities.ElementConverter(conv_buf, tmp, data_direction, idx, IsBigEndian)
        foggers.FoggMaxLevel = tmp

        tmp = foggers.Foog_Temp_Hyst
        Utilities.ElementConverter(conv_buf, tmp, data_direction, idx, IsBigEndian)
        foggers.Foog_Temp_Hyst = tmp

        tmp = foggers.Foog_Hum_Hyst
        Utilities.ElementConverter(conv_buf, tmp, data_direction, idx, IsBigEndian)
        foggers.Foog_Hum_Hyst = tmp

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else
        End If

    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        dg_display.CellFormat(0, 1) = "{0:0.0}"
        dg_display.CellFormat(1, 1) = "{0:0.0}"
        dg_display.CellFormat(2, 1) = "{0:0}"
        dg_display.CellFormat(3, 1) = "{0:0}"

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            m_intTableTotalColumns = 2
            m_intTableTotalRows = 4
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim i As Int32

        For i = 0 To m_intTableTotalRows - 1
            ' The + is evaluated before &, so the labels come from PPE_Set_Point67 through
            ' PPE_Set_Point70.
            dg_table.Data(i, 0) = Language("PPE_Set_Point" & i + 67)
        Next i

        dg_table.Data(0, 1) = DiffToView(foggers.Foog_Temp_Hyst)   ' Value of temperature, need to view the negative sign
        dg_table.Data(1, 1) = foggers.Foog_Hum_Hyst
        dg_table.Data(2, 1) = foggers.FoggMinLevel
        dg_table.Data(3, 1) = foggers.FoggMaxLevel

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        ' This must mirror UpdateDataGridVer1. Row 0 is temperature hysteresis, sent back through
        ' DiffToTransmit; row 1 is humidity hysteresis; row 2 is the minimum level; row 3 is the
        ' maximum level.
        foggers.Foog_Temp_Hyst = DiffToTransmit(dg_table.Data(0, 1))
        foggers.Foog_Hum_Hyst = dg_table.Data(1, 1)
        foggers.FoggMinLevel = dg_table.Data(2, 1)
        foggers.FoggMaxLevel = dg_table.Data(3, 1)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Int32, ByVal col_num As Int32, ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub

    Private Sub ValueValidationVer1(ByVal row_num As Int32, ByVal col_num As Int32, ByRef dg_table As datagridTable)
        Dim min_value As Object = 0
        Dim max_value As Object = 0
        Dim val As Object
        Dim rt As Boolean


        val = dg_table.Data(row_num, col_num)

        'Look for change
        If val.ToString = "" Then
            ' An emptied cell counts as no change, and the last accepted value is put back.
            dg_table.Data(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        'Minus?
        If CheckMinus(val) = False Or IsNumeric(val) = False Then
            ' Input that fails CheckMinus or is not numeric is reverted with no message.
            dg_table.Data(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        Select Case row_num
            Case 0
                ' The temperature hysteresis limits, 0.2 to 10 in stored units, go through
                ' DiffToView so they match the displayed value.
                min_value = DiffToView(0.2F)
                max_value = DiffToView(10.0F)

            Case 1
                max_value = 10
                min_value = 1

            Case 2
                max_value = 30
                min_value = 1

                ' Row 2 is fully handled inside this case and always exits here, so the shared
                ' check after the Select never runs for it.
                rt = CheckMinMaxValue(val, min_value, max_value)

                If rt Then
                    ' Raising the minimum above the current maximum lifts the maximum with it. For
                    ' example, with the maximum at 10, entering 15 sets both rows to 15 and
                    ' records both as accepted.
                    If Val(val) > Val(dg_table.Data(row_num + 1, col_num)) Then
                        dg_table.Data(row_num + 1, col_num) = val
                        help_array(row_num, col_num) = val
                        help_array(row_num + 1, col_num) = val
                        Exit Sub
                    End If
                    help_array(row_num, col_num) = val
                    Exit Sub
                End If

                ' This is reached only when the minimum is outside 1 to 30.
                ShowMinMaxMsg(Language("PPE_Message3"), min_value, max_value)
                dg_table.Data(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub

            Case 3
                ' The maximum may not fall below the minimum now in row 2. With a minimum of 12,
                ' the allowed range is 12 to 30.
                min_value = dg_table.Data(row_num - 1, 1)
                max_value = 30
        End Select

        rt = CheckMinMaxValue(val, min_value, max_value)

        If rt = False Then
            ShowMinMaxMsg(Language("PPE_Message3"), min_value, max_value)
            dg_table.Data(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = val
        End If

    End Sub
End Class
