' Presents feed bin values from a controller table buffer as a three-row grid of labels and
' values, and writes edits back. Data moves from conv_buf into the feed_bin_set structure through
' CopyData. It then goes from the structure into grid cells, with weights converted for viewing,
' and back through UpdateStruct, with weights converted for sending. ValueValidation checks each
' edited cell and falls back to help_array, which is refreshed after the grid is filled. Only
' table version 6 is handled; for other versions the overrides do nothing and
' PrepareGridForDisplay returns True.
Option Explicit On
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio
Public Class FeedBinSetting
    Inherits cTable
    ''' <summary>
    ''' Sets base-class state: the table command ID, no column header row, and enable_send_to on.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 69
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Versions other than 6 leave the structure untouched.
        If Table_Version = 6 Then
            CopyDataVer6(data_direction)
        End If

    End Sub
    Private Sub CopyDataVer6(ByVal data_direction As DataDirection)
        ' All four calls share data_location, which starts at 1, so the order of these calls sets
        ' the field order in conv_buf. Dummy keeps its slot in that sequence even though it has no
        ' grid row.
        Dim data_location As Integer = 1
        ElementConverterA(conv_buf, feed_bin_set.Resume_Time, data_direction, data_location)
        ElementConverterA(conv_buf, feed_bin_set.Dummy, data_direction, data_location)
        ElementConverterA(conv_buf, feed_bin_set.Min_Fill, data_direction, data_location)
        ElementConverterA(conv_buf, feed_bin_set.Fill_Detection, data_direction, data_location)

    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 6 Then
            Return DisplayDataGridVer6(dg_display)
        End If
        Return True
    End Function
    Private Function DisplayDataGridVer6(ByRef dg_display As datagridDisplay) As Boolean

        ' Column 0 holds the row labels and is locked; column 1 holds values shown as whole
        ' numbers.
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnFormat(1) = "{0:0}"
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 6 Then
            ' The three rows map to Min_Fill, Fill_Detection and Resume_Time; Dummy is not shown.
            m_intTableTotalRows = 3
            m_intTableTotalColumns = 2
        End If

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 6 Then
            UpdateDataGridVer6(dg_table)
        End If

    End Sub

    Private Sub UpdateDataGridVer6(ByRef dg_table As datagridTable)
        Dim row_id As Integer
        ' Labels come from the language keys PP_Silo_Set1 to PP_Silo_Set3.
        For row_id = 0 To m_intTableTotalRows - 1
            dg_table(row_id, 0) = Language("PP_Silo_Set" & (row_id + 1))
        Next
        ' Both weights are converted for viewing, while Resume_Time is shown as stored.
        dg_table(0, 1) = WeightToViewNoFormat(feed_bin_set.Min_Fill)
        dg_table(1, 1) = WeightToViewNoFormat(feed_bin_set.Fill_Detection)
        dg_table(2, 1) = feed_bin_set.Resume_Time

        ' Refreshes help_array, which validation falls back to when an edit is rejected.
        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 6 Then
            UpdateStructVer6(dg_table, dg_display)
        End If
    End Sub

    Private Sub UpdateStructVer6(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        ' Weights are converted back for sending, so rows must stay in the order
        ' UpdateDataGridVer6 filled them.
        feed_bin_set.Min_Fill = WeightToTransmit(dg_table(0, 1))
        feed_bin_set.Fill_Detection = WeightToTransmit(dg_table(1, 1))
        feed_bin_set.Resume_Time = dg_table(2, 1)

    End Sub

    ''' <summary>
    ''' Holds the values exchanged with conv_buf and shown in the grid.
    ''' </summary>
    Private feed_bin_set As FeedBinSetting_Struct

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 6 Then
            ValueValidationVer6(row_num, col_num, dg_table)
        End If

    End Sub

    Private Sub ValueValidationVer6(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim max_val, min_val As Object
        min_val = 0
        max_val = 0
        Dim str As Object = dg_table(row_num, col_num)

        ' An empty cell reverts to the last accepted value from help_array.
        If dg_table(row_num, col_num).ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Values rejected by CheckMinus or not numeric also revert, with no message.
        If CheckMinus(str) = False Or IsNumeric(str) = False Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        Select Case row_num
            Case 0

                ' Min_Fill limits are 150 and 2000 in stored units, converted for viewing and
                ' rounded to whole numbers.
                max_val = String.Format("{0:0}", WeightToViewNoFormat(2000))
                min_val = String.Format("{0:0}", WeightToViewNoFormat(150))

                'Min_Fill
                If CheckMinMaxValue(str, min_val, max_val) = True Then
                    ' Keeps Fill_Detection no higher than Min_Fill: entering 300 while row 1 shows
                    ' 500 lowers row 1 to 300 and records both values in help_array.
                    If Val(dg_table(row_num, col_num)) < Val(dg_table(row_num + 1, col_num)) Then
                        dg_table(row_num + 1, col_num) = dg_table(row_num, col_num)
                        help_array(row_num, col_num) = dg_table(row_num, col_num)
                        help_array(row_num + 1, col_num) = dg_table(row_num + 1, col_num)

                    Else
                        dg_table(row_num, col_num) = str
                        help_array(row_num, col_num) = dg_table(row_num, col_num)


                    End If


                Else
                    ShowMinMaxMsg(Language("PP_Message5"), min_val, max_val)
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If


            Case 1
                ' Fill_Detection's upper bound is the current Min_Fill cell, so with Min_Fill at
                ' 400 an entry of 450 is rejected and the old value returns.
                max_val = dg_table(row_num - 1, col_num)
                min_val = String.Format("{0:0}", WeightToViewNoFormat(0))
                'Fill detection
                If CheckMinMaxValue(str, min_val, max_val) = True Then
                    dg_table(row_num, col_num) = str
                    help_array(row_num, col_num) = dg_table(row_num, col_num)
                Else
                    ShowMinMaxMsg(Language("PP_Message5"), min_val, max_val)
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                End If
            Case 2
                ' Resume_Time is checked in its raw units, from 0 to 60.
                min_val = 0
                max_val = 60

                'Resume time
                If CheckMinMaxValue(str, min_val, max_val) = True Then
                    dg_table(row_num, col_num) = str
                    help_array(row_num, col_num) = dg_table(row_num, col_num)
                Else
                    ShowMinMaxMsg(Language("PP_Message5"), min_val, max_val)
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                End If
        End Select

    End Sub

End Class
