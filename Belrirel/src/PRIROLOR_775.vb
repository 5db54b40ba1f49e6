' Edits a 20-slot nipple flush schedule, where each slot has a start time, an on value and one of
' three statuses. Two more byte arrays are carried through the buffer but never shown.
' NippleFlush_Struct holds the arrays and must be sized by Initialize, which the NippleFlush
' constructor calls first. CopyData moves the arrays to and from conv_buf,
' ConvertDataFromStructureToDataTable renders each slot as one of 20 grid rows, and UpdateStruct
' reads edited rows back, converting times with FromTimeToNum. Only table version 1 changes
' anything.
Option Explicit On
Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex

''' <summary>
''' The arrays stay Nothing until Initialize runs ReDim, and the bounds are inclusive, so From_T,
''' On_T and Status hold 20 elements, Day_N 7 and Order 10.
''' </summary>
Friend Structure NippleFlush_Struct
    <VBFixedArray(19)> Public From_T() As Short
    <VBFixedArray(19)> Public On_T() As Byte
    <VBFixedArray(19)> Public Status() As Byte
    <VBFixedArray(6)> Public Day_N() As Byte
    <VBFixedArray(9)> Public Order() As Byte

    Public Sub Initialize()
        ReDim From_T(19)
        ReDim On_T(19)
        ReDim Status(19)
        ReDim Day_N(6)
        ReDim Order(9)
    End Sub
End Structure

''' <summary>
''' 7.6 P
''' </summary>
Partial Public Class NippleFlush
Inherits cTable

    Public Sub New()
        m_intTableCommandID = 58
        _ShowColumnsHeader = True
        ' This must run before any CopyData or grid call, since every method indexes these arrays
        ' directly.
        nipple_flush.Initialize()
        m_strTableName = "Menu_7_6P"
    End Sub


    Friend nipple_flush As NippleFlush_Struct
 
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Select Case Me.Table_Version
            Case 1
                CopyDataVer1(data_direction)
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Whole arrays are sent one after another (all 20 From_T values, then On_T, Status, the 7
    ''' Day_N bytes and the 10 Order bytes), so this order defines the buffer layout.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)

        Dim ind As Integer

        ind = 1
        For i As Integer = 0 To 19
            ElementConverter(conv_buf, nipple_flush.From_T(i), data_direction, ind, Me.IsBigEndian)
        Next i
        For i As Integer = 0 To 19
            ElementConverter(conv_buf, nipple_flush.On_T(i), data_direction, ind, Me.IsBigEndian)
        Next i
        For i As Integer = 0 To 19
            ElementConverter(conv_buf, nipple_flush.Status(i), data_direction, ind, Me.IsBigEndian)
        Next i
        For i As Integer = 0 To 6
            ElementConverter(conv_buf, nipple_flush.Day_N(i), data_direction, ind, Me.IsBigEndian)
        Next i

        For i As Integer = 0 To 9
            ElementConverter(conv_buf, nipple_flush.Order(i), data_direction, ind, Me.IsBigEndian)
        Next i


    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Select Case Me.Table_Version
            Case 1
                Return Me.DisplayDataGridVer1(dg_display)

            Case Else
        End Select
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        For i As Integer = 0 To m_intTableTotalColumns - 1
            ' Header keys are built from the column index, giving "PPE_Nipple_Flush0" to
            ' "PPE_Nipple_Flush2".
            dg_display.TheDataGrid.Columns(i).HeaderText = Me.Language("PPE_Nipple_Flush" & i)
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next

        ' Column 2 becomes a drop-down in every row listing status texts Combo0 to Combo2, the
        ' same suffixes UpdateDataGridVer1 builds from Status.
        dg_display.ColumnPresentation(2) = New DataGridViewComboBoxCell
        For i As Integer = 0 To m_intTableTotalRows - 1
            For t As Integer = 0 To 2
                dg_display.ComboCellList(i, 2) = Me.Language("PPE_Nipple_Flush_Combo" & t)
            Next t
        Next i

        dg_display.ColumnFormat(0) = "{0:00:00}"
        dg_display.ColumnFormat(1) = "{0:0}"


        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        Select Case Me.Table_Version
            Case 1
                m_intTableTotalColumns = 3
                m_intTableTotalRows = 20
            Case Else
        End Select
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        Select Case Me.Table_Version
            Case 1
                Me.UpdateDataGridVer1(dg_table)
            Case Else
        End Select

    End Sub
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)

        For i As Integer = 0 To m_intTableTotalRows - 1
            ' From_T is a numeric time turned into text by FromNumToTime, and UpdateStructVer1
            ' converts it back with FromTimeToNum.
            dg_table(i, 0) = FromNumToTime(nipple_flush.From_T(i))
            dg_table(i, 1) = nipple_flush.On_T(i)
            dg_table(i, 2) = Me.Language("PPE_Nipple_Flush_Combo" & nipple_flush.Status(i))
        Next i

        Me.UpdateHelpArray(dg_table)

    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Select Case Me.Table_Version
            Case 1
                Me.UpdateStructVer1(dg_table, dg_display)
            Case Else
        End Select

    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        For i As Integer = 0 To m_intTableTotalRows - 1

            nipple_flush.From_T(i) = FromTimeToNum(dg_table(i, 0))
            nipple_flush.On_T(i) = dg_table(i, 1)
            ' Status is read from dg_display, the combo cell's value, not from the text shown in
            ' dg_table.
            nipple_flush.Status(i) = dg_display(i, 2)

        Next i


    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Select Case Me.Table_Version
            Case 1
                ValueValidationVer1(row_num, col_num, dg_table)
            Case Else

        End Select
    End Sub

End Class
