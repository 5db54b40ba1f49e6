' Edits a five-bit mask in m_structMinVent.Curtain as five Yes/No rows in a grid.
' ConvertDataFromStructureToDataTable splits the mask into the curtains scratch array to fill the
' grid. UpdateStruct rebuilds the mask from the grid's choices. CopyData moves the struct field
' through conv_buf in either direction.
Imports System.Windows.Forms
Imports ControllerConfiguration
Imports DalnoMex
Imports SolnoLio
Public Class Sys_MinimumVentTimer
    Inherits cPlatinumProTable
    Public m_structMinVent As Ralsator.Sys_MinVent_Struct

    Const ARRAY_SIZE As Byte = 5
    ''' <summary>
    ''' Scratch array shared by both conversions, one 0/1 entry per bit.
    ''' </summary>
    Dim curtains(ARRAY_SIZE - 1) As Byte

    Public Sub New()
        m_intTableCommandID = 115
        MyBase.enable_send_to = True
        MyBase._ShowColumnsHeader = False
        MyBase.m_strTableName = ""
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        Dim index As Integer = 1
        ' Conversion of Curtain starts at position 1 of conv_buf.
        ElementConverterA(conv_buf, m_structMinVent.Curtain, data_direction, index)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim row_cnt As Integer
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnPresentation(1) = New DataGridViewComboBoxCell
        For row_cnt = 0 To MyBase.m_intTableTotalRows - 1
            dg_display.ComboCellList(row_cnt, 1) = Language("PP_Yes_No0")
            dg_display.ComboCellList(row_cnt, 1) = Language("PP_Yes_No1")
        Next
        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        MyBase.m_intTableTotalColumns = 2 'No need for value column
        MyBase.m_intTableTotalRows = 5
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim cnt As Integer
        For cnt = 0 To ARRAY_SIZE - 1
            ' Isolates bit cnt as 0 or 1, e.g. Curtain = 5 (binary 101) gives 1, 0, 1, 0, 0.
            curtains(cnt) = (CULng(m_structMinVent.Curtain) And 2 ^ cnt) / 2 ^ cnt
        Next

        For cnt = 0 To MyBase.m_intTableTotalRows - 1
            ' Row labels come from language keys PP_S_Set_Points15 through PP_S_Set_Points19.
            dg_table(cnt, 0) = Language("PP_S_Set_Points" & 15 + cnt)
            dg_table(cnt, 1) = Language("PP_Yes_No" & curtains(cnt))
        Next
        MyBase.UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim cnt As Integer
        ' Cleared first because the mask is rebuilt by adding into it below.
        m_structMinVent.Curtain = 0
        For cnt = 0 To ARRAY_SIZE - 1
            ' Any cell text other than the "No" string, including an empty cell, counts as set.
            If dg_table(cnt, 1) = Language("PP_Yes_No0") Then
                curtains(cnt) = 0
            Else
                curtains(cnt) = 1
            End If
        Next
        ' Weights each flag by its bit value, e.g. rows 0 and 2 set gives 1 + 4 = 5.
        curtains(0) *= 1
        curtains(1) *= 2
        curtains(2) *= 4
        curtains(3) *= 8
        curtains(4) *= 16
        For cnt = 0 To ARRAY_SIZE - 1
            m_structMinVent.Curtain += curtains(cnt)
        Next

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

    End Sub


End Class
