' Copies the settings a user edited in a parameters grid into the controller's in-memory system
' parameter objects. Values are looked up by row name. Most come through GetValueFromGridByName on
' the table. Some come from the display grid's column 1, at the row that GetRowNumFromGridByName
' finds. Temperature differences, absolute temperatures, times and wind speeds pass through
' DiffToTransmit, TempToTransmit, FromTimeToNum and WindSpeedTransmit before they are stored;
' counts, delays and levels are stored as read. Which fields are written depends on
' m_intMemoryVersion, the program's heat mode, the cool pad and fogger table versions and the
' controller type, so all of these must be set before the call.
Imports SolnoLio
Imports DalnoMex
Imports ControllerConfiguration
Imports [PlatinumPro].modConsts

Partial Public Class SystemParameters
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Runs as one straight pass over the parameter groups in a fixed order and returns nothing;
    ''' its whole effect is on the member objects. Any exception raised while reading or converting
    ''' a value on a taken branch ends the rest of the pass through the Catch below. The groups
    ''' assigned before that point stay changed. Because it is Overridable, a derived table class
    ''' can replace the whole copy.
    ''' </summary>
    Protected Overridable Sub UpdateStructPigs(ByRef dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        Try
            ' Offset, reminder and the hysteresis and fast-cool values are differences, so they go
            ' through DiffToTransmit. Temp_Comp_Percent is stored unconverted. Min_Heater is taken
            ' from the display grid instead of the value lookup.
            With m_objSys_Temp_Curve
                .m_structSysTempCurve.Offset = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Offset"))
                .m_structSysTempCurve.Reminder = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Reminder"))
                .m_structSysTempCurve.Target_Hyst = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Target_Hyst"))
                .m_structSysTempCurve.Heater_Hyst = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Heater_Hyst"))
                .m_structSysTempCurve.Temp_Comp_Percent = GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Temp_Comp_Percent")
                .m_structSysTempCurve.Fast_Cool_respond = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Fast_Cool_respond"))
                .m_structSysTempCurve.Min_Heater = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_TempCurve_Struct.Min_Heater"), 1)
            End With

            ' Cycle heater settings are written only for memory version 11 and above. For older
            ' versions m_objSysCycleHeater keeps whatever it held before the call.
            If m_intMemoryVersion >= 11 Then
                With m_objSysCycleHeater
                    .Low_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "m_objSysCycleHeater.Low_Diff"))
                    .High_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "m_objSysCycleHeater.High_Diff"))
                    .Min_On_Time = GetValueFromGridByName(dg_table, "m_objSysCycleHeater.Min_On_Time")
                End With
            End If

            ' Radiant heater differences are converted with DiffToTransmit, while the ignition
            ' time is stored as read. These fields are written for every memory version.
            With m_objSys_RadiantHeaters
                .m_structRadiantHeaters.Rad_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.Rad_Diff"))
                .m_structRadiantHeaters.High_Rad_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.High_Rad_Diff"))
                .m_structRadiantHeaters.Ignition_Rad_Time = GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.Ignition_Rad_Time")
            End With

            ' Variable and floor heaters follow one shared branch. From memory version 11, the
            ' program's HeatMode chooses the field set. Output_Temperature_diff writes only the
            ' low and high output temperature differences; any other mode writes the above/below
            ' heat differences plus ResponseTime. For example, version 12 with a non-output heat
            ' mode leaves LowOutputTemperatureDiff untouched on both objects.
            If m_intMemoryVersion >= 11 Then
                If (m_objProgramSetup.HeatMode = VarHeatMode.Output_Temperature_diff) Then
                    With m_objSys_VariabletHeaters
                        .LowOutputTemperatureDiff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VariableHeaters_Struct.Low_Output_Temp_Diff"))
                        .HighOutputTemperatureDiff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VariableHeaters_Struct.High_Output_Temp_Diff"))
                    End With
                    With m_objSysFloorHeater
                        .LowOutputTemperatureDiff = DiffToTransmit(GetValueFromGridByName(dg_table, "m_objSysFloorHeater.LowOutputTemperatureDiff"))
                        .HighOutputTemperatureDiff = DiffToTransmit(GetValueFromGridByName(dg_table, "m_objSysFloorHeater.HighOutputTemperatureDiff"))
                    End With
                Else
                    With m_objSys_VariabletHeaters
                        .DiffAboveHeat = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VariableHeaters_Struct.Diff_Above_Heat"))
                        .DiffBelowHeat = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VariableHeaters_Struct.Diff_Below_Heat"))
                        .ResponseTime = GetValueFromGridByName(dg_table, "Sys_VariableHeaters_Struct.ResponseTime")
                    End With
                    With m_objSysFloorHeater
                        .DiffAboveHeat = DiffToTransmit(GetValueFromGridByName(dg_table, "m_objSysFloorHeater.Diff_Above_Heat"))
                        .DiffBelowHeat = DiffToTransmit(GetValueFromGridByName(dg_table, "m_objSysFloorHeater.Diff_Below_Heat"))
                        .ResponseTime = GetValueFromGridByName(dg_table, "m_objSysFloorHeater.ResponseTime")
                    End With
                End If
            Else
                ' Below memory version 11, the heat mode is read for each object from the display
                ' grid: VarHeatMode for variable heaters and Mode for floor heaters. It does not
                ' come from m_objProgramSetup. Both output differences and ResponseTime are
                ' written as well.
                With m_objSys_VariabletHeaters
                    .LowOutputTemperatureDiff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VariableHeaters_Struct.Low_Output_Temp_Diff"))
                    .HighOutputTemperatureDiff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VariableHeaters_Struct.High_Output_Temp_Diff"))
                    .VarHeatMode = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_VariableHeaters_Struct.VarHeatMode"), 1)
                    .ResponseTime = GetValueFromGridByName(dg_table, "Sys_VariableHeaters_Struct.ResponseTime")
                End With
                With m_objSysFloorHeater
                    .LowOutputTemperatureDiff = DiffToTransmit(GetValueFromGridByName(dg_table, "m_objSysFloorHeater.LowOutputTemperatureDiff"))
                    .HighOutputTemperatureDiff = DiffToTransmit(GetValueFromGridByName(dg_table, "m_objSysFloorHeater.HighOutputTemperatureDiff"))
                    .Mode = dg_display.Item(GetRowNumFromGridByName(dg_table, "m_objSysFloorHeater.Mode"), 1)
                    .ResponseTime = GetValueFromGridByName(dg_table, "m_objSysFloorHeater.ResponseTime")
                End With
            End If


            ' CByte raises an overflow error for values outside 0 to 255. That ends the copy
            ' through the Catch, with the earlier groups already updated.
            m_objSys_Humidity.HumidityHyst = CByte(GetValueFromGridByName(dg_table, "Sys_Humidity_struct.Humidity_Hyst"))
            m_objSys_Humidity.HumidityBelowheat = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Humidity_struct.Humidity_Below_heat"), 1))

            ' The same grid row is read two ways. Its value as text decides the treatment type
            ' here, and its display-grid cell further down supplies the index into intComboList
            ' that picks the fan.
            m_objSys_Humidity.strSelectedDevice = CStr(GetValueFromGridByName(dg_table, "Sys_Humidity_Treatment"))
            ' The text is compared against the translated labels from Language, so matching
            ' depends on the current language strings. The none and level entries need an exact
            ' match; the other entries are matched by containment.
            Select Case m_objSys_Humidity.strSelectedDevice
                Case Language("PP_TreatmentBy0")
                    m_objSys_Humidity.HumidityTreatment = TreatmentBy.None
                Case Language("PP_Level")
                    m_objSys_Humidity.HumidityTreatment = TreatmentBy.Level
                Case Else
                    ' InStr returns the 1-based position of the label, or 0 when it is absent, and
                    ' a non-zero result counts as True. Exhaust is tested before tunnel, so text
                    ' containing both labels maps to Exh. If neither label is found,
                    ' HumidityTreatment keeps its previous value.
                    If InStr(m_objSys_Humidity.strSelectedDevice, Language("Relay_layout_ExhFan")) Then
                        m_objSys_Humidity.HumidityTreatment = TreatmentBy.Exh
                    ElseIf InStr(m_objSys_Humidity.strSelectedDevice, Language("Relay_layout_TunnelFan")) Then
                        m_objSys_Humidity.HumidityTreatment = TreatmentBy.Tunnel
                    End If
            End Select
            ' The display cell holds the selected position in the treatment list. It is converted
            ' with CByte and used as the index into intComboList. For example, a cell value of 2
            ' stores intComboList(2) as the fan.
            m_objSys_Humidity.Fan = m_objSys_Humidity.intComboList(CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Humidity_Treatment"), 1)))

            ' CO2 follows the same pattern as humidity: the below-heat value comes from the
            ' display grid, the treatment type from the selected text, and the fan from the list
            ' index. Text that matches none of the cases leaves CO2Treatment unchanged.
            m_objSys_CO2.CO2Belowheat = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_CO2Level_Struct.CO2TreatmentBelowHeat"), 1))
            m_objSys_CO2.strSelectedDevice = CStr(GetValueFromGridByName(dg_table, "Sys_CO2_Treatment"))
            Select Case m_objSys_CO2.strSelectedDevice
                Case Language("PP_TreatmentBy0")
                    m_objSys_CO2.CO2Treatment = TreatmentBy.None
                Case Language("PP_Level")
                    m_objSys_CO2.CO2Treatment = TreatmentBy.Level
                Case Else
                    If InStr(m_objSys_CO2.strSelectedDevice, Language("Relay_layout_ExhFan")) Then
                        m_objSys_CO2.CO2Treatment = TreatmentBy.Exh
                    ElseIf InStr(m_objSys_CO2.strSelectedDevice, Language("Relay_layout_TunnelFan")) Then
                        m_objSys_CO2.CO2Treatment = TreatmentBy.Tunnel
                    End If
            End Select
            m_objSys_CO2.Fan = m_objSys_CO2.intComboList(CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_CO2_Treatment"), 1)))

            ' Ammonia treatment is copied only from memory version 18, and earlier versions leave
            ' m_objSys_Ammonia_Pre as it was. Unlike humidity and CO2, the below-heat value and
            ' the selected text are assigned without an explicit CByte or CStr.
            If m_intMemoryVersion >= 18 Then
                m_objSys_Ammonia_Pre.AmmoniaBelowheat = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_AmmoniaLevel_Struct.AmmoniaTreatmentBelowHeat"), 1)
                m_objSys_Ammonia_Pre.strSelectedDevice = GetValueFromGridByName(dg_table, "Sys_Ammonia_Treatment")
                Select Case m_objSys_Ammonia_Pre.strSelectedDevice
                    Case Language("PP_TreatmentBy0")
                        m_objSys_Ammonia_Pre.AmmoniaTreatment = TreatmentBy.None
                    Case Language("PP_Level")
                        m_objSys_Ammonia_Pre.AmmoniaTreatment = TreatmentBy.Level
                    Case Else
                        If InStr(m_objSys_Ammonia_Pre.strSelectedDevice, Language("Relay_layout_ExhFan")) Then
                            m_objSys_Ammonia_Pre.AmmoniaTreatment = TreatmentBy.Exh
                        ElseIf InStr(m_objSys_Ammonia_Pre.strSelectedDevice, Language("Relay_layout_TunnelFan")) Then
                            m_objSys_Ammonia_Pre.AmmoniaTreatment = TreatmentBy.Tunnel
                        End If
                End Select
                m_objSys_Ammonia_Pre.Fan = m_objSys_Ammonia_Pre.IntComboList(CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Ammonia_Treatment"), 1)))
            End If


            ' Tunnel_press, TransitionTunnel and SideVent come from the display grid's column 1.
            ' Wind_Gust and the remaining pressure fields use the value lookup.
            m_objSys_StaticPressure.m_structSysPressure.Wind_Gust = GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Wind_Gust")
            m_objSys_StaticPressure.m_structSysPressure.Tunnel_press = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.Tunnel_press"), 1)
            m_objSys_StaticPressure.m_structSysPressure.TransitionTunnel = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.TransitionTunnel"), 1)
            m_objSys_StaticPressure.m_structSysPressure.SideVent = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.SideVent"), 1)

            ' Only the low and high pressure temperatures are differences converted with
            ' DiffToTransmit. The delay, emergency opening, minimum level, tunnel low pressure,
            ' production time and attic advance values are stored as read.
            m_objSys_StaticPressure.m_structSysPressure.Pressure_Low_Temp = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Pressure_Low_Temp"))
            m_objSys_StaticPressure.m_structSysPressure.Pressure_Hi_Temp = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Pressure_Hi_Temp"))
            m_objSys_StaticPressure.m_structSysPressure.PressEmergencyDelay = GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.PressEmergencyDelay")
            m_objSys_StaticPressure.m_structSysPressure.EmergecyOpen = GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.EmergecyOpen")
            m_objSys_StaticPressure.m_structSysPressure.Min_Level_Low_Press = GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Min_Level_Low_Press")
            m_objSys_StaticPressure.m_structSysPressure.Tunnel_Low_Press = GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Tunnel_Low_Press")
            m_objSys_StaticPressure.m_structSysPressure.Press_Produce_Time = GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Press_Produce_Time")
            m_objSys_StaticPressure.m_structSysPressure.AtticAdvanceOpen = GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.AtticAdvanceOpen")

            ' Ventilation levels are written for every memory version and controller type. The two
            ' tunnel-exit thresholds are converted with DiffToTransmit; level counts, delays and
            ' the cycle time are stored as read.
            m_objSys_VentilationLevels.Maxlevels = GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Max_levels")
            m_objSys_VentilationLevels.FirstTunnelLevel = GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.First_Tunnel_Level")
            m_objSys_VentilationLevels.MaxFanToTunnel = GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Max_Fan_To_Tunnel")
            m_objSys_VentilationLevels.DiffToExitTunnel = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Diff_To_Exit_Tunnel"))
            m_objSys_VentilationLevels.TOutToExitTunnel = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.T_Out_To_Exit_Tunnel"))
            m_objSys_VentilationLevels.HighLevelDelay = GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.High_Level_Delay")
            m_objSys_VentilationLevels.LowLevelDelay = GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Low_Level_Delay")
            m_objSys_VentilationLevels.CycleTimeSec = GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Cycle_Time_Sec")
            m_objSys_VentilationLevels.TunnelExitDelay = GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Tunnel_Exit_Delay")

            ' The curtain and attic setup lives in one of four objects, chosen by memory version,
            ' and only the object for the current version is updated. For example, version 20
            ' falls in 18 To 23 and writes m_objSys_VentAndCurtainLevelsTableVer5. Version 24 and
            ' above, and also 0 or any negative value, fall to Case Else and write the Ver7
            ' object.
            Select Case m_intMemoryVersion
                Case 1 To 15
                    ' TRCurtStopFan is written only in this 1 To 15 range; none of the later
                    ' layouts receive it.
                    m_objSys_VentAndCurtainLevels.TRCurtStopFan = GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan")
                    m_objSys_VentAndCurtainLevels.Inlet2Day = GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Inlet2_Day")
                    m_objSys_VentAndCurtainLevels.Inlet2Level = GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Inlet2_Level")
                    ' Attic temperatures go through TempToTransmit rather than DiffToTransmit. The
                    ' attic time window goes through FromTimeToNum. The target level is narrowed
                    ' with CShort, which fails for values outside the Short range.
                    m_objSys_VentAndCurtainLevels.AtticMinTemp = TempToTransmit(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.AtticMinTemp"))
                    m_objSys_VentAndCurtainLevels.AtticToLevel = CShort(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Level"))
                    m_objSys_VentAndCurtainLevels.AtticFromTime = FromTimeToNum(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_From_Time"))
                    m_objSys_VentAndCurtainLevels.AtticToTime = FromTimeToNum(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Time"))
                    m_objSys_VentAndCurtainLevels.AtticMaxTemp = TempToTransmit(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.MaxTempForAttic"))
                Case 16 To 17
                    ' Inlet2Day is assigned without conversion here. Inlet2Level is narrowed with
                    ' CShort in this layout but not in the 1 To 15 layout.
                    m_objSys_VentAndCurtainLevelsNew.Inlet2Day = GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Inlet2_Day")
                    m_objSys_VentAndCurtainLevelsNew.Inlet2Level = CShort(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Inlet2_Level"))
                    m_objSys_VentAndCurtainLevelsNew.AtticMinTemp = TempToTransmit(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.AtticMinTemp"))
                    m_objSys_VentAndCurtainLevelsNew.AtticToLevel = CShort(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Level"))
                    m_objSys_VentAndCurtainLevelsNew.AtticFromTime = FromTimeToNum(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_From_Time"))
                    m_objSys_VentAndCurtainLevelsNew.AtticToTime = FromTimeToNum(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Time"))
                    m_objSys_VentAndCurtainLevelsNew.AtticMaxTemp = TempToTransmit(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.MaxTempForAttic"))
                ' This layout takes the same attic and Inlet2 fields as the 16 To 17 layout; only
                ' the assignment order differs.
                Case 18 To 23
                    m_objSys_VentAndCurtainLevelsTableVer5.AtticMinTemp = TempToTransmit(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.AtticMinTemp"))
                    m_objSys_VentAndCurtainLevelsTableVer5.AtticToLevel = CShort(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Level"))
                    m_objSys_VentAndCurtainLevelsTableVer5.AtticFromTime = FromTimeToNum(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_From_Time"))
                    m_objSys_VentAndCurtainLevelsTableVer5.AtticToTime = FromTimeToNum(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Time"))
                    m_objSys_VentAndCurtainLevelsTableVer5.AtticMaxTemp = TempToTransmit(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.MaxTempForAttic"))
                    m_objSys_VentAndCurtainLevelsTableVer5.Inlet2Day = GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Inlet2_Day")
                    m_objSys_VentAndCurtainLevelsTableVer5.Inlet2Level = CShort(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Inlet2_Level"))
                ' The newest layout receives only the attic fields, so no Inlet2 values are copied
                ' for it.
                Case Else
                    m_objSys_VentAndCurtainLevelsTableVer7.AtticMinTemp = TempToTransmit(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.AtticMinTemp"))
                    m_objSys_VentAndCurtainLevelsTableVer7.AtticToLevel = CShort(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Level"))
                    m_objSys_VentAndCurtainLevelsTableVer7.AtticFromTime = FromTimeToNum(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_From_Time"))
                    m_objSys_VentAndCurtainLevelsTableVer7.AtticToTime = FromTimeToNum(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Time"))
                    m_objSys_VentAndCurtainLevelsTableVer7.AtticMaxTemp = TempToTransmit(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.MaxTempForAttic"))
            End Select

            ' Curtain calibration is copied by UpdateCurtainCalibrationStruct, and only from
            ' memory version 11. It receives both grids and runs after the curtain levels are set.
            If m_intMemoryVersion >= 11 Then
                UpdateCurtainCalibrationStruct(dg_table, dg_display)
            End If

            ' The cool pad layout is chosen by the object's own Table_Version, not by memory
            ' version. Version 1 stores a single CoolMinLevel. Any other version stores four
            ' per-pad minimum levels instead.
            Select Case m_objSys_CoolPad.Table_Version
                Case 1
                    m_objSys_CoolPad.CoolTempHyst = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Temp_Hyst"))
                    m_objSys_CoolPad.CoolHumHyst = GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Hum_Hyst")
                    ' The flush time is converted through FromTimeToNum, while the flush duration
                    ' is stored as read.
                    m_objSys_CoolPad.CoolFlushTime = FromTimeToNum(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Flush_Time"))
                    m_objSys_CoolPad.CoolFlushDuration = GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Flush_Duration")
                    m_objSys_CoolPad.CoolMinLevel = GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Min_Level")
                    m_objSys_CoolPad.CoolPadDiff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_PadDiff"))
                Case Else
                    m_objSys_CoolPad.CoolTempHyst = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Temp_Hyst"))
                    m_objSys_CoolPad.CoolHumHyst = GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Hum_Hyst")
                    m_objSys_CoolPad.CoolPadDiff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_PadDiff"))
                    m_objSys_CoolPad.CoolMinLevelPad1 = GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.CoolPad1")
                    m_objSys_CoolPad.CoolMinLevelPad2 = GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.CoolPad2")
                    m_objSys_CoolPad.CoolMinLevelPad3 = GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.CoolPad3")
                    m_objSys_CoolPad.CoolMinLevelPad4 = GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.CoolPad4")
                    m_objSys_CoolPad.CoolFlushTime = FromTimeToNum(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Flush_Time"))
                    m_objSys_CoolPad.CoolFlushDuration = GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Flush_Duration")
            End Select

            ' Foggers are also chosen by their own Table_Version. Version 1 writes the hysteresis
            ' and levels into m_structFoggers but EnableRotation and Fogg_Diff into
            ' m_structFoggers_New. Version 2 writes all six into m_structFoggers_New. Any other
            ' table version leaves both structures unchanged.
            Select Case m_objSys_Foggers.Table_Version
                Case 1
                    m_objSys_Foggers.m_structFoggers.Foog_Temp_Hyst = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.Foog_Temp_Hyst"))
                    m_objSys_Foggers.m_structFoggers.Foog_Hum_Hyst = GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.Foog_Hum_Hyst")
                    m_objSys_Foggers.m_structFoggers.FoggMinLevel = GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.FoggMinLevel")
                    m_objSys_Foggers.m_structFoggers.FoggMaxLevel = GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.FoggMaxLevel")
                    m_objSys_Foggers.m_structFoggers_New.EnableRotation = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Foggers_Struct.EnableRotation"), 1)
                    m_objSys_Foggers.m_structFoggers_New.Fogg_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.Fogg_Diff"))
                Case 2
                    m_objSys_Foggers.m_structFoggers_New.Foog_Temp_Hyst = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.Foog_Temp_Hyst"))
                    m_objSys_Foggers.m_structFoggers_New.Foog_Hum_Hyst = GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.Foog_Hum_Hyst")
                    m_objSys_Foggers.m_structFoggers_New.FoggMinLevel = GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.FoggMinLevel")
                    m_objSys_Foggers.m_structFoggers_New.FoggMaxLevel = GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.FoggMaxLevel")
                    m_objSys_Foggers.m_structFoggers_New.EnableRotation = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Foggers_Struct.EnableRotation"), 1)
                    m_objSys_Foggers.m_structFoggers_New.Fogg_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.Fogg_Diff"))
            End Select

            ' The feed cycle comes from the display grid and is written for every controller and
            ' version.
            m_objSys_WaterAndFeed.FeedCycle = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_WaterAndFeed_Struct.FeedCycle"), 1)

            ' The empty Case for Platinum10 and Platinum5 skips the emergency settings for those
            ' types. Every other controller type gets the backup differences converted, and the
            ' day-1 and day-50 on/off values and the fan delay copied as read.
            Select Case m_enumPlatinumType
                Case ControllerType.Platinum10, ControllerType.Platinum5
                Case Else
                    m_objSys_EmergencySet.m_structEmergency.Back_High_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Back_High_Diff"))
                    m_objSys_EmergencySet.m_structEmergency.Backup_Low_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Backup_Low_Diff"))
                    m_objSys_EmergencySet.m_structEmergency.MV_Day_1_On = GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_1_On")
                    m_objSys_EmergencySet.m_structEmergency.MV_Day_1_Off = GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_1_Off")
                    m_objSys_EmergencySet.m_structEmergency.MV_Day_50_On = GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_50_On")
                    m_objSys_EmergencySet.m_structEmergency.MV_Day_50_Off = GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_50_Off")
                    m_objSys_EmergencySet.m_structEmergency.Fans_Delay = GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Fans_Delay")
            End Select

            ' Natural ventilation is skipped when PlatinumType is MarkV. This check reads
            ' PlatinumType, while the emergency block above selects on m_enumPlatinumType.
            If PlatinumType <> ControllerType.MarkV Then
                m_objSys_NaturalProgram.m_structNaturalSet.NaturalInTunnel = dg_display.Item(GetRowNumFromGridByName(dg_table, "SetNatural.EnableNatural"), 1)
                m_objSys_NaturalProgram.m_structNaturalSet.WindGustDelay = GetValueFromGridByName(dg_table, "SetNatural.WindGustDelay")
                ' Every wind speed, including DisableStirFan, goes through WindSpeedTransmit.
                ' NaturalInTunnel and TunnelAsNatural come from the display grid, and the delay
                ' and minimum time are stored as read.
                m_objSys_NaturalProgram.m_structNaturalSet.DisableStirFan = WindSpeedTransmit(GetValueFromGridByName(dg_table, "SetNatural.DisableStirFan"))
                m_objSys_NaturalProgram.m_structNaturalSet.MinimumTime = GetValueFromGridByName(dg_table, "SetNatural.MinimumTime")
                m_objSys_NaturalProgram.m_structNaturalSet.TunnelAsNatural = dg_display.Item(GetRowNumFromGridByName(dg_table, "SetNatural.TunnelAsNatural"), 1)
                m_objSys_NaturalProgram.m_structNaturalSet.WindLowSpd = WindSpeedTransmit(GetValueFromGridByName(dg_table, "SetNatural.LowWindSpeed"))
                m_objSys_NaturalProgram.m_structNaturalSet.WindHighSpd = WindSpeedTransmit(GetValueFromGridByName(dg_table, "SetNatural.HighWindSpeed"))
                m_objSys_NaturalProgram.m_structNaturalSet.WindRainLowSpd = WindSpeedTransmit(GetValueFromGridByName(dg_table, "SetNatural.LowWindSpeedwithRain"))
                m_objSys_NaturalProgram.m_structNaturalSet.WindRainHighSpd = WindSpeedTransmit(GetValueFromGridByName(dg_table, "SetNatural.HighWindSpeedwithRain"))
            End If
            ' The alarm mode is written last, for every version and controller type, and is
            ' reached only when no earlier step threw.
            m_objSys_Alarm_Setting.AlarmMode = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Alarm_Setting_Struct.Advanced"), 1)
        Catch ex As Exception
            ' The full exception text is logged with the controller ID and the table command ID.
            ' The exception is then rethrown, so the caller can tell that the copy stopped part
            ' way.
            WriteErrorToFile(, , m_intControllerID, CInt(m_intTableCommandID), ex.ToString)
            Throw
        End Try

    End Sub
End Class
