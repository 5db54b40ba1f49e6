' Holds the ventilation level settings structure and moves it between the controller byte buffer
' and a nine-row settings grid, handling only table version 2. CopyData packs or unpacks the
' structure field by field, and ConvertDataFromStructureToDataTable fills the grid.
' ValueValidation checks each edited cell against per-row limits, and UpdateStruct writes grid
' values back into the structure before CopyData packs it for sending. Sys_TempAndTimerSetting
' also edits Tunnel_Exit_Delay in this structure through its own grid.
Imports SolnoLio
Imports System.Runtime.InteropServices
Imports DalnoMex

Public Class Sys_VentilationLevels
    Inherits cTable
    ''' <summary>
    ''' Public so other tables can read and change fields directly; its contents are what CopyData
    ''' serializes.
    ''' </summary>
    Public SysVentLevels As Sys_VentLevels_Struct

    Public Sub New()
        m_intTableCommandID = 103
        _ShowColumnsHeader = False
        m_strTableName = "PP_Set_Points13"

    End Sub

    Public ReadOnly Property FirstTunnelLevel() As Byte
        Get
            Return SysVentLevels.First_Tunnel_Level
        End Get
    End Property
    Public ReadOnly Property CycleTimeSec() As Int16
        Get

            Return SysVentLevels.Cycle_Time_Sec
        End Get
    End Property

    ''' <summary>
    ''' Only version 2 has a layout; for any other version the structure and buffer are left
    ''' unchanged.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 2 Then
            CopyDataVer2(data_direction)
        End If

    End Sub
    Private Sub CopyDataVer2(ByVal data_direction As DataDirection)

        Dim SizeOfVariabe As Integer
        SizeOfVariabe = 1
        ' The call order is the buffer layout: fields are converted in sequence, Dummy included,
        ' so reordering or removing a line shifts every later field. The grid order differs; e.g.
        ' Diff_To_Exit_Tunnel is last here but row 3 in the grid.
        ElementConverterA(conv_buf, SysVentLevels.Max_levels, data_direction, SizeOfVariabe)
        ElementConverterA(conv_buf, SysVentLevels.First_Tunnel_Level, data_direction, SizeOfVariabe)
        ElementConverterA(conv_buf, SysVentLevels.Max_Fan_To_Tunnel, data_direction, SizeOfVariabe)
        ElementConverterA(conv_buf, SysVentLevels.Dummy, data_direction, SizeOfVariabe)
        ElementConverterA(conv_buf, SysVentLevels.High_Level_Delay, data_direction, SizeOfVariabe)
        ElementConverterA(conv_buf, SysVentLevels.Low_Level_Delay, data_direction, SizeOfVariabe)
        ElementConverterA(conv_buf, SysVentLevels.Cycle_Time_Sec, data_direction, SizeOfVariabe)
        ElementConverterA(conv_buf, SysVentLevels.Tunnel_Exit_Delay, data_direction, SizeOfVariabe)

        ElementConverterA(conv_buf, SysVentLevels.Diff_To_Exit_Tunnel, data_direction, SizeOfVariabe)
        ElementConverterA(conv_buf, SysVentLevels.T_Out_To_Exit_Tunnel, data_direction, SizeOfVariabe)

    End Sub
    '**************************************************************************
    ' Name: PrepareGridForDisplay
    ' Description: The function prepares column and row layout of the table
    '***************************************************************************
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' For other versions the function ends without a Return and so yields False.
        If Table_Version = 2 Then
            Return DisplayDataGridVer2(dg_display)
        End If
    End Function
    Private Function DisplayDataGridVer2(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        ' Rows 3 and 4 hold the two difference values, shown with one decimal.
        dg_display.CellFormat(3, 1) = "{0:0.0}"
        dg_display.CellFormat(4, 1) = "{0:0.0}"
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()

        If Table_Version = 2 Then
            m_intTableTotalColumns = 2
            ' Other versions leave the row and column counts untouched.
            m_intTableTotalRows = 9
        End If

    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 2 Then
            UpdateDataGridVer2(dg_table)
        End If
    End Sub

    '**************************************************************************
    ' Name: UpdateDataGridVer2
    ' Description: The function updates the dg_table which is data table. 
    '***************************************************************************
    Private Sub UpdateDataGridVer2(ByRef dg_table As datagridTable)

        For row As Integer = 0 To m_intTableTotalRows - 1
            ' Labels use keys offset by 33: row 0 is PP_Set_Points33 and row 8 is PP_Set_Points41.
            dg_table(row, 0) = Language(CStr("PP_Set_Points" & CStr(row + 33)))
        Next
        dg_table(0, 1) = SysVentLevels.Max_levels
        dg_table(1, 1) = SysVentLevels.First_Tunnel_Level
        dg_table(2, 1) = SysVentLevels.Max_Fan_To_Tunnel
        ' Both difference fields pass through DiffToView for display and are written back through
        ' DiffToTransmit in UpdateStructVer2.
        dg_table(3, 1) = DiffToView(SysVentLevels.Diff_To_Exit_Tunnel)
        dg_table(4, 1) = DiffToView(SysVentLevels.T_Out_To_Exit_Tunnel)
        dg_table(5, 1) = SysVentLevels.High_Level_Delay
        dg_table(6, 1) = SysVentLevels.Low_Level_Delay
        dg_table(7, 1) = SysVentLevels.Cycle_Time_Sec
        dg_table(8, 1) = SysVentLevels.Tunnel_Exit_Delay
        ' Keeps a copy of the loaded values so validation can revert rejected edits.
        UpdateHelpArray(dg_table)

    End Sub
    '**************************************************************************
    ' Name: UpdateStruct
    ' Description: The function updates the SysVentLevels structure. 
    '***************************************************************************
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
      
        If Table_Version = 2 Then
            UpdateStructVer2(dg_table, dg_display)
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' The row-to-field mapping must match UpdateDataGridVer2; grid values are converted implicitly
    ''' to the field types on assignment.
    ''' </summary>
    Private Sub UpdateStructVer2(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        SysVentLevels.Max_levels = dg_table(0, 1)
        SysVentLevels.First_Tunnel_Level = dg_table(1, 1)
        SysVentLevels.Max_Fan_To_Tunnel = dg_table(2, 1)
        SysVentLevels.Diff_To_Exit_Tunnel = DiffToTransmit(dg_table(3, 1))
        SysVentLevels.T_Out_To_Exit_Tunnel = DiffToTransmit(dg_table(4, 1))
        SysVentLevels.High_Level_Delay = dg_table(5, 1)
        SysVentLevels.Low_Level_Delay = dg_table(6, 1)
        SysVentLevels.Cycle_Time_Sec = dg_table(7, 1)
        SysVentLevels.Tunnel_Exit_Delay = dg_table(8, 1)

    End Sub

    '***********************************************************************************
    ' Name: ValueValidation
    'Description:  Validate data - check min/max and only numbers 
    '***************************************************************************
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 2 Then
            ValueValidationVer2(row_num, col_num, dg_table)
        End If
    End Sub
    Private Sub ValueValidationVer2(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim Cell_Min As Object = 0
        Dim Cell_Max As Object = 0
        Dim CellValue As Object = dg_table(row_num, col_num)
        ' Empty or non-numeric entries are replaced with the last accepted value without a
        ' message.
        If CellValue.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        If CheckMinus(CellValue) = False Or IsNumeric(CellValue) = False Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If


        ' Limits for rows 3 and 4 depend on temp_unit: the Fahrenheit bounds are the Celsius ones
        ' times 1.8, e.g. 0.5 to 20 becomes 0.9 to 36, and ±50 becomes ±90.
        Select Case row_num
            Case 0
                Cell_Max = 30
                Cell_Min = 1
            Case 1
                Cell_Max = 30
                Cell_Min = 0
            Case 2
                Cell_Max = 20
                Cell_Min = 0
            Case 3
                If temp_unit = TempUnits.Fahrenheit Then
                    Cell_Max = 36
                    Cell_Min = 0.9
                Else
                    Cell_Max = 20
                    Cell_Min = 0.5

                End If
            Case 4
                If temp_unit = TempUnits.Fahrenheit Then
                    Cell_Max = 90
                    Cell_Min = -90
                Else
                    Cell_Max = 50
                    Cell_Min = -50
                End If
            ' Both level delays share the range 10 to 300.
            Case 5, 6
                Cell_Max = CInt(300)
                Cell_Min = 10
            Case 7
                Cell_Max = CInt(9999)
                Cell_Min = CInt(0)
            Case 8
                Cell_Max = CInt(300)
                Cell_Min = 1
        End Select

        ' Example: 5 in row 5 is below 10, so the 10 to 300 message shows and the cell reverts; an
        ' accepted value becomes the new revert value.
        If CheckMinMaxValue(CellValue, Cell_Min, Cell_Max) = False Then
            ShowMinMaxMsg(Language("PP_Message5"), Cell_Min, Cell_Max)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        Else
            help_array(row_num, col_num) = CellValue
        End If
    End Sub
End Class
