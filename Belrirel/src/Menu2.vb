' Two cTable subclasses, StirFanProgram and NaturalCurtains, carry controller settings between a
' record structure, the shared conv_buf byte buffer and an editable grid, followed by a small
' lighting record structure. SetRowsAndColsNum sizes the grid, and CopyData moves fields between
' the structure and conv_buf in a fixed order. ConvertDataFromStructureToDataTable fills the grid,
' ValueValidation checks each edited cell, and UpdateStruct writes the grid back into the
' structure. Every step acts only when Table_Version is 1.
Option Explicit On

Imports SolnoLio.cTable
Imports DalnoMex
Imports DalnoMex.InitSeason
Imports DalnoMex.GenFirstYear
Imports DalnoMex.Utilities
Imports DalnoMex.ClassExtension
Imports SolnoLio
Imports System.Windows.Forms


''' <summary>
''' Shows the 16 entries of the stir fan Program array as rows, each with five checkbox columns, one
''' per low bit of that entry's byte.
''' </summary>
Public Class StirFanProgram
    Inherits cTable
    ''' <summary>
    ''' Initialize runs in the constructor, before CopyData or the grid code touch the arrays inside
    ''' this record.
    ''' </summary>
    Friend stir_fan As StirFan_struct

    Sub New()
        m_intTableCommandID = 45
        _ShowColumnsHeader = True
        stir_fan.Initialize()
        m_strTableName = "Menu_2_6P"
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If

    End Sub

    ''' <summary>
    ''' The index j starts at 1 and is passed to every ElementConverter call, so the order of these
    ''' calls sets the byte layout in conv_buf. Moving, adding or dropping a call shifts every later
    ''' field.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i As Integer
        Dim j As Integer
        j = 1

        ElementConverter(conv_buf, stir_fan.Output, data_direction, j, IsBigEndian)

        ' The 16 Program entries match the 16 grid rows set in SetRowsAndColsNum.
        For i = 0 To 15
            ElementConverter(conv_buf, stir_fan.Program(i), data_direction, j, IsBigEndian)
        Next

        ElementConverter(conv_buf, stir_fan.Operate, data_direction, j, IsBigEndian)
        ElementConverter(conv_buf, stir_fan.Sensor(0), data_direction, j, IsBigEndian)
        ElementConverter(conv_buf, stir_fan.Sensor(1), data_direction, j, IsBigEndian)
        ElementConverter(conv_buf, stir_fan.Hum_On(0), data_direction, j, IsBigEndian)
        ElementConverter(conv_buf, stir_fan.Hum_On(1), data_direction, j, IsBigEndian)
        ElementConverter(conv_buf, stir_fan.Hum_Off(0), data_direction, j, IsBigEndian)
        ElementConverter(conv_buf, stir_fan.Hum_Off(1), data_direction, j, IsBigEndian)

        For i = 0 To 4
            ElementConverter(conv_buf, stir_fan.From_Level(i), data_direction, j, IsBigEndian)
        Next

        For i = 0 To 4
            ElementConverter(conv_buf, stir_fan.To_Level(i), data_direction, j, IsBigEndian)
        Next

        For i = 0 To 4
            ElementConverter(conv_buf, stir_fan.From_Time(i), data_direction, j, IsBigEndian)
        Next

        For i = 0 To 4
            ElementConverter(conv_buf, stir_fan.To_Time(i), data_direction, j, IsBigEndian)
        Next

        For i = 0 To 4
            ElementConverter(conv_buf, stir_fan.On_Time(i), data_direction, j, IsBigEndian)
        Next

        For i = 0 To 4
            ElementConverter(conv_buf, stir_fan.Off_Time(i), data_direction, j, IsBigEndian)
        Next

        ElementConverter(conv_buf, stir_fan.Delsy_Prog_A, data_direction, j, IsBigEndian)
        ElementConverter(conv_buf, stir_fan.Sensor_Diff, data_direction, j, IsBigEndian)
        ElementConverter(conv_buf, stir_fan.Heat_Diff, data_direction, j, IsBigEndian)
        ElementConverter(conv_buf, stir_fan.Diff_On(0), data_direction, j, IsBigEndian)
        ElementConverter(conv_buf, stir_fan.Diff_On(1), data_direction, j, IsBigEndian)
        ElementConverter(conv_buf, stir_fan.Diff_Off(0), data_direction, j, IsBigEndian)
        ElementConverter(conv_buf, stir_fan.Diff_Off(1), data_direction, j, IsBigEndian)
    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean


        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else

        End If

    End Function

    ''' <summary>
    ''' Column 0 holds the read-only row number, and columns 1 to 5 become checkbox cells for the
    ''' five Program bits.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PPE_Stir_Fan0")

        dg_display.TheDataGrid.Columns(1).HeaderText = "-" & Language("PPE_Stir_Fan1") & "-"
        dg_display.TheDataGrid.Columns(2).HeaderText = "-" & Language("PPE_Stir_Fan2") & "-"
        dg_display.TheDataGrid.Columns(3).HeaderText = "-" & Language("PPE_Stir_Fan3") & "-"
        dg_display.TheDataGrid.Columns(4).HeaderText = "-" & Language("PPE_Stir_Fan4") & "-"
        dg_display.TheDataGrid.Columns(5).HeaderText = "-" & Language("PPE_Stir_Fan5") & "-"

        ' The loop starts at 0 so column 0 is centred too, but only columns from 1 on get a
        ' checkbox cell.
        For i = 0 To m_intTableTotalColumns - 1
            If i > 0 Then
                dg_display.ColumnPresentation(i) = New DataGridViewCheckBoxCell()
            End If
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next

        dg_display.ColumnFormat(0) = "{0:0}"
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        Return True

    End Function


    ''' <summary>
    ''' Six columns give the row number plus one column per bit for bits 0 to 4, and sixteen rows
    ''' give one row per Program entry.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            m_intTableTotalColumns = 6
            m_intTableTotalRows = 16
        End If

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub


    ''' <summary>
    ''' Column 0 shows r + 1, so rows are numbered from 1. Each bit column gets the masked value
    ''' rather than True or False. For example, if Program(r) = 5, columns 1 to 5 get 1, 0, 4, 0 and
    ''' 0.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim r As Integer

        For r = 0 To m_intTableTotalRows - 1
            dg_table.AddData(r + 1, r, 0)
            dg_table.AddData(stir_fan.Program(r) And 1, r, 1)
            dg_table.AddData(stir_fan.Program(r) And 2, r, 2)
            dg_table.AddData(stir_fan.Program(r) And 4, r, 3)
            dg_table.AddData(stir_fan.Program(r) And 8, r, 4)
            dg_table.AddData(stir_fan.Program(r) And 16, r, 5)
        Next

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table)
        Else
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds each Program byte from the five checkbox cells of its row. Only Program is assigned
    ''' here.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable)
        Dim val As Byte
        Dim r As Integer
        Dim c As Integer
        Dim bit_mask As Integer
        Dim sa(4) As String

        ' ReadData and CopyData run before the loop, so the Program values set below are written
        ' last.
        ReadData(CByte(m_intControllerID), curr_secondery)
        CopyData(DataDirection.TABLE_TO_GRID)

        For r = 0 To m_intTableTotalRows - 1
            val = 0
            bit_mask = 1
            For c = 1 To 5
                ' Any cell text other than "False" or "0" sets the bit. For example, if only
                ' columns 1 and 3 are ticked, val becomes 1 Or 4 = 5.
                If dg_table(r, c) <> "False" And dg_table(r, c) <> "0" Then
                    val = val Or bit_mask
                End If
                bit_mask *= 2
            Next
            stir_fan.Program(r) = val
        Next

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

    End Sub
End Class

''' <summary>
''' Shows twelve curtain records as grid columns 1 to 12. Rows 0 to 8 are the parameters of each
''' record, with their labels in column 0.
''' </summary>
Public Class NaturalCurtains
    Inherits cTable
    ''' <summary>
    ''' Column c of the grid maps to element c - 1, so elements 0 to 11 fill columns 1 to 12.
    ''' </summary>
    Private nat_curt() As NaturalCurtains_Struct

    Sub New()
        ' ReDim with 11 gives twelve elements, the count that CopyDataVer1 and the 13 grid columns
        ' expect.
        ReDim nat_curt(11)
        m_intTableCommandID = 46
        _ShowColumnsHeader = True
        m_strTableName = "Menu_2_7P"
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    ''' <summary>
    ''' For each of the twelve records, ten fields are transferred in this fixed order, and j
    ''' carries the position from one record to the next. This wire order is not the grid row order.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim j As Integer
        Dim i As Integer
        j = 1
        For i = 0 To 11
            ElementConverter(conv_buf, nat_curt(i)._Step, data_direction, j, IsBigEndian)
            ElementConverter(conv_buf, nat_curt(i).Wind_Program, data_direction, j, IsBigEndian)
            ElementConverter(conv_buf, nat_curt(i).Wind_Step, data_direction, j, IsBigEndian)
            ' Dummy has no grid row but still takes its place in the buffer, so the fields after
            ' it stay aligned.
            ElementConverter(conv_buf, nat_curt(i).Dummy, data_direction, j, IsBigEndian)
            ElementConverter(conv_buf, nat_curt(i).Delay, data_direction, j, IsBigEndian)
            ElementConverter(conv_buf, nat_curt(i).Wind_Dir_From, data_direction, j, IsBigEndian)
            ElementConverter(conv_buf, nat_curt(i).Wind_Dir_To, data_direction, j, IsBigEndian)
            ElementConverter(conv_buf, nat_curt(i).Wind_Delay, data_direction, j, IsBigEndian)
            ElementConverter(conv_buf, nat_curt(i).Open_Diff, data_direction, j, IsBigEndian)
            ElementConverter(conv_buf, nat_curt(i).Close_diff, data_direction, j, IsBigEndian)
        Next
    End Sub


    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else

        End If
    End Function

    ''' <summary>
    ''' Only rows 0 and 1, the two difference values, get a one-decimal format. The other rows keep
    ''' the default format.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer
        For i = 1 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            dg_display.CellFormat(0, i) = "{0:0.0}"
            dg_display.CellFormat(1, i) = "{0:0.0}"
            dg_display.TheDataGrid.Columns(i).HeaderText = "- " & i & " -"
        Next

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PPE_Natural_Curtains9")
        dg_display.TheDataGrid.Columns(0).Frozen = True
        dg_display.TheDataGrid.Columns(0).DividerWidth = 3

        Return True

    End Function

    ''' <summary>
    ''' Thirteen columns are the label column plus twelve curtain records, and nine rows are the
    ''' nine editable parameters.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            m_intTableTotalColumns = 13
            m_intTableTotalRows = 9
        End If

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim c As Integer

        For c = 0 To m_intTableTotalRows - 1
            ' Row labels use the keys PPE_Natural_Curtains0 to PPE_Natural_Curtains8. Key 9 is the
            ' column 0 header.
            dg_table(c, 0) = Language("PPE_Natural_Curtains" & c)
        Next

        ' Open_Diff and Close_diff pass through DiffToView for display. UpdateStructVer1 reverses
        ' this with DiffToTransmit.
        For c = 1 To m_intTableTotalColumns - 1
            dg_table(0, c) = DiffToView(nat_curt(c - 1).Open_Diff)
            dg_table(1, c) = DiffToView(nat_curt(c - 1).Close_diff)
            dg_table(2, c) = nat_curt(c - 1)._Step
            dg_table(3, c) = nat_curt(c - 1).Delay
            dg_table(4, c) = nat_curt(c - 1).Wind_Program
            dg_table(5, c) = nat_curt(c - 1).Wind_Dir_From
            dg_table(6, c) = nat_curt(c - 1).Wind_Dir_To
            dg_table(7, c) = nat_curt(c - 1).Wind_Delay
            dg_table(8, c) = nat_curt(c - 1).Wind_Step
        Next

        ' Fills help_array with the values just shown, so ValueValidation can restore a cell to
        ' its last accepted value.
        UpdateHelpArray(dg_table)

    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        Else

        End If

    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        Dim c As Integer

        For c = 1 To m_intTableTotalColumns - 1
            ' Each grid row is assigned back to the same field it was read from in
            ' UpdateDataGridVer1.
            nat_curt(c - 1).Open_Diff = DiffToTransmit(dg_table(0, c))
            nat_curt(c - 1).Close_diff = DiffToTransmit(dg_table(1, c))
            nat_curt(c - 1)._Step = dg_table(2, c)
            nat_curt(c - 1).Delay = dg_table(3, c)
            nat_curt(c - 1).Wind_Program = dg_table(4, c)
            nat_curt(c - 1).Wind_Dir_From = dg_table(5, c)
            nat_curt(c - 1).Wind_Dir_To = dg_table(6, c)
            nat_curt(c - 1).Wind_Delay = dg_table(7, c)
            nat_curt(c - 1).Wind_Step = dg_table(8, c)
        Next

    End Sub


    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        Else
        End If
    End Sub
    ''' <summary>
    ''' A rejected entry is replaced by the help_array copy of that cell. An accepted entry is
    ''' stored there as the new value to fall back on.
    ''' </summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim vmin As Object = 0
        Dim vmax As Object = 0
        Dim val As Object

        val = dg_table(row_num, col_num)
        ' An emptied cell is reverted rather than treated as zero.
        If val.ToString = "" Then ' Check for an empty value
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        ElseIf Not CheckMinus(val) Or Not IsNumeric(val) Then ' Check inserted value is a number or not
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        Select Case row_num
            Case 0
                ' Open and close differences limit each other, so open must stay at least 0.3
                ' above close. For example, with 2.0 in row 1, row 0 must be at least
                ' DiffToView(2.3) and at most DiffToView(20).
                vmin = DiffToView(dg_table(1, col_num) + 0.3)
                vmax = DiffToView(20)
            Case 1
                vmin = DiffToView(-40)
                ' Close ranges from DiffToView(-40) up to the open value minus 0.3, which mirrors
                ' the rule in row 0.
                vmax = DiffToView(DiffToView(dg_table(0, col_num) - 0.3))
            Case 2
                vmin = 0
                vmax = 100
            Case 3, 7
                vmin = 10
                vmax = 999
            Case 4
                vmin = 0
                vmax = 4
            Case 5, 6
                vmin = 0
                vmax = 360
            Case 8
                vmin = 1
                vmax = 10
        End Select

        ' The rows covered above are 0 to 8, which are all rows of this table. The limits are the
        ' ones set in the Select Case for the edited row.
        If Not CheckMinMaxValue(val, vmin, vmax) Then
            ShowMinMaxMsg(Language("PPE_Message3"), vmin, vmax)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Stored only after all checks pass, so help_array always holds the last accepted value
        ' for the cell.
        help_array(row_num, col_num) = val
    End Sub
End Class


''' <summary>
''' VBFixedArray(1) marks Intens and Relay as two-element arrays (indexes 0 and 1) for fixed-length
''' handling.
''' </summary>
Friend Structure Light_Struct
    <VBFixedArray(1)> Dim Intens() As Byte
    <VBFixedArray(1)> Dim Relay() As Byte
    Dim Day As Short
    Dim start As Short

    ''' <summary>
    ''' Array fields of a structure start as Nothing, so Initialize must run before Intens or Relay
    ''' is indexed. It gives each array two elements.
    ''' </summary>
    Sub Initialize()
        ReDim Intens(1)
        ReDim Relay(1)
    End Sub
End Structure
