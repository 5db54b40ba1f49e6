' Holds 10 ammonia control entries of day, start, stop and ventChange, each a Short, and moves
' them between conv_buf and a 10-row, 4-column grid using the same index on both sides. CopyData
' transfers every entry in a fixed field order. ConvertDataFromStructureToDataTable fills the grid
' and copies it into help_array, and UpdateStruct writes the grid back. ValueValidation checks
' each edited cell against per-column limits, keeps stop at least 2 below start, and reverts
' rejected input from help_array.
Option Explicit On

Imports DalnoMex
Imports DalnoMex.Utilities

Public Class AmmoniaTreatmentSTD
    Inherits cPlatinumProTable

    Private Structure AmmoniaControlSTD
        Public Day As Short
        Public StartVal As Short
        Public StopVal As Short
        Public ventChange As Short
    End Structure

    Private Const ARRAY_SIZE As Byte = 10

    Private m_objStruct(ARRAY_SIZE - 1) As AmmoniaControlSTD


    ''' <summary>
    ''' Each entry's four fields are passed in this order for both directions, so the order sets the
    ''' layout of conv_buf.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        Const element_length As Integer = 1
        For counter As Integer = 0 To ARRAY_SIZE - 1
            ElementConverterA(conv_buf, m_objStruct(counter).Day, data_direction, element_length)
            ElementConverterA(conv_buf, m_objStruct(counter).StartVal, data_direction, element_length)
            ElementConverterA(conv_buf, m_objStruct(counter).StopVal, data_direction, element_length)
            ElementConverterA(conv_buf, m_objStruct(counter).ventChange, data_direction, element_length)
        Next
    End Sub

    ''' <summary>
    ''' Uses the column count set by SetRowsAndColsNum. Headers come from keys AmmoniaTableStandart0
    ''' to AmmoniaTableStandart3, and values are centered and shown as whole numbers.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        For i As Integer = 0 To Me.m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            dg_display.ColumnFormat(i) = "{0:0}"
            dg_display.TheDataGrid.Columns(i).HeaderText = Language("AmmoniaTableStandart" & i)

        Next
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 4
        ' Ten rows match ARRAY_SIZE, so every entry appears in the grid.
        Me.m_intTableTotalRows = 10
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        For i As Integer = 0 To Me.m_intTableTotalRows - 1
            dg_table(i, 0) = Me.m_objStruct(i).Day
            dg_table(i, 1) = Me.m_objStruct(i).StartVal
            dg_table(i, 2) = Me.m_objStruct(i).StopVal
            dg_table(i, 3) = Me.m_objStruct(i).ventChange

        Next
        ' help_array now holds the loaded values and is the fallback for rejected edits.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        For rowcounter As Integer = 0 To Me.m_intTableTotalRows - 1

            ' CShort raises an error for text it cannot convert or for a value outside the Short
            ' range.
            Me.m_objStruct(rowcounter).Day = CShort(dg_table(rowcounter, 0))

            Me.m_objStruct(rowcounter).StartVal = CShort(dg_table(rowcounter, 1))
            Me.m_objStruct(rowcounter).StopVal = CShort(dg_table(rowcounter, 2))
            Me.m_objStruct(rowcounter).ventChange = CShort(dg_table(rowcounter, 3))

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
            ' Non-numeric input, or input that CheckMinus rejects, restores the previous value
            ' without a range message. Both branches run the same test.
            If CheckMinus(tmpval) = False Or IsNumeric(tmpval) = False Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If

        End If

        Select Case col_num
            Case 0
                MaxValue = 999
                ' Day allows -7 to 999 when MemoryVersion is 24 or higher, and 0 to 999 otherwise.
                If Me.MemoryVersion >= 24 Then
                    MinValue = -7

                Else
                    MinValue = 0
                End If
            ' Start allows 0 to 100 and exits early. If stop is not at least 2 below start, it is
            ' set to start - 2, but not below 0, and stored in help_array too. For example, start
            ' 50 with stop 49 gives stop 48.
            Case 1
                MaxValue = 100
                MinValue = 0
                If CheckMinMaxValue(tmpval, MinValue, MaxValue) Then
                    If Val(tmpval) < Val(dg_table(row_num, 2) + Deadband) Then
                        dg_table(row_num, 2) = Math.Max(Val(tmpval) - Val(Deadband), 0)
                        help_array(row_num, 2) = dg_table(row_num, 2)
                    End If
                    help_array(row_num, col_num) = tmpval
                Else
                    ShowMinMaxMsg(Language("PB_Message5"), MinValue, MaxValue)
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                End If
                Exit Sub
            Case 2
                ' Stop is capped at start minus the deadband, so with start 30 stop may range from
                ' 0 to 28.
                MaxValue = dg_table(row_num, 1) - Deadband
                MinValue = 0
            Case 3
                MaxValue = 100
                MinValue = 0
        End Select

        ' Columns 0, 2 and 3 end here, with ventChange limited to 0 to 100. An accepted value
        ' updates help_array, and a rejected one shows the range message and reverts the cell.
        If CheckMinMaxValue(tmpval, MinValue, MaxValue) Then
            help_array(row_num, col_num) = tmpval

        Else
            ShowMinMaxMsg(Language("PB_Message5"), MinValue, MaxValue)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        End If

    End Sub


End Class
