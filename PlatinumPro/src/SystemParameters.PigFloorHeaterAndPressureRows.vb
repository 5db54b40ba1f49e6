' Builds the pig floor heater and static pressure sections of the system parameter grid by
' appending rows to a datagridTable. Each row records whether it is a header, a decimal value or a
' combo cell. Both methods share one row layout: column 0 holds a translated label, column 1 the
' displayed value, column 2 a fixed key string naming the source field, and column 3 the row's own
' index. The ByRef counters row_num, header_row_index and Decimal_row_index carry over between
' calls, so each section continues where the previous one stopped. The values shown are whatever
' m_objSysFloorHeater and m_objSys_StaticPressure hold when the method runs.
Imports DalnoMex
Imports VelvonoSqlClass
Imports SolnoLio
Imports ControllerConfiguration

Partial Public Class SystemParameters
    Inherits cPlatinumProTable

#Region "Variables"


#End Region

#Region "Methodes"

    ''' <summary>
    ''' Appends the floor heater header and a set of parameter rows chosen by table version and, for
    ''' versions other than 1, by the program heat mode. Each increase(row_num) moves on to the next
    ''' row, so entering with row_num = 10 on version 1 puts the header at 10 and parameters at 11
    ''' to 14. That leaves row_num at 15, header_row_index one higher and Decimal_row_index two
    ''' higher.
    ''' </summary>
    Protected Sub UpdateFloorHeaterSetInGridForPigs(ByRef dg_table As datagridTable, ByRef row_num As Int32, ByRef combo_row_index As Int32, ByRef header_row_index As Int32, ByRef Decimal_row_index As Int32)

        ' Version 1 always shows low and high output diffs, mode and response time, with no
        ' dependence on heat mode.
        Select Case m_objSysFloorHeater.Table_Version
            Case 1

                With dg_table
                    .AddRow()
                    'add header row index
                    header_rows_list.Insert(increase(header_row_index), row_num)
                    'header

                    .Item(row_num, 0) = Language.Item("m_objSysFloorHeater.Header").ToString.ToUpper
                    ' The header index is recorded in header_rows_list before this step. Advancing
                    ' row_num here, on the header's empty value cell, is what sends the next
                    ' block's writes to a new row.
                    .Item((increase(row_num)), 1) = ""

                    'Low output temperature diff
                    .AddRow()
                    .Item(row_num, 0) = Language.Item("m_objSysFloorHeater.LowOutputTemperatureDiff")
                    ' Temperature differences are shown through DiffToView, and each such row is
                    ' also listed in Decimal_rows.
                    .Item(row_num, 1) = Me.DiffToView(Me.m_objSysFloorHeater.LowOutputTemperatureDiff)
                    .Item(row_num, 2) = "m_objSysFloorHeater.LowOutputTemperatureDiff"
                    'add decimal row index
                    Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                    ' Decimal_rows.Insert above captures row_num before this increase advances it;
                    ' swapping the two lines would record the following row instead.
                    .Item(row_num, 3) = increase(row_num)

                    'High output temperature diff
                    .AddRow()
                    .Item(row_num, 0) = Language.Item("m_objSysFloorHeater.HighOutputTemperatureDiff")
                    .Item(row_num, 1) = Me.DiffToView(Me.m_objSysFloorHeater.HighOutputTemperatureDiff)
                    .Item(row_num, 2) = "m_objSysFloorHeater.HighOutputTemperatureDiff"
                    'add decimal row index
                    Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                    .Item(row_num, 3) = increase(row_num)

                    ' mode row with combo mode
                    .AddRow()
                    .Item(row_num, 0) = Language.Item("m_objSysFloorHeater.Mode")
                    ' The displayed text is looked up by appending the mode's value to
                    ' "PP_VarHeatMode", so each mode needs a matching language entry.
                    .Item(row_num, 1) = Language("PP_VarHeatMode" & Me.m_objSysFloorHeater.Mode)
                    .Item(row_num, 2) = "m_objSysFloorHeater.Mode"
                    ' Combo rows store row_num without advancing it. The advance happens in the
                    ' define_grid_cell_combo call, so the combo is attached to column 1 of this
                    ' same row.
                    .Item(row_num, 3) = row_num
                    define_grid_cell_combo(increase(row_num), 1, "PP_FloorHeatMode", combo_rows)

                    'Response Time
                    .AddRow()
                    .Item(row_num, 0) = Language.Item("m_objSysFloorHeater.ResponseTime")
                    ' Response time is written as the raw value, with no DiffToView conversion and
                    ' no entry in Decimal_rows.
                    .Item(row_num, 1) = Me.m_objSysFloorHeater.ResponseTime
                    .Item(row_num, 2) = "m_objSysFloorHeater.ResponseTime"
                    .Item(row_num, 3) = increase(row_num)

                End With
            ' Any version other than 1 never shows the mode row, and its rows depend on
            ' m_objProgramSetup.HeatMode.
            Case Else
                With dg_table
                    .AddRow()
                    'add header row index
                    header_rows_list.Insert(increase(header_row_index), row_num)
                    'header

                    .Item(row_num, 0) = Language.Item("m_objSysFloorHeater.Header").ToString.ToUpper
                    .Item((increase(row_num)), 1) = ""
                    ' With heat by difference only, just the low and high output diffs are shown
                    ' and response time is left out. Any other heat mode shows the diffs above and
                    ' below heat, followed by response time.
                    If m_objProgramSetup.HeatMode = VarHeatMode.By_Heat_Difference_Only Then

                        'Low output temperature diff
                        .AddRow()
                        .Item(row_num, 0) = Language.Item("m_objSysFloorHeater.LowOutputTemperatureDiff")
                        .Item(row_num, 1) = Me.DiffToView(Me.m_objSysFloorHeater.LowOutputTemperatureDiff)
                        .Item(row_num, 2) = "m_objSysFloorHeater.LowOutputTemperatureDiff"
                        'add decimal row index
                        Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                        .Item(row_num, 3) = increase(row_num)

                        'High output temperature diff
                        .AddRow()
                        .Item(row_num, 0) = Language.Item("m_objSysFloorHeater.HighOutputTemperatureDiff")
                        .Item(row_num, 1) = Me.DiffToView(Me.m_objSysFloorHeater.HighOutputTemperatureDiff)
                        .Item(row_num, 2) = "m_objSysFloorHeater.HighOutputTemperatureDiff"
                        'add decimal row index
                        Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                        .Item(row_num, 3) = increase(row_num)
                    Else
                        'diff above heat
                        .AddRow()
                        ' The column 2 key here uses the underscored name "Diff_Above_Heat", while
                        ' the value comes from the DiffAboveHeat member.
                        .Item(row_num, 0) = Language.Item("m_objSysFloorHeater.Diff_Above_Heat")
                        .Item(row_num, 1) = Me.DiffToView(Me.m_objSysFloorHeater.DiffAboveHeat)
                        .Item(row_num, 2) = "m_objSysFloorHeater.Diff_Above_Heat"
                        'add decimal row index
                        Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                        .Item(row_num, 3) = increase(row_num)

                        'diff bellow heat
                        .AddRow()
                        .Item(row_num, 0) = Language.Item("m_objSysFloorHeater.Diff_Below_Heat")
                        .Item(row_num, 1) = Me.DiffToView(Me.m_objSysFloorHeater.DiffBelowHeat)
                        .Item(row_num, 2) = "m_objSysFloorHeater.Diff_Below_Heat"
                        'add decimal row index
                        Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                        .Item(row_num, 3) = increase(row_num)

                        'Response Time
                        .AddRow()
                        .Item(row_num, 0) = Language.Item("m_objSysFloorHeater.ResponseTime")
                        .Item(row_num, 1) = Me.m_objSysFloorHeater.ResponseTime
                        .Item(row_num, 2) = "m_objSysFloorHeater.ResponseTime"
                        .Item(row_num, 3) = increase(row_num)
                    End If

                End With
        End Select

    End Sub

    ''' <summary>
    ''' Appends the static pressure header followed by twelve parameter rows, in a fixed order that
    ''' no version or mode changes. Only the low and high incoming-air pressure rows go into
    ''' Decimal_rows, so each call raises Decimal_row_index by two and row_num by thirteen.
    ''' </summary>
    Protected Sub UpdatePressureSetInGridForPigs(ByRef dg_table As datagridTable, ByRef row_num As Int32, ByRef combo_row_index As Int32, ByRef header_row_index As Int32, ByRef Decimal_row_index As Int32)
        With dg_table
            .AddRow()
            'add header row index
            header_rows_list.Insert(increase(header_row_index), row_num)
            'header

            .Item(row_num, 0) = Language.Item("Sys_Param_Pressuer_Header").ToString.ToUpper
            .Item((increase(row_num)), 1) = ""


            'Wind_Gust
            .AddRow()
            .Item(row_num, 0) = Language.Item("Sys_StaticPressure_Struct.Wind_Gust")
            ' Wind gust is copied raw into column 1, without DiffToView.
            .Item(row_num, 1) = Me.m_objSys_StaticPressure.m_structSysPressure.Wind_Gust
            .Item(row_num, 2) = "Sys_StaticPressure_Struct.Wind_Gust"
            .Item(row_num, 3) = increase(row_num)

            'Tunnel_press
            .AddRow()
            .Item(row_num, 0) = Language.Item("Sys_StaticPressure_Struct.Tunnel_press")
            ' Yes/No rows show the translated text found by appending the value's integer form to
            ' "PP_Yes_No"; the combo built below uses the same "PP_Yes_No" list.
            .Item(row_num, 1) = Language("PP_Yes_No" & CInt(Me.m_objSys_StaticPressure.m_structSysPressure.Tunnel_press))
            .Item(row_num, 2) = "Sys_StaticPressure_Struct.Tunnel_press"
            ' As in the floor heater mode row, row_num is advanced only by the
            ' define_grid_cell_combo call, so the combo lands on this row.
            .Item(row_num, 3) = row_num
            define_grid_cell_combo(increase(row_num), 1, "PP_Yes_No", combo_rows)

            'TransitionTunnel
            .AddRow()
            .Item(row_num, 0) = Language.Item("Sys_StaticPressure_Struct.TransitionTunnel")
            .Item(row_num, 1) = Language("PP_Yes_No" & CInt(Me.m_objSys_StaticPressure.m_structSysPressure.TransitionTunnel))
            .Item(row_num, 2) = "Sys_StaticPressure_Struct.TransitionTunnel"
            .Item(row_num, 3) = row_num
            define_grid_cell_combo(increase(row_num), 1, "PP_Yes_No", combo_rows)


            'SideVent
            .AddRow()
            .Item(row_num, 0) = Language.Item("Sys_StaticPressure_Struct.SideVent")
            ' The display key is built from "PP_Min_Vent_Press_Combo", while the combo list below
            ' is named "PP_Min_Vent_Press".
            .Item(row_num, 1) = Language("PP_Min_Vent_Press_Combo" & CInt(Me.m_objSys_StaticPressure.m_structSysPressure.SideVent))
            .Item(row_num, 2) = "Sys_StaticPressure_Struct.SideVent"
            .Item(row_num, 3) = row_num
            define_grid_cell_combo(increase(row_num), 1, "PP_Min_Vent_Press", combo_rows)


            'Pressure_Low_Temp
            .AddRow()
            ' The label key here differs from the column 2 key, so looking a row up by label and
            ' by field key takes different strings.
            .Item(row_num, 0) = Language.Item("Static_pressure_Set_Low_Incoming_Air")
            ' The low and high incoming-air pressures are converted with DiffToView, like the
            ' floor heater differences.
            .Item(row_num, 1) = DiffToView(Me.m_objSys_StaticPressure.m_structSysPressure.Pressure_Low_Temp)
            .Item(row_num, 2) = "Sys_StaticPressure_Struct.Pressure_Low_Temp"
            'add decimal row index
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3) = increase(row_num)


            'Pressure_Hi_Temp
            .AddRow()
            .Item(row_num, 0) = Language.Item("Static_pressure_Set_High_Incoming_Air")
            .Item(row_num, 1) = DiffToView(Me.m_objSys_StaticPressure.m_structSysPressure.Pressure_Hi_Temp)
            .Item(row_num, 2) = "Sys_StaticPressure_Struct.Pressure_Hi_Temp"
            'add decimal row index
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3) = increase(row_num)

            'PressEmergencyDelay
            .AddRow()
            .Item(row_num, 0) = Language.Item("Sys_StaticPressure_Struct.PressEmergencyDelay")
            ' From here to the end of the method, rows hold raw structure values, with no
            ' conversion, no decimal listing and no combo.
            .Item(row_num, 1) = Me.m_objSys_StaticPressure.m_structSysPressure.PressEmergencyDelay
            .Item(row_num, 2) = "Sys_StaticPressure_Struct.PressEmergencyDelay"
            .Item(row_num, 3) = increase(row_num)

            'EmergecyOpen
            .AddRow()
            .Item(row_num, 0) = Language.Item("Sys_StaticPressure_Struct.EmergecyOpen")
            .Item(row_num, 1) = Me.m_objSys_StaticPressure.m_structSysPressure.EmergecyOpen
            .Item(row_num, 2) = "Sys_StaticPressure_Struct.EmergecyOpen"
            .Item(row_num, 3) = increase(row_num)

            'Min_Level_Low_Press
            .AddRow()
            .Item(row_num, 0) = Language.Item("Sys_StaticPressure_Struct.Min_Level_Low_Press")
            .Item(row_num, 1) = Me.m_objSys_StaticPressure.m_structSysPressure.Min_Level_Low_Press
            .Item(row_num, 2) = "Sys_StaticPressure_Struct.Min_Level_Low_Press"
            .Item(row_num, 3) = increase(row_num)

            'Tunnel_Low_Press
            .AddRow()
            .Item(row_num, 0) = Language.Item("Sys_StaticPressure_Struct.Tunnel_Low_Press")
            .Item(row_num, 1) = Me.m_objSys_StaticPressure.m_structSysPressure.Tunnel_Low_Press
            .Item(row_num, 2) = "Sys_StaticPressure_Struct.Tunnel_Low_Press"
            .Item(row_num, 3) = increase(row_num)

            'Press_Produce_Time
            .AddRow()
            .Item(row_num, 0) = Language.Item("Sys_StaticPressure_Struct.Press_Produce_Time")
            .Item(row_num, 1) = Me.m_objSys_StaticPressure.m_structSysPressure.Press_Produce_Time
            .Item(row_num, 2) = "Sys_StaticPressure_Struct.Press_Produce_Time"
            .Item(row_num, 3) = increase(row_num)

            'AtticAdvanceOpen
            .AddRow()
            .Item(row_num, 0) = Language.Item("Sys_StaticPressure_Struct.AtticAdvanceOpen")
            .Item(row_num, 1) = Me.m_objSys_StaticPressure.m_structSysPressure.AtticAdvanceOpen
            .Item(row_num, 2) = "Sys_StaticPressure_Struct.AtticAdvanceOpen"
            ' This last increase leaves row_num on the first row after the pressure section, ready
            ' for the next section the caller adds.
            .Item(row_num, 3) = increase(row_num)


        End With
    End Sub

#End Region

End Class
