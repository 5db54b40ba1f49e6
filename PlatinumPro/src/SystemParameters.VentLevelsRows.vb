' Fills a data grid with the ventilation-level system parameters, one row per setting, and records
' which rows are headers, decimal values or combo boxes. The row layout depends on the version of
' the ventilation-levels table. Version 2 and above adds a second header, wind-chill and RH rows,
' and orders the timing rows differently; older tables get a single section. The row counter and
' list indexes are ByRef, so the caller's running positions carry on past the rows added here and
' later grid sections can continue from them.
Imports System.Collections.Generic
Imports PlatinumPro.SystemParameters
Imports DalnoMex.Utilities


Partial Public Class SystemParameters
    Inherits cPlatinumProTable

#Region "Members"
#End Region

#Region "Update grid"

    ''' <summary>
    ''' Each setting row holds the translated label in column 0, the value in column 1, the key
    ''' string in column 2 and its row index in column 3. Header rows hold an upper-cased title and
    ''' a blank column 1. Every row starts with AddRow before any Item write, and row_num changes
    ''' only through increase, exactly once per row, so the order of those calls inside each block
    ''' must be kept.
    ''' </summary>
    Protected Sub UpdateVentLevelsSetInGrid(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer,
                                                  ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)

        ' The version is read through the SolnoLio.cTable view of the object. A value of 2 or
        ' higher selects the fourteen-row layout with two headers; anything lower selects the
        ' ten-row layout.
        If CType(m_objSys_VentilationLevels, SolnoLio.cTable).Table_Version >= 2 Then

            'Vent level
            With dg_table
                .AddRow()
                ' The header's index is recorded before row_num is passed to increase, so the list
                ' refers to the row being filled. header_row_index goes through increase too,
                ' giving each header its own slot.
                header_rows_list.Insert(increase(header_row_index), row_num)
                .Item(row_num, 0) = Language("Sys_Param_Vent_Level_Header").ToString.ToUpper
                ' Writing the blank column 1 is also where the header row takes its single
                ' increase of row_num.
                .Item(increase(row_num), 1) = ""

                .AddRow()
                .Item(row_num, 0) = Language("Sys_VentLevels_Struct.Max_levels")
                .Item(row_num, 1) = m_objSys_VentilationLevels.Maxlevels
                .Item(row_num, 2) = "Sys_VentLevels_Struct.Max_levels"
                ' Passing row_num to increase as the last write of the row closes it; every
                ' ordinary row below ends the same way.
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_VentLevels_Struct.Cycle_Time_Sec")
                .Item(row_num, 1) = m_objSys_VentilationLevels.CycleTimeSec
                .Item(row_num, 2) = "Sys_VentLevels_Struct.Cycle_Time_Sec"
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_VentLevels_Struct.High_Level_Delay")
                .Item(row_num, 1) = m_objSys_VentilationLevels.HighLevelDelay
                .Item(row_num, 2) = "Sys_VentLevels_Struct.High_Level_Delay"
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_VentLevels_Struct.Low_Level_Delay")
                .Item(row_num, 1) = m_objSys_VentilationLevels.LowLevelDelay
                .Item(row_num, 2) = "Sys_VentLevels_Struct.Low_Level_Delay"
                .Item(row_num, 3) = increase(row_num)


                ' This second header exists only in this layout and separates the tunnel,
                ' wind-chill and RH settings from the timing settings above.
                .AddRow()
                header_rows_list.Insert(increase(header_row_index), row_num)
                .Item(row_num, 0) = Language("PP_Set_Points_VentLevel5").ToString.ToUpper
                .Item(increase(row_num), 1) = ""

                .AddRow()
                .Item(row_num, 0) = Language("Sys_VentLevels_Struct.First_Tunnel_Level")
                .Item(row_num, 1) = m_objSys_VentilationLevels.FirstTunnelLevel
                .Item(row_num, 2) = "Sys_VentLevels_Struct.First_Tunnel_Level"
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_VentLevels_Struct.Max_Fan_To_Tunnel")
                .Item(row_num, 1) = m_objSys_VentilationLevels.MaxFanToTunnel
                .Item(row_num, 2) = "Sys_VentLevels_Struct.Max_Fan_To_Tunnel"
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_VentLevels_Struct.Tunnel_Exit_Delay")
                .Item(row_num, 1) = m_objSys_VentilationLevels.TunnelExitDelay
                .Item(row_num, 2) = "Sys_VentLevels_Struct.Tunnel_Exit_Delay"
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_VentLevels_Struct.Diff_To_Exit_Tunnel")
                ' DiffToView converts the stored value for display, and each field shown through
                ' it is also listed in Decimal_rows: four fields in this layout and two in the
                ' older one.
                .Item(row_num, 1) = DiffToView(m_objSys_VentilationLevels.DiffToExitTunnel)
                .Item(row_num, 2) = "Sys_VentLevels_Struct.Diff_To_Exit_Tunnel"
                ' This insert must stay before the increase on the next line, because that call is
                ' what changes row_num; after it the recorded index would point at the following
                ' row.
                Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_VentLevels_Struct.T_Out_To_Exit_Tunnel")
                .Item(row_num, 1) = DiffToView(m_objSys_VentilationLevels.TOutToExitTunnel)
                .Item(row_num, 2) = "Sys_VentLevels_Struct.T_Out_To_Exit_Tunnel"
                Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_VentLevels_Struct.EnableWindChill")
                ' The yes/no text is found by appending the stored EnableWindChill value to the
                ' PP_Yes_No key, so each possible value needs its own language entry.
                .Item(row_num, 1) = Language("PP_Yes_No" & m_objSys_VentilationLevels.EnableWindChill)
                .Item(row_num, 2) = "Sys_VentLevels_Struct.EnableWindChill"
                ' Column 3 gets row_num without increase here. This row's single increase happens
                ' in the combo call below instead.
                .Item(row_num, 3) = row_num

                ' Registers column 1 of this row as a combo of kind VentLevel, tracked in
                ' combo_rows, and carries the row's one pass of row_num through increase.
                define_grid_cell_combo(increase(row_num), 1, "VentLevel", combo_rows)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_VentLevels_Struct.WindChillLimit")
                .Item(row_num, 1) = DiffToView(m_objSys_VentilationLevels.WindChillLimit)
                .Item(row_num, 2) = "Sys_VentLevels_Struct.WindChillLimit"
                Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_VentLevels_Struct.RHEffect")
                .Item(row_num, 1) = DiffToView(m_objSys_VentilationLevels.RHEffect)
                .Item(row_num, 2) = "Sys_VentLevels_Struct.RHEffect"
                Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                ' This is the last row of the newer layout. With both headers counted, row_num has
                ' gone through increase fourteen times.
                .Item(row_num, 3) = increase(row_num)
            End With

        Else
            ' Older tables get one header and no wind-chill or RH rows. The shared fields appear
            ' in a different order, so only the column 2 key stays the same for a setting across
            ' both layouts.
            With dg_table
                .AddRow()
                header_rows_list.Insert(increase(header_row_index), row_num)
                .Item(row_num, 0) = Language("Sys_Param_Vent_Level_Header").ToString.ToUpper
                .Item(increase(row_num), 1) = ""

                .AddRow()
                .Item(row_num, 0) = Language("Sys_VentLevels_Struct.Max_levels")
                .Item(row_num, 1) = m_objSys_VentilationLevels.Maxlevels
                .Item(row_num, 2) = "Sys_VentLevels_Struct.Max_levels"
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_VentLevels_Struct.First_Tunnel_Level")
                .Item(row_num, 1) = m_objSys_VentilationLevels.FirstTunnelLevel
                .Item(row_num, 2) = "Sys_VentLevels_Struct.First_Tunnel_Level"
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_VentLevels_Struct.Max_Fan_To_Tunnel")
                .Item(row_num, 1) = m_objSys_VentilationLevels.MaxFanToTunnel
                .Item(row_num, 2) = "Sys_VentLevels_Struct.Max_Fan_To_Tunnel"
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_VentLevels_Struct.Diff_To_Exit_Tunnel")
                .Item(row_num, 1) = DiffToView(m_objSys_VentilationLevels.DiffToExitTunnel)
                .Item(row_num, 2) = "Sys_VentLevels_Struct.Diff_To_Exit_Tunnel"
                ' As in the newer layout, the decimal row is recorded before increase changes
                ' row_num.
                Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_VentLevels_Struct.T_Out_To_Exit_Tunnel")
                .Item(row_num, 1) = DiffToView(m_objSys_VentilationLevels.TOutToExitTunnel)
                .Item(row_num, 2) = "Sys_VentLevels_Struct.T_Out_To_Exit_Tunnel"
                Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_VentLevels_Struct.High_Level_Delay")
                .Item(row_num, 1) = m_objSys_VentilationLevels.HighLevelDelay
                .Item(row_num, 2) = "Sys_VentLevels_Struct.High_Level_Delay"
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_VentLevels_Struct.Low_Level_Delay")
                .Item(row_num, 1) = m_objSys_VentilationLevels.LowLevelDelay
                .Item(row_num, 2) = "Sys_VentLevels_Struct.Low_Level_Delay"
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_VentLevels_Struct.Cycle_Time_Sec")
                .Item(row_num, 1) = m_objSys_VentilationLevels.CycleTimeSec
                .Item(row_num, 2) = "Sys_VentLevels_Struct.Cycle_Time_Sec"
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("Sys_VentLevels_Struct.Tunnel_Exit_Delay")
                .Item(row_num, 1) = m_objSys_VentilationLevels.TunnelExitDelay
                .Item(row_num, 2) = "Sys_VentLevels_Struct.Tunnel_Exit_Delay"
                ' This is the last row of the older layout, after ten passes of row_num through
                ' increase, header included.
                .Item(row_num, 3) = increase(row_num)
            End With
        End If

    End Sub

#End Region

End Class
