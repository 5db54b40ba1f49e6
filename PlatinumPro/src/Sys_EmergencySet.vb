' Maps one emergency settings record between a byte buffer, a structure and a seven-row,
' two-column grid. CopyData packs or unpacks m_structEmergency,
' ConvertDataFromStructureToDataTable fills the grid, ValueValidation checks each edited cell
' against per-row limits and UpdateStruct copies the grid back. The two differences go through
' DiffToView on the way to the grid and DiffToTransmit on the way back. The grid rows follow a
' different order from the buffer.
Imports DalnoMex.Utilities

Public Class Sys_EmergencySet
    Inherits cPlatinumProTable

    Public m_structEmergency As Sys_EmergencySet_Struct

#Region "Public Properties"

    ''' <summary>
    ''' Both properties return the raw stored difference in the same view form that the grid shows.
    ''' </summary>
    Public ReadOnly Property LowDiff() As Single
        Get
            Return DiffToView(m_structEmergency.Backup_Low_Diff)
        End Get
    End Property

    Public ReadOnly Property HighDiff() As Single
        Get
            Return DiffToView(m_structEmergency.Back_High_Diff)
        End Get
    End Property

#End Region

    Public Sub New()

        m_intTableCommandID = 113
        enable_send_to = True
        _ShowColumnsHeader = False
        m_strTableName = "PB_Menu_S_8_8"

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        ' The call order fixes the field layout in conv_buf from position 1, Dummy included, so
        ' reordering these calls breaks both directions.
        Dim index As Integer = 1

        ElementConverterA(conv_buf, m_structEmergency.Fans_Delay, data_direction, index)
        ElementConverterA(conv_buf, m_structEmergency.Dummy, data_direction, index)
        ElementConverterA(conv_buf, m_structEmergency.MV_Day_1_On, data_direction, index)
        ElementConverterA(conv_buf, m_structEmergency.MV_Day_1_Off, data_direction, index)
        ElementConverterA(conv_buf, m_structEmergency.MV_Day_50_On, data_direction, index)
        ElementConverterA(conv_buf, m_structEmergency.MV_Day_50_Off, data_direction, index)

        ElementConverterA(conv_buf, m_structEmergency.Backup_Low_Diff, data_direction, index)
        ElementConverterA(conv_buf, m_structEmergency.Back_High_Diff, data_direction, index)

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' Rows 2 to the last are whole-number day and delay values; rows 0 and 1, the differences,
        ' get one decimal.
        For i As Integer = 2 To TableTotalRows - 1
            dg_display.CellFormat(i, 1) = "{0:0}"
        Next

        dg_display.CellFormat(0, 1) = "{0:0.0}"
        dg_display.CellFormat(1, 1) = "{0:0.0}"
        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 2
        m_intTableTotalRows = 7

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)


        ' The + binds before &, so row 0 reads key PP_Set_Points72 and row 6 reads
        ' PP_Set_Points78.
        For row_num As Integer = 0 To m_intTableTotalRows - 1
            dg_table.Cell(row_num, 0) = Language.Item("PP_Set_Points" & row_num + 72)
        Next

        ' Row order is high difference, low difference, the four day values, then fan delay;
        ' UpdateStruct and ValueValidation rely on the same rows.
        dg_table.Cell(0, 1) = DiffToView(m_structEmergency.Back_High_Diff)
        dg_table.Cell(1, 1) = DiffToView(m_structEmergency.Backup_Low_Diff)
        dg_table.Cell(2, 1) = m_structEmergency.MV_Day_1_On
        dg_table.Cell(3, 1) = m_structEmergency.MV_Day_1_Off
        dg_table.Cell(4, 1) = m_structEmergency.MV_Day_50_On
        dg_table.Cell(5, 1) = m_structEmergency.MV_Day_50_Off
        dg_table.Cell(6, 1) = m_structEmergency.Fans_Delay


        ' Runs last so that help_array starts from the values just shown, which ValueValidation
        ' restores on bad input.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        m_structEmergency.Back_High_Diff = DiffToTransmit(dg_table.Cell(0, 1))
        m_structEmergency.Backup_Low_Diff = DiffToTransmit(dg_table.Cell(1, 1))
        m_structEmergency.MV_Day_1_On = dg_table.Cell(2, 1)
        m_structEmergency.MV_Day_1_Off = dg_table.Cell(3, 1)
        m_structEmergency.MV_Day_50_On = dg_table.Cell(4, 1)
        m_structEmergency.MV_Day_50_Off = dg_table.Cell(5, 1)

        m_structEmergency.Fans_Delay = dg_table.Cell(6, 1)

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim min As Object = 0
        Dim max As Object = 0
        Dim val As Object = dg_table.Cell(row_num, col_num)

        ' Empty, non-numeric or CheckMinus-rejected input reverts silently to the last accepted
        ' value.
        If val.ToString = "" Then
            dg_table.Cell(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        If CheckMinus(val) = False Or IsNumeric(val) = False Then
            dg_table.Cell(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Row 0 allows DiffToView(0) to DiffToView(25), row 1 allows DiffToView(-25) to
        ' DiffToView(0), rows 2 to 5 allow 0 to 999 and row 6 allows 0 to 250.
        Select Case row_num
            Case 0
                max = DiffToView(2.5 * 10)
                min = DiffToView(0)
            Case 1
                max = DiffToView(0)
                min = DiffToView(-2.5 * 10)
            Case 2 To 5
                max = 999
                min = 0
            Case 6
                max = 250
                min = 0
        End Select


        ' Out-of-range input shows the limits and reverts; accepted input becomes the new fallback
        ' in help_array.
        If CheckMinMaxValue(val, min, max) = False Then
            ShowMinMaxMsg(Language.Item("PP_Message5"), min, max)

            dg_table.Cell(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        Else
            help_array(row_num, col_num) = val
        End If

    End Sub
End Class
