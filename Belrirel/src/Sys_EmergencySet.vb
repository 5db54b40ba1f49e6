' Keeps one emergency-settings record in step with a byte buffer and a seven-row, two-column grid
' of labels and values. CopyData moves the fields through conv_buf,
' ConvertDataFromStructureToDataTable lays them out as rows, ValueValidation checks each edited
' cell against its row's limits, and UpdateStruct writes the grid back into the record. Each
' public override acts only when Table_Version is 1. SetRowsAndColsNum must run before the grid
' steps, because their loops read m_intTableTotalRows.
Imports DalnoMex
Imports SolnoLio
Imports SolnoLio.cTable

Public Class Sys_EmergencySet
    Inherits cTable

    ''' <summary>
    ''' Public, so other code can read or set the record directly; LowDiff and HighDiff return its
    ''' two difference fields in display form.
    ''' </summary>
    Public emerg As Sys_EmergencySet_Struct

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 113
        _ShowColumnsHeader = False
        m_strTableName = "PB_Menu_S_8_8"

    End Sub

    Public ReadOnly Property LowDiff() As Single
        Get
            Return DiffToView(emerg.Backup_Low_Diff)
        End Get
    End Property

    Public ReadOnly Property HighDiff() As Single
        Get
            Return DiffToView(emerg.Back_High_Diff)
        End Get
    End Property


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        'Memory copy which handles also the BigEndian conversion
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        Else

        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        ' All eight calls share this one idx, starting at 1, so the order of the calls below sets
        ' where each field sits in conv_buf.
        Dim idx As Int32 = 1

        'Memory copy which handles BigEndian conversion
        Dim tmp As Object = emerg.Fans_Delay
        ' Each field is boxed into tmp and passed by reference so the converter can fill it.
        ' Assigning tmp back is what stores a converted value in emerg.
        Utilities.ElementConverter(conv_buf, tmp, data_direction, idx, IsBigEndian)
        emerg.Fans_Delay = tmp

        tmp = emerg.Dummy
        Utilities.ElementConverter(conv_buf, tmp, data_direction, idx, IsBigEndian)
        emerg.Dummy = tmp

        tmp = emerg.MV_Day_1_On
        Utilities.ElementConverter(conv_buf, tmp, data_direction, idx, IsBigEndian)
        emerg.MV_Day_1_On = tmp

        tmp = emerg.MV_Day_1_Off
        Utilities.ElementConverter(conv_buf, tmp, data_direction, idx, IsBigEndian)
        emerg.MV_Day_1_Off = tmp

        tmp = emerg.MV_Day_50_On
        Utilities.ElementConverter(conv_buf, tmp, data_direction, idx, IsBigEndian)
        emerg.MV_Day_50_On = tmp

        tmp = emerg.MV_Day_50_Off
        Utilities.ElementConverter(conv_buf, tmp, data_direction, idx, IsBigEndian)
        emerg.MV_Day_50_Off = tmp

        tmp = emerg.Backup_Low_Diff
        Utilities.ElementConverter(conv_buf, tmp, data_direction, idx, IsBigEndian)
        emerg.Backup_Low_Diff = tmp

        tmp = emerg.Back_High_Diff
        Utilities.ElementConverter(conv_buf, tmp, data_direction, idx, IsBigEndian)
        emerg.Back_High_Diff = tmp

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else

        End If

    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True


        'Format
        For i As Int32 = 2 To m_intTableTotalRows - 1
            ' The loop starts at 2 because rows 0 and 1 hold the two differences, which get one
            ' decimal below. The remaining rows are whole numbers.
            dg_display.CellFormat(i, 1) = "{0:0}"
        Next

        dg_display.CellFormat(0, 1) = "{0:0.0}"
        dg_display.CellFormat(1, 1) = "{0:0.0}"

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            m_intTableTotalColumns = 2
            ' Seven rows, matching the seven values UpdateDataGridVer1 writes and the row cases in
            ' ValueValidationVer1.
            m_intTableTotalRows = 7
        Else

        End If

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        Else

        End If

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim i As Int32

        'Table

        For i = 0 To m_intTableTotalRows - 1
            ' The + is evaluated before &, so row 0 reads the text for PPE_Set_Point79 and row 6
            ' the text for PPE_Set_Point85.
            dg_table.Data(i, 0) = Language("PPE_Set_Point" & i + 79)
        Next i

        ' The high difference comes first in the grid even though CopyDataVer1 converts it last.
        ' UpdateStructVer1 relies on this same row order.
        dg_table.Data(0, 1) = DiffToView(emerg.Back_High_Diff)   'Diff in C to  view
        dg_table.Data(1, 1) = DiffToView(emerg.Backup_Low_Diff)   'Diff in C to view
        dg_table.Data(2, 1) = emerg.MV_Day_1_On
        dg_table.Data(3, 1) = emerg.MV_Day_1_Off
        dg_table.Data(4, 1) = emerg.MV_Day_50_On
        dg_table.Data(5, 1) = emerg.MV_Day_50_Off
        dg_table.Data(6, 1) = emerg.Fans_Delay

        ' Snapshots the loaded values into help_array, which ValueValidationVer1 uses to put back
        ' rejected edits.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        Else

        End If
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        ' Only the two difference rows pass through DiffToTransmit, the counterpart of the
        ' DiffToView used on load. The other rows are assigned as they are.
        emerg.Back_High_Diff = DiffToTransmit(dg_table.Data(0, 1))   'Diff in C to transmit
        emerg.Backup_Low_Diff = DiffToTransmit(dg_table.Data(1, 1))   'Diff in C to transmit

        emerg.MV_Day_1_On = dg_table.Data(2, 1)
        emerg.MV_Day_1_Off = dg_table.Data(3, 1)
        emerg.MV_Day_50_On = dg_table.Data(4, 1)
        emerg.MV_Day_50_Off = dg_table.Data(5, 1)
        emerg.Fans_Delay = dg_table.Data(6, 1)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Int32, ByVal col_num As Int32, ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        Else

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
            ' Both checks run, because Or does not short-circuit. Failing either one restores the
            ' previous value with no message.
            dg_table.Data(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        Select Case row_num
            Case 0
                ' The limits are written in stored units and passed through DiffToView so they
                ' match the displayed value. Row 0 (high difference) allows 0 to 25, and row 1
                ' (low difference) allows -25 to 0.
                max_value = DiffToView(25.0F)
                min_value = DiffToView(0.0F)

            Case 1
                max_value = DiffToView(0.0F)
                min_value = DiffToView(-25.0F)

            Case 2, 3, 4, 5
                max_value = 999
                min_value = 0

            Case 6
                max_value = 250
                min_value = 0

        End Select

        rt = CheckMinMaxValue(val, min_value, max_value)

        If rt = False Then
            ShowMinMaxMsg(Language("PPE_Message3"), min_value, max_value)
            dg_table.Data(row_num, col_num) = help_array(row_num, col_num)
        Else
            ' An accepted value becomes the fallback for later rejected edits.
            help_array(row_num, col_num) = val
        End If

    End Sub

End Class
