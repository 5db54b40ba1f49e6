' Fills the curtain and attic part of the system-parameters grid, choosing its rows from the
' controller's memory version and controller type. Each row is made with AddRow. Its label, value,
' resource key and row number then go into columns 0 to 3, and row_num moves on to the next row.
' Header rows are also recorded in header_rows_list, and temperature rows in Decimal_rows, at
' positions tracked by the ByRef indexes. Because every counter is ByRef, the caller and the
' helpers called here (UpdateCurtainCalibrationSetInGrid, UpdateZoneInletSetInGrid) keep appending
' from where the previous section stopped.
Imports Ralsator
Imports DalnoMex

Partial Public Class SystemParameters
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Before the call, row_num must equal the index of the row that the next AddRow creates,
    ''' because each row's cells are written at row_num right after AddRow. On return, row_num,
    ''' header_row_index and Decimal_row_index point past the last entries written here or by the
    ''' helpers, so the next section can append after them.
    ''' </summary>
    Protected Overridable Sub UpdateCurtainSetInGrid(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        ' Versions 0 to 10 read m_objSys_VentAndCurtainLevels and write their calibration rows
        ' inline. Versions 11 to 16 read the same object but hand the calibration rows to a
        ' helper. Any other value, including a negative one, reads m_objSysSTD_Curtain and
        ' m_objSys_VentAndCurtainLevelsNew instead.
        Select Case m_intMemoryVersion
            Case 0 To 10
                Dim dg = dg_table
                dg_table.AddRow()
                ' The header's index is inserted into header_rows_list while row_num still points
                ' at the header row, and header_row_index advances so the next header is listed
                ' after this one.
                header_rows_list.Insert(utilities.increase(header_row_index), row_num)
                dg(row_num, 0) = Language.Item("Sys_Param_Curtains_Header")
                ' This write is also the step that moves row_num past the header, so the following
                ' AddRow lines up with row_num again.
                dg(utilities.increase(row_num), 1) = "" ' no value col for header
                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.TunnelCurtain_Step")
                dg(row_num, 1) = m_objSys_VentAndCurtainLevels.CurtainStep
                dg(row_num, 2) = "Sys_CurtainsSetup_Struct.TunnelCurtain_Step"
                ' Column 3 is filled by the same call that moves row_num on, so this must be the
                ' last write for the row; every value row below repeats this four-column pattern.
                dg(row_num, 3) = utilities.increase(row_num)
                ' In this version range only, the stop-fan row is left out for GO_Tunnel_LS2,
                ' Tunnel_148Flex and Tunnel_148_Plus; versions 11 to 16 show it for every
                ' controller type.
                If m_enumPlatinumType <> ControllerType.GO_Tunnel_LS2 And m_enumPlatinumType <> ControllerType.Tunnel_148Flex And m_enumPlatinumType <> ControllerType.Tunnel_148_Plus Then

                    dg_table.AddRow()
                    dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan")
                    dg(row_num, 1) = m_objSys_VentAndCurtainLevels.TRCurtStopFan
                    dg(row_num, 2) = "Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan"
                    dg(row_num, 3) = utilities.increase(row_num)

                End If


                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.Inlet2_Day")
                dg(row_num, 1) = m_objSys_VentAndCurtainLevels.Inlet2Day
                dg(row_num, 2) = "Sys_CurtainsSetup_Struct.Inlet2_Day"
                dg(row_num, 3) = utilities.increase(row_num)

                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.Inlet2_Level")
                dg(row_num, 1) = m_objSys_VentAndCurtainLevels.Inlet2Level
                dg(row_num, 2) = "Sys_CurtainsSetup_Struct.Inlet2_Level"
                dg(row_num, 3) = utilities.increase(row_num)

                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.Inlet2_Calib")
                dg(row_num, 1) = m_objSys_VentAndCurtainLevels.Inlet2Calib
                dg(row_num, 2) = "Sys_CurtainsSetup_Struct.Inlet2_Calib"
                dg(row_num, 3) = utilities.increase(row_num)

                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.Power_Up_Calib")
                ' The cell shows a translated string whose resource key is PP_Yes_No followed by
                ' the stored PowerUpCalib value, so a value of 1 looks up PP_Yes_No1.
                dg(row_num, 1) = Language.Item("PP_Yes_No" & m_objSys_VentAndCurtainLevels.PowerUpCalib)
                dg(row_num, 2) = "Sys_CurtainsSetup_Struct.Power_Up_Calib"
                ' Column 3 is written from row_num directly because row_num must still point at
                ' this row when it is handed to define_grid_cell_combo on the next line, and that
                ' call is where row_num advances.
                dg(row_num, 3) = row_num
                ' Makes column 1 of this row a combo cell from the PP_Yes_No list, then moves on
                ' to the next row.
                define_grid_cell_combo(utilities.increase(row_num), 1, "PP_Yes_No", combo_rows, Nothing, Nothing)
                dg_table.AddRow()
                header_rows_list.Insert(utilities.increase(header_row_index), row_num)
                ' Unlike the curtain header, the attic header text is upper-cased.
                dg(row_num, 0) = Language.Item("Sys_Param_Attic_Header").ToString.ToUpper
                dg(utilities.increase(row_num), 1) = "" ' no value col for header
                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.AtticMinTemp")
                ' Temperatures pass through TempToView before display, and the row is added to
                ' Decimal_rows before row_num moves, so that entry names this row.
                dg(row_num, 1) = TempToView(m_objSys_VentAndCurtainLevels.AtticMinTemp, False)
                dg(row_num, 2) = "Sys_CurtainsSetup_Struct.AtticMinTemp"
                Decimal_rows.Insert(utilities.increase(Decimal_row_index), row_num)
                dg(row_num, 3) = utilities.increase(row_num)

                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.Attic_To_Level")
                dg(row_num, 1) = m_objSys_VentAndCurtainLevels.AtticToLevel
                dg(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Level"
                dg(row_num, 3) = utilities.increase(row_num)

                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.Attic_From_Time")
                ' The stored numeric time is converted with FromNumToTime for display rather than
                ' shown raw.
                dg(row_num, 1) = Utilities.FromNumToTime(m_objSys_VentAndCurtainLevels.AtticFromTime)
                dg(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_From_Time"
                dg(row_num, 3) = utilities.increase(row_num)

                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.Attic_To_Time")
                dg(row_num, 1) = Utilities.FromNumToTime(m_objSys_VentAndCurtainLevels.AtticToTime)
                dg(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Time"
                dg(row_num, 3) = utilities.increase(row_num)

                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.MaxTempForAttic")
                dg(row_num, 1) = TempToView(m_objSys_VentAndCurtainLevels.MaxTempForAttic, False)
                dg(row_num, 2) = "Sys_CurtainsSetup_Struct.MaxTempForAttic"
                Decimal_rows.Insert(utilities.increase(Decimal_row_index), row_num)
                dg(row_num, 3) = utilities.increase(row_num)

            ' Same layout as versions 0 to 10, minus the CurtainStep row, with the stop-fan row
            ' shown unconditionally.
            Case 11 To 16
                Dim dg = dg_table
                dg_table.AddRow()
                header_rows_list.Insert(utilities.increase(header_row_index), row_num)
                dg(row_num, 0) = Language.Item("Sys_Param_Curtains_Header")
                dg(utilities.increase(row_num), 1) = "" ' no value col for header
                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan")
                dg(row_num, 1) = m_objSys_VentAndCurtainLevels.TRCurtStopFan
                dg(row_num, 2) = "Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan"
                dg(row_num, 3) = utilities.increase(row_num)

                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.Inlet2_Day")
                dg(row_num, 1) = m_objSys_VentAndCurtainLevels.Inlet2Day
                dg(row_num, 2) = "Sys_CurtainsSetup_Struct.Inlet2_Day"
                dg(row_num, 3) = utilities.increase(row_num)

                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.Inlet2_Level")
                dg(row_num, 1) = m_objSys_VentAndCurtainLevels.Inlet2Level
                dg(row_num, 2) = "Sys_CurtainsSetup_Struct.Inlet2_Level"
                dg(row_num, 3) = utilities.increase(row_num)

                ' The same ByRef counters are passed so the calibration helper appends right after
                ' Inlet2_Level and leaves row_num where the attic header must go.
                UpdateCurtainCalibrationSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
                dg_table.AddRow()
                header_rows_list.Insert(utilities.increase(header_row_index), row_num)
                dg(row_num, 0) = Language.Item("Sys_Param_Attic_Header").ToString.ToUpper
                dg(utilities.increase(row_num), 1) = "" ' no value col for header
                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.AtticMinTemp")
                dg(row_num, 1) = TempToView(m_objSys_VentAndCurtainLevels.AtticMinTemp, False)
                dg(row_num, 2) = "Sys_CurtainsSetup_Struct.AtticMinTemp"
                Decimal_rows.Insert(utilities.increase(Decimal_row_index), row_num)
                dg(row_num, 3) = utilities.increase(row_num)

                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.Attic_To_Level")
                dg(row_num, 1) = m_objSys_VentAndCurtainLevels.AtticToLevel
                dg(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Level"
                dg(row_num, 3) = utilities.increase(row_num)

                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.Attic_From_Time")
                dg(row_num, 1) = Utilities.FromNumToTime(m_objSys_VentAndCurtainLevels.AtticFromTime)
                dg(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_From_Time"
                dg(row_num, 3) = utilities.increase(row_num)

                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.Attic_To_Time")
                dg(row_num, 1) = Utilities.FromNumToTime(m_objSys_VentAndCurtainLevels.AtticToTime)
                dg(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Time"
                dg(row_num, 3) = utilities.increase(row_num)

                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.MaxTempForAttic")
                ' Versions 0 to 10 read MaxTempForAttic here, but this range reads AtticMaxTemp
                ' from the same object, while the label and key stay MaxTempForAttic.
                dg(row_num, 1) = TempToView(m_objSys_VentAndCurtainLevels.AtticMaxTemp, False)
                dg(row_num, 2) = "Sys_CurtainsSetup_Struct.MaxTempForAttic"
                Decimal_rows.Insert(utilities.increase(Decimal_row_index), row_num)
                dg(row_num, 3) = utilities.increase(row_num)
            ' The newer layout uses separate curtain-position settings and a reordered attic block
            ' that ends in a fan-selection combo.
            Case Else
                Dim dg = dg_table
                dg_table.AddRow()
                header_rows_list.Insert(utilities.increase(header_row_index), row_num)
                dg(row_num, 0) = Language.Item("Sys_Param_Curtains_Header")
                dg(utilities.increase(row_num), 1) = "" ' no value col for header

                dg_table.AddRow()
                ' In this branch, column 2 keeps the same m_structCurtain key that was used to
                ' fetch the label.
                dg(row_num, 0) = Language.Item("m_structCurtain.MinPosition")
                dg(row_num, 1) = m_objSysSTD_Curtain.MinPosition
                dg(row_num, 2) = "m_structCurtain.MinPosition"
                dg(row_num, 3) = utilities.increase(row_num)

                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("m_structCurtain.StepsDelay")
                dg(row_num, 1) = m_objSysSTD_Curtain.StepsDelay
                dg(row_num, 2) = "m_structCurtain.StepsDelay"
                dg(row_num, 3) = utilities.increase(row_num)

                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("m_structCurtain.StepSizePercent")
                dg(row_num, 1) = m_objSysSTD_Curtain.StepSizePercent
                dg(row_num, 2) = "m_structCurtain.StepSizePercent"
                dg(row_num, 3) = utilities.increase(row_num)

                dg_table.AddRow()
                header_rows_list.Insert(utilities.increase(header_row_index), row_num)
                dg(row_num, 0) = Language.Item("Sys_Param_Attic_Header").ToString.ToUpper
                dg(utilities.increase(row_num), 1) = "" ' no value col for header

                ' These attic rows are ordered min temperature, max temperature, then the two
                ' times, with no To_Level row, unlike the older branches.
                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.AtticMinTemp")
                dg(row_num, 1) = TempToView(m_objSys_VentAndCurtainLevelsNew.AtticMinTemp, False)
                dg(row_num, 2) = "Sys_CurtainsSetup_Struct.AtticMinTemp"
                Decimal_rows.Insert(utilities.increase(Decimal_row_index), row_num)
                dg(row_num, 3) = utilities.increase(row_num)

                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.MaxTempForAttic")
                dg(row_num, 1) = TempToView(m_objSys_VentAndCurtainLevelsNew.AtticMaxTemp, False)
                dg(row_num, 2) = "Sys_CurtainsSetup_Struct.MaxTempForAttic"
                Decimal_rows.Insert(utilities.increase(Decimal_row_index), row_num)
                dg(row_num, 3) = utilities.increase(row_num)

                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.Attic_From_Time")
                dg(row_num, 1) = Utilities.FromNumToTime(m_objSys_VentAndCurtainLevelsNew.AtticFromTime)
                dg(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_From_Time"
                dg(row_num, 3) = utilities.increase(row_num)

                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.Attic_To_Time")
                dg(row_num, 1) = Utilities.FromNumToTime(m_objSys_VentAndCurtainLevelsNew.AtticToTime)
                dg(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Time"
                dg(row_num, 3) = utilities.increase(row_num)

                dg_table.AddRow()
                dg(row_num, 0) = Language.Item("Sys_CurtainsSetup_Struct.Attic_Stop_Fan_STD")
                ' The stored AtticStopFanNew value is used as a position in m_listTunnelFan, so
                ' the cell shows that list entry rather than the number.
                dg(row_num, 1) = m_listTunnelFan.Item(m_objSys_VentAndCurtainLevelsNew.AtticStopFanNew)
                dg(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_Stop_Fan_STD"
                dg(row_num, 3) = row_num
                ' combo_row keeps this row's index while row_num moves on, because the option
                ' count has to be worked out before define_grid_cell_combo is called.
                Dim combo_row = utilities.increase(row_num)
                ' The option count is the output count from MaxDevicesInGroup for ExhaustFan plus
                ' the one for TunnelFan, plus one. For example, 4 and 6 give 11 options.
                Dim options_number = CShort(m_objDevicesGroupsManager.MaxDevicesInGroup("ExhaustFan", TypeOfIO.Output) + m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelFan", TypeOfIO.Output)) + 1
                define_grid_cell_combo(combo_row, options_number, "PressureTunnel", combo_rows, Nothing, Nothing)

        End Select

        ' This runs after whichever version branch was taken, so zone inlet rows follow the attic
        ' rows for GO_Tunnel_LS2 and Tunnel_148Flex. Tunnel_148_Plus, though left out of the
        ' stop-fan row above, gets none.
        If m_enumPlatinumType = ControllerType.GO_Tunnel_LS2 Or m_enumPlatinumType = ControllerType.Tunnel_148Flex Then
            UpdateZoneInletSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End If

    End Sub
End Class
