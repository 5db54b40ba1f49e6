' Keeps five timer on/off records and moves them between conv_buf and a four-row, three-column
' grid, acting only when the table version is 1. CopyData fills or drains the records.
' ConvertDataFromStructureToDataTable shows records 1 to 4 next to a read-only row number and
' snapshots the grid into help_array. ValueValidation checks edits against that snapshot, and
' UpdateStruct writes columns 1 and 2 back.
Imports System.Windows.Forms
Imports DalnoMex.Utilities
Imports DalnoMex
Imports SolnoLio

Public Class TimerSettings
    Inherits cTable
    Private Const ARRAY_SIZE As Int16 = 5
    ''' <summary>
    ''' Index 0 passes through the buffer copy but never reaches the grid; grid row r maps to
    ''' timer_set(r + 1).
    ''' </summary>
    Private timer_set(ARRAY_SIZE - 1) As TimerSettings_Struct

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 35
        _ShowColumnsHeader = True
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i As Integer
        Dim j As Integer

        i = 0

        ' Each step covers one record, with P_On at its start and Off two positions later; i
        ' counts records from 0.
        For j = 1 To m_intTotalTableDataSize Step Len(timer_set(0))
            ElementConverter(conv_buf, timer_set(i).P_On, data_direction, j)
            ElementConverter(conv_buf, timer_set(i).Off, data_direction, j + 2)
            i = i + 1
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else

        End If
    End Function
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        Dim j As Integer
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Timer")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_OnSec")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_OffSec")

        For j = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(j) = DataGridViewContentAlignment.MiddleCenter
        Next

        ' The first column only shows the row number written by UpdateDataGridVer1, so it is
        ' locked and never read back.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True


        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            m_intTableTotalColumns = 3
            m_intTableTotalRows = 4
        End If
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim i As Integer

        For i = 0 To m_intTableTotalRows - 1
            ' Column 1 holds P_On and column 2 holds Off. UpdateStructVer1 reads the same columns,
            ' so both must change together.
            dg_table.AddData(i + 1, i, 0)
            dg_table.AddData(timer_set(i + 1).P_On, i, 1)
            dg_table.AddData(timer_set(i + 1).Off, i, 2)
        Next

        UpdateHelpArray(dg_table)

    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        Dim i As Integer
        ' Column 0 is skipped because it holds only the generated row number.
        For i = 0 To m_intTableTotalRows - 1
            timer_set(i + 1).P_On = dg_table(i, 1)
            timer_set(i + 1).Off = dg_table(i, 2)
        Next

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_value As Object = 0
        Dim max_value As Object = 0
        Dim x1 As Object = dg_table(row_num, col_num)
        ' Empty entries, or entries that fail CheckMinus or IsNumeric, revert to the last accepted
        ' value in help_array without a message.
        If x1.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        ElseIf CheckMinus(x1) = False Or IsNumeric(x1) = False Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            ' Every column shares the 0 to 999 range; for example, 1000 shows PB_Message5 with
            ' those limits and restores the previous value, while 45 is kept and stored in
            ' help_array as the new fallback.
            max_value = 999
            min_value = 0


            If CheckMinMaxValue(x1, min_value, max_value) = False Then
                ShowMinMaxMsg(Language("PB_Message5"), min_value, max_value)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
            Else
                help_array(row_num, col_num) = x1
            End If
        End If
    End Sub

End Class
