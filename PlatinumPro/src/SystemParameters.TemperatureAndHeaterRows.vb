' Builds the rows of a datagridTable that show temperature curve, cycle heater, radiant heater and
' variable heater settings for SystemParameters. Both methods add rows one at a time, and each
' AddRow is paired with exactly one increase(row_num). Because row_num, header_row_index and
' Decimal_row_index are passed ByRef, the caller's counters carry on past the rows added here.
' Each data row puts a localized label in column 0, the shown value in column 1, a key naming the
' source field in column 2 and the row counter in column 3. Section headers are recorded in
' header_rows_list, rows shown through DiffToView in Decimal_rows, and choice rows are registered
' with define_grid_cell_combo.
Imports DalnoMex

Partial Public Class SystemParameters
	Inherits PlatinumPro.cPlatinumProTable

    'Class SystemParameters
#Region "Fields"

#End Region

#Region "sub"

    ''' <summary>
    ''' Fills in the temperature curve section and, in heater-off vent mode only, the cycle heater
    ''' and radiant heater sections. Without Heater_off it adds 3 rows: the header, Offset and
    ''' Reminder. With Heater_off and memory version 11 it adds 17 rows (3 + 5 curve rows +
    ''' Non_Brood_diff + 4 cycle heater + 4 radiant). With Heater_off and memory version 6 it adds
    ''' 12, because both version-dependent blocks are skipped.
    ''' </summary>
    Protected Sub UpdateTemperatueCurveSetInGrid(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table
            ' The header row's position is recorded in header_rows_list at the current header
            ' index before row_num is advanced past it. Unlike the later headers, this one leaves
            ' column 1 unset.
            .AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(increase(row_num), 0) = Language("Sys_Param_Temp_Curve_Header").ToString.ToUpper 'Temperature Set'
            .AddRow()
            ' Offset and Reminder are added whatever the vent mode.
            .Item(row_num, 0) = Language("Sys_TempCurve_Struct.Offset")   'Offset.Text
            .Item(row_num, 1) = DiffToView(m_objSys_Temp_Curve.m_structSysTempCurve.Offset) 'Offset.Text
            .Item(row_num, 2) = "Sys_TempCurve_Struct.Offset"
            ' Every row whose value goes through DiffToView is also inserted into Decimal_rows, so
            ' that list marks the converted difference rows.
            Decimal_rows.Insert(increase(Decimal_row_index), row_num) 'd()
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("Sys_TempCurve_Struct.Reminder")   'Reminder.Text
            .Item(row_num, 1) = DiffToView(m_objSys_Temp_Curve.m_structSysTempCurve.Reminder)  'Reminder.Text
            .Item(row_num, 2) = "Sys_TempCurve_Struct.Reminder"
            Decimal_rows.Insert(increase(Decimal_row_index), row_num) 'd()
            .Item(row_num, 3) = increase(row_num)

            ' All remaining temperature rows, including the cycle heater and radiant heater
            ' sections, appear only when VentMode is Heater_off.
            If VentMode = DalnoMex.VentMode.Heater_off Then
                .AddRow()
                .Item(row_num, 0) = Language("Sys_TempCurve_Struct.Target_Hyst")    'Target_Hyst.Text
                .Item(row_num, 1) = DiffToView(m_objSys_Temp_Curve.m_structSysTempCurve.Target_Hyst)
                .Item(row_num, 2) = "Sys_TempCurve_Struct.Target_Hyst"
                Decimal_rows.Insert(increase(Decimal_row_index), row_num) 'd()
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_TempCurve_Struct.Heater_Hyst")    'Heater_Hyst.Text
                .Item(row_num, 1) = DiffToView(m_objSys_Temp_Curve.m_structSysTempCurve.Heater_Hyst)
                .Item(row_num, 2) = "Sys_TempCurve_Struct.Heater_Hyst"
                Decimal_rows.Insert(increase(Decimal_row_index), row_num) 'd()
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_TempCurve_Struct.Temp_Comp_Percent")    'Temp_Comp_Percent.Text
                ' Temp_Comp_Percent is shown as stored, without DiffToView, so it is not added to
                ' Decimal_rows. The same holds for Min_On_Time, Ignition_Rad_Time and
                ' ResponseTime.
                .Item(row_num, 1) = m_objSys_Temp_Curve.m_structSysTempCurve.Temp_Comp_Percent
                .Item(row_num, 2) = "Sys_TempCurve_Struct.Temp_Comp_Percent"
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_TempCurve_Struct.Fast_Cool_respond")    'Fast_Cool_respond.Text
                .Item(row_num, 1) = DiffToView(m_objSys_Temp_Curve.m_structSysTempCurve.Fast_Cool_respond)
                .Item(row_num, 2) = "Sys_TempCurve_Struct.Fast_Cool_respond"
                Decimal_rows.Insert(increase(Decimal_row_index), row_num) 'd()
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_TempCurve_Struct.Min_Heater")    'Min_Heater.Text
                ' The stored Min_Heater number is appended to the key prefix "PP_Min_Vent_Combo"
                ' to look up the localized text of the chosen option, so each possible value needs
                ' a matching language entry.
                .Item(row_num, 1) = Language("PP_Min_Vent_Combo" & m_objSys_Temp_Curve.m_structSysTempCurve.Min_Heater)
                .Item(row_num, 2) = "Sys_TempCurve_Struct.Min_Heater"
                ' Column 3 is written with row_num directly here, because the increase for this
                ' row happens inside the define_grid_cell_combo call on the next line.
                .Item(row_num, 3) = row_num
                ' Registers this row in combo_rows under the same key prefix used for the
                ' displayed text above.
                Call define_grid_cell_combo(increase(row_num), 2, "PP_Min_Vent_Combo", combo_rows)
                ' Non_Brood_diff is left out only when the memory version is exactly 6.
                If m_intMemoryVersion <> 6 Then
                    .AddRow()
                    .Item(row_num, 0) = Language("Sys_TempCurve_Struct.Non_Brood_diff")    'Non_Brood_diff.Text
                    .Item(row_num, 1) = DiffToView(m_objSys_Temp_Curve.m_structSysTempCurve.Non_Brood_diff)
                    .Item(row_num, 2) = "Sys_TempCurve_Struct.Non_Brood_diff"
                    Decimal_rows.Insert(increase(Decimal_row_index), row_num) 'd()
                    .Item(row_num, 3) = increase(row_num)
                End If
                ' The cycle heater section (a header plus three rows) exists only from memory
                ' version 11 on.
                If m_intMemoryVersion >= 11 Then
                    .AddRow()
                    header_rows_list.Insert(increase(header_row_index), row_num)
                    .Item(row_num, 0) = Language("PP_Set_Points.Var_CycleHeater0").ToString.ToUpper '  "Cycle Heater Parameters"
                    ' The header's value cell is blanked, and row_num is advanced past the header
                    ' in the same statement.
                    .Item(increase(row_num), 1) = ""
                    .AddRow()
                    .Item(row_num, 0) = Language("m_objSysCycleHeater.Low_Diff") 'Cycle_Heater_Low_Diff
                    .Item(row_num, 1) = DiffToView(m_objSysCycleHeater.Low_Diff)
                    .Item(row_num, 2) = "m_objSysCycleHeater.Low_Diff"
                    Decimal_rows.Insert(increase(Decimal_row_index), row_num) 'd()
                    .Item(row_num, 3) = increase(row_num)
                    .AddRow()
                    .Item(row_num, 0) = Language("m_objSysCycleHeater.High_Diff") 'Cycle_Heater_High_Diff
                    .Item(row_num, 1) = DiffToView(m_objSysCycleHeater.High_Diff)
                    .Item(row_num, 2) = "m_objSysCycleHeater.High_Diff"
                    Decimal_rows.Insert(increase(Decimal_row_index), row_num) 'd()
                    .Item(row_num, 3) = increase(row_num)
                    .AddRow()
                    .Item(row_num, 0) = Language("m_objSysCycleHeater.Min_On_Time") 'Cycle_Heater_Min_ON_Time
                    .Item(row_num, 1) = m_objSysCycleHeater.Min_On_Time
                    .Item(row_num, 2) = "m_objSysCycleHeater.Min_On_Time"
                    .Item(row_num, 3) = increase(row_num)
                End If

                ' The radiant heater section is still inside the Heater_off branch, so it never
                ' shows in other vent modes.
                .AddRow()
                header_rows_list.Insert(increase(header_row_index), row_num)
                .Item(row_num, 0) = Language("Sys_Param_Radiant_Header").ToString.ToUpper 'Radiation Heaters'
                .Item(increase(row_num), 1) = ""

                .AddRow()
                .Item(row_num, 0) = Language("Sys_RadiantHeaters_Struct.Rad_Diff")
                .Item(row_num, 1) = DiffToView(m_objSys_RadiantHeaters.m_structRadiantHeaters.Rad_Diff)
                .Item(row_num, 2) = "Sys_RadiantHeaters_Struct.Rad_Diff"
                Decimal_rows.Insert(increase(Decimal_row_index), row_num) 'd()
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_RadiantHeaters_Struct.High_Rad_Diff")
                .Item(row_num, 1) = DiffToView(m_objSys_RadiantHeaters.m_structRadiantHeaters.High_Rad_Diff)
                .Item(row_num, 2) = "Sys_RadiantHeaters_Struct.High_Rad_Diff"
                Decimal_rows.Insert(increase(Decimal_row_index), row_num) 'd()
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_RadiantHeaters_Struct.Ignition_Rad_Time")
                .Item(row_num, 1) = m_objSys_RadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time
                .Item(row_num, 2) = "Sys_RadiantHeaters_Struct.Ignition_Rad_Time"
                .Item(row_num, 3) = increase(row_num)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Adds the variable heater header and then one of several row sets. The set is chosen first by
    ''' the table version, then by the program's heat mode, then by the controller type. The header
    ''' is always added, and between 2 and 4 value rows follow it.
    ''' </summary>
    Protected Sub UpdateVariableHeaterSetInGrid(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table
            .AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(row_num, 0) = Language("Sys_Param_VariableHeaters_Header").ToString.ToUpper  'Variable Heaters '
            .Item(increase(row_num), 1) = ""

            ' Table versions 1 and 2 show the low/high output differences and the heat-mode
            ' choice. Any other version falls to the heat-mode and controller checks below.
            Select Case m_objSys_VariabletHeaters.Table_Version
                Case 1, 2
                    .AddRow()
                    .Item(row_num, 0) = Language("Sys_VariableHeaters_Struct.Low_Output_Temp_Diff")
                    .Item(row_num, 1) = DiffToView(m_objSys_VariabletHeaters.LowOutputTemperatureDiff)
                    .Item(row_num, 2) = "Sys_VariableHeaters_Struct.Low_Output_Temp_Diff"
                    Decimal_rows.Insert(increase(Decimal_row_index), row_num) 'd()
                    .Item(row_num, 3) = increase(row_num)

                    .AddRow()
                    .Item(row_num, 0) = Language("Sys_VariableHeaters_Struct.High_Output_Temp_Diff")
                    .Item(row_num, 1) = DiffToView(m_objSys_VariabletHeaters.HighOutputTemperatureDiff)
                    .Item(row_num, 2) = "Sys_VariableHeaters_Struct.High_Output_Temp_Diff"
                    Decimal_rows.Insert(increase(Decimal_row_index), row_num) 'd()
                    .Item(row_num, 3) = increase(row_num)

                    .AddRow()
                    .Item(row_num, 0) = Language("Sys_VariableHeaters_Struct.VarHeatMode")
                    ' As with Min_Heater, the stored VarHeatMode number is appended to
                    ' "PP_VarHeatMode" to select the localized option text. The row is then
                    ' registered as a combo under the same prefix.
                    .Item(row_num, 1) = Language("PP_VarHeatMode" & m_objSys_VariabletHeaters.VarHeatMode)
                    .Item(row_num, 2) = "Sys_VariableHeaters_Struct.VarHeatMode"

                    .Item(row_num, 3) = row_num
                    Call define_grid_cell_combo(increase(row_num), 1, "PP_VarHeatMode", combo_rows)

                    ' Only table version 2 adds ResponseTime, so version 1 yields 3 value rows and
                    ' version 2 yields 4.
                    If m_objSys_VariabletHeaters.Table_Version = 2 Then
                        .AddRow()
                        .Item(row_num, 0) = Language("Sys_VariableHeaters_Struct.ResponseTime")
                        .Item(row_num, 1) = m_objSys_VariabletHeaters.ResponseTime
                        .Item(row_num, 2) = "Sys_VariableHeaters_Struct.ResponseTime"
                        .Item(row_num, 3) = increase(row_num)
                    End If
                Case Else
                    ' For newer table versions in Modulating heat mode, only the low and high
                    ' output differences are shown, whatever the controller type.
                    If m_objProgramSetup.HeatMode = DalnoMex.VarHeatMode.Modulating Then
                        .AddRow()
                        .Item(row_num, 0) = Language("Sys_VariableHeaters_Struct.Low_Output_Temp_Diff")
                        .Item(row_num, 1) = DiffToView(m_objSys_VariabletHeaters.LowOutputTemperatureDiff)
                        .Item(row_num, 2) = "Sys_VariableHeaters_Struct.Low_Output_Temp_Diff"
                        Decimal_rows.Insert(increase(Decimal_row_index), row_num) 'd()
                        .Item(row_num, 3) = increase(row_num)
                        .AddRow()
                        .Item(row_num, 0) = Language("Sys_VariableHeaters_Struct.High_Output_Temp_Diff")
                        .Item(row_num, 1) = DiffToView(m_objSys_VariabletHeaters.HighOutputTemperatureDiff)
                        .Item(row_num, 2) = "Sys_VariableHeaters_Struct.High_Output_Temp_Diff"
                        Decimal_rows.Insert(increase(Decimal_row_index), row_num) 'd()
                        .Item(row_num, 3) = increase(row_num)
                    Else
                        ' In non-modulating mode, IBC and System96 controllers still show the
                        ' low/high output differences. Every other controller type shows the
                        ' above/below heat differences plus ResponseTime instead.
                        Select Case m_enumPlatinumType
                            Case ControllerType.IBC, ControllerType.System96
                                .AddRow()
                                .Item(row_num, 0) = Language("Sys_VariableHeaters_Struct.Low_Output_Temp_Diff")
                                .Item(row_num, 1) = DiffToView(m_objSys_VariabletHeaters.LowOutputTemperatureDiff)
                                .Item(row_num, 2) = "Sys_VariableHeaters_Struct.Low_Output_Temp_Diff"
                                Decimal_rows.Insert(increase(Decimal_row_index), row_num) 'd()
                                .Item(row_num, 3) = increase(row_num)
                                .AddRow()
                                .Item(row_num, 0) = Language("Sys_VariableHeaters_Struct.High_Output_Temp_Diff")
                                .Item(row_num, 1) = DiffToView(m_objSys_VariabletHeaters.HighOutputTemperatureDiff)
                                .Item(row_num, 2) = "Sys_VariableHeaters_Struct.High_Output_Temp_Diff"
                                Decimal_rows.Insert(increase(Decimal_row_index), row_num) 'd()
                                .Item(row_num, 3) = increase(row_num)
                            ' This branch gives 3 value rows. The two differences go through
                            ' DiffToView and into Decimal_rows, while ResponseTime is shown as
                            ' stored.
                            Case Else
                                .AddRow()
                                .Item(row_num, 0) = Language("Sys_VariableHeaters_Struct.Diff_Above_Heat")
                                .Item(row_num, 1) = DiffToView(m_objSys_VariabletHeaters.DiffAboveHeat)
                                .Item(row_num, 2) = "Sys_VariableHeaters_Struct.Diff_Above_Heat"
                                Decimal_rows.Insert(increase(Decimal_row_index), row_num) 'd()
                                .Item(row_num, 3) = increase(row_num)
                                .AddRow()
                                .Item(row_num, 0) = Language("Sys_VariableHeaters_Struct.Diff_Below_Heat")
                                .Item(row_num, 1) = DiffToView(m_objSys_VariabletHeaters.DiffBelowHeat)
                                .Item(row_num, 2) = "Sys_VariableHeaters_Struct.Diff_Below_Heat"
                                Decimal_rows.Insert(increase(Decimal_row_index), row_num) 'd()
                                .Item(row_num, 3) = increase(row_num)
                                .AddRow()
                                .Item(row_num, 0) = Language("Sys_VariableHeaters_Struct.ResponseTime")
                                .Item(row_num, 1) = m_objSys_VariabletHeaters.ResponseTime
                                .Item(row_num, 2) = "Sys_VariableHeaters_Struct.ResponseTime"
                                .Item(row_num, 3) = increase(row_num)
                        End Select
                    End If
            End Select
        End With

    End Sub

#End Region

End Class
