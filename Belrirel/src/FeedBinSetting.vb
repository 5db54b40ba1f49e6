''' <summary>
''' Edits a four-row feed bin settings table made of three weight limits and a resume time, plus a
''' fifth buffer field that is copied but never shown. CopyData moves feed_bin_set to or from
''' conv_buf. ConvertDataFromStructureToDataTable converts the weights into view units for the grid.
''' ValueValidation checks each edit against per-row limits and restores the last accepted value
''' from help_array. UpdateStruct converts the grid back for sending. Every versioned path runs only
''' for Table_Version 6. A separate structure holds a day and a small two-dimensional weight array.
''' </summary>
Public Class FeedBinSetting
    Inherits SolnoLio.cTable

    Dim feed_bin_set As FeedBinSetting_Struct
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 71
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 6 Then
            CopyDataVer6(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer6(ByVal data_direction As DalnoMex.DataDirection)

        ' Buffer order from offset 1 is Resume_Time, Dummy, Min_Empty, Min_Fill, Fill_Detection;
        ' Dummy keeps the later fields at their positions although no row shows it.
        Dim index As Integer = 1
        DalnoMex.Utilities.ElementConverter(conv_buf, feed_bin_set.Resume_Time, data_direction, index, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, feed_bin_set.Dummy, data_direction, index, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, feed_bin_set.Min_Empty, data_direction, index, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, feed_bin_set.Min_Fill, data_direction, index, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, feed_bin_set.Fill_Detection, data_direction, index, IsBigEndian)

    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        If Table_Version = 6 Then
            Return (DisplayDataGridVer6(dg_display))
        End If


    End Function

    Private Function DisplayDataGridVer6(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        ' Only the value column gets a format, and it shows whole numbers.
        dg_display.ColumnFormat(1) = "{0:0}"
        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 6 Then
            ' Counts are set only for version 6; the label loop in UpdateDataGridVer6 depends on
            ' the row count being 4.
            m_intTableTotalRows = 4
            m_intTableTotalColumns = 2
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        If Table_Version = 6 Then
            UpdateDataGridVer6(dg_table)
        End If

    End Sub

    Private Sub UpdateDataGridVer6(ByRef dg_table As DalnoMex.datagridTable)

        For x As Integer = 0 To m_intTableTotalRows - 1
            dg_table(x, 0) = Language("PPE_Silo_Set" & x)
        Next

        ' Grid row order (Min_Empty, Min_Fill, Fill_Detection, Resume_Time) differs from the
        ' buffer order; weights go through WeightToViewNoFormat, and the resume time is shown
        ' unconverted.
        dg_table(0, 1) = WeightToViewNoFormat(feed_bin_set.Min_Empty)
        dg_table(1, 1) = WeightToViewNoFormat(feed_bin_set.Min_Fill)
        dg_table(2, 1) = WeightToViewNoFormat(feed_bin_set.Fill_Detection)
        dg_table(3, 1) = feed_bin_set.Resume_Time

        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If Table_Version = 6 Then
            UpdateStructVer6(dg_table, dg_display)
        End If
    End Sub

    Private Sub UpdateStructVer6(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        ' Inverse of the display step: each row maps back to the same field, and weights go
        ' through WeightToTransmit.
        feed_bin_set.Min_Empty = WeightToTransmit(dg_table(0, 1))
        feed_bin_set.Min_Fill = WeightToTransmit(dg_table(1, 1))
        feed_bin_set.Fill_Detection = WeightToTransmit(dg_table(2, 1))
        feed_bin_set.Resume_Time = dg_table(3, 1)
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        If Table_Version = 6 Then
            ValueValidationVer6(row_num, col_num, dg_table)
        End If

    End Sub
    Private Sub ValueValidationVer6(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim Min As Object = 0
        Dim Max As Object = 0

        Dim val_to_check As Object = dg_table(row_num, col_num)

        ' An emptied cell silently reverts to its last accepted value from help_array.
        If dg_table(row_num, col_num).ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Values failing CheckMinus or not numeric also revert, without a message.
        If Not (DalnoMex.Utilities.CheckMinus(val_to_check)) Or Not (IsNumeric(val_to_check)) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        Select Case row_num


            Case 0
                Max = 99
                Min = 0

            Case 1

                ' Row 1 limits are 150 and 2000 in stored units, converted to view units and
                ' formatted as whole numbers.
                Max = String.Format("{0:0}", WeightToViewNoFormat(2000))
                Min = String.Format("{0:0}", WeightToViewNoFormat(150))
                If DalnoMex.Utilities.CheckMinMaxValue(val_to_check, Min, Max) Then
                    ' Keeps row 2 from exceeding row 1: for example, entering 500 in row 1 while
                    ' row 2 holds 800 sets row 2 to 500 and stores both as accepted.
                    If Val(dg_table(row_num, col_num)) < Val(dg_table(row_num + 1, col_num)) Then
                        dg_table(row_num + 1, col_num) = dg_table(row_num, col_num)
                        help_array(row_num, col_num) = dg_table(row_num, col_num)
                        help_array(row_num + 1, col_num) = dg_table(row_num + 1, col_num)
                        Exit Sub
                    End If
                    dg_table(row_num, col_num) = val_to_check
                    help_array(row_num, col_num) = dg_table(row_num, col_num)
                    Exit Sub
                End If
                DalnoMex.Utilities.ShowMinMaxMsg(Language("PPE_Message3"), Min, Max)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub

            Case 2
                ' Row 2's upper limit is the current row 1 value, so an entry above it fails the
                ' range check.
                Max = dg_table(row_num - 1, col_num)
                Min = String.Format("{0:0}", WeightToViewNoFormat(0))

            Case 3
                Min = 0
                Max = 60

        End Select

        ' Rows 0, 2 and 3 share this check: an accepted value is stored in help_array, and a
        ' rejected one shows the limits and reverts.
        If DalnoMex.Utilities.CheckMinMaxValue(val_to_check, Min, Max) Then
            dg_table(row_num, col_num) = val_to_check
            help_array(row_num, col_num) = dg_table(row_num, col_num)
        Else
            DalnoMex.Utilities.ShowMinMaxMsg(Language("PPE_Message3"), Min, Max)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        End If

    End Sub

End Class
    ''' <summary>
    ''' Weight is declared without bounds; Initialize must be called to give it 3 by 2 elements
    ''' (indexes 0 to 2 and 0 to 1), matching the VBFixedArray size.
    ''' </summary>
    Structure BirdCurve_Struct
        Dim Day As Int16
        <VBFixedArray(2, 1)> Dim Weight(,) As Single


        Sub Initialize()
            ReDim Weight(2, 1)
        End Sub

    End Structure
