' Fills a four-column parameter grid, section by section, from the m_objSystemParameters
' structure. Each row gets a localized label, a display value, a key string and its own row
' number. One running row counter sets the layout. Two more counters record the rows of section
' headers in header_rows_list and the rows that hold fractional values in Decimal_rows, and
' choice-type rows are registered with define_grid_cell_combo and combo_rows. Values pass through
' conversion helpers such as DiffToView, TempToView, WeightToView and FromNumToTime before
' display, and Table_Version chooses between two layouts for the pressure-temperature rows and for
' the curtain and attic rows.
Partial Public Class SystemParameters
    Inherits SolnoLio.cPlatinumTable
    ''' <summary>
    ''' Writes straight into the caller's grid rows, starting at row 0. It fills a fixed run of rows
    ''' for each section, plus one row per silo in the feed section. The row numbers it records in
    ''' header_rows_list, Decimal_rows and combo_rows follow the same order in which the rows are
    ''' written, so moving a block shifts every later row number.
    ''' </summary>
    Private Sub UpdateDataGridVer7P(ByRef dg_table As DalnoMex.datagridTable)

        ' Decimal_line is the grid row being written. solid_line is the next position in
        ' Decimal_rows, and header_line is the next position in header_rows_list. Each starts at 0
        ' for every call, so the recorded positions are counted from zero again on each fill.
        Dim i As Integer, Decimal_line As Integer = 0, line As Integer = 0, feeder_line As Integer = 0, solid_line As Integer = 0, header_line As Integer = 0

        'Temperature curve header for variables
        header_rows_list.Insert(DalnoMex.Utilities.increase(header_line), Decimal_line)
        ' As used throughout, increase hands back the current value of its counter and then
        ' advances it. Here the header label goes into row 0, and the first parameter below lands
        ' on row 1. The header insert just before this records row 0 at header position 0. Only
        ' column 0 is set on this first header row.
        dg_table(DalnoMex.Utilities.increase(Decimal_line), 0) = Language.Item("Sys_Param_Temp_Curve_Header")

        ' Parameter rows share one layout: column 0 is the translated label and column 2 is a key
        ' string naming the field, here the same text as the language key. Code that reads the
        ' grid back by column 2 depends on these exact strings.
        dg_table(Decimal_line, 0) = Language.Item("Sys_TempCurve_Struct.Offset")
        ' The stored difference passes through DiffToView before display, so column 1 holds the
        ' converted form rather than the raw stored number.
        dg_table(Decimal_line, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Offset)
        dg_table(Decimal_line, 2) = "Sys_TempCurve_Struct.Offset"

        ' Marks this row as holding a fractional value. The Offset row, row 1, is stored at
        ' Decimal_rows position 0, and solid_line moves to 1. The insert must come before the next
        ' line, because that line moves Decimal_line on to the following row.
        Decimal_rows.Insert(DalnoMex.Utilities.increase(solid_line), Decimal_line)
        ' Column 3 receives the row's own number, and the same call advances the counter, so this
        ' line both closes the row and opens the next one.
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)


        ' The Reminder row lands on row 2 and is recorded at Decimal_rows position 1, following
        ' the same pattern as Offset.
        dg_table(Decimal_line, 0) = Language.Item("Sys_TempCurve_Struct.Reminder")
        dg_table(Decimal_line, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Reminder)
        dg_table(Decimal_line, 2) = "Sys_TempCurve_Struct.Reminder"

        Decimal_rows.Insert(DalnoMex.Utilities.increase(solid_line), Decimal_line)
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)


        ' The Target_Hyst row lands on row 3, and its Decimal_rows position is 2.
        dg_table(Decimal_line, 0) = Language.Item("Sys_TempCurve_Struct.Target_Hyst")
        dg_table(Decimal_line, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Target_Hyst)
        dg_table(Decimal_line, 2) = "Sys_TempCurve_Struct.Target_Hyst"

        Decimal_rows.Insert(DalnoMex.Utilities.increase(solid_line), Decimal_line)
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)


        ' The Heater_Hyst row lands on row 4, and its Decimal_rows position is 3.
        dg_table(Decimal_line, 0) = Language.Item("Sys_TempCurve_Struct.Heater_Hyst")
        dg_table(Decimal_line, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Heater_Hyst)
        dg_table(Decimal_line, 2) = "Sys_TempCurve_Struct.Heater_Hyst"

        Decimal_rows.Insert(DalnoMex.Utilities.increase(solid_line), Decimal_line)
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)


        dg_table(Decimal_line, 0) = Language.Item("Sys_TempCurve_Struct.Temp_Comp_Percent")
        ' The raw percent goes into the grid unconverted, and this row (row 5) is not added to
        ' Decimal_rows. The Fast_Cool_respond row that follows (row 6) therefore takes
        ' Decimal_rows position 4, not 5.
        dg_table(Decimal_line, 1) = m_objSystemParameters.Temp_Curve.Temp_Comp_Percent
        dg_table(Decimal_line, 2) = "Sys_TempCurve_Struct.Temp_Comp_Percent"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_TempCurve_Struct.Fast_Cool_respond")
        dg_table(Decimal_line, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Fast_Cool_respond)
        dg_table(Decimal_line, 2) = "Sys_TempCurve_Struct.Fast_Cool_respond"

        Decimal_rows.Insert(DalnoMex.Utilities.increase(solid_line), Decimal_line)
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_TempCurve_Struct.Min_Heater")
        ' The display text comes from a language key built as the prefix plus the stored number. A
        ' Min_Heater of 2, for example, shows the text of "PP_Min_Vent_Combo2". A value with no
        ' matching key shows whatever Language.Item returns for unknown keys.
        dg_table(Decimal_line, 1) = Language.Item("PP_Min_Vent_Combo" & m_objSystemParameters.Temp_Curve.Min_Heater)
        dg_table(Decimal_line, 2) = "Sys_TempCurve_Struct.Min_Heater"
        ' For combo rows, column 3 is set without advancing. The counter has to stay on this row
        ' until the next line passes it to define_grid_cell_combo.
        dg_table(Decimal_line, 3) = Decimal_line
        ' Registers this row as a drop-down over the "PP_Min_Vent_Combo" list in combo_rows, then
        ' advances the row counter. The second argument is 2 here and 1 for the yes/no combos;
        ' keep each row's value as it is.
        DalnoMex.Utilities.define_grid_cell_combo(DalnoMex.Utilities.increase(Decimal_line), 2, "PP_Min_Vent_Combo", combo_rows, Nothing)

        ' The Non_Brood_diff row lands on row 8, and its Decimal_rows position is 5. It is the
        ' last row of the temperature-curve section.
        dg_table(Decimal_line, 0) = Language.Item("Sys_TempCurve_Struct.Non_Brood_diff")
        dg_table(Decimal_line, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Non_Brood_diff)
        dg_table(Decimal_line, 2) = "Sys_TempCurve_Struct.Non_Brood_diff"

        Decimal_rows.Insert(DalnoMex.Utilities.increase(solid_line), Decimal_line)
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        'Radiant heaters header for variables
        header_rows_list.Insert(DalnoMex.Utilities.increase(header_line), Decimal_line)
        ' Later headers write their label in column 0 and clear column 1, and the write to column
        ' 1 advances the counter. The radiant header lands on row 9, right after the eight
        ' temperature-curve rows.
        dg_table(Decimal_line, 0) = Language.Item("Sys_Param_Radiant_Header")
        dg_table(DalnoMex.Utilities.increase(Decimal_line), 1) = ""

        dg_table(Decimal_line, 0) = Language.Item("Sys_RadiantHeaters_Struct.Rad_Diff")
        ' Like the temperature-curve differences, radiant differences pass through DiffToView and
        ' are recorded in Decimal_rows.
        dg_table(Decimal_line, 1) = DiffToView(m_objSystemParameters.Rad_Heat.Rad_Diff)
        dg_table(Decimal_line, 2) = "Sys_RadiantHeaters_Struct.Rad_Diff"

        Decimal_rows.Insert(DalnoMex.Utilities.increase(solid_line), Decimal_line)
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)


        dg_table(Decimal_line, 0) = Language.Item("Sys_RadiantHeaters_Struct.High_Rad_Diff")
        dg_table(Decimal_line, 1) = DiffToView(m_objSystemParameters.Rad_Heat.High_Rad_Diff)
        dg_table(Decimal_line, 2) = "Sys_RadiantHeaters_Struct.High_Rad_Diff"

        Decimal_rows.Insert(DalnoMex.Utilities.increase(solid_line), Decimal_line)
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)


        dg_table(Decimal_line, 0) = Language.Item("Sys_RadiantHeaters_Struct.Ignition_Rad_Time")
        ' The ignition time is shown as stored and is not marked as a decimal row.
        dg_table(Decimal_line, 1) = m_objSystemParameters.Rad_Heat.Ignition_Rad_Time
        dg_table(Decimal_line, 2) = "Sys_RadiantHeaters_Struct.Ignition_Rad_Time"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        'Humidity header for variables
        header_rows_list.Insert(DalnoMex.Utilities.increase(header_line), Decimal_line)
        ' The humidity section has only two rows: a plain hysteresis value and a yes/no choice.
        dg_table(Decimal_line, 0) = Language.Item("Sys_Param_Humidity_Header")
        dg_table(DalnoMex.Utilities.increase(Decimal_line), 1) = ""

        dg_table(Decimal_line, 0) = Language.Item("Sys_Humidity_struct.Humidity_Hyst")
        ' Humidity_Hyst is written raw and is not added to Decimal_rows, unlike the temperature
        ' hysteresis values above.
        dg_table(Decimal_line, 1) = m_objSystemParameters.Humidity.Humidity_Hyst
        dg_table(Decimal_line, 2) = "Sys_Humidity_struct.Humidity_Hyst"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_Humidity_struct.Humidity_Below_heat")
        ' Yes/no rows map the stored number onto a language key, so a value of 1 reads the text of
        ' "PP_Yes_No1".
        dg_table(Decimal_line, 1) = Language.Item("PP_Yes_No" & m_objSystemParameters.Humidity.Humidity_Below_heat)
        dg_table(Decimal_line, 2) = "Sys_Humidity_struct.Humidity_Below_heat"
        dg_table(Decimal_line, 3) = Decimal_line
        ' The yes/no drop-down uses 1 as its second argument. Rows sharing "PP_Yes_No" follow the
        ' same pattern further down.
        DalnoMex.Utilities.define_grid_cell_combo(DalnoMex.Utilities.increase(Decimal_line), 1, "PP_Yes_No", combo_rows, Nothing)

        'Soft Level header for variables
        header_rows_list.Insert(DalnoMex.Utilities.increase(header_line), Decimal_line)
        dg_table(Decimal_line, 0) = Language.Item("Sys_Param_Soft_Level_Header")
        dg_table(DalnoMex.Utilities.increase(Decimal_line), 1) = ""

        dg_table(Decimal_line, 0) = Language.Item("Sys_MinMaxLevel_Struct.Soft_Diff")
        ' The soft-level difference uses the same conversion and decimal marking as the other
        ' difference rows.
        dg_table(Decimal_line, 1) = DiffToView(m_objSystemParameters.Min_Max_Level.Soft_Diff)
        dg_table(Decimal_line, 2) = "Sys_MinMaxLevel_Struct.Soft_Diff"

        Decimal_rows.Insert(DalnoMex.Utilities.increase(solid_line), Decimal_line)
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_MinMaxLevel_Struct.Temp_Choice")
        ' The text is taken from m_listStrInOutAtticText by position, so Temp_Choice must be a
        ' valid index into that list, or the fill stops with an exception.
        dg_table(Decimal_line, 1) = m_listStrInOutAtticText(m_objSystemParameters.Min_Max_Level.Temp_Choice)
        dg_table(Decimal_line, 2) = "Sys_MinMaxLevel_Struct.Temp_Choice"
        dg_table(Decimal_line, 3) = Decimal_line
        ' The drop-down source here is "PP_Out_In", while the display text comes from
        ' m_listStrInOutAtticText. Keep the two lists consistent.
        DalnoMex.Utilities.define_grid_cell_combo(DalnoMex.Utilities.increase(Decimal_line), 2, "PP_Out_In", combo_rows, Nothing)

        'Pressuer Header for variables
        header_rows_list.Insert(DalnoMex.Utilities.increase(header_line), Decimal_line)
        dg_table(Decimal_line, 0) = Language.Item("Sys_Param_Pressuer_Header")
        dg_table(DalnoMex.Utilities.increase(Decimal_line), 1) = ""

        dg_table(Decimal_line, 0) = Language.Item("Sys_StaticPressure_Struct.Wind_Gust")
        ' Wind_Gust is shown as stored, without conversion.
        dg_table(Decimal_line, 1) = m_objSystemParameters.Pressure.Wind_Gust
        dg_table(Decimal_line, 2) = "Sys_StaticPressure_Struct.Wind_Gust"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_StaticPressure_Struct.Tunnel_press")
        ' The tunnel pressure flag is shown through the yes/no key prefix, with the same combo
        ' pattern as the humidity flag.
        dg_table(Decimal_line, 1) = Language.Item("PP_Yes_No" & m_objSystemParameters.Pressure.Tunnel_press)
        dg_table(Decimal_line, 2) = "Sys_StaticPressure_Struct.Tunnel_press"
        dg_table(Decimal_line, 3) = Decimal_line
        DalnoMex.Utilities.define_grid_cell_combo(DalnoMex.Utilities.increase(Decimal_line), 1, "PP_Yes_No", combo_rows, Nothing)

        dg_table(Decimal_line, 0) = Language.Item("Sys_StaticPressure_Struct.TransitionTunnel")
        dg_table(Decimal_line, 1) = Language.Item("PP_Yes_No" & m_objSystemParameters.Pressure.TransitionTunnel)
        dg_table(Decimal_line, 2) = "Sys_StaticPressure_Struct.TransitionTunnel"
        dg_table(Decimal_line, 3) = Decimal_line
        DalnoMex.Utilities.define_grid_cell_combo(DalnoMex.Utilities.increase(Decimal_line), 1, "PP_Yes_No", combo_rows, Nothing)

        dg_table(Decimal_line, 0) = Language.Item("Sys_StaticPressure_Struct.SideVent")
        ' SideVent uses its own "PP_Min_Vent_Press_Combo" list, both for the display text and for
        ' the drop-down registration.
        dg_table(Decimal_line, 1) = Language.Item("PP_Min_Vent_Press_Combo" & m_objSystemParameters.Pressure.SideVent)
        dg_table(Decimal_line, 2) = "Sys_StaticPressure_Struct.SideVent"
        dg_table(Decimal_line, 3) = Decimal_line
        DalnoMex.Utilities.define_grid_cell_combo(DalnoMex.Utilities.increase(Decimal_line), 1, "PP_Min_Vent_Press_Combo", combo_rows, Nothing)

        ' Both branches write the same column-2 keys and add two decimal rows. The row count is
        ' therefore the same for every version; only the label keys and the conversion change.
        If Table_Version >= 10 Then
            ' From version 10 the label comes from a different language key, and the value is
            ' treated as a difference through DiffToView.
            dg_table(Decimal_line, 0) = Language.Item("Static_pressure_Set_Low_Incoming_Air")
            dg_table(Decimal_line, 1) = DiffToView(m_objSystemParameters.Pressure.Pressure_Low_Temp)
            dg_table(Decimal_line, 2) = "Sys_StaticPressure_Struct.Pressure_Low_Temp"

            Decimal_rows.Insert(DalnoMex.Utilities.increase(solid_line), Decimal_line)
            dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

            dg_table(Decimal_line, 0) = Language.Item("Static_pressure_Set_High_Incoming_Air")
            dg_table(Decimal_line, 1) = DiffToView(m_objSystemParameters.Pressure.Pressure_Hi_Temp)
            dg_table(Decimal_line, 2) = "Sys_StaticPressure_Struct.Pressure_Hi_Temp"

            Decimal_rows.Insert(DalnoMex.Utilities.increase(solid_line), Decimal_line)
            dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)
        Else
            dg_table(Decimal_line, 0) = Language.Item("Sys_StaticPressure_Struct.Pressure_Low_Temp")
            ' Before version 10 the same stored field is shown as a temperature through
            ' TempToView, with False as the second argument.
            dg_table(Decimal_line, 1) = TempToView(m_objSystemParameters.Pressure.Pressure_Low_Temp, False)
            dg_table(Decimal_line, 2) = "Sys_StaticPressure_Struct.Pressure_Low_Temp"

            Decimal_rows.Insert(DalnoMex.Utilities.increase(solid_line), Decimal_line)
            dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

            dg_table(Decimal_line, 0) = Language.Item("Sys_StaticPressure_Struct.Pressure_Hi_Temp")
            dg_table(Decimal_line, 1) = TempToView(m_objSystemParameters.Pressure.Pressure_Hi_Temp, False)
            dg_table(Decimal_line, 2) = "Sys_StaticPressure_Struct.Pressure_Hi_Temp"

            Decimal_rows.Insert(DalnoMex.Utilities.increase(solid_line), Decimal_line)
            dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)
        End If

        ' The remaining pressure rows are plain numbers: no conversion, no decimal marking.
        dg_table(Decimal_line, 0) = Language.Item("Sys_StaticPressure_Struct.PressEmergencyDelay")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Pressure.PressEmergencyDelay
        dg_table(Decimal_line, 2) = "Sys_StaticPressure_Struct.PressEmergencyDelay"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_StaticPressure_Struct.EmergecyOpen")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Pressure.EmergecyOpen
        dg_table(Decimal_line, 2) = "Sys_StaticPressure_Struct.EmergecyOpen"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_StaticPressure_Struct.Min_Level_Low_Press")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Pressure.Min_Level_Low_Press
        dg_table(Decimal_line, 2) = "Sys_StaticPressure_Struct.Min_Level_Low_Press"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_StaticPressure_Struct.Tunnel_Low_Press")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Pressure.Tunnel_Low_Press
        dg_table(Decimal_line, 2) = "Sys_StaticPressure_Struct.Tunnel_Low_Press"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_StaticPressure_Struct.Press_Produce_Time")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Pressure.Press_Produce_Time
        dg_table(Decimal_line, 2) = "Sys_StaticPressure_Struct.Press_Produce_Time"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        ' AtticAdvanceOpen closes the pressure section, just before the ventilation-level header.
        dg_table(Decimal_line, 0) = Language.Item("Sys_StaticPressure_Struct.AtticAdvanceOpen")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Pressure.AtticAdvanceOpen
        dg_table(Decimal_line, 2) = "Sys_StaticPressure_Struct.AtticAdvanceOpen"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)


        'Ventilation Levels header for variables
        header_rows_list.Insert(DalnoMex.Utilities.increase(header_line), Decimal_line)
        ' The ventilation-level header starts a run of mostly whole-number rows.
        dg_table(Decimal_line, 0) = Language.Item("Sys_Param_Vent_Level_Header")
        dg_table(DalnoMex.Utilities.increase(Decimal_line), 1) = ""

        dg_table(Decimal_line, 0) = Language.Item("Sys_VentLevels_Struct.Max_levels")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Vent_Level.Max_levels
        dg_table(Decimal_line, 2) = "Sys_VentLevels_Struct.Max_levels"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_VentLevels_Struct.First_Tunnel_Level")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Vent_Level.First_Tunnel_Level
        dg_table(Decimal_line, 2) = "Sys_VentLevels_Struct.First_Tunnel_Level"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_VentLevels_Struct.Max_Fan_To_Tunnel")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Vent_Level.Max_Fan_To_Tunnel
        dg_table(Decimal_line, 2) = "Sys_VentLevels_Struct.Max_Fan_To_Tunnel"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_VentLevels_Struct.Diff_To_Exit_Tunnel")
        ' Only the two tunnel-exit differences in this section are converted and marked as decimal
        ' rows.
        dg_table(Decimal_line, 1) = DiffToView(m_objSystemParameters.Vent_Level.Diff_To_Exit_Tunnel)
        dg_table(Decimal_line, 2) = "Sys_VentLevels_Struct.Diff_To_Exit_Tunnel"

        Decimal_rows.Insert(DalnoMex.Utilities.increase(solid_line), Decimal_line)
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_VentLevels_Struct.T_Out_To_Exit_Tunnel")
        dg_table(Decimal_line, 1) = DiffToView(m_objSystemParameters.Vent_Level.T_Out_To_Exit_Tunnel)
        dg_table(Decimal_line, 2) = "Sys_VentLevels_Struct.T_Out_To_Exit_Tunnel"

        Decimal_rows.Insert(DalnoMex.Utilities.increase(solid_line), Decimal_line)
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)


        ' The delay and cycle values below are written as stored.
        dg_table(Decimal_line, 0) = Language.Item("Sys_VentLevels_Struct.High_Level_Delay")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Vent_Level.High_Level_Delay
        dg_table(Decimal_line, 2) = "Sys_VentLevels_Struct.High_Level_Delay"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_VentLevels_Struct.Low_Level_Delay")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Vent_Level.Low_Level_Delay
        dg_table(Decimal_line, 2) = "Sys_VentLevels_Struct.Low_Level_Delay"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)


        dg_table(Decimal_line, 0) = Language.Item("Sys_VentLevels_Struct.Cycle_Time_Sec")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Vent_Level.Cycle_Time_Sec
        dg_table(Decimal_line, 2) = "Sys_VentLevels_Struct.Cycle_Time_Sec"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_VentLevels_Struct.Tunnel_Exit_Delay")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Vent_Level.Tunnel_Exit_Delay
        dg_table(Decimal_line, 2) = "Sys_VentLevels_Struct.Tunnel_Exit_Delay"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)


        'Curtain Header for variables
        header_rows_list.Insert(DalnoMex.Utilities.increase(header_line), Decimal_line)
        ' The curtain header starts the section that Table_Version reshapes further down.
        dg_table(Decimal_line, 0) = Language.Item("Sys_Param_Curtains_Header")
        dg_table(DalnoMex.Utilities.increase(Decimal_line), 1) = ""

        dg_table(Decimal_line, 0) = Language.Item("Sys_CurtainsSetup_Struct.Curtain_Step")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Curtains.Curtain_Step
        dg_table(Decimal_line, 2) = "Sys_CurtainsSetup_Struct.Curtain_Step"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Curtains.TR_Curt_Stop_Fan
        dg_table(Decimal_line, 2) = "Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        ' The Inlet2 day and level are plain values shown as stored.
        dg_table(Decimal_line, 0) = Language.Item("Sys_CurtainsSetup_Struct.Inlet2_Day")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Curtains.Inlet2_Day
        dg_table(Decimal_line, 2) = "Sys_CurtainsSetup_Struct.Inlet2_Day"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_CurtainsSetup_Struct.Inlet2_Level")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Curtains.Inlet2_Level
        dg_table(Decimal_line, 2) = "Sys_CurtainsSetup_Struct.Inlet2_Level"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        ' From version 11, the calibration rows sit right after the Inlet2 rows, and an attic
        ' header splits the attic rows into their own section. Before version 11, the same two
        ' rows appear after TemperatureToDisableAttic instead.
        If Table_Version >= 11 Then
            dg_table(Decimal_line, 0) = Language.Item("Sys_CurtainsSetup_Struct.Inlet2_Calib")
            dg_table(Decimal_line, 1) = m_objSystemParameters.Curtains.Inlet2_Calib
            dg_table(Decimal_line, 2) = "Sys_CurtainsSetup_Struct.Inlet2_Calib"
            dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

            dg_table(Decimal_line, 0) = Language.Item("Sys_CurtainsSetup_Struct.Power_Up_Calib")
            ' Power_Up_Calib is a yes/no combo, with the same key-prefix pattern as the other
            ' flags.
            dg_table(Decimal_line, 1) = Language.Item("PP_Yes_No" & m_objSystemParameters.Curtains.Power_Up_Calib)
            dg_table(Decimal_line, 2) = "Sys_CurtainsSetup_Struct.Power_Up_Calib"
            dg_table(Decimal_line, 3) = Decimal_line
            DalnoMex.Utilities.define_grid_cell_combo(DalnoMex.Utilities.increase(Decimal_line), 1, "PP_Yes_No", combo_rows, Nothing)

            ' This header is only recorded from version 11 onward, so header_rows_list holds one
            ' more entry for those tables.
            header_rows_list.Insert(DalnoMex.Utilities.increase(header_line), Decimal_line)
            dg_table(Decimal_line, 0) = Language.Item("Sys_Param_Attic_Header")
            dg_table(DalnoMex.Utilities.increase(Decimal_line), 1) = ""


        End If

        ' These attic rows fall under the attic header from version 11 onward, and under the
        ' curtain header for older tables.
        dg_table(Decimal_line, 0) = Language.Item("Sys_CurtainsSetup_Struct.Attic_To_Day")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Curtains.Attic_To_Day
        dg_table(Decimal_line, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Day"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_CurtainsSetup_Struct.Attic_To_Level")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Curtains.Attic_To_Level
        dg_table(Decimal_line, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Level"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        If Table_Version >= 11 Then
            dg_table(Decimal_line, 0) = Language.Item("Sys_CurtainsSetup_Struct.Attic_From_Time")
            ' From version 11 two extra rows show the attic time window, with the stored numbers
            ' shown through FromNumToTime.
            dg_table(Decimal_line, 1) = DalnoMex.Utilities.FromNumToTime(m_objSystemParameters.Curtains.AtticFromTime)
            dg_table(Decimal_line, 2) = "Sys_CurtainsSetup_Struct.Attic_From_Time"
            dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

            dg_table(Decimal_line, 0) = Language.Item("Sys_CurtainsSetup_Struct.Attic_To_Time")
            dg_table(Decimal_line, 1) = DalnoMex.Utilities.FromNumToTime(m_objSystemParameters.Curtains.AtticToTime)
            dg_table(Decimal_line, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Time"
            dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        End If


        dg_table(Decimal_line, 0) = Language.Item("Sys_CurtainsSetup_Struct.TemperatureToDisableAttic")
        ' This temperature goes through TempToView and is marked as a decimal row for every
        ' version.
        dg_table(Decimal_line, 1) = TempToView(m_objSystemParameters.Curtains.TemperatureToDisableAttic, False)
        dg_table(Decimal_line, 2) = "Sys_CurtainsSetup_Struct.TemperatureToDisableAttic"

        Decimal_rows.Insert(DalnoMex.Utilities.increase(solid_line), Decimal_line)
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        ' Exactly one of the two calibration blocks runs (this one for versions below 11, the
        ' earlier one from 11 on), so each calibration row appears once per table.
        If Table_Version < 11 Then

            dg_table(Decimal_line, 0) = Language.Item("Sys_CurtainsSetup_Struct.Inlet2_Calib")
            dg_table(Decimal_line, 1) = m_objSystemParameters.Curtains.Inlet2_Calib
            dg_table(Decimal_line, 2) = "Sys_CurtainsSetup_Struct.Inlet2_Calib"
            dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

            dg_table(Decimal_line, 0) = Language.Item("Sys_CurtainsSetup_Struct.Power_Up_Calib")
            dg_table(Decimal_line, 1) = Language.Item("PP_Yes_No" & m_objSystemParameters.Curtains.Power_Up_Calib)
            dg_table(Decimal_line, 2) = "Sys_CurtainsSetup_Struct.Power_Up_Calib"
            dg_table(Decimal_line, 3) = Decimal_line
            DalnoMex.Utilities.define_grid_cell_combo(DalnoMex.Utilities.increase(Decimal_line), 1, "PP_Yes_No", combo_rows, Nothing)
        End If

        'Cooling Pad header for variables
        header_rows_list.Insert(DalnoMex.Utilities.increase(header_line), Decimal_line)
        ' The cooling-pad header is added for every version, after whichever calibration layout
        ' ran.
        dg_table(Decimal_line, 0) = Language.Item("Sys_Param_Cool_Pad_Header")
        dg_table(DalnoMex.Utilities.increase(Decimal_line), 1) = ""

        dg_table(Decimal_line, 0) = Language.Item("Sys_CoolPad_Struct.Cool_Temp_Hyst")
        dg_table(Decimal_line, 1) = DiffToView(m_objSystemParameters.Cool_Pad.Cool_Temp_Hyst)
        dg_table(Decimal_line, 2) = "Sys_CoolPad_Struct.Cool_Temp_Hyst"

        Decimal_rows.Insert(DalnoMex.Utilities.increase(solid_line), Decimal_line)
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_CoolPad_Struct.Cool_Hum_Hyst")
        ' The humidity hysteresis is formatted with one decimal place, so 12.34 shows as "12.3"
        ' and 5 as "5.0", using the current culture's decimal separator.
        dg_table(Decimal_line, 1) = String.Format("{0:0.0}", m_objSystemParameters.Cool_Pad.Cool_Hum_Hyst)
        dg_table(Decimal_line, 2) = "Sys_CoolPad_Struct.Cool_Hum_Hyst"

        Decimal_rows.Insert(DalnoMex.Utilities.increase(solid_line), Decimal_line)
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_CoolPad_Struct.Cool_Flush_Time")
        ' The flush time is shown through FromNumToTime, while the duration below it is left as
        ' stored.
        dg_table(Decimal_line, 1) = DalnoMex.Utilities.FromNumToTime(m_objSystemParameters.Cool_Pad.Cool_Flush_Time)
        dg_table(Decimal_line, 2) = "Sys_CoolPad_Struct.Cool_Flush_Time"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_CoolPad_Struct.Cool_Flush_Duration")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Cool_Pad.Cool_Flush_Duration
        dg_table(Decimal_line, 2) = "Sys_CoolPad_Struct.Cool_Flush_Duration"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_CoolPad_Struct.Cool_PadDiff")
        ' The pad difference is converted and marked as decimal, like the other differences.
        dg_table(Decimal_line, 1) = DiffToView(m_objSystemParameters.Cool_Pad.Cool_PadDiff)
        dg_table(Decimal_line, 2) = "Sys_CoolPad_Struct.Cool_PadDiff"

        Decimal_rows.Insert(DalnoMex.Utilities.increase(solid_line), Decimal_line)
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_CoolPad_Struct.Cool_Min_Level")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Cool_Pad.Cool_Min_Level
        dg_table(Decimal_line, 2) = "Sys_CoolPad_Struct.Cool_Min_Level"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        'Foggers header for variables
        header_rows_list.Insert(DalnoMex.Utilities.increase(header_line), Decimal_line)
        ' The foggers section mirrors the cooling-pad section: two hysteresis rows, then a minimum
        ' and maximum level.
        dg_table(Decimal_line, 0) = Language.Item("Sys_Param_Foggers_Header")
        dg_table(DalnoMex.Utilities.increase(Decimal_line), 1) = ""

        dg_table(Decimal_line, 0) = Language.Item("Sys_Foggers_Struct.Foog_Temp_Hyst")
        dg_table(Decimal_line, 1) = DiffToView(m_objSystemParameters.Foggers.Foog_Temp_Hyst)
        dg_table(Decimal_line, 2) = "Sys_Foggers_Struct.Foog_Temp_Hyst"

        Decimal_rows.Insert(DalnoMex.Utilities.increase(solid_line), Decimal_line)
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_Foggers_Struct.Foog_Hum_Hyst")
        ' The fogger humidity hysteresis is written unformatted but is still added to
        ' Decimal_rows, unlike the humidity hysteresis in the humidity section.
        dg_table(Decimal_line, 1) = m_objSystemParameters.Foggers.Foog_Hum_Hyst
        dg_table(Decimal_line, 2) = "Sys_Foggers_Struct.Foog_Hum_Hyst"

        Decimal_rows.Insert(DalnoMex.Utilities.increase(solid_line), Decimal_line)
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_Foggers_Struct.FoggMinLevel")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Foggers.FoggMinLevel
        dg_table(Decimal_line, 2) = "Sys_Foggers_Struct.FoggMinLevel"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_Foggers_Struct.FoggMaxLevel")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Foggers.FoggMaxLevel
        dg_table(Decimal_line, 2) = "Sys_Foggers_Struct.FoggMaxLevel"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)


        'Light header for variables
        header_rows_list.Insert(DalnoMex.Utilities.increase(header_line), Decimal_line)
        ' The lights section holds six plain values, with no conversions and no decimal rows.
        dg_table(Decimal_line, 0) = Language.Item("Sys_Param_Lights_Header")
        dg_table(DalnoMex.Utilities.increase(Decimal_line), 1) = ""

        dg_table(Decimal_line, 0) = Language.Item("Sys_Light_Struct.Sunrise")
        ' Sunrise and sunset are written as stored, not passed through FromNumToTime like the
        ' attic and flush times.
        dg_table(Decimal_line, 1) = m_objSystemParameters.Light.Sunrise
        dg_table(Decimal_line, 2) = "Sys_Light_Struct.Sunrise"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_Light_Struct.Sunset")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Light.Sunset
        dg_table(Decimal_line, 2) = "Sys_Light_Struct.Sunset"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_Light_Struct.SpikeDay")
        ' The label and key say SpikeDay, but the value comes from Increase_Day. The same holds
        ' for the cycle, time and addition rows below, so column 2 cannot be taken as the field
        ' name here.
        dg_table(Decimal_line, 1) = m_objSystemParameters.Light.Increase_Day
        dg_table(Decimal_line, 2) = "Sys_Light_Struct.SpikeDay"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_Light_Struct.SpikeCycle")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Light.Increase_Cycle
        dg_table(Decimal_line, 2) = "Sys_Light_Struct.SpikeCycle"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_Light_Struct.SpikeTime")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Light.Increase_Time
        dg_table(Decimal_line, 2) = "Sys_Light_Struct.SpikeTime"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_Light_Struct.SpikeAdd")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Light.Increase_Addition
        dg_table(Decimal_line, 2) = "Sys_Light_Struct.SpikeAdd"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        'Feeder header for variables
        header_rows_list.Insert(DalnoMex.Utilities.increase(header_line), Decimal_line)
        ' The feed section is the only one whose length depends on data, so every row number after
        ' it moves with the silo count.
        dg_table(Decimal_line, 0) = Language.Item("Sys_Param_Feed_Header")
        dg_table(DalnoMex.Utilities.increase(Decimal_line), 1) = ""

        ' One row is written per silo. With zero silos the loop is skipped and the active-silo row
        ' follows the header directly.
        For i = 0 To m_intNumberOfSilos - 1 'Setting the number of total feed for each silo
            ' The "#" in the translated label is replaced by the 1-based silo number, so index 0
            ' reads as silo 1.
            dg_table(Decimal_line, 0) = Language.Item("Sys_FeedInv_Struct.Total_Feed_In_Bin").ToString.Replace("#", (i + 1).ToString)
            ' The stored inventory goes through WeightToView, is rounded to zero places by
            ' RoundNumber, and is formatted as a whole number. The row is not marked as decimal.
            dg_table(Decimal_line, 1) = String.Format("{0:0}", RoundNumber(WeightToView(m_snlArrayFeedInventory(i), False), 0))

            ' The key gets the same 1-based suffix: with three silos the keys end in Bin1, Bin2
            ' and Bin3.
            dg_table(Decimal_line, 2) = "Sys_FeedInv_Struct.Total_Feed_In_Bin" & (i + 1).ToString
            dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)
        Next


        dg_table(Decimal_line, 0) = Language.Item("Sys_FeedInv_Struct.Active_Silo")
        ' The display text is picked from m_strListActiveFeeder by position, so ActiveSilo must be
        ' a valid index into that list.
        dg_table(Decimal_line, 1) = m_strListActiveFeeder(m_objSystemParameters.ActiveSilo)
        dg_table(Decimal_line, 2) = "Sys_FeedInv_Struct.Active_Silo"
        dg_table(Decimal_line, 3) = Decimal_line
        ' The active-silo drop-down uses "PP_ActiveFeedBin" with 2 as its second argument, like
        ' Min_Heater and Temp_Choice.
        DalnoMex.Utilities.define_grid_cell_combo(DalnoMex.Utilities.increase(Decimal_line), 2, "PP_ActiveFeedBin", combo_rows, Nothing)


        'Emergency header for variables
        header_rows_list.Insert(DalnoMex.Utilities.increase(header_line), Decimal_line)
        ' The emergency section opens with two converted differences, followed by plain on/off
        ' values and a fan delay.
        dg_table(Decimal_line, 0) = Language.Item("Sys_Param_Emergency_Header")
        dg_table(DalnoMex.Utilities.increase(Decimal_line), 1) = ""

        dg_table(Decimal_line, 0) = Language.Item("Sys_EmergencySet_Struct.Back_High_Diff")
        dg_table(Decimal_line, 1) = DiffToView(m_objSystemParameters.Emergency.Back_High_Diff)
        dg_table(Decimal_line, 2) = "Sys_EmergencySet_Struct.Back_High_Diff"

        Decimal_rows.Insert(DalnoMex.Utilities.increase(solid_line), Decimal_line)
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_EmergencySet_Struct.Backup_Low_Diff")
        dg_table(Decimal_line, 1) = DiffToView(m_objSystemParameters.Emergency.Backup_Low_Diff)
        dg_table(Decimal_line, 2) = "Sys_EmergencySet_Struct.Backup_Low_Diff"

        Decimal_rows.Insert(DalnoMex.Utilities.increase(solid_line), Decimal_line)
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_EmergencySet_Struct.MV_Day_1_On")
        ' The on and off values for day 1 and day 50 are written as stored.
        dg_table(Decimal_line, 1) = m_objSystemParameters.Emergency.MV_Day_1_On
        dg_table(Decimal_line, 2) = "Sys_EmergencySet_Struct.MV_Day_1_On"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_EmergencySet_Struct.MV_Day_1_Off")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Emergency.MV_Day_1_Off
        dg_table(Decimal_line, 2) = "Sys_EmergencySet_Struct.MV_Day_1_Off"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_EmergencySet_Struct.MV_Day_50_On")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Emergency.MV_Day_50_On
        dg_table(Decimal_line, 2) = "Sys_EmergencySet_Struct.MV_Day_50_On"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_EmergencySet_Struct.MV_Day_50_Off")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Emergency.MV_Day_50_Off
        dg_table(Decimal_line, 2) = "Sys_EmergencySet_Struct.MV_Day_50_Off"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        dg_table(Decimal_line, 0) = Language.Item("Sys_EmergencySet_Struct.Fans_Delay")
        dg_table(Decimal_line, 1) = m_objSystemParameters.Emergency.Fans_Delay
        dg_table(Decimal_line, 2) = "Sys_EmergencySet_Struct.Fans_Delay"
        dg_table(Decimal_line, 3) = DalnoMex.Utilities.increase(Decimal_line)

        'Alrams header for variables
        header_rows_list.Insert(DalnoMex.Utilities.increase(header_line), Decimal_line)
        ' The alarm header starts the last section, which holds a single yes/no row.
        dg_table(Decimal_line, 0) = Language.Item("Sys_Param_Alarm_Header")
        dg_table(DalnoMex.Utilities.increase(Decimal_line), 1) = ""

        dg_table(Decimal_line, 0) = Language.Item("Sys_Alarm_Setting_Struct.Advanced")
        ' AlarmMode is shown through the yes/no key prefix, so 0 reads the text of "PP_Yes_No0".
        dg_table(Decimal_line, 1) = Language.Item("PP_Yes_No" & m_objSystemParameters.AlarmMode)
        dg_table(Decimal_line, 2) = "Sys_Alarm_Setting_Struct.Advanced"
        dg_table(Decimal_line, 3) = Decimal_line
        ' After this last combo registration, Decimal_line equals the total number of rows
        ' written. The method does not return or store it.
        DalnoMex.Utilities.define_grid_cell_combo(DalnoMex.Utilities.increase(Decimal_line), 1, "PP_Yes_No", combo_rows, Nothing)

    End Sub


End Class
