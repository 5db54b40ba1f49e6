' Fills a datagridTable with the system-parameter page. Each parameter row has a translated label
' in column 0, a display value in column 1, an identifying key string in column 2 and its row
' index in column 3. The method walks m_objSystemParameters one section at a time. Three counters
' shared by every step track progress: r is the current row, p is the next slot in
' header_rows_list and l is the next slot in Decimal_rows. Rows that need a drop-down are added to
' combo_rows through define_grid_cell_combo. Table_Version decides whether the second pressure fan
' and attic rows appear, so the index of every row after those points depends on the version.
Imports DalnoMex, ZalviNo
Imports SolnoLio
Imports System.Math
Imports Ralsator.modConsts

Partial Public Class SystemParameters
    Inherits cPlatinumTable

    ''' <summary>
    ''' Writes every row into the caller's table in one fixed order. Each parameter must be appended
    ''' in the same place relative to its neighbours, because the positions stored in
    ''' header_rows_list, Decimal_rows and combo_rows are the row numbers current at the moment of
    ''' writing.
    ''' </summary>
    Private Sub UpdateDataGridVer7S(ByRef dg_table As datagridTable)
        Dim i, r, d, p, l As Integer
        Dim j As Integer

        ' All three counters start at zero, so the first header lands on row 0 and takes slot 0 of
        ' header_rows_list.
        r = 0
        d = 0 : p = 0 : l = 0
        ' s and u hold the relay codes shown for the two relay-selection rows: the second pressure
        ' fan and the attic stop fan.
        Dim s, u As modConsts.Relays
        Dim w As Integer
        With dg_table
            ' Registers row 0 as a section header before anything is written to it. Every later
            ' section repeats this pattern, using p as the insertion slot so the header list stays
            ' in row order.
            header_rows_list.Insert(increase(p), r)
            'header 1
            .Item(increase(r), 0, -1) = Language("Sys_Param_Temp_Curve_Header")
            .Item(r, 0) = Language("Sys_TempCurve_Struct.Offset")
            .Item(r, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Offset)
            ' Column 2 carries the parameter's key string, the same text used to look up its
            ' label. Code that reads the grid back can tell which field a row belongs to from this
            ' column, whatever its position.
            .Item(r, 2) = "Sys_TempCurve_Struct.Offset"
            ' The row is recorded in Decimal_rows while r still points at it, so the stored index
            ' is this parameter's row rather than the next one.
            Decimal_rows.Insert(increase(l), r)
            ' Each ordinary parameter ends with increase(r). Its result goes into column 3, and
            ' the following parameter writes onto the next row.
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_TempCurve_Struct.Reminder")
            .Item(r, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Reminder)
            .Item(r, 2) = "Sys_TempCurve_Struct.Reminder"
            Decimal_rows.Insert(increase(l), r)
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            header_rows_list.Insert(increase(p), r)
            .Item(r, 0) = Language("Sys_Param_Pressuer_Header")
            ' Header rows get an empty column 1 so that no stale value shows beside the section
            ' title. The same call moves r past the header.
            .Item(increase(r), 1, -1) = ""
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_StaticPressure_Struct.Wind_Gust")
            ' Shown as the raw stored number, with no conversion. Because it is not added to
            ' Decimal_rows, it is not flagged as a decimal row like the DiffToView values.
            .Item(r, 1) = m_objSystemParameters.Pressure.Wind_Gust
            .Item(r, 2) = "Sys_StaticPressure_Struct.Wind_Gust"
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_StaticPressure_Struct.Tunnel_press")
            ' The stored value is appended to the list name to form a text key. For example,
            ' Tunnel_press = 1 looks up "PP_Yes_No1". The same list name is passed to
            ' define_grid_cell_combo below, so the shown text comes from the same list the
            ' drop-down offers.
            .Item(r, 1, -1) = Language.Item("PP_Yes_No" & m_objSystemParameters.Pressure.Tunnel_press)
            .Item(r, 2) = "Sys_StaticPressure_Struct.Tunnel_press"
            ' Combo rows store r in column 3 directly, because increase(r) is spent inside the
            ' define_grid_cell_combo call. Writing column 3 first keeps it pointing at this row
            ' and not the next one.
            .Item(r, 3) = r
            ' Marks this row's column 1 as a drop-down fed by the "PP_Yes_No" list, adds it to
            ' combo_rows, and only then moves r on.
            define_grid_cell_combo(increase(r), 1, "PP_Yes_No", combo_rows)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_StaticPressure_Struct.TransitionTunnel")
            .Item(r, 1, -1) = Language.Item("PP_Yes_No" & m_objSystemParameters.Pressure.TransitionTunnel)
            .Item(r, 2) = "Sys_StaticPressure_Struct.TransitionTunnel"
            .Item(r, 3) = r
            define_grid_cell_combo(increase(r), 1, "PP_Yes_No", combo_rows)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_StaticPressure_Struct.SideVent")
            ' Uses its own list, "PP_Min_Vent_Press_Combo", in place of the yes/no list. The
            ' stored SideVent number again picks the entry by suffix.
            .Item(r, 1, -1) = Language.Item("PP_Min_Vent_Press_Combo" & m_objSystemParameters.Pressure.SideVent)
            .Item(r, 2) = "Sys_StaticPressure_Struct.SideVent"
            .Item(r, 3) = r
            define_grid_cell_combo(increase(r), 1, "PP_Min_Vent_Press_Combo", combo_rows)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_StaticPressure_Struct.PressEmergencyDelay")
            .Item(r, 1) = m_objSystemParameters.Pressure.PressEmergencyDelay
            .Item(r, 2) = "Sys_StaticPressure_Struct.PressEmergencyDelay"
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_StaticPressure_Struct.EmergecyOpen")
            .Item(r, 1) = m_objSystemParameters.Pressure.EmergecyOpen
            .Item(r, 2) = "Sys_StaticPressure_Struct.EmergecyOpen"
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_StaticPressure_Struct.STD_MinTunLevel")
            .Item(r, 1) = m_objSystemParameters.Pressure.STD_MinTunLevel
            .Item(r, 2) = "Sys_StaticPressure_Struct.STD_MinTunLevel"
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_StaticPressure_Struct.TR_Start_Fan")
            .Item(r, 1) = m_objSystemParameters.Pressure.TR_Start_Fan
            .Item(r, 2) = "Sys_StaticPressure_Struct.TR_Start_Fan"
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_StaticPressure_Struct.Motor")
            ' Motor is rendered from the "PP_Slow_Fast" list. A stored 0 or 1 becomes
            ' "PP_Slow_Fast0" or "PP_Slow_Fast1", matching the combo defined two lines down.
            .Item(r, 1, -1) = Language.Item("PP_Slow_Fast" & m_objSystemParameters.Pressure.Motor)
            .Item(r, 2) = "Sys_StaticPressure_Struct.Motor"
            .Item(r, 3) = r
            define_grid_cell_combo(increase(r), 1, "PP_Slow_Fast", combo_rows)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_StaticPressure_Struct.Press_Produce_Time")
            .Item(r, 1) = m_objSystemParameters.Pressure.Press_Produce_Time
            .Item(r, 2) = "Sys_StaticPressure_Struct.Press_Produce_Time"
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            '/////////////////////////////////////////////////////////////////////////
            If Table_Version >= 11 Then
                .Item(r, 0) = Language("Sys_StaticPressure_Struct.SecondPressureFan")
                ' Maps the stored relay number to a Relays value. Zero stays NONE, since NONE + 0
                ' is NONE. A positive number n is counted from RADIANT16IGNITION, so
                ' SecondPressureFan = 3 gives RADIANT16IGNITION + 3.
                s = Relays.NONE
                If m_objSystemParameters.Pressure.SecondPressureFan > 0 Then s = Relays.RADIANT16IGNITION
                s += m_objSystemParameters.Pressure.SecondPressureFan
                .Item(r, 1) = GetRelayLanguageString(s)
                .Item(r, 2) = "Sys_StaticPressure_Struct.SecondPressureFan"
                .Item(r, 3) = r
                ' The drop-down for this row uses the "RelayCode_" list with 30 as its second
                ' argument, and GetRelayLanguageString supplies the text for the current value.
                define_grid_cell_combo(increase(r), 30, "RelayCode_", combo_rows)
            End If

            ' Starts the curtains minimum-ventilation section. Its five rows all read flags from
            ' the single Min_Vent.Curtain field.
            header_rows_list.Insert(increase(p), r)
            .Item(r, 0) = Language("Sys_Param_Curtains_Minimun_Vent_Header")
            .Item(increase(r), 1, -1) = ""
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_MinVent_Struct.Curtain").ToString.Replace("#", "1")
            ' Curtain 1 is bit 0 of Curtain. And &H1 already yields 0 or 1, which picks
            ' "PP_Yes_No0" or "PP_Yes_No1".
            .Item(r, 1, -1) = Language.Item("PP_Yes_No" & CStr(m_objSystemParameters.Min_Vent.Curtain And &H1))
            .Item(r, 2) = "Sys_MinVent_Struct.Curtain1"
            .Item(r, 3) = r
            define_grid_cell_combo(increase(r), 1, "PP_Yes_No", combo_rows)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_MinVent_Struct.Curtain").ToString.Replace("#", "2")
            ' Curtain 2 is bit 1. Masking with &H2 gives 0 or 2, and dividing by 2 brings it back
            ' to 0 or 1. For example, Curtain = 11 gives (11 And 2) / 2 = 1, which shows as yes.
            .Item(r, 1, -1) = Language.Item("PP_Yes_No" & CStr((m_objSystemParameters.Min_Vent.Curtain And &H2) / 2))
            .Item(r, 2) = "Sys_MinVent_Struct.Curtain2"
            .Item(r, 3) = r
            define_grid_cell_combo(increase(r), 1, "PP_Yes_No", combo_rows)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_MinVent_Struct.Curtain").ToString.Replace("#", "3")
            ' Curtain 3 is bit 2. With Curtain = 11, (11 And 4) = 0, so this row shows the
            ' "PP_Yes_No0" entry.
            .Item(r, 1, -1) = Language.Item("PP_Yes_No" & CStr((m_objSystemParameters.Min_Vent.Curtain And &H4) / 4))
            .Item(r, 2) = "Sys_MinVent_Struct.Curtain3"
            .Item(r, 3) = r
            define_grid_cell_combo(increase(r), 1, "PP_Yes_No", combo_rows)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_MinVent_Struct.Curtain").ToString.Replace("#", "4")
            ' Curtain 4 is bit 3. With Curtain = 11, (11 And 8) / 8 = 1, so the row looks up
            ' "PP_Yes_No1".
            .Item(r, 1, -1) = Language.Item("PP_Yes_No" & CStr((m_objSystemParameters.Min_Vent.Curtain And &H8) / 8))
            .Item(r, 2) = "Sys_MinVent_Struct.Curtain4"
            .Item(r, 3) = r
            define_grid_cell_combo(increase(r), 1, "PP_Yes_No", combo_rows)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_MinVent_Struct.Tunnel")
            ' The tunnel flag also comes from Curtain, from bit 4. Masking with &H10 gives 0 or
            ' 16, and dividing by 16 maps that to 0 or 1.
            .Item(r, 1, -1) = Language.Item("PP_Yes_No" & CStr((m_objSystemParameters.Min_Vent.Curtain And &H10) / 16))
            .Item(r, 2) = "Sys_MinVent_Struct.Tunnel"
            .Item(r, 3) = r
            define_grid_cell_combo(increase(r), 1, "PP_Yes_No", combo_rows)
            '/////////////////////////////////////////////////////////////////////////
            header_rows_list.Insert(increase(p), r)
            .Item(r, 0) = Language("Sys_Param_Temp_And_Timer_Header")
            .Item(increase(r), 1, -1) = ""
            ' The header's increase(r) on the previous line already moved r, so this parameter
            ' starts on the row right after the title.
            .Item(r, 0) = Language("Sys_TempCurve_Struct.Min_Tun_Fan_On")
            ' Written with the three-argument Item form, like the combo values. Unlike them, the
            ' stored number is placed as is, with no list lookup.
            .Item(r, 1, -1) = m_objSystemParameters.Temp_Curve.Min_Tun_Fan_On
            .Item(r, 2) = "Sys_TempCurve_Struct.Min_Tun_Fan_On"
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_VentLevels_Struct.Tunnel_Exit_Delay")
            .Item(r, 1, -1) = m_objSystemParameters.Vent_Level.Tunnel_Exit_Delay
            .Item(r, 2) = "Sys_VentLevels_Struct.Tunnel_Exit_Delay"
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_TempCurve_Struct.Non_Brood_diff")
            ' Passed through DiffToView before display and listed in Decimal_rows, like the other
            ' difference settings.
            .Item(r, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Non_Brood_diff)
            .Item(r, 2) = "Sys_TempCurve_Struct.Non_Brood_diff"
            Decimal_rows.Insert(increase(l), r)
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            '/////////////////////////////////////////////////////////////////////////
            header_rows_list.Insert(increase(p), r)
            .Item(r, 0) = Language("Sys_Param_Stir_Fan_Header")
            .Item(increase(r), 1, -1) = ""
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_StirFan_Struct.Stir_Dev")
            .Item(r, 1) = m_objSystemParameters.Stir_Fan.Stir_Dev
            .Item(r, 2) = "Sys_StirFan_Struct.Stir_Dev"
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_StirFan_Struct.stir_Duration")
            .Item(r, 1) = m_objSystemParameters.Stir_Fan.stir_Duration
            .Item(r, 2) = "Sys_StirFan_Struct.stir_Duration"
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_StirFan_Struct.StirFlag")
            ' StirFlag is converted with CStr before being appended, so the key reads
            ' "PP_Stop_Cont" followed by the flag's digits.
            .Item(r, 1, -1) = Language.Item("PP_Stop_Cont" & CStr(m_objSystemParameters.Stir_Fan.StirFlag))
            .Item(r, 2) = "Sys_StirFan_Struct.StirFlag"
            .Item(r, 3) = r
            define_grid_cell_combo(increase(r), 1, "PP_Stop_Cont", combo_rows)
            '/////////////////////////////////////////////////////////////////////////
            header_rows_list.Insert(increase(p), r)
            .Item(r, 0) = Language("Sys_Param_Radiant_Header")
            .Item(increase(r), 1, -1) = ""
            .Item(r, 0) = Language("Sys_RadiantHeaters_Struct.Rad_Diff")
            ' The key and label say Rad_Diff, but the value shown comes from
            ' Rad_Heat.High_Rad_Diff. Anything that maps column 2 back to a field has to follow
            ' this pairing.
            .Item(r, 1) = DiffToView(m_objSystemParameters.Rad_Heat.High_Rad_Diff)
            .Item(r, 2) = "Sys_RadiantHeaters_Struct.Rad_Diff"
            Decimal_rows.Insert(increase(l), r)
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_RadiantHeaters_Struct.Ignition_Rad_Time")
            .Item(r, 1) = m_objSystemParameters.Rad_Heat.Ignition_Rad_Time
            .Item(r, 2) = "Sys_RadiantHeaters_Struct.Ignition_Rad_Time"
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            header_rows_list.Insert(increase(p), r)
            .Item(r, 0) = Language("Sys_Param_Cool_Pad_Header")
            .Item(increase(r), 1, -1) = ""
            .Item(r, 0) = Language("Sys_CoolPad_Struct.Cool_Temp_Hyst")
            ' The cool-pad hysteresis temperature is converted with DiffToView and registered as a
            ' decimal row.
            .Item(r, 1) = DiffToView(m_objSystemParameters.Cool_Pad.Cool_Temp_Hyst)
            .Item(r, 2) = "Sys_CoolPad_Struct.Cool_Temp_Hyst"
            Decimal_rows.Insert(increase(l), r)
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_CoolPad_Struct.Cool_Hum_Hyst")
            ' Added to Decimal_rows even though the value goes into the cell as stored, without a
            ' DiffToView conversion.
            .Item(r, 1) = m_objSystemParameters.Cool_Pad.Cool_Hum_Hyst
            .Item(r, 2) = "Sys_CoolPad_Struct.Cool_Hum_Hyst"
            Decimal_rows.Insert(increase(l), r)
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_CoolPad_Struct.Cool_Flush_Time")
            ' Cool_Flush_Time is stored as a number and shown through FromNumToTime, so this cell
            ' holds the converted form, not the stored figure.
            .Item(r, 1) = FromNumToTime(m_objSystemParameters.Cool_Pad.Cool_Flush_Time)
            .Item(r, 2) = "Sys_CoolPad_Struct.Cool_Flush_Time"
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_CoolPad_Struct.Cool_Flush_Duration")
            .Item(r, 1) = m_objSystemParameters.Cool_Pad.Cool_Flush_Duration
            .Item(r, 2) = "Sys_CoolPad_Struct.Cool_Flush_Duration"
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_CoolPad_Struct.Cool_PadDiff")
            .Item(r, 1) = DiffToView(m_objSystemParameters.Cool_Pad.Cool_PadDiff)
            .Item(r, 2) = "Sys_CoolPad_Struct.Cool_PadDiff"
            Decimal_rows.Insert(increase(l), r)
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            '/////////////////////////////////////////////////////////////////////////
            header_rows_list.Insert(increase(p), r)
            .Item(r, 0) = Language("Sys_Param_Curtains_Header")
            .Item(increase(r), 1, -1) = ""
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_CurtainsSetup_Struct.Step_Size")
            .Item(r, 1) = m_objSystemParameters.Curtains.Step_Size
            .Item(r, 2) = "Sys_CurtainsSetup_Struct.Step_Size"
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_CurtainsSetup_Struct.Curtain_Step")
            .Item(r, 1) = m_objSystemParameters.Curtains.Curtain_Step
            .Item(r, 2) = "Sys_CurtainsSetup_Struct.Curtain_Step"
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_CurtainsSetup_Struct.Stage_Delay")
            .Item(r, 1) = m_objSystemParameters.Curtains.Stage_Delay
            .Item(r, 2) = "Sys_CurtainsSetup_Struct.Stage_Delay"
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan")
            .Item(r, 1) = m_objSystemParameters.Curtains.TR_Curt_Stop_Fan
            .Item(r, 2) = "Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan"
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_CurtainsSetup_Struct.Curt_Stop_Fan")
            .Item(r, 1) = m_objSystemParameters.Curtains.Curt_Stop_Fan
            .Item(r, 2) = "Sys_CurtainsSetup_Struct.Curt_Stop_Fan"
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_CurtainsSetup_Struct.CurtRelayLock")
            ' CurtRelayLock follows the yes/no combo pattern: the value picks the list entry,
            ' column 3 holds the row, and the drop-down is registered before advancing.
            .Item(r, 1, -1) = Language.Item("PP_Yes_No" & m_objSystemParameters.Curtains.CurtRelayLock)
            .Item(r, 2) = "Sys_CurtainsSetup_Struct.CurtRelayLock"
            .Item(r, 3) = r
            define_grid_cell_combo(increase(r), 1, "PP_Yes_No", combo_rows)
            '/////////////////////////////////////////////////////////////////////////
            If Table_Version >= 8 Then
                If Table_Version >= 11 Then
                    header_rows_list.Insert(increase(p), r)
                    .Item(r, 0) = Language("Sys_Param_Attic_Header")
                    .Item(increase(r), 1, -1) = ""
                End If

                ' Attic_To_Day is present for every version that reaches this block, while the
                ' from/to times below need version 11.
                .Item(r, 0) = Language("Sys_CurtainsSetup_Struct.Attic_To_Day")
                .Item(r, 1) = m_objSystemParameters.Curtains.Attic_To_Day
                .Item(r, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Day"
                .Item(r, 3, -1) = increase(r)
                '/////////////////////////////////////////////////////////////////////////
                If Table_Version >= 11 Then
                    ' AtticFromTime and AtticToTime are both shown through FromNumToTime and exist
                    ' only for version 11 and above, so the attic stop fan row moves down two rows
                    ' on those versions.
                    .Item(r, 0) = Language("Sys_CurtainsSetup_Struct.Attic_From_Time")
                    .Item(r, 1) = FromNumToTime(m_objSystemParameters.Curtains.AtticFromTime)
                    .Item(r, 2) = "Sys_CurtainsSetup_Struct.Attic_From_Time"
                    .Item(r, 3, -1) = increase(r)
                    '/////////////////////////////////////////////////////////////////////////
                    .Item(r, 0) = Language("Sys_CurtainsSetup_Struct.Attic_To_Time")
                    .Item(r, 1) = FromNumToTime(m_objSystemParameters.Curtains.AtticToTime)
                    .Item(r, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Time"
                    .Item(r, 3, -1) = increase(r)
                    '/////////////////////////////////////////////////////////////////////////
                End If
                .Item(r, 0) = Language("Sys_CurtainsSetup_Struct.Attic_Stop_Fan")
                ' Same relay mapping as for the second pressure fan. A zero Attic_Stop_Fan shows
                ' NONE. A value n > 0 shows RADIANT16IGNITION + n.
                u = Relays.NONE
                If m_objSystemParameters.Curtains.Attic_Stop_Fan > 0 Then u = Relays.RADIANT16IGNITION
                u += m_objSystemParameters.Curtains.Attic_Stop_Fan
                .Item(r, 1) = GetRelayLanguageString(u)
                .Item(r, 2) = "Sys_CurtainsSetup_Struct.Attic_Stop_Fan"
                .Item(r, 3) = r
                define_grid_cell_combo(increase(r), 30, "RelayCode_", combo_rows)
                '/////////////////////////////////////////////////////////////////////////
                '/////////////////////////////////////////////////////////////////////////
                .Item(r, 0) = Language("Sys_CurtainsSetup_Struct.TemperatureToDisableAttic")
                ' The temperature is shown through TempToView with False as its second argument
                ' and is recorded as a decimal row.
                .Item(r, 1) = TempToView(m_objSystemParameters.Curtains.TemperatureToDisableAttic, False)
                .Item(r, 2) = "Sys_CurtainsSetup_Struct.TemperatureToDisableAttic"
                Decimal_rows.Insert(increase(l), r)
                .Item(r, 3, -1) = increase(r)
                '/////////////////////////////////////////////////////////////////////////
            End If
            '/////////////////////////////////////////////////////////////////////////
            header_rows_list.Insert(increase(p), r)
            .Item(r, 0) = Language("Sys_Param_Humidity_Header")
            .Item(increase(r), 1, -1) = ""
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_Humidity_struct.Humidity_Hyst")
            .Item(r, 1) = m_objSystemParameters.Humidity.Humidity_Hyst
            .Item(r, 2) = "Sys_Humidity_struct.Humidity_Hyst"
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            header_rows_list.Insert(increase(p), r)
            .Item(r, 0) = Language("Sys_Param_Lights_Header")
            .Item(increase(r), 1, -1) = ""
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_Light_Struct.Sunrise")
            .Item(r, 1) = m_objSystemParameters.Light.Sunrise
            .Item(r, 2) = "Sys_Light_Struct.Sunrise"
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_Light_Struct.Sunset")
            .Item(r, 1) = m_objSystemParameters.Light.Sunset
            .Item(r, 2) = "Sys_Light_Struct.Sunset"
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_Light_Struct.SpikeDay")
            .Item(r, 1) = m_objSystemParameters.Light.Increase_Day
            .Item(r, 2) = "Sys_Light_Struct.SpikeDay"
            .Item(r, 3, -1) = increase(r)
            .Item(r, 0) = Language("Sys_Light_Struct.SpikeCycle")
            .Item(r, 1) = m_objSystemParameters.Light.Increase_Cycle
            .Item(r, 2) = "Sys_Light_Struct.SpikeCycle"
            .Item(r, 3, -1) = increase(r)
            .Item(r, 0) = Language("Sys_Light_Struct.SpikeTime")
            .Item(r, 1) = m_objSystemParameters.Light.Increase_Time
            .Item(r, 2) = "Sys_Light_Struct.SpikeTime"
            .Item(r, 3, -1) = increase(r)
            .Item(r, 0) = Language("Sys_Light_Struct.SpikeAdd")
            .Item(r, 1) = m_objSystemParameters.Light.Increase_Addition
            .Item(r, 2) = "Sys_Light_Struct.SpikeAdd"
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            header_rows_list.Insert(increase(p), r)
            .Item(r, 0) = Language("Sys_Param_Feed_Header")
            .Item(increase(r), 1, -1) = ""
            '/////////////////////////////////////////////////////////////////////////
            For w = 0 To m_intNumberOfSilos - 1
                ' The "#" in the label becomes the 1-based silo number, while
                ' m_snlArrayFeedInventory is read from index 0.
                .Item(r, 0, -1) = Language("Sys_FeedInv_Struct.Total_Feed_In_Bin").ToString.Replace("#", CStr(w + 1))
                ' The inventory goes through WeightToView, is rounded to zero places, and is
                ' formatted with "{0:0}", so the cell shows a whole number.
                .Item(r, 1) = String.Format("{0:0}", RoundNumber(WeightToView(m_snlArrayFeedInventory(w), False), 0))
                ' The key gets the 1-based silo number appended. With three silos the keys end in
                ' Bin1, Bin2 and Bin3.
                .Item(r, 2) = "Sys_FeedInv_Struct.Total_Feed_In_Bin" & CStr(w + 1)
                .Item(r, 3, -1) = increase(r)
            Next


            .Item(r, 0) = Language("Sys_FeedInv_Struct.Active_Silo")
            ' ActiveSilo is used directly as an index into m_strListActiveFeeder. A value outside
            ' that collection's range throws here and stops the table from being filled.
            .Item(r, 1) = m_strListActiveFeeder(m_objSystemParameters.ActiveSilo)
            .Item(r, 2) = "Sys_FeedInv_Struct.Active_Silo"
            .Item(r, 3) = r
            ' The active-silo drop-down uses the "PP_ActiveFeedBin" list with 2 as its second
            ' argument.
            define_grid_cell_combo(increase(r), 2, "PP_ActiveFeedBin", combo_rows)
            '/////////////////////////////////////////////////////////////////////////
            header_rows_list.Insert(increase(p), r)
            .Item(r, 0) = Language("Sys_Param_Emergency_Header")
            .Item(increase(r), 1, -1) = ""
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_EmergencySet_Struct.Back_High_Diff")
            ' Both emergency back-up differences are converted with DiffToView and added to
            ' Decimal_rows.
            .Item(r, 1) = DiffToView(m_objSystemParameters.Emergency.Back_High_Diff)
            .Item(r, 2) = "Sys_EmergencySet_Struct.Back_High_Diff"
            Decimal_rows.Insert(increase(l), r)
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_EmergencySet_Struct.Backup_Low_Diff")
            .Item(r, 1) = DiffToView(m_objSystemParameters.Emergency.Backup_Low_Diff)
            .Item(r, 2) = "Sys_EmergencySet_Struct.Backup_Low_Diff"
            Decimal_rows.Insert(increase(l), r)
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_EmergencySet_Struct.MV_Day_1_On")
            .Item(r, 1) = m_objSystemParameters.Emergency.MV_Day_1_On
            .Item(r, 2) = "Sys_EmergencySet_Struct.MV_Day_1_On"
            .Item(r, 3, -1) = increase(r)
            .Item(r, 0) = Language("Sys_EmergencySet_Struct.MV_Day_1_Off")
            .Item(r, 1) = m_objSystemParameters.Emergency.MV_Day_1_Off
            .Item(r, 2) = "Sys_EmergencySet_Struct.MV_Day_1_Off"
            .Item(r, 3, -1) = increase(r)
            .Item(r, 0) = Language("Sys_EmergencySet_Struct.MV_Day_50_On")
            .Item(r, 1) = m_objSystemParameters.Emergency.MV_Day_50_On
            .Item(r, 2) = "Sys_EmergencySet_Struct.MV_Day_50_On"
            .Item(r, 3, -1) = increase(r)
            .Item(r, 0) = Language("Sys_EmergencySet_Struct.MV_Day_50_Off")
            .Item(r, 1) = m_objSystemParameters.Emergency.MV_Day_50_Off
            .Item(r, 2) = "Sys_EmergencySet_Struct.MV_Day_50_Off"
            .Item(r, 3, -1) = increase(r)
            .Item(r, 0) = Language("Sys_EmergencySet_Struct.Fans_Delay")
            .Item(r, 1) = m_objSystemParameters.Emergency.Fans_Delay
            .Item(r, 2) = "Sys_EmergencySet_Struct.Fans_Delay"
            .Item(r, 3, -1) = increase(r)
            '/////////////////////////////////////////////////////////////////////////
            header_rows_list.Insert(increase(p), r)
            .Item(r, 0) = Language("Sys_Param_Alarm_Header")
            .Item(increase(r), 1, -1) = ""
            '/////////////////////////////////////////////////////////////////////////
            .Item(r, 0) = Language("Sys_Alarm_Setting_Struct.Advanced")
            ' AlarmMode is appended to "PP_Yes_No" to choose the displayed entry. Unlike the other
            ' combo values, it is written with the two-argument Item form.
            .Item(r, 1) = Language.Item("PP_Yes_No" & m_objSystemParameters.AlarmMode)
            .Item(r, 2) = "Sys_Alarm_Setting_Struct.Advanced"
            .Item(r, 3) = r
            ' The final row registers its yes/no drop-down and advances r, which leaves r just
            ' past the last row written.
            define_grid_cell_combo(increase(r), 1, "PP_Yes_No", combo_rows)
            '/////////////////////////////////////////////////////////////////////////
            '/////////////////////////////////////////////////////////////////////////
        End With
    End Sub

End Class
