' Fills a settings grid with the standard-mode system parameter rows for CO2, ammonia, static
' pressure, temperature and timers, stir fans and radiant heaters. Each method appends one
' section: a header row whose index goes into header_rows_list, then one row per setting. Each
' setting row holds the localized label in column 0, the current value in column 1, the setting's
' key string in column 2 and the row number in column 3. The row counter and the header and
' decimal indexes are passed ByRef, so sections can be called one after another and each continues
' from where the previous one left the counters. Rows whose value is picked from a list are
' registered through define_grid_cell_combo with a list name, and rows whose value goes through
' DiffToView are recorded in Decimal_rows.
Option Strict Off
Option Explicit On

Imports DalnoMex

Partial Public Class SystemParameters
    Inherits cPlatinumProTable



    ''' <summary>
    ''' Appends the CO2 section: a header, the delay before treatment, the minimum off time and the
    ''' below-heat treatment choice, all read from m_objSys_CO2_STD.
    ''' </summary>
    Protected Sub UpdateCo2SetInGridForSTD(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        ' Sys_Param_CO2
        With dg_table
            .AddRow()
            ' The header row's index is inserted into header_rows_list at the slot given by
            ' header_row_index, which is shared ByRef across sections and passed through increase
            ' like row_num.
            header_rows_list.Insert(increase(header_row_index), row_num)

            ' This header fills only column 0, with uppercased text, and advances row_num in the
            ' same statement, so the next AddRow block writes to a fresh row.
            .Item(increase(row_num), 0, -1) = Language("Sys_Param_CO2_Header").ToString.ToUpper

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_CO2_STD.DelayBeforeTreatment")
            .Item(row_num, 1, -1) = Me.m_objSys_CO2_STD.Delay
            .Item(row_num, 2, -1) = "Sys_CO2_STD.DelayBeforeTreatment"
            ' Plain value rows pass row_num through increase in the column 3 assignment. Combo
            ' rows instead write row_num to column 3 and pass it through increase in the
            ' define_grid_cell_combo call, so every row passes the counter through increase
            ' exactly once.
            .Item(row_num, 3, -1) = increase(row_num)

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_CO2_STD.CycleMinimumOFFtime")
            .Item(row_num, 1, -1) = Me.m_objSys_CO2_STD.MinOffTime
            .Item(row_num, 2, -1) = "Sys_CO2_STD.CycleMinimumOFFtime"
            .Item(row_num, 3, -1) = increase(row_num)

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_CO2_STD.TreatmentbelowHeat")
            ' The display text comes from a localization key built by appending the stored value;
            ' for example, BelowHeat = 1 looks up "PP_Yes_No1". The combo registered next uses the
            ' "HumTreatmentSTD" list for the choices.
            .Item(row_num, 1, -1) = Language("PP_Yes_No" & Me.m_objSys_CO2_STD.BelowHeat)
            .Item(row_num, 2, -1) = "Sys_CO2_STD.TreatmentbelowHeat"
            .Item(row_num, 3, -1) = row_num
            ' Registers the row with combo_rows under the "HumTreatmentSTD" list. row_num passes
            ' through increase as part of this call, which ends the row.
            define_grid_cell_combo(increase(row_num), 1, "HumTreatmentSTD", combo_rows, Nothing, Nothing)


        End With

    End Sub

    ''' <summary>
    ''' Appends the ammonia section with the same four-row layout as the CO2 section, reading its
    ''' values from m_objSys_Ammonia_STD and using the ammonia keys.
    ''' </summary>
    Protected Sub UpdateAmmoniaSetInGridForSTD(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        ' Sys_Param_Ammonia
        With dg_table
            .AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)

            .Item(increase(row_num), 0, -1) = Language("Sys_Param_Ammonia_Header").ToString.ToUpper

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_Ammonia_STD.DelayBeforeTreatment")
            .Item(row_num, 1, -1) = Me.m_objSys_Ammonia_STD.Delay
            .Item(row_num, 2, -1) = "Sys_Ammonia_STD.DelayBeforeTreatment"
            .Item(row_num, 3, -1) = increase(row_num)

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_Ammonia_STD.CycleMinimumOFFtime")
            .Item(row_num, 1, -1) = Me.m_objSys_Ammonia_STD.MinOffTime
            .Item(row_num, 2, -1) = "Sys_Ammonia_STD.CycleMinimumOFFtime"
            .Item(row_num, 3, -1) = increase(row_num)

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_Ammonia_STD.TreatmentbelowHeat")
            ' Same key-building pattern as the CO2 row: the BelowHeat value is appended to
            ' "PP_Yes_No" to choose the shown text.
            .Item(row_num, 1, -1) = Language("PP_Yes_No" & Me.m_objSys_Ammonia_STD.BelowHeat)
            .Item(row_num, 2, -1) = "Sys_Ammonia_STD.TreatmentbelowHeat"
            .Item(row_num, 3, -1) = row_num
            define_grid_cell_combo(increase(row_num), 1, "HumTreatmentSTD", combo_rows, Nothing, Nothing)

        End With

    End Sub

    ''' <summary>
    ''' Appends the static pressure section: a header followed by nine settings, all read from
    ''' m_structSysPressure. The settings mix plain numbers, Yes/No combos, a minimum-vent combo and
    ''' a tunnel-fan selection.
    ''' </summary>
    Protected Sub UpdatePressureSetInGridForSTD(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        ' Sys_Param_Pressuer
        With dg_table
            .AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(row_num, 0, -1) = Language("Sys_Param_Pressuer_Header").ToString.ToUpper
            ' Unlike the CO2 and ammonia headers, this header also writes an empty string to
            ' column 1, and that second assignment is the one that passes row_num through
            ' increase.
            .Item(increase(row_num), 1, -1) = ""
            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_StaticPressure_Struct.Wind_Gust")
            .Item(row_num, 1, -1) = Me.m_objSys_StaticPressure.m_structSysPressure.Wind_Gust
            .Item(row_num, 2, -1) = "Sys_StaticPressure_Struct.Wind_Gust"
            .Item(row_num, 3, -1) = increase(row_num)

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_StaticPressure_Struct.Tunnel_press")
            ' The Yes/No text key is built from the stored value, such as Tunnel_press = 0 giving
            ' "PP_Yes_No0", and the combo uses the "PP_Yes_No" list.
            .Item(row_num, 1, -1) = Language("PP_Yes_No" & Me.m_objSys_StaticPressure.m_structSysPressure.Tunnel_press)
            .Item(row_num, 2, -1) = "Sys_StaticPressure_Struct.Tunnel_press"
            .Item(row_num, 3, -1) = row_num
            define_grid_cell_combo(increase(row_num), 1, "PP_Yes_No", combo_rows, Nothing, Nothing)

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_StaticPressure_Struct.TransitionTunnel")
            .Item(row_num, 1, -1) = Language("PP_Yes_No" & Me.m_objSys_StaticPressure.m_structSysPressure.TransitionTunnel)
            .Item(row_num, 2, -1) = "Sys_StaticPressure_Struct.TransitionTunnel"
            .Item(row_num, 3, -1) = row_num
            define_grid_cell_combo(increase(row_num), 1, "PP_Yes_No", combo_rows, Nothing, Nothing)

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_StaticPressure_Struct.SideVent")
            ' The display key prefix is "PP_Min_Vent_Press_Combo", while the combo list passed
            ' below is named "PP_Min_Vent_Press". For SideVent = 2, the cell shows
            ' Language("PP_Min_Vent_Press_Combo2").
            .Item(row_num, 1, -1) = Language("PP_Min_Vent_Press_Combo" & Me.m_objSys_StaticPressure.m_structSysPressure.SideVent)
            .Item(row_num, 2, -1) = "Sys_StaticPressure_Struct.SideVent"
            .Item(row_num, 3, -1) = row_num
            define_grid_cell_combo(increase(row_num), 1, "PP_Min_Vent_Press", combo_rows, Nothing, Nothing)


            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_StaticPressure_Struct.PressEmergencyDelay")
            .Item(row_num, 1, -1) = Me.m_objSys_StaticPressure.m_structSysPressure.PressEmergencyDelay
            .Item(row_num, 2, -1) = "Sys_StaticPressure_Struct.PressEmergencyDelay"
            .Item(row_num, 3, -1) = increase(row_num)

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_StaticPressure_Struct.EmergecyOpen")
            .Item(row_num, 1, -1) = Me.m_objSys_StaticPressure.m_structSysPressure.EmergecyOpen
            .Item(row_num, 2, -1) = "Sys_StaticPressure_Struct.EmergecyOpen"
            .Item(row_num, 3, -1) = increase(row_num)

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_StaticPressure_Struct.STD_MinTunLevel")
            .Item(row_num, 1, -1) = Me.m_objSys_StaticPressure.m_structSysPressure.STD_MinTunLevel
            .Item(row_num, 2, -1) = "Sys_StaticPressure_Struct.STD_MinTunLevel"
            .Item(row_num, 3, -1) = increase(row_num)

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_StaticPressure_Struct.TR_Start_Fan")
            .Item(row_num, 1, -1) = Me.m_objSys_StaticPressure.m_structSysPressure.TR_Start_Fan
            .Item(row_num, 2, -1) = "Sys_StaticPressure_Struct.TR_Start_Fan"
            .Item(row_num, 3, -1) = increase(row_num)

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_StaticPressure_Struct.SecondPressureFan")
            ' The stored SecondPressureFanVer2 value is used as an index into m_listTunnelFan, so
            ' the cell shows that list entry rather than the number. The column 2 key omits the
            ' Ver2 suffix.
            .Item(row_num, 1, -1) = m_listTunnelFan(Me.m_objSys_StaticPressure.m_structSysPressure.SecondPressureFanVer2)
            .Item(row_num, 2, -1) = "Sys_StaticPressure_Struct.SecondPressureFan"
            .Item(row_num, 3, -1) = row_num
            ' Instead of the 1 passed by the other combos, the second argument adds the relay
            ' count of the ExhaustFan group, the relay count of the TunnelFan group and one. For
            ' example, 4 exhaust relays and 2 tunnel relays give 7.
            define_grid_cell_combo(increase(row_num), m_objDevicesGroupsManager.MaxDevicesInGroup("ExhaustFan", TypeOfIO.Relay) + m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelFan", TypeOfIO.Relay) + 1, "PressureTunnel", combo_rows, Nothing, Nothing)

        End With

    End Sub


    ''' <summary>
    ''' Appends the temperature and timer section. The minimum tunnel fan value and the non-brood
    ''' difference come from the temperature curve, and the tunnel exit delay comes from the
    ''' ventilation levels object.
    ''' </summary>
    Protected Sub UpdateTempTimerSetInGridForSTD(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        ' Sys_Param_Temp_And_Timer
        With dg_table
            .AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(row_num, 0, -1) = Language("Sys_Param_Temp_And_Timer_Header").ToString.ToUpper
            .Item(increase(row_num), 1, -1) = ""

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_TempCurve_Struct.Min_Tun_Fan_On")
            .Item(row_num, 1, -1) = Me.m_objSys_Temp_Curve.m_structSysTempCurve.Min_Tun_Fan_On
            .Item(row_num, 2, -1) = "Sys_TempCurve_Struct.Min_Tun_Fan_On"
            .Item(row_num, 3, -1) = increase(row_num)

            'Sys_VentLevels_Struct
            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_VentLevels_Struct.Tunnel_Exit_Delay")
            .Item(row_num, 1, -1) = Me.m_objSys_VentilationLevels.TunnelExitDelay
            .Item(row_num, 2, -1) = "Sys_VentLevels_Struct.Tunnel_Exit_Delay"
            .Item(row_num, 3, -1) = increase(row_num)

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_TempCurve_Struct.Non_Brood_diff")
            ' The difference is converted for display by DiffToView. Its row index is inserted
            ' into Decimal_rows before row_num passes through increase on the next line, so the
            ' recorded index is this row's own.
            .Item(row_num, 1, -1) = DiffToView(Me.m_objSys_Temp_Curve.m_structSysTempCurve.Non_Brood_diff)
            .Item(row_num, 2, -1) = "Sys_TempCurve_Struct.Non_Brood_diff"
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3, -1) = increase(row_num)

        End With

    End Sub


    ''' <summary>
    ''' Appends the stir fan section with the delay and duration as plain values, a stop/run combo
    ''' and the output value, all from m_structSetStirFan.
    ''' </summary>
    Protected Sub UpdateStirFanSetInGridForSTD(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        ' Sys_Param_Stir_Fan
        With dg_table
            .AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(row_num, 0, -1) = Language("Sys_Param_Stir_Fan_Header").ToString.ToUpper
            .Item(increase(row_num), 1, -1) = ""

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_StirFan_Struct.DelayTime")
            .Item(row_num, 1, -1) = Me.m_objSys_StirFan.m_structSetStirFan.DelayTime
            .Item(row_num, 2, -1) = "Sys_StirFan_Struct.DelayTime"
            .Item(row_num, 3, -1) = increase(row_num)

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_StirFan_Struct.Duration")
            .Item(row_num, 1, -1) = Me.m_objSys_StirFan.m_structSetStirFan.Duration
            .Item(row_num, 2, -1) = "Sys_StirFan_Struct.Duration"
            .Item(row_num, 3, -1) = increase(row_num)

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_StirFan_Struct.StopContFlag")
            ' The text key appends StopContFlag to "PP_Stop_Run"; for example, a flag of 1 looks
            ' up "PP_Stop_Run1", and the combo uses the list of the same name.
            .Item(row_num, 1, -1) = Language("PP_Stop_Run" & Me.m_objSys_StirFan.m_structSetStirFan.StopContFlag)
            .Item(row_num, 2, -1) = "Sys_StirFan_Struct.StopContFlag"
            .Item(row_num, 3, -1) = row_num
            define_grid_cell_combo(increase(row_num), 1, "PP_Stop_Run", combo_rows, Nothing, Nothing)

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_StirFan_Struct.Output")
            .Item(row_num, 1, -1) = Me.m_objSys_StirFan.m_structSetStirFan.Output
            .Item(row_num, 2, -1) = "Sys_StirFan_Struct.Output"
            .Item(row_num, 3, -1) = increase(row_num)


        End With


    End Sub
    ''' <summary>
    ''' Variant of the stir fan section that relabels the delay and duration rows and shows the
    ''' duration as a "STDStir" combo. It keeps the same column 2 keys as
    ''' UpdateStirFanSetInGridForSTD, so rows from either variant carry identical keys.
    ''' </summary>
    Protected Sub UpdateStirFanSetInGridForSTDNew(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        ' Sys_Param_Stir_Fan
        With dg_table
            .AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(row_num, 0, -1) = Language("Sys_Param_Stir_Fan_Header").ToString.ToUpper
            .Item(increase(row_num), 1, -1) = ""

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_StirFan_Struct.CycleDelayTime")
            .Item(row_num, 1, -1) = Me.m_objSys_StirFan.m_structSetStirFan.DelayTime
            .Item(row_num, 2, -1) = "Sys_StirFan_Struct.DelayTime"
            .Item(row_num, 3, -1) = increase(row_num)

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_StirFan_Struct.OperateDurationCycle")
            ' The duration's text uses "HK_FeedScaleOffOn" keys, so Duration = 0 gives
            ' "HK_FeedScaleOffOn0". The editable choices come from the "STDStir" list registered
            ' below.
            .Item(row_num, 1, -1) = Language("HK_FeedScaleOffOn" & Me.m_objSys_StirFan.m_structSetStirFan.Duration)
            .Item(row_num, 2, -1) = "Sys_StirFan_Struct.Duration"
            .Item(row_num, 3, -1) = row_num
            define_grid_cell_combo(increase(row_num), 1, "STDStir", combo_rows, Nothing, Nothing)

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_StirFan_Struct.StopContFlag")
            .Item(row_num, 1, -1) = Language("PP_Stop_Run" & Me.m_objSys_StirFan.m_structSetStirFan.StopContFlag)
            .Item(row_num, 2, -1) = "Sys_StirFan_Struct.StopContFlag"
            .Item(row_num, 3, -1) = row_num
            define_grid_cell_combo(increase(row_num), 1, "PP_Stop_Run", combo_rows, Nothing, Nothing)

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_StirFan_Struct.Output")
            .Item(row_num, 1, -1) = Me.m_objSys_StirFan.m_structSetStirFan.Output
            .Item(row_num, 2, -1) = "Sys_StirFan_Struct.Output"
            ' The output stays a plain value row, so row_num passes through increase in the column
            ' 3 assignment, which ends the section.
            .Item(row_num, 3, -1) = increase(row_num)


        End With

    End Sub

    ''' <summary>
    ''' Appends the radiant heater section: a header, the high radiant difference, which is a
    ''' decimal row, and the ignition time.
    ''' </summary>
    Protected Sub UpdateRadiantHeaterSetInGridForSTD(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        ' Sys_Param_Radiant
        With dg_table
            .AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(row_num, 0, -1) = Language("Sys_Param_Radiant_Header").ToString.ToUpper
            .Item(increase(row_num), 1, -1) = ""

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_RadiantHeaters_Struct.High_Rad_Diff")
            .Item(row_num, 1, -1) = DiffToView(Me.m_objSys_RadiantHeaters.m_structRadiantHeaters.High_Rad_Diff)
            .Item(row_num, 2, -1) = "Sys_RadiantHeaters_Struct.High_Rad_Diff"
            ' As with the non-brood difference, the row is recorded in Decimal_rows before row_num
            ' passes through increase, which keeps Decimal_rows pointing at this row.
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3, -1) = increase(row_num)

            .AddRow()
            .Item(row_num, 0, -1) = Language("Sys_RadiantHeaters_Struct.Ignition_Rad_Time")
            .Item(row_num, 1, -1) = Me.m_objSys_RadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time
            .Item(row_num, 2, -1) = "Sys_RadiantHeaters_Struct.Ignition_Rad_Time"
            ' The last row passes row_num through increase here, so a caller chaining another
            ' section starts on the next row.
            .Item(row_num, 3, -1) = increase(row_num)

        End With

    End Sub

End Class
