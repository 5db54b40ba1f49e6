' Edits target temperatures and day counts for a curve, showing 1, 4 or 8 grid rows depending on
' m_enumSmartCurve, while always exchanging all four temperature and day pairs with conv_buf.
' CopyData moves the eight values between the buffer and m_structTargetTemp.
' ConvertDataFromStructureToDataTable puts the fields the current curve uses into column 1,
' passing temperatures through TempToView, and UpdateStruct writes them back through
' TempToTransmit after ValueValidation has checked each edit. Even rows hold temperatures and odd
' rows hold day counts, paired by array index 1 to 4. Every step runs only when Table_Version is
' 1.
Imports DalnoMex.Utilities
Imports DalnoMex.Language
Imports System
Imports Microsoft.VisualBasic
Imports System.Timers
Imports System.Windows.Forms
Imports System.ComponentModel
Imports SolnoLio
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Drawing.Drawing2D

#Region "ControlTargetTemp"

Public Class ControlTargetTemp
    Inherits cSmartTable

    ''' <summary>
    ''' The arrays are Nothing until initialize runs; ReDim(4) gives indices 0 to 4, of which the
    ''' code uses only 1 to 4.
    ''' </summary>
    Public Structure TargetTemp_Struct
        Dim DDay() As Short
        Dim temp() As Single

        Public Sub initialize()
            ReDim DDay(4)
            ReDim temp(4)
        End Sub
    End Structure
#Region "Members"
    Private m_structTargetTemp As TargetTemp_Struct
    Private m_dgt As datagridTable
#End Region
#Region "Methods"
    Public Sub New()
        ' This must run before any other member touches DDay or temp, because the structure's
        ' arrays start out unallocated.
        m_structTargetTemp.initialize()
        m_intTableCommandID = 21
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' All four days, then all four temperatures, are transferred whatever the curve, so the buffer
    ''' layout does not depend on m_enumSmartCurve; entries the current curve's grid does not cover
    ''' are carried through unchanged by UpdateStructVer1.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim m_intIndex As Integer = 1

        ElementConverter(conv_buf, m_structTargetTemp.DDay(1), data_direction, m_intIndex, IsBigEndian)
        ElementConverter(conv_buf, m_structTargetTemp.DDay(2), data_direction, m_intIndex, IsBigEndian)
        ElementConverter(conv_buf, m_structTargetTemp.DDay(3), data_direction, m_intIndex, IsBigEndian)
        ElementConverter(conv_buf, m_structTargetTemp.DDay(4), data_direction, m_intIndex, IsBigEndian)

        ElementConverter(conv_buf, m_structTargetTemp.temp(1), data_direction, m_intIndex, IsBigEndian)
        ElementConverter(conv_buf, m_structTargetTemp.temp(2), data_direction, m_intIndex, IsBigEndian)
        ElementConverter(conv_buf, m_structTargetTemp.temp(3), data_direction, m_intIndex, IsBigEndian)
        ElementConverter(conv_buf, m_structTargetTemp.temp(4), data_direction, m_intIndex, IsBigEndian)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Column 0 gets read-only labels, and each temperature row is formatted to one decimal while
    ''' day rows get no format; in AllCycle only row 0 exists.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        Select Case m_enumSmartCurve
            Case Smart_Curve.AllCycle
                dg_display.Item(0, 0) = Language("SM_Target_Temp0").ToString
                dg_display.CellFormat(0, 1) = "{0:0.0}"
            Case Smart_Curve.CoolCycle
                dg_display.Item(0, 0) = Language("SM_Cycle_Table6").ToString
                dg_display.Item(1, 0) = Language("SM_Cycle_Table7").ToString
                dg_display.Item(2, 0) = Language("SM_Cycle_Table12").ToString
                dg_display.Item(3, 0) = Language("SM_Cycle_Table13").ToString
                dg_display.CellFormat(0, 1) = "{0:0.0}"
                dg_display.CellFormat(2, 1) = "{0:0.0}"
            Case Smart_Curve.HeatCycle
                dg_display.Item(0, 0) = Language("SM_Cycle_Table6").ToString
                dg_display.Item(1, 0) = Language("SM_Cycle_Table7").ToString
                dg_display.Item(2, 0) = Language("SM_Cycle_Table8").ToString
                dg_display.Item(3, 0) = Language("SM_Cycle_Table9").ToString
                dg_display.Item(4, 0) = Language("SM_Cycle_Table10").ToString
                dg_display.Item(5, 0) = Language("SM_Cycle_Table11").ToString
                dg_display.Item(6, 0) = Language("SM_Cycle_Table12").ToString
                dg_display.Item(7, 0) = Language("SM_Cycle_Table13").ToString
                dg_display.CellFormat(0, 1) = "{0:0.0}"
                dg_display.CellFormat(2, 1) = "{0:0.0}"
                dg_display.CellFormat(4, 1) = "{0:0.0}"
                dg_display.CellFormat(6, 1) = "{0:0.0}"
        End Select

        Return True
    End Function

    ''' <summary>
    ''' These row counts must match the rows that the other curve-dependent methods address for the
    ''' same curve.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Select Case m_enumSmartCurve
            Case Smart_Curve.AllCycle
                m_intTableTotalColumns = 2
                m_intTableTotalRows = 1
            Case Smart_Curve.CoolCycle
                m_intTableTotalColumns = 2
                m_intTableTotalRows = 4
            Case Smart_Curve.HeatCycle
                m_intTableTotalColumns = 2
                m_intTableTotalRows = 8
        End Select
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Row 2k holds temp(k+1) converted for display and row 2k+1 holds DDay(k+1); for example,
    ''' HeatCycle row 5 is DDay(3). UpdateHelpArray runs afterwards so validation falls back to
    ''' these loaded values.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Select Case m_enumSmartCurve
            Case Smart_Curve.AllCycle
                dg_table.AddData(TempToView(m_structTargetTemp.temp(1)), 0, 1)
            Case Smart_Curve.CoolCycle
                dg_table.AddData(TempToView(m_structTargetTemp.temp(1)), 0, 1)
                dg_table.AddData(m_structTargetTemp.DDay(1), 1, 1)
                dg_table.AddData(TempToView(m_structTargetTemp.temp(2)), 2, 1)
                dg_table.AddData(m_structTargetTemp.DDay(2), 3, 1)
            Case Smart_Curve.HeatCycle
                dg_table.AddData(TempToView(m_structTargetTemp.temp(1)), 0, 1)
                dg_table.AddData(m_structTargetTemp.DDay(1), 1, 1)
                dg_table.AddData(TempToView(m_structTargetTemp.temp(2)), 2, 1)
                dg_table.AddData(m_structTargetTemp.DDay(2), 3, 1)
                dg_table.AddData(TempToView(m_structTargetTemp.temp(3)), 4, 1)
                dg_table.AddData(m_structTargetTemp.DDay(3), 5, 1)
                dg_table.AddData(TempToView(m_structTargetTemp.temp(4)), 6, 1)
                dg_table.AddData(m_structTargetTemp.DDay(4), 7, 1)
        End Select

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub

    ''' <summary>
    ''' Mirrors UpdateDataGridVer1 row for row, converting temperature cells back with
    ''' TempToTransmit; array entries outside the current curve's rows keep their earlier values.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        Select Case m_enumSmartCurve
            Case Smart_Curve.AllCycle
                m_structTargetTemp.temp(1) = TempToTransmit(dg_table(0, 1))

            Case Smart_Curve.CoolCycle
                m_structTargetTemp.temp(1) = TempToTransmit(dg_table(0, 1))
                m_structTargetTemp.DDay(1) = dg_table(1, 1)
                m_structTargetTemp.temp(2) = TempToTransmit(dg_table(2, 1))
                m_structTargetTemp.DDay(2) = dg_table(3, 1)

            Case Smart_Curve.HeatCycle
                m_structTargetTemp.temp(1) = TempToTransmit(dg_table(0, 1))
                m_structTargetTemp.DDay(1) = dg_table(1, 1)
                m_structTargetTemp.temp(2) = TempToTransmit(dg_table(2, 1))
                m_structTargetTemp.DDay(2) = dg_table(3, 1)
                m_structTargetTemp.temp(3) = TempToTransmit(dg_table(4, 1))
                m_structTargetTemp.DDay(3) = dg_table(5, 1)
                m_structTargetTemp.temp(4) = TempToTransmit(dg_table(6, 1))
                m_structTargetTemp.DDay(4) = dg_table(7, 1)
        End Select
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub

    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim minvalue As Object = 0
        Dim maxvalue As Object = 0

        Dim value = dg_table(row_num, col_num)

        ' Input that is not numeric or is rejected by CheckMinus restores the last accepted value
        ' and skips the range check.
        If Not CheckMinus(value) Or Not IsNumeric(value) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        Select Case m_enumSmartCurve

            Case Smart_Curve.AllCycle
                ' AllCycle's single temperature row is checked against 0 to 122 as entered, with
                ' no TempToView conversion of the limits.
                minvalue = 0
                maxvalue = 122

            Case Smart_Curve.CoolCycle
                Select Case row_num
                    Case 1
                        minvalue = 1
                        maxvalue = 999
                    Case 3
                        ' The second day count may not be smaller than the first, so the lower
                        ' bound is read from row 1 of the grid at validation time.
                        minvalue = dg_table(1, col_num)
                        maxvalue = 999
                    Case 0, 2
                        ' The temperature limits are 0 and 40 passed through TempToView, so they
                        ' are in the same form as the displayed cells.
                        maxvalue = Me.TempToView(40)
                        minvalue = Me.TempToView(0)
                End Select

            Case Smart_Curve.HeatCycle
                Select Case row_num
                    Case 1
                        minvalue = 1
                        maxvalue = 999
                        ' HeatCycle day rows must stay non-decreasing, so raising an earlier day
                        ' pushes each later day that is at or below it up to the same value.
                        ' Example: if rows 1, 3, 5 and 7 hold 10, 20, 30 and 40 and row 1 is set
                        ' to 25, row 3 becomes 25 while 30 and 40 stay. These pushes happen before
                        ' the range check below and are guarded only by the upper limit.
                        If value >= dg_table(3, col_num) AndAlso value <= maxvalue Then
                            dg_table(3, col_num) = dg_table(row_num, col_num)
                        End If
                        If value >= dg_table(5, col_num) AndAlso value <= maxvalue Then
                            dg_table(5, col_num) = dg_table(row_num, col_num)
                        End If
                        If value >= dg_table(7, col_num) AndAlso value <= maxvalue Then
                            dg_table(7, col_num) = dg_table(row_num, col_num)
                        End If
                    Case 3
                        minvalue = dg_table(1, col_num)
                        maxvalue = 999
                        If value >= dg_table(5, col_num) AndAlso value <= maxvalue Then
                            dg_table(5, col_num) = dg_table(row_num, col_num)
                        End If
                        If value >= dg_table(7, col_num) AndAlso value <= maxvalue Then
                            dg_table(7, col_num) = dg_table(row_num, col_num)
                        End If
                    Case 5
                        ' Each day's lower bound is the day before it, read from the grid, so row
                        ' 5 is bounded by row 3 and row 7 by row 5.
                        minvalue = dg_table(3, col_num)
                        maxvalue = 999
                        If value >= dg_table(7, col_num) AndAlso value <= maxvalue Then
                            dg_table(7, col_num) = dg_table(row_num, col_num)
                        End If
                    Case 7
                        minvalue = dg_table(5, col_num)
                        maxvalue = 999
                    Case 0, 2, 4, 6
                        maxvalue = Me.TempToView(40)
                        minvalue = Me.TempToView(0)
                End Select

        End Select

        ' An out-of-range value shows its limits and restores the previous value, while an
        ' accepted one becomes the new fallback in help_array.
        If Not CheckMinMaxValue(value, minvalue, maxvalue) Then
            ShowMinMaxMsg(Language("Smart_Msg0"), minvalue, maxvalue)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = value
        End If
    End Sub

    ''' <summary>
    ''' This table uses no chart, so the method returns success without reading file_path.
    ''' </summary>
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Return True
    End Function

    Private Sub ChangeChartValues(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    End Sub
#End Region
End Class

#End Region
