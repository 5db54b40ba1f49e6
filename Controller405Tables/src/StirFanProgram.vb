' Edits 15 program rows, each stored as one byte whose low five bits mark which of fans A to E are
' on. All work is gated on table version 2. SetRowsAndColsNum sizes the grid at 6 by 15, and the
' grid is filled by spreading each byte into a row-number column plus five bit columns.
' DisplayDataGridVer2 labels these columns and turns the bit columns into checkboxes.
' UpdateStructVer2 folds the checked cells back into bytes, and CopyData moves the bytes to or
' from conv_buf.
Imports DalnoMex
Imports System.Windows.Forms

Public Structure StirFan_struct
    Public Program() As Byte

    Public Sub Initialize()
        ' Upper bound 14 gives 15 bytes, indexes 0 to 14, matching the row count and the copy
        ' loop.
        ReDim Program(14)
    End Sub
End Structure

Public Class StirFanProgram
    Inherits SolnoLio.cTable

    Protected m_structStirFan As StirFan_struct

    Sub New()
        m_intTableCommandID = 61 '0x3D
        _ShowColumnsHeader = True
        ' Program stays Nothing until Initialize runs, so this must come before any copy or grid
        ' call.
        m_structStirFan.Initialize()

        enable_send_to = True
    End Sub

#Region "CopyData"
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        If (Table_Version = &H2) Then
            ' Copy Data ver 2.
            CopyDataVer2(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer2(data_direction As DalnoMex.DataDirection)
        Dim buf_len As Integer = 1
        Dim Loc_Counter As Integer

        ' Always converts 15 bytes, whatever the row count is.
        For Loc_Counter = 0 To 14
            Utilities.ElementConverterA(conv_buf, m_structStirFan.Program(Loc_Counter), data_direction, buf_len)
        Next
    End Sub
#End Region

#Region "DataGridDisplay"

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If (Table_Version = &H2) Then
            Return DisplayDataGridVer2(dg_display)
        End If

        Return True
    End Function

    Private Function DisplayDataGridVer2(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' Holds six headers, so m_intTableTotalColumns must not exceed six.
        Dim list_names As List(Of String) = New List(Of String)(New String() {Language("PP_StirFanNumber"), "-A-", "-B-", "-C-", "-D-", "-E-"})

        For i As Integer = 0 To (m_intTableTotalColumns - 1)
            ' Set header names.
            dg_display.TheDataGrid.Columns(i).HeaderText = list_names(i)

            If (i > 0) Then
                dg_display.ColumnPresentation(i) = New DataGridViewCheckBoxCell()
            End If

            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next

        ' Column 0 shows the row number 1 to 15 and is not editable.
        dg_display.ColumnFormat(0) = "{0:0}"
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        Return True
    End Function
#End Region

#Region "SetSize"
    Public Overrides Sub SetRowsAndColsNum()
        If (Table_Version = &H2) Then
            m_intTableTotalColumns = 6
            m_intTableTotalRows = 15
        End If
    End Sub
#End Region

#Region "DataTable"

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If (Table_Version = &H2) Then
            UpdateDataGridVer2(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer2(ByRef dg_table As DalnoMex.datagridTable)
        For i As Integer = 0 To (m_intTableTotalRows - 1)
            dg_table.AddData(i + 1, i, 0)
            ' Bit cells hold the masked value rather than 0 or 1; for example, byte 5 yields 1, 0,
            ' 4, 0, 0 across columns 1 to 5.
            dg_table.AddData(m_structStirFan.Program(i) And &H1, i, 1)
            dg_table.AddData(m_structStirFan.Program(i) And &H2, i, 2)
            dg_table.AddData(m_structStirFan.Program(i) And &H4, i, 3)
            dg_table.AddData(m_structStirFan.Program(i) And &H8, i, 4)
            dg_table.AddData(m_structStirFan.Program(i) And &H10, i, 5)
        Next
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If (Table_Version = &H2) Then
            UpdateStructVer2(dg_table)
        End If
    End Sub

    Private Sub UpdateStructVer2(ByVal dg_table As DalnoMex.datagridTable)
        Const NUMBER_OF_STIR_FANS As Integer = 5

        Dim str_array(NUMBER_OF_STIR_FANS - 1) As String
        Dim row_byte As Byte
        Dim bin_number As Integer

        ' Read current data.
        ReadData(CByte(m_intControllerID), curr_secondery, 0)
        CopyData(DalnoMex.DataDirection.FromByteToData)

        For i As Integer = 0 To (m_intTableTotalRows - 1)
            row_byte = 0
            bin_number = 1

            ' Compose number from active fans.
            For j As Integer = 1 To NUMBER_OF_STIR_FANS
                ' Any cell text other than "False" or "0" counts as on, so both "True" and a
                ' masked value such as "4" set the bit. For example, fans A and C checked give 1
                ' Or 4 = 5.
                If dg_table.CellValue(i, j) <> "False" And dg_table.CellValue(i, j) <> "0" Then
                    row_byte = row_byte Or bin_number
                End If

                ' Doubles through 1, 2, 4, 8 and 16, one bit for each of fans A to E.
                bin_number *= 2
            Next

            m_structStirFan.Program(i) = row_byte
        Next
    End Sub

#End Region

#Region "Validations"
    ''' <summary>
    ''' Accepts any cell value without checking it.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        ' No validations.
        Exit Sub
    End Sub
#End Region
End Class
