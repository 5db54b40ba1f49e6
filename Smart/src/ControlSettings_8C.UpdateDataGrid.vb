' Builds the version-5 settings grid by appending rows for whichever fan, inlet, heater, relay,
' curtain, natural-ventilation and timer groups are selected by the analog output, relay, triac
' and natural flags. A single method reads those class fields and m_structSettings_8, and writes a
' header row followed by setting rows for each selected group. One shared counter serves both as
' the next row index and as the value stored in column 3. Along the way it rebuilds
' header_rows_list with header row indices and Decimal_rows with the rows it marks, both in grid
' order. Once every group is written, it stores the counter as m_intTableTotalRows and only then
' calls UpdateHelpArray with the finished grid.
Imports DalnoMex

Partial Public Class ControlSettings_8C
    Inherits SolnoLio.cSmartTable

#Region "Update Grids"

    ''' <summary>
    ''' Appends one grid row for each setting that applies to the installed outputs and relays,
    ''' grouped under header rows. Each setting row has four columns: 0 is the translated label, 1
    ''' is the value as shown, 2 is the field path as text, and 3 is the row's own index. The
    ''' counter starts at 0, and every write goes to the row whose index it holds. The grid is
    ''' therefore expected to have no rows on entry; otherwise the writes would not match the rows
    ''' being added.
    ''' </summary>
    Private Sub UpdateDataGridVer5(ByRef dg_table As DalnoMex.datagridTable)
        ' is_triac is set to True once and is not changed anywhere in this method. Only the two
        ' curtain sections read it, comparing m_boolIsTriac with it inside the Else branch of the
        ' m_boolIsTriac = False test, so that comparison is against True.
        Dim is_triac As Boolean = True


        ' line1_decimal is the index of the row just added. It must advance exactly once after
        ' each AddRow. One extra or missing advance shifts every later label, value and row number
        ' by one. At the end it equals the number of rows written, headers included.
        Dim line1_header As Integer = 0 : Dim line1_decimal As Integer = 0
        ' This is the next insert position in header_rows_list. It only grows, so header indices
        ' are stored in the order the headers appear in the grid.
        Dim sm_header_rows_list As Integer = 0
        Dim h_row_list_data As Integer = 0
        ' This is the next insert position in Decimal_rows. It is kept the same way, so decimal
        ' rows are listed in grid order.
        Dim decimalRowsList As Integer = 0

        ' Both lists are rebuilt on every call. Each insert uses a position that starts at 0 and
        ' grows by one, so after Clear every insert lands at the end of the list. Without Clear,
        ' the new indices would be inserted ahead of those left from the previous grid, and the
        ' two sets would be mixed.
        header_rows_list.Clear()
        ' When the method returns, Decimal_rows holds only these rows: the Diff, Band_Width and
        ' voltage rows of fan 1 and fan 2, the Band_Width and voltage rows of heater 1, and the
        ' T_Band row of the Natural group, in ascending order.
        Decimal_rows.Clear()

        ' The sections below run in a fixed order, and that order is the order of the groups in
        ' the grid: analog output 1, analog output 2, then relays 1, 2, 3, 4 and 6. Reordering
        ' them moves those groups and renumbers every row after them.
        With dg_table

            'Air Enterance
            Select Case m_int16Analogoutput1

                ' m_int16Analogoutput1 picks which of the fan 1, inlet and fan 2 groups appear.
                ' Values other than 0, 1 and 2 add nothing here.
                Case 0
                    ' In mode 0 without triac, this section adds no rows at all.
                    If m_boolIsTriac = True Then
                        ' With triac this block gives a header at row 0 and settings at rows 1 to
                        ' 6. Decimal_rows gets 1 and 2, and the counter ends at 7.
                        dg_table.AddRow()
                        ' The header index must be recorded before the .increase on the next line,
                        ' because after it the counter already points past the header.
                        header_rows_list.Insert(sm_header_rows_list.increase, line1_decimal)
                        ' Header rows get only a label. Columns 1 to 3 stay unset, and the row
                        ' index is recorded in header_rows_list instead.
                        .Item(line1_decimal.increase, 0) = Language("SM_Setting0")

                        ' The header write above already advanced the counter. So in mode 0 with
                        ' triac this AddRow creates row 1, and every write up to the next
                        ' .increase goes to that row.
                        dg_table.AddRow()
                        ' Column 0 receives whatever Language returns for the key. The key itself
                        ' is not stored, so column 2 is the only cell that says which setting a
                        ' row holds.
                        .Item(line1_decimal, 0) = Language("SM_Setting2")
                        ' Differences pass through DiffToView for display, while column 2 still
                        ' names the raw field.
                        .Item(line1_decimal, 1) = DiffToView(m_structSettings_8.Var_Fan1.Diff)
                        ' Column 2 names the same field that column 1 reads, as on every row here.
                        ' A new row must keep the two in step.
                        .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan1.Diff"
                        ' A decimal row is recorded before the last line of the block advances the
                        ' counter. Moved after it, this would mark the following row instead.
                        Decimal_rows.Insert(decimalRowsList.increase, line1_decimal)
                        ' Column 3 gets the row number, and the same statement advances the
                        ' counter. It must therefore stay the last write for each row.
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        ' Band_Width is row 2 here. It and Diff are the two decimal rows of this
                        ' group, so after this block Decimal_rows reads 1, 2.
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting3")
                        ' Band_Width is written as read, with no view conversion, even though it
                        ' is listed in Decimal_rows just below.
                        .Item(line1_decimal, 1) = m_structSettings_8.Var_Fan1.Band_Width
                        .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan1.Band_Width"
                        Decimal_rows.Insert(decimalRowsList.increase, line1_decimal)
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        ' This is row 3. MV_Off goes through DiffToView just like Diff one row
                        ' above, but unlike Diff it is not listed in Decimal_rows.
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting4")
                        ' MV_Off goes through DiffToView, here and in the Mv_Fan groups further
                        ' down.
                        .Item(line1_decimal, 1) = DiffToView(m_structSettings_8.Var_Fan1.MV_Off)
                        .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan1.MV_Off"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        ' min and max become rows 4 and 5. Both are shown as read, get no view
                        ' conversion and are not marked decimal.
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting5")
                        .Item(line1_decimal, 1) = m_structSettings_8.Var_Fan1.min
                        .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan1.min"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting6")
                        .Item(line1_decimal, 1) = m_structSettings_8.Var_Fan1.max
                        .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan1.max"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        ' MV_FromDay is row 6, and its .increase leaves the counter at 7.
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting77")
                        .Item(line1_decimal, 1) = m_structSettings_8.Var_Fan1.MV_FromDay
                        .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan1.MV_FromDay"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        If m_boolIsTriac = False Then
                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting78")
                            .Item(line1_decimal, 1) = m_structSettings_8.Var_Fan1.Volt_Min
                            .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan1.Volt_Min"
                            Decimal_rows.Insert(decimalRowsList.increase, line1_decimal)
                            .Item(line1_decimal, 3) = line1_decimal.increase

                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting79")
                            .Item(line1_decimal, 1) = m_structSettings_8.Var_Fan1.Volt_Max
                            .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan1.Volt_Max"
                            Decimal_rows.Insert(decimalRowsList.increase, line1_decimal)
                            .Item(line1_decimal, 3) = line1_decimal.increase
                        End If
                    End If
                ' In mode 1 the fan 1 group appears only with triac, and without voltage rows. The
                ' inlet group after it is added in both cases.
                Case 1

                    ' With triac, mode 1 builds the same six fan 1 settings as mode 0 with triac,
                    ' under the SM_Setting0 header at row 0. Without triac this block is skipped,
                    ' and the inlet group starts the grid.
                    If m_boolIsTriac = True Then
                        dg_table.AddRow()
                        ' This puts 0 into header_rows_list. The inlet header inserted further
                        ' down becomes its second entry, 7, so the list reads 0, 7.
                        header_rows_list.Insert(sm_header_rows_list.increase, line1_decimal)
                        .Item(line1_decimal.increase, 0) = Language("SM_Setting0")

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting2")
                        ' Decimal_rows gets 1 from this row and 2 from Band_Width. No other row in
                        ' mode 1 is recorded, because the inlet group marks none of its rows.
                        .Item(line1_decimal, 1) = DiffToView(m_structSettings_8.Var_Fan1.Diff)
                        .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan1.Diff"
                        Decimal_rows.Insert(decimalRowsList.increase, line1_decimal)
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting3")
                        .Item(line1_decimal, 1) = m_structSettings_8.Var_Fan1.Band_Width
                        .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan1.Band_Width"
                        Decimal_rows.Insert(decimalRowsList.increase, line1_decimal)
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        ' MV_Off at row 3 goes through DiffToView but stays out of Decimal_rows,
                        ' as it does in mode 0.
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting4")
                        .Item(line1_decimal, 1) = DiffToView(m_structSettings_8.Var_Fan1.MV_Off)
                        .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan1.MV_Off"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting5")
                        .Item(line1_decimal, 1) = m_structSettings_8.Var_Fan1.min
                        .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan1.min"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting6")
                        .Item(line1_decimal, 1) = m_structSettings_8.Var_Fan1.max
                        .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan1.max"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        ' MV_FromDay is row 6. After it the counter is 7, which is the index the
                        ' inlet header takes next.
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting77")
                        .Item(line1_decimal, 1) = m_structSettings_8.Var_Fan1.MV_FromDay
                        .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan1.MV_FromDay"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                    End If


                    ' The inlet group is added whatever m_boolIsTriac is. Without triac it is the
                    ' first group: header at row 0, settings at rows 1 to 5, counter ends at 6.
                    ' With triac the fan 1 group comes first, and this header lands at row 7.
                    dg_table.AddRow()
                    ' The inlet header takes the next free header_rows_list slot. That is slot 0
                    ' without triac, or slot 1 with triac because the fan 1 header was inserted
                    ' first.
                    header_rows_list.Insert(sm_header_rows_list.increase, line1_decimal)
                    .Item(line1_decimal.increase, 0) = Language("SM_Setting7")

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting8")
                    ' Inlet values are shown as read, with no view conversion.
                    .Item(line1_decimal, 1) = m_structSettings_8.Inlet.Min_Open
                    ' Column 2 again names the field that column 1 was read from. Here that is
                    ' Inlet.Min_Open, at row 1 without triac or row 8 with triac.
                    .Item(line1_decimal, 2) = "m_structSettings_8.Inlet.Min_Open"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    ' Max_Open follows at row 2 without triac, or at row 9 with triac.
                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting9")
                    .Item(line1_decimal, 1) = m_structSettings_8.Inlet.Max_Open
                    .Item(line1_decimal, 2) = "m_structSettings_8.Inlet.Max_Open"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    ' Fan2_Pos from the inlet struct has a row only in mode 1. Mode 2 shows the
                    ' Var_Fan2 group instead.
                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting10")
                    .Item(line1_decimal, 1) = m_structSettings_8.Inlet.Fan2_Pos
                    .Item(line1_decimal, 2) = "m_structSettings_8.Inlet.Fan2_Pos"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    ' The inlet voltage rows reuse the SM_Setting78 and SM_Setting79 keys of the
                    ' fan voltage rows. Unlike the fan rows, they are not added to Decimal_rows.
                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting78")
                    .Item(line1_decimal, 1) = m_structSettings_8.Inlet.Volt_Min
                    .Item(line1_decimal, 2) = "m_structSettings_8.Inlet.Volt_Min"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    ' Volt_Max is the last inlet row: row 5 without triac or row 12 with triac,
                    ' after which the counter reads 6 or 13.
                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting79")
                    .Item(line1_decimal, 1) = m_structSettings_8.Inlet.Volt_Max
                    .Item(line1_decimal, 2) = "m_structSettings_8.Inlet.Volt_Max"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                ' In mode 2 the fan 1 group always appears. Its voltage rows appear only without
                ' triac. The fan 2 group, voltage rows included, appears only with triac.
                Case 2
                    ' Unlike modes 0 and 1, the fan 1 header here does not depend on
                    ' m_boolIsTriac. Mode 2 therefore always starts the grid with the SM_Setting0
                    ' header at row 0.
                    dg_table.AddRow()
                    ' 0 becomes the first entry of header_rows_list. The fan 2 header, when it is
                    ' added, becomes the second.
                    header_rows_list.Insert(sm_header_rows_list.increase, line1_decimal)
                    .Item(line1_decimal.increase, 0) = Language("SM_Setting0")

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting2")
                    .Item(line1_decimal, 1) = DiffToView(m_structSettings_8.Var_Fan1.Diff)
                    .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan1.Diff"
                    ' Row 1 becomes the first Decimal_rows entry in mode 2, whatever the triac
                    ' setting.
                    Decimal_rows.Insert(decimalRowsList.increase, line1_decimal)
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting3")
                    .Item(line1_decimal, 1) = m_structSettings_8.Var_Fan1.Band_Width
                    .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan1.Band_Width"
                    ' Band_Width at row 2 is the second decimal entry.
                    Decimal_rows.Insert(decimalRowsList.increase, line1_decimal)
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting4")
                    ' MV_Off at row 3 is shown through DiffToView and is not marked decimal, as in
                    ' the other modes.
                    .Item(line1_decimal, 1) = DiffToView(m_structSettings_8.Var_Fan1.MV_Off)
                    .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan1.MV_Off"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting5")
                    .Item(line1_decimal, 1) = m_structSettings_8.Var_Fan1.min
                    .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan1.min"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting6")
                    .Item(line1_decimal, 1) = m_structSettings_8.Var_Fan1.max
                    .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan1.max"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    ' MV_FromDay is row 6 in both triac cases. Only what comes after it depends on
                    ' m_boolIsTriac.
                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting77")
                    .Item(line1_decimal, 1) = m_structSettings_8.Var_Fan1.MV_FromDay
                    .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan1.MV_FromDay"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    ' Fan 1 voltage limits are shown here only when the output is not triac, and
                    ' both go into Decimal_rows.
                    If m_boolIsTriac = False Then
                        ' Without triac these rows are 7 and 8. Decimal_rows then reads 1, 2, 7,
                        ' 8, and the counter ends at 9 if nothing else is added.
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting78")
                        .Item(line1_decimal, 1) = m_structSettings_8.Var_Fan1.Volt_Min
                        .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan1.Volt_Min"
                        ' This is recorded before the .increase below, so the value stored is 7,
                        ' the row just added.
                        Decimal_rows.Insert(decimalRowsList.increase, line1_decimal)
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting79")
                        .Item(line1_decimal, 1) = m_structSettings_8.Var_Fan1.Volt_Max
                        .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan1.Volt_Max"
                        Decimal_rows.Insert(decimalRowsList.increase, line1_decimal)
                        .Item(line1_decimal, 3) = line1_decimal.increase
                    End If

                    ' Fan 2 has its own header, and its rows read Var_Fan2 in the same order as
                    ' fan 1. Example for mode 2 with triac: fan 1 header at row 0 with settings at
                    ' 1 to 6, then fan 2 header at 7 with settings at 8 to 15. Decimal_rows gets
                    ' 1, 2, 8, 9, 14 and 15, and the counter ends at 16.
                    If m_boolIsTriac = True Then
                        ' With triac the counter is 7 here, because the fan 1 voltage rows were
                        ' skipped. The fan 2 header takes row 7, and header_rows_list then reads
                        ' 0, 7.
                        dg_table.AddRow()
                        header_rows_list.Insert(sm_header_rows_list.increase, line1_decimal)
                        .Item(line1_decimal.increase, 0) = Language("SM_Setting1")

                        ' The labels repeat the fan 1 keys from SM_Setting2 to SM_Setting79. Only
                        ' the header text and the column-2 path tell the two fan groups apart.
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting2")
                        .Item(line1_decimal, 1) = DiffToView(m_structSettings_8.Var_Fan2.Diff)
                        .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan2.Diff"
                        ' Fan 2's Diff lands at row 8 and becomes the third Decimal_rows entry.
                        ' Band_Width at row 9 becomes the fourth.
                        Decimal_rows.Insert(decimalRowsList.increase, line1_decimal)
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting3")
                        .Item(line1_decimal, 1) = m_structSettings_8.Var_Fan2.Band_Width
                        .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan2.Band_Width"
                        Decimal_rows.Insert(decimalRowsList.increase, line1_decimal)
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting4")
                        ' MV_Off at row 10 follows the fan 1 pattern: DiffToView for display and
                        ' no decimal entry. min, max and MV_FromDay then take rows 11 to 13.
                        .Item(line1_decimal, 1) = DiffToView(m_structSettings_8.Var_Fan2.MV_Off)
                        .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan2.MV_Off"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting5")
                        .Item(line1_decimal, 1) = m_structSettings_8.Var_Fan2.min
                        .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan2.min"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting6")
                        .Item(line1_decimal, 1) = m_structSettings_8.Var_Fan2.max
                        .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan2.max"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting77")
                        .Item(line1_decimal, 1) = m_structSettings_8.Var_Fan2.MV_FromDay
                        .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan2.MV_FromDay"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        ' Fan 2 shows its voltage limits as rows 14 and 15 whenever this block
                        ' runs. The fan 1 voltage rows were left out, because this block needs
                        ' triac.
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting78")
                        .Item(line1_decimal, 1) = m_structSettings_8.Var_Fan2.Volt_Min
                        .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan2.Volt_Min"
                        Decimal_rows.Insert(decimalRowsList.increase, line1_decimal)
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting79")
                        .Item(line1_decimal, 1) = m_structSettings_8.Var_Fan2.Volt_Max
                        .Item(line1_decimal, 2) = "m_structSettings_8.Var_Fan2.Volt_Max"
                        ' Row 15 becomes the last Decimal_rows entry of the fan groups, and the
                        ' counter then reads 16.
                        Decimal_rows.Insert(decimalRowsList.increase, line1_decimal)
                        .Item(line1_decimal, 3) = line1_decimal.increase
                    End If
            End Select

            ' Only value 1 adds rows here: the heater 1 group. Any other value leaves the counter
            ' where it was.
            Select Case m_int16Analogoutput2
                ' Heater 1 adds nine rows when a sensor row is added and eight otherwise. After
                ' mode 2 with triac, its header sits at row 16 and the counter ends at 25 or 24.
                Case 1
                    dg_table.AddRow()
                    ' The header slot depends on the earlier sections. It is 0 if the fan section
                    ' added no header, 1 after a single header, and 2 after mode 1 or mode 2 with
                    ' triac.
                    header_rows_list.Insert(sm_header_rows_list.increase, line1_decimal)
                    .Item(line1_decimal.increase, 0) = Language("SM_Setting11")

                    ' Of the heater 1 rows, only Band_Width and the two voltage limits go into
                    ' Decimal_rows. Diff_On and Diff_Off go through DiffToView instead.
                    dg_table.AddRow()
                    ' In the mode 2 triac example this Diff_On row is 17 and Diff_Off is 18. Both
                    ' go through DiffToView, and neither is decimal.
                    .Item(line1_decimal, 0) = Language("SM_Setting12")
                    .Item(line1_decimal, 1) = DiffToView(m_structSettings_8.VAR_HEAT1.Diff_On)
                    .Item(line1_decimal, 2) = "m_structSettings_8.VAR_HEAT1.Diff_On"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting13")
                    .Item(line1_decimal, 1) = DiffToView(m_structSettings_8.VAR_HEAT1.Diff_Off)
                    .Item(line1_decimal, 2) = "m_structSettings_8.VAR_HEAT1.Diff_Off"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting14")
                    .Item(line1_decimal, 1) = m_structSettings_8.VAR_HEAT1.Band_Width
                    .Item(line1_decimal, 2) = "m_structSettings_8.VAR_HEAT1.Band_Width"
                    ' In the same example Band_Width is row 19. It becomes the seventh
                    ' Decimal_rows entry, after 1, 2, 8, 9, 14 and 15.
                    Decimal_rows.Insert(decimalRowsList.increase, line1_decimal)
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    ' min and max, rows 20 and 21 in that example, are shown as read and are not
                    ' marked decimal.
                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting15")
                    .Item(line1_decimal, 1) = m_structSettings_8.VAR_HEAT1.min
                    .Item(line1_decimal, 2) = "m_structSettings_8.VAR_HEAT1.min"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting16")
                    .Item(line1_decimal, 1) = m_structSettings_8.VAR_HEAT1.max
                    .Item(line1_decimal, 2) = "m_structSettings_8.VAR_HEAT1.max"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    ' The label of the sensor row follows m_enumSmartTemp3Function, but both
                    ' labels bind to the same Sensor field. For any value other than 0 or 1 the
                    ' sensor row is left out, and the counter is not advanced for it.
                    Select Case m_enumSmartTemp3Function
                        ' Case 0 uses the SM_Setting80 key, which the floor heat sensor row also
                        ' uses for this value. The row lands at 22 in the example, which pushes
                        ' the voltage rows to 23 and 24.
                        Case 0 'inlet 1
                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting80")
                            .Item(line1_decimal, 1) = m_structSettings_8.VAR_HEAT1.Sensor
                            .Item(line1_decimal, 2) = "m_structSettings_8.VAR_HEAT1.Sensor"
                            .Item(line1_decimal, 3) = line1_decimal.increase
                        ' Case 1 uses SM_Setting17, while the floor heat section uses SM_Setting21
                        ' for the same value.
                        Case 1 ' floor
                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting17")
                            .Item(line1_decimal, 1) = m_structSettings_8.VAR_HEAT1.Sensor
                            .Item(line1_decimal, 2) = "m_structSettings_8.VAR_HEAT1.Sensor"
                            .Item(line1_decimal, 3) = line1_decimal.increase
                    End Select

                    ' The voltage rows come after the optional sensor row, so their indices depend
                    ' on whether that row was added.
                    dg_table.AddRow()
                    ' Volt_Min is recorded in Decimal_rows at 23 when the sensor row was added, or
                    ' at 22 when it was not. Volt_Max follows one row later.
                    .Item(line1_decimal, 0) = Language("SM_Setting78")
                    .Item(line1_decimal, 1) = m_structSettings_8.VAR_HEAT1.Volt_Min
                    .Item(line1_decimal, 2) = "m_structSettings_8.VAR_HEAT1.Volt_Min"
                    Decimal_rows.Insert(decimalRowsList.increase, line1_decimal)
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting79")
                    .Item(line1_decimal, 1) = m_structSettings_8.VAR_HEAT1.Volt_Max
                    .Item(line1_decimal, 2) = "m_structSettings_8.VAR_HEAT1.Volt_Max"
                    Decimal_rows.Insert(decimalRowsList.increase, line1_decimal)
                    .Item(line1_decimal, 3) = line1_decimal.increase

            End Select

            ' Value 1 of m_byteSmartRelay1 adds floor heating, and value 2 adds the Mv_Fan1 group.
            ' Value 2 also adds a Min_Vent_Pos6 row to each curtain section further down.
            Select Case m_byteSmartRelay1
                ' Floor heat adds a header and two temperatures, plus a sensor row when
                ' m_enumSmartTemp3Function is 0 or 1. None of its rows is marked decimal.
                Case 1
                    dg_table.AddRow()
                    header_rows_list.Insert(sm_header_rows_list.increase, line1_decimal)
                    ' Example: after mode 2 with triac and no heater 1 group, the counter is 16.
                    ' This header is then row 16, and Temp_On and Temp_Off are rows 17 and 18.
                    .Item(line1_decimal.increase, 0) = Language("SM_Setting18")

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting19")
                    ' Temperatures go through TempToView with the same False argument on every row
                    ' in this method. Column 2 keeps the raw field.
                    .Item(line1_decimal, 1) = TempToView(m_structSettings_8.Floor_Heat.Temp_On, False)
                    .Item(line1_decimal, 2) = "m_structSettings_8.Floor_Heat.Temp_On"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting20")
                    .Item(line1_decimal, 1) = TempToView(m_structSettings_8.Floor_Heat.Temp_Off, False)
                    .Item(line1_decimal, 2) = "m_structSettings_8.Floor_Heat.Temp_Off"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    ' The same sensor rule applies as for heater 1: label chosen by
                    ' m_enumSmartTemp3Function, same field either way, and no row for other
                    ' values.
                    Select Case m_enumSmartTemp3Function
                        ' Case 0 shares the SM_Setting80 key with heater 1's sensor row. In the
                        ' example above the sensor row would be 19, leaving the counter at 20.
                        Case 0 'inlet 1
                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting80")
                            .Item(line1_decimal, 1) = m_structSettings_8.Floor_Heat.Sensor
                            .Item(line1_decimal, 2) = "m_structSettings_8.Floor_Heat.Sensor"
                            .Item(line1_decimal, 3) = line1_decimal.increase
                        ' Case 1 uses SM_Setting21 rather than heater 1's SM_Setting17, though
                        ' both rows show a Sensor field.
                        Case 1 ' floor
                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting21")
                            .Item(line1_decimal, 1) = m_structSettings_8.Floor_Heat.Sensor
                            .Item(line1_decimal, 2) = "m_structSettings_8.Floor_Heat.Sensor"
                            .Item(line1_decimal, 3) = line1_decimal.increase
                    End Select
                ' The Mv_Fan1 rows show the two temperatures through TempToView, MV_Off through
                ' DiffToView and MV_FromDay as read. None are decimal.
                Case 2
                    ' The Mv_Fan1 group is a header and four rows, five in all. Its fields are
                    ' separate from the Var_Fan1 MV_Off and MV_FromDay that the fan 1 group shows.
                    dg_table.AddRow()
                    header_rows_list.Insert(sm_header_rows_list.increase, line1_decimal)
                    .Item(line1_decimal.increase, 0) = Language("SM_Setting22")

                    dg_table.AddRow()
                    ' SM_Setting24, SM_Setting25 and SM_Setting26 are shared with the Mv_Fan2
                    ' group. Only the header key, SM_Setting22 here, differs.
                    .Item(line1_decimal, 0) = Language("SM_Setting24")
                    .Item(line1_decimal, 1) = TempToView(m_structSettings_8.Mv_Fan1.temp1, False)
                    .Item(line1_decimal, 2) = "m_structSettings_8.Mv_Fan1.temp1"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting25")
                    .Item(line1_decimal, 1) = TempToView(m_structSettings_8.Mv_Fan1.temp2, False)
                    .Item(line1_decimal, 2) = "m_structSettings_8.Mv_Fan1.temp2"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting26")
                    .Item(line1_decimal, 1) = DiffToView(m_structSettings_8.Mv_Fan1.MV_Off)
                    .Item(line1_decimal, 2) = "m_structSettings_8.Mv_Fan1.MV_Off"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    ' MV_FromDay reuses the SM_Setting77 key of the fan groups and, as there, is
                    ' written without any view conversion.
                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting77")
                    .Item(line1_decimal, 1) = m_structSettings_8.Mv_Fan1.MV_FromDay
                    .Item(line1_decimal, 2) = "m_structSettings_8.Mv_Fan1.MV_FromDay"
                    .Item(line1_decimal, 3) = line1_decimal.increase


            End Select

            ' Value 1 of m_byteSmartRelay2 adds room heating, 2 adds the Mv_Fan2 group, and 3 adds
            ' user timer 1. Value 2 also adds a Min_Vent_Pos7 row to each curtain section.
            Select Case m_byteSmartRelay2
                ' Room heat adds only a header and two temperatures, three rows in all. Unlike
                ' floor heat, it has no sensor row.
                Case 1
                    dg_table.AddRow()
                    header_rows_list.Insert(sm_header_rows_list.increase, line1_decimal)
                    .Item(line1_decimal.increase, 0) = Language("SM_Setting34")

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting35")
                    ' Temp_On comes before Temp_Off, the same order in which CopyDataVer5 converts
                    ' the pair.
                    .Item(line1_decimal, 1) = TempToView(m_structSettings_8.Room_Heat.Temp_On, False)
                    .Item(line1_decimal, 2) = "m_structSettings_8.Room_Heat.Temp_On"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting36")
                    .Item(line1_decimal, 1) = TempToView(m_structSettings_8.Room_Heat.Temp_Off, False)
                    .Item(line1_decimal, 2) = "m_structSettings_8.Room_Heat.Temp_Off"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                ' The Mv_Fan2 rows use the same labels and conversions as Mv_Fan1 under relay 1,
                ' reading Mv_Fan2.
                Case 2
                    ' SM_Setting23 is the only label that sets this group apart from Mv_Fan1. With
                    ' relays 1 and 2 both set to 2, the Mv_Fan1 header is at H and this one at
                    ' H+5.
                    dg_table.AddRow()
                    header_rows_list.Insert(sm_header_rows_list.increase, line1_decimal)
                    .Item(line1_decimal.increase, 0) = Language("SM_Setting23")

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting24")
                    .Item(line1_decimal, 1) = TempToView(m_structSettings_8.Mv_Fan2.temp1, False)
                    .Item(line1_decimal, 2) = "m_structSettings_8.Mv_Fan2.temp1"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting25")
                    .Item(line1_decimal, 1) = TempToView(m_structSettings_8.Mv_Fan2.temp2, False)
                    .Item(line1_decimal, 2) = "m_structSettings_8.Mv_Fan2.temp2"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting26")
                    .Item(line1_decimal, 1) = DiffToView(m_structSettings_8.Mv_Fan2.MV_Off)
                    .Item(line1_decimal, 2) = "m_structSettings_8.Mv_Fan2.MV_Off"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting77")
                    .Item(line1_decimal, 1) = m_structSettings_8.Mv_Fan2.MV_FromDay
                    .Item(line1_decimal, 2) = "m_structSettings_8.Mv_Fan2.MV_FromDay"
                    .Item(line1_decimal, 3) = line1_decimal.increase


                ' The timer start and end pass through FromNumToTime, while Onn and Off are shown
                ' as read. User timers 2 and 3 under relay 6 follow the same four-row layout.
                Case 3
                    ' User timer 1 is the only timer reached through relay 2. Its SM_Setting37
                    ' header and four rows make five rows in all.
                    dg_table.AddRow()
                    header_rows_list.Insert(sm_header_rows_list.increase, line1_decimal)
                    .Item(line1_decimal.increase, 0) = Language("SM_Setting37")

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting40")
                    .Item(line1_decimal, 1) = FromNumToTime(m_structSettings_8.User_Timer1.TTime1)
                    .Item(line1_decimal, 2) = "m_structSettings_8.User_Timer1.TTime1"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting41")
                    .Item(line1_decimal, 1) = FromNumToTime(m_structSettings_8.User_Timer1.TTime2)
                    .Item(line1_decimal, 2) = "m_structSettings_8.User_Timer1.TTime2"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting42")
                    ' Onn and Off are written as read, with no conversion, unlike the two times
                    ' above them.
                    .Item(line1_decimal, 1) = m_structSettings_8.User_Timer1.Onn
                    .Item(line1_decimal, 2) = "m_structSettings_8.User_Timer1.Onn"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting43")
                    .Item(line1_decimal, 1) = m_structSettings_8.User_Timer1.Off
                    .Item(line1_decimal, 2) = "m_structSettings_8.User_Timer1.Off"
                    .Item(line1_decimal, 3) = line1_decimal.increase

            End Select

            ' Value 1 of m_byteSmartRelay3 adds cooling, and 2 adds On_Off_Fan3. Value 2 also adds
            ' a Min_Vent_Pos10 row to each curtain section.
            Select Case m_byteSmartRelay3
                ' Cooling adds a header and five rows. The grid puts the two temperatures first,
                ' then To_Hum, On_Sec and Off_Sec. CopyDataVer5 uses a different order, with
                ' To_Hum first.
                Case 1
                    dg_table.AddRow()
                    header_rows_list.Insert(sm_header_rows_list.increase, line1_decimal)
                    .Item(line1_decimal.increase, 0) = Language("SM_Setting59")

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting60")
                    .Item(line1_decimal, 1) = TempToView(m_structSettings_8.COOLING.Temp_On, False)
                    .Item(line1_decimal, 2) = "m_structSettings_8.COOLING.Temp_On"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting61")
                    .Item(line1_decimal, 1) = TempToView(m_structSettings_8.COOLING.Temp_Off, False)
                    .Item(line1_decimal, 2) = "m_structSettings_8.COOLING.Temp_Off"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    ' Apart from the two temperatures, the cooling values are shown as read.
                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting62")
                    .Item(line1_decimal, 1) = m_structSettings_8.COOLING.To_Hum
                    .Item(line1_decimal, 2) = "m_structSettings_8.COOLING.To_Hum"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    ' With the cooling header at H, To_Hum is H+3, On_Sec is H+4 and Off_Sec is
                    ' H+5, the last row of the group.
                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting63")
                    .Item(line1_decimal, 1) = m_structSettings_8.COOLING.On_Sec
                    .Item(line1_decimal, 2) = "m_structSettings_8.COOLING.On_Sec"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting64")
                    .Item(line1_decimal, 1) = m_structSettings_8.COOLING.Off_Sec
                    .Item(line1_decimal, 2) = "m_structSettings_8.COOLING.Off_Sec"
                    .Item(line1_decimal, 3) = line1_decimal.increase
                ' On/off fan 3 is a single header with two temperature rows. Relay 3 set to 2 is
                ' also the value the curtain sections test before adding their Min_Vent_Pos10 row.
                Case 2
                    dg_table.AddRow()
                    header_rows_list.Insert(sm_header_rows_list.increase, line1_decimal)
                    .Item(line1_decimal.increase, 0) = Language("SM_Setting29")

                    ' SM_Setting32 and SM_Setting33 label the temperatures of every on/off fan
                    ' group. Only the header key, SM_Setting29 here, differs.
                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting32")
                    .Item(line1_decimal, 1) = TempToView(m_structSettings_8.On_Off_Fan3.Temp_On, False)
                    .Item(line1_decimal, 2) = "m_structSettings_8.On_Off_Fan3.Temp_On"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting33")
                    .Item(line1_decimal, 1) = TempToView(m_structSettings_8.On_Off_Fan3.Temp_Off, False)
                    .Item(line1_decimal, 2) = "m_structSettings_8.On_Off_Fan3.Temp_Off"
                    .Item(line1_decimal, 3) = line1_decimal.increase
            End Select

            ' Value 1 of m_byteSmartRelay4 adds curtain set 1 and, when natural ventilation is
            ' allowed, the Natural group. Value 2 adds the On_Off_Fan4 and On_Off_Fan5 groups.
            Select Case m_byteSmartRelay4
                ' Curtain set 1 always adds its header and the Min_Vent_Pos1 row. The rest depends
                ' on triac, m_int16Analogoutput1, the other relays and m_byteAllowNatural, giving
                ' anywhere from 2 to 34 rows.
                Case 1
                    dg_table.AddRow()
                    header_rows_list.Insert(sm_header_rows_list.increase, line1_decimal)
                    ' The curtain header is the only curtain entry in header_rows_list. Every row
                    ' that follows, up to the Natural header, falls under it.
                    .Item(line1_decimal.increase, 0) = Language("SM_Setting44")

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting46")
                    .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set1.Min_Vent_Pos1
                    .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set1.Min_Vent_Pos1"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    ' Min_Vent_Pos4 and Pos5 are shown only when m_int16Analogoutput1 is 2, the
                    ' mode that also builds the fan 2 group. With triac, Pos2 and Pos3 are added
                    ' before them.
                    If m_boolIsTriac = False Then
                        ' Without triac, only Pos4 and Pos5 can appear, and only in mode 2. Pos2
                        ' and Pos3 are shown only in the triac branch below.
                        If m_int16Analogoutput1 = 2 Then
                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting83")
                            .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set1.Min_Vent_Pos4
                            .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set1.Min_Vent_Pos4"
                            .Item(line1_decimal, 3) = line1_decimal.increase

                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting84")
                            .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set1.Min_Vent_Pos5
                            .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set1.Min_Vent_Pos5"
                            .Item(line1_decimal, 3) = line1_decimal.increase
                        End If
                    Else
                        ' is_triac is True, and this Else branch runs only when m_boolIsTriac was
                        ' not False.
                        If m_boolIsTriac = is_triac Then

                            ' With triac, Pos2 and Pos3 always follow Pos1, so this branch adds
                            ' two rows, or four when m_int16Analogoutput1 is 2. Example: a curtain
                            ' header at H gives Pos1 at H+1, Pos2 and Pos3 at H+2 and H+3, and
                            ' Pos4 and Pos5 at H+4 and H+5.
                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting81")
                            .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set1.Min_Vent_Pos2
                            .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set1.Min_Vent_Pos2"
                            .Item(line1_decimal, 3) = line1_decimal.increase

                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting82")
                            .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set1.Min_Vent_Pos3
                            .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set1.Min_Vent_Pos3"
                            .Item(line1_decimal, 3) = line1_decimal.increase

                            If m_int16Analogoutput1 = 2 Then
                                dg_table.AddRow()
                                .Item(line1_decimal, 0) = Language("SM_Setting83")
                                .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set1.Min_Vent_Pos4
                                .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set1.Min_Vent_Pos4"
                                .Item(line1_decimal, 3) = line1_decimal.increase

                                dg_table.AddRow()
                                .Item(line1_decimal, 0) = Language("SM_Setting84")
                                .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set1.Min_Vent_Pos5
                                .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set1.Min_Vent_Pos5"
                                .Item(line1_decimal, 3) = line1_decimal.increase
                            End If
                        End If
                    End If
                    ' Each other relay set to 2 adds fan groups, and this curtain gets as many
                    ' minimum-vent rows as groups. That is one row each for relays 1, 2 and 3, and
                    ' two for relay 6.
                    If m_byteSmartRelay1 = 2 Then
                        ' Min_Vent_Pos6 goes with relay 1 set to 2, the value that builds the
                        ' Mv_Fan1 group, and carries the SM_Setting_Fan2 label.
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting_Fan2")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set1.Min_Vent_Pos6
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set1.Min_Vent_Pos6"
                        .Item(line1_decimal, 3) = line1_decimal.increase
                    End If

                    ' Min_Vent_Pos7 goes with relay 2 set to 2, the value that builds the Mv_Fan2
                    ' group.
                    If m_byteSmartRelay2 = 2 Then
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting_Fan3")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set1.Min_Vent_Pos7
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set1.Min_Vent_Pos7"
                        .Item(line1_decimal, 3) = line1_decimal.increase
                    End If

                    ' There are two rows here because relay 6 value 2 adds both the On_Off_Fan1
                    ' and On_Off_Fan2 groups.
                    If m_byteSmartRelay6 = 2 Then
                        ' Pos8 and Pos9 follow the order of the two groups relay 6 builds, with
                        ' On_Off_Fan1 before On_Off_Fan2.
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting_Fan4")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set1.Min_Vent_Pos8
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set1.Min_Vent_Pos8"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting_Fan5")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set1.Min_Vent_Pos9
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set1.Min_Vent_Pos9"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                    End If

                    ' Relay 3 is tested after relay 6 here. Pos10 therefore comes after Pos8 and
                    ' Pos9, even though the On_Off_Fan3 group is built before the relay 6 groups.
                    If m_byteSmartRelay3 = 2 Then
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting_Fan6")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set1.Min_Vent_Pos10
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set1.Min_Vent_Pos10"
                        .Item(line1_decimal, 3) = line1_decimal.increase
                    End If

                    ' The natural-ventilation rows, including the Natural group with its own
                    ' header, appear only when m_byteAllowNatural is 1.
                    If m_byteAllowNatural = 1 Then
                        ' These eleven curtain rows follow the minimum-vent rows and add no entry
                        ' to header_rows_list, so they stay under the curtain header.
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting48")
                        ' Diff1 and Diff2 are the only curtain values passed through DiffToView.
                        ' The rest are written as read, and no curtain row is marked decimal.
                        .Item(line1_decimal, 1) = DiffToView(m_structSettings_8.Curtain_Set1.Diff1)
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set1.Diff1"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting49")
                        .Item(line1_decimal, 1) = DiffToView(m_structSettings_8.Curtain_Set1.Diff2)
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set1.Diff2"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        ' Active_Fan, which CopyDataVer5 converts for both curtain sets, has no
                        ' row in either curtain section of the grid.
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting50")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set1.delay
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set1.delay"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting51")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set1.Oopen1
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set1.Oopen1"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting52")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set1.Oopen2
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set1.Oopen2"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting53")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set1.Step_Size
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set1.Step_Size"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting54")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set1.Wind_Dir1
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set1.Wind_Dir1"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting55")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set1.Wind_Dir2
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set1.Wind_Dir2"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        ' Wind_Speed is shown before the two Max_Open_W_Speed rows. CopyDataVer5
                        ' converts it last in the block, after Diff2.
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting56")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set1.Wind_Speed
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set1.Wind_Speed"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting57")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set1.Max_Open_W_Speed1
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set1.Max_Open_W_Speed1"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting58")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set1.Max_Open_W_Speed2
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set1.Max_Open_W_Speed2"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        'natural
                        dg_table.AddRow()
                        ' The Natural group reads m_structSettings_8.Natural, which both curtain
                        ' sections share. It is added here for curtain set 1. The curtain set 2
                        ' section skips it when relay 4 is 1, so it appears once.
                        header_rows_list.Insert(sm_header_rows_list.increase, line1_decimal)
                        ' Example without extra minimum-vent rows: the curtain header is at H,
                        ' Pos1 at H+1 and the eleven curtain rows at H+2 to H+12. This header is
                        ' then H+13, and the Natural settings run from H+14 to H+24.
                        .Item(line1_decimal.increase, 0) = Language("SM_Setting65")

                        ' The eleven Natural rows follow a different order from CopyDataVer5.
                        ' T_Band is shown after the four temperatures rather than between the
                        ' times and the temperatures.
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting66")
                        .Item(line1_decimal, 1) = m_structSettings_8.Natural.DDay1
                        .Item(line1_decimal, 2) = "m_structSettings_8.Natural.DDay1"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting67")
                        .Item(line1_decimal, 1) = m_structSettings_8.Natural.DDay2
                        .Item(line1_decimal, 2) = "m_structSettings_8.Natural.DDay2"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        ' TTime1 and TTime2 are shown through FromNumToTime, the same conversion
                        ' the user timer times use.
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting68")
                        .Item(line1_decimal, 1) = FromNumToTime(m_structSettings_8.Natural.TTime1)
                        .Item(line1_decimal, 2) = "m_structSettings_8.Natural.TTime1"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting69")
                        .Item(line1_decimal, 1) = FromNumToTime(m_structSettings_8.Natural.TTime2)
                        .Item(line1_decimal, 2) = "m_structSettings_8.Natural.TTime2"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        ' The two inside and the two outside temperatures all go through
                        ' TempToView with False.
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting70")
                        .Item(line1_decimal, 1) = TempToView(m_structSettings_8.Natural.temp1, False)
                        .Item(line1_decimal, 2) = "m_structSettings_8.Natural.temp1"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting71")
                        .Item(line1_decimal, 1) = TempToView(m_structSettings_8.Natural.temp2, False)
                        .Item(line1_decimal, 2) = "m_structSettings_8.Natural.temp2"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting72")
                        .Item(line1_decimal, 1) = TempToView(m_structSettings_8.Natural.Out_Temp1, False)
                        .Item(line1_decimal, 2) = "m_structSettings_8.Natural.Out_Temp1"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting73")
                        .Item(line1_decimal, 1) = TempToView(m_structSettings_8.Natural.Out_Temp2, False)
                        .Item(line1_decimal, 2) = "m_structSettings_8.Natural.Out_Temp2"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        ' T_Band is written as read, even though it is marked decimal just below.
                        ' In the example it is row H+22.
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting74")
                        .Item(line1_decimal, 1) = m_structSettings_8.Natural.T_Band
                        .Item(line1_decimal, 2) = "m_structSettings_8.Natural.T_Band"
                        ' T_Band is the only row of the Natural group recorded in Decimal_rows.
                        Decimal_rows.Insert(decimalRowsList.increase, line1_decimal)
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        ' Wind1 and Wind2 close the group as rows H+23 and H+24, both shown as
                        ' read.
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting75")
                        .Item(line1_decimal, 1) = m_structSettings_8.Natural.Wind1
                        .Item(line1_decimal, 2) = "m_structSettings_8.Natural.Wind1"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting76")
                        .Item(line1_decimal, 1) = m_structSettings_8.Natural.Wind2
                        .Item(line1_decimal, 2) = "m_structSettings_8.Natural.Wind2"
                        .Item(line1_decimal, 3) = line1_decimal.increase
                    End If
                ' Value 2 gives two headers, one each for On_Off_Fan4 and On_Off_Fan5, each with
                ' an on and an off temperature. Curtain set 2 adds Min_Vent_Pos11 and Pos12 for
                ' them.
                Case 2
                    ' Relay 4 set to 2 adds six rows: two headers, each followed by two
                    ' temperatures. No curtain set 1 rows are added in this case.
                    dg_table.AddRow()
                    header_rows_list.Insert(sm_header_rows_list.increase, line1_decimal)
                    .Item(line1_decimal.increase, 0) = Language("SM_Setting30")

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting32")
                    .Item(line1_decimal, 1) = TempToView(m_structSettings_8.On_Off_Fan4.Temp_On, False)
                    .Item(line1_decimal, 2) = "m_structSettings_8.On_Off_Fan4.Temp_On"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting33")
                    .Item(line1_decimal, 1) = TempToView(m_structSettings_8.On_Off_Fan4.Temp_Off, False)
                    .Item(line1_decimal, 2) = "m_structSettings_8.On_Off_Fan4.Temp_Off"
                    .Item(line1_decimal, 3) = line1_decimal.increase


                    ' The second header follows directly. If the On_Off_Fan4 header is row H, this
                    ' one is H+3, and header_rows_list gains two entries from this case.
                    dg_table.AddRow()
                    header_rows_list.Insert(sm_header_rows_list.increase, line1_decimal)
                    .Item(line1_decimal.increase, 0) = Language("SM_Setting31")

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting32")
                    .Item(line1_decimal, 1) = TempToView(m_structSettings_8.On_Off_Fan5.Temp_On, False)
                    .Item(line1_decimal, 2) = "m_structSettings_8.On_Off_Fan5.Temp_On"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting33")
                    .Item(line1_decimal, 1) = TempToView(m_structSettings_8.On_Off_Fan5.Temp_Off, False)
                    .Item(line1_decimal, 2) = "m_structSettings_8.On_Off_Fan5.Temp_Off"
                    .Item(line1_decimal, 3) = line1_decimal.increase

            End Select

            ' Value 1 of m_byteSmartRelay6 adds curtain set 2, value 2 adds the On_Off_Fan1 and
            ' On_Off_Fan2 groups, and value 3 adds user timers 2 and 3.
            Select Case m_byteSmartRelay6
                ' Curtain set 2 is built like set 1, but its minimum-vent rows cover Pos6, Pos7,
                ' Pos10, Pos11 and Pos12, not Pos8 and Pos9. It shows the Natural group only when
                ' relay 4 is not 1. It also spans 2 to 34 rows.
                Case 1
                    dg_table.AddRow()
                    header_rows_list.Insert(sm_header_rows_list.increase, line1_decimal)
                    .Item(line1_decimal.increase, 0) = Language("SM_Setting45")

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting46")
                    .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set2.Min_Vent_Pos1
                    .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set2.Min_Vent_Pos1"
                    .Item(line1_decimal, 3) = line1_decimal.increase
                    ' These rows mirror curtain set 1 under relay 4 but read Curtain_Set2.
                    If m_boolIsTriac = False Then
                        ' Without triac, Pos4 and Pos5 appear only in mode 2, as in curtain set 1.
                        If m_int16Analogoutput1 = 2 Then
                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting83")
                            .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set2.Min_Vent_Pos4
                            .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set2.Min_Vent_Pos4"
                            .Item(line1_decimal, 3) = line1_decimal.increase

                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting84")
                            .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set2.Min_Vent_Pos5
                            .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set2.Min_Vent_Pos5"
                            .Item(line1_decimal, 3) = line1_decimal.increase
                        End If
                    Else
                        If m_boolIsTriac = is_triac Then

                            ' With triac, Pos2 and Pos3 follow Pos1, and Pos4 and Pos5 come after
                            ' them only in mode 2, so this adds two or four rows.
                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting81")
                            .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set2.Min_Vent_Pos2
                            .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set2.Min_Vent_Pos2"
                            .Item(line1_decimal, 3) = line1_decimal.increase

                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting82")
                            .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set2.Min_Vent_Pos3
                            .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set2.Min_Vent_Pos3"
                            .Item(line1_decimal, 3) = line1_decimal.increase

                            If m_int16Analogoutput1 = 2 Then
                                dg_table.AddRow()
                                .Item(line1_decimal, 0) = Language("SM_Setting83")
                                .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set2.Min_Vent_Pos4
                                .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set2.Min_Vent_Pos4"
                                .Item(line1_decimal, 3) = line1_decimal.increase

                                dg_table.AddRow()
                                .Item(line1_decimal, 0) = Language("SM_Setting84")
                                .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set2.Min_Vent_Pos5
                                .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set2.Min_Vent_Pos5"
                                .Item(line1_decimal, 3) = line1_decimal.increase
                            End If
                        End If
                    End If


                    ' Curtain set 2 looks at relays 1, 2, 3 and 4 for fan groups. It does not look
                    ' at relay 6, which is the relay that drives this curtain.
                    If m_byteSmartRelay1 = 2 Then
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting_Fan2")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set2.Min_Vent_Pos6
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set2.Min_Vent_Pos6"
                        .Item(line1_decimal, 3) = line1_decimal.increase
                    End If

                    If m_byteSmartRelay2 = 2 Then
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting_Fan3")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set2.Min_Vent_Pos7
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set2.Min_Vent_Pos7"
                        .Item(line1_decimal, 3) = line1_decimal.increase
                    End If

                    ' Unlike curtain set 1, relay 3 is tested before the two-row block here, so
                    ' Pos10 comes before Pos11 and Pos12.
                    If m_byteSmartRelay3 = 2 Then
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting_Fan6")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set2.Min_Vent_Pos10
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set2.Min_Vent_Pos10"
                        .Item(line1_decimal, 3) = line1_decimal.increase
                    End If
                    ' There are two rows here, matching the On_Off_Fan4 and On_Off_Fan5 groups
                    ' that relay 4 value 2 adds.
                    If m_byteSmartRelay4 = 2 Then
                        ' This block can add rows only when relay 4 is 2, which also means curtain
                        ' set 1 was not built in this call.
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting_Fan7")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set2.Min_Vent_Pos11
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set2.Min_Vent_Pos11"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting_Fan8")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set2.Min_Vent_Pos12
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set2.Min_Vent_Pos12"
                        .Item(line1_decimal, 3) = line1_decimal.increase


                    End If

                    ' The same m_byteAllowNatural flag gates the natural rows for both curtain
                    ' sets.
                    If m_byteAllowNatural = 1 Then
                        ' With relay 6 set to 1 and m_byteAllowNatural set to 1, these eleven
                        ' curtain rows appear whether or not curtain set 1 showed its own.
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting48")
                        .Item(line1_decimal, 1) = DiffToView(m_structSettings_8.Curtain_Set2.Diff1)
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set2.Diff1"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting49")
                        .Item(line1_decimal, 1) = DiffToView(m_structSettings_8.Curtain_Set2.Diff2)
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set2.Diff2"
                        .Item(line1_decimal, 3) = line1_decimal.increase


                        ' As in set 1, delay, Oopen1, Oopen2 and Step_Size follow the two Diff
                        ' rows.
                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting50")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set2.delay
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set2.delay"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting51")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set2.Oopen1
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set2.Oopen1"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting52")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set2.Oopen2
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set2.Oopen2"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting53")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set2.Step_Size
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set2.Step_Size"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting54")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set2.Wind_Dir1
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set2.Wind_Dir1"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting55")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set2.Wind_Dir2
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set2.Wind_Dir2"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting56")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set2.Wind_Speed
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set2.Wind_Speed"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting57")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set2.Max_Open_W_Speed1
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set2.Max_Open_W_Speed1"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        dg_table.AddRow()
                        .Item(line1_decimal, 0) = Language("SM_Setting58")
                        .Item(line1_decimal, 1) = m_structSettings_8.Curtain_Set2.Max_Open_W_Speed2
                        .Item(line1_decimal, 2) = "m_structSettings_8.Curtain_Set2.Max_Open_W_Speed2"
                        .Item(line1_decimal, 3) = line1_decimal.increase

                        ' m_byteAllowNatural is already 1 here. So when relay 4 is 1, the curtain
                        ' set 1 section has already added the Natural group. Without this check
                        ' the group would appear twice, with a second header and duplicate field
                        ' paths.
                        If m_byteSmartRelay4 <> 1 Then
                            ' Example: relay 4 set to 0, relay 6 set to 1, natural allowed.
                            ' Curtain set 1 is not built, so the Natural group appears only here.
                            ' Its header follows directly after Max_Open_W_Speed2, and the group
                            ' adds twelve rows.
                            dg_table.AddRow()
                            header_rows_list.Insert(sm_header_rows_list.increase, line1_decimal)
                            .Item(line1_decimal.increase, 0) = Language("SM_Setting65")

                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting66")
                            .Item(line1_decimal, 1) = m_structSettings_8.Natural.DDay1
                            .Item(line1_decimal, 2) = "m_structSettings_8.Natural.DDay1"
                            .Item(line1_decimal, 3) = line1_decimal.increase

                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting67")
                            .Item(line1_decimal, 1) = m_structSettings_8.Natural.DDay2
                            .Item(line1_decimal, 2) = "m_structSettings_8.Natural.DDay2"
                            .Item(line1_decimal, 3) = line1_decimal.increase

                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting68")
                            .Item(line1_decimal, 1) = FromNumToTime(m_structSettings_8.Natural.TTime1)
                            .Item(line1_decimal, 2) = "m_structSettings_8.Natural.TTime1"
                            .Item(line1_decimal, 3) = line1_decimal.increase

                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting69")
                            .Item(line1_decimal, 1) = FromNumToTime(m_structSettings_8.Natural.TTime2)
                            .Item(line1_decimal, 2) = "m_structSettings_8.Natural.TTime2"
                            .Item(line1_decimal, 3) = line1_decimal.increase

                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting70")
                            .Item(line1_decimal, 1) = TempToView(m_structSettings_8.Natural.temp1, False)
                            .Item(line1_decimal, 2) = "m_structSettings_8.Natural.temp1"
                            .Item(line1_decimal, 3) = line1_decimal.increase

                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting71")
                            .Item(line1_decimal, 1) = TempToView(m_structSettings_8.Natural.temp2, False)
                            .Item(line1_decimal, 2) = "m_structSettings_8.Natural.temp2"
                            .Item(line1_decimal, 3) = line1_decimal.increase

                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting72")
                            .Item(line1_decimal, 1) = TempToView(m_structSettings_8.Natural.Out_Temp1, False)
                            .Item(line1_decimal, 2) = "m_structSettings_8.Natural.Out_Temp1"
                            .Item(line1_decimal, 3) = line1_decimal.increase

                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting73")
                            .Item(line1_decimal, 1) = TempToView(m_structSettings_8.Natural.Out_Temp2, False)
                            .Item(line1_decimal, 2) = "m_structSettings_8.Natural.Out_Temp2"
                            .Item(line1_decimal, 3) = line1_decimal.increase

                            ' At most one of the two Natural groups is built in a call, so
                            ' Decimal_rows holds at most one T_Band entry.
                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting74")
                            .Item(line1_decimal, 1) = m_structSettings_8.Natural.T_Band
                            .Item(line1_decimal, 2) = "m_structSettings_8.Natural.T_Band"
                            ' As under curtain set 1, T_Band is the only decimal row of the
                            ' Natural group.
                            Decimal_rows.Insert(decimalRowsList.increase, line1_decimal)
                            .Item(line1_decimal, 3) = line1_decimal.increase

                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting75")
                            .Item(line1_decimal, 1) = m_structSettings_8.Natural.Wind1
                            .Item(line1_decimal, 2) = "m_structSettings_8.Natural.Wind1"
                            .Item(line1_decimal, 3) = line1_decimal.increase

                            dg_table.AddRow()
                            .Item(line1_decimal, 0) = Language("SM_Setting76")
                            .Item(line1_decimal, 1) = m_structSettings_8.Natural.Wind2
                            .Item(line1_decimal, 2) = "m_structSettings_8.Natural.Wind2"
                            .Item(line1_decimal, 3) = line1_decimal.increase
                        End If
                    End If


                ' Fan 1 comes before fan 2, each under its own header with an on and an off
                ' temperature. These are the groups counted by the Min_Vent_Pos8 and Pos9 rows of
                ' curtain set 1.
                Case 2
                    ' Relay 6 set to 2 adds six rows, mirroring relay 4 set to 2: On_Off_Fan1
                    ' under SM_Setting27, then On_Off_Fan2 under SM_Setting28. Curtain set 2 is
                    ' not built in this case.
                    dg_table.AddRow()
                    header_rows_list.Insert(sm_header_rows_list.increase, line1_decimal)
                    .Item(line1_decimal.increase, 0) = Language("SM_Setting27")

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting32")
                    .Item(line1_decimal, 1) = TempToView(m_structSettings_8.On_Off_Fan1.Temp_On, False)
                    .Item(line1_decimal, 2) = "m_structSettings_8.On_Off_Fan1.Temp_On"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting33")
                    .Item(line1_decimal, 1) = TempToView(m_structSettings_8.On_Off_Fan1.Temp_Off, False)
                    .Item(line1_decimal, 2) = "m_structSettings_8.On_Off_Fan1.Temp_Off"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    ' This second header sits three rows after the SM_Setting27 row, and
                    ' header_rows_list gains two entries in this case.
                    dg_table.AddRow()
                    header_rows_list.Insert(sm_header_rows_list.increase, line1_decimal)
                    .Item(line1_decimal.increase, 0) = Language("SM_Setting28")

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting32")
                    .Item(line1_decimal, 1) = TempToView(m_structSettings_8.On_Off_Fan2.Temp_On, False)
                    .Item(line1_decimal, 2) = "m_structSettings_8.On_Off_Fan2.Temp_On"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting33")
                    .Item(line1_decimal, 1) = TempToView(m_structSettings_8.On_Off_Fan2.Temp_Off, False)
                    .Item(line1_decimal, 2) = "m_structSettings_8.On_Off_Fan2.Temp_Off"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                ' User timers 2 and 3 both come from relay 6 set to 3, while timer 1 comes from
                ' relay 2 set to 3. Each timer has its own header.
                Case 3
                    dg_table.AddRow()
                    header_rows_list.Insert(sm_header_rows_list.increase, line1_decimal)
                    .Item(line1_decimal.increase, 0) = Language("SM_Setting38")

                    ' The labels SM_Setting40 to SM_Setting43 match timer 1's rows, so only the
                    ' SM_Setting38 header and the column-2 paths tell the timers apart.
                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting40")
                    .Item(line1_decimal, 1) = FromNumToTime(m_structSettings_8.User_Timer2.TTime1)
                    .Item(line1_decimal, 2) = "m_structSettings_8.User_Timer2.TTime1"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting41")
                    .Item(line1_decimal, 1) = FromNumToTime(m_structSettings_8.User_Timer2.TTime2)
                    .Item(line1_decimal, 2) = "m_structSettings_8.User_Timer2.TTime2"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting42")
                    .Item(line1_decimal, 1) = m_structSettings_8.User_Timer2.Onn
                    .Item(line1_decimal, 2) = "m_structSettings_8.User_Timer2.Onn"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting43")
                    .Item(line1_decimal, 1) = m_structSettings_8.User_Timer2.Off
                    .Item(line1_decimal, 2) = "m_structSettings_8.User_Timer2.Off"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    ' Timer 3 gets its own header after timer 2, so value 3 adds ten rows in all.
                    dg_table.AddRow()
                    ' With timer 2's header at H, timer 3's header is H+5 and its Off row is H+9.
                    header_rows_list.Insert(sm_header_rows_list.increase, line1_decimal)
                    .Item(line1_decimal.increase, 0) = Language("SM_Setting39")

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting40")
                    .Item(line1_decimal, 1) = FromNumToTime(m_structSettings_8.User_Timer3.TTime1)
                    .Item(line1_decimal, 2) = "m_structSettings_8.User_Timer3.TTime1"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting41")
                    .Item(line1_decimal, 1) = FromNumToTime(m_structSettings_8.User_Timer3.TTime2)
                    .Item(line1_decimal, 2) = "m_structSettings_8.User_Timer3.TTime2"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting42")
                    .Item(line1_decimal, 1) = m_structSettings_8.User_Timer3.Onn
                    .Item(line1_decimal, 2) = "m_structSettings_8.User_Timer3.Onn"
                    .Item(line1_decimal, 3) = line1_decimal.increase

                    ' No section follows relay 6, so when relay 6 is 3 this Off row is the last
                    ' row of the grid. Its .increase brings the counter to the total row count.
                    dg_table.AddRow()
                    .Item(line1_decimal, 0) = Language("SM_Setting43")
                    .Item(line1_decimal, 1) = m_structSettings_8.User_Timer3.Off
                    .Item(line1_decimal, 2) = "m_structSettings_8.User_Timer3.Off"
                    .Item(line1_decimal, 3) = line1_decimal.increase
            End Select
        End With

        ' Every row, header or setting, advanced the counter once, so the counter now equals the
        ' row count. For example, mode 2 with triac and no relay or heater group gives 16.
        m_intTableTotalRows = line1_decimal
        ' This call comes only after the last row is written, so it sees the finished grid.
        UpdateHelpArray(dg_table)
    End Sub

#End Region
End Class
