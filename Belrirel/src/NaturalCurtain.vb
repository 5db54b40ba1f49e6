' Holds eleven curtain records in nat_curt and exchanges them with the transmit buffer and a
' ten-row, seven-column grid. CopyData fills the records from element 0 upward, while the grid
' methods map row i to element i + 1, so element 0 is transferred but never shown or edited.
' ValueValidationVer1 checks each edited cell against bounds set per column. It restores the value
' saved in help_array when input is empty, non-numeric or out of range, and stores the value there
' when it is accepted.
Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex.Utilities
#If compact_framework Then
Imports Velvono3.Velvono3Classes
#End If

''' <summary>
''' One record of the table; the field order here is the order CopyDataVer1 converts, and Len of
''' this type sets the record stride.
''' </summary>
Friend Structure NaturalCurtain_Struct
    Dim Day As Int16
    Dim _On As Int16
    Dim Off As Int16
    Dim Curtains_Min As Byte
    Dim Curtains_Max As Byte
    ''' <summary>
    ''' VBFixedArray(1) gives two elements, indices 0 and 1, which exist only after Initialize runs.
    ''' </summary>
    <VBFixedArray(1)> Dim _Exit() As Byte
    Public Sub Initialize()
        ReDim _Exit(1)
    End Sub
End Structure

Public Class NaturalCurtain
    Inherits cTable

    ''' <summary>
    ''' Eleven records, indices 0 to 10; the grid shows only 1 to 10.
    ''' </summary>
    Private ARRAY_SIZE As Int16 = 11
    Private nat_curt(ARRAY_SIZE - 1) As NaturalCurtain_Struct

    Public Sub New()
        Me.m_intTableCommandID = 37
        ' Each record's _Exit array is allocated here; indexing it before this would fail on a
        ' Nothing array.
        For i As Integer = 0 To ARRAY_SIZE - 1
            Me.nat_curt(i).Initialize()
        Next
        Me.m_strTableName = "Menu_1_6P"
        Me.enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Me.Table_Version = 1 Then
            Me.CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer = 1
        Dim i As Integer = 0
        ' Len gives the byte size of one record, used as the loop step so that one pass converts
        ' one record.
        Dim data_size As Integer = Len(nat_curt(0))
        ' offset only counts passes, while index carries the buffer position. For example, a total
        ' size of 11 times data_size gives 11 passes, with i running from 0 to 10.
        For offset As Integer = 1 To m_intTotalTableDataSize Step data_size
            ElementConverter(conv_buf, nat_curt(i).Day, data_direction, index, Me.IsBigEndian)
            ElementConverter(conv_buf, nat_curt(i)._On, data_direction, index, Me.IsBigEndian)
            ElementConverter(conv_buf, nat_curt(i).Off, data_direction, index, Me.IsBigEndian)
            ElementConverter(conv_buf, nat_curt(i).Curtains_Min, data_direction, index, Me.IsBigEndian)
            ElementConverter(conv_buf, nat_curt(i).Curtains_Max, data_direction, index, Me.IsBigEndian)
            ElementConverter(conv_buf, nat_curt(i)._Exit(0), data_direction, index, Me.IsBigEndian)
            ElementConverter(conv_buf, nat_curt(i)._Exit(1), data_direction, index, Me.IsBigEndian)
            i += 1
        Next

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Me.Table_Version = 1 Then
            Return Me.DisplayDataGridVer1(dg_display)
        Else
            Return False
        End If
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' Headers come from keys numbered by column, for example PPE_Natural_Min_Vent5 for column
        ' 5, and all values display as whole numbers.
        For i As Integer = 0 To m_intTableTotalColumns - 1
            dg_display.TheDataGrid.Columns(i).HeaderText = Language("PPE_Natural_Min_Vent" & i)
            dg_display.ColumnFormat(i) = "{0:0}"
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next

        ' Wider dividers after columns 0, 2 and 4 group the columns as Day, Min/Max, Off/On and
        ' the two exits.
        dg_display.TheDataGrid.Columns(0).DividerWidth = 4
        dg_display.TheDataGrid.Columns(2).DividerWidth = 4
        dg_display.TheDataGrid.Columns(4).DividerWidth = 4

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Me.Table_Version = 1 Then
            ' Ten rows, one for each of elements 1 to 10 of nat_curt.
            m_intTableTotalColumns = 7
            m_intTableTotalRows = 10
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 1 Then
            Me.UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        For i As Integer = 0 To m_intTableTotalRows - 1
            ' The column order Day, Min, Max, Off, On, Exit 0, Exit 1 differs from the struct
            ' order; UpdateStructVer1 reads the columns back with the same mapping.
            dg_table(i, 0) = nat_curt(i + 1).Day
            dg_table(i, 1) = nat_curt(i + 1).Curtains_Min
            dg_table(i, 2) = nat_curt(i + 1).Curtains_Max
            dg_table(i, 3) = nat_curt(i + 1).Off
            dg_table(i, 4) = nat_curt(i + 1)._On
            dg_table(i, 5) = nat_curt(i + 1)._Exit(0)
            dg_table(i, 6) = nat_curt(i + 1)._Exit(1)
        Next
        ' Runs after the cells are filled, so help_array-based restores in ValueValidationVer1
        ' start from the values now shown.
        Me.UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 1 Then
            Me.UpdateStructVer1(dg_table, dg_display)
        End If
    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        For i As Integer = 0 To m_intTableTotalRows - 1
            ' Cell values convert implicitly to Int16 or Byte. There is no Try here, so a cell
            ' that fails to convert raises to the caller and leaves earlier rows already written.
            nat_curt(i + 1).Day = dg_table(i, 0)
            nat_curt(i + 1).Curtains_Min = dg_table(i, 1)
            nat_curt(i + 1).Curtains_Max = dg_table(i, 2)
            nat_curt(i + 1).Off = dg_table(i, 3)
            nat_curt(i + 1)._On = dg_table(i, 4)
            nat_curt(i + 1)._Exit(0) = dg_table(i, 5)
            nat_curt(i + 1)._Exit(1) = dg_table(i, 6)
        Next

    End Sub


    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 1 Then
            Me.ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub

    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim start_min_val As Object = 0
        Dim start_max_val As Object = 0
        ' Every rejection below puts back the help_array value, so help_array serves as the last
        ' accepted value of each cell.
        Dim entered_value As Object = dg_table(row_num, col_num)

        If entered_value.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Input that fails CheckMinus or IsNumeric is reverted without a message.
        If Not CheckMinus(entered_value) Or Not IsNumeric(entered_value) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        Else
            Select Case col_num
                Case 0
                    start_min_val = 0
                    start_max_val = 999
                    If CheckMinMaxValue(entered_value, start_min_val, start_max_val) Then
                        ' When a row with day 0 and both exits 0 gets a day, it takes the exits of
                        ' the row above in both grid and help_array. For example, row 3 at 0/0/0
                        ' given day 20, with row 2 exits 5 and 12, becomes 20/5/12. Row 0 has no
                        ' row above and is skipped.
                        If help_array(row_num, col_num) = 0 And dg_table(row_num, 5) = 0 And dg_table(row_num, 6) = 0 And row_num <> 0 Then
                            dg_table(row_num, 5) = dg_table(row_num - 1, 5)
                            dg_table(row_num, 6) = dg_table(row_num - 1, 6)
                            help_array(row_num, 5) = dg_table(row_num - 1, 5)
                            help_array(row_num, 6) = dg_table(row_num - 1, 6)
                        End If
                        help_array(row_num, col_num) = entered_value
                    Else
                        ShowMinMaxMsg(CStr(Language("PPE_Message3")), start_min_val, start_max_val)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    End If
                    ' Column 0 ends here because the shared range check below would only repeat
                    ' it.
                    Exit Sub
                Case 1
                    start_min_val = 0
                    ' Min is bounded by the same row's current Max, and Max by its current Min.
                    ' For example, with 20 and 60, a Min of 70 or a Max of 10 is rejected.
                    start_max_val = dg_table(row_num, col_num + 1)
                Case 2
                    start_min_val = dg_table(row_num, col_num - 1)
                    start_max_val = 100
                Case 3 To 4
                    start_min_val = 0
                    start_max_val = 999
                Case 5 To 6
                    ' Exit values run from 1 to 30, so the 0 that the Day case tests for cannot be
                    ' entered here.
                    start_min_val = 1
                    start_max_val = 30
            End Select

            If Not CheckMinMaxValue(entered_value, start_min_val, start_max_val) Then
                ' The message shows the bounds in force, and the cell reverts to its last accepted
                ' value.
                ShowMinMaxMsg(CStr(Language("PPE_Message3")), start_min_val, start_max_val)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
            Else
                help_array(row_num, col_num) = entered_value
            End If
        End If
    End Sub

End Class
