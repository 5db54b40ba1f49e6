' Shows a bird inventory in an 11-row by 4-column data grid and sends the user's additions back
' out. CopyData unpacks received mortality, culled, moved and initial-chick counts from conv_buf
' into bird_inv. ConvertDataFromStructureToDataTable lays those counts and one day's history
' figures into the grid. ValueValidation checks each edit and keeps running totals current.
' UpdateStruct moves the edits into com_bird_inv, which CopyData then packs for sending. Every
' public step dispatches on Table_Version and does nothing for any version other than 1.
Option Explicit On


Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Linq
Imports System.Drawing
Imports SolnoLio
Imports DalnoMex.Utilities
Imports System.ComponentModel

Public Class BirdInventory
    Inherits cTable

    ''' <summary>
    ''' Received counts, each array holding three slots: slot 0 is shown in grid column 3, and slots
    ''' 1 and 2 in columns 1 and 2.
    ''' </summary>
    Private bird_inv As Ralsator.BirdInventory.BirdInventory_Struct
    ''' <summary>
    ''' Outgoing additions: only slots 0 and 1 of each array are written, filled from grid columns 1
    ''' and 2.
    ''' </summary>
    Private com_bird_inv As Ralsator.BirdInventory.ComBirdInv_Struct
    ''' <summary>
    ''' Placeholder until InitializeTable finds a HistoryMortality object; it is read late-bound, so
    ''' if it is never replaced the HisMortality lookup throws and UpdateDataGridVer1's handler
    ''' reports it.
    ''' </summary>
    Private m_objHistoryMortality As Object = New Object

    ''' <summary>
    ''' The values are used directly as array indices, so Male addresses slot 0, which
    ''' UpdateStructVer1 fills from grid column 1.
    ''' </summary>
    Public Enum FemaleMale
        Male = 0
        Female = 1
    End Enum

    ''' <summary>
    ''' The record size is measured from bird_inv after Initialize, so it follows the received
    ''' structure; the command ID starts at &amp;HE until the first outbound copy changes it.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = &HE
        _ShowColumnsHeader = True
        bird_inv.Initialize()
        com_bird_inv.Initialize()
        m_intRecordSize = Len(bird_inv)
    End Sub

    ''' <summary>
    ''' Default indexed property, so obj(FemaleMale.Female) reads or writes
    ''' com_bird_inv.Add_Mortality(1) directly.
    ''' </summary>
    Default Public Property AddMortality(ByVal FemaleMale As FemaleMale) As Int32
        Get
            Return com_bird_inv.Add_Mortality(FemaleMale)
        End Get
        Set(value As Int32)
            com_bird_inv.Add_Mortality(FemaleMale) = value
        End Set
    End Property

    ''' <summary>
    ''' Same slot mapping as AddMortality, over the Add_Culled array.
    ''' </summary>
    Public Property AddCulled(ByVal FemaleMale As FemaleMale) As Int32
        Get
            Return com_bird_inv.Add_Culled(FemaleMale)
        End Get
        Set(value As Int32)
            com_bird_inv.Add_Culled(FemaleMale) = value
        End Set
    End Property

    ''' <summary>
    ''' Same slot mapping as AddMortality, over the Add_Moved array.
    ''' </summary>
    Public Property AddMoved(ByVal FemaleMale As FemaleMale) As Int32
        Get
            Return com_bird_inv.Add_Moved(FemaleMale)
        End Get
        Set(value As Int32)
            com_bird_inv.Add_Moved(FemaleMale) = value
        End Set
    End Property


    ''' <summary>
    ''' Related objects are matched by runtime type name; others are ignored, and if several are
    ''' HistoryMortality the last one wins.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        For e = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(e).GetType.Name

                Case "HistoryMortality"
                    m_objHistoryMortality = _RelatedObjects(e)

            End Select
        Next
    End Sub

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)

        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If

    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)

        ' e is the running offset into conv_buf shared by every ElementConverter call below, so
        ' the call order fixes the field order in the buffer.
        Dim e As Integer = 1
        Try

            ' Inbound reads all three slots of each of the four arrays: twelve fields in total.
            If (data_direction = DalnoMex.DataDirection.FromIntreactive) Then

                ElementConverter(conv_buf, bird_inv.Total_Mortality(0), data_direction, e, IsBigEndian)
                ElementConverter(conv_buf, bird_inv.Total_Mortality(1), data_direction, e, IsBigEndian)
                ElementConverter(conv_buf, bird_inv.Total_Mortality(2), data_direction, e, IsBigEndian)
                ElementConverter(conv_buf, bird_inv.Total_Culled(0), data_direction, e, IsBigEndian)
                ElementConverter(conv_buf, bird_inv.Total_Culled(1), data_direction, e, IsBigEndian)
                ElementConverter(conv_buf, bird_inv.Total_Culled(2), data_direction, e, IsBigEndian)
                ElementConverter(conv_buf, bird_inv.Total_Moved(0), data_direction, e, IsBigEndian)
                ElementConverter(conv_buf, bird_inv.Total_Moved(1), data_direction, e, IsBigEndian)
                ElementConverter(conv_buf, bird_inv.Total_Moved(2), data_direction, e, IsBigEndian)
                ElementConverter(conv_buf, bird_inv.Initial_Chicks(0), data_direction, e, IsBigEndian)
                ElementConverter(conv_buf, bird_inv.Initial_Chicks(1), data_direction, e, IsBigEndian)
                ElementConverter(conv_buf, bird_inv.Initial_Chicks(2), data_direction, e, IsBigEndian)

            ElseIf (data_direction = DalnoMex.DataDirection.ToIntreactive) Then

                ' Runs once: the first outbound copy switches the command to 118 and removes the
                ' size of each array's third slot from the total. This matches the eight fields
                ' written below instead of twelve; the guard keeps later calls from subtracting
                ' again.
                If m_intTableCommandID <> 118 Then
                    m_intTableCommandID = 118
                    m_intTotalTableDataSize -= (Len(bird_inv.Total_Mortality(2)) + Len(bird_inv.Total_Culled(2)) + Len(bird_inv.Total_Moved(2)) + Len(bird_inv.Initial_Chicks(2)))
                End If
                ElementConverter(conv_buf, com_bird_inv.Add_Mortality(0), data_direction, e, IsBigEndian)
                ElementConverter(conv_buf, com_bird_inv.Add_Mortality(1), data_direction, e, IsBigEndian)
                ElementConverter(conv_buf, com_bird_inv.Add_Culled(0), data_direction, e, IsBigEndian)
                ElementConverter(conv_buf, com_bird_inv.Add_Culled(1), data_direction, e, IsBigEndian)
                ElementConverter(conv_buf, com_bird_inv.Add_Moved(0), data_direction, e, IsBigEndian)
                ElementConverter(conv_buf, com_bird_inv.Add_Moved(1), data_direction, e, IsBigEndian)
                ElementConverter(conv_buf, com_bird_inv.Initial_Chicks(0), data_direction, e, IsBigEndian)
                ElementConverter(conv_buf, com_bird_inv.Initial_Chicks(1), data_direction, e, IsBigEndian)

            End If

        Catch ex As Exception

            ' The error is only shown and not rethrown, so fields copied before the failure keep
            ' their new values.
            MessageBox.Show(ex.Message, ("BirdInventory::CopyDataVer1"))

        End Try

    End Sub

    ''' <summary>
    ''' For any other version the function ends without a Return and so yields False.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        If Me.Table_Version = 1 Then
            Return DisplayDataGridVer1(dg_display)
        End If

    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.CaptionText = m_strTableCaption

        ' Column 0 holds row labels and column 3 holds the sum that ValueValidationVer1 computes
        ' from columns 1 and 2, so both are read-only.
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        dg_display.TheDataGrid.Columns(3).ReadOnly = True

        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PPE_Bird_Inventory_Head0")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PPE_Bird_Inventory_Head1")
        dg_display.TheDataGrid.Columns(3).HeaderText = Language("PPE_Bird_Inventory_Head2")


        For e = 1 To 3
            dg_display.ColumnAlignment(e) = DataGridViewContentAlignment.MiddleCenter
        Next

        ' Rows 4 to 10 are locked, which leaves only rows 0-3 editable; row 4 is a purple
        ' separator and rows 5-10 are grey results.
        For e = 0 To m_intTableTotalColumns - 1
            For i = 4 To m_intTableTotalRows - 1
                dg_display.TheDataGrid.Rows(i).Cells(e).ReadOnly = True
                If i > 4 Then
                    dg_display.TheDataGrid.Rows(i).Cells(e).Style.BackColor = Color.LightGray
                Else
                    dg_display.TheDataGrid.Rows(i).Cells(e).Style.BackColor = Color.MediumPurple
                End If
            Next i
        Next e

        ' Counts are whole numbers, so no decimals are displayed.
        dg_display.ColumnFormat(1) = "{0:0}"
        dg_display.ColumnFormat(2) = "{0:0}"
        dg_display.ColumnFormat(3) = "{0:0}"
        dg_display.TheDataGrid.Columns(0).DividerWidth = 2
        dg_display.TheDataGrid.Columns(2).DividerWidth = 2

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Me.Table_Version = 1 Then
            ' Column 0 holds labels, columns 1-2 hold the two slots and column 3 their sum; rows
            ' 0-3 take input, row 4 separates, and rows 5-10 show results.
            m_intTableTotalColumns = 4
            m_intTableTotalRows = 11
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        Dim num_of_day As Int32
        Dim e As Integer

        Try

            ' The growth day picks the history record; zero or negative becomes day 1, and day 95
            ' is clamped to 80 below, so the index stays within 0..79.
            If m_intGrowthDay <= 0 Then

                num_of_day = 1

            Else
                num_of_day = m_intGrowthDay
            End If

            ' Labels 1-4 go to rows 0-3, and labels 5-10 skip to rows 5-10, leaving row 4
            ' unlabelled as the separator.
            For e = 0 To 3
                dg_table.AddData(Language("PPE_Bird_Inventory" & (e + 1)), e, 0)
            Next
            For e = 4 To 9
                dg_table.AddData(Language("PPE_Bird_Inventory" & (e + 1)), (e + 1), 0)
            Next

            ' Input rows 0-2 start at zero on every refresh, and row 4 is blanked in the value
            ' columns.
            For e = 1 To 3
                dg_table(0, e) = "0"
                dg_table(1, e) = "0"
                dg_table(2, e) = "0"
                dg_table(4, e) = ""
            Next
            ' Row 3 shows the initial chicks, with slot 0 going to the sum column and slots 1 and
            ' 2 to columns 1 and 2, the same mapping used for rows 5-10.
            dg_table(3, 1) = bird_inv.Initial_Chicks(1)
            dg_table(3, 2) = bird_inv.Initial_Chicks(2)
            dg_table(3, 3) = bird_inv.Initial_Chicks(0)

            If num_of_day > 80 Then
                num_of_day = 80
            End If


            ' Rows 5 and 6 show the selected day's mortality and culled figures from the history
            ' record.
            dg_table(5, 1) = m_objHistoryMortality.HisMortality(num_of_day - 1).Mortality(1)
            dg_table(5, 2) = m_objHistoryMortality.HisMortality(num_of_day - 1).Mortality(2)
            dg_table(5, 3) = m_objHistoryMortality.HisMortality(num_of_day - 1).Mortality(0)

            dg_table(6, 1) = m_objHistoryMortality.HisMortality(num_of_day - 1).Culled(1)
            dg_table(6, 2) = m_objHistoryMortality.HisMortality(num_of_day - 1).Culled(2)
            dg_table(6, 3) = m_objHistoryMortality.HisMortality(num_of_day - 1).Culled(0)
            dg_table(7, 1) = bird_inv.Total_Mortality(1)
            dg_table(7, 2) = bird_inv.Total_Mortality(2)
            dg_table(7, 3) = bird_inv.Total_Mortality(0)
            dg_table(8, 1) = bird_inv.Total_Culled(1)
            dg_table(8, 2) = bird_inv.Total_Culled(2)
            dg_table(8, 3) = bird_inv.Total_Culled(0)
            dg_table(9, 1) = bird_inv.Total_Moved(1)
            dg_table(9, 2) = bird_inv.Total_Moved(2)
            dg_table(9, 3) = bird_inv.Total_Moved(0)
            ' Row 10 is what remains: for example, 1000 initial minus 10 moved, 5 culled and 20
            ' dead gives 965.
            dg_table(10, 1) = bird_inv.Initial_Chicks(1) - bird_inv.Total_Moved(1) - bird_inv.Total_Culled(1) - bird_inv.Total_Mortality(1)
            dg_table(10, 2) = bird_inv.Initial_Chicks(2) - bird_inv.Total_Moved(2) - bird_inv.Total_Culled(2) - bird_inv.Total_Mortality(2)
            dg_table(10, 3) = bird_inv.Initial_Chicks(0) - bird_inv.Total_Moved(0) - bird_inv.Total_Culled(0) - bird_inv.Total_Mortality(0)

            ' Snapshots the grid into help_array, so ValueValidationVer1 can compute differences
            ' against it and revert bad input to it.
            UpdateHelpArray(dg_table)

        Catch ex As Exception

            MessageBox.Show(ex.Message, ("BirdInventory::UpdateDataGridVer1"))

        End Try
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If Me.Table_Version = 1 Then
            UpdateStructVer1(dg_table, AbortTransmit)
        End If

    End Sub

    ''' <summary>
    ''' Slots are taken from grid columns 1 and 2 only; column 3 is a derived sum and is not sent.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByRef AbortTransmit As Boolean)
        Dim e As Integer

        Try

            For e = 1 To 2
                com_bird_inv.Add_Mortality(e - 1) = dg_table(0, e)
                com_bird_inv.Add_Culled(e - 1) = dg_table(1, e)
                com_bird_inv.Add_Moved(e - 1) = dg_table(2, e)
                com_bird_inv.Initial_Chicks(e - 1) = dg_table(3, e)
            Next
            ' After copying, the input rows and their help_array snapshot are reset to zero, so
            ' the next edit is measured from zero again.
            For e = 0 To 2
                dg_table(e, 1) = 0
                dg_table(e, 2) = 0
                dg_table(e, 3) = 0
                help_array(e, 1) = 0
                help_array(e, 2) = 0
                help_array(e, 3) = 0
            Next

        Catch ex As Exception

            ' Sets the flag so the caller can skip sending a partly filled structure.
            AbortTransmit = True
            MessageBox.Show(ex.Message, ("BirdInventory::UpdateStructVer1"))

        End Try

    End Sub

    Public Overrides Sub ValueValidation(row_num As Int32, col_num As Int32, ByRef dg_table As DalnoMex.datagridTable)

        If Me.Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        End If

    End Sub

    ''' <summary>
    ''' Validates one edited cell against its last accepted value in help_array, then updates the
    ''' result rows and the sum column.
    ''' </summary>
    Private Sub ValueValidationVer1(row_num As Int32, col_num As Int32, ByRef dg_table As DalnoMex.datagridTable)
        Dim mix_value As Object = 0
        Dim max_value As Object = 0
        Dim i As Int32
        Dim diff_male As Int32
        Dim diff_female As Int32
        Dim new_num As Object = dg_table(row_num, col_num)

        Try
            ' Empty text, any decimal point, or a value failing CheckMinus or IsNumeric restores
            ' the previous value and stops without touching the totals.
            If dg_table(row_num, col_num).ToString = "" Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If


            If InStr(1, new_num, ".") Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If

            If CheckMinus(new_num) = 0 Or IsNumeric(new_num) = 0 Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If

            ' Differences from the last accepted values: if row 0 column 1 held 0 and the user
            ' types 3, diff_male is 3 and diff_female is 0, since the other column is unchanged.
            diff_male = (dg_table(row_num, 1) - help_array(row_num, 1))
            diff_female = (dg_table(row_num, 2) - help_array(row_num, 2))


            ' Rows 0-2 accept -999 to 9999, so negative corrections are allowed; row 3 accepts 0
            ' to 99999.
            Select Case col_num
                Case 1, 2

                    Select Case row_num
                        Case 0
                            max_value = 9999
                            mix_value = -999
                            If CheckMinMaxValue(new_num, mix_value, max_value) Then

                                dg_table(5, 1) += diff_male
                                dg_table(5, 2) += diff_female

                                ' Row 7 is a running total for mortality in the edited column,
                                ' moved by the same difference as row 5.
                                dg_table(7, col_num) += diff_male
                                dg_table(7, col_num) += diff_female
                            Else
                                ShowMinMaxMsg(Language("PPE_Message3"), mix_value, max_value)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If
                        Case 1
                            max_value = 9999
                            mix_value = -999
                            If CheckMinMaxValue(new_num, mix_value, max_value) Then

                                dg_table(6, 1) += diff_male
                                dg_table(6, 2) += diff_female

                                dg_table(8, col_num) += diff_male
                                dg_table(8, 2) += diff_female
                            Else
                                ShowMinMaxMsg(Language("PPE_Message3"), mix_value, max_value)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If
                        Case 2

                            max_value = 9999
                            mix_value = -999
                            If CheckMinMaxValue(new_num, mix_value, max_value) Then

                                dg_table(9, 1) += diff_male
                                dg_table(9, 2) += diff_female
                            Else
                                ShowMinMaxMsg(Language("PPE_Message3"), mix_value, max_value)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If
                        ' The initial-chicks row adds to no running total, but its new value still
                        ' changes row 10 below.
                        Case 3

                            max_value = 99999
                            mix_value = 0
                            If CheckMinMaxValue(new_num, mix_value, max_value) Then

                            Else
                                ShowMinMaxMsg(Language("PPE_Message3"), mix_value, max_value)
                                dg_table(row_num, col_num) = help_array(row_num, col_num)
                                Exit Sub
                            End If
                    End Select
            End Select

            ' Row 10 is recalculated for the edited column only, using the same formula as
            ' UpdateDataGridVer1.
            dg_table(10, col_num) = CInt(dg_table(3, col_num)) _
                - CInt(dg_table(9, col_num)) _
                - CInt(dg_table(8, col_num)) _
                - CInt(dg_table(7, col_num))

            ' Row 4 is skipped because its cells are blank, and CInt of an empty string would
            ' throw.
            For i = 0 To m_intTableTotalRows - 1

                If i <> 4 Then
                    dg_table(i, 3) = CInt(dg_table(i, 1)) + CInt(dg_table(i, 2))
                End If
            Next
            ' Recording the accepted value makes the next edit of this cell count only its own
            ' change against the totals.
            help_array(row_num, col_num) = dg_table(row_num, col_num)

        Catch ex As Exception

            MessageBox.Show(ex.Message, ("BirdInventory::ValueValidationVer1"))

        End Try

    End Sub

End Class
