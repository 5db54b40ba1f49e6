' Holds 21 ammonia control entries of day, start, stop, delay and duration, each a Short, and
' moves them between conv_buf and a 20-row, 5-column grid. CopyData transfers all 21 entries.
' ConvertDataFromStructureToDataTable fills the grid from entries 1 to 20 and copies it into
' help_array, and UpdateStruct writes the grid back to those same entries, so entry 0 is
' transferred but never shown or edited. ValueValidation checks each edited cell against
' per-column limits and restores rejected input from help_array.
Option Explicit On

Imports DalnoMex
Imports DalnoMex.Utilities

Public Class AmmoniaTreatmentPre
    Inherits cPlatinumProTable

    Private Structure AmmoniaControlPre
        Public Day As Short
        Public StartVal As Short
        Public StopVal As Short
        Public Delay As Short
        Public Duration As Short
    End Structure

    Private Const ARRAY_SIZE As Byte = 21

    ''' <summary>
    ''' The upper bound is ARRAY_SIZE - 1, so indices 0 to 20 give 21 entries.
    ''' </summary>
    Private m_objStruct(ARRAY_SIZE - 1) As AmmoniaControlPre

    Public Sub New()
        m_intTableCommandID = 225
        _ShowColumnsHeader = True
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        ' The same call sequence serves both directions chosen by data_direction, so the field
        ' order here fixes the layout of conv_buf. Every field is passed with an element length of
        ' 1.
        Dim element_length As Integer = 1
        For counter As Integer = 0 To ARRAY_SIZE - 1
            ElementConverterA(conv_buf, m_objStruct(counter).Day, data_direction, element_length)
            ElementConverterA(conv_buf, m_objStruct(counter).StartVal, data_direction, element_length)
            ElementConverterA(conv_buf, m_objStruct(counter).StopVal, data_direction, element_length)
            ElementConverterA(conv_buf, m_objStruct(counter).Delay, data_direction, element_length)
            ElementConverterA(conv_buf, m_objStruct(counter).Duration, data_direction, element_length)

        Next
    End Sub

    ''' <summary>
    ''' Uses the column count set by SetRowsAndColsNum. Headers come from keys
    ''' AmmoniaTablePrecision0 to AmmoniaTablePrecision4, and values are centered and shown as whole
    ''' numbers.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        For i As Integer = 0 To Me.m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            dg_display.ColumnFormat(i) = "{0:0}"
            dg_display.TheDataGrid.Columns(i).HeaderText = Language("AmmoniaTablePrecision" & i)

        Next
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 5
        Me.m_intTableTotalRows = 20
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        For i As Integer = 0 To Me.m_intTableTotalRows - 1
            ' Grid row i shows entry i + 1, so row 0 is entry 1 and row 19 is entry 20.
            dg_table(i, 0) = Me.m_objStruct(i + 1).Day
            dg_table(i, 1) = Me.m_objStruct(i + 1).StartVal
            dg_table(i, 2) = Me.m_objStruct(i + 1).StopVal
            dg_table(i, 3) = Me.m_objStruct(i + 1).Delay
            dg_table(i, 4) = Me.m_objStruct(i + 1).Duration
        Next
        ' help_array now holds the loaded values and serves as the fallback for rejected edits.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        For rowcounter As Integer = 0 To Me.m_intTableTotalRows - 1

            ' Uses the same offset as loading, so row i goes back to entry i + 1. CShort raises an
            ' error for text it cannot convert or for a value outside the Short range.
            Me.m_objStruct(rowcounter + 1).Day = CShort(dg_table(rowcounter, 0))

            Me.m_objStruct(rowcounter + 1).StartVal = CShort(dg_table(rowcounter, 1))
            Me.m_objStruct(rowcounter + 1).StopVal = CShort(dg_table(rowcounter, 2))
            Me.m_objStruct(rowcounter + 1).Delay = CShort(dg_table(rowcounter, 3))
            Me.m_objStruct(rowcounter + 1).Duration = CShort(dg_table(rowcounter, 4))

        Next
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim MinValue As Object = 0
        Dim MaxValue As Object = 0
        Dim Deadband As Object = 2
        Dim tmpval As Object = dg_table(row_num, col_num)

        If Me.MemoryVersion >= 24 And col_num = 0 Then
            If CheckMinus(tmpval) = False Or IsNumeric(tmpval) = False Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If
        Else
            If CheckMinus(tmpval) = False Or IsNumeric(tmpval) = False Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If

        End If

        Select Case col_num
            Case 0
                MaxValue = 999
                ' With MemoryVersion 24 or higher, the day column accepts values down to -7.
                ' Otherwise it starts at 0, and the upper limit is 999 in both cases.
                If Me.MemoryVersion >= 24 Then
                    MinValue = -7

                Else
                    MinValue = 0
                End If
            Case 1
                MaxValue = 100
                MinValue = 0
                If CheckMinMaxValue(tmpval, MinValue, MaxValue) Then
                    ' When start is less than stop plus 2, stop is lowered to start - 2, with 0 as
                    ' the floor, and that becomes stop's fallback value. For example, start 1 with
                    ' stop 0 gives 1 < 2, and 1 - 2 is negative, so stop becomes 0.
                    If Val(tmpval) < Val(dg_table(row_num, 2) + Deadband) Then
                        If Val(tmpval) - Deadband < 0 Then dg_table(row_num, 2) = 0 Else dg_table(row_num, 2) = tmpval - Deadband
                        help_array(row_num, 2) = dg_table(row_num, 2)
                    End If
                    help_array(row_num, col_num) = tmpval
                Else
                    ShowMinMaxMsg(Language("PB_Message5"), MinValue, MaxValue)
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                End If
                Exit Sub
            Case 2
                ' Stop is capped at start minus the deadband, so with start 50 stop may range from
                ' 0 to 48.
                MaxValue = dg_table(row_num, 1) - Deadband
                MinValue = 0
            Case 3, 4
                MaxValue = 9999
                MinValue = 0

        End Select

        ' Columns 0, 2, 3 and 4 end here. An accepted value becomes the new fallback in
        ' help_array, and a rejected one shows the range message and is reverted.
        If CheckMinMaxValue(tmpval, MinValue, MaxValue) Then
            help_array(row_num, col_num) = tmpval

        Else
            ShowMinMaxMsg(Language("PB_Message5"), MinValue, MaxValue)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        End If

    End Sub

End Class
