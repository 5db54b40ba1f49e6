' Fills rows of a parameter grid with the cooling pad, fogger and curtain calibration settings,
' one labelled row per setting. Both methods take the grid and four counters by reference and
' append rows with AddRow. Each setting row gets a localized label in column 0, the display value
' in column 1, the parameter key in column 2 and a row value in column 3. Section headers are
' recorded in header_rows_list, rows with values from DiffToView or TempToView in Decimal_rows,
' and yes/no rows go through define_grid_cell_combo. The layout depends on each table's
' Table_Version, and the ByRef counters leave each method at the positions the next section writes
' from.
Imports DalnoMex.Utilities

Partial Public Class SystemParameters
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Appends the cooling pad section and then the foggers section. Cool pad version 1 gives 6
    ''' setting rows. Other cool pad versions give 7 rows, then a flush subheader with 2 more rows.
    ''' Foggers version 1 gives 4 rows and other versions give 6. Counting the two section headers,
    ''' the method makes 12 AddRow calls when both tables are version 1 and 18 when neither is.
    ''' </summary>
    Protected Overridable Sub UpdateCoolPadAndFoggersSetInGrid(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table
            Dim V As Object
            dg_table.AddRow()
            ' The header's row is inserted at the slot given by increase(header_row_index), so
            ' header_rows_list follows grid order. Columns 2 and 3 are left unset, so a header row
            ' carries no parameter key.
            Me.header_rows_list.Insert(increase(header_row_index), row_num)
            .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_Param_Cool_Pad_Header").ToString.ToUpper
            ' This is the header row's only increase(row_num) call. The next block writes its
            ' cells at whatever row_num holds after it, so every row block has to keep exactly one
            ' call that passes row_num to increase.
            .m_struct_cell(increase(row_num), 1) = ""

            ' Table_Version is read through a cast to SolnoLio.cTable. Only the value 1 selects
            ' the first layout; any other value, including an unexpected one, falls to Case Else.
            Select Case DirectCast(Me.m_objSys_CoolPad, SolnoLio.cTable).Table_Version
                Case 1
                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_CoolPad_Struct.Cool_Temp_Hyst")
                    .m_struct_cell(row_num, 1) = Me.DiffToView(Me.m_objSys_CoolPad.CoolTempHyst)
                    .m_struct_cell(row_num, 2) = "Sys_CoolPad_Struct.Cool_Temp_Hyst"
                    ' Rows whose value comes from DiffToView are inserted into Decimal_rows at the
                    ' slot given by increase(Decimal_row_index). Rows shown as rounded whole
                    ' numbers, times or raw values are left out of that list.
                    Me.Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                    .m_struct_cell(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_CoolPad_Struct.Cool_Hum_Hyst")
                    ' The {0:0} format rounds to a whole number with no decimals, so a stored 2.6
                    ' shows as "3" and 2.4 as "2".
                    .m_struct_cell(row_num, 1) = String.Format("{0:0}", Me.m_objSys_CoolPad.CoolHumHyst)
                    .m_struct_cell(row_num, 2) = "Sys_CoolPad_Struct.Cool_Hum_Hyst"
                    .m_struct_cell(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_CoolPad_Struct.Cool_Flush_Time")
                    V = Me.m_objSys_CoolPad.CoolFlushTime
                    .m_struct_cell(row_num, 1) = FromNumToTime(V)
                    .m_struct_cell(row_num, 2) = "Sys_CoolPad_Struct.Cool_Flush_Time"
                    .m_struct_cell(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_CoolPad_Struct.Cool_Flush_Duration")
                    ' The duration is assigned as stored, with no formatting, unlike the rounded
                    ' humidity row above.
                    .m_struct_cell(row_num, 1) = Me.m_objSys_CoolPad.CoolFlushDuration
                    .m_struct_cell(row_num, 2) = "Sys_CoolPad_Struct.Cool_Flush_Duration"
                    .m_struct_cell(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_CoolPad_Struct.Cool_PadDiff")
                    .m_struct_cell(row_num, 1) = Me.DiffToView(Me.m_objSys_CoolPad.CoolPadDiff)
                    .m_struct_cell(row_num, 2) = "Sys_CoolPad_Struct.Cool_PadDiff"
                    Me.Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                    .m_struct_cell(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_CoolPad_Struct.Cool_Min_Level")
                    .m_struct_cell(row_num, 1) = Me.m_objSys_CoolPad.CoolMinLevel
                    .m_struct_cell(row_num, 2) = "Sys_CoolPad_Struct.Cool_Min_Level"
                    .m_struct_cell(row_num, 3) = increase(row_num)

                ' This layout replaces the single minimum level row with four per-pad minimum
                ' levels. It also moves flush time and duration under their own uppercase
                ' subheader, which is registered in header_rows_list like the section header.
                Case Else
                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_CoolPad_Struct.Cool_Temp_Hyst")
                    .m_struct_cell(row_num, 1) = Me.DiffToView(Me.m_objSys_CoolPad.CoolTempHyst)
                    .m_struct_cell(row_num, 2) = "Sys_CoolPad_Struct.Cool_Temp_Hyst"
                    Me.Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                    .m_struct_cell(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_CoolPad_Struct.Cool_Hum_Hyst")
                    .m_struct_cell(row_num, 1) = String.Format("{0:0}", Me.m_objSys_CoolPad.CoolHumHyst)
                    .m_struct_cell(row_num, 2) = "Sys_CoolPad_Struct.Cool_Hum_Hyst"
                    .m_struct_cell(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_CoolPad_Struct.Cool_PadDiff")
                    .m_struct_cell(row_num, 1) = Me.DiffToView(Me.m_objSys_CoolPad.CoolPadDiff)
                    .m_struct_cell(row_num, 2) = "Sys_CoolPad_Struct.Cool_PadDiff"
                    Me.Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                    .m_struct_cell(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_CoolPad_Struct.CoolPad1")
                    .m_struct_cell(row_num, 1) = Me.m_objSys_CoolPad.CoolMinLevelPad1
                    .m_struct_cell(row_num, 2) = "Sys_CoolPad_Struct.CoolPad1"
                    .m_struct_cell(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_CoolPad_Struct.CoolPad2")
                    .m_struct_cell(row_num, 1) = Me.m_objSys_CoolPad.CoolMinLevelPad2
                    .m_struct_cell(row_num, 2) = "Sys_CoolPad_Struct.CoolPad2"
                    .m_struct_cell(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_CoolPad_Struct.CoolPad3")
                    .m_struct_cell(row_num, 1) = Me.m_objSys_CoolPad.CoolMinLevelPad3
                    .m_struct_cell(row_num, 2) = "Sys_CoolPad_Struct.CoolPad3"
                    .m_struct_cell(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_CoolPad_Struct.CoolPad4")
                    .m_struct_cell(row_num, 1) = Me.m_objSys_CoolPad.CoolMinLevelPad4
                    .m_struct_cell(row_num, 2) = "Sys_CoolPad_Struct.CoolPad4"
                    .m_struct_cell(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    ' This subheader takes a header slot in the middle of the section, so this
                    ' layout uses one more entry in header_rows_list than version 1 does.
                    Me.header_rows_list.Insert(increase(header_row_index), row_num)
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_CoolPad_Struct.CoolPadFlash").ToString.ToUpper
                    .m_struct_cell(increase(row_num), 1) = ""

                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_CoolPad_Struct.Cool_Flush_Time")
                    V = Me.m_objSys_CoolPad.CoolFlushTime
                    .m_struct_cell(row_num, 1) = FromNumToTime(V)
                    .m_struct_cell(row_num, 2) = "Sys_CoolPad_Struct.Cool_Flush_Time"
                    .m_struct_cell(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_CoolPad_Struct.Cool_Flush_Duration")
                    .m_struct_cell(row_num, 1) = Me.m_objSys_CoolPad.CoolFlushDuration
                    .m_struct_cell(row_num, 2) = "Sys_CoolPad_Struct.Cool_Flush_Duration"
                    .m_struct_cell(row_num, 3) = increase(row_num)

            End Select

            dg_table.AddRow()
            Me.header_rows_list.Insert(increase(header_row_index), row_num)
            .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_Param_Foggers_Header").ToString.ToUpper
            .m_struct_cell(increase(row_num), 1) = ""

            ' Version 1 of the foggers table is read from m_structFoggers and any other version
            ' from m_structFoggers_New. Each branch reads only its own structure, so a row added
            ' to one layout has to name the matching structure.
            Select Case DirectCast(Me.m_objSys_Foggers, SolnoLio.cTable).Table_Version
                Case 1
                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_Foggers_Struct.Foog_Temp_Hyst")
                    .m_struct_cell(row_num, 1) = Me.DiffToView(Me.m_objSys_Foggers.m_structFoggers.Foog_Temp_Hyst)
                    .m_struct_cell(row_num, 2) = "Sys_Foggers_Struct.Foog_Temp_Hyst"
                    Me.Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                    .m_struct_cell(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_Foggers_Struct.Foog_Hum_Hyst")
                    ' The fogger humidity hysteresis is assigned as stored here, whereas the cool
                    ' pad humidity row is rounded with {0:0}.
                    .m_struct_cell(row_num, 1) = Me.m_objSys_Foggers.m_structFoggers.Foog_Hum_Hyst
                    .m_struct_cell(row_num, 2) = "Sys_Foggers_Struct.Foog_Hum_Hyst"
                    .m_struct_cell(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_Foggers_Struct.FoggMinLevel")
                    .m_struct_cell(row_num, 1) = Me.m_objSys_Foggers.m_structFoggers.FoggMinLevel
                    .m_struct_cell(row_num, 2) = "Sys_Foggers_Struct.FoggMinLevel"
                    .m_struct_cell(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_Foggers_Struct.FoggMaxLevel")
                    .m_struct_cell(row_num, 1) = Me.m_objSys_Foggers.m_structFoggers.FoggMaxLevel
                    .m_struct_cell(row_num, 2) = "Sys_Foggers_Struct.FoggMaxLevel"
                    .m_struct_cell(row_num, 3) = increase(row_num)

                Case Else
                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_Foggers_Struct.Foog_Temp_Hyst")
                    .m_struct_cell(row_num, 1) = Me.DiffToView(Me.m_objSys_Foggers.m_structFoggers_New.Foog_Temp_Hyst)
                    .m_struct_cell(row_num, 2) = "Sys_Foggers_Struct.Foog_Temp_Hyst"
                    Me.Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                    .m_struct_cell(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_Foggers_Struct.Foog_Hum_Hyst")
                    .m_struct_cell(row_num, 1) = Me.m_objSys_Foggers.m_structFoggers_New.Foog_Hum_Hyst
                    .m_struct_cell(row_num, 2) = "Sys_Foggers_Struct.Foog_Hum_Hyst"
                    .m_struct_cell(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_Foggers_Struct.FoggMinLevel")
                    .m_struct_cell(row_num, 1) = Me.m_objSys_Foggers.m_structFoggers_New.FoggMinLevel
                    .m_struct_cell(row_num, 2) = "Sys_Foggers_Struct.FoggMinLevel"
                    .m_struct_cell(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_Foggers_Struct.FoggMaxLevel")
                    .m_struct_cell(row_num, 1) = Me.m_objSys_Foggers.m_structFoggers_New.FoggMaxLevel
                    .m_struct_cell(row_num, 2) = "Sys_Foggers_Struct.FoggMaxLevel"
                    .m_struct_cell(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_Foggers_Struct.EnableRotation")
                    ' The yes/no label is found by appending the stored value to "PP_Yes_No", so a
                    ' value of 1 looks up the key "PP_Yes_No1". Column 3 takes row_num directly,
                    ' and this row's increase(row_num) call is instead the first argument of
                    ' define_grid_cell_combo. That call receives column 1, the name EnableRotation
                    ' and combo_rows.
                    .m_struct_cell(row_num, 1) = Me.Language.Item("PP_Yes_No" & Me.m_objSys_Foggers.m_structFoggers_New.EnableRotation)
                    .m_struct_cell(row_num, 2) = "Sys_Foggers_Struct.EnableRotation"
                    .m_struct_cell(row_num, 3) = row_num
                    define_grid_cell_combo(increase(row_num), 1, "EnableRotation", Me.combo_rows, Nothing, Nothing)

                    dg_table.AddRow()
                    .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_Foggers_Struct.Fogg_Diff")
                    .m_struct_cell(row_num, 1) = Me.DiffToView(Me.m_objSys_Foggers.m_structFoggers_New.Fogg_Diff)
                    .m_struct_cell(row_num, 2) = "Sys_Foggers_Struct.Fogg_Diff"
                    Me.Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                    .m_struct_cell(row_num, 3) = increase(row_num)

            End Select
        End With

    End Sub

    ''' <summary>
    ''' Appends the curtain calibration section: one uppercase header and six setting rows, 7 AddRow
    ''' calls in all, with no version branching. Both times go through FromNumToTime, and the step
    ''' and proximity edge values are rounded to whole numbers. Power-up calibration is a yes/no
    ''' combo row, and the outside temperature threshold is the only row added to Decimal_rows.
    ''' </summary>
    Protected Overridable Sub UpdateCurtainCalibrationSetInGrid(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table
            Dim V As Object
            dg_table.AddRow()
            Me.header_rows_list.Insert(increase(header_row_index), row_num)
            .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_Param_Curtain_Calibration_Header").ToString.ToUpper
            .m_struct_cell(increase(row_num), 1) = ""

            dg_table.AddRow()
            .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_structCurtainCalibration.FromTime")
            ' The stored time is placed in the Object variable V before FromNumToTime is called,
            ' the same pattern the flush time rows use.
            V = Me.m_objSysCurtainCalibration.From_Time
            .m_struct_cell(row_num, 1) = FromNumToTime(V)
            .m_struct_cell(row_num, 2) = "Sys_structCurtainCalibration.FromTime"
            .m_struct_cell(row_num, 3) = increase(row_num)

            dg_table.AddRow()
            .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_structCurtainCalibration.ToTime")
            V = Me.m_objSysCurtainCalibration.To_Time
            .m_struct_cell(row_num, 1) = FromNumToTime(V)
            .m_struct_cell(row_num, 2) = "Sys_structCurtainCalibration.ToTime"
            .m_struct_cell(row_num, 3) = increase(row_num)

            dg_table.AddRow()
            .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_structCurtainCalibration.CurtainStep")
            ' The {0:0} format shows the step with no decimals, so a stored 12.7 appears as "13".
            .m_struct_cell(row_num, 1) = String.Format("{0:0}", Me.m_objSysCurtainCalibration.Curtain_Step)
            .m_struct_cell(row_num, 2) = "Sys_structCurtainCalibration.CurtainStep"
            .m_struct_cell(row_num, 3) = increase(row_num)

            dg_table.AddRow()
            .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_structCurtainCalibration.PowerUpCalib")
            .m_struct_cell(row_num, 1) = Me.Language.Item("PP_Yes_No" & Me.m_objSysCurtainCalibration.Power_Up_Calib)
            .m_struct_cell(row_num, 2) = "Sys_structCurtainCalibration.PowerUpCalib"
            .m_struct_cell(row_num, 3) = row_num
            ' As in the fogger rotation row, column 3 takes row_num directly. The row's
            ' increase(row_num) call is the first argument of define_grid_cell_combo, with
            ' PowerUpCalib as the combo name and combo_rows as the list.
            define_grid_cell_combo(increase(row_num), 1, "PowerUpCalib", Me.combo_rows, Nothing, Nothing)

            dg_table.AddRow()
            .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_structCurtainCalibration.Prox2Edge")
            .m_struct_cell(row_num, 1) = String.Format("{0:0}", Me.m_objSysCurtainCalibration.Prox2_Edge)
            .m_struct_cell(row_num, 2) = "Sys_structCurtainCalibration.Prox2Edge"
            .m_struct_cell(row_num, 3) = increase(row_num)

            dg_table.AddRow()
            .m_struct_cell(row_num, 0) = Me.Language.Item("Sys_structCurtainCalibration.CloseBelowOutTemp")
            ' TempToView is called with True here, while the other Decimal_rows entries use
            ' DiffToView. This row is still inserted into Decimal_rows through
            ' increase(Decimal_row_index), keeping that list in grid order.
            .m_struct_cell(row_num, 1) = Me.TempToView(Me.m_objSysCurtainCalibration.Close_Below_Out_Temp, True)
            .m_struct_cell(row_num, 2) = "Sys_structCurtainCalibration.CloseBelowOutTemp"
            Me.Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .m_struct_cell(row_num, 3) = increase(row_num)

        End With

    End Sub

End Class
