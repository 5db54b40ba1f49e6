' Maps the cool pad settings between the cool_pad structure and a two-column grid of labels and
' values, using the table version 4 or version 5 layout chosen by Table_Version. CopyData moves
' the fields through conv_buf in a fixed order. SetRowsAndColsNum sizes the grid,
' ConvertDataFromStructureToDataTable fills it, ValueValidation checks each edited value cell
' against help_array, and UpdateStruct writes the grid back into cool_pad. The grid rows are in a
' different order from the buffer fields, so each row index is tied to one field in both the fill
' and the write-back. The minimum level row appears only when the vent mode is Negative.
Imports DalnoMex
Imports SolnoLio
Partial Public Class Sys_CoolPad
    Inherits cPlatinumTable

    'system-CoolPad
    Public cool_pad As Sys_CoolPad_Struct

    Public Sub New()
        MyBase.New()

        ' Each table class in this document sets its own command ID here: 106 here, 107 for
        ' foggers and 108 for humidity.
        m_intTableCommandID = 106
        _ShowColumnsHeader = False
        m_strTableName = ""
    End Sub


    ''' <summary>
    ''' Versions other than 4 and 5 copy nothing, so conv_buf and cool_pad stay as they were.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        If Table_Version = 4 Then
            CopyDataVer4(data_direction)
        ElseIf Table_Version = 5 Then
            CopyDataVer5(data_direction)
        End If
    End Sub



    ''' <summary>
    ''' The call order sets the layout in conv_buf: flush duration, min level, flush time,
    ''' temperature hysteresis, humidity hysteresis, one element each. The same calls serve both
    ''' directions, so reading and writing see the same order, and reordering them changes the
    ''' layout.
    ''' </summary>
    Private Sub CopyDataVer4(ByVal data_direction As DataDirection)
        Dim num_elements As Int32 = 1
        Utilities.ElementConverterA(conv_buf, cool_pad.Cool_Flush_Duration, data_direction, num_elements)
        Utilities.ElementConverterA(conv_buf, cool_pad.Cool_Min_Level, data_direction, num_elements)
        Utilities.ElementConverterA(conv_buf, cool_pad.Cool_Flush_Time, data_direction, num_elements)
        Utilities.ElementConverterA(conv_buf, cool_pad.Cool_Temp_Hyst, data_direction, num_elements)
        Utilities.ElementConverterA(conv_buf, cool_pad.Cool_Hum_Hyst, data_direction, num_elements)
    End Sub
    ''' <summary>
    ''' Uses the same order as version 4 with Cool_PadDiff appended, so the first five fields sit
    ''' where version 4 puts them. Cool_Min_Level is copied in both vent modes, even though the grid
    ''' shows it only in Negative mode.
    ''' </summary>
    Private Sub CopyDataVer5(ByVal data_direction As DataDirection)
        Dim num_elements As Int32 = 1
        Utilities.ElementConverterA(conv_buf, cool_pad.Cool_Flush_Duration, data_direction, num_elements)
        Utilities.ElementConverterA(conv_buf, cool_pad.Cool_Min_Level, data_direction, num_elements)
        Utilities.ElementConverterA(conv_buf, cool_pad.Cool_Flush_Time, data_direction, num_elements)
        Utilities.ElementConverterA(conv_buf, cool_pad.Cool_Temp_Hyst, data_direction, num_elements)
        Utilities.ElementConverterA(conv_buf, cool_pad.Cool_Hum_Hyst, data_direction, num_elements)
        Utilities.ElementConverterA(conv_buf, cool_pad.Cool_PadDiff, data_direction, num_elements)
    End Sub

    ''' <summary>
    ''' For any other version, bRet keeps its default of False, so the caller gets False and the
    ''' grid is not configured.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim bRet As Boolean
        If Table_Version = 4 Then
            bRet = DisplayDataGridVer4(dg_display)
        ElseIf Table_Version = 5 Then
            bRet = DisplayDataGridVer5(dg_display)
        Else

        End If
        Return (bRet)
    End Function
    ''' <summary>
    ''' Column 0 holds the labels and is read-only. Rows 0 and 1, the two hysteresis values, show
    ''' one decimal, so 2 appears as 2.0.
    ''' </summary>
    Private Function DisplayDataGridVer4(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.CellFormat(0, 1) = "{0:0.0}"
        dg_display.CellFormat(1, 1) = "{0:0.0}"
        Return (True)
    End Function
    ''' <summary>
    ''' Adds one-decimal formatting for row 4, which holds the pad difference in version 5.
    ''' </summary>
    Private Function DisplayDataGridVer5(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.CellFormat(0, 1) = "{0:0.0}"
        dg_display.CellFormat(1, 1) = "{0:0.0}"
        dg_display.CellFormat(4, 1) = "{0:0.0}"
        Return (True)
    End Function

    ''' <summary>
    ''' The label loops in UpdateDataGridVer4 and UpdateDataGridVer5 run to m_intTableTotalRows - 1,
    ''' so the count must be set before the grid is filled. The extra row in Negative mode is the
    ''' minimum level; for example, version 5 in Negative mode gets 6 rows, numbered 0 to 5.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 4 Then
            If m_enumVentMode = DalnoMex.VentMode.Negative Then
                m_intTableTotalRows = 5
            Else
                m_intTableTotalRows = 4
            End If
            m_intTableTotalColumns = 2
        ElseIf Table_Version = 5 Then
            If m_enumVentMode = DalnoMex.VentMode.Negative Then
                m_intTableTotalRows = 6
            Else
                m_intTableTotalRows = 5
            End If
            m_intTableTotalColumns = 2

        End If
    End Sub


    ''' <summary>
    ''' After the version-specific fill, help_array is refreshed so that it matches the values just
    ''' loaded.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 4 Then
            UpdateDataGridVer4(dg_table)
        ElseIf Table_Version = 5 Then
            UpdateDataGridVer5(dg_table)
        End If
        UpdateHelpArray(dg_table)
    End Sub

    Private Sub UpdateDataGridVer4(ByRef dg_table As datagridTable)
        For i As Int32 = 0 To m_intTableTotalRows - 1
            ' VB evaluates i + 49 before the concatenation, so row 0 reads key PP_Set_Points49 and
            ' row 3 reads PP_Set_Points52.
            dg_table(i, 0) = Language("PP_Set_Points" & i + 49)
            ' In Negative mode the last row's key is shifted by one, so row 4 reads PP_Set_Points54,
            ' the same key version 5 uses for its min level row.
            If m_enumVentMode = DalnoMex.VentMode.Negative AndAlso i = m_intTableTotalRows - 1 Then dg_table(i, 0) = Language("PP_Set_Points" & i + 50)
        Next
        ' Temperature hysteresis goes through DiffToView and flush time through FromNumToTime.
        ' UpdateStructVer4 applies DiffToTransmit and FromTimeToNum on the same rows, so each pair
        ' must stay in step.
        dg_table.AddData(DiffToView(cool_pad.Cool_Temp_Hyst), 0, 1)
        dg_table.AddData(cool_pad.Cool_Hum_Hyst, 1, 1)
        dg_table.AddData(Utilities.FromNumToTime(cool_pad.Cool_Flush_Time), 2, 1)
        dg_table.AddData(cool_pad.Cool_Flush_Duration, 3, 1)
        ' Outside Negative mode there is no row 4, so the minimum level is neither shown nor
        ' editable.
        If m_enumVentMode = DalnoMex.VentMode.Negative Then dg_table.AddData(cool_pad.Cool_Min_Level, 4, 1)
        UpdateHelpArray(dg_table)
    End Sub
    Private Sub UpdateDataGridVer5(ByRef dg_table As datagridTable)
        ' Keys are consecutive, PP_Set_Points49 up to 53, or up to 54 in Negative mode, with no
        ' shift on the last row.
        For i As Int32 = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = Language("PP_Set_Points" & i + 49)
        Next
        dg_table.AddData(DiffToView(cool_pad.Cool_Temp_Hyst), 0, 1)
        dg_table.AddData(cool_pad.Cool_Hum_Hyst, 1, 1)
        dg_table.AddData(Utilities.FromNumToTime(cool_pad.Cool_Flush_Time), 2, 1)
        dg_table.AddData(cool_pad.Cool_Flush_Duration, 3, 1)
        ' The pad difference goes through DiffToView like the temperature hysteresis, and it
        ' pushes the minimum level down to row 5.
        dg_table.AddData(DiffToView(cool_pad.Cool_PadDiff), 4, 1)
        If m_enumVentMode = DalnoMex.VentMode.Negative Then dg_table.AddData(cool_pad.Cool_Min_Level, 5, 1)
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Only versions 4 and 5 write back; for any other version cool_pad is left as it was.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 4 Then
            UpdateStructVer4(dg_table, dg_display)
        ElseIf Table_Version = 5 Then
            UpdateStructVer5(dg_table, dg_display)
        End If
    End Sub

    Private Sub UpdateStructVer4(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        cool_pad.Cool_Temp_Hyst = DiffToTransmit(dg_table.Item(0, 1))
        cool_pad.Cool_Hum_Hyst = dg_table.Item(1, 1)
        cool_pad.Cool_Flush_Time = Utilities.FromTimeToNum(dg_table.Item(2, 1))
        cool_pad.Cool_Flush_Duration = dg_table.Item(3, 1)
        ' Outside Negative mode Cool_Min_Level keeps its earlier value, and CopyData still copies
        ' that value into conv_buf.
        If m_enumVentMode = DalnoMex.VentMode.Negative Then cool_pad.Cool_Min_Level = dg_table.Item(4, 1)
    End Sub
    Private Sub UpdateStructVer5(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        cool_pad.Cool_Temp_Hyst = DiffToTransmit(dg_table.Item(0, 1))
        cool_pad.Cool_Hum_Hyst = dg_table.Item(1, 1)
        cool_pad.Cool_Flush_Time = Utilities.FromTimeToNum(dg_table.Item(2, 1))
        cool_pad.Cool_Flush_Duration = dg_table.Item(3, 1)
        ' Row indexes must match UpdateDataGridVer5: the pad difference is at row 4 and the
        ' minimum level at row 5.
        cool_pad.Cool_PadDiff = DiffToTransmit(dg_table.Item(4, 1))
        If m_enumVentMode = DalnoMex.VentMode.Negative Then cool_pad.Cool_Min_Level = dg_table.Item(5, 1)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ' Version 5 also takes this path, because both layouts share the rules for rows 1 to 3.
        If Table_Version >= 4 Then
            ValueValidationVer4(row_num, col_num, dg_table)
        Else
            Return
        End If
    End Sub
    ''' <summary>
    ''' Temperature hysteresis (display unit), humidity hysteresis in percent, flush time, flush
    ''' duration, then the pad difference and the minimum level where shown.
    ''' </summary>
    Private Sub ValueValidationVer4(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ' Only the value column is checked. Row 0 and rows 4 and 5 fall to Case Else and go
        ' through CheckKeepsNumber instead of a fixed range.
        If col_num <> 1 Then Exit Sub
        Select Case row_num
            ' Humidity hysteresis is limited to 0 to 100 and flush duration (row 3) to 0 to 999,
            ' with PB_Message5 as the message text. Flush time (row 2) is checked as a time.
            Case 1 : CheckNumberCell(dg_table, help_array, row_num, col_num, 0, 100, CStr(Language.Item("PB_Message5")))
            Case 2 : CheckTimeCell(dg_table, help_array, row_num, col_num)
            Case 3 : CheckNumberCell(dg_table, help_array, row_num, col_num, 0, 999, CStr(Language.Item("PB_Message5")))
            Case Else : CheckKeepsNumber(dg_table, help_array, row_num, col_num)
        End Select
    End Sub

End Class
