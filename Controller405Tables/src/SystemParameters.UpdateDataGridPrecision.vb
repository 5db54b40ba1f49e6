' Builds the system-parameters grid in place: one row per controller setting, grouped under
' upper-cased section headers. Each data row gets a localized label in column 0, a display value
' in column 1, a key string in column 2 and the row's own index in column 3. As rows are added,
' their indexes are recorded in three class-level lists: header rows in header_rows_list, rows
' shown with a fractional part in Decimal_rows, and drop-down rows through define_grid_cell_combo
' into combo_rows. One counter, Table_Row_Counter, drives every write, so section and row order
' fixes every index stored in those lists and in m_intTableTotalRows.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio
Partial Public Class SystemParameters
    Inherits Controller_403_Tables.SystemParameters

#Region " Update Data Grid Precision "
    ''' <summary>
    ''' Fills the caller's dg_table row by row. Every setting is read from its m_objSys_* object at
    ''' call time, so those objects must already hold current values. Adding, removing or reordering
    ''' a row shifts the index of every later row, which changes the entries recorded in
    ''' header_rows_list, Decimal_rows and combo_rows and the final m_intTableTotalRows.
    ''' </summary>
    Public Overrides Sub UpdateDataGridPrecision(ByRef dg_table As datagridTable)
        ' Scratch holder for fields that are converted before display: the attic and flush times,
        ' the light signal and the light sensor. Because it is Int16, each of those values passes
        ' through a 16-bit integer on its way into the grid.
        Dim temp_param As Int16
        ' Next insert position in Decimal_rows, starting at 0. It moves forward by one for each
        ' row registered as a decimal row.
        Dim decimal_Row_Counter As Int32 = 0
        Dim Updates_Blocked As Int32
        ' Next insert position in header_rows_list, advanced once per section header. The first
        ' header therefore lands at position 0.
        Dim header_row_count As Int32 = 0
        Dim combo_row_counter As Int32 = 0
        Dim i As Integer
        Updates_Blocked = 0
        ' Index of the grid row currently being written, starting at the first row. Every block
        ' reads it for its cell writes and ends by advancing it with increase, so the next AddRow
        ' block writes to the following index.
        Dim Table_Row_Counter As Int32 = 0

        ' The first section header takes row 0. Its index is recorded before the label is written
        ' and before the counter moves.
        dg_table.AddRow()
        header_rows_list.Insert(increase(header_row_count), Table_Row_Counter)
        ' Here the counter advances inside the column-0 write. Later headers instead advance it
        ' while blanking column 1. Either way, a header row gets no key in column 2 and no index
        ' in column 3.
        dg_table(increase(Table_Row_Counter), 0) = Language("Sys_Param_Temp_Curve_Header").ToString.ToUpper

        ' Start of the standard data-row pattern: add a row, write the label, the display value
        ' and the key, then store the index in column 3 while advancing the counter.
        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_TempCurve_Struct.Offset")
        ' DiffToView turns the stored difference into its display form. Rows filled this way are
        ' also registered in Decimal_rows.
        dg_table(Table_Row_Counter, 1) = DiffToView(m_objSys_Temp_Curve.SysTempCurve.Offset)
        ' Column 2 holds a fixed key naming the source field. The label and value columns do not
        ' identify the field, so this key is the column that does.
        dg_table(Table_Row_Counter, 2) = "Sys_TempCurve_Struct.Offset"
        ' The current row index is recorded as a decimal row before column 3 is written and the
        ' counter advanced, so the list gets this row's index and not the next one.
        Decimal_rows.Insert(increase(decimal_Row_Counter), Table_Row_Counter)
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_TempCurve_Struct.Reminder")
        dg_table(Table_Row_Counter, 1) = DiffToView(m_objSys_Temp_Curve.SysTempCurve.Reminder)
        dg_table(Table_Row_Counter, 2) = "Sys_TempCurve_Struct.Reminder"
        Decimal_rows.Insert(increase(decimal_Row_Counter), Table_Row_Counter)
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_TempCurve_Struct.Target_Hyst")
        dg_table(Table_Row_Counter, 1) = DiffToView(m_objSys_Temp_Curve.SysTempCurve.Target_Hyst)
        dg_table(Table_Row_Counter, 2) = "Sys_TempCurve_Struct.Target_Hyst"
        Decimal_rows.Insert(increase(decimal_Row_Counter), Table_Row_Counter)
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_TempCurve_Struct.Heater_Hyst")
        dg_table(Table_Row_Counter, 1) = DiffToView(m_objSys_Temp_Curve.SysTempCurve.Heater_Hyst)
        dg_table(Table_Row_Counter, 2) = "Sys_TempCurve_Struct.Heater_Hyst"
        Decimal_rows.Insert(increase(decimal_Row_Counter), Table_Row_Counter)
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_TempCurve_Struct.Temp_Comp_Percent")
        ' The percent is written as stored, without DiffToView, and is not added to Decimal_rows.
        dg_table(Table_Row_Counter, 1) = m_objSys_Temp_Curve.SysTempCurve.Temp_Comp_Percent
        dg_table(Table_Row_Counter, 2) = "Sys_TempCurve_Struct.Temp_Comp_Percent"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_TempCurve_Struct.Fast_Cool_respond")
        dg_table(Table_Row_Counter, 1) = DiffToView(m_objSys_Temp_Curve.SysTempCurve.Fast_Cool_respond)
        dg_table(Table_Row_Counter, 2) = "Sys_TempCurve_Struct.Fast_Cool_respond"
        Decimal_rows.Insert(increase(decimal_Row_Counter), Table_Row_Counter)
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)


        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_TempCurve_Struct.Min_Heater")
        ' A drop-down value is displayed by appending the stored number to the combo's language
        ' prefix. For example, Min_Heater 1 looks up "PP_Min_Vent_Combo1".
        dg_table(Table_Row_Counter, 1) = Language("PP_Min_Vent_Combo" & m_objSys_Temp_Curve.SysTempCurve.Min_Heater)
        dg_table(Table_Row_Counter, 2) = "Sys_TempCurve_Struct.Min_Heater"
        ' Drop-down rows write their own index into column 3 without advancing the counter. The
        ' counter is then advanced in the call to define_grid_cell_combo, which registers this row
        ' in combo_rows with the "PP_Min_Vent_Combo" set.
        dg_table(Table_Row_Counter, 3) = Table_Row_Counter
        define_grid_cell_combo(increase(Table_Row_Counter), 2, "PP_Min_Vent_Combo", combo_rows)


        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_TempCurve_Struct.Non_Brood_diff")
        dg_table(Table_Row_Counter, 1) = DiffToView(m_objSys_Temp_Curve.SysTempCurve.Non_Brood_diff)
        dg_table(Table_Row_Counter, 2) = "Sys_TempCurve_Struct.Non_Brood_diff"
        Decimal_rows.Insert(increase(decimal_Row_Counter), Table_Row_Counter)
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        ' From this header on, each section header is recorded in header_rows_list, labeled in
        ' column 0, and then advanced while column 1 is set to an empty string.
        dg_table.AddRow()
        header_rows_list.Insert(increase(header_row_count), Table_Row_Counter)
        dg_table(Table_Row_Counter, 0) = Language("Sys_Param_Radiant_Header").ToString.ToUpper
        dg_table(increase(Table_Row_Counter), 1) = ""

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_RadiantHeaters_Struct.Rad_Diff")
        dg_table(Table_Row_Counter, 1) = DiffToView(m_objSys_RadiantHeaters.rad.Rad_Diff)
        dg_table(Table_Row_Counter, 2) = "Sys_RadiantHeaters_Struct.Rad_Diff"
        Decimal_rows.Insert(increase(decimal_Row_Counter), Table_Row_Counter)
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_RadiantHeaters_Struct.High_Rad_Diff")
        dg_table(Table_Row_Counter, 1) = DiffToView(m_objSys_RadiantHeaters.rad.High_Rad_Diff)
        dg_table(Table_Row_Counter, 2) = "Sys_RadiantHeaters_Struct.High_Rad_Diff"
        Decimal_rows.Insert(increase(decimal_Row_Counter), Table_Row_Counter)
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_RadiantHeaters_Struct.Ignition_Rad_Time")
        ' The ignition time is written as stored, with no conversion and no Decimal_rows entry.
        dg_table(Table_Row_Counter, 1) = m_objSys_RadiantHeaters.rad.Ignition_Rad_Time
        dg_table(Table_Row_Counter, 2) = "Sys_RadiantHeaters_Struct.Ignition_Rad_Time"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        header_rows_list.Insert(increase(header_row_count), Table_Row_Counter)
        dg_table(Table_Row_Counter, 0) = Language("Sys_Param_Humidity_Header").ToString.ToUpper
        dg_table(increase(Table_Row_Counter), 1) = ""

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_Humidity_struct.Humidity_Hyst")
        ' The humidity hysteresis is written as stored and is not registered as a decimal row,
        ' unlike the temperature hysteresis rows above.
        dg_table(Table_Row_Counter, 1) = m_objSys_Humidity.hum.Humidity_Hyst
        dg_table(Table_Row_Counter, 2) = "Sys_Humidity_struct.Humidity_Hyst"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_Humidity_struct.Humidity_Below_heat")
        ' A yes/no value is shown by appending the stored number to "PP_Yes_No". For example, 0
        ' looks up "PP_Yes_No0" and 1 looks up "PP_Yes_No1". The row is then registered as a
        ' "PP_Yes_No" combo.
        dg_table(Table_Row_Counter, 1) = Language("PP_Yes_No" & m_objSys_Humidity.hum.Humidity_Below_heat)
        dg_table(Table_Row_Counter, 2) = "Sys_Humidity_struct.Humidity_Below_heat"
        dg_table(Table_Row_Counter, 3) = Table_Row_Counter
        define_grid_cell_combo(increase(Table_Row_Counter), 1, "PP_Yes_No", combo_rows)

        dg_table.AddRow()
        header_rows_list.Insert(increase(header_row_count), Table_Row_Counter)
        dg_table(Table_Row_Counter, 0) = Language("Sys_Param_CO2_Header").ToString.ToUpper
        dg_table(increase(Table_Row_Counter), 1) = ""

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_CO2Level_Struct.CO2TreatmentBelowHeat")
        ' The CO2 setting is read from m_intCO2Treatment on the CO2 object, not from a structure
        ' field as the other sections do. Its column-2 key still follows the
        ' "Sys_CO2Level_Struct." form.
        dg_table(Table_Row_Counter, 1) = Language("PP_Yes_No" & m_objSys_CO2.m_intCO2Treatment)
        dg_table(Table_Row_Counter, 2) = "Sys_CO2Level_Struct.CO2TreatmentBelowHeat"
        dg_table(Table_Row_Counter, 3) = Table_Row_Counter
        define_grid_cell_combo(increase(Table_Row_Counter), 1, "PP_Yes_No", combo_rows)

        dg_table.AddRow()
        header_rows_list.Insert(increase(header_row_count), Table_Row_Counter)
        dg_table(Table_Row_Counter, 0) = Language("Sys_Param_Soft_Level_Header").ToString.ToUpper
        dg_table(increase(Table_Row_Counter), 1) = ""

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_MinMaxLevel_Struct.Soft_Diff")
        dg_table(Table_Row_Counter, 1) = DiffToView(m_objSys_SoftMinMaxLevel.soft.Soft_Diff)
        dg_table(Table_Row_Counter, 2) = "Sys_MinMaxLevel_Struct.Soft_Diff"
        Decimal_rows.Insert(increase(decimal_Row_Counter), Table_Row_Counter)
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_MinMaxLevel_Struct.Temp_Choice")
        ' Temp_Choice is used as an index into m_listStrInOutAtticText, so it must be a valid
        ' position in that list or the lookup throws.
        dg_table(Table_Row_Counter, 1) = m_listStrInOutAtticText(m_objSys_SoftMinMaxLevel.soft.Temp_Choice)
        dg_table(Table_Row_Counter, 2) = "Sys_MinMaxLevel_Struct.Temp_Choice"

        dg_table(Table_Row_Counter, 3) = Table_Row_Counter
        ' The combo registered here uses the "PP_Out_In" set, while the displayed text came from
        ' m_listStrInOutAtticText. Both must list their options in the same order for the shown
        ' text to match the drop-down.
        define_grid_cell_combo(increase(Table_Row_Counter), 2, "PP_Out_In", combo_rows)


        dg_table.AddRow()
        header_rows_list.Insert(increase(header_row_count), Table_Row_Counter)
        dg_table(Table_Row_Counter, 0) = Language("Sys_Param_Pressuer_Header").ToString.ToUpper
        dg_table(increase(Table_Row_Counter), 1) = ""

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_StaticPressure_Struct.Wind_Gust")
        ' The wind-gust value is written as stored, without DiffToView.
        dg_table(Table_Row_Counter, 1) = m_objSys_StaticPressure.m_structSysPressure.Wind_Gust
        dg_table(Table_Row_Counter, 2) = "Sys_StaticPressure_Struct.Wind_Gust"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_StaticPressure_Struct.Tunnel_press")
        dg_table(Table_Row_Counter, 1) = Language("PP_Yes_No" & m_objSys_StaticPressure.m_structSysPressure.Tunnel_press)
        dg_table(Table_Row_Counter, 2) = "Sys_StaticPressure_Struct.Tunnel_press"
        dg_table(Table_Row_Counter, 3) = Table_Row_Counter
        define_grid_cell_combo(increase(Table_Row_Counter), 1, "PP_Yes_No", combo_rows)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_StaticPressure_Struct.TransitionTunnel")
        dg_table(Table_Row_Counter, 1) = Language("PP_Yes_No" & m_objSys_StaticPressure.m_structSysPressure.TransitionTunnel)
        dg_table(Table_Row_Counter, 2) = "Sys_StaticPressure_Struct.TransitionTunnel"
        dg_table(Table_Row_Counter, 3) = Table_Row_Counter
        define_grid_cell_combo(increase(Table_Row_Counter), 1, "PP_Yes_No", combo_rows)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_StaticPressure_Struct.SideVent")
        ' The side-vent mode follows the same prefix lookup as the other drop-downs but uses
        ' "PP_Min_Vent_Press_Combo", for example "PP_Min_Vent_Press_Combo2" for a stored 2.
        dg_table(Table_Row_Counter, 1) = Language("PP_Min_Vent_Press_Combo" & m_objSys_StaticPressure.m_structSysPressure.SideVent)
        dg_table(Table_Row_Counter, 2) = "Sys_StaticPressure_Struct.SideVent"
        dg_table(Table_Row_Counter, 3) = Table_Row_Counter
        define_grid_cell_combo(increase(Table_Row_Counter), 1, "PP_Min_Vent_Press_Combo", combo_rows)

        dg_table.AddRow()
        ' The label key here ("Static_pressure_Set_Low_Incoming_Air") differs from the column-2
        ' key. Anything that looks rows up by field must use column 2, not the label.
        dg_table(Table_Row_Counter, 0) = Language("Static_pressure_Set_Low_Incoming_Air")
        dg_table(Table_Row_Counter, 1) = DiffToView(m_objSys_StaticPressure.m_structSysPressure.Pressure_Low_Temp)
        dg_table(Table_Row_Counter, 2) = "Sys_StaticPressure_Struct.Pressure_Low_Temp"
        Decimal_rows.Insert(increase(decimal_Row_Counter), Table_Row_Counter)
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        ' Same as the low incoming-air row: a separate label key, DiffToView for the value, and
        ' registration as a decimal row.
        dg_table(Table_Row_Counter, 0) = Language("Static_pressure_Set_High_Incoming_Air")
        dg_table(Table_Row_Counter, 1) = DiffToView(m_objSys_StaticPressure.m_structSysPressure.Pressure_Hi_Temp)
        dg_table(Table_Row_Counter, 2) = "Sys_StaticPressure_Struct.Pressure_Hi_Temp"
        Decimal_rows.Insert(increase(decimal_Row_Counter), Table_Row_Counter)
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_StaticPressure_Struct.PressEmergencyDelay")
        ' From here to the end of the pressure section, every value is written as stored, with no
        ' conversion and no Decimal_rows entry.
        dg_table(Table_Row_Counter, 1) = m_objSys_StaticPressure.m_structSysPressure.PressEmergencyDelay
        dg_table(Table_Row_Counter, 2) = "Sys_StaticPressure_Struct.PressEmergencyDelay"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_StaticPressure_Struct.EmergecyOpen")
        dg_table(Table_Row_Counter, 1) = m_objSys_StaticPressure.m_structSysPressure.EmergecyOpen
        dg_table(Table_Row_Counter, 2) = "Sys_StaticPressure_Struct.EmergecyOpen"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_StaticPressure_Struct.Min_Level_Low_Press")
        dg_table(Table_Row_Counter, 1) = m_objSys_StaticPressure.m_structSysPressure.Min_Level_Low_Press
        dg_table(Table_Row_Counter, 2) = "Sys_StaticPressure_Struct.Min_Level_Low_Press"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_StaticPressure_Struct.Tunnel_Low_Press")
        dg_table(Table_Row_Counter, 1) = m_objSys_StaticPressure.m_structSysPressure.Tunnel_Low_Press
        dg_table(Table_Row_Counter, 2) = "Sys_StaticPressure_Struct.Tunnel_Low_Press"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_StaticPressure_Struct.Press_Produce_Time")
        dg_table(Table_Row_Counter, 1) = m_objSys_StaticPressure.m_structSysPressure.Press_Produce_Time
        dg_table(Table_Row_Counter, 2) = "Sys_StaticPressure_Struct.Press_Produce_Time"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_StaticPressure_Struct.AtticAdvanceOpen")
        dg_table(Table_Row_Counter, 1) = m_objSys_StaticPressure.m_structSysPressure.AtticAdvanceOpen
        dg_table(Table_Row_Counter, 2) = "Sys_StaticPressure_Struct.AtticAdvanceOpen"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        header_rows_list.Insert(increase(header_row_count), Table_Row_Counter)
        dg_table(Table_Row_Counter, 0) = Language("Sys_Param_Vent_Level_Header").ToString.ToUpper
        dg_table(increase(Table_Row_Counter), 1) = ""

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_VentLevels_Struct.Max_levels")
        ' The ventilation-level counts and delays in this section are written as stored. Only the
        ' two tunnel-exit differences below go through DiffToView and into Decimal_rows.
        dg_table(Table_Row_Counter, 1) = m_objSys_VentilationLevels.SysVentLevels.Max_levels
        dg_table(Table_Row_Counter, 2) = "Sys_VentLevels_Struct.Max_levels"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_VentLevels_Struct.First_Tunnel_Level")
        dg_table(Table_Row_Counter, 1) = m_objSys_VentilationLevels.SysVentLevels.First_Tunnel_Level
        dg_table(Table_Row_Counter, 2) = "Sys_VentLevels_Struct.First_Tunnel_Level"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_VentLevels_Struct.Max_Fan_To_Tunnel")
        dg_table(Table_Row_Counter, 1) = m_objSys_VentilationLevels.SysVentLevels.Max_Fan_To_Tunnel
        dg_table(Table_Row_Counter, 2) = "Sys_VentLevels_Struct.Max_Fan_To_Tunnel"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_VentLevels_Struct.Diff_To_Exit_Tunnel")
        ' A tunnel-exit difference, converted and registered like the temperature-curve
        ' differences.
        dg_table(Table_Row_Counter, 1) = DiffToView(m_objSys_VentilationLevels.SysVentLevels.Diff_To_Exit_Tunnel)
        dg_table(Table_Row_Counter, 2) = "Sys_VentLevels_Struct.Diff_To_Exit_Tunnel"
        Decimal_rows.Insert(increase(decimal_Row_Counter), Table_Row_Counter)
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_VentLevels_Struct.T_Out_To_Exit_Tunnel")
        dg_table(Table_Row_Counter, 1) = DiffToView(m_objSys_VentilationLevels.SysVentLevels.T_Out_To_Exit_Tunnel)
        dg_table(Table_Row_Counter, 2) = "Sys_VentLevels_Struct.T_Out_To_Exit_Tunnel"
        Decimal_rows.Insert(increase(decimal_Row_Counter), Table_Row_Counter)
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_VentLevels_Struct.High_Level_Delay")
        dg_table(Table_Row_Counter, 1) = m_objSys_VentilationLevels.SysVentLevels.High_Level_Delay
        dg_table(Table_Row_Counter, 2) = "Sys_VentLevels_Struct.High_Level_Delay"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_VentLevels_Struct.Low_Level_Delay")
        dg_table(Table_Row_Counter, 1) = m_objSys_VentilationLevels.SysVentLevels.Low_Level_Delay
        dg_table(Table_Row_Counter, 2) = "Sys_VentLevels_Struct.Low_Level_Delay"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_VentLevels_Struct.Cycle_Time_Sec")
        dg_table(Table_Row_Counter, 1) = m_objSys_VentilationLevels.SysVentLevels.Cycle_Time_Sec
        dg_table(Table_Row_Counter, 2) = "Sys_VentLevels_Struct.Cycle_Time_Sec"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)


        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_VentLevels_Struct.Tunnel_Exit_Delay")
        dg_table(Table_Row_Counter, 1) = m_objSys_VentilationLevels.SysVentLevels.Tunnel_Exit_Delay
        dg_table(Table_Row_Counter, 2) = "Sys_VentLevels_Struct.Tunnel_Exit_Delay"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        header_rows_list.Insert(increase(header_row_count), Table_Row_Counter)
        dg_table(Table_Row_Counter, 0) = Language("Sys_Param_Curtains_Header").ToString.ToUpper
        dg_table(increase(Table_Row_Counter), 1) = ""

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_CurtainsSetup_Struct.Curtain_Step")
        ' Curtain values are written as stored. The only drop-down in this section is
        ' Power_Up_Calib.
        dg_table(Table_Row_Counter, 1) = m_objSys_VentAndCurtainLevels.m_structSysCurtain.Curtain_Step
        dg_table(Table_Row_Counter, 2) = "Sys_CurtainsSetup_Struct.Curtain_Step"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan")
        dg_table(Table_Row_Counter, 1) = m_objSys_VentAndCurtainLevels.m_structSysCurtain.TR_Curt_Stop_Fan
        dg_table(Table_Row_Counter, 2) = "Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_CurtainsSetup_Struct.Inlet2_Day")
        dg_table(Table_Row_Counter, 1) = m_objSys_VentAndCurtainLevels.m_structSysCurtain.Inlet2_Day
        dg_table(Table_Row_Counter, 2) = "Sys_CurtainsSetup_Struct.Inlet2_Day"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_CurtainsSetup_Struct.Inlet2_Level")
        dg_table(Table_Row_Counter, 1) = m_objSys_VentAndCurtainLevels.m_structSysCurtain.Inlet2_Level
        dg_table(Table_Row_Counter, 2) = "Sys_CurtainsSetup_Struct.Inlet2_Level"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_CurtainsSetup_Struct.Inlet2_Calib")
        dg_table(Table_Row_Counter, 1) = m_objSys_VentAndCurtainLevels.m_structSysCurtain.Inlet2_Calib
        dg_table(Table_Row_Counter, 2) = "Sys_CurtainsSetup_Struct.Inlet2_Calib"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_CurtainsSetup_Struct.Power_Up_Calib")
        ' The power-up calibration flag uses the same "PP_Yes_No" prefix lookup and combo as the
        ' other yes/no rows.
        dg_table(Table_Row_Counter, 1) = Language("PP_Yes_No" & m_objSys_VentAndCurtainLevels.m_structSysCurtain.Power_Up_Calib)
        dg_table(Table_Row_Counter, 2) = "Sys_CurtainsSetup_Struct.Power_Up_Calib"
        dg_table(Table_Row_Counter, 3) = Table_Row_Counter
        define_grid_cell_combo(increase(Table_Row_Counter), 1, "PP_Yes_No", combo_rows)

        dg_table.AddRow()
        header_rows_list.Insert(increase(header_row_count), Table_Row_Counter)
        dg_table(Table_Row_Counter, 0) = Language("Sys_Param_Attic_Header").ToString.ToUpper
        dg_table(increase(Table_Row_Counter), 1) = ""

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_CurtainsSetup_Struct.AtticMinTemp")
        ' The minimum attic temperature goes through TempToView rather than DiffToView and is not
        ' registered in Decimal_rows.
        dg_table(Table_Row_Counter, 1) = TempToView(m_objSys_VentAndCurtainLevels.m_structSysCurtain.AtticMinTemp)
        dg_table(Table_Row_Counter, 2) = "Sys_CurtainsSetup_Struct.AtticMinTemp"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_CurtainsSetup_Struct.Attic_To_Level")
        dg_table(Table_Row_Counter, 1) = m_objSys_VentAndCurtainLevels.m_structSysCurtain.Attic_To_Level
        dg_table(Table_Row_Counter, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Level"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_CurtainsSetup_Struct.Attic_From_Time")
        ' The stored time number is narrowed to Int16 and then formatted by FromNumToTime. Column
        ' 1 therefore holds formatted time text, not the raw number.
        temp_param = m_objSys_VentAndCurtainLevels.m_structSysCurtain.AtticFromTime
        dg_table(Table_Row_Counter, 1) = FromNumToTime(temp_param)
        dg_table(Table_Row_Counter, 2) = "Sys_CurtainsSetup_Struct.Attic_From_Time"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_CurtainsSetup_Struct.Attic_To_Time")
        temp_param = m_objSys_VentAndCurtainLevels.m_structSysCurtain.AtticToTime
        dg_table(Table_Row_Counter, 1) = FromNumToTime(temp_param)
        dg_table(Table_Row_Counter, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Time"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_CurtainsSetup_Struct.MaxTempForAttic")
        ' Unlike AtticMinTemp, this attic temperature is registered in Decimal_rows even though
        ' both go through TempToView.
        dg_table(Table_Row_Counter, 1) = TempToView(m_objSys_VentAndCurtainLevels.m_structSysCurtain.MaxTempForAttic)
        dg_table(Table_Row_Counter, 2) = "Sys_CurtainsSetup_Struct.MaxTempForAttic"
        Decimal_rows.Insert(increase(decimal_Row_Counter), Table_Row_Counter)
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        header_rows_list.Insert(increase(header_row_count), Table_Row_Counter)
        dg_table(Table_Row_Counter, 0) = Language("Sys_Param_Cool_Pad_Header").ToString.ToUpper
        dg_table(increase(Table_Row_Counter), 1) = ""

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_CoolPad_Struct.Cool_Temp_Hyst")
        dg_table(Table_Row_Counter, 1) = DiffToView(m_objSys_CoolPad.cool_pad.Cool_Temp_Hyst)
        dg_table(Table_Row_Counter, 2) = "Sys_CoolPad_Struct.Cool_Temp_Hyst"
        Decimal_rows.Insert(increase(decimal_Row_Counter), Table_Row_Counter)
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_CoolPad_Struct.Cool_Hum_Hyst")
        ' The humidity hysteresis is formatted directly with one decimal place rather than through
        ' DiffToView, using the current culture's separator. For example, 5 becomes "5.0" and 2.36
        ' becomes "2.4".
        dg_table(Table_Row_Counter, 1) = String.Format("{0:0.0}", m_objSys_CoolPad.cool_pad.Cool_Hum_Hyst)
        dg_table(Table_Row_Counter, 2) = "Sys_CoolPad_Struct.Cool_Hum_Hyst"
        Decimal_rows.Insert(increase(decimal_Row_Counter), Table_Row_Counter)
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_CoolPad_Struct.Cool_Flush_Time")
        ' The flush start goes through the same Int16 and FromNumToTime conversion as the attic
        ' times. The flush duration below is written as stored.
        temp_param = m_objSys_CoolPad.cool_pad.Cool_Flush_Time
        dg_table(Table_Row_Counter, 1) = FromNumToTime(temp_param)
        dg_table(Table_Row_Counter, 2) = "Sys_CoolPad_Struct.Cool_Flush_Time"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_CoolPad_Struct.Cool_Flush_Duration")
        dg_table(Table_Row_Counter, 1) = m_objSys_CoolPad.cool_pad.Cool_Flush_Duration
        dg_table(Table_Row_Counter, 2) = "Sys_CoolPad_Struct.Cool_Flush_Duration"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_CoolPad_Struct.Cool_PadDiff")
        dg_table(Table_Row_Counter, 1) = DiffToView(m_objSys_CoolPad.cool_pad.Cool_PadDiff)
        dg_table(Table_Row_Counter, 2) = "Sys_CoolPad_Struct.Cool_PadDiff"
        Decimal_rows.Insert(increase(decimal_Row_Counter), Table_Row_Counter)
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_CoolPad_Struct.Cool_Min_Level")
        dg_table(Table_Row_Counter, 1) = m_objSys_CoolPad.cool_pad.Cool_Min_Level
        dg_table(Table_Row_Counter, 2) = "Sys_CoolPad_Struct.Cool_Min_Level"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        header_rows_list.Insert(increase(header_row_count), Table_Row_Counter)
        dg_table(Table_Row_Counter, 0) = Language("Sys_Param_Foggers_Header").ToString.ToUpper
        dg_table(increase(Table_Row_Counter), 1) = ""

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_Foggers_Struct.Foog_Temp_Hyst")
        ' The fogger temperature hysteresis uses DiffToView and is registered as a decimal row.
        dg_table(Table_Row_Counter, 1) = DiffToView(m_objSys_Foggers.foggers.Foog_Temp_Hyst)
        dg_table(Table_Row_Counter, 2) = "Sys_Foggers_Struct.Foog_Temp_Hyst"
        Decimal_rows.Insert(increase(decimal_Row_Counter), Table_Row_Counter)
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_Foggers_Struct.Foog_Hum_Hyst")
        ' This value is written as stored, without conversion or formatting, yet it is registered
        ' in Decimal_rows like the converted rows.
        dg_table(Table_Row_Counter, 1) = m_objSys_Foggers.foggers.Foog_Hum_Hyst
        dg_table(Table_Row_Counter, 2) = "Sys_Foggers_Struct.Foog_Hum_Hyst"
        Decimal_rows.Insert(increase(decimal_Row_Counter), Table_Row_Counter)
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_Foggers_Struct.FoggMinLevel")
        ' The fogger minimum and maximum levels are written as stored, with no decimal
        ' registration.
        dg_table(Table_Row_Counter, 1) = m_objSys_Foggers.foggers.FoggMinLevel
        dg_table(Table_Row_Counter, 2) = "Sys_Foggers_Struct.FoggMinLevel"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)


        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_Foggers_Struct.FoggMaxLevel")
        dg_table(Table_Row_Counter, 1) = m_objSys_Foggers.foggers.FoggMaxLevel
        dg_table(Table_Row_Counter, 2) = "Sys_Foggers_Struct.FoggMaxLevel"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        header_rows_list.Insert(increase(header_row_count), Table_Row_Counter)
        dg_table(Table_Row_Counter, 0) = Language("Sys_Param_Lights_Header").ToString.ToUpper
        dg_table(increase(Table_Row_Counter), 1) = ""

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_Light_Struct.Sunrise")
        ' The light schedule and spike values in this section are written as stored. The relay
        ' signal and the sensor are the only converted entries.
        dg_table(Table_Row_Counter, 1) = m_objSys_Light.m_structSysLight.Sunrise
        dg_table(Table_Row_Counter, 2) = "Sys_Light_Struct.Sunrise"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_Light_Struct.Sunset")
        dg_table(Table_Row_Counter, 1) = m_objSys_Light.m_structSysLight.Sunset
        dg_table(Table_Row_Counter, 2) = "Sys_Light_Struct.Sunset"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_Light_Struct.SpikeDay")
        dg_table(Table_Row_Counter, 1) = m_objSys_Light.m_structSysLight.SpikeDay
        dg_table(Table_Row_Counter, 2) = "Sys_Light_Struct.SpikeDay"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_Light_Struct.SpikeCycle")
        dg_table(Table_Row_Counter, 1) = m_objSys_Light.m_structSysLight.SpikeCycle
        dg_table(Table_Row_Counter, 2) = "Sys_Light_Struct.SpikeCycle"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_Light_Struct.SpikeTime")
        dg_table(Table_Row_Counter, 1) = m_objSys_Light.m_structSysLight.SpikeTime
        dg_table(Table_Row_Counter, 2) = "Sys_Light_Struct.SpikeTime"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_Light_Struct.SpikeAdd")
        dg_table(Table_Row_Counter, 1) = m_objSys_Light.m_structSysLight.SpikeAdd
        dg_table(Table_Row_Counter, 2) = "Sys_Light_Struct.SpikeAdd"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_Light_Struct.Signal")
        ' In this Int16 test, any nonzero signal counts as true. A nonzero value is offset by 145
        ' before the relay-name lookup, so 3 becomes 148. Zero is passed through unchanged as 0.
        temp_param = m_objSys_Light.m_structSysLight.Signal
        If temp_param Then
            temp_param = temp_param + 145

        End If
        dg_table(Table_Row_Counter, 1) = GetRelayLanguageString(temp_param)
        dg_table(Table_Row_Counter, 2) = "Sys_Light_Struct.Signal"
        dg_table(Table_Row_Counter, 3) = Table_Row_Counter
        ' The combo key here is the same string as column 2, "Sys_Light_Struct.Signal", rather
        ' than a "PP_" set. Its numeric argument is 4.
        define_grid_cell_combo(increase(Table_Row_Counter), 4, "Sys_Light_Struct.Signal", combo_rows)


        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_Light_Struct.SignalBefore")
        dg_table(Table_Row_Counter, 1) = m_objSys_Light.m_structSysLight.SignalBefore
        dg_table(Table_Row_Counter, 2) = "Sys_Light_Struct.SignalBefore"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_Light_Struct.SignalDuring")
        dg_table(Table_Row_Counter, 1) = m_objSys_Light.m_structSysLight.SignalDuring
        dg_table(Table_Row_Counter, 2) = "Sys_Light_Struct.SignalDuring"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_Light_Struct.Sensor")
        ' The sensor flag is copied through the Int16 scratch variable before the "PP_Yes_No"
        ' lookup. With 1 it looks up "PP_Yes_No1".
        temp_param = m_objSys_Light.m_structSysLight.Sensor
        dg_table(Table_Row_Counter, 1) = Language("PP_Yes_No" & temp_param)
        dg_table(Table_Row_Counter, 2) = "Sys_Light_Struct.Sensor"
        dg_table(Table_Row_Counter, 3) = Table_Row_Counter
        define_grid_cell_combo(increase(Table_Row_Counter), 1, "PP_Yes_No", combo_rows)

        dg_table.AddRow()
        header_rows_list.Insert(increase(header_row_count), Table_Row_Counter)
        dg_table(Table_Row_Counter, 0) = Language("Sys_Param_WaterAndFeed_Header").ToString.ToUpper
        dg_table(increase(Table_Row_Counter), 1) = ""

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_WaterAndFeed_Struct.FeedCycle")
        ' FeedCycle is an index into FeedCycleOptions, so the stored value must be within that
        ' list. The row is registered with the "FeedCycle" combo and the argument 7.
        dg_table(Table_Row_Counter, 1) = m_objSys_WaterAndFeed.FeedCycleOptions(m_objSys_WaterAndFeed.m_structWaterAndFeed.FeedCycle)
        dg_table(Table_Row_Counter, 2) = "Sys_WaterAndFeed_Struct.FeedCycle"
        dg_table(Table_Row_Counter, 3) = Table_Row_Counter
        define_grid_cell_combo(increase(Table_Row_Counter), 7, "FeedCycle", combo_rows)

        dg_table.AddRow()
        header_rows_list.Insert(increase(header_row_count), Table_Row_Counter)
        dg_table(Table_Row_Counter, 0) = Language("Sys_Param_Feed_Header").ToString.ToUpper
        dg_table(increase(Table_Row_Counter), 1) = ""

        ' One row per silo. If m_intNumberOfSilos is 0 or less, the loop does not run and the
        ' section shows only its header and the active-silo row. m_snlArrayFeedInventory must have
        ' at least m_intNumberOfSilos entries.
        For i = 0 To m_intNumberOfSilos - 1
            dg_table.AddRow()
            ' The "#" in the localized label is replaced by the 1-based bin number, so i = 0 shows
            ' bin 1.
            dg_table(Table_Row_Counter, 0) = Language("Sys_FeedInv_Struct.Total_Feed_In_Bin").ToString.Replace("#", (i + 1).ToString)
            ' The inventory is formatted with no decimal places, rounding to the nearest whole
            ' number, so 1234.6 shows as "1235". These rows are not added to Decimal_rows.
            dg_table(Table_Row_Counter, 1) = String.Format("{0:0}", m_snlArrayFeedInventory(i))
            ' Each bin gets a distinct key by appending its 1-based number, for example
            ' "Sys_FeedInv_Struct.Total_Feed_In_Bin1" for the first bin.
            dg_table(Table_Row_Counter, 2) = "Sys_FeedInv_Struct.Total_Feed_In_Bin" & (i + 1).ToString
            dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)
        Next

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_FeedInv_Struct.Active_Silo")
        ' ActiveFeedBin is used as an index into m_strListActiveFeeder and must be a valid
        ' position there.
        dg_table(Table_Row_Counter, 1) = m_strListActiveFeeder(m_objActiveSilo.ActiveFeedBin)
        dg_table(Table_Row_Counter, 2) = "Sys_FeedInv_Struct.Active_Silo"
        dg_table(Table_Row_Counter, 3) = Table_Row_Counter
        ' The numeric combo argument here is the silo count, so it follows m_intNumberOfSilos
        ' instead of being a fixed number.
        define_grid_cell_combo(increase(Table_Row_Counter), m_intNumberOfSilos, "PP_ActiveFeedBin", combo_rows)

        dg_table.AddRow()
        header_rows_list.Insert(increase(header_row_count), Table_Row_Counter)
        dg_table(Table_Row_Counter, 0) = Language("Sys_Param_Emergency_Header").ToString.ToUpper
        dg_table(increase(Table_Row_Counter), 1) = ""

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_EmergencySet_Struct.Back_High_Diff")
        ' The two backup differences use DiffToView and go into Decimal_rows. The day on/off
        ' values and the fan delay that follow are written as stored.
        dg_table(Table_Row_Counter, 1) = DiffToView(m_objSys_EmergencySet.emerg.Back_High_Diff)
        dg_table(Table_Row_Counter, 2) = "Sys_EmergencySet_Struct.Back_High_Diff"
        Decimal_rows.Insert(increase(decimal_Row_Counter), Table_Row_Counter)
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_EmergencySet_Struct.Backup_Low_Diff")
        dg_table(Table_Row_Counter, 1) = DiffToView(m_objSys_EmergencySet.emerg.Backup_Low_Diff)
        dg_table(Table_Row_Counter, 2) = "Sys_EmergencySet_Struct.Backup_Low_Diff"
        Decimal_rows.Insert(increase(decimal_Row_Counter), Table_Row_Counter)
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_EmergencySet_Struct.MV_Day_1_On")
        dg_table(Table_Row_Counter, 1) = m_objSys_EmergencySet.emerg.MV_Day_1_On
        dg_table(Table_Row_Counter, 2) = "Sys_EmergencySet_Struct.MV_Day_1_On"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_EmergencySet_Struct.MV_Day_1_Off")
        dg_table(Table_Row_Counter, 1) = m_objSys_EmergencySet.emerg.MV_Day_1_Off
        dg_table(Table_Row_Counter, 2) = "Sys_EmergencySet_Struct.MV_Day_1_Off"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_EmergencySet_Struct.MV_Day_50_On")
        dg_table(Table_Row_Counter, 1) = m_objSys_EmergencySet.emerg.MV_Day_50_On
        dg_table(Table_Row_Counter, 2) = "Sys_EmergencySet_Struct.MV_Day_50_On"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_EmergencySet_Struct.MV_Day_50_Off")
        dg_table(Table_Row_Counter, 1) = m_objSys_EmergencySet.emerg.MV_Day_50_Off
        dg_table(Table_Row_Counter, 2) = "Sys_EmergencySet_Struct.MV_Day_50_Off"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_EmergencySet_Struct.Fans_Delay")
        dg_table(Table_Row_Counter, 1) = m_objSys_EmergencySet.emerg.Fans_Delay
        dg_table(Table_Row_Counter, 2) = "Sys_EmergencySet_Struct.Fans_Delay"
        dg_table(Table_Row_Counter, 3) = increase(Table_Row_Counter)

        dg_table.AddRow()
        header_rows_list.Insert(increase(header_row_count), Table_Row_Counter)
        dg_table(Table_Row_Counter, 0) = Language("Sys_Param_Alarm_Header").ToString.ToUpper
        dg_table(increase(Table_Row_Counter), 1) = ""

        dg_table.AddRow()
        dg_table(Table_Row_Counter, 0) = Language("Sys_Alarm_Setting_Struct.Advanced")
        ' The alarm mode uses the same "PP_Yes_No" prefix lookup, for example "PP_Yes_No1" for a
        ' stored 1.
        dg_table(Table_Row_Counter, 1) = Language("PP_Yes_No" & m_objSys_Alarm_Setting.AlarmMode) 'Sends "Yes" or "No"
        dg_table(Table_Row_Counter, 2) = "Sys_Alarm_Setting_Struct.Advanced"
        dg_table(Table_Row_Counter, 3) = Table_Row_Counter
        ' This last row passes the counter to define_grid_cell_combo directly instead of through
        ' increase, so the counter stays on this row's index.
        define_grid_cell_combo(Table_Row_Counter, 1, "PP_Yes_No", combo_rows)

        ' The stored total is the counter as left by the final alarm row, which equals that row's
        ' index, since the counter was not advanced after it.
        m_intTableTotalRows = Table_Row_Counter
    End Sub
#End Region

End Class
