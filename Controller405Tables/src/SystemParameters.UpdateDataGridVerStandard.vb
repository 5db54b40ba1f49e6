' Builds the standard-version system parameter grid. It reads the parameter objects held by
' SystemParameters section by section and writes one grid row per setting into the given
' datagridTable, with each section under an uppercase heading row. A setting row holds a localized
' label in column 0, the value to display in column 1, a field key string in column 2 and its own
' row index in column 3. As it goes, it records heading rows in header_rows_list, decimal-valued
' rows in Decimal_rows and drop-down rows in combo_rows, and at the end it stores the row count in
' m_intTableTotalRows. Each block calls dg_table.AddRow before writing at current_row, and only
' increase moves current_row on once that block is finished.
Option Explicit On

Imports DalnoMex.Utilities
Partial Public Class SystemParameters
    Inherits Controller_403_Tables.SystemParameters

      ''' <summary>
      ''' Rows are appended in one fixed sequence, so a row's index depends on every block above it.
      ''' Adding, removing or reordering a block shifts the indexes stored in column 3 and in
      ''' header_rows_list, Decimal_rows and combo_rows for every row below it. The feed inventory
      ''' section grows with m_intNumberOfSilos, so the emergency, alarm, fogger and speed rows move
      ''' with the silo count.
      ''' </summary>
      Public Overrides Sub UpdateDataGridVerStandard(ByRef dg_table As DalnoMex.datagridTable)
        Dim i_col As Integer
        ' Index of the row being written. It starts at 0 and ends one past the last row written,
        ' which is why it becomes the total row count at the end.
        Dim current_row As Integer = 0
        ' Counts the heading rows registered during this call and is the insertion position in
        ' header_rows_list. Headings therefore land at positions 0, 1, 2 and so on, in the order
        ' they appear in the grid.
        Dim temp_color As Integer
        ' Plays the same role for Decimal_rows: it counts this call's decimal rows and gives each
        ' one its insertion position.
        Dim decimal_index As Integer
        ' Shared by the two relay-code rows, the second pressure fan and the attic stop fan. It is
        ' set back to NONE before each use, so the first value does not leak into the second.
        Dim relay As modConsts.Relays


        ' Sets the starting row to 0, so the first heading is the grid's first row.
        current_row = 0
        ' The first heading is registered at row 0 before any row exists. current_row is not
        ' advanced here, so the heading text written below lands on this same row.
        header_rows_list.Insert(increase(temp_color), current_row)

        ''''''''''
        '    Temp Curve
        dg_table.AddRow()
        ' Unlike the later headings, this one leaves column 1 unwritten and advances current_row
        ' in the same statement that writes the uppercase heading text.
        dg_table(increase(current_row), 0) = Language("Sys_Param_Temp_Curve_Header").ToString.ToUpper
        '''''''''''''
        'Sys_TempCurve_Struct.Offset  1
        dg_table.AddRow()
        ' The label comes from Language using the field key. Column 2 on the next lines repeats
        ' that same key string.
        dg_table(current_row, 0) = Language("Sys_TempCurve_Struct.Offset")
        ' Offset is shown through DiffToView rather than as the raw stored number. The row is then
        ' listed in Decimal_rows.
        dg_table(current_row, 1) = DiffToView(m_objSys_Temp_Curve.SysTempCurve.Offset)
        dg_table(current_row, 2) = "Sys_TempCurve_Struct.Offset"
        ' Registration happens before current_row is advanced, so Decimal_rows receives this row's
        ' own index and not the next one.
        Decimal_rows.Insert(increase(decimal_index), current_row)
        ' Column 3 receives the row's own index, and current_row moves on in the same statement.
        ' Every plain value row ends this way, which leaves current_row ready for the next AddRow.
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        'Sys_TempCurve_Struct.reminder  31
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_TempCurve_Struct.Reminder")
        dg_table(current_row, 1) = DiffToView(m_objSys_Temp_Curve.SysTempCurve.Reminder)
        dg_table(current_row, 2) = "Sys_TempCurve_Struct.Reminder"
        Decimal_rows.Insert(increase(decimal_index), current_row)
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        'Sys_StaticPressure_Struct.Wind_Gust  22
        dg_table.AddRow()
        ' For the later headings, current_row is registered after AddRow. AddRow does not move
        ' current_row, so the recorded index is the heading's own row.
        header_rows_list.Insert(increase(temp_color), current_row)
        dg_table(current_row, 0) = Language("Sys_Param_Pressuer_Header").ToString.ToUpper
        ' A heading's column 1 is set to an empty string. current_row advances in this statement,
        ' so each heading takes exactly one row.
        dg_table(increase(current_row), 1) = ""
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_StaticPressure_Struct.Wind_Gust")
        ' Plain numeric fields such as Wind_Gust are written unconverted and are not added to
        ' Decimal_rows.
        dg_table(current_row, 1) = m_objSys_StaticPressure.m_structSysPressure.Wind_Gust
        dg_table(current_row, 2) = "Sys_StaticPressure_Struct.Wind_Gust"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        'Sys_StaticPressure_Struct.Tunnel_press  18
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_StaticPressure_Struct.Tunnel_press")
        ' Drop-down values are shown as localized text, keyed by the list prefix followed by the
        ' stored number. For example, Tunnel_press = 1 gives the key "PP_Yes_No1" and 0 gives
        ' "PP_Yes_No0".
        dg_table(current_row, 1) = Language("PP_Yes_No" & CStr(m_objSys_StaticPressure.m_structSysPressure.Tunnel_press))
        dg_table(current_row, 2) = "Sys_StaticPressure_Struct.Tunnel_press"
        ' Drop-down rows write their index here without advancing. The advance happens inside the
        ' define_grid_cell_combo call that follows, which receives this same row index.
        dg_table(current_row, 3) = current_row
        ' Registers column 1 of this row as a drop-down backed by the "PP_Yes_No" list, recorded
        ' in combo_rows. The second argument differs per list: 1 for the yes/no lists, 30 for
        ' relay codes, 4 for the light signal, 7 for the feed cycle and the silo count for the
        ' active silo.
        define_grid_cell_combo(increase(current_row), 1, "PP_Yes_No", combo_rows)
        ''''''''''''''
        'Sys_StaticPressure_Struct.TransitionTunnel  19
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_StaticPressure_Struct.TransitionTunnel")
        ' TransitionTunnel follows the same yes/no pattern as Tunnel_press, with its own key in
        ' column 2.
        dg_table(current_row, 1) = Language("PP_Yes_No" & CStr(m_objSys_StaticPressure.m_structSysPressure.TransitionTunnel))
        dg_table(current_row, 2) = "Sys_StaticPressure_Struct.TransitionTunnel"
        dg_table(current_row, 3) = current_row
        define_grid_cell_combo(increase(current_row), 1, "PP_Yes_No", combo_rows)
        ''''''''''''
        'Sys_StaticPressure_Struct.SideVent  21
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_StaticPressure_Struct.SideVent")
        ' Uses the same key-building rule with another list. For example, SideVent = 2 is looked
        ' up as "PP_Min_Vent_Press_Combo2".
        dg_table(current_row, 1) = Language("PP_Min_Vent_Press_Combo" & CStr(m_objSys_StaticPressure.m_structSysPressure.SideVent))
        dg_table(current_row, 2) = "Sys_StaticPressure_Struct.SideVent"
        dg_table(current_row, 3) = current_row
        define_grid_cell_combo(increase(current_row), 1, "PP_Min_Vent_Press_Combo", combo_rows)
        ''''''''''''
        'Sys_StaticPressure_Struct.PressEmergencyDelay  5
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_StaticPressure_Struct.PressEmergencyDelay")
        ' The emergency delay, emergency open, minimum tunnel level and fan start values in this
        ' section are written raw, each ending with the usual index-and-advance step.
        dg_table(current_row, 1) = m_objSys_StaticPressure.m_structSysPressure.PressEmergencyDelay
        dg_table(current_row, 2) = "Sys_StaticPressure_Struct.PressEmergencyDelay"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        'Sys_StaticPressure_Struct.EmergecyOpen  7
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_StaticPressure_Struct.EmergecyOpen")
        dg_table(current_row, 1) = m_objSys_StaticPressure.m_structSysPressure.EmergecyOpen
        dg_table(current_row, 2) = "Sys_StaticPressure_Struct.EmergecyOpen"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        'Sys_StaticPressure_Struct.STD_MinTunLevel  11
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_StaticPressure_Struct.STD_MinTunLevel")
        dg_table(current_row, 1) = m_objSys_StaticPressure.m_structSysPressure.STD_MinTunLevel
        dg_table(current_row, 2) = "Sys_StaticPressure_Struct.STD_MinTunLevel"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        'Sys_StaticPressure_Struct.TR_Start_Fan  47
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_StaticPressure_Struct.TR_Start_Fan")
        dg_table(current_row, 1) = m_objSys_StaticPressure.m_structSysPressure.TR_Start_Fan
        dg_table(current_row, 2) = "Sys_StaticPressure_Struct.TR_Start_Fan"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        'Sys_StaticPressure_Struct.Motor  20
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_StaticPressure_Struct.Motor")
        ' The motor speed is shown through the "PP_Slow_Fast" list. For example, Motor = 0 is
        ' looked up as "PP_Slow_Fast0".
        dg_table(current_row, 1) = Language("PP_Slow_Fast" & CStr(m_objSys_StaticPressure.m_structSysPressure.Motor))
        dg_table(current_row, 2) = "Sys_StaticPressure_Struct.Motor"
        dg_table(current_row, 3) = current_row
        define_grid_cell_combo(increase(current_row), 1, "PP_Slow_Fast", combo_rows)
        '''''''''''''''''
        'Sys_StaticPressure_Struct.Press_Produce_Time  4
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_StaticPressure_Struct.Press_Produce_Time")
        ' Press_Produce_Time is written raw, as a plain value row.
        dg_table(current_row, 1) = m_objSys_StaticPressure.m_structSysPressure.Press_Produce_Time
        dg_table(current_row, 2) = "Sys_StaticPressure_Struct.Press_Produce_Time"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_StaticPressure_Struct.SecondPressureFan")
        ' The stored fan number is turned into a relay code before lookup. Zero stays NONE, and
        ' any positive value n becomes RADIANT16IGNITION + n, so a stored 3 is shown as the relay
        ' three places after RADIANT16IGNITION.
        relay = modConsts.Relays.NONE
        If (m_objSys_StaticPressure.m_structSysPressure.SecondPressureFan > 0) Then
            relay = modConsts.Relays.RADIANT16IGNITION
        End If
        ' When the stored value is 0, this adds nothing and relay keeps NONE.
        relay = relay + m_objSys_StaticPressure.m_structSysPressure.SecondPressureFan
        ' GetRelayLanguageString turns the computed relay code into the text written to the cell.
        dg_table(current_row, 1) = GetRelayLanguageString(relay)
        dg_table(current_row, 2) = "Sys_StaticPressure_Struct.SecondPressureFan"
        dg_table(current_row, 3) = current_row
        ' The relay row uses the "RelayCode_" list with 30 as the second argument, and the row
        ' index advances inside this call.
        define_grid_cell_combo(increase(current_row), 30, "RelayCode_", combo_rows)


        ''''''''''
        '    Minimun vent
        ''''''''''''''''   
        dg_table.AddRow()
        header_rows_list.Insert(increase(temp_color), current_row)
        ' Opens the minimum-vent section. Its five rows below all read bits of the single field
        ' min_vent.Curtain.
        dg_table(current_row, 0) = Language("Sys_Param_Curtains_Minimun_Vent_Header").ToString.ToUpper
        dg_table(increase(current_row), 1) = ""

        dg_table.AddRow()
        ' The "#" in the shared label is replaced by the curtain number, so one language entry
        ' serves all four curtain rows.
        dg_table(current_row, 0) = Language("Sys_MinVent_Struct.Curtain").ToString.Replace("#", "1")
        ' Bit 0 is isolated with And 1, which already gives 0 or 1 for the key suffix.
        dg_table(current_row, 1) = Language("PP_Yes_No" & CStr(m_objSys_MinimumVentTimer.min_vent.Curtain And 1))
        ' Each bit gets its own key (Curtain1 to Curtain4, then Tunnel), so one bit field appears
        ' as five separate rows. Unlike most rows, the key here is not the label key.
        dg_table(current_row, 2) = "Sys_MinVent_Struct.Curtain1"
        dg_table(current_row, 3) = current_row
        define_grid_cell_combo(increase(current_row), 1, "PP_Yes_No", combo_rows)

        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_MinVent_Struct.Curtain").ToString.Replace("#", "2")
        ' Higher bits are masked and divided by their bit value, so the key ends in 0 or 1. With
        ' Curtain = 13 (binary 1101), curtain 2 gets (13 And 2)/2 = 0. The "/" gives a Double, but
        ' since the quotient is exactly 0 or 1, CStr renders it as "0" or "1".
        dg_table(current_row, 1) = Language("PP_Yes_No" & CStr((m_objSys_MinimumVentTimer.min_vent.Curtain And 2) / 2))
        dg_table(current_row, 2) = "Sys_MinVent_Struct.Curtain2"
        dg_table(current_row, 3) = current_row
        define_grid_cell_combo(increase(current_row), 1, "PP_Yes_No", combo_rows)

        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_MinVent_Struct.Curtain").ToString.Replace("#", "3")
        ' With Curtain = 13, curtain 3 gets (13 And 4)/4 = 1, so the key is "PP_Yes_No1".
        dg_table(current_row, 1) = Language("PP_Yes_No" & CStr((m_objSys_MinimumVentTimer.min_vent.Curtain And 4) / 4))
        dg_table(current_row, 2) = "Sys_MinVent_Struct.Curtain3"
        dg_table(current_row, 3) = current_row
        define_grid_cell_combo(increase(current_row), 1, "PP_Yes_No", combo_rows)

        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_MinVent_Struct.Curtain").ToString.Replace("#", "4")
        ' With Curtain = 13, curtain 4 gets (13 And 8)/8 = 1.
        dg_table(current_row, 1) = Language("PP_Yes_No" & CStr((m_objSys_MinimumVentTimer.min_vent.Curtain And 8) / 8))
        dg_table(current_row, 2) = "Sys_MinVent_Struct.Curtain4"
        dg_table(current_row, 3) = current_row
        define_grid_cell_combo(increase(current_row), 1, "PP_Yes_No", combo_rows)

        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_MinVent_Struct.Tunnel")
        ' The tunnel flag is bit 4 of the same field. Curtain = 16 gives "PP_Yes_No1", while
        ' Curtain = 13 gives "PP_Yes_No0".
        dg_table(current_row, 1) = Language("PP_Yes_No" & CStr((m_objSys_MinimumVentTimer.min_vent.Curtain And 16) / 16))
        dg_table(current_row, 2) = "Sys_MinVent_Struct.Tunnel"
        dg_table(current_row, 3) = current_row
        define_grid_cell_combo(increase(current_row), 1, "PP_Yes_No", combo_rows)
        ''''''''''
        '    tunnel timer and TEMP CURVE
        ''''''''''''''''
        header_rows_list.Insert(increase(temp_color), current_row)
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_Param_Temp_And_Timer_Header").ToString.ToUpper
        dg_table(increase(current_row), 1) = ""

        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_TempCurve_Struct.Min_Tun_Fan_On")
        ' This section mixes two sources: Min_Tun_Fan_On comes from the temperature curve object,
        ' and the exit delay on the next row comes from the ventilation levels object.
        dg_table(current_row, 1) = m_objSys_Temp_Curve.SysTempCurve.Min_Tun_Fan_On
        dg_table(current_row, 2) = "Sys_TempCurve_Struct.Min_Tun_Fan_On"
        dg_table(current_row, 3) = increase(current_row)

        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_VentLevels_Struct.Tunnel_Exit_Delay")
        dg_table(current_row, 1) = m_objSys_VentilationLevels.SysVentLevels.Tunnel_Exit_Delay
        dg_table(current_row, 2) = "Sys_VentLevels_Struct.Tunnel_Exit_Delay"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        'Sys_TempCurve_Struct.Non_Brood_diff  33
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_TempCurve_Struct.Non_Brood_diff")
        ' Like the other differential values, Non_Brood_diff goes through DiffToView and is
        ' registered as a decimal row.
        dg_table(current_row, 1) = DiffToView(m_objSys_Temp_Curve.SysTempCurve.Non_Brood_diff)
        dg_table(current_row, 2) = "Sys_TempCurve_Struct.Non_Brood_diff"
        Decimal_rows.Insert(increase(decimal_index), current_row)
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''
        '    Stir fan
        ''''''''''''''''
        dg_table.AddRow()
        header_rows_list.Insert(increase(temp_color), current_row)
        dg_table(current_row, 0) = Language("Sys_Param_Stir_Fan_Header").ToString.ToUpper
        dg_table(increase(current_row), 1) = ""

        dg_table.AddRow()
        'Sys_StirFan_Struct.Stir_Dev  35
        dg_table(current_row, 0) = Language("Sys_StirFan_Struct.Stir_Dev")
        ' The stir fan values in this section are written raw, except StirFlag, which becomes a
        ' drop-down.
        dg_table(current_row, 1) = m_objSys_StirFan.stir_fan.Stir_Dev
        dg_table(current_row, 2) = "Sys_StirFan_Struct.Stir_Dev"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        dg_table.AddRow()
        'Sys_StirFan_Struct.stir_Duration  4
        dg_table(current_row, 0) = Language("Sys_StirFan_Struct.stir_Duration")
        dg_table(current_row, 1) = m_objSys_StirFan.stir_fan.stir_Duration
        dg_table(current_row, 2) = "Sys_StirFan_Struct.stir_Duration"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        'Sys_StirFan_Struct.StirFlag  21
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_StirFan_Struct.StirFlag")
        ' StirFlag is looked up as "PP_Stop_Cont" followed by the stored number, e.g.
        ' "PP_Stop_Cont1" for 1.
        dg_table(current_row, 1) = Language("PP_Stop_Cont" & CStr(m_objSys_StirFan.stir_fan.StirFlag))
        dg_table(current_row, 2) = "Sys_StirFan_Struct.StirFlag"
        dg_table(current_row, 3) = current_row
        define_grid_cell_combo(increase(current_row), 1, "PP_Stop_Cont", combo_rows)
        ''''''''''''''''
        ''''''''''
        '    Radiant
        ''''''''''''''''
        dg_table.AddRow()
        header_rows_list.Insert(increase(temp_color), current_row)
        dg_table(current_row, 0) = Language("Sys_Param_Radiant_Header").ToString.ToUpper
        dg_table(increase(current_row), 1) = ""

        dg_table.AddRow()
        'Sys_RadiantHeaters_Struct.High_Rad_Diff  36
        dg_table(current_row, 0) = Language("Sys_RadiantHeaters_Struct.High_Rad_Diff_ForStandard")
        dg_table(current_row, 1) = DiffToView(m_objSys_RadiantHeaters.rad.High_Rad_Diff)
        dg_table(current_row, 2) = "Sys_RadiantHeaters_Struct.High_Rad_Diff_ForStandard"
        Decimal_rows.Insert(increase(decimal_index), current_row)
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        dg_table.AddRow()
        'Sys_RadiantHeaters_Struct.Ignition_Rad_Time  60
        dg_table(current_row, 0) = Language("Sys_RadiantHeaters_Struct.Ignition_Rad_Time")
        ' Ignition_Rad_Time is written raw, as a plain value row.
        dg_table(current_row, 1) = m_objSys_RadiantHeaters.rad.Ignition_Rad_Time
        dg_table(current_row, 2) = "Sys_RadiantHeaters_Struct.Ignition_Rad_Time"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''
        '    Cool pad
        ''''''''''''''''
        dg_table.AddRow()
        header_rows_list.Insert(increase(temp_color), current_row)
        dg_table(current_row, 0) = Language("Sys_Param_Cool_Pad_Header").ToString.ToUpper
        dg_table(increase(current_row), 1) = ""

        dg_table.AddRow()
        ' Sys_CoolPad_Struct.Cool_Temp_Hyst 47
        dg_table(current_row, 0) = Language("Sys_CoolPad_Struct.Cool_Temp_Hyst")
        ' The hysteresis is shown through DiffToView and registered as a decimal row.
        dg_table(current_row, 1) = DiffToView(m_objSys_CoolPad.cool_pad.Cool_Temp_Hyst)
        dg_table(current_row, 2) = "Sys_CoolPad_Struct.Cool_Temp_Hyst"
        Decimal_rows.Insert(increase(decimal_index), current_row)
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        'Sys_CoolPad_Struct.Cool_Hum_Hyst  15
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_CoolPad_Struct.Cool_Hum_Hyst")
        dg_table(current_row, 1) = m_objSys_CoolPad.cool_pad.Cool_Hum_Hyst
        dg_table(current_row, 2) = "Sys_CoolPad_Struct.Cool_Hum_Hyst"
        Decimal_rows.Insert(increase(decimal_index), current_row)
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        'Sys_CoolPad_Struct.Cool_Flush_Time  18
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_CoolPad_Struct.Cool_Flush_Time")
        ' Cool_Flush_Time is shown through FromNumToTime, so the cell holds the converted form
        ' rather than the stored number. It is not listed in Decimal_rows.
        dg_table(current_row, 1) = FromNumToTime(m_objSys_CoolPad.cool_pad.Cool_Flush_Time)
        dg_table(current_row, 2) = "Sys_CoolPad_Struct.Cool_Flush_Time"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        'Sys_CoolPad_Struct.Cool_Flush_Duration  19
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_CoolPad_Struct.Cool_Flush_Duration")
        dg_table(current_row, 1) = m_objSys_CoolPad.cool_pad.Cool_Flush_Duration
        dg_table(current_row, 2) = "Sys_CoolPad_Struct.Cool_Flush_Duration"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        'Sys_CoolPad_Struct.Cool_PadDiff  57
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_CoolPad_Struct.Cool_PadDiff")
        ' Cool_PadDiff is the last cool pad row and, like the other differentials, is registered
        ' as decimal.
        dg_table(current_row, 1) = DiffToView(m_objSys_CoolPad.cool_pad.Cool_PadDiff)
        dg_table(current_row, 2) = "Sys_CoolPad_Struct.Cool_PadDiff"
        Decimal_rows.Insert(increase(decimal_index), current_row)
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''
        '    Curtains
        ''''''''''''''''
        dg_table.AddRow()
        header_rows_list.Insert(increase(temp_color), current_row)
        dg_table(current_row, 0) = Language("Sys_Param_Curtains_Header").ToString.ToUpper
        dg_table(increase(current_row), 1) = ""

        dg_table.AddRow()
        'Sys_CurtainsSetup_Struct.Step_Size  6
        dg_table(current_row, 0) = Language("Sys_CurtainsSetup_Struct.Step_Size")
        ' The curtain step, stage delay and stop-fan values below are written raw. Only
        ' CurtRelayLock at the end of this section is a drop-down.
        dg_table(current_row, 1) = m_objSys_VentAndCurtainLevels.m_structSysCurtain.Step_Size
        dg_table(current_row, 2) = "Sys_CurtainsSetup_Struct.Step_Size"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        dg_table.AddRow()
        'Sys_CurtainsSetup_Struct.Curtain_Step  11
        dg_table(current_row, 0) = Language("Sys_CurtainsSetup_Struct.Curtain_Step")
        dg_table(current_row, 1) = m_objSys_VentAndCurtainLevels.m_structSysCurtain.Curtain_Step
        dg_table(current_row, 2) = "Sys_CurtainsSetup_Struct.Curtain_Step"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        dg_table.AddRow()
        'Sys_CurtainsSetup_Struct.Stage_Delay  50
        dg_table(current_row, 0) = Language("Sys_CurtainsSetup_Struct.Stage_Delay")
        dg_table(current_row, 1) = m_objSys_VentAndCurtainLevels.m_structSysCurtain.Stage_Delay
        dg_table(current_row, 2) = "Sys_CurtainsSetup_Struct.Stage_Delay"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        dg_table.AddRow()
        'Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan  31
        dg_table(current_row, 0) = Language("Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan")
        dg_table(current_row, 1) = m_objSys_VentAndCurtainLevels.m_structSysCurtain.TR_Curt_Stop_Fan
        dg_table(current_row, 2) = "Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''''
        dg_table.AddRow()
        'Sys_CurtainsSetup_Struct.Curt_Stop_Fan  32 byte
        dg_table(current_row, 0) = Language("Sys_CurtainsSetup_Struct.Curt_Stop_Fan")
        dg_table(current_row, 1) = m_objSys_VentAndCurtainLevels.m_structSysCurtain.Curt_Stop_Fan
        dg_table(current_row, 2) = "Sys_CurtainsSetup_Struct.Curt_Stop_Fan"
        dg_table(current_row, 3) = increase(current_row)
        '''''''''''''''
        'Sys_CurtainsSetup_Struct.CurtRelayLock .32
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_CurtainsSetup_Struct.CurtRelayLock")
        ' CurtRelayLock uses the yes/no list, keyed by its stored number.
        dg_table(current_row, 1) = Language("PP_Yes_No" & CStr(m_objSys_VentAndCurtainLevels.m_structSysCurtain.CurtRelayLock))
        dg_table(current_row, 2) = "Sys_CurtainsSetup_Struct.CurtRelayLock"
        dg_table(current_row, 3) = current_row
        define_grid_cell_combo(increase(current_row), 1, "PP_Yes_No", combo_rows)
        ''''''''''
        '    Attic
        ''''''''''''''''
        dg_table.AddRow()
        header_rows_list.Insert(increase(temp_color), current_row)
        dg_table(current_row, 0) = Language("Sys_Param_Attic_Header").ToString.ToUpper
        dg_table(increase(current_row), 1) = ""

        dg_table.AddRow()
        ' Sys_CurtainsSetup_Struct.AtticMinTemp 18
        dg_table(current_row, 0) = Language("Sys_CurtainsSetup_Struct.AtticMinTemp")
        ' Temperatures go through TempToView with False as the second argument and are registered
        ' as decimal rows.
        dg_table(current_row, 1) = TempToView(m_objSys_VentAndCurtainLevels.m_structSysCurtain.AtticMinTemp, False)
        dg_table(current_row, 2) = "Sys_CurtainsSetup_Struct.AtticMinTemp"
        Decimal_rows.Insert(increase(decimal_index), current_row)
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        'Sys_CurtainsSetup_Struct.Attic_From_Time  1
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_CurtainsSetup_Struct.Attic_From_Time")
        ' The attic from and to times use FromNumToTime, like the flush time. The struct members
        ' are AtticFromTime and AtticToTime, while the keys keep the underscored names.
        dg_table(current_row, 1) = FromNumToTime(m_objSys_VentAndCurtainLevels.m_structSysCurtain.AtticFromTime)
        dg_table(current_row, 2) = "Sys_CurtainsSetup_Struct.Attic_From_Time"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        ' Sys_CurtainsSetup_Struct.Attic_To_Time 22
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_CurtainsSetup_Struct.Attic_To_Time")
        dg_table(current_row, 1) = FromNumToTime(m_objSys_VentAndCurtainLevels.m_structSysCurtain.AtticToTime)
        dg_table(current_row, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Time"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''''
        'Sys_CurtainsSetup_Struct.Attic_Stop_Fan  35
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_CurtainsSetup_Struct.Attic_Stop_Fan")
        ' Same conversion as the second pressure fan: 0 stays NONE and a positive n becomes
        ' RADIANT16IGNITION + n. The result is shown through the "RelayCode_" list.
        relay = modConsts.Relays.NONE
        If (m_objSys_VentAndCurtainLevels.m_structSysCurtain.Attic_Stop_Fan > 0) Then
            relay = modConsts.Relays.RADIANT16IGNITION
        End If
        relay = relay + m_objSys_VentAndCurtainLevels.m_structSysCurtain.Attic_Stop_Fan
        dg_table(current_row, 1) = GetRelayLanguageString(relay)
        dg_table(current_row, 2) = "Sys_CurtainsSetup_Struct.Attic_Stop_Fan"
        dg_table(current_row, 3) = current_row
        define_grid_cell_combo(increase(current_row), 30, "RelayCode_", combo_rows)
        ''''''''''''''
        ' Sys_CurtainsSetup_Struct.MaxTempForAttic 41
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_CurtainsSetup_Struct.MaxTempForAttic")
        ' MaxTempForAttic is converted and registered as decimal in the same way as AtticMinTemp.
        dg_table(current_row, 1) = TempToView(m_objSys_VentAndCurtainLevels.m_structSysCurtain.MaxTempForAttic, False)
        dg_table(current_row, 2) = "Sys_CurtainsSetup_Struct.MaxTempForAttic"
        Decimal_rows.Insert(increase(decimal_index), current_row)
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''
        '    Lights
        ''''''''''''''''
        dg_table.AddRow()
        header_rows_list.Insert(increase(temp_color), current_row)
        dg_table(current_row, 0) = Language("Sys_Param_Lights_Header").ToString.ToUpper
        dg_table(increase(current_row), 1) = ""

        dg_table.AddRow()
        'Sys_Light_Struct.Sunrise 7
        dg_table(current_row, 0) = Language("Sys_Light_Struct.Sunrise")
        ' The sunrise, sunset and spike values in this section are written raw.
        dg_table(current_row, 1) = m_objSys_Light.m_structSysLight.Sunrise
        dg_table(current_row, 2) = "Sys_Light_Struct.Sunrise"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        dg_table.AddRow()
        'Sys_Light_Struct.Sunset 8
        dg_table(current_row, 0) = Language("Sys_Light_Struct.Sunset")
        dg_table(current_row, 1) = m_objSys_Light.m_structSysLight.Sunset
        dg_table(current_row, 2) = "Sys_Light_Struct.Sunset"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        dg_table.AddRow()
        'Sys_Light_Struct.SpikeDay  12
        dg_table(current_row, 0) = Language("Sys_Light_Struct.SpikeDay")
        dg_table(current_row, 1) = m_objSys_Light.m_structSysLight.SpikeDay
        dg_table(current_row, 2) = "Sys_Light_Struct.SpikeDay"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        dg_table.AddRow()
        'Sys_Light_Struct.SpikeCycle  24
        dg_table(current_row, 0) = Language("Sys_Light_Struct.SpikeCycle")
        dg_table(current_row, 1) = m_objSys_Light.m_structSysLight.SpikeCycle
        dg_table(current_row, 2) = "Sys_Light_Struct.SpikeCycle"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        dg_table.AddRow()
        'Sys_Light_Struct.SpikeTime  2
        dg_table(current_row, 0) = Language("Sys_Light_Struct.SpikeTime")
        dg_table(current_row, 1) = m_objSys_Light.m_structSysLight.SpikeTime
        dg_table(current_row, 2) = "Sys_Light_Struct.SpikeTime"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        dg_table.AddRow()
        'Sys_Light_Struct.SpikeAdd  9
        dg_table(current_row, 0) = Language("Sys_Light_Struct.SpikeAdd")
        dg_table(current_row, 1) = m_objSys_Light.m_structSysLight.SpikeAdd
        dg_table(current_row, 2) = "Sys_Light_Struct.SpikeAdd"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        dg_table.AddRow()
        'Sys_Light_Struct.Signal 13
        dg_table(current_row, 0) = Language("Sys_Light_Struct.Signal")
        ' A nonzero stored signal has 145 added before the relay lookup, so 0 stays 0 and a stored
        ' 2 is looked up as 147.
        Dim light_signal As Short = m_objSys_Light.m_structSysLight.Signal
        If light_signal <> 0 Then
            light_signal = CType(CType(m_objSys_Light.m_structSysLight.Signal, Short) + 145, Short)
        End If
        ' The adjusted signal goes to GetRelayLanguageString, just like the relay codes built for
        ' the fan rows.
        dg_table(current_row, 1) = GetRelayLanguageString(light_signal)
        dg_table(current_row, 2) = "Sys_Light_Struct.Signal"
        dg_table(current_row, 3) = current_row
        ' This drop-down uses the field key "Sys_Light_Struct.Signal" as its list name, with 4 as
        ' the second argument. The call continues onto the next line.
        define_grid_cell_combo(increase(current_row), 4, _
        "Sys_Light_Struct.Signal", combo_rows)
        ''''''''''''''
        dg_table.AddRow()
        'Sys_Light_Struct.SignalBefore  1
        dg_table(current_row, 0) = Language("Sys_Light_Struct.SignalBefore")
        ' The values for signalling before and during an event are written raw.
        dg_table(current_row, 1) = m_objSys_Light.m_structSysLight.SignalBefore
        dg_table(current_row, 2) = "Sys_Light_Struct.SignalBefore"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        dg_table.AddRow()
        'Sys_Light_Struct.SignalDuring  32 byte
        dg_table(current_row, 0) = Language("Sys_Light_Struct.SignalDuring")
        dg_table(current_row, 1) = m_objSys_Light.m_structSysLight.SignalDuring
        dg_table(current_row, 2) = "Sys_Light_Struct.SignalDuring"
        dg_table(current_row, 3) = increase(current_row)
        '''''''''''''''
        'Sys_Light_Struct.Sensor   32
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_Light_Struct.Sensor")
        ' Sensor is copied into an Integer before the key is built. For example, 1 gives
        ' "PP_Yes_No1".
        Dim yes_no As Integer = m_objSys_Light.m_structSysLight.Sensor
        dg_table(current_row, 1) = Language("PP_Yes_No" & CStr(yes_no))
        dg_table(current_row, 2) = "Sys_Light_Struct.Sensor"
        dg_table(current_row, 3) = current_row
        define_grid_cell_combo(increase(current_row), 1, "PP_Yes_No", combo_rows)
        ''''''''''''
        ''''''''''
        '    water and feed
        ''''''''''''''''
        dg_table.AddRow()
        header_rows_list.Insert(increase(temp_color), current_row)
        dg_table(current_row, 0) = Language("Sys_Param_WaterAndFeed_Header").ToString.ToUpper
        dg_table(increase(current_row), 1) = ""

        dg_table.AddRow()
        'Sys_WaterAndFeed_Struct.FeedCycle  29
        dg_table(current_row, 0) = Language("Sys_WaterAndFeed_Struct.FeedCycle")
        ' The display text is taken from FeedCycleOptions, using the stored FeedCycle value as the
        ' index.
        dg_table(current_row, 1) = m_objSys_WaterAndFeed.FeedCycleOptions(m_objSys_WaterAndFeed.m_structWaterAndFeed.FeedCycle)
        dg_table(current_row, 2) = "Sys_WaterAndFeed_Struct.FeedCycle"
        dg_table(current_row, 3) = current_row
        ' The feed cycle drop-down uses the "FeedCycle" list with 7 as the second argument.
        define_grid_cell_combo(increase(current_row), 7, "FeedCycle", combo_rows)
        ''''''''''''
        ''''''''''
        '    Feed
        ''''''''''''''''
        dg_table.AddRow()
        header_rows_list.Insert(increase(temp_color), current_row)
        dg_table(current_row, 0) = Language("Sys_Param_Feed_Header").ToString.ToUpper
        dg_table(increase(current_row), 1) = ""

        ' Writes one inventory row per silo. With m_intNumberOfSilos = 0 the loop body never runs,
        ' no inventory rows are written and every later row moves up.
        For i_col = 0 To m_intNumberOfSilos - 1
            dg_table.AddRow()
            ' The label's "#" and the key suffix both use the 1-based silo number. For example,
            ' i_col = 0 gives the key "Sys_FeedInv_Struct.Total_Feed_In_Bin1".
            dg_table(current_row, 0) = (Language("Sys_FeedInv_Struct.Total_Feed_In_Bin").ToString.Replace("#", (i_col + 1).ToString))
            ' Reads entries 0 to m_intNumberOfSilos - 1 of the inventory array. The "{0:0}" format
            ' rounds to a whole number, so 1234.6 is shown as "1235".
            dg_table(current_row, 1) = String.Format("{0:0}", m_snlArrayFeedInventory(i_col))
            dg_table(current_row, 2) = "Sys_FeedInv_Struct.Total_Feed_In_Bin" & (i_col + 1).ToString
            dg_table(current_row, 3) = increase(current_row)
        Next

        'Sys_FeedInv_Struct.Active_Silo  1 byte
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_FeedInv_Struct.Active_Silo")
        ' The active bin number is converted with CInt and used as the index into
        ' m_strListActiveFeeder.
        dg_table(current_row, 1) = m_strListActiveFeeder(CInt(m_objActiveSilo.ActiveFeedBin))
        dg_table(current_row, 2) = "Sys_FeedInv_Struct.Active_Silo"
        dg_table(current_row, 3) = current_row
        ' The active silo drop-down's second argument is the silo count, so it matches the number
        ' of inventory rows above.
        define_grid_cell_combo(increase(current_row), m_intNumberOfSilos, "PP_ActiveFeedBin", combo_rows)
        ''''''''''
        '    Emergency
        ''''''''''''''''
        dg_table.AddRow()
        header_rows_list.Insert(increase(temp_color), current_row)
        dg_table(current_row, 0) = Language("Sys_Param_Emergency_Header").ToString.ToUpper
        dg_table(increase(current_row), 1) = ""

        dg_table.AddRow()
        'Sys_EmergencySet_Struct.Back_High_Diff  23
        dg_table(current_row, 0) = Language("Sys_EmergencySet_Struct.Back_High_Diff")
        ' The backup differentials go through DiffToView and are registered as decimal rows.
        dg_table(current_row, 1) = DiffToView(m_objSys_EmergencySet.emerg.Back_High_Diff)
        dg_table(current_row, 2) = "Sys_EmergencySet_Struct.Back_High_Diff"
        Decimal_rows.Insert(increase(decimal_index), current_row)
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        'Sys_EmergencySet_Struct.Backup_Low_Diff  24
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_EmergencySet_Struct.Backup_Low_Diff")
        dg_table(current_row, 1) = DiffToView(m_objSys_EmergencySet.emerg.Backup_Low_Diff)
        dg_table(current_row, 2) = "Sys_EmergencySet_Struct.Backup_Low_Diff"
        Decimal_rows.Insert(increase(decimal_index), current_row)
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        'Sys_EmergencySet_Struct.MV_Day_1_On  30
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_EmergencySet_Struct.MV_Day_1_On")
        ' The minimum-vent day on/off values and Fans_Delay in this section are written raw.
        dg_table(current_row, 1) = m_objSys_EmergencySet.emerg.MV_Day_1_On
        dg_table(current_row, 2) = "Sys_EmergencySet_Struct.MV_Day_1_On"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        'Sys_EmergencySet_Struct.MV_Day_1_Off  31
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_EmergencySet_Struct.MV_Day_1_Off")
        dg_table(current_row, 1) = m_objSys_EmergencySet.emerg.MV_Day_1_Off
        dg_table(current_row, 2) = "Sys_EmergencySet_Struct.MV_Day_1_Off"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        'Sys_EmergencySet_Struct.MV_Day_50_On  40
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_EmergencySet_Struct.MV_Day_50_On")
        dg_table(current_row, 1) = m_objSys_EmergencySet.emerg.MV_Day_50_On
        dg_table(current_row, 2) = "Sys_EmergencySet_Struct.MV_Day_50_On"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        'Sys_EmergencySet_Struct.MV_Day_50_Off  41
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_EmergencySet_Struct.MV_Day_50_Off")
        dg_table(current_row, 1) = m_objSys_EmergencySet.emerg.MV_Day_50_Off
        dg_table(current_row, 2) = "Sys_EmergencySet_Struct.MV_Day_50_Off"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        'Sys_EmergencySet_Struct.Fans_Delay  2
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_EmergencySet_Struct.Fans_Delay")
        dg_table(current_row, 1) = m_objSys_EmergencySet.emerg.Fans_Delay
        dg_table(current_row, 2) = "Sys_EmergencySet_Struct.Fans_Delay"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''
        '    Alarm
        ''''''''''''''''
        dg_table.AddRow()
        header_rows_list.Insert(increase(temp_color), current_row)
        dg_table(current_row, 0) = Language("Sys_Param_Alarm_Header").ToString.ToUpper
        dg_table(increase(current_row), 1) = ""

        dg_table.AddRow()
        'Sys_Alarm_Setting_Struct.Advanced 12
        dg_table(current_row, 0) = Language("Sys_Alarm_Setting_Struct.Advanced")
        ' The Advanced row is keyed by AlarmMode, e.g. "PP_Yes_No0" for 0.
        dg_table(current_row, 1) = Language("PP_Yes_No" & CStr(m_objSys_Alarm_Setting.AlarmMode))
        dg_table(current_row, 2) = "Sys_Alarm_Setting_Struct.Advanced"
        dg_table(current_row, 3) = current_row
        define_grid_cell_combo(increase(current_row), 1, "PP_Yes_No", combo_rows)
        ''''''''''


        '    Fogger
        ''''''''''''''''
        dg_table.AddRow()
        header_rows_list.Insert(increase(temp_color), current_row)
        dg_table(current_row, 0) = Language("Sys_Param_Fogger_Header").ToString.ToUpper
        dg_table(increase(current_row), 1) = ""

        dg_table.AddRow()
        'Sys_STDFoggers_struct.m_floatBand  10
        dg_table(current_row, 0) = Language("Sys_STDFoggers_struct.m_floatBand")
        ' m_floatBand is written as it is, not through DiffToView, but it is still registered in
        ' Decimal_rows.
        dg_table(current_row, 1) = m_objSys_STDFoggers.m_floatBand
        dg_table(current_row, 2) = "Sys_STDFoggers_struct.m_floatBand"
        Decimal_rows.Insert(increase(decimal_index), current_row)
        dg_table(current_row, 3) = increase(current_row)

        ''''''''''
        '    V Speed
        ''''''''''''''''
        dg_table.AddRow()
        header_rows_list.Insert(increase(temp_color), current_row)
        dg_table(current_row, 0) = Language("Sys_Param_V_Speed_Header").ToString.ToUpper
        dg_table(increase(current_row), 1) = ""

        dg_table.AddRow()
        'Sys_SpeedFan_struct.MV_Off   byte
        dg_table(current_row, 0) = Language("Sys_SpeedFan_struct.MV_Off")
        ' MV_Off is shown through DiffToView and registered as decimal. MV_Day on the next row is
        ' written raw.
        dg_table(current_row, 1) = DiffToView(m_objSys_STDVar_Speed.m_objSetVarSpeedFan.MV_Off)
        dg_table(current_row, 2) = "Sys_SpeedFan_struct.MV_Off"
        Decimal_rows.Insert(increase(decimal_index), current_row)
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        'Sys_SpeedFan_struct.MV_Day 12
        dg_table.AddRow()
        dg_table(current_row, 0) = Language("Sys_SpeedFan_struct.MV_Day")
        dg_table(current_row, 1) = m_objSys_STDVar_Speed.m_objSetVarSpeedFan.MV_Day
        dg_table(current_row, 2) = "Sys_SpeedFan_struct.MV_Day"
        dg_table(current_row, 3) = increase(current_row)
        ''''''''''''''
        m_intTableTotalRows = current_row
    End Sub
End Class
