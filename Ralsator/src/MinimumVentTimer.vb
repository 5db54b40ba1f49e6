' Keeps eleven minimum-ventilation records and moves them between the byte buffer conv_buf and an
' editable grid, acting only when the table version is 1. CopyData fills or drains the records.
' SetRowsAndColsNum must run before the grid is loaded, read or labelled, because every loop uses
' the row and column counts it sets. ConvertDataFromStructureToDataTable loads records 1 to 10
' into the grid and snapshots it into help_array. ValueValidation checks each edited cell against
' that snapshot, and UpdateStruct writes the grid back into the records.
Imports System.Windows.Forms
Imports DalnoMex.Utilities
Imports DalnoMex
Imports SolnoLio

Public Class MinimumVentTimer
    Inherits cPlatinumTable
    Private Const ARRAY_SIZE As Int16 = 11
    ''' <summary>
    ''' CopyDataVer1 reads and writes index 0 through the buffer, but the grid never uses it, so
    ''' grid row r always maps to min_vent(r + 1).
    ''' </summary>
    Private min_vent(ARRAY_SIZE - 1) As MinimumVentTimer_Struct
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 33
        _ShowColumnsHeader = True
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i As Integer
        Dim j As Integer

        i = 0

        ' j is the 1-based start of each record in conv_buf and grows by one record length, so
        ' record i begins at 1 + i × Len(min_vent(0)); the offsets below place each field inside
        ' that record.
        For j = 1 To m_intTotalTableDataSize Step Len(min_vent(0))
            ElementConverter(conv_buf, min_vent(i).Day, data_direction, j)
            ElementConverter(conv_buf, min_vent(i)._On, data_direction, j + 2)
            ElementConverter(conv_buf, min_vent(i).Off, data_direction, j + 4)
            ' Curtain_Min sits at offset 6 and Curtain_Max at offset 7, one position apart, unlike
            ' the two-position spacing of the first three fields.
            ElementConverter(conv_buf, min_vent(i).Curtain_Min, data_direction, j + 6)
            ElementConverter(conv_buf, min_vent(i).Curtain_Max, data_direction, j + 7)
            i = i + 1
        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Me.Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else

        End If
    End Function
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer
        For i = 0 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(i).HeaderText = Language("PP_Min_Vent" & i)
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next


        ' This is set after the loop so the day header replaces the generic PP_Min_Vent0 text.
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Day")

        ' With natural ventilation on and minimum ventilation off, the on and off columns take the
        ' PP_Min_Vent5 and PP_Min_Vent6 headers instead.
        If m_enumNaturalVentilation = YES_NO.Yes And m_enumMinimumVentilation = YES_NO.NO Then
            dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_Min_Vent5")
            dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_Min_Vent6")
        End If

        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        If Me.Table_Version = 1 Then
            SetRowsAndColsNumVer1()
        End If
    End Sub
    Private Sub SetRowsAndColsNumVer1()
        m_intTableTotalRows = 10
        ' Without natural ventilation only day, on and off are shown; with it the two curtain
        ' columns are added, matching the branches in UpdateDataGridVer1 and UpdateStructVer1.
        If m_enumNaturalVentilation = YES_NO.NO Then
            m_intTableTotalColumns = 3
        Else
            m_intTableTotalColumns = 5
        End If

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Me.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim i As Integer

        If m_enumNaturalVentilation = YES_NO.NO Then
            For i = 0 To m_intTableTotalRows - 1
                dg_table.AddData(min_vent(i + 1).Day, i, 0)
                dg_table.AddData(min_vent(i + 1)._On, i, 1)
                dg_table.AddData(min_vent(i + 1).Off, i, 2)

            Next
        Else
            For i = 0 To m_intTableTotalRows - 1
                dg_table.AddData(min_vent(i + 1).Day, i, 0)
                dg_table.AddData(min_vent(i + 1)._On, i, 1)
                dg_table.AddData(min_vent(i + 1).Off, i, 2)
                dg_table.AddData(min_vent(i + 1).Curtain_Min, i, 3)
                dg_table.AddData(min_vent(i + 1).Curtain_Max, i, 4)
            Next
        End If

        ' ValueValidationVer1 restores a rejected edit from the snapshot taken here.
        Me.UpdateHelpArray(dg_table)
    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        Dim i As Integer

        ' With only three columns, the curtain fields keep whatever values they already held.
        If m_enumNaturalVentilation = YES_NO.NO Then
            For i = 0 To m_intTableTotalRows - 1
                min_vent(i + 1).Day = dg_table(i, 0)
                min_vent(i + 1)._On = dg_table(i, 1)
                min_vent(i + 1).Off = dg_table(i, 2)
            Next
        Else
            For i = 0 To m_intTableTotalRows - 1
                min_vent(i + 1).Day = dg_table(i, 0)
                min_vent(i + 1)._On = dg_table(i, 1)
                min_vent(i + 1).Off = dg_table(i, 2)
                min_vent(i + 1).Curtain_Min = dg_table(i, 3)
                min_vent(i + 1).Curtain_Max = dg_table(i, 4)
            Next
        End If
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Me.Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_value As Object = 0
        Dim max_value As Object = 0
        Dim x1 As Object = dg_table(row_num, col_num)
        ' Empty input, or input that fails CheckMinus or IsNumeric, is replaced by the last
        ' accepted value from help_array without any message.
        If x1.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        ElseIf CheckMinus(x1) = False Or IsNumeric(x1) = False Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else

            ' Day, on and off accept 0 to 999, and the curtain columns accept 0 to 100; for
            ' example, 150 typed in column 3 fails CheckMinMaxValue, shows PB_Message5 with those
            ' limits and reverts the cell.
            Select Case col_num
                Case 0 To 2
                    max_value = 999
                    min_value = 0
                Case 3 To 4
                    max_value = 100
                    min_value = 0
            End Select

            If CheckMinMaxValue(x1, min_value, max_value) = False Then
                ShowMinMaxMsg(Language("PB_Message5"), min_value, max_value)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
            Else
                ' An accepted value becomes the fallback for later edits of this cell.
                help_array(row_num, col_num) = x1
            End If
        End If

    End Sub

End Class
