' Maps the foggers settings (minimum and maximum level, temperature and humidity hysteresis)
' between the foggers structure and a four-row, two-column grid, for table version 4 only.
' CopyData moves the fields through conv_buf. ConvertDataFromStructureToDataTable fills the grid
' and refreshes help_array, ValueValidation checks each edit, and UpdateStruct writes the grid
' back. help_array holds the last accepted value of each cell: a bad edit is replaced from it and
' a good one is stored into it. Validation also stops the maximum level from falling below the
' minimum level.
Imports DalnoMex
Imports SolnoLio
Public Class Sys_Foggers
    Inherits cTable

    'system-foggers
    Public foggers As Sys_Foggers_Struct

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 107
        _ShowColumnsHeader = False
        m_strTableName = ""
    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Any version other than 4 copies nothing.
        If Table_Version = 4 Then CopyDataVer4(data_direction)
    End Sub

    ''' <summary>
    ''' Buffer order is min level, max level, temperature hysteresis, humidity hysteresis, which
    ''' differs from the grid order. The same calls serve both directions.
    ''' </summary>
    Private Sub CopyDataVer4(ByVal data_direction As DataDirection)
        Dim num_elements As Int32 = 1
        Utilities.ElementConverterA(conv_buf, foggers.FoggMinLevel, data_direction, num_elements)
        Utilities.ElementConverterA(conv_buf, foggers.FoggMaxLevel, data_direction, num_elements)
        Utilities.ElementConverterA(conv_buf, foggers.Foog_Temp_Hyst, data_direction, num_elements)
        Utilities.ElementConverterA(conv_buf, foggers.Foog_Hum_Hyst, data_direction, num_elements)
    End Sub

    ''' <summary>
    ''' Versions other than 4 return False and the grid is not configured.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim bRet As Boolean
        If Table_Version = 4 Then
            bRet = DisplayDataGridVer4(dg_display)
        Else
            Return (bRet)
        End If
        Return (bRet)
    End Function
    ''' <summary>
    ''' Rows 0 and 1, the two hysteresis values, show one decimal; the level rows get no format
    ''' here.
    ''' </summary>
    Private Function DisplayDataGridVer4(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.CellFormat(0, 1) = "{0:0.0}"
        dg_display.CellFormat(1, 1) = "{0:0.0}"
        Return (True)
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Always four rows, whatever the vent mode; the label loop in UpdateDataGridVer4 depends
        ' on this count.
        If Table_Version = 4 Then
            m_intTableTotalColumns = 2
            m_intTableTotalRows = 4
        End If
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 4 Then
            UpdateDataGridVer4(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer4(ByRef dg_table As datagridTable)
        For i As Int32 = 0 To m_intTableTotalRows - 1
            ' Labels use PP_Set_Points56 to 59 for rows 0 to 3, since i + 56 is added before the
            ' concatenation.
            dg_table(i, 0) = Language("PP_Set_Points" & i + 56)
        Next
        ' Temperature hysteresis is shown through DiffToView and written back through
        ' DiffToTransmit in UpdateStructVer4.
        dg_table(0, 1) = DiffToView(foggers.Foog_Temp_Hyst)
        dg_table(1, 1) = foggers.Foog_Hum_Hyst
        dg_table(2, 1) = foggers.FoggMinLevel
        dg_table(3, 1) = foggers.FoggMaxLevel
        UpdateHelpArray(dg_table)
    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 4 Then UpdateStructVer4(dg_table, dg_display)
    End Sub
    ''' <summary>
    ''' Row indexes must match UpdateDataGridVer4: 0 is temperature hysteresis, 1 humidity
    ''' hysteresis, 2 minimum level and 3 maximum level.
    ''' </summary>
    Private Sub UpdateStructVer4(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        foggers.Foog_Temp_Hyst = DiffToTransmit(dg_table.Item(0, 1))
        foggers.Foog_Hum_Hyst = dg_table.Item(1, 1)
        foggers.FoggMinLevel = dg_table.Item(2, 1)
        foggers.FoggMaxLevel = dg_table.Item(3, 1)
    End Sub


    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 4 Then
            ValueValidationVer4(row_num, col_num, dg_table)
        Else
            Return
        End If
    End Sub

    Private Sub ValueValidationVer4(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_val As Object = 0
        Dim max_val As Object = 0
        Dim cell_value As Object = dg_table(row_num, col_num)
        ' Input that is empty, fails CheckMinus or is not numeric is replaced by the last accepted
        ' value without any message.
        If cell_value.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        ElseIf Not Utilities.CheckMinus(cell_value) Or Not IsNumeric(cell_value) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            Select Case row_num
                Case 0
                    ' The temperature limits go through DiffToView, so they are compared in the
                    ' same unit the grid shows.
                    min_val = DiffToView(0.2)
                    max_val = DiffToView(10)
                Case 1
                    max_val = 10 : min_val = 1
                Case 2
                    max_val = 30 : min_val = 1
                    ' The minimum level row runs its own range check and leaves before the shared
                    ' check below.
                    If Utilities.CheckMinMaxValue(cell_value, min_val, max_val) Then
                        ' Raising the minimum above the maximum pulls the maximum up to match. For
                        ' example, minimum 12 with maximum 10 sets row 3 to 12 and stores 12 for
                        ' both rows in help_array.
                        If Val(cell_value) > Val(dg_table(row_num + 1, col_num)) Then
                            dg_table(row_num + 1, col_num) = cell_value
                            help_array(row_num, col_num) = cell_value
                            help_array(row_num + 1, col_num) = cell_value
                            Exit Sub
                        Else
                            help_array(row_num, col_num) = cell_value
                            Return
                        End If
                    Else
                        Utilities.ShowMinMaxMsg(Language("PP_Message5"), min_val, max_val)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                        Exit Sub
                    End If
                Case 3
                    ' The maximum level's lower limit is the current minimum in row 2. For
                    ' example, with minimum 12, entering 8 shows the message with limits 12 and 30
                    ' and restores the old maximum.
                    min_val = dg_table(row_num - 1, 1) : max_val = 30
            End Select
            ' Rows 0, 1 and 3 share this check; on failure the message shows the limits and the
            ' cell is restored from help_array.
            If Not Utilities.CheckMinMaxValue(cell_value, min_val, max_val) Then
                Utilities.ShowMinMaxMsg(Language("PP_Message5"), min_val, max_val)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
            Else
                help_array(row_num, col_num) = cell_value
            End If
        End If
    End Sub

End Class
