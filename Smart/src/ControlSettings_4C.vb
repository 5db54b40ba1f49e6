' Edits one controller settings table held in m_structSettings_4, and only for table version 5;
' for other version numbers each entry point does no work, and PrepareGridForDisplay just reports
' True. CopyDataVer5 moves every field between the record and conv_buf in one fixed order.
' UpdateDataGridVer5 turns the record into grid rows, choosing sections from the analog output,
' relay, triac and sensor 3 settings, and records which rows are headers and which need one
' decimal place. DisplayDataGridVer5 styles the grid from those lists, so it matches the rows only
' after a rebuild. UpdateStructVer5 reads edited values back by the field key stored in hidden
' column 2 of each row.
Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex
Imports DalnoMex.Utilities

Partial Public Class ControlSettings_4C
    Inherits SolnoLio.cSmartTable

    Private m_dgt As datagridTable
    Protected header_rows As Byte()
    ''' <summary>
    ''' Grid row indexes of section header rows, in build order. UpdateDataGridVer5 clears and
    ''' refills this list on every rebuild, and DisplayDataGridVer5 marks each listed row as a
    ''' header. A list left over from an earlier layout would mark the wrong rows.
    ''' </summary>
    Protected header_rows_list As New List(Of Integer)
    ''' <summary>
    ''' Holds combo_def entries. DisplayDataGridVer5 assigns each element to a combo_def variable,
    ''' so an element of any other type fails there with a cast error at run time. Each entry turns
    ''' column 1 of its grid_row into a drop-down whose item texts come from Language.
    ''' </summary>
    Protected combo_rows As New List(Of Object)
    ''' <summary>
    ''' Grid row indexes whose column 1 shows one decimal place. UpdateDataGridVer5 fills it for
    ''' band widths, voltage limits and the variable fan differentials, and DisplayDataGridVer5
    ''' reads it. It is typed as Object but only Integer row numbers go in.
    ''' </summary>
    Protected Decimal_rows As New List(Of Object)

    ''' <summary>
    ''' Every setting group the table carries. Only some groups get grid rows for a given
    ''' configuration, but CopyDataVer5 moves all of them, including the three user timers, so
    ''' fields with no row still travel with the buffer. The buffer order comes from CopyDataVer5's
    ''' call sequence, not from this declaration order.
    ''' </summary>
    Public Structure Settings_4_Struct
        Dim Var_Fan1 As SM_VAR_FAN
        Dim Var_Fan2 As SM_VAR_FAN
        Dim VAR_HEAT1 As SM_VAR_HEAT
        Dim Mv_Fan1 As SM_MV_FAN
        Dim Mv_Fan2 As SM_MV_FAN
        Dim On_Off_Fan1 As SM_ON_OFF_FAN
        Dim On_Off_Fan2 As SM_ON_OFF_FAN
        Dim COOLING As SM_COOLING
        Dim Room_Heat As SM_ROOM_HEAT
        Dim Floor_Heat As SM_FLOOR_HEAT
        Dim Inlet As SM_INLET
        Dim User_Timer1 As SM_TIMER
        Dim User_Timer2 As SM_TIMER
        Dim User_Timer3 As SM_TIMER
    End Structure
    ''' <summary>
    ''' The one record shared by all methods here. CopyData fills it from conv_buf or writes it out
    ''' to conv_buf, UpdateDataGridVer5 reads it to build rows, and UpdateStructVer5 writes edited
    ''' values back into it.
    ''' </summary>
    Dim m_structSettings_4 As Settings_4_Struct


    ''' <summary>
    ''' Sets the table's identity and presentation flags once, before any data is copied or shown.
    ''' </summary>
    Public Sub New()
        MyBase.new()
        ' Command ID of this table. UpdateStructVer5 also passes it to WriteErrorToFile, so a
        ' logged failure names the table it came from.
        Me.m_intTableCommandID = 33
        Me._ShowColumnsHeader = False
        Me.enable_send_to = True
    End Sub

    ''' <summary>
    ''' Only version 5 tables are converted. For any other Table_Version, the record and conv_buf
    ''' are both left as they are.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Table_Version = 5 Then
            CopyDataVer5(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' Walks every field of m_structSettings_4 in one fixed order and hands each one to
    ''' ElementConverter with the shared buffer, the direction, the running Index and the byte
    ''' order. The same sequence serves reading and writing, so both directions agree on where each
    ''' field sits. Adding, removing or reordering a call shifts the buffer position of every later
    ''' field. A new field must go in at its matching place in the buffer.
    ''' </summary>
    Private Sub CopyDataVer5(ByVal data_direction As DataDirection)
        ' Starts at 1 and is handed to every call below as the running buffer position, so the
        ' calls must stay in this sequence.
        Dim Index As Integer = 1
        With m_structSettings_4

            ' In each variable fan group, min and max come first and the voltage limits last,
            ' which is not the order the rows appear in the grid. The grid's row order has no
            ' effect on the buffer.
            ElementConverter(conv_buf, .Var_Fan1.min, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Var_Fan1.max, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Var_Fan1.MV_FromDay, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Var_Fan1.Diff, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Var_Fan1.Band_Width, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Var_Fan1.MV_Off, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Var_Fan1.Volt_Min, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Var_Fan1.Volt_Max, data_direction, Index, Me.IsBigEndian)

            ElementConverter(conv_buf, .Var_Fan2.min, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Var_Fan2.max, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Var_Fan2.MV_FromDay, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Var_Fan2.Diff, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Var_Fan2.Band_Width, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Var_Fan2.MV_Off, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Var_Fan2.Volt_Min, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Var_Fan2.Volt_Max, data_direction, Index, Me.IsBigEndian)

            ' The heating group opens with Sensor, unlike the fan groups. Any change to this
            ' group's layout must keep Sensor in this position.
            ElementConverter(conv_buf, .VAR_HEAT1.Sensor, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .VAR_HEAT1.min, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .VAR_HEAT1.max, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .VAR_HEAT1.Diff_On, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .VAR_HEAT1.Diff_Off, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .VAR_HEAT1.Band_Width, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .VAR_HEAT1.Volt_Min, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .VAR_HEAT1.Volt_Max, data_direction, Index, Me.IsBigEndian)

            ElementConverter(conv_buf, .Mv_Fan1.MV_FromDay, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Mv_Fan1.MV_Off, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Mv_Fan1.temp1, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Mv_Fan1.temp2, data_direction, Index, Me.IsBigEndian)

            ElementConverter(conv_buf, .Mv_Fan2.MV_FromDay, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Mv_Fan2.MV_Off, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Mv_Fan2.temp1, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Mv_Fan2.temp2, data_direction, Index, Me.IsBigEndian)

            ElementConverter(conv_buf, .On_Off_Fan1.Temp_On, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .On_Off_Fan1.Temp_Off, data_direction, Index, Me.IsBigEndian)

            ElementConverter(conv_buf, .On_Off_Fan2.Temp_On, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .On_Off_Fan2.Temp_Off, data_direction, Index, Me.IsBigEndian)

            ElementConverter(conv_buf, .COOLING.To_Hum, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .COOLING.On_Sec, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .COOLING.Off_Sec, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .COOLING.Temp_On, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .COOLING.Temp_Off, data_direction, Index, Me.IsBigEndian)

            ElementConverter(conv_buf, .Room_Heat.Temp_On, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Room_Heat.Temp_Off, data_direction, Index, Me.IsBigEndian)

            ElementConverter(conv_buf, .Floor_Heat.Sensor, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Floor_Heat.Temp_On, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Floor_Heat.Temp_Off, data_direction, Index, Me.IsBigEndian)

            ElementConverter(conv_buf, .Inlet.Min_Open, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Inlet.Max_Open, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Inlet.Fan2_Pos, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Inlet.Volt_Min, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .Inlet.Volt_Max, data_direction, Index, Me.IsBigEndian)

            ' The three user timer groups close the buffer. Only the first timer's fields are read
            ' back by UpdateStructVer5, where its two time values pass through FromTimeToNum.
            ElementConverter(conv_buf, .User_Timer1.TTime1, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .User_Timer1.TTime2, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .User_Timer1.Onn, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .User_Timer1.Off, data_direction, Index, Me.IsBigEndian)

            ElementConverter(conv_buf, .User_Timer2.TTime1, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .User_Timer2.TTime2, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .User_Timer2.Onn, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .User_Timer2.Off, data_direction, Index, Me.IsBigEndian)

            ElementConverter(conv_buf, .User_Timer3.TTime1, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .User_Timer3.TTime2, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .User_Timer3.Onn, data_direction, Index, Me.IsBigEndian)
            ElementConverter(conv_buf, .User_Timer3.Off, data_direction, Index, Me.IsBigEndian)
        End With
    End Sub

    ''' <summary>
    ''' Styles the grid for display. For versions other than 5 it leaves the grid as it is but still
    ''' returns True, so callers go on as if it were ready.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 5 Then
            Return DisplayDataGridVer5(dg_display)
        Else
            ' Any other version is reported as ready without styling.
            Return True
        End If
    End Function

    ''' <summary>
    ''' Applies presentation to the grid built by UpdateDataGridVer5. The label column is made
    ''' read-only and the value column centered, and the bookkeeping columns are hidden. Then combo
    ''' cells, header rows and one-decimal formats are applied from the lists filled during the last
    ''' rebuild.
    ''' </summary>
    Private Function DisplayDataGridVer5(ByRef dg_display As datagridDisplay) As Boolean

        Dim combo_def As combo_def
        With dg_display
            ' Column 0 carries the translated label and column 1 the editable value. The user
            ' changes only column 1.
            .ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
            .ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
            .TheDataGrid.Columns.Item(0).ReadOnly = True

            ' Columns 2 and up hold the field key and the row index written by UpdateDataGridVer5.
            ' These columns stay in the table for read-back but must not be visible. With the five
            ' columns set by SetRowsAndColsNum, this hides columns 2, 3 and 4.
            For index1 As Integer = 2 To .TheDataGrid.Columns.Count - 1
                .TheDataGrid.Columns(index1).Visible = False
            Next
            ' The cell type is swapped in a pass of its own, and items are added only in the next
            ' pass. This way every listed row already holds a combo cell when its items arrive.
            For index1 As Integer = 0 To Me.combo_rows.Count - 1
                combo_def = Me.combo_rows(index1)
                .CellPresentation(combo_def.grid_row, 1) = New DataGridViewComboBoxCell
            Next

            For index1 As Integer = 0 To Me.combo_rows.Count - 1
                combo_def = Me.combo_rows(index1)
                ' The loop bound is inclusive, so an entry gets nof_combo_rows plus one items. For
                ' example, with name "X" and nof_combo_rows 2, the Language keys looked up are X0,
                ' X1 and X2.
                For index2 As Integer = 0 To combo_def.nof_combo_rows
                    .ComboCellList(combo_def.grid_row, 1) = Language(combo_def.name & index2)
                Next
            Next

            ' Column 0 of each listed row is shown as a header. When any section was built, the
            ' first entry is row 0, because every section begins with its header row.
            For index1 As Integer = 0 To Me.header_rows_list.Count - 1
                .SetRowAsHeader(Me.header_rows_list(index1), 0)
            Next

            ' Column 1 of each listed row shows one decimal place. A stored 2.5 reads "2.5", and a
            ' whole 3 reads "3.0".
            For index1 As Integer = 0 To Me.Decimal_rows.Count - 1
                .CellFormat(Me.Decimal_rows(index1), 1) = "{0:0.0}"
            Next

        End With
        ' Always reports success; nothing in this method returns False.
        Return True
    End Function

    ''' <summary>
    ''' The table has five columns in all, and only the first two are shown: the label and the
    ''' value. DisplayDataGridVer5 hides the rest.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 5
        Me.m_intNumberOFColumnsToDisplay = 2
    End Sub

    ''' <summary>
    ''' Builds rows only for version 5. Other versions leave dg_table and m_intTableTotalRows as
    ''' they were.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 5 Then
            UpdateDataGridVer5(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Appends one row per setting the current configuration uses, in a fixed section order: analog
    ''' output 1, analog output 2, then relays 1 to 4. Each section starts with a header row. Each
    ''' value row gets its translated label in column 0, its shown value in column 1, its field key
    ''' in column 2 and its own row index in column 3. UpdateStructVer5 looks rows up by the key in
    ''' column 2, so that key must match the string used there exactly.
    ''' </summary>
    Private Sub UpdateDataGridVer5(ByRef dg_table As datagridTable)
        Dim row_count As Integer = 0
        ' Despite its name, this is the index of the row being filled. It starts at 0, advances
        ' once per added row, and ends equal to the number of rows added.
        Dim header_rows_count As Integer = 0
        ' Position in Decimal_rows for the next insert. It always equals the list's Count, so each
        ' Insert appends and the list stays in build order.
        Dim decimal_rows_count As Integer = 0
        ' Position in header_rows_list for the next header. It advances once per section and
        ' always equals the list's Count, so each Insert appends.
        Dim current_row As Short

        ' Both lists are rebuilt from scratch. Without clearing, rows from an earlier layout would
        ' stay marked as headers or decimal rows after the configuration changes.
        Me.header_rows_list.Clear()
        Me.Decimal_rows.Clear()

        With dg_table

            ' Chooses which fan or inlet rows analog output 1 brings in. Values other than 0, 1
            ' and 2 add no rows.
            Select Case m_int16Analogoutput1
                Case 0
                    ' In mode 0 the fan 1 rows appear only on a triac unit; without a triac this
                    ' case adds nothing.
                    If Me.m_boolIsTriac Then
                        .AddRow()
                        ' increase hands back the counter's value before advancing it. The list
                        ' was just cleared, so the first Insert can only succeed at position 0.
                        ' The header's row index goes into the list here.
                        Me.header_rows_list.Insert(increase(current_row), header_rows_count)
                        ' The label write moves header_rows_count on to the first value row. A
                        ' header row carries only a label, with no value, key or index.
                        .Item(increase(header_rows_count), 0) = Language("SM_Setting0")

                        .AddRow()
                        .Item(header_rows_count, 0) = Language("SM_Setting2")
                        ' Differentials are shown through DiffToView and read back through
                        ' DiffToTransmit, so the grid holds converted values while the record
                        ' keeps them in transmit form.
                        .Item(header_rows_count, 1) = Me.DiffToView(m_structSettings_4.Var_Fan1.Diff)
                        .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan1.Diff"
                        ' The current row is marked for one decimal before column 3 advances
                        ' header_rows_count. Moving this Insert below the next line would mark the
                        ' following row instead.
                        Me.Decimal_rows.Insert(increase(decimal_rows_count), header_rows_count)
                        ' Column 3 receives this row's index, and the same call moves
                        ' header_rows_count to the next row. For that reason this must stay the
                        ' row's last write.
                        .Item(header_rows_count, 3) = increase(header_rows_count)

                        .AddRow()
                        .Item(header_rows_count, 0) = Language("SM_Setting3")
                        ' Band width goes in unconverted and is read back unconverted, but it is
                        ' listed for the one-decimal format.
                        .Item(header_rows_count, 1) = m_structSettings_4.Var_Fan1.Band_Width
                        .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan1.Band_Width"
                        Me.Decimal_rows.Insert(increase(decimal_rows_count), header_rows_count)
                        .Item(header_rows_count, 3) = increase(header_rows_count)

                        .AddRow()
                        .Item(header_rows_count, 0) = Language("SM_Setting4")
                        ' MV_Off is converted like a differential but is not listed in
                        ' Decimal_rows, so column 1 shows it without the one-decimal format.
                        .Item(header_rows_count, 1) = Me.DiffToView(m_structSettings_4.Var_Fan1.MV_Off)
                        .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan1.MV_Off"
                        .Item(header_rows_count, 3) = increase(header_rows_count)

                        .AddRow()
                        .Item(header_rows_count, 0) = Language("SM_Setting5")
                        .Item(header_rows_count, 1) = m_structSettings_4.Var_Fan1.min
                        .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan1.min"
                        .Item(header_rows_count, 3) = increase(header_rows_count)

                        .AddRow()
                        .Item(header_rows_count, 0) = Language("SM_Setting6")
                        .Item(header_rows_count, 1) = m_structSettings_4.Var_Fan1.max
                        .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan1.max"
                        .Item(header_rows_count, 3) = increase(header_rows_count)

                        .AddRow()
                        .Item(header_rows_count, 0) = Language("SM_Setting77")
                        .Item(header_rows_count, 1) = m_structSettings_4.Var_Fan1.MV_FromDay
                        .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan1.MV_FromDay"
                        .Item(header_rows_count, 3) = increase(header_rows_count)

                        If Not Me.m_boolIsTriac Then
                            .AddRow()
                            .Item(header_rows_count, 0) = Language("SM_Setting78")
                            .Item(header_rows_count, 1) = m_structSettings_4.Var_Fan1.Volt_Min
                            .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan1.Volt_Min"
                            Me.Decimal_rows.Insert(increase(decimal_rows_count), header_rows_count)
                            .Item(header_rows_count, 3) = increase(header_rows_count)

                            .AddRow()
                            .Item(header_rows_count, 0) = Language("SM_Setting79")
                            .Item(header_rows_count, 1) = m_structSettings_4.Var_Fan1.Volt_Max
                            .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan1.Volt_Max"
                            Me.Decimal_rows.Insert(increase(decimal_rows_count), header_rows_count)
                            .Item(header_rows_count, 3) = increase(header_rows_count)
                        End If
                    End If

                ' In mode 1, a triac unit first gets the six fan 1 rows without voltage limits,
                ' and then every unit gets the inlet section. Traced without a triac: the inlet
                ' header is row 0 and its five value rows are 1 to 5, leaving header_rows_count at
                ' 6.
                Case 1
                    If Me.m_boolIsTriac Then
                        .AddRow()
                        Me.header_rows_list.Insert(increase(current_row), header_rows_count)
                        .Item(increase(header_rows_count), 0) = Language("SM_Setting0")

                        .AddRow()
                        .Item(header_rows_count, 0) = Language("SM_Setting2")
                        .Item(header_rows_count, 1) = Me.DiffToView(m_structSettings_4.Var_Fan1.Diff)
                        .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan1.Diff"
                        Me.Decimal_rows.Insert(increase(decimal_rows_count), header_rows_count)
                        .Item(header_rows_count, 3) = increase(header_rows_count)

                        .AddRow()
                        .Item(header_rows_count, 0) = Language("SM_Setting3")
                        .Item(header_rows_count, 1) = m_structSettings_4.Var_Fan1.Band_Width
                        .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan1.Band_Width"
                        Me.Decimal_rows.Insert(increase(decimal_rows_count), header_rows_count)
                        .Item(header_rows_count, 3) = increase(header_rows_count)

                        .AddRow()
                        .Item(header_rows_count, 0) = Language("SM_Setting4")
                        .Item(header_rows_count, 1) = Me.DiffToView(m_structSettings_4.Var_Fan1.MV_Off)
                        .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan1.MV_Off"
                        .Item(header_rows_count, 3) = increase(header_rows_count)

                        .AddRow()
                        .Item(header_rows_count, 0) = Language("SM_Setting5")
                        .Item(header_rows_count, 1) = m_structSettings_4.Var_Fan1.min
                        .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan1.min"
                        .Item(header_rows_count, 3) = increase(header_rows_count)

                        .AddRow()
                        .Item(header_rows_count, 0) = Language("SM_Setting6")
                        .Item(header_rows_count, 1) = m_structSettings_4.Var_Fan1.max
                        .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan1.max"
                        .Item(header_rows_count, 3) = increase(header_rows_count)

                        .AddRow()
                        .Item(header_rows_count, 0) = Language("SM_Setting77")
                        .Item(header_rows_count, 1) = m_structSettings_4.Var_Fan1.MV_FromDay
                        .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan1.MV_FromDay"
                        .Item(header_rows_count, 3) = increase(header_rows_count)
                    End If

                    ' The inlet header comes next: at row 0 without a triac, or at row 7 after the
                    ' seven fan 1 rows with one.
                    .AddRow()
                    Me.header_rows_list.Insert(increase(current_row), header_rows_count)
                    .Item(increase(header_rows_count), 0) = Language("SM_Setting7")

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting8")
                    .Item(header_rows_count, 1) = m_structSettings_4.Inlet.Min_Open
                    .Item(header_rows_count, 2) = "m_structSettings_4.Inlet.Min_Open"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting9")
                    .Item(header_rows_count, 1) = m_structSettings_4.Inlet.Max_Open
                    .Item(header_rows_count, 2) = "m_structSettings_4.Inlet.Max_Open"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting10")
                    .Item(header_rows_count, 1) = m_structSettings_4.Inlet.Fan2_Pos
                    .Item(header_rows_count, 2) = "m_structSettings_4.Inlet.Fan2_Pos"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting78")
                    ' The inlet voltage limits are not put in Decimal_rows, unlike the fan and
                    ' heating voltage limits, so they show without the one-decimal format.
                    .Item(header_rows_count, 1) = m_structSettings_4.Inlet.Volt_Min
                    .Item(header_rows_count, 2) = "m_structSettings_4.Inlet.Volt_Min"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting79")
                    .Item(header_rows_count, 1) = m_structSettings_4.Inlet.Volt_Max
                    .Item(header_rows_count, 2) = "m_structSettings_4.Inlet.Volt_Max"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                ' Mode 2 always shows the fan 1 section. A unit without a triac adds the two fan 1
                ' voltage rows, while a triac unit adds a full fan 2 section instead. Traced with
                ' a triac: fan 1 header at row 0 and rows 1 to 6, then fan 2 header at row 7 and
                ' rows 8 to 15. That gives header_rows_list [0, 7] and Decimal_rows [1, 2, 8, 9,
                ' 14, 15].
                Case 2
                    .AddRow()
                    Me.header_rows_list.Insert(increase(current_row), header_rows_count)
                    .Item(increase(header_rows_count), 0) = Language("SM_Setting0")

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting2")
                    .Item(header_rows_count, 1) = Me.DiffToView(m_structSettings_4.Var_Fan1.Diff)
                    .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan1.Diff"
                    Me.Decimal_rows.Insert(increase(decimal_rows_count), header_rows_count)
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting3")
                    .Item(header_rows_count, 1) = m_structSettings_4.Var_Fan1.Band_Width
                    .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan1.Band_Width"
                    Me.Decimal_rows.Insert(increase(decimal_rows_count), header_rows_count)
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting4")
                    .Item(header_rows_count, 1) = Me.DiffToView(m_structSettings_4.Var_Fan1.MV_Off)
                    .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan1.MV_Off"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting5")
                    .Item(header_rows_count, 1) = m_structSettings_4.Var_Fan1.min
                    .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan1.min"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting6")
                    .Item(header_rows_count, 1) = m_structSettings_4.Var_Fan1.max
                    .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan1.max"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting77")
                    .Item(header_rows_count, 1) = m_structSettings_4.Var_Fan1.MV_FromDay
                    .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan1.MV_FromDay"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    ' Without a triac, the variable fan also gets its voltage range, listed for
                    ' one decimal, as rows 7 and 8 of this case.
                    If Not Me.m_boolIsTriac Then
                        .AddRow()
                        .Item(header_rows_count, 0) = Language("SM_Setting78")
                        .Item(header_rows_count, 1) = m_structSettings_4.Var_Fan1.Volt_Min
                        .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan1.Volt_Min"
                        Me.Decimal_rows.Insert(increase(decimal_rows_count), header_rows_count)
                        .Item(header_rows_count, 3) = increase(header_rows_count)

                        .AddRow()
                        .Item(header_rows_count, 0) = Language("SM_Setting79")
                        .Item(header_rows_count, 1) = m_structSettings_4.Var_Fan1.Volt_Max
                        .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan1.Volt_Max"
                        Me.Decimal_rows.Insert(increase(decimal_rows_count), header_rows_count)
                        .Item(header_rows_count, 3) = increase(header_rows_count)
                    End If

                    ' Fan 2 rows reuse the fan 1 labels under their own header, so on read-back
                    ' only the key in column 2 tells the two sections apart.
                    If Me.m_boolIsTriac Then
                        .AddRow()
                        Me.header_rows_list.Insert(increase(current_row), header_rows_count)
                        .Item(increase(header_rows_count), 0) = Language("SM_Setting1")

                        .AddRow()
                        .Item(header_rows_count, 0) = Language("SM_Setting2")
                        .Item(header_rows_count, 1) = Me.DiffToView(m_structSettings_4.Var_Fan2.Diff)
                        .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan2.Diff"
                        Me.Decimal_rows.Insert(increase(decimal_rows_count), header_rows_count)
                        .Item(header_rows_count, 3) = increase(header_rows_count)

                        .AddRow()
                        .Item(header_rows_count, 0) = Language("SM_Setting3")
                        .Item(header_rows_count, 1) = m_structSettings_4.Var_Fan2.Band_Width
                        .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan2.Band_Width"
                        Me.Decimal_rows.Insert(increase(decimal_rows_count), header_rows_count)
                        .Item(header_rows_count, 3) = increase(header_rows_count)

                        .AddRow()
                        .Item(header_rows_count, 0) = Language("SM_Setting4")
                        .Item(header_rows_count, 1) = Me.DiffToView(m_structSettings_4.Var_Fan2.MV_Off)
                        .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan2.MV_Off"
                        .Item(header_rows_count, 3) = increase(header_rows_count)

                        .AddRow()
                        .Item(header_rows_count, 0) = Language("SM_Setting5")
                        .Item(header_rows_count, 1) = m_structSettings_4.Var_Fan2.min
                        .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan2.min"
                        .Item(header_rows_count, 3) = increase(header_rows_count)

                        .AddRow()
                        .Item(header_rows_count, 0) = Language("SM_Setting6")
                        .Item(header_rows_count, 1) = m_structSettings_4.Var_Fan2.max
                        .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan2.max"
                        .Item(header_rows_count, 3) = increase(header_rows_count)

                        .AddRow()
                        .Item(header_rows_count, 0) = Language("SM_Setting77")
                        .Item(header_rows_count, 1) = m_structSettings_4.Var_Fan2.MV_FromDay
                        .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan2.MV_FromDay"
                        .Item(header_rows_count, 3) = increase(header_rows_count)

                        .AddRow()
                        .Item(header_rows_count, 0) = Language("SM_Setting78")
                        .Item(header_rows_count, 1) = m_structSettings_4.Var_Fan2.Volt_Min
                        .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan2.Volt_Min"
                        Me.Decimal_rows.Insert(increase(decimal_rows_count), header_rows_count)
                        .Item(header_rows_count, 3) = increase(header_rows_count)

                        .AddRow()
                        .Item(header_rows_count, 0) = Language("SM_Setting79")
                        .Item(header_rows_count, 1) = m_structSettings_4.Var_Fan2.Volt_Max
                        .Item(header_rows_count, 2) = "m_structSettings_4.Var_Fan2.Volt_Max"
                        Me.Decimal_rows.Insert(increase(decimal_rows_count), header_rows_count)
                        .Item(header_rows_count, 3) = increase(header_rows_count)
                    End If

            End Select

            ' Analog output 2 adds the variable heating section only for value 1; any other value
            ' adds nothing.
            Select Case m_int16Analogoutput2
                Case 1

                    .AddRow()
                    Me.header_rows_list.Insert(increase(current_row), header_rows_count)
                    .Item(increase(header_rows_count), 0) = Language("SM_Setting11")

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting12")
                    ' Both heating differentials are shown through DiffToView and read back
                    ' through DiffToTransmit, and neither is listed for the one-decimal format.
                    .Item(header_rows_count, 1) = Me.DiffToView(m_structSettings_4.VAR_HEAT1.Diff_On)
                    .Item(header_rows_count, 2) = "m_structSettings_4.VAR_HEAT1.Diff_On"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting13")
                    .Item(header_rows_count, 1) = Me.DiffToView(m_structSettings_4.VAR_HEAT1.Diff_Off)
                    .Item(header_rows_count, 2) = "m_structSettings_4.VAR_HEAT1.Diff_Off"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting14")
                    .Item(header_rows_count, 1) = m_structSettings_4.VAR_HEAT1.Band_Width
                    .Item(header_rows_count, 2) = "m_structSettings_4.VAR_HEAT1.Band_Width"
                    Me.Decimal_rows.Insert(increase(decimal_rows_count), header_rows_count)
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting15")
                    .Item(header_rows_count, 1) = m_structSettings_4.VAR_HEAT1.min
                    .Item(header_rows_count, 2) = "m_structSettings_4.VAR_HEAT1.min"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting16")
                    .Item(header_rows_count, 1) = m_structSettings_4.VAR_HEAT1.max
                    .Item(header_rows_count, 2) = "m_structSettings_4.VAR_HEAT1.max"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    'Temperature Sensor 3 Function option
                    Select Case m_enumSmartTemp3Function

                        ' The sensor row's label depends on the temperature sensor 3 function, but
                        ' both labels edit the same VAR_HEAT1.Sensor field. For any other function
                        ' no sensor row is added, and the section has seven value rows instead of
                        ' eight.
                        Case SolnoLio.cSmartTable.TemperatureSensor3Function.Room_Temp
                            .AddRow()
                            .Item(header_rows_count, 0) = Language("SM_Setting80")
                            .Item(header_rows_count, 1) = m_structSettings_4.VAR_HEAT1.Sensor
                            .Item(header_rows_count, 2) = "m_structSettings_4.VAR_HEAT1.Sensor"
                            .Item(header_rows_count, 3) = increase(header_rows_count)

                        Case SolnoLio.cSmartTable.TemperatureSensor3Function.Hum_Set
                            .AddRow()
                            .Item(header_rows_count, 0) = Language("SM_Setting17")
                            .Item(header_rows_count, 1) = m_structSettings_4.VAR_HEAT1.Sensor
                            .Item(header_rows_count, 2) = "m_structSettings_4.VAR_HEAT1.Sensor"
                            .Item(header_rows_count, 3) = increase(header_rows_count)
                    End Select

                    ' The heating voltage limits follow whether or not a sensor row was added, and
                    ' both are listed for one decimal.
                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting78")
                    .Item(header_rows_count, 1) = m_structSettings_4.VAR_HEAT1.Volt_Min
                    .Item(header_rows_count, 2) = "m_structSettings_4.VAR_HEAT1.Volt_Min"
                    Me.Decimal_rows.Insert(increase(decimal_rows_count), header_rows_count)
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting79")
                    .Item(header_rows_count, 1) = m_structSettings_4.VAR_HEAT1.Volt_Max
                    .Item(header_rows_count, 2) = "m_structSettings_4.VAR_HEAT1.Volt_Max"
                    Me.Decimal_rows.Insert(increase(decimal_rows_count), header_rows_count)
                    .Item(header_rows_count, 3) = increase(header_rows_count)

            End Select

            ' Relay 1 adds either a floor heating section or a fan 1 section; other relay
            ' functions add nothing.
            Select Case m_byteSmartRelay1
                Case Relay1Function.AsFloorHeat
                    .AddRow()
                    Me.header_rows_list.Insert(increase(current_row), header_rows_count)
                    .Item(increase(header_rows_count), 0) = Language("SM_Setting18")

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting19")
                    ' Temperatures are shown through TempToView with False and read back through
                    ' TempToTransmit, so the record keeps them in transmit form.
                    .Item(header_rows_count, 1) = Me.TempToView(m_structSettings_4.Floor_Heat.Temp_On, False)
                    .Item(header_rows_count, 2) = "m_structSettings_4.Floor_Heat.Temp_On"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting20")
                    .Item(header_rows_count, 1) = Me.TempToView(m_structSettings_4.Floor_Heat.Temp_Off, False)
                    .Item(header_rows_count, 2) = "m_structSettings_4.Floor_Heat.Temp_Off"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    ' Unlike the variable heating section, floor heating always gets a sensor row.
                    ' Room_Temp picks one label, and every other sensor 3 function picks the
                    ' other.
                    Select Case m_enumSmartTemp3Function
                        Case SolnoLio.cSmartTable.TemperatureSensor3Function.Room_Temp
                            .AddRow()
                            .Item(header_rows_count, 0) = Language("SM_Setting80")
                            .Item(header_rows_count, 1) = m_structSettings_4.Floor_Heat.Sensor
                            .Item(header_rows_count, 2) = "m_structSettings_4.Floor_Heat.Sensor"
                            .Item(header_rows_count, 3) = increase(header_rows_count)
                        Case Else
                            .AddRow()
                            .Item(header_rows_count, 0) = Language("SM_Setting21")
                            .Item(header_rows_count, 1) = m_structSettings_4.Floor_Heat.Sensor
                            .Item(header_rows_count, 2) = "m_structSettings_4.Floor_Heat.Sensor"
                            .Item(header_rows_count, 3) = increase(header_rows_count)
                    End Select

                ' The relay-driven fan 1 section has four value rows: two temperatures, MV_Off
                ' converted as a differential, and MV_FromDay shown raw.
                Case Relay1Function.AsMVFan1

                    .AddRow()
                    Me.header_rows_list.Insert(increase(current_row), header_rows_count)
                    .Item(increase(header_rows_count), 0) = Language("SM_Setting22")

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting24")
                    .Item(header_rows_count, 1) = Me.TempToView(m_structSettings_4.Mv_Fan1.temp1, False)
                    .Item(header_rows_count, 2) = "m_structSettings_4.Mv_Fan1.temp1"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting25")
                    .Item(header_rows_count, 1) = Me.TempToView(m_structSettings_4.Mv_Fan1.temp2, False)
                    .Item(header_rows_count, 2) = "m_structSettings_4.Mv_Fan1.temp2"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting26")
                    .Item(header_rows_count, 1) = Me.DiffToView(m_structSettings_4.Mv_Fan1.MV_Off)
                    .Item(header_rows_count, 2) = "m_structSettings_4.Mv_Fan1.MV_Off"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting77")
                    .Item(header_rows_count, 1) = m_structSettings_4.Mv_Fan1.MV_FromDay
                    .Item(header_rows_count, 2) = "m_structSettings_4.Mv_Fan1.MV_FromDay"
                    .Item(header_rows_count, 3) = increase(header_rows_count)
            End Select

            ' Relay 2 mirrors relay 1. It adds either room heating on and off temperatures, or a
            ' fan 2 section with the same labels as relay 1's fan section.
            Select Case m_byteSmartRelay2
                Case Relay2Function.AsRoomHeat

                    .AddRow()
                    Me.header_rows_list.Insert(increase(current_row), header_rows_count)
                    .Item(increase(header_rows_count), 0) = Language("SM_Setting34")

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting35")
                    .Item(header_rows_count, 1) = Me.TempToView(m_structSettings_4.Room_Heat.Temp_On, False)
                    .Item(header_rows_count, 2) = "m_structSettings_4.Room_Heat.Temp_On"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting36")
                    .Item(header_rows_count, 1) = Me.TempToView(m_structSettings_4.Room_Heat.Temp_Off, False)
                    .Item(header_rows_count, 2) = "m_structSettings_4.Room_Heat.Temp_Off"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                Case Relay2Function.AsMVFan2
                    .AddRow()
                    Me.header_rows_list.Insert(increase(current_row), header_rows_count)
                    .Item(increase(header_rows_count), 0) = Language("SM_Setting23")

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting24")
                    .Item(header_rows_count, 1) = Me.TempToView(m_structSettings_4.Mv_Fan2.temp1, False)
                    .Item(header_rows_count, 2) = "m_structSettings_4.Mv_Fan2.temp1"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting25")
                    .Item(header_rows_count, 1) = Me.TempToView(m_structSettings_4.Mv_Fan2.temp2, False)
                    .Item(header_rows_count, 2) = "m_structSettings_4.Mv_Fan2.temp2"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting26")
                    .Item(header_rows_count, 1) = Me.DiffToView(m_structSettings_4.Mv_Fan2.MV_Off)
                    .Item(header_rows_count, 2) = "m_structSettings_4.Mv_Fan2.MV_Off"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting77")
                    .Item(header_rows_count, 1) = m_structSettings_4.Mv_Fan2.MV_FromDay
                    .Item(header_rows_count, 2) = "m_structSettings_4.Mv_Fan2.MV_FromDay"
                    .Item(header_rows_count, 3) = increase(header_rows_count)
            End Select

            ' Relay 3 has its own function values. Cooling adds five value rows: two temperatures,
            ' then To_Hum, On_Sec and Off_Sec shown raw. AsFan3 adds on and off temperatures for
            ' On_Off_Fan1.
            Select Case m_byteSmartRelay3
                Case Smart4Relay3Function.AsCooling

                    .AddRow()
                    Me.header_rows_list.Insert(increase(current_row), header_rows_count)
                    .Item(increase(header_rows_count), 0) = Language("SM_Setting59")

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting60")
                    .Item(header_rows_count, 1) = Me.TempToView(m_structSettings_4.COOLING.Temp_On, False)
                    .Item(header_rows_count, 2) = "m_structSettings_4.COOLING.Temp_On"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting61")
                    .Item(header_rows_count, 1) = Me.TempToView(m_structSettings_4.COOLING.Temp_Off, False)
                    .Item(header_rows_count, 2) = "m_structSettings_4.COOLING.Temp_Off"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting62")
                    .Item(header_rows_count, 1) = m_structSettings_4.COOLING.To_Hum
                    .Item(header_rows_count, 2) = "m_structSettings_4.COOLING.To_Hum"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting63")
                    .Item(header_rows_count, 1) = m_structSettings_4.COOLING.On_Sec
                    .Item(header_rows_count, 2) = "m_structSettings_4.COOLING.On_Sec"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting64")
                    .Item(header_rows_count, 1) = m_structSettings_4.COOLING.Off_Sec
                    .Item(header_rows_count, 2) = "m_structSettings_4.COOLING.Off_Sec"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                Case Smart4Relay3Function.AsFan3
                    .AddRow()
                    Me.header_rows_list.Insert(increase(current_row), header_rows_count)
                    .Item(increase(header_rows_count), 0) = Language("SM_Setting27")

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting32")
                    .Item(header_rows_count, 1) = Me.TempToView(m_structSettings_4.On_Off_Fan1.Temp_On, False)
                    .Item(header_rows_count, 2) = "m_structSettings_4.On_Off_Fan1.Temp_On"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting33")
                    .Item(header_rows_count, 1) = Me.TempToView(m_structSettings_4.On_Off_Fan1.Temp_Off, False)
                    .Item(header_rows_count, 2) = "m_structSettings_4.On_Off_Fan1.Temp_Off"
                    .Item(header_rows_count, 3) = increase(header_rows_count)
            End Select

            ' Relay 4 adds rows for one function only: the on and off temperatures of On_Off_Fan2,
            ' with the same labels as relay 3's fan rows under a different header.
            Select Case m_byteSmartRelay4
                Case Smart4Relay4Function.AsFan3

                    .AddRow()
                    Me.header_rows_list.Insert(increase(current_row), header_rows_count)
                    .Item(increase(header_rows_count), 0) = Language("SM_Setting28")

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting32")
                    .Item(header_rows_count, 1) = Me.TempToView(m_structSettings_4.On_Off_Fan2.Temp_On, False)
                    .Item(header_rows_count, 2) = "m_structSettings_4.On_Off_Fan2.Temp_On"
                    .Item(header_rows_count, 3) = increase(header_rows_count)

                    .AddRow()
                    .Item(header_rows_count, 0) = Language("SM_Setting33")
                    .Item(header_rows_count, 1) = Me.TempToView(m_structSettings_4.On_Off_Fan2.Temp_Off, False)
                    .Item(header_rows_count, 2) = "m_structSettings_4.On_Off_Fan2.Temp_Off"
                    .Item(header_rows_count, 3) = increase(header_rows_count)
            End Select
        End With
        ' After the last row, header_rows_count is one past the last index, which equals the row
        ' count. In the mode 1 example without a triac, rows 0 to 5 give 6.
        m_intTableTotalRows = header_rows_count
        ' Called only once every row and m_intTableTotalRows are set, so it sees the finished
        ' table.
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Reads edits back only for version 5 tables. AbortTransmit is never set here, so it keeps
    ''' whatever value the caller passed in.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 5 Then
            UpdateStructVer5(dg_table, dg_display)
        End If
    End Sub

    ''' <summary>
    ''' Reads every field the table can show, whether or not its row was built for the current
    ''' configuration. Each lookup passes the field's key, which must match the string
    ''' UpdateDataGridVer5 put in column 2, along with the field's present value. Fields shown
    ''' through DiffToView or TempToView go back through DiffToTransmit or TempToTransmit, restoring
    ''' transmit form. Raw fields are stored as read. The order here follows the grid sections, not
    ''' CopyDataVer5, and has no effect on the buffer.
    ''' </summary>
    Private Sub UpdateStructVer5(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        Dim row_count As Integer = 0
        ' Any exception ends the whole read-back and is logged with the controller ID and this
        ' table's command ID. Fields assigned before the failing one keep their new values and the
        ' rest keep their old ones. The exception is then passed on, so the caller sends nothing.
        Try
            With dg_table
                ' A differential edited in the grid reaches the record only after DiffToTransmit,
                ' the inverse direction of the DiffToView used when the row was built.
                m_structSettings_4.Var_Fan1.Diff = Me.DiffToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_4.Var_Fan1.Diff", 0, , m_structSettings_4.Var_Fan1.Diff))
                m_structSettings_4.Var_Fan1.Band_Width = GetValueFromGridByName(dg_table, "m_structSettings_4.Var_Fan1.Band_Width", 0, , m_structSettings_4.Var_Fan1.Band_Width)
                m_structSettings_4.Var_Fan1.MV_Off = Me.DiffToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_4.Var_Fan1.MV_Off", 0, , m_structSettings_4.Var_Fan1.MV_Off))
                m_structSettings_4.Var_Fan1.min = GetValueFromGridByName(dg_table, "m_structSettings_4.Var_Fan1.min", 0, , m_structSettings_4.Var_Fan1.min)
                m_structSettings_4.Var_Fan1.max = GetValueFromGridByName(dg_table, "m_structSettings_4.Var_Fan1.max", 0, , m_structSettings_4.Var_Fan1.max)
                m_structSettings_4.Var_Fan1.MV_FromDay = GetValueFromGridByName(dg_table, "m_structSettings_4.Var_Fan1.MV_FromDay", 0, , m_structSettings_4.Var_Fan1.MV_FromDay)
                m_structSettings_4.Var_Fan1.Volt_Min = GetValueFromGridByName(dg_table, "m_structSettings_4.Var_Fan1.Volt_Min", 0, , m_structSettings_4.Var_Fan1.Volt_Min)
                m_structSettings_4.Var_Fan1.Volt_Max = GetValueFromGridByName(dg_table, "m_structSettings_4.Var_Fan1.Volt_Max", 0, , m_structSettings_4.Var_Fan1.Volt_Max)

                m_structSettings_4.Var_Fan2.Diff = Me.DiffToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_4.Var_Fan2.Diff", 0, , m_structSettings_4.Var_Fan2.Diff))
                m_structSettings_4.Var_Fan2.Band_Width = GetValueFromGridByName(dg_table, "m_structSettings_4.Var_Fan2.Band_Width", 0, , m_structSettings_4.Var_Fan2.Band_Width)
                m_structSettings_4.Var_Fan2.MV_Off = Me.DiffToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_4.Var_Fan2.MV_Off", 0, , m_structSettings_4.Var_Fan2.MV_Off))
                m_structSettings_4.Var_Fan2.min = GetValueFromGridByName(dg_table, "m_structSettings_4.Var_Fan2.min", 0, , m_structSettings_4.Var_Fan2.min)
                m_structSettings_4.Var_Fan2.max = GetValueFromGridByName(dg_table, "m_structSettings_4.Var_Fan2.max", 0, , m_structSettings_4.Var_Fan2.max)
                m_structSettings_4.Var_Fan2.MV_FromDay = GetValueFromGridByName(dg_table, "m_structSettings_4.Var_Fan2.MV_FromDay", 0, , m_structSettings_4.Var_Fan2.MV_FromDay)
                m_structSettings_4.Var_Fan2.Volt_Min = GetValueFromGridByName(dg_table, "m_structSettings_4.Var_Fan2.Volt_Min", 0, , m_structSettings_4.Var_Fan2.Volt_Min)
                m_structSettings_4.Var_Fan2.Volt_Max = GetValueFromGridByName(dg_table, "m_structSettings_4.Var_Fan2.Volt_Max", 0, , m_structSettings_4.Var_Fan2.Volt_Max)

                ' Inlet values are stored exactly as read, matching the unconverted values
                ' UpdateDataGridVer5 put in column 1.
                m_structSettings_4.Inlet.Min_Open = GetValueFromGridByName(dg_table, "m_structSettings_4.Inlet.Min_Open", 0, , m_structSettings_4.Inlet.Min_Open)
                m_structSettings_4.Inlet.Max_Open = GetValueFromGridByName(dg_table, "m_structSettings_4.Inlet.Max_Open", 0, , m_structSettings_4.Inlet.Max_Open)
                m_structSettings_4.Inlet.Fan2_Pos = GetValueFromGridByName(dg_table, "m_structSettings_4.Inlet.Fan2_Pos", 0, , m_structSettings_4.Inlet.Fan2_Pos)
                m_structSettings_4.Inlet.Volt_Min = GetValueFromGridByName(dg_table, "m_structSettings_4.Inlet.Volt_Min", 0, , m_structSettings_4.Inlet.Volt_Min)
                m_structSettings_4.Inlet.Volt_Max = GetValueFromGridByName(dg_table, "m_structSettings_4.Inlet.Volt_Max", 0, , m_structSettings_4.Inlet.Volt_Max)

                ' Both heating differentials go through DiffToTransmit, matching the DiffToView
                ' used for their rows.
                m_structSettings_4.VAR_HEAT1.Diff_On = Me.DiffToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_4.VAR_HEAT1.Diff_On", 0, , m_structSettings_4.VAR_HEAT1.Diff_On))
                m_structSettings_4.VAR_HEAT1.Diff_Off = Me.DiffToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_4.VAR_HEAT1.Diff_Off", 0, , m_structSettings_4.VAR_HEAT1.Diff_Off))
                m_structSettings_4.VAR_HEAT1.Band_Width = GetValueFromGridByName(dg_table, "m_structSettings_4.VAR_HEAT1.Band_Width", 0, , m_structSettings_4.VAR_HEAT1.Band_Width)
                m_structSettings_4.VAR_HEAT1.min = GetValueFromGridByName(dg_table, "m_structSettings_4.VAR_HEAT1.min", 0, , m_structSettings_4.VAR_HEAT1.min)
                m_structSettings_4.VAR_HEAT1.max = GetValueFromGridByName(dg_table, "m_structSettings_4.VAR_HEAT1.max", 0, , m_structSettings_4.VAR_HEAT1.max)
                m_structSettings_4.VAR_HEAT1.Sensor = GetValueFromGridByName(dg_table, "m_structSettings_4.VAR_HEAT1.Sensor", 0, , m_structSettings_4.VAR_HEAT1.Sensor)
                m_structSettings_4.VAR_HEAT1.Volt_Min = GetValueFromGridByName(dg_table, "m_structSettings_4.VAR_HEAT1.Volt_Min", 0, , m_structSettings_4.VAR_HEAT1.Volt_Min)
                m_structSettings_4.VAR_HEAT1.Volt_Max = GetValueFromGridByName(dg_table, "m_structSettings_4.VAR_HEAT1.Volt_Max", 0, , m_structSettings_4.VAR_HEAT1.Volt_Max)

                ' Floor heating temperatures go back through TempToTransmit, pairing with the
                ' TempToView used for display. The sensor value is stored as read.
                m_structSettings_4.Floor_Heat.Temp_On = Me.TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_4.Floor_Heat.Temp_On", 0, , m_structSettings_4.Floor_Heat.Temp_On))
                m_structSettings_4.Floor_Heat.Temp_Off = Me.TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_4.Floor_Heat.Temp_Off", 0, , m_structSettings_4.Floor_Heat.Temp_Off))
                m_structSettings_4.Floor_Heat.Sensor = GetValueFromGridByName(dg_table, "m_structSettings_4.Floor_Heat.Sensor", 0, , m_structSettings_4.Floor_Heat.Sensor)

                m_structSettings_4.Mv_Fan1.temp1 = Me.TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_4.Mv_Fan1.temp1", 0, , m_structSettings_4.Mv_Fan1.temp1))
                m_structSettings_4.Mv_Fan1.temp2 = Me.TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_4.Mv_Fan1.temp2", 0, , m_structSettings_4.Mv_Fan1.temp2))
                m_structSettings_4.Mv_Fan1.MV_Off = Me.DiffToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_4.Mv_Fan1.MV_Off", 0, , m_structSettings_4.Mv_Fan1.MV_Off))
                m_structSettings_4.Mv_Fan1.MV_FromDay = GetValueFromGridByName(dg_table, "m_structSettings_4.Mv_Fan1.MV_FromDay", 0, , m_structSettings_4.Mv_Fan1.MV_FromDay)

                m_structSettings_4.Room_Heat.Temp_On = Me.TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_4.Room_Heat.Temp_On", 0, , m_structSettings_4.Room_Heat.Temp_On))
                m_structSettings_4.Room_Heat.Temp_Off = Me.TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_4.Room_Heat.Temp_Off", 0, , m_structSettings_4.Room_Heat.Temp_Off))

                m_structSettings_4.Mv_Fan2.temp1 = Me.TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_4.Mv_Fan2.temp1", 0, , m_structSettings_4.Mv_Fan2.temp1))
                m_structSettings_4.Mv_Fan2.temp2 = Me.TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_4.Mv_Fan2.temp2", 0, , m_structSettings_4.Mv_Fan2.temp2))
                m_structSettings_4.Mv_Fan2.MV_Off = Me.DiffToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_4.Mv_Fan2.MV_Off", 0, , m_structSettings_4.Mv_Fan2.MV_Off))
                m_structSettings_4.Mv_Fan2.MV_FromDay = GetValueFromGridByName(dg_table, "m_structSettings_4.Mv_Fan2.MV_FromDay", 0, , m_structSettings_4.Mv_Fan2.MV_FromDay)

                ' The first timer's two time values pass through FromTimeToNum before being
                ' stored. Its Onn and Off values are stored as read.
                m_structSettings_4.User_Timer1.TTime1 = FromTimeToNum(GetValueFromGridByName(dg_table, "m_structSettings_4.User_Timer1.TTime1", 0, , m_structSettings_4.User_Timer1.TTime1))
                m_structSettings_4.User_Timer1.TTime2 = FromTimeToNum(GetValueFromGridByName(dg_table, "m_structSettings_4.User_Timer1.TTime2", 0, , m_structSettings_4.User_Timer1.TTime2))
                m_structSettings_4.User_Timer1.Onn = GetValueFromGridByName(dg_table, "m_structSettings_4.User_Timer1.Onn", 0, , m_structSettings_4.User_Timer1.Onn)
                m_structSettings_4.User_Timer1.Off = GetValueFromGridByName(dg_table, "m_structSettings_4.User_Timer1.Off", 0, , m_structSettings_4.User_Timer1.Off)

                ' Cooling temperatures are converted back like the other temperatures, while
                ' To_Hum, On_Sec and Off_Sec are stored raw, as they were shown.
                m_structSettings_4.COOLING.Temp_On = Me.TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_4.COOLING.Temp_On", 0, , m_structSettings_4.COOLING.Temp_On))
                m_structSettings_4.COOLING.Temp_Off = Me.TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_4.COOLING.Temp_Off", 0, , m_structSettings_4.COOLING.Temp_Off))
                m_structSettings_4.COOLING.To_Hum = GetValueFromGridByName(dg_table, "m_structSettings_4.COOLING.To_Hum", 0, , m_structSettings_4.COOLING.To_Hum)
                m_structSettings_4.COOLING.On_Sec = GetValueFromGridByName(dg_table, "m_structSettings_4.COOLING.On_Sec", 0, , m_structSettings_4.COOLING.On_Sec)
                m_structSettings_4.COOLING.Off_Sec = GetValueFromGridByName(dg_table, "m_structSettings_4.COOLING.Off_Sec", 0, , m_structSettings_4.COOLING.Off_Sec)

                m_structSettings_4.On_Off_Fan1.Temp_On = Me.TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_4.On_Off_Fan1.Temp_On", 0, , m_structSettings_4.On_Off_Fan1.Temp_On))
                m_structSettings_4.On_Off_Fan1.Temp_Off = Me.TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_4.On_Off_Fan1.Temp_Off", 0, , m_structSettings_4.On_Off_Fan1.Temp_Off))
                m_structSettings_4.On_Off_Fan2.Temp_On = Me.TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_4.On_Off_Fan2.Temp_On", 0, , m_structSettings_4.On_Off_Fan2.Temp_On))
                m_structSettings_4.On_Off_Fan2.Temp_Off = Me.TempToTransmit(GetValueFromGridByName(dg_table, "m_structSettings_4.On_Off_Fan2.Temp_Off", 0, , m_structSettings_4.On_Off_Fan2.Temp_Off))
            End With
        Catch ex As Exception
            WriteErrorToFile("", "", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString, 0, False, "")
            ' A bare Throw passes on the same exception with its original stack trace after
            ' logging.
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Checks an edited cell only for version 5 tables, passing the row, column and table on
    ''' unchanged. Other versions accept any value.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Me.Table_Version = 5 Then
            ValueValidationVer5(row_num, col_num, dg_table)
        End If
    End Sub

    ''' <summary>
    ''' This table has no chart. The table, path and title go unused, and True is returned.
    ''' </summary>
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Return True
    End Function

    Private Sub ChangeChartValues(ByVal sender As Object, ByVal e As MouseEventArgs)
    End Sub

End Class
