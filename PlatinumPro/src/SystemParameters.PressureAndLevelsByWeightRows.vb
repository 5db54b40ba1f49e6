' Builds two sections of the system-parameters grid: one for static-pressure settings and one for
' minimum and maximum ventilation levels by weight. Each section starts with an upper-cased header
' row. Each following row has four cells: a localized label in column 0, the value converted for
' display in column 1, a key naming the source struct field in column 2, and the row's own index
' in column 3. Both methods share the ByRef counters with their caller, so rows, header positions
' and decimal-row positions keep counting across sections. They also share the class lists
' header_rows_list, Decimal_rows and combo_rows, which record which rows are headers, which hold
' decimals and which are drop-downs.
Option Explicit On
Imports DalnoMex
Imports SolnoLio


Partial Public Class SystemParameters
    Inherits cPlatinumProTable




#Region "just for readability"

#Region "Copy from ..... Table "
    ''' <summary>
    ''' Appends the pressure section starting at row_num and leaves row_num, header_row_index and
    ''' Decimal_row_index pointing past what was added. In Tunnel vent mode it adds 13 rows (header,
    ''' four common settings, two incoming-air pressures, two emergency rows, two low-pressure
    ''' levels, production time, attic advance). In any other mode it adds 12 rows (header, four
    ''' common, two emergency, three standard-mode rows, production time, second pressure fan).
    ''' </summary>
    Protected Sub UpdatePressureSetInGrid(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)

        With dg_table
            dg_table.AddRow()
            ' Records the header's grid row in header_rows_list, at the slot header_row_index had
            ' on entry, before row_num moves on.
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(row_num, 0) = CStr(Language("Sys_Param_Pressuer_Header")).ToUpper
            ' The header row gets an empty value cell. The increase call on row_num is what moves
            ' the counter to the row the next AddRow creates; every row below ends the same way.
            .Item(increase(row_num), 1) = "" ' should be empty

            dg_table.AddRow()
            .Item(row_num, 0) = Language("Sys_StaticPressure_Struct.Wind_Gust")
            .Item(row_num, 1) = Me.m_objSys_StaticPressure.m_structSysPressure.Wind_Gust
            .Item(row_num, 2) = "Sys_StaticPressure_Struct.Wind_Gust"
            .Item(row_num, 3) = increase(row_num)

            dg_table.AddRow()
            .Item(row_num, 0) = Language("Sys_StaticPressure_Struct.Tunnel_press")
            ' Yes/no settings show the text looked up from "PP_Yes_No" joined to the stored
            ' number. For example, a stored 0 is displayed as Language("PP_Yes_No0").
            .Item(row_num, 1) = Language("PP_Yes_No" & CStr(Me.m_objSys_StaticPressure.m_structSysPressure.Tunnel_press))
            .Item(row_num, 2) = "Sys_StaticPressure_Struct.Tunnel_press"
            .Item(row_num, 3) = row_num
            ' For combo rows, column 3 takes row_num without advancing it. The advance happens
            ' here instead, so the drop-down built from the "PP_Yes_No" list is registered in
            ' combo_rows for this same row.
            define_grid_cell_combo(increase(row_num), 1, "PP_Yes_No", combo_rows)

            dg_table.AddRow()
            .Item(row_num, 0) = Language("Sys_StaticPressure_Struct.TransitionTunnel")
            .Item(row_num, 1) = Language("PP_Yes_No" & CStr(Me.m_objSys_StaticPressure.m_structSysPressure.TransitionTunnel))
            .Item(row_num, 2) = "Sys_StaticPressure_Struct.TransitionTunnel"
            .Item(row_num, 3) = row_num
            define_grid_cell_combo(increase(row_num), 1, "PP_Yes_No", combo_rows)

            dg_table.AddRow()
            .Item(row_num, 0) = Language("Sys_StaticPressure_Struct.SideVent")
            .Item(row_num, 1) = Language("PP_Min_Vent_Press_Combo" & CStr(Me.m_objSys_StaticPressure.m_structSysPressure.SideVent))
            .Item(row_num, 2) = "Sys_StaticPressure_Struct.SideVent"
            .Item(row_num, 3) = row_num
            define_grid_cell_combo(increase(row_num), 1, "PP_Min_Vent_Press", combo_rows)


            ' The incoming-air pressure limits exist only in Tunnel mode. They go through
            ' DiffToView, and each is listed in Decimal_rows.
            If VentMode = DalnoMex.VentMode.Tunnel Then
                dg_table.AddRow()
                .Item(row_num, 0) = Language("Static_pressure_Set_Low_Incoming_Air")
                .Item(row_num, 1) = DiffToView(Me.m_objSys_StaticPressure.m_structSysPressure.Pressure_Low_Temp)
                .Item(row_num, 2) = "Sys_StaticPressure_Struct.Pressure_Low_Temp"
                ' The Decimal_rows entry must be made before column 3 advances row_num; done
                ' afterwards, it would point at the following row.
                Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                .Item(row_num, 3) = increase(row_num)

                dg_table.AddRow()
                .Item(row_num, 0) = Language("Static_pressure_Set_High_Incoming_Air")
                .Item(row_num, 1) = DiffToView(Me.m_objSys_StaticPressure.m_structSysPressure.Pressure_Hi_Temp)
                .Item(row_num, 2) = "Sys_StaticPressure_Struct.Pressure_Hi_Temp"
                Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                .Item(row_num, 3) = increase(row_num)
            End If


            ' The emergency delay and opening values are shown as stored, with no conversion, in
            ' every vent mode.
            dg_table.AddRow()
            .Item(row_num, 0) = Language("Sys_StaticPressure_Struct.PressEmergencyDelay")
            .Item(row_num, 1) = Me.m_objSys_StaticPressure.m_structSysPressure.PressEmergencyDelay
            .Item(row_num, 2) = "Sys_StaticPressure_Struct.PressEmergencyDelay"
            .Item(row_num, 3) = increase(row_num)

            dg_table.AddRow()
            .Item(row_num, 0) = Language("Sys_StaticPressure_Struct.EmergecyOpen")
            .Item(row_num, 1) = Me.m_objSys_StaticPressure.m_structSysPressure.EmergecyOpen
            .Item(row_num, 2) = "Sys_StaticPressure_Struct.EmergecyOpen"
            .Item(row_num, 3) = increase(row_num)


            ' The two modes add different low-pressure rows. Tunnel mode adds two rows; other
            ' modes add three, including a slow/fast motor drop-down. Row numbers after this block
            ' therefore differ by one between modes.
            If VentMode = DalnoMex.VentMode.Tunnel Then
                dg_table.AddRow()
                .Item(row_num, 0) = Language("Sys_StaticPressure_Struct.Min_Level_Low_Press")
                .Item(row_num, 1) = Me.m_objSys_StaticPressure.m_structSysPressure.Min_Level_Low_Press
                .Item(row_num, 2) = "Sys_StaticPressure_Struct.Min_Level_Low_Press"
                .Item(row_num, 3) = increase(row_num)

                dg_table.AddRow()
                .Item(row_num, 0) = Language("Sys_StaticPressure_Struct.Tunnel_Low_Press")
                .Item(row_num, 1) = Me.m_objSys_StaticPressure.m_structSysPressure.Tunnel_Low_Press
                .Item(row_num, 2) = "Sys_StaticPressure_Struct.Tunnel_Low_Press"
                .Item(row_num, 3) = increase(row_num)
            Else
                dg_table.AddRow()
                .Item(row_num, 0) = Language("Sys_StaticPressure_Struct.STD_MinTunLevel")
                .Item(row_num, 1) = Me.m_objSys_StaticPressure.m_structSysPressure.STD_MinTunLevel
                .Item(row_num, 2) = "Sys_StaticPressure_Struct.STD_MinTunLevel"
                .Item(row_num, 3) = increase(row_num)

                dg_table.AddRow()
                .Item(row_num, 0) = Language("Sys_StaticPressure_Struct.TR_Start_Fan")
                .Item(row_num, 1) = Me.m_objSys_StaticPressure.m_structSysPressure.TR_Start_Fan
                .Item(row_num, 2) = "Sys_StaticPressure_Struct.TR_Start_Fan"
                .Item(row_num, 3) = increase(row_num)

                dg_table.AddRow()
                .Item(row_num, 0) = Language("Sys_StaticPressure_Struct.Motor")
                ' Display text comes from "PP_Slow_Fast" plus the stored value, which is the same
                ' pattern as the yes/no rows.
                .Item(row_num, 1) = Language("PP_Slow_Fast" & CStr(Me.m_objSys_StaticPressure.m_structSysPressure.Motor))
                .Item(row_num, 2) = "Sys_StaticPressure_Struct.Motor"
                .Item(row_num, 3) = row_num
                define_grid_cell_combo(increase(row_num), 1, "PP_Slow_Fast", combo_rows)

            End If

            dg_table.AddRow()
            .Item(row_num, 0) = Language("Sys_StaticPressure_Struct.Press_Produce_Time")
            .Item(row_num, 1) = Me.m_objSys_StaticPressure.m_structSysPressure.Press_Produce_Time
            .Item(row_num, 2) = "Sys_StaticPressure_Struct.Press_Produce_Time"
            .Item(row_num, 3) = increase(row_num)

            ' The last row also depends on the mode. Tunnel mode shows the attic advance value,
            ' while other modes show a second-pressure-fan selector.
            If VentMode = DalnoMex.VentMode.Tunnel Then
                dg_table.AddRow()
                .Item(row_num, 0) = Language("Sys_StaticPressure_Struct.AtticAdvanceOpen")
                .Item(row_num, 1) = Me.m_objSys_StaticPressure.m_structSysPressure.AtticAdvanceOpen
                .Item(row_num, 2) = "Sys_StaticPressure_Struct.AtticAdvanceOpen"
                .Item(row_num, 3) = increase(row_num)
            Else
                dg_table.AddRow()
                .Item(row_num, 0) = Language("Sys_StaticPressure_Struct.SecondPressureFan")
                ' The value cell starts blank and is filled only through the drop-down registered
                ' below.
                .Item(row_num, 1) = "" ' should be empty
                .Item(row_num, 2) = "Sys_StaticPressure_Struct.SecondPressureFan"
                .Item(row_num, 3) = row_num
                ' Unlike the other combo rows, the second argument here is computed: the largest
                ' analog-output group size for ExhaustFan plus that for TunnelFan, plus one. For
                ' example, groups of 4 and 2 give 7.
                define_grid_cell_combo(increase(row_num), (Me.m_objDevicesGroupsManager.MaxDevicesInGroup("ExhaustFan", TypeOfIO.AnalogOutput) + Me.m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelFan", TypeOfIO.AnalogOutput)) + 1, "Tunnel", combo_rows)
            End If
        End With
    End Sub

#End Region

#Region "Copy from ..... Table "
    ''' <summary>
    ''' Appends the ventilation-levels-by-weight section, choosing its layout from the table's
    ''' Table_Version. Versions 1 and 2 read m_StructMinMaxLevel and add 9 rows, 3 of them decimal.
    ''' Every other version reads m_StructMinMaxLevelVer3 and adds 10 rows, 4 of them decimal,
    ''' because of the extra medium-temperature row.
    ''' </summary>
    Protected Sub UpdateVentLevelsByWeghtSetInGrid(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, _
                                                   ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)

        With dg_table
            dg_table.AddRow()
            ' The header position is recorded and row_num advanced the same way as in the pressure
            ' section.
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(row_num, 0) = CStr(Language("MinMaxLevelByWeightSetTitle")).ToUpper
            .Item(increase(row_num), 1) = ""
            ' Only the values 1 and 2 select the older layout; 0 and anything above 2 fall to Case
            ' Else.
            Select Case Me.m_objSys_VentilationLevelsByWeight.Table_Version
                Case 1, 2
                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("MinMaxLevelByWeightSetPointWarm")
                    ' The warm value goes through DiffToView, while the cold (and, in the other
                    ' layout, medium) temperatures go through TempToView with True. The three are
                    ' therefore converted differently before display.
                    .Item(row_num, 1) = DiffToView(Me.m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel.WarmTemperature)
                    .Item(row_num, 2) = "Sys_VentilationLevelsByWeight_Struct.WarmTemperature"
                    Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                    .Item(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("MinMaxLevelByWeightSetPointCold")
                    .Item(row_num, 1) = TempToView(Me.m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel.ColdTemperature, True)
                    .Item(row_num, 2) = "Sys_VentilationLevelsByWeight_Struct.ColdTemperature"
                    Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                    .Item(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("MinMaxLevelByWeightSetPointAirChange")
                    ' The air change is converted toward the view with the pattern "{0:0.00}". In
                    ' .NET composite formatting this gives two decimals, for example 1.5 shown as
                    ' 1.50. The row is also listed in Decimal_rows.
                    .Item(row_num, 1) = AirWeightConvertor(Me.m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel.AirChange, DataDirection.ToView, "{0:0.00}")
                    .Item(row_num, 2) = "Sys_VentilationLevelsByWeight_Struct.AirChange"
                    Decimal_rows.Insert(increase(Decimal_row_index), row_num)

                    .Item(row_num, 3) = increase(row_num)
                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("MinMaxLevelByWeightSetPointCycleTime")
                    .Item(row_num, 1) = Me.m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel.CycleTime
                    .Item(row_num, 2) = "Sys_VentilationLevelsByWeight_Struct.CycleTime"
                    .Item(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("MinMaxLevelByWeightSetPointOnTime")
                    .Item(row_num, 1) = Me.m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel.OnTime
                    .Item(row_num, 2) = "Sys_VentilationLevelsByWeight_Struct.OnTime"
                    .Item(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("MinMaxLevelByWeightSetPointOffTime")
                    .Item(row_num, 1) = Me.m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel.OffTime
                    .Item(row_num, 2) = "Sys_VentilationLevelsByWeight_Struct.OffTime"
                    .Item(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("MinMaxLevelByWeightAirChangeByHumidity")
                    ' Both version 1 and version 2 reach this line, so m_StructMinMaxLevel must be
                    ' convertible to the Ver2 structure in either case. If the CType conversion
                    ' fails, it throws before the row is finished.
                    .Item(row_num, 1) = CType(Me.m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel, Sys_ByWeightMinMaxLevel.Sys_ByWeightMinMaxLevel_StructVer2).HumCo2Percent
                    .Item(row_num, 2) = "Sys_VentilationLevelsByWeight_Struct.HumCo2Percent"
                    .Item(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("MinMaxLevelByWeightAirPerWeight")
                    .Item(row_num, 1) = CType(Me.m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel, Sys_ByWeightMinMaxLevel.Sys_ByWeightMinMaxLevel_StructVer2).NumOfCurvePoints
                    .Item(row_num, 2) = "Sys_VentilationLevelsByWeight_Struct.NumOfCurvePoints"
                    .Item(row_num, 3) = increase(row_num)


                ' This layout mirrors the one above but reads every value directly from the Ver3
                ' structure, so no cast is needed for the humidity and curve-point fields.
                Case Else
                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("MinMaxLevelByWeightSetPointWarm")
                    .Item(row_num, 1) = DiffToView(Me.m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.WarmTemperature)
                    .Item(row_num, 2) = "Sys_VentilationLevelsByWeight_Struct.WarmTemperature"
                    Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                    .Item(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("MinMaxLevelByWeightSetPointMed")
                    ' In two-point curve mode the medium temperature is shown as "---" instead of
                    ' a converted value. The row, its key and its Decimal_rows entry are still
                    ' added, so row numbering is the same in both curve modes.
                    If Me.m_objProgramSetup.CurvePoint = CurvePoint.TwoPoint Then
                        .Item(row_num, 1) = "---"
                    Else
                        .Item(row_num, 1) = TempToView(Me.m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.MedTemperature, True)
                    End If
                    .Item(row_num, 2) = "Sys_VentilationLevelsByWeight_Struct.MedTemperature"
                    Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                    .Item(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("MinMaxLevelByWeightSetPointCold")
                    .Item(row_num, 1) = TempToView(Me.m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.ColdTemperature, True)
                    .Item(row_num, 2) = "Sys_VentilationLevelsByWeight_Struct.ColdTemperature"
                    Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                    .Item(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("MinMaxLevelByWeightSetPointAirChange")
                    ' The conversion and two-decimal format are the same as in the older layout;
                    ' only the source structure differs.
                    .Item(row_num, 1) = AirWeightConvertor(Me.m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.AirChange, DataDirection.ToView, "{0:0.00}")
                    .Item(row_num, 2) = "Sys_VentilationLevelsByWeight_Struct.AirChange"
                    Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                    .Item(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("MinMaxLevelByWeightSetPointCycleTime")
                    .Item(row_num, 1) = Me.m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.CycleTime
                    .Item(row_num, 2) = "Sys_VentilationLevelsByWeight_Struct.CycleTime"
                    .Item(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("MinMaxLevelByWeightSetPointOnTime")
                    .Item(row_num, 1) = Me.m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.OnTime
                    .Item(row_num, 2) = "Sys_VentilationLevelsByWeight_Struct.OnTime"
                    .Item(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("MinMaxLevelByWeightSetPointOffTime")
                    .Item(row_num, 1) = Me.m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.OffTime
                    .Item(row_num, 2) = "Sys_VentilationLevelsByWeight_Struct.OffTime"
                    .Item(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("MinMaxLevelByWeightAirChangeByHumidity")
                    ' In this layout the humidity/CO2 percentage and the number of curve points
                    ' are shown as stored, without unit conversion, like the cycle and on/off
                    ' times above them.
                    .Item(row_num, 1) = Me.m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.HumCo2Percent
                    .Item(row_num, 2) = "Sys_VentilationLevelsByWeight_Struct.HumCo2Percent"
                    .Item(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("MinMaxLevelByWeightAirPerWeight")
                    .Item(row_num, 1) = Me.m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.NumOfCurvePoints
                    .Item(row_num, 2) = "Sys_VentilationLevelsByWeight_Struct.NumOfCurvePoints"
                    ' The final increase leaves row_num at the next free row, which is where the
                    ' caller continues.
                    .Item(row_num, 3) = increase(row_num)
            End Select
        End With
    End Sub
#End Region
#End Region
End Class
