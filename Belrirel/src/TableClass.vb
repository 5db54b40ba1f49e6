' Defines three settings tables, each derived from cTable, that move a fixed-layout structure
' between the byte buffer conv_buf and a two-column grid of labels and values. CopyData maps the
' structure to or from the buffer, and SetRowsAndColsNum sizes the grid. PrepareGridForDisplay
' sets alignment and number formats, and ConvertDataFromStructureToDataTable fills labels and
' values and then copies them into help_array. ValueValidation checks one edited cell against that
' row's bounds, restoring the help_array value on rejection, and UpdateStruct writes the grid back
' into the structure. Each class handles a single Table_Version, and its buffer field order
' differs from its grid row order.
Imports System.Runtime.InteropServices
Imports DalnoMex.Utilities
Imports SolnoLio
Imports System.Windows.Forms
Imports DalnoMex

''' <summary>
''' Ventilation level settings, handled only for Table_Version 1 and shown as nine grid rows.
''' </summary>
Public Class Sys_VentilationLevels
    Inherits cTable

    ''' <summary>
    ''' Holds the values in buffer order; the grid shows all of them except Dummy, in a different
    ''' row order.
    ''' </summary>
    Friend SysVentLevels As Sys_VentLevels_Struct

    ''' <summary>
    ''' The command ID and the table name are set here, before any table operation runs.
    ''' </summary>
    Sub New()
        m_intTableCommandID = 104
        _ShowColumnsHeader = False
        m_strTableName = "PP_Set_Points13"
    End Sub

    ''' <summary>
    ''' Read-only views of structure fields for other code; they reflect the last CopyData or
    ''' UpdateStruct.
    ''' </summary>
    Public ReadOnly Property FirstNaturalLevel As Byte
        Get
            Return SysVentLevels.First_Natural_Level
        End Get
    End Property
    Public ReadOnly Property LastNaturalLevel As Byte
        Get
            Return SysVentLevels.Last_Natural_Level
        End Get
    End Property
    Public ReadOnly Property FirstTunnelLevel As Byte
        Get
            Return SysVentLevels.First_Tunnel_Level
        End Get
    End Property
    Public ReadOnly Property CycleTimeSec As Short
        Get
            Return SysVentLevels.Cycle_Time_Sec
        End Get
    End Property

    ''' <summary>
    ''' For any other version this does nothing, so the structure keeps its previous contents.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' The same call sequence serves both directions, so this field order is the buffer layout for
    ''' reading and writing alike; moving a line shifts every later field. Dummy has no grid row but
    ''' must stay in sequence.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim counter As Integer = 1
        ElementConverter(conv_buf, SysVentLevels.Max_levels, data_direction, counter, IsBigEndian)
        ElementConverter(conv_buf, SysVentLevels.First_Natural_Level, data_direction, counter, IsBigEndian)
        ElementConverter(conv_buf, SysVentLevels.Last_Natural_Level, data_direction, counter, IsBigEndian)
        ElementConverter(conv_buf, SysVentLevels.First_Tunnel_Level, data_direction, counter, IsBigEndian)
        ElementConverter(conv_buf, SysVentLevels.Max_Fan_To_Tunnel, data_direction, counter, IsBigEndian)
        ElementConverter(conv_buf, SysVentLevels.Dummy, data_direction, counter, IsBigEndian)
        ElementConverter(conv_buf, SysVentLevels.Cycle_Time_Sec, data_direction, counter, IsBigEndian)
        ElementConverter(conv_buf, SysVentLevels.Tunnel_Exit_Delay, data_direction, counter, IsBigEndian)
        ElementConverter(conv_buf, SysVentLevels.Diff_To_Exit_Tunnel, data_direction, counter, IsBigEndian)
        ElementConverter(conv_buf, SysVentLevels.T_Out_To_Exit_Tunnel, data_direction, counter, IsBigEndian)
    End Sub

    ''' <summary>
    ''' With a version other than 1 no Return runs, so the function yields the Boolean default,
    ''' False.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        End If

    End Function

    ''' <summary>
    ''' The format indexes follow the grid rows set in UpdateDataGridVer1, not the buffer order.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        ' Rows 0 to 4 are level and fan counts, shown as whole numbers.
        For i As Integer = 0 To 4
            dg_display.CellFormat(i, 1) = "{0:0}"
        Next
        ' Rows 5 and 6 hold the DiffToView values, shown with one decimal; rows 7 and 8 are whole
        ' numbers.
        dg_display.CellFormat(5, 1) = "{0:0.0}"
        dg_display.CellFormat(6, 1) = "{0:0.0}"
        dg_display.CellFormat(7, 1) = "{0:0}"
        dg_display.CellFormat(8, 1) = "{0:0}"

        Return True

    End Function

    ''' <summary>
    ''' Nine rows match the nine grid fields; Dummy gets no row.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            m_intTableTotalColumns = 2
            m_intTableTotalRows = 9
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        ' Label keys are offset by 47, so rows 0 to 8 use PPE_Set_Point48 to PPE_Set_Point56.
        For i As Integer = 1 To m_intTableTotalRows
            dg_table(i - 1, 0) = Language("PPE_Set_Point" & (i + 47))
        Next

        ' Rows 0 to 4 follow the buffer order, but Cycle_Time_Sec, which comes before the two
        ' tunnel-exit fields in the buffer, sits at row 7 after them.
        dg_table(0, 1) = SysVentLevels.Max_levels
        dg_table(1, 1) = SysVentLevels.First_Natural_Level
        dg_table(2, 1) = SysVentLevels.Last_Natural_Level
        dg_table(3, 1) = SysVentLevels.First_Tunnel_Level
        dg_table(4, 1) = SysVentLevels.Max_Fan_To_Tunnel
        ' Both tunnel-exit thresholds pass through DiffToView for display, and UpdateStructVer1
        ' reverses this with DiffToTransmit.
        dg_table(5, 1) = DiffToView(SysVentLevels.Diff_To_Exit_Tunnel)
        dg_table(6, 1) = DiffToView(SysVentLevels.T_Out_To_Exit_Tunnel)
        dg_table(7, 1) = SysVentLevels.Cycle_Time_Sec
        dg_table(8, 1) = SysVentLevels.Tunnel_Exit_Delay

        ' Copies the freshly loaded values into help_array, which validation uses to restore a
        ' cell when input is rejected.
        UpdateHelpArray(dg_table)
    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same row-to-field mapping as UpdateDataGridVer1; a change to one must be mirrored
    ''' in the other.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        SysVentLevels.Max_levels = dg_table(0, 1)
        SysVentLevels.First_Natural_Level = dg_table(1, 1)
        SysVentLevels.Last_Natural_Level = dg_table(2, 1)
        SysVentLevels.First_Tunnel_Level = dg_table(3, 1)
        SysVentLevels.Max_Fan_To_Tunnel = dg_table(4, 1)
        SysVentLevels.Diff_To_Exit_Tunnel = DiffToTransmit(dg_table(5, 1))
        SysVentLevels.T_Out_To_Exit_Tunnel = DiffToTransmit(dg_table(6, 1))
        SysVentLevels.Cycle_Time_Sec = dg_table(7, 1)
        SysVentLevels.Tunnel_Exit_Delay = dg_table(8, 1)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub

    ''' <summary>
    ''' An empty, non-numeric or CheckMinus-rejected entry silently reverts to the help_array value;
    ''' an out-of-range entry shows a message before reverting.
    ''' </summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim MinValue As Object = 0
        Dim MaxValue As Object = 0
        Dim DataValue As Object

        DataValue = dg_table(row_num, col_num)

        If DataValue.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        If CheckMinus(DataValue) = False Or IsNumeric(DataValue) = False Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' There is no Case Else, so a row outside 0 to 8 keeps both bounds at 0.
        Select Case row_num

            Case 0 'Number of Levels in System
                MinValue = 1
                MaxValue = 30
            Case 3 'First Tunnel Level
                MaxValue = 30
                MinValue = 0
            ' Row 1 is handled here in full and leaves the sub early. Entering 12 while row 2
            ' holds 10 also raises row 2 to 12 in both the grid and help_array, keeping last at or
            ' above first.
            Case 1 'First Natural Level
                MaxValue = 30
                MinValue = 0
                If CheckMinMaxValue(DataValue, MinValue, MaxValue) Then
                    ' Val is used so the comparison is numeric even when the cell holds text.
                    If Val(DataValue) > Val(dg_table(row_num + 1, col_num)) Then 'Last Natural Level must be equal or higher than First Natural Level
                        dg_table(row_num + 1, col_num) = DataValue
                        help_array(row_num + 1, col_num) = DataValue
                    End If
                    help_array(row_num, col_num) = DataValue
                    Exit Sub
                Else
                    ShowMinMaxMsg(Language("PPE_Message3"), MinValue, MaxValue)
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If
            Case 2 'Last Natural Level
                MaxValue = 30
                ' The lower bound is the current First Natural Level. With row 1 at 12, entering 8
                ' here is rejected, while 12 to 30 is accepted.
                MinValue = dg_table(row_num - 1, col_num)
            Case 4 'Number of Fans Participate in Tunnel Ventilation
                MaxValue = 20
                MinValue = 0
            Case 5
                ' The bounds are converted with DiffToView so that they are in the same units as
                ' the displayed value being checked.
                MinValue = DiffToView(0.5)
                MaxValue = DiffToView(20)
            Case 6
                MinValue = DiffToView(-50)
                MaxValue = DiffToView(50)
            Case 7
                MaxValue = 999
                MinValue = 0
            Case 8 'Tunnel Exit Delay: 1-300
                MaxValue = 300
                MinValue = 1
        End Select

        ' A value is only stored in help_array after passing, so help_array always holds the last
        ' accepted entry for each cell.
        If CheckMinMaxValue(DataValue, MinValue, MaxValue) = False Then
            ShowMinMaxMsg(Language("PPE_Message3"), MinValue, MaxValue)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = DataValue
        End If

    End Sub

End Class

''' <summary>
''' Curtain level settings, handled only for Table_Version 4, with two grid rows.
''' </summary>
Public Class Sys_CurtainLevel
    Inherits cTable

    ''' <summary>
    ''' Dummy sits in the buffer between the two shown fields but has no grid row.
    ''' </summary>
    Friend curt_level As Sys_CurtainLevel_Struct

    Sub New()
        m_intTableCommandID = 110
        _ShowColumnsHeader = False
        m_strTableName = "PP_Set_Points13"
    End Sub

    ''' <summary>
    ''' Exposes Curtain_Step for other code, under the name StagesForCalibration.
    ''' </summary>
    Public ReadOnly Property StagesForCalibration As Byte
        Get
            Return curt_level.Curtain_Step
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 4 Then
            CopyDataVer4(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' The buffer order is Curtain_Step, Dummy, TR_CurtStopFan for both directions; the grid rows
    ''' skip Dummy.
    ''' </summary>
    Private Sub CopyDataVer4(ByVal data_direction As DataDirection)
        Dim counter As Integer = 1
        ElementConverter(conv_buf, curt_level.Curtain_Step, data_direction, counter, IsBigEndian)
        ElementConverter(conv_buf, curt_level.Dummy, data_direction, counter, IsBigEndian)
        ElementConverter(conv_buf, curt_level.TR_CurtStopFan, data_direction, counter, IsBigEndian)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 4 Then
            Return DisplayDataGridVer4(dg_display)
        End If
    End Function

    ''' <summary>
    ''' Besides formatting both value rows as whole numbers, this fills and shows a note label
    ''' placed next to the grid.
    ''' </summary>
    Private Function DisplayDataGridVer4(ByRef dg_display As datagridDisplay) As Boolean
        Dim lblNote As New Label

        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        For i As Integer = 0 To 1
            dg_display.CellFormat(i, 1) = "{0:0}"
        Next

        ' The label is found by the name lblNote among the grid parent's controls, so that parent
        ' must contain a Label with this name. The New Label made above is replaced here.
        lblNote = CType(dg_display.TheDataGrid.Parent.Controls.Item("lblNote"), Label)
        lblNote.Visible = True
        ' The note text is built from four language entries, with line breaks after only the first
        ' two.
        lblNote.Text = Language("PPE_Message_Curtain1") & vbCrLf
        lblNote.Text &= Language("PPE_Message_Curtain2") & vbCrLf
        lblNote.Text &= Language("PPE_Message_Curtain3")
        lblNote.Text &= Language("PPE_Message_Curtain4")
        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 4 Then
            m_intTableTotalColumns = 2
            m_intTableTotalRows = 2
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 4 Then
            UpdateDataGridVer4(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer4(ByRef dg_table As datagridTable)
        ' Label keys are offset by 57, so rows 0 and 1 use PPE_Set_Point58 and PPE_Set_Point59.
        For i As Integer = 1 To m_intTableTotalRows
            dg_table(i - 1, 0) = Language("PPE_Set_Point" & (i + 57))
        Next

        dg_table(0, 1) = curt_level.Curtain_Step
        dg_table(1, 1) = curt_level.TR_CurtStopFan

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 4 Then
            UpdateStructVer4(dg_table, dg_display)
        End If
    End Sub

    Private Sub UpdateStructVer4(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        curt_level.Curtain_Step = dg_table(0, 1)
        curt_level.TR_CurtStopFan = dg_table(1, 1)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 4 Then
            ValueValidationVer4(row_num, col_num, dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Follows the same reject-and-restore pattern as the ventilation table, with fixed bounds and
    ''' no row coupling.
    ''' </summary>
    Private Sub ValueValidationVer4(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim MinValue As Object = 0
        Dim MaxValue As Object = 0
        Dim DataValue As Object

        DataValue = dg_table(row_num, col_num)

        If DataValue.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        If CheckMinus(DataValue) = False Or IsNumeric(DataValue) = False Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Row 0 accepts 3 to 99, row 1 accepts 0 to 999; any other row keeps both bounds at 0.
        Select Case row_num
            Case 0 'Curtain Step for Calibration
                MinValue = 3
                MaxValue = 99
            Case 1 'Curtain Stops Fans Cyc Spd
                MaxValue = 999
                MinValue = 0
        End Select

        If CheckMinMaxValue(DataValue, MinValue, MaxValue) = False Then
            ShowMinMaxMsg(Language("PPE_Message3"), MinValue, MaxValue)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = DataValue
        End If
    End Sub

End Class

Partial Public Class Sys_CoolPad
    Inherits cTable

    ''' <summary>
    ''' Cooling pad settings, handled only for Table_Version 1; five fields, each with its own grid
    ''' row.
    ''' </summary>
    Private cool_pad As Sys_CoolPad_Struct

    Sub New()
        m_intTableCommandID = 106
        _ShowColumnsHeader = False
        m_strTableName = ""
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' The buffer order is Flush_Duration, Min_Level, Flush_Time, Temp_Hyst, Hum_Hyst, which is
    ''' nearly the reverse of the grid row order.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim counter As Integer = 1

        ElementConverter(conv_buf, cool_pad.Cool_Flush_Duration, data_direction, counter, IsBigEndian)
        ElementConverter(conv_buf, cool_pad.Cool_Min_Level, data_direction, counter, IsBigEndian)
        ElementConverter(conv_buf, cool_pad.Cool_Flush_Time, data_direction, counter, IsBigEndian)
        ElementConverter(conv_buf, cool_pad.Cool_Temp_Hyst, data_direction, counter, IsBigEndian)
        ElementConverter(conv_buf, cool_pad.Cool_Hum_Hyst, data_direction, counter, IsBigEndian)
    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        End If

    End Function

    ''' <summary>
    ''' Row 2 gets no number format because it holds the text produced by FromNumToTime.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        dg_display.CellFormat(0, 1) = "{0:0.0}"
        dg_display.CellFormat(1, 1) = "{0:0.0}"
        dg_display.CellFormat(3, 1) = "{0:0}"
        dg_display.CellFormat(4, 1) = "{0:0}"

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            m_intTableTotalRows = 5
            m_intTableTotalColumns = 2
        End If
    End Sub

    ''' <summary>
    ''' The help_array refresh after the if block runs whatever the version.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
        UpdateHelpArray(dg_table)
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)

        ' Label keys run from PPE_Set_Point61 to PPE_Set_Point65 for rows 0 to 4.
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = Language("PPE_Set_Point" & (i + 61))
        Next

        ' Values go in through AddData with row and column arguments, rather than the indexer used
        ' for the labels.
        dg_table.AddData(DiffToView(cool_pad.Cool_Temp_Hyst), 0, 1)
        dg_table.AddData(cool_pad.Cool_Hum_Hyst, 1, 1)
        ' Flush_Time is shown in time form and turned back into a number by FromTimeToNum in
        ' UpdateStructVer1.
        dg_table.AddData(FromNumToTime(cool_pad.Cool_Flush_Time), 2, 1)
        dg_table.AddData(cool_pad.Cool_Flush_Duration, 3, 1)
        dg_table.AddData(cool_pad.Cool_Min_Level, 4, 1)

        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub

    ''' <summary>
    ''' Each row is converted back the way it was converted for display: DiffToTransmit for row 0
    ''' and FromTimeToNum for row 2.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        cool_pad.Cool_Temp_Hyst = DiffToTransmit(dg_table(0, 1))
        cool_pad.Cool_Hum_Hyst = dg_table(1, 1)
        cool_pad.Cool_Flush_Time = FromTimeToNum(dg_table(2, 1))
        cool_pad.Cool_Flush_Duration = dg_table(3, 1)
        cool_pad.Cool_Min_Level = dg_table(4, 1)

    End Sub

    ''' <summary>
    ''' Cells are checked only when Table_Version is 1, through ValueValidationVer1 in this partial
    ''' class.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub

End Class
