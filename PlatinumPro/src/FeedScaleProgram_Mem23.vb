' Edits a 20-row feed scale schedule and a single header record, moving them between the byte
' buffer conv_buf, the row array and a seven-column grid. CopyData reads or writes the buffer in a
' fixed field order. ConvertDataFromStructureToDataTable fills the grid and snapshots it into
' help_array, and ValueValidation checks each edited cell against that snapshot and rewrites the
' cells that depend on it. UpdateStruct copies the editable columns back into the rows, and the
' header is never written from the grid. The header is shown in a one-row down grid that
' InitializeTable must create before UpdateDownGrid writes to it.
Imports DalnoMex
Imports DalnoMex.DataGridViewEvents
Imports DalnoMex.Utilities
Imports DalnoMex.ActionToPerformInUpperLevel
Imports DalnoMex.datagridTable
Imports DalnoMex.datagridDisplay
Imports System.Windows.Forms.DataGridViewContentAlignment
Imports DalnoMex.DataDirection
Public Class FeedScaleProgram_Mem23
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Number of schedule rows, used for the row array, the grid row count and every copy loop.
    ''' </summary>
    Private Const ARRAY_SIZE As Short = 20
    ''' <summary>
    ''' Total that the four auger shares of a row must add up to.
    ''' </summary>
    Private Const PERCENT As Short = 100
#Region "Properties"

    ''' <summary>
    ''' One schedule row. Fields are in the order CopyDataVer4 moves them, which differs from the
    ''' grid, where FeedPerBird is column 1 and the four percents are columns 2 to 5.
    ''' </summary>
    Structure FeedScaleProgram_Struct
        Dim Day As Integer
        Dim Percent1 As Single
        Dim Percent2 As Single
        Dim Percent3 As Single
        Dim Percent4 As Single
        Dim FeedPerBird As Single

    End Structure

    ''' <summary>
    ''' Header record carried before the rows in the buffer. TotalBirdNew scales per-bird feed into
    ''' the column 6 total, and the other fields appear only in the down grid.
    ''' </summary>
    Public Structure FeedScaleProgram_Struct_MEM23
        Dim TotalBirdNew As Integer
        Dim TargetDailyFeed As Single
        Dim TargetPercentAuger1 As Short
        Dim TargetPercentAuger2 As Short
        Dim TargetPercentAuger3 As Short
        Dim TargetPercentAuger4 As Short
    End Structure

    Private FeedScaleStruct(ARRAY_SIZE - 1) As FeedScaleProgram_Struct
    Private FeedScaleStruct_MEM23 As FeedScaleProgram_Struct_MEM23
#End Region
    Public TotalBirds As Integer

#Region "Init"

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 194
        _ShowColumnsHeader = True
        enable_send_to = True
        FeedScaleStruct.Initialize()
        ' Record size is taken from one schedule row, not from the whole array or the header
        ' record.
        m_intRecordSize = Len(FeedScaleStruct(0))
        m_objDtForDownGrid = New DataTable
    End Sub
#End Region

#Region "DownGridProperties"

    ''' <summary>
    ''' Reports the down grid as read-only, with its size taken from the DataTable, which is 7
    ''' columns by 1 row after InitializeTable.
    ''' </summary>
    Public Overrides ReadOnly Property DownGridProperties As GridProperties
        Get
            Dim _downGridProperties As GridProperties = Nothing
            _downGridProperties.TotalColumns = m_objDtForDownGrid.Columns.Count
            _downGridProperties.TotalRows = m_objDtForDownGrid.Rows.Count
            _downGridProperties.Data = m_objDtForDownGrid
            _downGridProperties.IsReadOnly = True
            _downGridProperties.Data = m_objDtForDownGrid
            Return _downGridProperties
        End Get
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable((TablePreferncesSet), RelatedObjects)

        m_boolShowDownGrid = True

        ' Seven unnamed columns line up under the main grid's seven columns, and the single row is
        ' the one UpdateDownGrid writes to.
        For i = 0 To 6
            m_objDtForDownGrid.Columns.Add()
        Next

        m_objDtForDownGrid.Rows.Add()

    End Sub
#End Region

#Region "RegisterForGridEvents"


    ''' <summary>
    ''' Register to different Grid events, for performing different validations and manipulations
    ''' </summary>
    ''' <param name="TableGridEventListObject">A list that holds the collection of Grid events to register for</param>
    Public Overrides Sub RegisterForGridEvents(ByRef TableGridEventListObject As List(Of DalnoMex.TableGridEventsHandlerDefinition))
        Dim GridEventObject As TableGridEventsHandlerDefinition = Nothing

        ' Tables from memory versions below 23 register no events, so their cell edits never reach
        ' ValueValidation.
        If m_intMemoryVersion < 23 Then
            Exit Sub
        End If

        ' Requests ValueValidation each time the edit of a cell ends.
        GridEventObject.GridEvent = DataGridViewEvents.CellEndEdit
        GridEventObject.EventHandler = Nothing
        GridEventObject.PerformActionInUpperLevel = False
        GridEventObject.ActionToPerform = ActionToPerformInUpperLevel.ValueValidation

        TableGridEventListObject.Add(GridEventObject)

    End Sub
#End Region

#Region "CopyData"

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        Call CopyDataVer4(data_direction)

    End Sub

    Public Sub CopyDataVer4(ByVal data_direction As DalnoMex.DataDirection)
        Dim i As Integer
        Dim ConverterMemAddress As Integer

        ConverterMemAddress = 1

        ' The call order is the buffer layout: the six header fields first, then the six fields of
        ' each of the 20 rows. Adding, dropping or reordering a call shifts every later field out
        ' of step with the buffer.
        ElementConverterA(conv_buf, FeedScaleStruct_MEM23.TotalBirdNew, data_direction, ConverterMemAddress)
        ElementConverterA(conv_buf, FeedScaleStruct_MEM23.TargetDailyFeed, data_direction, ConverterMemAddress)

        ElementConverterA(conv_buf, FeedScaleStruct_MEM23.TargetPercentAuger1, data_direction, ConverterMemAddress)
        ElementConverterA(conv_buf, FeedScaleStruct_MEM23.TargetPercentAuger2, data_direction, ConverterMemAddress)
        ElementConverterA(conv_buf, FeedScaleStruct_MEM23.TargetPercentAuger3, data_direction, ConverterMemAddress)
        ElementConverterA(conv_buf, FeedScaleStruct_MEM23.TargetPercentAuger4, data_direction, ConverterMemAddress)

        For i = 0 To ARRAY_SIZE - 1
            ElementConverterA(conv_buf, FeedScaleStruct(i).Day, data_direction, ConverterMemAddress)
            ElementConverterA(conv_buf, FeedScaleStruct(i).Percent1, data_direction, ConverterMemAddress)
            ElementConverterA(conv_buf, FeedScaleStruct(i).Percent2, data_direction, ConverterMemAddress)
            ElementConverterA(conv_buf, FeedScaleStruct(i).Percent3, data_direction, ConverterMemAddress)
            ElementConverterA(conv_buf, FeedScaleStruct(i).Percent4, data_direction, ConverterMemAddress)
            ElementConverterA(conv_buf, FeedScaleStruct(i).FeedPerBird, data_direction, ConverterMemAddress)
        Next

    End Sub

#End Region

#Region "PrepareGridForDisplay"
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Dim col As Integer

        ' Headers come from language keys, one per column 0 to 6.
        dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_FeedScaleProgram0")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_FeedScaleProgram1")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_FeedScaleProgram2")
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("PP_FeedScaleProgram3")
        dg_display.TheDataGrid.Columns(4).HeaderText = Language("PP_FeedScaleProgram4")
        dg_display.TheDataGrid.Columns(5).HeaderText = Language("PP_FeedScaleProgram5")
        dg_display.TheDataGrid.Columns(6).HeaderText = Language("PP_FeedScaleProgram6")

        For col = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(col) = MiddleCenter
        Next

        ' Columns 2 and 6 are locked because ValueValidation computes them. Column 2 is the
        ' remainder of auger shares up to 100, and column 6 is the total feed.
        dg_display.TheDataGrid.Columns(2).ReadOnly = True
        dg_display.TheDataGrid.Columns(6).ReadOnly = True

        ' Column 1 shows three decimals, matching the 0 to 9.999 range that ValueValidation
        ' allows.
        dg_display.ColumnFormat(0) = "{0:0}"
        dg_display.ColumnFormat(1) = "{0:0.000}"
        dg_display.ColumnFormat(2) = "{0:0}"
        dg_display.ColumnFormat(3) = "{0:0}"
        dg_display.ColumnFormat(4) = "{0:0}"
        dg_display.ColumnFormat(5) = "{0:0}"
        dg_display.ColumnFormat(6) = "{0:0}"

        ' The down grid is filled only for table version 23 and later.
        If Table_Version >= 23 Then
            Call UpdateDownGrid(UpdateGrid:=False)
        End If

        Return True
    End Function

#End Region

#Region "SetRowsAndColsNum"
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = ARRAY_SIZE
        ' Seven columns: day, feed per bird, four auger percents and total feed.
        m_intTableTotalColumns = 7
    End Sub

#End Region

#Region "ConvertDataFromStructureToDataTable"
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Call ConvertDataFromStructureToDataTableVer4(dg_table)
    End Sub

    Public Sub ConvertDataFromStructureToDataTableVer4(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer

        For i = 0 To ARRAY_SIZE - 1
            dg_table.AddData(FeedScaleStruct(i).Day, i, 0)
            ' FeedPerBird passes through WeightToView for display and comes back through
            ' WeightToTransmit in UpdateStructVer4.
            dg_table.AddData(WeightToView(FeedScaleStruct(i).FeedPerBird, False), i, 1)

            dg_table.AddData(FeedScaleStruct(i).Percent1, i, 2)
            dg_table.AddData(FeedScaleStruct(i).Percent2, i, 3)
            dg_table.AddData(FeedScaleStruct(i).Percent3, i, 4)
            dg_table.AddData(FeedScaleStruct(i).Percent4, i, 5)

            ' Column 6 is the bird count times feed per bird, so 1000 birds at 0.125 gives 125
            ' before WeightToView.
            dg_table.AddData(WeightToView(FeedScaleStruct_MEM23.TotalBirdNew * FeedScaleStruct(i).FeedPerBird, False), i, 6)
        Next

        ' Takes the snapshot that ValueValidation uses to restore rejected cells.
        Call UpdateHelpArray(dg_table)
    End Sub
#End Region

#Region "UpdateStruct"
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Call UpdateStructVer4(dg_table, dg_display)
    End Sub

    Public Sub UpdateStructVer4(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Dim i As Integer

        ' Only columns 0 to 5 are read back. Column 6 is derived, and the header record is not
        ' changed here.
        For i = 0 To ARRAY_SIZE - 1
            Me.FeedScaleStruct(i).Day = dg_table(i, 0, -1)
            Me.FeedScaleStruct(i).FeedPerBird = WeightToTransmit(dg_table(i, 1, -1))

            Me.FeedScaleStruct(i).Percent1 = dg_table(i, 2, -1)
            Me.FeedScaleStruct(i).Percent2 = dg_table(i, 3, -1)
            Me.FeedScaleStruct(i).Percent3 = dg_table(i, 4, -1)
            Me.FeedScaleStruct(i).Percent4 = dg_table(i, 5, -1)
        Next
    End Sub

#End Region

#Region "ValueValidation"

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim min_val As Object = 0
        Dim max_val As Object = 0
        Dim val_to_check As Object = 0
        Dim percent_sum As Integer = 0
        Dim percent_sum_min As Integer = 0

        'Check for null values
        val_to_check = dg_table(row_num, col_num, -1)
        ' An emptied cell gets its last accepted value back.
        If val_to_check.ToString = "" Then
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Version 1 runs the minus check on every column. Later versions run it on all columns
        ' except the day.
        Select Case Table_Version
            Case 1
                If Not CheckMinus(val_to_check) Or Not IsNumeric(val_to_check) Then
                    dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                    Exit Sub
                End If
            Case Else
                ' In later versions column 0 skips the minus check, so Day can go down to -7 but
                ' must still be a number before its range test.
                If col_num <> 0 Then
                    If Not CheckMinus(val_to_check) Or Not IsNumeric(val_to_check) Then
                        dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                        Exit Sub
                    End If
                ElseIf Not IsNumeric(val_to_check) Then
                    dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                    Exit Sub
                End If
        End Select


        ' Columns 2 and 6 have no case, so min and max stay 0 for them in the final check. They
        ' are read-only in the display.
        Select Case col_num

            Case 0 'Day
                min_val = -7
                max_val = 999

                ' A row whose last accepted day was 0 gets a valid nonzero day with auger 1 at 100 and
                ' the others at 0, so the four percentages start out summing to 100.
                If help_array(row_num, col_num) = 0 AndAlso val_to_check <> 0 Then
                    'If not valid
                    If Not CheckMinMaxValue(val_to_check, min_val, max_val) Then
                        ShowMinMaxMsg(Language("PB_Message5"), min_val, max_val)
                        dg_table(row_num, col_num, -1) = Val(help_array(row_num, col_num))
                        Exit Sub
                    Else
                        ' Here col_num is 0, so this targets column 2, and the loop below covers
                        ' columns 3 to 5. help_array is updated too, so a later restore does not
                        ' bring back the old shares.
                        dg_table(row_num, col_num + 2, -1) = PERCENT
                        help_array(row_num, col_num + 2) = Val(dg_table(row_num, col_num + 2, -1))

                        For col As Integer = 3 To 5
                            dg_table(row_num, col_num + col, -1) = 0
                            help_array(row_num, col_num + col) = Val(dg_table(row_num, col_num + col, -1))
                        Next
                    End If
                ElseIf val_to_check = 0 Then
                    ' Setting a day to 0 clears all four auger shares, columns 2 to 5.
                    For col As Integer = 2 To 5
                        dg_table(row_num, col_num + col, -1) = 0
                        help_array(row_num, col_num + col) = Val(dg_table(row_num, col_num + col, -1))
                    Next
                End If

            Case 1 'DailyFeed
                min_val = 0
                max_val = 9.999

                If Not CheckMinMaxValue(val_to_check, min_val, max_val) Then
                    ShowMinMaxMsg(Language("PB_Message5"), min_val, max_val)
                    dg_table(row_num, col_num, -1) = Val(help_array(row_num, col_num))
                    Exit Sub
                Else
                    ' The value is rounded to three decimals before the total: 0.1234 becomes
                    ' 0.123, and with 1000 birds column 6 becomes 123. This path applies no weight
                    ' conversion.
                    val_to_check = String.Format("{0:0.000}", Val(val_to_check))
                    dg_table(row_num, 6, -1) = val_to_check * FeedScaleStruct_MEM23.TotalBirdNew
                    help_array(row_num, 6) = Val(dg_table(row_num, 6, -1))
                End If

            Case 3, 4, 5
                Select Case col_num
                    Case 3
                        ' The edited share may use only what the other two editable shares leave.
                        ' For example, with column 4 at 30 and column 5 at 20, column 3 may be 0
                        ' to 50.
                        percent_sum_min = 100 - Val(dg_table(row_num, 4, -1)) - Val(dg_table(row_num, 5, -1))
                        percent_sum = Val(dg_table(row_num, 4, -1)) + Val(dg_table(row_num, 5, -1))
                    Case 4
                        percent_sum_min = 100 - Val(dg_table(row_num, 3, -1)) - Val(dg_table(row_num, 5, -1))
                        percent_sum = Val(dg_table(row_num, 3, -1)) + Val(dg_table(row_num, 5, -1))
                    Case 5
                        percent_sum_min = 100 - Val(dg_table(row_num, 3, -1)) - Val(dg_table(row_num, 4, -1))
                        percent_sum = Val(dg_table(row_num, 3, -1)) + Val(dg_table(row_num, 4, -1))
                End Select

                min_val = 0
                max_val = percent_sum_min

                If Not CheckMinMaxValue(val_to_check, min_val, max_val) Then
                    ShowMinMaxMsg(Language("PB_Message5"), min_val, max_val)
                    dg_table(row_num, col_num, -1) = Val(help_array(row_num, col_num))
                    Exit Sub
                Else
                    ' Auger 1 takes the remainder, so all four shares sum to 100. For example,
                    ' column 3 at 25 with 50 in the others gives column 2 the value 25.
                    dg_table(row_num, 2, -1) = PERCENT - val_to_check - percent_sum
                    help_array(row_num, 2) = Val(dg_table(row_num, 2, -1))
                End If

        End Select

        ' Final range test for every column that reaches here. For the day, this also covers edits
        ' that skipped the inner check. On success the value becomes the new last accepted one in
        ' help_array.
        If Not CheckMinMaxValue(val_to_check, min_val, max_val) Then
            ShowMinMaxMsg(Language("PB_Message5"), min_val, max_val)
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = val_to_check

        End If

    End Sub
#End Region

#Region "UpdateDownGrid"
    Public Overridable Sub UpdateDownGrid(Optional ByVal UpdateGrid As Boolean = True)

        ' Day and feed-per-bird columns have no header value, so they are blank.
        m_objDtForDownGrid.Rows(0)(0) = ""
        m_objDtForDownGrid.Rows(0)(1) = ""

        m_objDtForDownGrid.Rows(0)(2) = FeedScaleStruct_MEM23.TargetPercentAuger1
        m_objDtForDownGrid.Rows(0)(3) = FeedScaleStruct_MEM23.TargetPercentAuger2
        m_objDtForDownGrid.Rows(0)(4) = FeedScaleStruct_MEM23.TargetPercentAuger3
        m_objDtForDownGrid.Rows(0)(5) = FeedScaleStruct_MEM23.TargetPercentAuger4
        ' Fix drops the fraction toward zero, so a converted 12.9 shows as 12.
        m_objDtForDownGrid.Rows(0)(6) = Fix(WeightToViewNoFormat(FeedScaleStruct_MEM23.TargetDailyFeed))

    End Sub
#End Region


End Class
