' Fills a parameter grid with rows for curtain and inlet stages, curtain calibration, attic, zone
' inlet and light settings, each row being a localized label in column 0, the value in column 1,
' an identifier key in column 2 and the row index in column 3. The four counters are passed ByRef
' through every method so each section continues numbering where the previous one stopped. Header
' rows are recorded in header_rows_list, rows holding converted decimal values in Decimal_rows,
' and drop-down rows are registered through define_grid_cell_combo with combo_rows. The curtain
' method calls the calibration and zone inlet builders itself, so their rows always follow its own
' in a fixed order.
Imports DalnoMex
Imports SolnoLio

Partial Public Class SystemParameters
    Inherits cPlatinumProTable


#Region "Ventilation Function"
    ''' <summary>
    ''' Builds the curtains block: a header, either three or one day/level pairs depending on
    ''' controller type, the calibration rows, the attic block, and the zone inlet block for two
    ''' controller types. row_num must point at the next free row on entry and is left pointing past
    ''' the last row written.
    ''' </summary>
    Protected Overridable Sub UpdateCurtainSetInGridVer7(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table

            dg_table.AddRow()
            ' Header position is stored before row_num moves, so the list holds the index of the
            ' header row itself, and header_row_index steps to the next free slot in that list.
            header_rows_list.Insert(Utilities.increase(header_row_index), row_num)
            ' Memory versions 0 through 21 get the older header text; any other version, including
            ' values above 21, gets the new one.
            Select Case m_intMemoryVersion
                Case 0 To 21
                    .Cell(row_num, 0) = Language("Sys_Param_Curtains_Header")
                Case Else
                    .Cell(row_num, 0) = Language("Sys_Param_Curtains_Header_New")
            End Select
            ' Writing an empty column-1 cell on the header row is also how row_num is advanced
            ' past the header.
            .Cell(Utilities.increase(row_num), 1) = ""


            ' These controller types show second, third and fourth curtain day/level rows, reading
            ' Inlet2Day and InletLevel at indices 0, 1 and 2.
            Select Case m_enumPlatinumType
                Case ControllerType.Platinum10, ControllerType.Platinum10TH_DO, ControllerType.Platinum10TH, ControllerType.PlatinumRT, ControllerType.Platinum7TH, ControllerType.Platinum10TH_Unit, ControllerType.Platinum10TH_2ND_DO, ControllerType.Platinum10TH_Color
                    dg_table.AddRow()
                    .Cell(row_num, 0) = Language("SysParVer7_Curts_SecDay")
                    ' Index 0 of the arrays feeds the row labelled "second", so index n is shown
                    ' as stage n + 2.
                    .Cell(row_num, 1) = m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Day(0)
                    .Cell(row_num, 2) = "SysParVer7_Curts_SecDay"
                    .Cell(row_num, 3) = Utilities.increase(row_num)


                    dg_table.AddRow()
                    .Cell(row_num, 0) = Language("SysParVer7_Curts_SecLevel")
                    .Cell(row_num, 1) = m_objSys_VentAndCurtainLevelsTableVer7.InletLevel(0)
                    .Cell(row_num, 2) = "SysParVer7_Curts_SecLevel"
                    .Cell(row_num, 3) = Utilities.increase(row_num)


                    dg_table.AddRow()
                    .Cell(row_num, 0) = Language("SysParVer7_Curts_ThirdDay")
                    .Cell(row_num, 1) = m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Day(1)
                    .Cell(row_num, 2) = "SysParVer7_Curts_ThirdDay"
                    .Cell(row_num, 3) = Utilities.increase(row_num)


                    dg_table.AddRow()
                    .Cell(row_num, 0) = Language("SysParVer7_Curts_ThirdLevel")
                    .Cell(row_num, 1) = m_objSys_VentAndCurtainLevelsTableVer7.InletLevel(1)
                    .Cell(row_num, 2) = "SysParVer7_Curts_ThirdLevel"
                    .Cell(row_num, 3) = Utilities.increase(row_num)

                    dg_table.AddRow()
                    .Cell(row_num, 0) = Language("SysParVer7_Curts_ForthDay")
                    .Cell(row_num, 1) = m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Day(2)
                    .Cell(row_num, 2) = "SysParVer7_Curts_ForthDay"
                    .Cell(row_num, 3) = Utilities.increase(row_num)


                    dg_table.AddRow()
                    .Cell(row_num, 0) = Language("SysParVer7_Curts_ForthLevel")
                    .Cell(row_num, 1) = m_objSys_VentAndCurtainLevelsTableVer7.InletLevel(2)
                    .Cell(row_num, 2) = "SysParVer7_Curts_ForthLevel"
                    .Cell(row_num, 3) = Utilities.increase(row_num)


                ' Every other controller type shows only the second-stage pair, index 0, and
                ' leaves indices 1 and 2 out of the grid.
                Case Else

                    dg_table.AddRow()
                    .Cell(row_num, 0) = Language("SysParVer7_Curts_SecDay")
                    .Cell(row_num, 1) = m_objSys_VentAndCurtainLevelsTableVer7.Inlet2Day(0)
                    .Cell(row_num, 2) = "SysParVer7_Curts_SecDay"
                    .Cell(row_num, 3) = Utilities.increase(row_num)


                    dg_table.AddRow()
                    .Cell(row_num, 0) = Language("SysParVer7_Curts_SecLevel")
                    .Cell(row_num, 1) = m_objSys_VentAndCurtainLevelsTableVer7.InletLevel(0)
                    .Cell(row_num, 2) = "SysParVer7_Curts_SecLevel"
                    .Cell(row_num, 3) = Utilities.increase(row_num)


            End Select

            '------------------------------- Curtains Calibration in Vent Set -----------------------------------------
            UpdateCurtainCalibrationSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)


            ' This runs after UpdateCurtainCalibrationSetInGrid, so the attic header lands at
            ' whatever row the calibration rows left in row_num.
            dg_table.AddRow()
            header_rows_list.Insert(Utilities.increase(header_row_index), row_num)
            .Cell(row_num, 0) = Language("Sys_Param_Attic_Header").ToString.ToUpper
            .Cell(Utilities.increase(row_num), 1) = ""


            ''Attic table
            dg_table.AddRow()
            .Cell(row_num, 0) = Language("Sys_CurtainsSetup_Struct.AtticMinTemp")
            ' Temperatures are converted for display through TempToView, and the row is then
            ' listed in Decimal_rows because the shown value is not a raw integer.
            .Cell(row_num, 1) = TempToView(m_objSys_VentAndCurtainLevelsTableVer7.AtticMinTemp, False)
            .Cell(row_num, 2) = "Sys_CurtainsSetup_Struct.AtticMinTemp"
            ' The insert happens before row_num is advanced, so Decimal_rows records this row's
            ' index, not the next one.
            Decimal_rows.Insert(Utilities.increase(Decimal_row_index), row_num)
            .Cell(row_num, 3) = Utilities.increase(row_num)

            dg_table.AddRow()
            .Cell(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Attic_To_Level")
            .Cell(row_num, 1) = m_objSys_VentAndCurtainLevelsTableVer7.AtticToLevel
            .Cell(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Level"
            .Cell(row_num, 3) = Utilities.increase(row_num)

            dg_table.AddRow()
            .Cell(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Attic_From_Time")
            ' The attic start and end times are stored as numbers and shown as time text through
            ' FromNumToTime.
            .Cell(row_num, 1) = Utilities.FromNumToTime(m_objSys_VentAndCurtainLevelsTableVer7.AtticFromTime)
            .Cell(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_From_Time"
            .Cell(row_num, 3) = Utilities.increase(row_num)

            dg_table.AddRow()
            .Cell(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Attic_To_Time")
            .Cell(row_num, 1) = Utilities.FromNumToTime(m_objSys_VentAndCurtainLevelsTableVer7.AtticToTime)
            .Cell(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Time"
            .Cell(row_num, 3) = Utilities.increase(row_num)

            dg_table.AddRow()
            .Cell(row_num, 0) = Language("Sys_CurtainsSetup_Struct.MaxTempForAttic")
            .Cell(row_num, 1) = TempToView(m_objSys_VentAndCurtainLevelsTableVer7.AtticMaxTemp, False)
            .Cell(row_num, 2) = "Sys_CurtainsSetup_Struct.MaxTempForAttic"
            Decimal_rows.Insert(Utilities.increase(Decimal_row_index), row_num)
            .Cell(row_num, 3) = Utilities.increase(row_num)
        End With



        ' This test is outside the With block and runs after the attic rows, so for these two
        ' types the zone inlet rows always come last. Platinum10TH also takes the three-pair
        ' branch above.
        If m_enumPlatinumType = ControllerType.PlatinumS11TH Or m_enumPlatinumType = ControllerType.Platinum10TH Then
            '------------------------------- Zone Inlet in Vent Set -----------------------------------------
            UpdateZoneInletSetInGridNew(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

        End If
    End Sub

    ''' <summary>
    ''' Adds a zone inlet header and seven setting rows, the first of which is a drop-down for the
    ''' operating mode.
    ''' </summary>
    Protected Overridable Sub UpdateZoneInletSetInGridNew(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        ' IsByPosition is read as a ZoneInletOperationMode value and then used directly as the
        ' index into m_strListZoneInletOperationMode for the shown text.
        Dim Inlet_mode As ZoneInletOperationMode = m_objSys_VentAndCurtainLevelsTableVer7.m_structZoneInletSet.IsByPosition
        With dg_table
            dg_table.AddRow()
            header_rows_list.Insert(Utilities.increase(header_row_index), row_num)
            .Cell(row_num, 0) = Language("ZoneInlet").ToString.ToUpper
            .Cell(Utilities.increase(row_num), 1) = ""

            dg_table.AddRow()
            .Cell(row_num, 0) = Language("m_structZoneInletSet.IsByPosition")
            .Cell(row_num, 1) = m_strListZoneInletOperationMode(Inlet_mode)
            .Cell(row_num, 2) = "m_structZoneInletSet.IsByPosition"
            ' On a drop-down row column 3 is written without advancing, because row_num is
            ' advanced inside the define_grid_cell_combo call that follows.
            .Cell(row_num, 3) = row_num
            ' Passes 1 as the limit, the same value used for the yes/no drop-down, whereas the
            ' light signal drop-down passes m_strListLight.Count - 1.
            Utilities.define_grid_cell_combo(Utilities.increase(row_num), 1, "ZoneInletOperationMode", combo_rows, Nothing, Nothing)

            dg_table.AddRow()
            .Cell(row_num, 0) = Language("m_structZoneInletSet.Compensation")
            .Cell(row_num, 1) = m_objSys_VentAndCurtainLevelsTableVer7.m_structZoneInletSet.Compensation
            .Cell(row_num, 2) = "m_structZoneInletSet.Compensation"
            .Cell(row_num, 3) = Utilities.increase(row_num)

            dg_table.AddRow()
            .Cell(row_num, 0) = Language("m_structZoneInletSet.CompensationDelay")
            .Cell(row_num, 1) = m_objSys_VentAndCurtainLevelsTableVer7.m_structZoneInletSet.CompensationDelay
            .Cell(row_num, 2) = "m_structZoneInletSet.CompensationDelay"
            .Cell(row_num, 3) = Utilities.increase(row_num)

            dg_table.AddRow()
            .Cell(row_num, 0) = Language("m_structZoneInletSet.maxCompnsationOpening")
            .Cell(row_num, 1) = m_objSys_VentAndCurtainLevelsTableVer7.m_structZoneInletSet.MaxCompnsationOpening
            .Cell(row_num, 2) = "m_structZoneInletSet.maxCompnsationOpening"
            .Cell(row_num, 3) = Utilities.increase(row_num)

            dg_table.AddRow()
            .Cell(row_num, 0) = Language("m_structZoneInletSet.Hysteresis")
            ' Hysteresis is a difference, so it goes through DiffToView rather than TempToView and
            ' is recorded as a decimal row.
            .Cell(row_num, 1) = DiffToView(m_objSys_VentAndCurtainLevelsTableVer7.m_structZoneInletSet.Hysteresis)
            .Cell(row_num, 2) = "m_structZoneInletSet.Hysteresis"
            Decimal_rows.Insert(Utilities.increase(Decimal_row_index), row_num)
            .Cell(row_num, 3) = Utilities.increase(row_num)

            dg_table.AddRow()
            .Cell(row_num, 0) = Language("SysPar_ZoneInlet_AbsMinPosition") 'abosulte minimum position
            .Cell(row_num, 1) = (m_objSys_VentAndCurtainLevelsTableVer7.m_structZoneInletSet.AbsMinPosition)
            ' From here on the label key in column 0 and the identifier in column 2 differ, so the
            ' two cannot be assumed equal when locating a row by key.
            .Cell(row_num, 2) = "m_structZoneInletSet.AbsMinPosition"
            .Cell(row_num, 3) = Utilities.increase(row_num)

            dg_table.AddRow()
            .Cell(row_num, 0) = Language("SysPar_ZoneInlet_MotorDelay")  'motor delay
            .Cell(row_num, 1) = m_objSys_VentAndCurtainLevelsTableVer7.m_structZoneInletSet.MotorDelay
            .Cell(row_num, 2) = "m_structZoneInletSet.MotorDelay"
            .Cell(row_num, 3) = Utilities.increase(row_num)

        End With
    End Sub


#End Region


    ''' <summary>
    ''' Adds the lights header and ten setting rows. With row_num at 10 on entry, the header takes
    ''' row 10, Sunrise row 11 and Sensor row 20, and row_num leaves at 21.
    ''' </summary>
    Protected Overridable Sub UpdateLightSetInGrid(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table

            dg_table.AddRow()
            header_rows_list.Insert(Utilities.increase(header_row_index), row_num)
            .Cell(row_num, 0) = Language("Sys_Param_Lights_Header").ToString.ToUpper
            .Cell(Utilities.increase(row_num), 1) = ""

            dg_table.AddRow()
            .Cell(row_num, 0) = Language("Sys_Light_Struct.Sunrise")
            .Cell(row_num, 1) = m_objSys_Light.m_structSysLight.Sunrise
            .Cell(row_num, 2) = "Sys_Light_Struct.Sunrise"
            .Cell(row_num, 3) = Utilities.increase(row_num)


            dg_table.AddRow()
            .Cell(row_num, 0) = Language("Sys_Light_Struct.Sunset")
            .Cell(row_num, 1) = m_objSys_Light.m_structSysLight.Sunset
            .Cell(row_num, 2) = "Sys_Light_Struct.Sunset"
            .Cell(row_num, 3) = Utilities.increase(row_num)


            dg_table.AddRow()
            .Cell(row_num, 0) = Language("Sys_Light_Struct.SpikeDay")
            .Cell(row_num, 1) = m_objSys_Light.m_structSysLight.SpikeDay
            .Cell(row_num, 2) = "Sys_Light_Struct.SpikeDay"
            .Cell(row_num, 3) = Utilities.increase(row_num)


            dg_table.AddRow()
            .Cell(row_num, 0) = Language("Sys_Light_Struct.SpikeCycle")
            .Cell(row_num, 1) = m_objSys_Light.m_structSysLight.SpikeCycle
            .Cell(row_num, 2) = "Sys_Light_Struct.SpikeCycle"
            .Cell(row_num, 3) = Utilities.increase(row_num)


            dg_table.AddRow()
            .Cell(row_num, 0) = Language("Sys_Light_Struct.SpikeTime")
            .Cell(row_num, 1) = m_objSys_Light.m_structSysLight.SpikeTime
            .Cell(row_num, 2) = "Sys_Light_Struct.SpikeTime"
            .Cell(row_num, 3) = Utilities.increase(row_num)


            dg_table.AddRow()
            .Cell(row_num, 0) = Language("Sys_Light_Struct.SpikeAdd")
            .Cell(row_num, 1) = m_objSys_Light.m_structSysLight.SpikeAdd
            .Cell(row_num, 2) = "Sys_Light_Struct.SpikeAdd"
            .Cell(row_num, 3) = Utilities.increase(row_num)


            dg_table.AddRow()
            .Cell(row_num, 0) = Language("Sys_Light_Struct.Signal")
            Dim signal_num As Object = m_objSys_Light.m_structSysLight.Signal
            ' The stored signal value is converted with CInt and used as an index into
            ' m_strListLight, so it must lie between 0 and Count - 1 of that list.
            .Cell(row_num, 1) = m_strListLight(CInt(signal_num))
            .Cell(row_num, 2) = "Sys_Light_Struct.Signal"
            .Cell(row_num, 3) = row_num
            ' The drop-down limit is taken from the list length, so it follows whatever options
            ' m_strListLight holds.
            Utilities.define_grid_cell_combo(Utilities.increase(row_num), m_strListLight.Count - 1, "Sys_Light_Struct.Signal", combo_rows, Nothing, Nothing)

            dg_table.AddRow()
            .Cell(row_num, 0) = Language("Sys_Light_Struct.SignalBefore")
            .Cell(row_num, 1) = m_objSys_Light.m_structSysLight.SignalBefore
            .Cell(row_num, 2) = "Sys_Light_Struct.SignalBefore"
            .Cell(row_num, 3) = Utilities.increase(row_num)


            dg_table.AddRow()
            .Cell(row_num, 0) = Language("Sys_Light_Struct.SignalDuring")
            .Cell(row_num, 1) = m_objSys_Light.m_structSysLight.SignalDuring
            .Cell(row_num, 2) = "Sys_Light_Struct.SignalDuring"
            .Cell(row_num, 3) = Utilities.increase(row_num)


            dg_table.AddRow()
            .Cell(row_num, 0) = Language("Sys_Light_Struct.Sensor")
            Dim yes_no_num As Object = m_objSys_Light.m_structSysLight.Sensor
            ' The stored value is appended to the key, so a Sensor value of 1 looks up
            ' "PP_Yes_No1" and a value of 0 looks up "PP_Yes_No0".
            .Cell(row_num, 1) = Language("PP_Yes_No" & yes_no_num)
            .Cell(row_num, 2) = "Sys_Light_Struct.Sensor"
            .Cell(row_num, 3) = row_num
            ' Registered as a drop-down with limit 1 under the "PP_Yes_No" key, matching the two
            ' keys that the display text above can come from.
            Utilities.define_grid_cell_combo(Utilities.increase(row_num), 1, "PP_Yes_No", combo_rows, Nothing, Nothing)
        End With
    End Sub

End Class
