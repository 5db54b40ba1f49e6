' Presents the minimum-ventilation and ramping-timer settings as a five-row, two-column grid of
' labels and values. CopyData moves the five structure fields to and from conv_buf.
' ConvertDataFromStructureToDataTable fills the grid and snapshots help_array. ValueValidation
' checks each edit against fixed ranges, falling back to help_array when an edit is rejected.
' UpdateStruct writes the grid back into m_objStruct.
Option Strict Off
Option Explicit On

Imports DalnoMex

Imports SolnoLio
Imports Ralsator

Public Class Sys_MinimumVentAndRampingTimer
    Inherits cPlatinumTable
    Private m_objStruct As Sys_MinimumVentAndRampingTimer_Struct

    Private Structure Sys_MinimumVentAndRampingTimer_Struct
        Dim Fan As Short
        Dim RampingTime As Short
        Dim VentilationChange As Short
        Dim MinimumOff As Short
        Dim Diff As Single
    End Structure

    Sub New()
        Me.m_intTableCommandID = 157
        _ShowColumnsHeader = False
    End Sub

    Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    ''' <summary>
    ''' Each call converts one field in the given direction, and the calls follow the structure's
    ''' field order, so reordering them would pair buffer data with the wrong field.
    ''' </summary>
    Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim data_size As Integer = 1
        ElementConverterA(conv_buf, m_objStruct.Fan, data_direction, data_size)
        ElementConverterA(conv_buf, m_objStruct.RampingTime, data_direction, data_size)
        ElementConverterA(conv_buf, m_objStruct.VentilationChange, data_direction, data_size)
        ElementConverterA(conv_buf, m_objStruct.MinimumOff, data_direction, data_size)
        ElementConverterA(conv_buf, m_objStruct.Diff, data_direction, data_size)
    End Sub

    ''' <summary>
    ''' Row 0 becomes a combo whose two entries are the PP_Yes_No0 and PP_Yes_No1 texts, matching
    ''' the key built from Fan when the grid is filled; row 4 shows Diff with one decimal.
    ''' </summary>
    Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True
        dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
        dg_display.ComboCellList(0, 1) = Language.Item("PP_Yes_No0")
        dg_display.ComboCellList(0, 1) = Language.Item("PP_Yes_No1")
        dg_display.CellFormat(4, 1) = "{0:0.0}"
        Return True
    End Function

    Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 5
        m_intTableTotalColumns = 2
    End Sub

    Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' Labels do not follow field names: row 0 is labelled RampingEnable but shows Fan, and row
        ' 1 is labelled IncreaseDecrease but shows RampingTime.
        dg_table.Item(0, 0) = Language.Item("Sys_MinimumVentAndRampingTimer_Struct.RampingEnable")
        dg_table.Item(1, 0) = Language.Item("Sys_MinimumVentAndRampingTimer_Struct.IncreaseDecrease")
        dg_table.Item(2, 0) = Language.Item("Sys_MinimumVentAndRampingTimer_Struct.VentilationChange")
        dg_table.Item(3, 0) = Language.Item("Sys_MinimumVentAndRampingTimer_Struct.MinimumOff")
        dg_table.Item(4, 0) = Language.Item("Sys_MinimumVentAndRampingTimer_Struct.Diff")
        ' The combo text is chosen by appending Fan to PP_Yes_No, so a Fan of 0 shows PP_Yes_No0
        ' and a Fan of 1 shows PP_Yes_No1.
        dg_table.AddData(Language.Item("PP_Yes_No" & m_objStruct.Fan.ToString), 0, 1)
        dg_table.Item(1, 1) = m_objStruct.RampingTime
        dg_table.Item(2, 1) = m_objStruct.VentilationChange
        dg_table.Item(3, 1) = m_objStruct.MinimumOff
        dg_table.Item(4, 1) = DiffToView(m_objStruct.Diff)
        Call Me.UpdateHelpArray(dg_table)
    End Sub

    Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Fan is read from the display grid rather than dg_table and narrowed with CByte, so the
        ' value held there must convert to a byte.
        m_objStruct.Fan = CByte(dg_display.Item(0, 1))
        m_objStruct.RampingTime = dg_table.Item(1, 1)
        m_objStruct.VentilationChange = dg_table.Item(2, 1)
        m_objStruct.MinimumOff = dg_table.Item(3, 1)
        m_objStruct.Diff = DiffToTransmit(dg_table.Item(4, 1))
    End Sub

    Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_val As Object = 0, max_val As Object = 0
        Dim val As Object
        val = dg_table.Item(row_num, col_num)
        ' Row 0 is the Yes/No combo, so it is never range-checked.
        If row_num = 0 Then Exit Sub
        ' Text that fails CheckMinus or is not numeric is silently replaced by the last accepted
        ' value from help_array.
        If Not CheckMinus(val) Or Not IsNumeric(val) Then dg_table.Item(row_num, col_num) = help_array(row_num, col_num) : Exit Sub
        Select Case row_num
            Case 1 : min_val = 10 : max_val = 300
            Case 2 : min_val = 5 : max_val = 50
            Case 3 : min_val = 10 : max_val = 300
            ' The Diff limits pass through DiffToView so they are compared in the same units the
            ' grid shows.
            Case 4 : max_val = DiffToView(10) : min_val = DiffToView(0.56)
            Case Else : Exit Sub
        End Select
        ' Example: entering 400 in row 1 exceeds 300, so the range message appears and the cell
        ' reverts; entering 120 is kept and becomes the new help_array value.
        If Not CheckMinMaxValue(val, min_val, max_val) Then
            ShowMinMaxMsg(Language.Item("PP_Message5"), min_val, max_val)
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = val
        End If
    End Sub

End Class
