' Holds 140 two-value records. The first value is a code that selects a relay or analog output
' name, and the second is a 13-bit mask. The used records are shown as a grid with one name column
' and thirteen check-box columns. Record 0 is never shown, and grid row n maps to record n+1.
' SetRowsAndColsNum counts records with a positive code, UpdateDataGridVer6 unpacks each mask bit
' into its own column, and UpdateStructVer6 packs the ticked columns back into the mask. All
' overrides act only when Table_Version is 6.
Imports System.Windows.Forms

Friend Structure TempDefinition_Struct
    ''' <summary>
    ''' Element 0 is the code that selects the row's name; element 1 is the bit mask behind the
    ''' thirteen check boxes.
    ''' </summary>
    <VBFixedArray(1)> _
    Public Temp_Definition() As Short


    Public Sub Initialize()
        ' Until this runs, Temp_Definition is Nothing and indexing it throws, so the constructor
        ' calls it for every record before any other use.
        ReDim Temp_Definition(1)
    End Sub
End Structure

Public Class TempDefinition
    Inherits SolnoLio.cPlatinumTable

    Private Const ARRAY_SIZE As Short = 140

    Private temp_definition(ARRAY_SIZE - 1) As TempDefinition_Struct

    Public Sub New()
        m_intTableCommandID = 67
        _ShowColumnsHeader = True
        m_strTableName = "Menu_8_7P"
        For cnt As Integer = 0 To ARRAY_SIZE - 1
            temp_definition(cnt).Initialize()
        Next
        enable_send_to = True
        m_intRecordSize = Len(temp_definition(0))
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 6 Then
            CopyDataVer6(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer6(ByVal data_direction As DalnoMex.DataDirection)
        Dim byte_in_buf As Integer = 1
        Dim data_num As Integer = 0
        Dim record_size As Integer = Len(temp_definition(0))
        Dim byte_max As Integer = m_intTotalTableDataSize
        Dim byte_cnt As Integer = 1

        ' As in the other tables, this runs while byte_cnt <= byte_max, stepping by record_size
        ' from byte 1. The number of records read or written therefore follows
        ' m_intTotalTableDataSize.
        While Math.Sign(record_size) * byte_cnt <= Math.Sign(record_size) * byte_max

            DalnoMex.Utilities.ElementConverter(conv_buf, temp_definition(data_num).Temp_Definition(0), data_direction, byte_in_buf, IsBigEndian)
            DalnoMex.Utilities.ElementConverter(conv_buf, temp_definition(data_num).Temp_Definition(1), data_direction, byte_in_buf, IsBigEndian)

            data_num += 1
            byte_cnt += record_size
        End While
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        If Table_Version = 6 Then
            Return DisplayDataGridVer6(dg_display)
        End If
    End Function

    Private Function DisplayDataGridVer6(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PPE_Install_Relay1")

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(0).Frozen = True

        For col_num As Integer = 1 To m_intTableTotalColumns - 1
            dg_display.ColumnPresentation(col_num) = New DataGridViewCheckBoxCell
            dg_display.ColumnAlignment(col_num) = DataGridViewContentAlignment.MiddleCenter
            dg_display.TheDataGrid.Columns(col_num).HeaderText = Language("PPE_Temp_Definition") & " " & col_num
        Next
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 6 Then
            m_intTableTotalColumns = 14
            m_intTableTotalRows = 0
            For data_num As Integer = 1 To ARRAY_SIZE - 1
                ' Starts at record 1 and counts every record with a positive code. For example,
                ' codes 0, 5, 20, 0 in records 0 to 3 give two rows.
                If temp_definition(data_num).Temp_Definition(0) > 0 Then
                    m_intTableTotalRows += 1
                End If
            Next
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Table_Version = 6 Then
            UpdateDataGridVer6(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer6(ByRef dg_table As DalnoMex.datagridTable)
        Dim relay_name_len As Integer
        For row_num As Integer = 0 To m_intTableTotalRows - 1
            ' Rows stop at the first record whose code is not positive, so only an unbroken run of
            ' positive codes starting at record 1 is shown.
            If temp_definition(row_num + 1).Temp_Definition(0) > 0 Then
                ' Columns 1 to 9 show bits 0 to 8 by masking and then dividing. For example, mask
                ' 5 gives column 1 = 1, column 2 = (5 And 2)/2 = 0 and column 3 = (5 And 4)/4 = 1.
                dg_table.AddData(temp_definition(row_num + 1).Temp_Definition(1) And &H1, row_num, 1)
                dg_table.AddData((temp_definition(row_num + 1).Temp_Definition(1) And &H2S) / 2, row_num, 2)
                dg_table.AddData((temp_definition(row_num + 1).Temp_Definition(1) And &H4S) / 4, row_num, 3)
                dg_table.AddData((temp_definition(row_num + 1).Temp_Definition(1) And &H8S) / 8, row_num, 4)
                dg_table.AddData((temp_definition(row_num + 1).Temp_Definition(1) And &H10S) / 16, row_num, 5)
                dg_table.AddData((temp_definition(row_num + 1).Temp_Definition(1) And &H20S) / 32, row_num, 6)
                dg_table.AddData((temp_definition(row_num + 1).Temp_Definition(1) And &H40S) / 64, row_num, 7)
                dg_table.AddData((temp_definition(row_num + 1).Temp_Definition(1) And &H80S) / 128, row_num, 8)
                dg_table.AddData((temp_definition(row_num + 1).Temp_Definition(1) And &H100S) / 256, row_num, 9)

                ' Columns 10 to 13 show bits 9 to 12 by shifting, which yields the same 0 or 1 as
                ' the division above.
                dg_table.AddData((temp_definition(row_num + 1).Temp_Definition(1) >> 9) And &H1, row_num, 10)
                dg_table.AddData((temp_definition(row_num + 1).Temp_Definition(1) >> 10) And &H1, row_num, 11)
                dg_table.AddData((temp_definition(row_num + 1).Temp_Definition(1) >> 11) And &H1, row_num, 12)
                dg_table.AddData((temp_definition(row_num + 1).Temp_Definition(1) >> 12) And &H1, row_num, 13)

                ' Codes 186 to 193 take their name from the analog output text at key number code
                ' minus 167. So 186 gives key 19 and 193 gives key 26, the top of the list
                ' AnalogOutput offers.
                If (temp_definition(row_num + 1).Temp_Definition(0) >= 186) And (temp_definition(row_num + 1).Temp_Definition(0) <= 193) Then
                    dg_table.Item(row_num, 0) = Language("PPE_Install_Analog_Out_Combo" & temp_definition(row_num + 1).Temp_Definition(0) - 167)
                ElseIf (((temp_definition(row_num + 1).Temp_Definition(0) >= 17) And (temp_definition(row_num + 1).Temp_Definition(0) <= 40))) Then
                    relay_name_len = GetRelayLanguageString(temp_definition(row_num + 1).Temp_Definition(0)).Length
                    dg_table.Item(row_num, 0) = GetRelayLanguageString(temp_definition(row_num + 1).Temp_Definition(0)).Remove((relay_name_len - 1), 1)
                Else
                    dg_table.Item(row_num, 0) = GetRelayLanguageString(temp_definition(row_num + 1).Temp_Definition(0))
                End If
            Else
                Exit For
            End If
        Next
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 6 Then
            UpdateStructVer6(dg_table, dg_display)
        End If
    End Sub

    Private Sub UpdateStructVer6(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        Dim wVal As Short

        For data_num As Integer = 0 To m_intTableTotalRows - 1
            ' The mask is rebuilt from scratch, so a box that is no longer ticked clears its bit.
            temp_definition(data_num + 1).Temp_Definition(1) = 0 ' reset value

            For col_num As Integer = 1 To 13
                ' Any cell value other than "False" or "0" counts as ticked. This covers both
                ' check-box text and the 0 or 1 values loaded by UpdateDataGridVer6.
                If dg_table.Item(data_num, col_num) <> "False" And dg_table.Item(data_num, col_num) <> "0" Then
                    ' Column c adds 2^(c-1), so ticking columns 1, 3 and 13 gives 1 + 4 + 4096 =
                    ' 4101. All thirteen together give 8191, which fits in a Short.
                    wVal = CShort(2 ^ (col_num - 1))
                    temp_definition(data_num + 1).Temp_Definition(1) += wVal
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Left empty: the editable cells are check boxes, and the name column is read-only.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
    End Sub

End Class
