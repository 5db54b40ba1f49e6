' Presents the controller's feed plan settings as a two-column label/value grid and moves them
' between a FeedPlan object and conv_buf. InitializeTable picks the record shape from
' m_intMemoryVersion: version 3 and later add a start time and widen three Byte fields to Short.
' The copy, display, convert and update methods branch on that same test, so InitializeTable must
' run before them. ConvertDataFromStructureToDataTable fills the grid from the object, and
' UpdateStruct writes edited cells back. The ValueValidation methods check each edited cell
' against per-row limits and restore the value held in help_array when a check fails.
Imports DalnoMex
Imports System.Windows.Forms

Public Class Sys_FeedPlan
    Inherits PlatinumPro.cPlatinumProTable

    ''' <summary>
    ''' Record for memory versions below 3. The constructor sizes StopDiff with ReDim, whose
    ''' argument is the upper bound, so New FeedPlan(3) holds four slots, 0 to 3. The copy, grid and
    ''' update code use slots 0 to 2.
    ''' </summary>
    Private Class FeedPlan
        Public StopDiff() As Single
        Public MaxPortion As Single
        Public NotEmptyTime As Short
        Public Feed_Tare As UShort
        Public ValveCloseTime As Byte
        Public MaxAugerTime As Byte
        Public Optimize As Byte

        Public Sub New(ByVal NumberOfAugers As Short)
            ReDim StopDiff(NumberOfAugers)
        End Sub

    End Class

    ''' <summary>
    ''' Record for memory version 3 and later. The Shadows fields hide the Byte fields of FeedPlan
    ''' only when reached through a FeedPlanUpdate reference. That is why the version 3 methods
    ''' DirectCast m_structFeedPlan before touching StartTime, ValveCloseTime, MaxAugerTime or
    ''' Optimize. Reading these through the FeedPlan-typed field reaches the base Byte copies
    ''' instead.
    ''' </summary>
    Private Class FeedPlanUpdate
        Inherits FeedPlan

        Public Shadows ValveCloseTime As Short
        Public Shadows MaxAugerTime As Short
        Public Shadows Optimize As Short
        Public StartTime As Short

        Public Sub New(ByVal NumberOfAugers As Short)
            ' Subtracts one before the base ReDim, so FeedPlanUpdate(3) gives StopDiff slots 0 to
            ' 2, exactly the three stop differences copied and shown.
            MyBase.New(NumberOfAugers - 1)
        End Sub


    End Class

    ''' <summary>
    ''' Holds a FeedPlanUpdate when m_intMemoryVersion is 3 or more, and a FeedPlan otherwise. The
    ''' DirectCast calls in the Ver3 methods throw InvalidCastException if it holds the base type,
    ''' so the version test must give the same answer here as in InitializeTable.
    ''' </summary>
    Private m_structFeedPlan As FeedPlan
    Private _stopDiff As Object

    Public Sub New()

        ' Hides the column header; the labels come from column 0, which PrepareGridForDisplay
        ' fills.
        m_intTableCommandID = 171
        _ShowColumnsHeader = False

    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Must follow the base call and come before any copy or conversion. The argument 3 yields
        ' three StopDiff slots in FeedPlanUpdate and four in FeedPlan.
        If m_intMemoryVersion >= 3 Then
            m_structFeedPlan = New FeedPlanUpdate(3)
        Else
            m_structFeedPlan = New FeedPlan(3)
        End If

    End Sub

    ''' <summary>
    ''' Uses the same version test as InitializeTable, so the record built there matches the routine
    ''' chosen here.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)

        If m_intMemoryVersion >= 3 Then
            CopyDataVer3(data_direction)
        Else
            CopyDataVer1(data_direction)
        End If

    End Sub

    ''' <summary>
    ''' Serialises fields in buffer order, which differs from grid order. The order is the three
    ''' stop differences, MaxPortion, NotEmptyTime and Feed_Tare, then the Byte fields
    ''' ValveCloseTime, MaxAugerTime and Optimize. The same sequence serves both directions, so
    ''' reordering or retyping any line shifts every field after it.
    ''' </summary>
    Public Sub CopyDataVer1(data_direction As DalnoMex.DataDirection)

        Dim t_size As Integer = 1

        Utilities.ElementConverterA(conv_buf, m_structFeedPlan.StopDiff(0), data_direction, t_size)
        Utilities.ElementConverterA(conv_buf, m_structFeedPlan.StopDiff(1), data_direction, t_size)
        Utilities.ElementConverterA(conv_buf, m_structFeedPlan.StopDiff(2), data_direction, t_size)
        Utilities.ElementConverterA(conv_buf, m_structFeedPlan.MaxPortion, data_direction, t_size)
        Utilities.ElementConverterA(conv_buf, m_structFeedPlan.NotEmptyTime, data_direction, t_size)
        Utilities.ElementConverterA(conv_buf, m_structFeedPlan.Feed_Tare, data_direction, t_size)
        Utilities.ElementConverterA(conv_buf, m_structFeedPlan.ValveCloseTime, data_direction, t_size)
        Utilities.ElementConverterA(conv_buf, m_structFeedPlan.MaxAugerTime, data_direction, t_size)
        Utilities.ElementConverterA(conv_buf, m_structFeedPlan.Optimize, data_direction, t_size)
    End Sub

    ''' <summary>
    ''' Follows the version 1 order up to Feed_Tare, then inserts StartTime. The last three fields
    ''' are passed as the Short members of FeedPlanUpdate through DirectCast, not as the base Byte
    ''' members.
    ''' </summary>
    Public Sub CopyDataVer3(data_direction As DalnoMex.DataDirection)

        Dim t_size As Integer = 1

        Utilities.ElementConverterA(conv_buf, m_structFeedPlan.StopDiff(0), data_direction, t_size)
        Utilities.ElementConverterA(conv_buf, m_structFeedPlan.StopDiff(1), data_direction, t_size)
        Utilities.ElementConverterA(conv_buf, m_structFeedPlan.StopDiff(2), data_direction, t_size)
        Utilities.ElementConverterA(conv_buf, m_structFeedPlan.MaxPortion, data_direction, t_size)
        Utilities.ElementConverterA(conv_buf, m_structFeedPlan.NotEmptyTime, data_direction, t_size)
        Utilities.ElementConverterA(conv_buf, m_structFeedPlan.Feed_Tare, data_direction, t_size)
        Utilities.ElementConverterA(conv_buf, DirectCast(m_structFeedPlan, FeedPlanUpdate).StartTime, data_direction, t_size)
        Utilities.ElementConverterA(conv_buf, DirectCast(m_structFeedPlan, FeedPlanUpdate).ValveCloseTime, data_direction, t_size)
        Utilities.ElementConverterA(conv_buf, DirectCast(m_structFeedPlan, FeedPlanUpdate).MaxAugerTime, data_direction, t_size)
        Utilities.ElementConverterA(conv_buf, DirectCast(m_structFeedPlan, FeedPlanUpdate).Optimize, data_direction, t_size)

    End Sub

    ''' <summary>
    ''' Formats column 1 and labels column 0 row by row. Increase yields the current row and then
    ''' advances the counter, so version 1 rows run 0 to 8. Version 3 puts the time row at 0 and
    ''' shifts every other row down one.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim t_size As Integer = 0

        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        If m_intMemoryVersion >= 3 Then
            ' The start time row gets the custom numeric pattern 00:00.
            dg_display.CellFormat(utilities.increase(t_size), 1) = "{0:00:00}"
        End If

        dg_display.CellFormat(utilities.increase(t_size), 1) = "{0:0}"
        dg_display.CellFormat(utilities.increase(t_size), 1) = "{0:0}"
        dg_display.CellFormat(utilities.increase(t_size), 1) = "{0:0}"

        dg_display.CellFormat(utilities.increase(t_size), 1) = "{0:0.0}"
        dg_display.CellFormat(utilities.increase(t_size), 1) = "{0:0.0}"
        dg_display.CellFormat(utilities.increase(t_size), 1) = "{0:0.0}"

        ' Here t_size is 6 in version 1 (7 in version 3), the Optimize row. The combo cell and all
        ' three option texts go to that row. Only the third assignment advances the counter, so
        ' ValveCloseTime and Feed_Tare take the next two rows.
        dg_display.CellPresentation(t_size, 1) = New DataGridViewComboBoxCell
        dg_display.ComboCellList(t_size, 1) = MyBase.Language("PP_FeedPlan0")
        dg_display.ComboCellList(t_size, 1) = MyBase.Language("PP_FeedPlan1")
        dg_display.ComboCellList(utilities.increase(t_size), 1) = MyBase.Language("PP_FeedPlan2")

        dg_display.CellFormat(utilities.increase(t_size), 1) = "{0:0}"
        dg_display.CellFormat(utilities.increase(t_size), 1) = "{0:0}"

        ' Restarts at row 0 for the label column. The label order must match the row order used by
        ' the convert, update and validation methods.
        t_size = 0

        If m_intMemoryVersion >= 3 Then
            dg_display(utilities.increase(t_size), 0) = MyBase.Language("TimeStrWithFormat")
        End If

        dg_display(utilities.increase(t_size), 0) = MyBase.Language("m_structFeedPlan.MaxPortion")
        dg_display(utilities.increase(t_size), 0) = MyBase.Language("m_structFeedPlan.MaxAugerTime")
        dg_display(utilities.increase(t_size), 0) = MyBase.Language("m_structFeedPlan.NotEmptyTime")
        dg_display(utilities.increase(t_size), 0) = MyBase.Language("m_structFeedPlanStopDiff.StopDiff1")
        dg_display(utilities.increase(t_size), 0) = MyBase.Language("m_structFeedPlanStopDiff.StopDiff2")
        dg_display(utilities.increase(t_size), 0) = MyBase.Language("m_structFeedPlanStopDiff.StopDiff3")
        dg_display(utilities.increase(t_size), 0) = MyBase.Language("m_structFeedPlan.Optimize")
        dg_display(utilities.increase(t_size), 0) = MyBase.Language("m_structFeedPlan.ValveCloseTime")
        dg_display(utilities.increase(t_size), 0) = MyBase.Language("m_structFeedPlan.Feed_Tare")

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        ' Nine value rows in two columns (label and value); version 3 adds the start time row,
        ' making ten.
        m_intTableTotalRows = 9
        m_intTableTotalColumns = 2

        If m_intMemoryVersion >= 3 Then
            m_intTableTotalRows += 1
        End If

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If m_intMemoryVersion >= 3 Then
            ConvertDataFromStructureToDataTableVer3(dg_table)
        Else
            ConvertDataFromStructureToDataTableVer1(dg_table)
        End If

    End Sub

    ''' <summary>
    ''' Fills column 1 in grid order, not buffer order. Weights pass through WeightToView. Optimize
    ''' becomes the text under key PP_FeedPlan plus its number; for example, Optimize 2 shows
    ''' PP_FeedPlan2, the third combo entry.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableVer1(ByRef dg_table As DalnoMex.datagridTable)
        Dim i_count As Integer = 0

        dg_table(utilities.increase(i_count), 1) = WeightToView(m_structFeedPlan.MaxPortion)
        dg_table(utilities.increase(i_count), 1) = m_structFeedPlan.MaxAugerTime
        dg_table(utilities.increase(i_count), 1) = m_structFeedPlan.NotEmptyTime
        dg_table(utilities.increase(i_count), 1) = WeightToView(m_structFeedPlan.StopDiff(0))
        dg_table(utilities.increase(i_count), 1) = WeightToView(m_structFeedPlan.StopDiff(1))
        dg_table(utilities.increase(i_count), 1) = WeightToView(m_structFeedPlan.StopDiff(2))
        dg_table(utilities.increase(i_count), 1) = MyBase.Language("PP_FeedPlan" & m_structFeedPlan.Optimize)
        dg_table(utilities.increase(i_count), 1) = m_structFeedPlan.ValveCloseTime
        dg_table(utilities.increase(i_count), 1) = m_structFeedPlan.Feed_Tare

        UpdateHelpArray(CType(dg_table, datagridTable))

    End Sub

    Public Sub ConvertDataFromStructureToDataTableVer3(ByRef dg_table As DalnoMex.datagridTable)
        Dim i_count As Integer = 0

        ' Version 3 puts the start time first, converted by FromNumToTime; every other row sits
        ' one lower than in version 1.
        dg_table(utilities.increase(i_count), 1) = utilities.FromNumToTime(DirectCast(m_structFeedPlan, FeedPlanUpdate).StartTime)
        dg_table(utilities.increase(i_count), 1) = WeightToView(m_structFeedPlan.MaxPortion)
        dg_table(utilities.increase(i_count), 1) = DirectCast(m_structFeedPlan, FeedPlanUpdate).MaxAugerTime
        dg_table(utilities.increase(i_count), 1) = m_structFeedPlan.NotEmptyTime
        dg_table(utilities.increase(i_count), 1) = WeightToView(m_structFeedPlan.StopDiff(0))
        dg_table(utilities.increase(i_count), 1) = WeightToView(m_structFeedPlan.StopDiff(1))
        dg_table(utilities.increase(i_count), 1) = WeightToView(m_structFeedPlan.StopDiff(2))
        ' CInt turns the Short field into an Integer before concatenation, giving the same
        ' PP_FeedPlan0 to PP_FeedPlan2 keys as version 1.
        dg_table(utilities.increase(i_count), 1) = MyBase.Language("PP_FeedPlan" & CInt(DirectCast(m_structFeedPlan, FeedPlanUpdate).Optimize))
        dg_table(utilities.increase(i_count), 1) = DirectCast(m_structFeedPlan, FeedPlanUpdate).ValveCloseTime
        dg_table(utilities.increase(i_count), 1) = m_structFeedPlan.Feed_Tare

        UpdateHelpArray(CType(dg_table, datagridTable))

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, _
                                       ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If m_intMemoryVersion >= 3 Then
            UpdateStructVer3(dg_table, dg_display, AbortTransmit)
        Else
            UpdateStructVer1(dg_table, dg_display, AbortTransmit)
        End If

    End Sub

    ''' <summary>
    ''' Reads rows back in the order they were written. MaxPortion and Optimize come from dg_display
    ''' and the rest from dg_table; weights go through WeightToTransmit. The Object cell values
    ''' convert implicitly to Byte, Short and UShort, so a value outside a field's range raises
    ''' OverflowException. The validator limits of 255, 999, 99 and 65535 keep edited values inside
    ''' those ranges.
    ''' </summary>
    Public Sub UpdateStructVer1(ByRef dg_table As DalnoMex.datagridTable, _
                                       ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim i_count As Integer = 0

        m_structFeedPlan.MaxPortion = WeightToTransmit(dg_display(utilities.increase(i_count), 1))
        m_structFeedPlan.MaxAugerTime = dg_table(utilities.increase(i_count), 1)
        m_structFeedPlan.NotEmptyTime = dg_table(utilities.increase(i_count), 1)
        m_structFeedPlan.StopDiff(0) = WeightToTransmit(dg_table(utilities.increase(i_count), 1))
        m_structFeedPlan.StopDiff(1) = WeightToTransmit(dg_table(utilities.increase(i_count), 1))
        m_structFeedPlan.StopDiff(2) = WeightToTransmit(dg_table(utilities.increase(i_count), 1))
        m_structFeedPlan.Optimize = dg_display(utilities.increase(i_count), 1)
        m_structFeedPlan.ValveCloseTime = dg_table(utilities.increase(i_count), 1)
        m_structFeedPlan.Feed_Tare = dg_table(utilities.increase(i_count), 1)
    End Sub

    Public Sub UpdateStructVer3(ByRef dg_table As DalnoMex.datagridTable, _
                                       ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim i_count As Integer = 0

        ' StartTime, MaxPortion and Optimize are read from dg_display, and StartTime is turned
        ' back into a number by FromTimeToNum. Every later row is one lower than in
        ' UpdateStructVer1.
        DirectCast(m_structFeedPlan, FeedPlanUpdate).StartTime = utilities.FromTimeToNum(dg_display(utilities.increase(i_count), 1))
        m_structFeedPlan.MaxPortion = WeightToTransmit(dg_display(utilities.increase(i_count), 1))
        DirectCast(m_structFeedPlan, FeedPlanUpdate).MaxAugerTime = dg_table(utilities.increase(i_count), 1)
        m_structFeedPlan.NotEmptyTime = dg_table(utilities.increase(i_count), 1)
        m_structFeedPlan.StopDiff(0) = WeightToTransmit(dg_table(utilities.increase(i_count), 1))
        m_structFeedPlan.StopDiff(1) = WeightToTransmit(dg_table(utilities.increase(i_count), 1))
        m_structFeedPlan.StopDiff(2) = WeightToTransmit(dg_table(utilities.increase(i_count), 1))

        DirectCast(m_structFeedPlan, FeedPlanUpdate).Optimize = dg_display(utilities.increase(i_count), 1)
        DirectCast(m_structFeedPlan, FeedPlanUpdate).ValveCloseTime = dg_table(utilities.increase(i_count), 1)
        m_structFeedPlan.Feed_Tare = dg_table(utilities.increase(i_count), 1)

    End Sub

    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        ' Chosen by m_enumTableVersion rather than m_intMemoryVersion. Any value other than VER1
        ' or VER2 leaves cells unchecked.
        If m_enumTableVersion = TableVersion.VER1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        ElseIf m_enumTableVersion = TableVersion.VER2 Then
            ValueValidationVer2(row_num, col_num, dg_table)
        End If

    End Sub

    ''' <summary>
    ''' Rejects an edit by writing back help_array(row, col), the last accepted value, and accepts
    ''' one by storing it there.
    ''' </summary>
    Private Sub ValueValidationVer1(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        Dim min_value As Object = 0
        Dim max_value As Object = 0

        Dim temp_value As Object = dg_table(row_num, col_num, -1)

        ' Row 6 is the Optimize combo, which is not numeric, so it is never range-checked.
        If row_num <> 6 Then

            ' Or evaluates both tests. A negative or non-numeric entry is restored with no message
            ' shown.
            If Not CheckMinus(temp_value) Or Not IsNumeric(temp_value) Then
                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                Exit Sub
            End If

            ' Limits follow the version 1 layout: 0 is MaxPortion, 1 MaxAugerTime, 2 NotEmptyTime,
            ' 3 to 5 StopDiff, 7 ValveCloseTime and 8 Feed_Tare. Weight limits pass through
            ' WeightToView so they compare in displayed units.
            Select Case row_num
                Case 0
                    min_value = WeightToView(0)
                    max_value = WeightToView(9999)
                Case 1
                    min_value = 0
                    max_value = 255
                Case 2
                    min_value = 0
                    max_value = 999
                Case 3 To 5
                    min_value = WeightToView(0)
                    max_value = WeightToView(8)
                Case 7
                    min_value = 0
                    max_value = 99
                Case 8
                    min_value = 0
                    max_value = 65535
                Case Else
                    Exit Sub
            End Select

            ' On an out-of-range value, shows PP_Message5 with both bounds, then restores the
            ' previous value.
            If Not CheckMinMaxValue(temp_value, min_value, max_value) Then
                ShowMinMaxMsg(MyBase.Language("PP_Message5"), min_value, max_value)
                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                Exit Sub
            End If

            ' The accepted value becomes the fallback for the next rejected edit of this cell.
            help_array(row_num, col_num) = temp_value

        End If

    End Sub

    ''' <summary>
    ''' Version 2 tables show the version 3 row order: StartTime first, then the version 1 rows one
    ''' lower. The start time and Optimize rows are not numeric and are not checked.
    ''' </summary>
    Private Sub ValueValidationVer2(row_num As Integer, col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        Dim min_value As Object = 0
        Dim max_value As Object = 0
        Dim temp_value As Object = dg_table(row_num, col_num, -1)

        If row_num = 0 Or row_num = 7 Then Exit Sub

        If Not CheckMinus(temp_value) Or Not IsNumeric(temp_value) Then
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Each row is its version 1 row plus one; for example, MaxAugerTime moves from 1 to 2 and
        ' keeps the range 0 to 255. Integer rows leave min_value at its initial 0.
        Select Case row_num
            Case 1
                min_value = WeightToView(0)
                max_value = WeightToView(9999)
            Case 2
                max_value = 255
            Case 3
                max_value = 999
            Case 4 To 6
                min_value = WeightToView(0)
                max_value = WeightToView(8)
            Case 8
                max_value = 99
            Case 9
                max_value = 65535
            ' Catches rows past 9, which the ten-row grid set in SetRowsAndColsNum does not have.
            Case Else
                Exit Sub
        End Select

        If Not CheckMinMaxValue(temp_value, min_value, max_value) Then
            ShowMinMaxMsg(MyBase.Language("PP_Message5"), min_value, max_value)
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Same fallback update as in version 1.
        help_array(row_num, col_num) = temp_value

    End Sub

End Class
