' Inventory table that shows per-sex counts of deaths, culls, moves and the initial number of
' animals, lets the user enter today's additions, and packs them for sending. CopyData fills the
' totals structure, old or new layout depending on MemoryVersion (0 to 14 or later).
' ConvertDataFromStructureToDataTable then lays those totals into a 9-row grid, derives the
' current count and snapshots the grid into help_array. ValueValidation checks each edit against
' that snapshot and keeps the totals and current-count rows in step. UpdateStruct moves the
' entered additions into the outbound structures and clears the entry rows, after which CopyData
' in the StructToArray direction serialises them.
Imports DalnoMex
Imports DalnoMex.BorderStyles


Public Class BirdInventory : Inherits cPlatinumProTable

    ''' <summary>
    ''' Totals as received, indexed 0 for the male column, 1 for the female column and 2 for the
    ''' combined total. bird_inv is used when MemoryVersion is 0 to 14 and Bird_Inv_New otherwise.
    ''' </summary>
    Private bird_inv As BirdInventory_Struct
    Private Bird_Inv_New As BirdInventory_StructNew
    ''' <summary>
    ''' Today's additions to be sent, indexed 0 for male and 1 for female only; the total slot sent
    ''' alongside them is taken from the totals structure.
    ''' </summary>
    Private com_bird_inv As ComBirdInv_Struct
    Private Com_Bird_Inv_New As ComBirdInv_StructNew

    ''' <summary>
    ''' Set by InitializeTable from the related objects. For MemoryVersion 0 to 14, CopyData reads
    ''' the command ID, table version and size from it when sending, so InitializeTable must run
    ''' before that call.
    ''' </summary>
    Private cEmptyTable As SolnoLio.cTable

    Private AddDeadRow As Byte = 0
    Private AddCulledRow As Byte = 1
    Private AddMovedRow As Byte = 3
    Private InitBirdNumberRow As Byte = 4

    'down table
    Private DayDeadRow As Byte = 0
    Private DayCulledRow As Byte = 1
    Private dayMovedRow As Byte = 3
    Private BirdNumberRow As Byte = 4

    ''' <summary>
    ''' Allocates every array in the four structures up front, so CopyData, UpdateStruct and the
    ''' grid conversion can index them before any data has arrived. ReDim zero-fills them.
    ''' </summary>
    Sub New()
        m_intTableCommandID = 12
        _ShowColumnsHeader = True
        enable_send_to = True
        bird_inv.Initialize()
        Bird_Inv_New.Initialize()
        com_bird_inv.Initialize()
        Com_Bird_Inv_New.Initialize()
    End Sub

    ''' <summary>
    ''' Picks the related object whose runtime type name is exactly "cEmptyTable" and ignores all
    ''' others. If none matches, cEmptyTable stays Nothing.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Dim Obj As Object
        For i As Integer = 0 To _RelatedObjects.Count - 1
            Obj = _RelatedObjects(i)
            Select Case Obj.GetType.Name
                Case "cEmptyTable"
                    cEmptyTable = _RelatedObjects(i)
                Case Else
                    Continue For
            End Select

        Next

    End Sub

    ''' <summary>
    ''' Serialises or deserialises twelve values through conv_buf in a fixed order: mortality,
    ''' culled, moved and initial chicks, each as a male, female, total triple. Sending writes
    ''' today's additions in the male and female slots but the stored total in the third slot.
    ''' Receiving fills all three slots of the totals structure.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' The buffer position starts at 1 and the same variable is passed to every call in turn,
        ' so the order of the calls below is the wire layout.
        Dim index As Integer = 1
        Select Case MemoryVersion

            Case 0 To 14
                If data_direction = DataDirection.StructToArray Then
                    ' In the old layout the header fields sent with the additions come from
                    ' cEmptyTable rather than from this table's own settings.
                    m_intTableCommandID = cEmptyTable.TableCmd
                    Table_Version = cEmptyTable.Table_Version
                    m_intTotalTableDataSize = cEmptyTable.TableSize

                    ' The old structures hold mortality and culled as Short while the new ones use
                    ' Integer, so the element width passed here differs from the Case Else branch.
                    Utilities.ElementConverterA(conv_buf, com_bird_inv.Add_Mortality(0), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, com_bird_inv.Add_Mortality(1), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, bird_inv.Total_Mortality(2), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, com_bird_inv.Add_Culled(0), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, com_bird_inv.Add_Culled(1), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, bird_inv.Total_Culled(2), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, com_bird_inv.Add_Moved(0), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, com_bird_inv.Add_Moved(1), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, bird_inv.Total_Moved(2), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, com_bird_inv.Initial_Chicks(0), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, com_bird_inv.Initial_Chicks(1), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, bird_inv.Initial_Chicks(2), data_direction, index)
                Else

                    ' Received data replaces all three slots, including the totals, which
                    ' ConvertDataFromStructureToDataTable later shows in rows 3 and 5 to 7.
                    Utilities.ElementConverterA(conv_buf, bird_inv.Total_Mortality(0), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, bird_inv.Total_Mortality(1), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, bird_inv.Total_Mortality(2), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, bird_inv.Total_Culled(0), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, bird_inv.Total_Culled(1), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, bird_inv.Total_Culled(2), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, bird_inv.Total_Moved(0), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, bird_inv.Total_Moved(1), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, bird_inv.Total_Moved(2), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, bird_inv.Initial_Chicks(0), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, bird_inv.Initial_Chicks(1), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, bird_inv.Initial_Chicks(2), data_direction, index)
                End If

            Case Else
                If data_direction = DataDirection.StructToArray Then
                    ' From MemoryVersion 15 on, the command ID, version and size set in the
                    ' constructor and base class are left as they are.
                    Utilities.ElementConverterA(conv_buf, Com_Bird_Inv_New.Add_Mortality(0), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, Com_Bird_Inv_New.Add_Mortality(1), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, Bird_Inv_New.Total_Mortality(2), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, Com_Bird_Inv_New.Add_Culled(0), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, Com_Bird_Inv_New.Add_Culled(1), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, Bird_Inv_New.Total_Culled(2), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, Com_Bird_Inv_New.Add_Moved(0), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, Com_Bird_Inv_New.Add_Moved(1), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, Bird_Inv_New.Total_Moved(2), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, Com_Bird_Inv_New.Initial_Chicks(0), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, Com_Bird_Inv_New.Initial_Chicks(1), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, Bird_Inv_New.Initial_Chicks(2), data_direction, index)
                Else

                    Utilities.ElementConverterA(conv_buf, Bird_Inv_New.Total_Mortality(0), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, Bird_Inv_New.Total_Mortality(1), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, Bird_Inv_New.Total_Mortality(2), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, Bird_Inv_New.Total_Culled(0), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, Bird_Inv_New.Total_Culled(1), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, Bird_Inv_New.Total_Culled(2), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, Bird_Inv_New.Total_Moved(0), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, Bird_Inv_New.Total_Moved(1), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, Bird_Inv_New.Total_Moved(2), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, Bird_Inv_New.Initial_Chicks(0), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, Bird_Inv_New.Initial_Chicks(1), data_direction, index)
                    Utilities.ElementConverterA(conv_buf, Bird_Inv_New.Initial_Chicks(2), data_direction, index)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Column 0 holds the row labels and column 3 the male-plus-female total, which ValueValidation
    ''' computes. Both are made read-only, so only columns 1 and 2 of the upper rows accept input.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Dim i As Integer

        dg_display.CaptionText = m_strTableCaption
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        dg_display.TheDataGrid.Columns(3).ReadOnly = True
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_BIRD_INVENTORY_male") ' "Male Nest"
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_BIRD_INVENTORY_female") '"Female Nest"
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("PP_BIRD_INVENTORY_total") ' "Total"
        For i = 1 To 3
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next

        Dim col As Integer
        Dim row As Integer
        For col = 0 To m_intTableTotalColumns - 1
            For row = 0 To m_intTableTotalRows - 1
                ' Rows 4 to 8 are display-only. Row 4 is the blank divider and gets its own
                ' colour; rows 5 to 8 hold the totals and the current count. For rows 0 to 3 only
                ' column 3 is greyed, because it is computed.
                If row >= 4 Then
                    dg_display.TheDataGrid.Rows(row).Cells(col).ReadOnly = True
                    If row > 4 Then
                        dg_display.TheDataGrid.Rows(row).Cells(col).Style.BackColor = Color.LightGray
                    Else
                        dg_display.TheDataGrid.Rows(row).Cells(col).Style.BackColor = Color.MediumPurple

                    End If
                Else
                    dg_display.TheDataGrid.Rows(row).Cells(3).Style.BackColor = Color.LightGray
                End If

            Next
        Next
        ' From MemoryVersion 23, LbsGr locks the male column and KgGr locks the female column. Kg
        ' and Lbs leave both columns editable.
        If (MemoryVersion >= 23) Then
            Select Case m_enumScaleMode
                Case ScaleMode.Kg
                Case ScaleMode.Lbs
                Case ScaleMode.LbsGr
                    dg_display.TheDataGrid.Columns(1).ReadOnly = True
                Case ScaleMode.KgGr
                    dg_display.TheDataGrid.Columns(2).ReadOnly = True
            End Select

        End If
        ' Whole numbers only, which matches ValueValidation rejecting any value containing a
        ' decimal point.
        dg_display.ColumnFormat(1) = "{0:0}"
        dg_display.ColumnFormat(2) = "{0:0}"
        dg_display.ColumnFormat(3) = "{0:0}"
        Return True
    End Function

    ''' <summary>
    ''' Column 0 is the label, 1 male, 2 female, 3 total. Rows 0 to 2 take today's deaths, culls and
    ''' moves, row 3 the initial number, row 4 is a divider, rows 5 to 7 the cumulative deaths,
    ''' culls and moves, and row 8 the current count.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        m_intTableTotalRows = 9

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        Try
            If m_intGrowthDay > 0 Then
            Else
            End If

            ' Only the resource key prefix differs between pigs and birds. The rows and values are
            ' the same for both.
            If m_enumPlatinumType = PlatinumTypes.Pigs Or m_enumPlatinumType = PlatinumTypes.PigsPro Then  'pigs
                For id As Integer = 0 To 3
                    ' Str puts a leading space before a positive number, so Trim is needed. For
                    ' example, id 0 gives Str(1) = " 1", which becomes key suffix "1" for row 0.
                    dg_table.AddData(Language("PP_PIG_INVENTORY" & Trim(Str(id + 1))), id, 0)
                Next
                Dim row_number_down As Integer = 5
                ' Keys 7 to 10 go to rows 5 to 8. Here & on an Integer adds no space, so no Trim
                ' is needed.
                For id_down As Integer = 7 To 10
                    dg_table.AddData(Language("PP_PIG_INVENTORY" & id_down), row_number_down, 0)
                    row_number_down += 1
                Next
            Else 'birds
                For id As Integer = 0 To 3
                    dg_table.AddData(Language("PP_BIRD_INVENTORY" & Trim(Str(id + 1))), id, 0)
                Next
                Dim row_number_down As Integer = 5
                For id_down As Integer = 7 To 10
                    dg_table.AddData(Language("PP_BIRD_INVENTORY" & id_down), row_number_down, 0)
                    row_number_down += 1
                Next
            End If

            ' Entry rows 0 to 2 start at zero in all three data columns, so each edit measures
            ' today's change from zero. The divider row is blanked, which is why ValueValidation
            ' skips row 4 when summing.
            For id As Integer = 1 To 3
                dg_table(0, id) = "0"
                dg_table(1, id) = "0"
                dg_table(2, id) = "0"
                dg_table(4, id) = ""  'reset total results
            Next

            Select Case Me.MemoryVersion
                Case 0 To 14
                    ' The initial number comes straight from the received totals, including the
                    ' third slot, rather than being summed here.
                    dg_table(3, 1) = bird_inv.Initial_Chicks(0)
                    dg_table(3, 2) = bird_inv.Initial_Chicks(1)
                    dg_table(3, 3) = bird_inv.Initial_Chicks(2)

                    dg_table(5, 1) = bird_inv.Total_Mortality(0)
                    dg_table(5, 2) = bird_inv.Total_Mortality(1)
                    dg_table(5, 3) = bird_inv.Total_Mortality(2)

                    dg_table(6, 1) = bird_inv.Total_Culled(0)
                    dg_table(6, 2) = bird_inv.Total_Culled(1)
                    dg_table(6, 3) = bird_inv.Total_Culled(2)

                    dg_table(7, 1) = bird_inv.Total_Moved(0)
                    dg_table(7, 2) = bird_inv.Total_Moved(1)
                    dg_table(7, 3) = bird_inv.Total_Moved(2)


                    ' The current count is initial minus moved, culled and dead. For example, 1000
                    ' initial with 10 moved, 5 culled and 20 dead shows 965.
                    dg_table(8, 1) = bird_inv.Initial_Chicks(0) - bird_inv.Total_Moved(0) - bird_inv.Total_Culled(0) - bird_inv.Total_Mortality(0)
                    dg_table(8, 2) = bird_inv.Initial_Chicks(1) - bird_inv.Total_Moved(1) - bird_inv.Total_Culled(1) - bird_inv.Total_Mortality(1)
                    dg_table(8, 3) = bird_inv.Initial_Chicks(2) - bird_inv.Total_Moved(2) - bird_inv.Total_Culled(2) - bird_inv.Total_Mortality(2)


                    UpdateHelpArray(dg_table) 'save the data after it was converted to datagrid (for validation)

                Case Else
                    dg_table(3, 1) = Bird_Inv_New.Initial_Chicks(0)
                    dg_table(3, 2) = Bird_Inv_New.Initial_Chicks(1)
                    dg_table(3, 3) = Bird_Inv_New.Initial_Chicks(2)

                    dg_table(5, 1) = Bird_Inv_New.Total_Mortality(0)
                    dg_table(5, 2) = Bird_Inv_New.Total_Mortality(1)
                    dg_table(5, 3) = Bird_Inv_New.Total_Mortality(2)

                    dg_table(6, 1) = Bird_Inv_New.Total_Culled(0)
                    dg_table(6, 2) = Bird_Inv_New.Total_Culled(1)
                    dg_table(6, 3) = Bird_Inv_New.Total_Culled(2)

                    dg_table(7, 1) = Bird_Inv_New.Total_Moved(0)
                    dg_table(7, 2) = Bird_Inv_New.Total_Moved(1)
                    dg_table(7, 3) = Bird_Inv_New.Total_Moved(2)


                    dg_table(8, 1) = Bird_Inv_New.Initial_Chicks(0) - Bird_Inv_New.Total_Moved(0) - Bird_Inv_New.Total_Culled(0) - Bird_Inv_New.Total_Mortality(0)
                    dg_table(8, 2) = Bird_Inv_New.Initial_Chicks(1) - Bird_Inv_New.Total_Moved(1) - Bird_Inv_New.Total_Culled(1) - Bird_Inv_New.Total_Mortality(1)
                    dg_table(8, 3) = Bird_Inv_New.Initial_Chicks(2) - Bird_Inv_New.Total_Moved(2) - Bird_Inv_New.Total_Culled(2) - Bird_Inv_New.Total_Mortality(2)

                    UpdateHelpArray(dg_table) 'save the data after it was converted to datagrid (for validation)
            End Select

        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdInventory::UpdateDataGridVer1")
        End Try


    End Sub
    ''' <summary>
    ''' Copies grid rows 0 to 3, columns 1 and 2, into the addition structure, with column 1 going
    ''' to index 0 and column 2 to index 1. The dg_table values convert implicitly on assignment. A
    ''' failed conversion is caught and reported, and the remaining steps are then skipped.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        Try
            Select Case Me.MemoryVersion
                Case 0 To 14

                    ' In the 0 to 14 layout only the male and female slots are written. The total
                    ' slot that CopyData sends comes from bird_inv as it was last received.
                    For i As Integer = 1 To 2
                        com_bird_inv.Add_Mortality(i - 1) = dg_table(0, i)
                        com_bird_inv.Add_Culled(i - 1) = dg_table(1, i)
                        com_bird_inv.Add_Moved(i - 1) = dg_table(2, i)
                        com_bird_inv.Initial_Chicks(i - 1) = dg_table(3, i)

                    Next

                Case Else
                    For i As Integer = 1 To 2
                        Com_Bird_Inv_New.Add_Mortality(i - 1) = dg_table(0, i)
                        Com_Bird_Inv_New.Add_Culled(i - 1) = dg_table(1, i)
                        Com_Bird_Inv_New.Add_Moved(i - 1) = dg_table(2, i)
                        Com_Bird_Inv_New.Initial_Chicks(i - 1) = dg_table(3, i)

                    Next

                    ' Each new total is both sexes' additions plus both sexes' existing totals.
                    ' For example, adds of 2 and 3 with totals of 10 and 20 give 35. The initial
                    ' total is just the sum of the two entered initial numbers.
                    Bird_Inv_New.Total_Mortality(2) = Com_Bird_Inv_New.Add_Mortality(0) + Bird_Inv_New.Total_Mortality(0) + Com_Bird_Inv_New.Add_Mortality(1) + Bird_Inv_New.Total_Mortality(1)
                    Bird_Inv_New.Total_Culled(2) = Com_Bird_Inv_New.Add_Culled(0) + Bird_Inv_New.Total_Culled(0) + Com_Bird_Inv_New.Add_Culled(1) + Bird_Inv_New.Total_Culled(1)
                    Bird_Inv_New.Total_Moved(2) = Com_Bird_Inv_New.Add_Moved(0) + Bird_Inv_New.Total_Moved(0) + Com_Bird_Inv_New.Add_Moved(1) + Bird_Inv_New.Total_Moved(1)
                    Bird_Inv_New.Initial_Chicks(2) = Com_Bird_Inv_New.Initial_Chicks(0) + Com_Bird_Inv_New.Initial_Chicks(1)
            End Select

            For id As Integer = 0 To 2
                'if we don't change these value in the "combiner" we suppose that it was done 
                dg_table(id, 1) = 0
                dg_table(id, 2) = 0
                dg_table(id, 3) = 0

                ' The snapshot is cleared as well, so the next ValueValidation computes its deltas
                ' from zero, to match the cleared grid.
                help_array(id, 1) = 0
                help_array(id, 2) = 0
                help_array(id, 3) = 0
            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdInventory::UpdateStructVer1")
        End Try
    End Sub
    ''' <summary>
    ''' Accepts or reverts one edited cell. Any rejected value is replaced by the last accepted
    ''' value from help_array. An accepted change to rows 0 to 2 is added into the matching totals
    ''' row, and the current count and column 3 sums are then recomputed.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim Min_Limit As Object = 0
        Dim Max_Limit As Object = 0

        'as in old PP, we don't have row the total was calculated and we lete it at 0 and calculate total only at UpdateStruct
        '-----------------------------

        Dim val As Object = dg_table(row_num, col_num)

        Try

            ' An empty cell, a value containing a decimal point, or one failing CheckMinus or
            ' IsNumeric is reverted without touching any totals.
            If dg_table(row_num, col_num).ToString = "" Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub

            ElseIf InStr(1, val, ".") Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            Else
                If Not CheckMinus(val) Or Not IsNumeric(val) Then
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Exit Sub
                End If
            End If

            ' These are the changes in columns 1 and 2 of the edited row since the last accepted
            ' value. Only the edited column normally differs from the snapshot, so the other delta
            ' is zero.
            Dim AddMortalityUpdate As Object = dg_table(row_num, 1) - help_array(row_num, 1)
            Dim AddCulledUpdate As Object = dg_table(row_num, 2) - help_array(row_num, 2)
            Dim row As Integer


            Select Case col_num

                ' Additions in rows 0 to 2 may be from -999 to 9999, so a negative entry can
                ' reduce a total. Totals are adjusted only after the range check passes, so a
                ' rejected value leaves them untouched.
                Case 1 To 2

                    Select Case row_num
                        Case 0
                            Max_Limit = 9999
                            Min_Limit = -999
                            If CheckMinMaxValue(val, Min_Limit, Max_Limit) Then
                                ' For example, changing row 0 column 1 from 0 to 5 gives
                                ' AddMortalityUpdate 5 and AddCulledUpdate 0, so row 5 column 1
                                ' rises by 5.
                                dg_table(5, 1) += AddMortalityUpdate
                                dg_table(5, 2) += AddCulledUpdate
                                dg_table(8, col_num) += AddMortalityUpdate
                                dg_table(8, col_num) += AddCulledUpdate
                            Else
                                ShowMinMaxMsg(Language("PB_Message5"), Min_Limit, Max_Limit)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If
                        Case 1
                            Max_Limit = 9999
                            Min_Limit = -999
                            If CheckMinMaxValue(val, Min_Limit, Max_Limit) Then
                                dg_table(6, 1) += AddMortalityUpdate
                                dg_table(6, 2) += AddCulledUpdate
                                dg_table(8, col_num) += AddMortalityUpdate
                                dg_table(8, 2) += AddCulledUpdate
                            Else
                                ShowMinMaxMsg(Language("PB_Message5"), Min_Limit, Max_Limit)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If
                        Case 2
                            Max_Limit = 9999
                            Min_Limit = -999
                            If CheckMinMaxValue(val, Min_Limit, Max_Limit) Then
                                dg_table(7, 1) += AddMortalityUpdate
                                dg_table(7, 2) += AddCulledUpdate
                                dg_table(8, 1) += AddMortalityUpdate
                                dg_table(8, 2) += AddCulledUpdate
                            Else
                                ShowMinMaxMsg(Language("PB_Message5"), Min_Limit, Max_Limit)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If
                        ' The initial number may be from 0 to 99999 and changes no totals
                        ' directly. Its effect reaches the grid only through the current-count
                        ' recompute below.
                        Case 3
                            Max_Limit = 99999
                            Min_Limit = 0
                            If Not CheckMinMaxValue(val, Min_Limit, Max_Limit) Then
                                ShowMinMaxMsg(Language("PB_Message5"), Min_Limit, Max_Limit)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If
                    End Select
            End Select

            ' Recomputes the edited column's current count from rows 3, 5, 6 and 7. This
            ' overwrites any running adjustment made to row 8 for that column above.
            dg_table(8, col_num) = CInt(dg_table(3, col_num)) - CInt(dg_table(7, col_num)) - CInt(dg_table(6, col_num)) - CInt(dg_table(5, col_num))

            ' Row 4 is skipped because it holds an empty string, which CInt would reject.
            For row = 0 To m_intTableTotalRows - 1
                If row <> 4 Then
                    dg_table(row, 3) = CInt(dg_table(row, 1)) + CInt(dg_table(row, 2))
                End If
            Next
            ' Stored only after every check passed, so the next edit of this cell measures its
            ' delta from the accepted value.
            help_array(row_num, col_num) = dg_table(row_num, col_num)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdInventory::ValueValidationVer1")
        End Try
    End Sub
    ''' <summary>
    ''' Fills today's additions without going through the grid. Moves are set to zero and the
    ''' initial numbers are carried over from the received totals. Note that the female values come
    ''' first in the parameter list. It writes only com_bird_inv, which CopyData sends when
    ''' MemoryVersion is 0 to 14.
    ''' </summary>
    Public Sub UpdateMortality(ByVal AddedFemaleMortality As Integer, ByVal AddFemaleCulled As Integer, ByVal AddedMaleMortality As Integer, ByVal AddMaleCulled As Integer)

        Dim male_index As Short = 0
        Dim fimale_index As Short = 1

        com_bird_inv.Add_Mortality(male_index) = AddedMaleMortality
        com_bird_inv.Add_Culled(male_index) = AddMaleCulled
        com_bird_inv.Add_Moved(male_index) = 0
        com_bird_inv.Initial_Chicks(male_index) = bird_inv.Initial_Chicks(male_index)

        com_bird_inv.Add_Mortality(fimale_index) = AddedFemaleMortality
        com_bird_inv.Add_Culled(fimale_index) = AddFemaleCulled
        com_bird_inv.Add_Moved(fimale_index) = 0
        com_bird_inv.Initial_Chicks(fimale_index) = bird_inv.Initial_Chicks(fimale_index)
    End Sub

#Region "Structures"

    ''' <summary>
    ''' ReDim(2) gives three slots, 0 male, 1 female and 2 total, matching grid columns 1 to 3.
    ''' Mortality and culled are Short here.
    ''' </summary>
    Public Structure BirdInventory_Struct  ' Total Cumulative for the Bird Inventory
        Public Total_Mortality() As Short
        Public Total_Culled() As Short
        Public Total_Moved() As Integer
        Public Initial_Chicks() As Integer
        Public Sub Initialize()
            ReDim Total_Mortality(2)
            ReDim Total_Culled(2)
            ReDim Total_Moved(2)
            ReDim Initial_Chicks(2)
        End Sub
    End Structure

    ''' <summary>
    ''' Same layout as BirdInventory_Struct, but mortality and culled are Integer. It is used when
    ''' MemoryVersion is above 14.
    ''' </summary>
    Public Structure BirdInventory_StructNew  ' Total Cumulative for the Bird Inventory
        Public Total_Mortality() As Integer
        Public Total_Culled() As Integer
        Public Total_Moved() As Integer
        Public Initial_Chicks() As Integer
        Public Sub Initialize()
            ReDim Total_Mortality(2)
            ReDim Total_Culled(2)
            ReDim Total_Moved(2)
            ReDim Initial_Chicks(2)
        End Sub
    End Structure

    ''' <summary>
    ''' ReDim(1) gives only the male (0) and female (1) slots. The total sent with these comes from
    ''' the totals structure.
    ''' </summary>
    Public Structure ComBirdInv_Struct  ' Add the Today Value in the Bird Inventory
        Public Add_Mortality() As Short
        Public Add_Culled() As Short
        Public Add_Moved() As Integer
        Public Initial_Chicks() As Integer
        Public Sub Initialize()
            ReDim Add_Mortality(1)
            ReDim Add_Culled(1)
            ReDim Add_Moved(1)
            ReDim Initial_Chicks(1)
        End Sub
    End Structure

    ''' <summary>
    ''' Same two-slot layout as ComBirdInv_Struct, with Integer mortality and culled, used when
    ''' MemoryVersion is above 14.
    ''' </summary>
    Public Structure ComBirdInv_StructNew  ' Add the Today Value in the Bird Inventory
        Public Add_Mortality() As Integer
        Public Add_Culled() As Integer
        Public Add_Moved() As Integer
        Public Initial_Chicks() As Integer
        Public Sub Initialize()
            ReDim Add_Mortality(1)
            ReDim Add_Culled(1)
            ReDim Add_Moved(1)
            ReDim Initial_Chicks(1)
        End Sub
    End Structure

#End Region
End Class
