' Shows a bird inventory table in a grid with four columns (label, male, female, total) and moves
' its data between that grid and a conversion buffer. Received data goes into bird_inv through
' CopyData, and UpdateDataGridVer1 lays it out along with daily history from a related
' HistoryMortality object. Edited cells are checked by ValueValidationVer1, which keeps the
' history, total and balance rows in step, using help_array as the last accepted value of each
' cell. UpdateStructVer1 then copies the male and female additions into com_bird_inv and zeroes
' the entry rows. CopyDataVer1 writes com_bird_inv under the command ID and version of the related
' cEmptyTable. The grid steps act only for Table_Version 1, while CopyData accepts any version of
' 1 or more.
Imports SolnoLio
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class BirdInventory
    Inherits cPlatinumTable
    ''' <summary>
    ''' Received inventory. Each array has three slots, because ReDim (2) gives indices 0 to 2.
    ''' UpdateDataGridVer1 shows slot 1 in the male column, slot 2 in the female column and slot 0
    ''' in the total column.
    ''' </summary>
    Structure BirdInventory_Struct
        Dim Total_Mortality() As Short
        Dim Total_Culled() As Short
        Dim Total_Moved() As Integer

        Dim Initial_Chicks() As Integer

        ''' <summary>
        ''' The arrays stay Nothing until this runs, so it must come before any element access; the
        ''' constructor calls it.
        ''' </summary>
        Sub Initialize()
            ReDim Total_Mortality(2)
            ReDim Total_Culled(2)
            ReDim Total_Moved(2)

            ReDim Initial_Chicks(2)

        End Sub
    End Structure

    Private bird_inv As BirdInventory_Struct
    ''' <summary>
    ''' Outgoing additions. Each array has two slots, indices 0 and 1. UpdateStructVer1 fills slot 0
    ''' from the male column and slot 1 from the female column, and no total is kept here.
    ''' </summary>
    Structure ComBirdInv_Struct
        Dim Add_Mortality() As Short
        Dim Add_Culled() As Short
        Dim Add_Moved() As Integer

        Dim Initial_Chicks() As Integer 'added 2.6.08

        Sub Initialize()
            ReDim Add_Mortality(1)
            ReDim Add_Culled(1)
            ReDim Add_Moved(1)

            ReDim Initial_Chicks(1)

        End Sub
    End Structure
    Private com_bird_inv As ComBirdInv_Struct

    ''' <summary>
    ''' Late-bound Object. UpdateDataGridVer1 reads HisMortality(day - 1).Mortality and .Culled from
    ''' it, so InitializeTable must have set it before the grid is filled.
    ''' </summary>
    Private _HistoryMortality As Object

    ''' <summary>
    ''' Supplies the command ID and version used when sending. It stays Nothing unless an object
    ''' whose type name is cEmptyTable is passed to InitializeTable.
    ''' </summary>
    Dim cEmptyTable As cTable

    Sub New()
        m_intTableCommandID = 12 'this is a RTS$BI sub command
        _ShowColumnsHeader = True

        ' Both structures are sized here, so CopyData and the Add properties can index their
        ' arrays right after construction.
        bird_inv.Initialize()
        com_bird_inv.Initialize()

    End Sub

    ''' <summary>
    ''' Default property that reads or writes com_bird_inv.Add_Mortality at the index given by the
    ''' FemaleMale value.
    ''' </summary>
    Default Public Property AddMortality(ByVal FemaleMale As FemaleMale) As Integer
        'zero based array {1 - male, 2 - female , 0 - total}
        Get
            Return com_bird_inv.Add_Mortality(FemaleMale)
        End Get
        Set(ByVal value As Integer)
            com_bird_inv.Add_Mortality(FemaleMale) = value
        End Set
    End Property

    Public Property AddCulled(ByVal FemaleMale As FemaleMale) As Integer
        'zero based array{1 - male, 2 - female , 0 - total}
        Get
            Return com_bird_inv.Add_Culled(FemaleMale)
        End Get
        Set(ByVal value As Integer)
            com_bird_inv.Add_Culled(FemaleMale) = value
        End Set
    End Property

    Public Property AddMoved(ByVal FemaleMale As FemaleMale) As Integer
        'zero based array 
        Get
            Return com_bird_inv.Add_Moved(FemaleMale)
        End Get
        Set(ByVal value As Integer)
            com_bird_inv.Add_Moved(FemaleMale) = value
        End Set
    End Property

    Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Objects are matched by runtime type name, not by type. Other names are ignored, and a
        ' later object with the same name replaces an earlier one.
        For i = 0 To _RelatedObjects.Count - 1

            Select Case (_RelatedObjects(i).GetType.Name)

                Case "HistoryMortality"
                    _HistoryMortality = _RelatedObjects(i)

                Case "cEmptyTable"
                    cEmptyTable = _RelatedObjects(i)

            End Select

        Next
    End Sub

#Region "Data transfer functions"

    Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Select Case Me.Table_Version

            ' Every version from 1 upward uses the version 1 layout, while version 0 or below
            ' copies nothing.
            Case Is >= 1 : CopyDataVer1(data_direction)

        End Select

    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)

        ' The one offset variable is passed to every ElementConverterA call below, so the call
        ' order sets each field's place in conv_buf. Reading converts twelve elements and writing
        ' converts eight.
        Dim offset As Integer = 1

        Try
            If data_direction = DataDirection.BufferToStruct Then

                'copy data from external buffer(rx_buf/tx_buf) to relevant binary structure(commad(if any), internal status(if any), data) 
                ElementConverterA(conv_buf, bird_inv.Total_Mortality(0), data_direction, offset)
                ElementConverterA(conv_buf, bird_inv.Total_Mortality(1), data_direction, offset)
                ElementConverterA(conv_buf, bird_inv.Total_Mortality(2), data_direction, offset)

                ElementConverterA(conv_buf, bird_inv.Total_Culled(0), data_direction, offset)
                ElementConverterA(conv_buf, bird_inv.Total_Culled(1), data_direction, offset)
                ElementConverterA(conv_buf, bird_inv.Total_Culled(2), data_direction, offset)

                ElementConverterA(conv_buf, bird_inv.Total_Moved(0), data_direction, offset)
                ElementConverterA(conv_buf, bird_inv.Total_Moved(1), data_direction, offset)
                ElementConverterA(conv_buf, bird_inv.Total_Moved(2), data_direction, offset)

                ElementConverterA(conv_buf, bird_inv.Initial_Chicks(0), data_direction, offset)
                ElementConverterA(conv_buf, bird_inv.Initial_Chicks(1), data_direction, offset)
                ElementConverterA(conv_buf, bird_inv.Initial_Chicks(2), data_direction, offset)

            ElseIf data_direction = DataDirection.StructToBuffer Then

                ' The command ID and version are taken from cEmptyTable before writing. If
                ' InitializeTable found none, this throws and the Catch shows the message instead
                ' of filling the buffer.
                m_intTableCommandID = cEmptyTable.TableCmd
                Table_Version = cEmptyTable.Table_Version
                ' The data size is taken from the outgoing structure, not from bird_inv.
                m_intTotalTableDataSize = sizeof(com_bird_inv)

                ElementConverterA(conv_buf, com_bird_inv.Add_Mortality(0), data_direction, offset)
                ElementConverterA(conv_buf, com_bird_inv.Add_Mortality(1), data_direction, offset)

                ElementConverterA(conv_buf, com_bird_inv.Add_Culled(0), data_direction, offset)
                ElementConverterA(conv_buf, com_bird_inv.Add_Culled(1), data_direction, offset)

                ElementConverterA(conv_buf, com_bird_inv.Add_Moved(0), data_direction, offset)
                ElementConverterA(conv_buf, com_bird_inv.Add_Moved(1), data_direction, offset)

                ElementConverterA(conv_buf, com_bird_inv.Initial_Chicks(0), data_direction, offset)
                ElementConverterA(conv_buf, com_bird_inv.Initial_Chicks(1), data_direction, offset)

            End If

        Catch ex As Exception
            ' The exception is not rethrown, so the caller continues with whatever part was
            ' already converted.
            MessageBox.Show(ex.Message, "BirdInventory::CopyDataVer1")
        End Try

    End Sub
#End Region

#Region "Display in grid functions"

    Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        ' Versions other than 1 fall through and return the default value, False.
        If Me.Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        Else

        End If

    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.CaptionText = m_strTableCaption
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft

        ' Column 0 holds the row labels and column 3 holds male plus female, which
        ' ValueValidationVer1 computes, so neither is editable.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        dg_display.TheDataGrid.Columns(3).ReadOnly = True

        dg_display.TheDataGrid.Columns(1).HeaderText = Language!PP_BIRD_INVENTORY_male
        dg_display.TheDataGrid.Columns(2).HeaderText = Language!PP_BIRD_INVENTORY_female
        dg_display.TheDataGrid.Columns(3).HeaderText = Language!PP_BIRD_INVENTORY_total

        For i = 1 To 3
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next

        ' Rows 4 to the last row are locked. Row 4 is a purple separator and rows 5 onward are
        ' gray computed rows, leaving rows 0 to 3 as the editable entries.
        For i = 0 To m_intTableTotalColumns - 1
            For j = 4 To m_intTableTotalRows - 1
                dg_display.TheDataGrid.Rows(j).Cells(i).ReadOnly = True

                If j > 4 Then
                    dg_display.TheDataGrid.Rows(j).Cells(i).Style.BackColor = Color.LightGray
                Else
                    dg_display.TheDataGrid.Rows(j).Cells(i).Style.BackColor = Color.MediumPurple
                End If
            Next
        Next

        ' Whole-number display for the male, female and total columns.
        dg_display.ColumnFormat(Cells.idx1) = "{0:0}"
        dg_display.ColumnFormat(Cells.idx2) = "{0:0}"
        dg_display.ColumnFormat(Cells.idx3) = "{0:0}"

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Me.Table_Version = 1 Then 'ver1

            ' Rows hold entries 0 to 3, separator 4, history 5 and 6, totals 7 to 9 and balance
            ' 10.
            m_intTableTotalColumns = 4
            m_intTableTotalRows = 11

        End If
    End Sub

#End Region

#Region "Define update,validation cycle"

    Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If Me.Table_Version = 1 Then 'ver 1
            UpdateDataGridVer1(dg_table)
        End If

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)

        Dim day As Integer

        Try

            ' The day is clamped to 1 to 80, so the history index day - 1 stays within 0 to 79.
            ' For example, growth day 0 gives index 0 and growth day 95 gives index 79.
            If m_intGrowthDay <= 0 Then
                day = 1
            Else
                day = m_intGrowthDay
                If day > 80 Then day = 80 'for human error situations
            End If

            For i = 0 To 3
                ' Str puts a leading space before a positive number, which Trim removes, so i = 0
                ' looks up PP_BIRD_INVENTORY1.
                dg_table.AddData(Language("PP_BIRD_INVENTORY" & Trim(Str(i + 1))), i, 0)
            Next

            ' Labels 5 to 10 go to rows 5 to 10, skipping row 4 so it stays an unlabelled
            ' separator.
            For i = 4 To 9
                dg_table.AddData(Language("PP_BIRD_INVENTORY" & Trim(Str(i + 1))), i + 1, 0)
            Next

            ' Entry rows 0 to 2 start at zero in every column, so the first edit's difference is
            ' measured from zero. Row 4 is emptied.
            For i = 1 To 3

                dg_table(0, i, -1) = "0" 'mortality add
                dg_table(1, i, -1) = "0" 'culled add
                dg_table(2, i, -1) = "0" 'moved add
                dg_table(4, i, -1) = ""

            Next
            ' Initial chicks are the only received value placed in an editable row.
            dg_table(3, 1, -1) = bird_inv.Initial_Chicks(1)
            dg_table(3, 2, -1) = bird_inv.Initial_Chicks(2)
            dg_table(3, 3, -1) = bird_inv.Initial_Chicks(0)

            '*************** Rows 5-6 History**********************
            dg_table(5, 1, -1) = _HistoryMortality.HisMortality(day - 1).Mortality(1)
            ' History for the clamped day uses the same slot order as bird_inv: slot 1 is male,
            ' slot 2 is female and slot 0 is the total.
            dg_table(5, 2, -1) = _HistoryMortality.HisMortality(day - 1).Mortality(2)
            dg_table(5, 3, -1) = _HistoryMortality.HisMortality(day - 1).Mortality(0)

            dg_table(6, 1, -1) = _HistoryMortality.HisMortality(day - 1).Culled(1)
            dg_table(6, 2, -1) = _HistoryMortality.HisMortality(day - 1).Culled(2)
            dg_table(6, 3, -1) = _HistoryMortality.HisMortality(day - 1).Culled(0)

            '************** Rows 7-9 Totals *******************
            dg_table(7, 1, -1) = bird_inv.Total_Mortality(1)
            dg_table(7, 2, -1) = bird_inv.Total_Mortality(2)
            dg_table(7, 3, -1) = bird_inv.Total_Mortality(0)

            dg_table(8, 1, -1) = bird_inv.Total_Culled(1)
            dg_table(8, 2, -1) = bird_inv.Total_Culled(2)
            dg_table(8, 3, -1) = bird_inv.Total_Culled(0)

            dg_table(9, 1, -1) = bird_inv.Total_Moved(1)
            dg_table(9, 2, -1) = bird_inv.Total_Moved(2)
            dg_table(9, 3, -1) = bird_inv.Total_Moved(0)
            '***************** Row 10 Balance ********************
            dg_table(10, 1, -1) = bird_inv.Initial_Chicks(1) - bird_inv.Total_Moved(1) - bird_inv.Total_Culled(1) - bird_inv.Total_Mortality(1)
            ' Each balance cell is initial chicks minus moved, culled and mortality. For example,
            ' 1000 - 50 - 20 - 30 = 900.
            dg_table(10, 2, -1) = bird_inv.Initial_Chicks(2) - bird_inv.Total_Moved(2) - bird_inv.Total_Culled(2) - bird_inv.Total_Mortality(2)
            dg_table(10, 3, -1) = bird_inv.Initial_Chicks(0) - bird_inv.Total_Moved(0) - bird_inv.Total_Culled(0) - bird_inv.Total_Mortality(0)

            ' Runs after every cell is filled. ValueValidationVer1 later restores rejected cells
            ' from help_array and measures differences against it.
            UpdateHelpArray(dg_table)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdInventory::UpdateDataGridVer1")
        End Try

    End Sub

    Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If Me.Table_Version = 1 Then 'ver 1
            UpdateStructVer1(dg_table)
        End If

    End Sub

    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable)

        Try

            For i = 1 To 2
                ' Grid column i goes to slot i - 1, so male is sent in slot 0 and female in slot
                ' 1, and column 3 totals are not sent.
                com_bird_inv.Add_Mortality(i - 1) = dg_table(0, i, -1)
                com_bird_inv.Add_Culled(i - 1) = dg_table(1, i, -1)
                com_bird_inv.Add_Moved(i - 1) = dg_table(2, i, -1)
                com_bird_inv.Initial_Chicks(i - 1) = dg_table(3, i, -1)
            Next

            ' The entry rows and their help_array values are zeroed, so the next round of edits is
            ' counted from zero. Row 3 keeps its initial-chick values.
            For i = 0 To 2
                dg_table(i, 1, -1) = 0
                dg_table(i, 2, -1) = 0
                dg_table(i, 3, -1) = 0

                help_array(i, 1) = 0
                help_array(i, 2) = 0
                help_array(i, 3) = 0

            Next

        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdInventory::UpdateStructVer1")
        End Try

    End Sub

    Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        If Me.Table_Version = 1 Then 'ver 1
            ValueValidationVer1(row_num, col_num, dg_table)
        Else ''ver n

        End If

    End Sub

    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim Min_value As Object = 0
        Dim Max_value As Object = 0
        Dim chek_flag As Boolean
        Dim val As Object = dg_table(row_num, col_num, -1)
        Dim helpm As Object
        Dim helpf As Object

        Try

            ' An emptied cell gets back its last accepted value.
            If dg_table(row_num, col_num, -1).ToString() = "" Then
                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                Exit Sub
            End If

            ' A decimal point rejects the value, which keeps every entry a whole number.
            If InStr(1, val, ".") <> 0 Then
                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                Exit Sub
            End If

            ' A value that fails CheckMinus or is not numeric is also replaced by its last
            ' accepted value.
            chek_flag = Not CheckMinus(val) Or Not IsNumeric(val)

            If chek_flag Then
                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                Exit Sub
            End If

            'count diff between new and old value
            helpm = dg_table(row_num, 1, -1) - help_array(row_num, 1)
            ' helpm and helpf are how much the male and female cells of this row changed since
            ' their last accepted values, and the column not edited normally gives zero. For
            ' example, if male mortality was 3 and 5 is typed, helpm = 2 and helpf = 0.
            helpf = dg_table(row_num, 2, -1) - help_array(row_num, 2)

            Select Case col_num
                Case 1, 2 '**************** min-max depends on male-female (common for case 3 4 5 6 7 8) 
                    Select Case row_num
                        Case 0 '**************** DEAD BIRDS (1)
                            ' Entry rows 0 to 2 accept -999 to 9999, so a negative entry can take
                            ' back earlier additions. The row 0 differences are added to the
                            ' history row 5.
                            Max_value = 9999
                            Min_value = -999
                            chek_flag = CheckMinMaxValue(val, Min_value, Max_value)

                            If chek_flag Then

                                dg_table(5, 1, -1) += helpm
                                dg_table(5, 2, -1) += helpf
                                dg_table(7, col_num, -1) += helpm
                                dg_table(7, col_num, -1) += helpf

                            Else
                                ' An out-of-range value shows the message, restores the old value
                                ' and exits before any totals, balance or help_array change.
                                ShowMinMaxMsg(Language!PB_Message5, Min_value, Max_value)
                                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                                Exit Sub 'write old value and return
                            End If

                        Case 1 '**************** DEAD BIRDS (2)
                            Max_value = 9999
                            Min_value = -999
                            chek_flag = CheckMinMaxValue(val, Min_value, Max_value)

                            If chek_flag Then

                                ' Culled differences are added to the history row 6.
                                dg_table(6, 1, -1) += helpm
                                dg_table(6, 2, -1) += helpf
                                dg_table(8, col_num, -1) += helpm
                                dg_table(8, 2, -1) += helpf

                            Else
                                ShowMinMaxMsg(Language!PB_Message5, Min_value, Max_value)
                                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                                Exit Sub 'write old value and return
                            End If

                        Case 2 '**************** MOVED BIRDS
                            Max_value = 9999
                            Min_value = -999
                            chek_flag = CheckMinMaxValue(val, Min_value, Max_value)

                            If chek_flag Then
                                ' Moved differences go straight to the totals row 9, since there
                                ' is no history row for moved birds.
                                dg_table(9, 1, -1) += helpm
                                dg_table(9, 2, -1) += helpf
                            Else
                                ShowMinMaxMsg(Language!PB_Message5, Min_value, Max_value)
                                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                                Exit Sub 'write old value and return
                            End If

                        Case 3 '****************INITIAL CHICKS
                            ' Initial chicks accept 0 to 99999 and change no other row here, so
                            ' only the balance below reflects them.
                            Max_value = 99999
                            Min_value = 0

                            chek_flag = CheckMinMaxValue(val, Min_value, Max_value)

                            If chek_flag Then
                            Else
                                ShowMinMaxMsg(Language!PB_Message5, Min_value, Max_value)
                                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                                Exit Sub 'write old value and return
                            End If
                        Case Else
                    End Select
                Case Else

            End Select

            ' The balance is recomputed for the edited column only, as row 3 minus rows 9, 8 and
            ' 7.
            dg_table(10, col_num, -1) = CInt(dg_table(3, col_num, -1)) - CInt(dg_table(9, col_num, -1)) - CInt(dg_table(8, col_num, -1)) - CInt(dg_table(7, col_num, -1))

            For i = 0 To m_intTableTotalRows - 1
                ' Row 4 is skipped because it holds an empty string, which CInt cannot convert.
                If i <> 4 Then dg_table(i, 3, -1) = CInt(dg_table(i, 1, -1)) + CInt(dg_table(i, 2, -1))
            Next
            ' Storing the accepted value makes it the base for the next difference and the value
            ' restored on a later rejection.
            help_array(row_num, col_num) = dg_table(row_num, col_num, -1)

        Catch ex As Exception
            ' Any conversion error is shown and swallowed, which leaves the grid as it was at that
            ' point.
            MessageBox.Show(ex.Message, "BirdInventory::ValueValidationVer1")
        End Try

    End Sub
#End Region

End Class
