Imports SolnoLio
Imports DalnoMex
Partial Public Class ExtraSystems
    Inherits cTable
    ''' <summary>
    ''' Upper bound 3 gives four systems, indices 0 to 3, one per grid column 1 to 4.
    ''' </summary>
    Private extra_systems(3) As ExtraSystems_Struct

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 40
        _ShowColumnsHeader = True
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        'To add support for table version change:
        'Add IF line in this function that will call the appropriate new version of data copy
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        ' The first system starts at offset 1 of conv_buf, not 0.
        Dim address As Integer = 1
        For i As Integer = 1 To 4
            ' Buffer order is times, humidity, on/off, then temperature. This differs from the
            ' grid row order, where temperature comes before humidity.
            ElementConverter(conv_buf, extra_systems(i - 1).Start_Time, data_direction, address)
            ElementConverter(conv_buf, extra_systems(i - 1).End_time, data_direction, address + 2)
            ElementConverter(conv_buf, extra_systems(i - 1).From_Hum, data_direction, address + 4)
            ElementConverter(conv_buf, extra_systems(i - 1).To_Hum, data_direction, address + 6)
            ElementConverter(conv_buf, extra_systems(i - 1).On_Sec, data_direction, address + 8)
            ElementConverter(conv_buf, extra_systems(i - 1).Off_Sec, data_direction, address + 10)
            ' Both temperature fields take four bytes each (+12 and +16), while the other fields
            ' take two.
            ElementConverter(conv_buf, extra_systems(i - 1).From_Temp, data_direction, address + 12)
            ElementConverter(conv_buf, extra_systems(i - 1).To_Temp, data_direction, address + 16)
            ' The stride is the size of one structure. Every element has the same type, so
            ' measuring element 1 gives the same stride as any other.
            address += Len(extra_systems(1))
        Next
    End Sub

    ''' <summary>
    ''' For any other version the function returns False by default.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        'To add support for table version change:
        'Add IF line in this function that will call the appropriate new version of data for grid display preperation
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        End If
    End Function
    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim i As Integer
        For i = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next
        dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_EXTRA_SYSTEM_system")
        ' Only the label column is locked, so values in columns 1 to 4 stay editable.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        ' The integer header relies on implicit conversion to String.
        dg_display.TheDataGrid.Columns(1).HeaderText = 1
        dg_display.TheDataGrid.Columns(2).HeaderText = 2
        dg_display.TheDataGrid.Columns(3).HeaderText = 3
        dg_display.TheDataGrid.Columns(4).HeaderText = 4
        dg_display.RowFormat(0) = "{0:00:00}"
        dg_display.RowFormat(1) = "{0:00:00}"
        dg_display.RowFormat(2) = "{0:0.0}"
        dg_display.RowFormat(3) = "{0:0.0}"
        dg_display.RowFormat(4) = "{0:0}"
        dg_display.RowFormat(5) = "{0:0}"
        dg_display.RowFormat(6) = "{0:0}"
        dg_display.RowFormat(7) = "{0:0}"
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        'To add support for table version change:
        'Add IF line in this sub to select number or rows and columns according to table version
        If Table_Version = 1 Then
            ' One label column plus four system columns, and one row per field.
            m_intTableTotalColumns = 5
            m_intTableTotalRows = 8
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        'To add support for table version change:
        'Add IF line in this function that will call the appropriate new version of data-to-datagrid function
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer
        ' Str puts a leading space before positive numbers, and Trim removes it so the keys read
        ' PP_EXTRA_SYSTEM1 to PP_EXTRA_SYSTEM8.
        For i = 1 To m_intTableTotalRows
            dg_table.AddData(Language.Item("PP_EXTRA_SYSTEM" & Trim(Str(i))), i - 1, 0)
        Next
        For i = 0 To m_intTableTotalColumns - 2
            dg_table.AddData(FromNumToTime(extra_systems(i).Start_Time), 0, i + 1)
            dg_table.AddData(FromNumToTime(extra_systems(i).End_time), 1, i + 1)
            ' A raw zero is shown as 0.0 and is not passed through TempToView.
            dg_table.AddData(IIf((extra_systems(i).From_Temp = 0), 0.0, TempToView(extra_systems(i).From_Temp, False)), 2, i + 1)
            dg_table.AddData(IIf((extra_systems(i).To_Temp = 0), 0.0, TempToView(extra_systems(i).To_Temp, False)), 3, i + 1)
            dg_table.AddData(String.Format(extra_systems(i).From_Hum, "##0"), 4, i + 1)
            dg_table.AddData(String.Format(extra_systems(i).To_Hum, "##0"), 5, i + 1)
            dg_table.AddData(String.Format(extra_systems(i).On_Sec, "##0"), 6, i + 1)
            dg_table.AddData(String.Format(extra_systems(i).Off_Sec, "##0"), 7, i + 1)
        Next
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, _
                                      ByRef dg_display As DalnoMex.datagridDisplay, _
                                      Optional ByRef AbortTransmit As Boolean = False)
        'To add support for table version change:
        'Add IF line in this function that will call the appropriate new version of DataGrid-to-Struct function
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table)
        End If
    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable)
        Dim i As Integer
        ' Column 0 holds labels, so column i maps to system i - 1. CShort and CSng throw on text
        ' that is not numeric, and CShort also throws outside the Int16 range.
        For i = 1 To m_intTableTotalColumns - 1
            extra_systems(i - 1).Start_Time = FromTimeToNum(dg_table(0, i))
            extra_systems(i - 1).End_time = FromTimeToNum(dg_table(1, i))
            extra_systems(i - 1).From_Temp = TempToTransmit(CSng(dg_table(2, i)))
            extra_systems(i - 1).To_Temp = TempToTransmit(CSng(dg_table(3, i)))
            extra_systems(i - 1).From_Hum = CShort(dg_table(4, i))
            extra_systems(i - 1).To_Hum = CShort(dg_table(5, i))
            extra_systems(i - 1).On_Sec = CShort(dg_table(6, i))
            extra_systems(i - 1).Off_Sec = CShort(dg_table(7, i))
        Next
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        'To add support for table version change:
        'Add IF line in this function that will call the appropriate new version of field validation 
        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub
    ''' <summary>
    ''' One column per system: start and end times, from and to temperature (display unit), from
    ''' and to humidity in percent, on and off seconds.
    ''' </summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If col_num = 0 Then Exit Sub
        Select Case row_num
            Case 0, 1 : CheckTimeCell(dg_table, help_array, row_num, col_num)
            Case 2, 3 : CheckKeepsNumber(dg_table, help_array, row_num, col_num)
            Case 4, 5 : CheckNumberCell(dg_table, help_array, row_num, col_num, 0, 100, CStr(Language.Item("PB_Message5")))
            Case 6, 7 : CheckNumberCell(dg_table, help_array, row_num, col_num, 0, 999, CStr(Language.Item("PB_Message5")))
        End Select
    End Sub

End Class
