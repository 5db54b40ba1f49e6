' Moves the values of the system-parameters grid into the member objects that hold the
' controller's settings. Each row is found by its name, and its value is converted by helpers such
' as DiffToTransmit, TempToTransmit, FromTimeToNum, WindSpeedTransmit and PressureToTransmit
' before it is stored. Rows that hold a choice are read instead from column 1 of the display grid,
' at the row number found by name, and some of those values are used as list positions. The heat
' mode, level-control mode, table versions, memory version and controller type decide which
' sections are written. Curtains, curtain calibration and the soft minimum set point are filled by
' other methods of the class that are called from here.
Imports DalnoMex


Imports SystemParametersStructs
Imports StructsTableSystemParam

Partial Public Class SystemParameters

   Inherits cPlatinumProTable

   ''' <summary>
   ''' Copies the values entered in the system-parameters grid into the controller's parameter
   ''' structures, in section order. Any exception ends the copy where it happened: fields set
   ''' before it hold the new values and later fields keep their old ones, and the exception is
   ''' passed on to the caller.
   ''' </summary>
   Protected Overridable Sub UpdateStructPrecisionBreeder(ByRef dg_table As datagridTable, ByVal dg_display As datagridDisplay)
      ' One Try covers the whole copy, so the first failing lookup or conversion stops every
      ' section after it.
      Try
         ' Differential and hysteresis rows go through DiffToTransmit before they are stored. Rows
         ' such as Temp_Comp_Percent, a few lines down, are stored as read, with no conversion.
         m_objSys_Temp_Curve.m_structSysTempCurve.Offset = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Offset"))
         m_objSys_Temp_Curve.m_structSysTempCurve.Reminder = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Reminder"))
         m_objSys_Temp_Curve.m_structSysTempCurve.Target_Hyst = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Target_Hyst"))
         m_objSys_Temp_Curve.m_structSysTempCurve.Heater_Hyst = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Heater_Hyst"))
         m_objSys_Temp_Curve.m_structSysTempCurve.Temp_Comp_Percent = GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Temp_Comp_Percent")
         m_objSys_Temp_Curve.m_structSysTempCurve.Fast_Cool_respond = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Fast_Cool_respond"))
         ' Min_Heater is a selection row, so its value comes from column 1 of the display grid and
         ' not from the table value.
         m_objSys_Temp_Curve.m_structSysTempCurve.Min_Heater = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_TempCurve_Struct.Min_Heater"), 1)
         m_objSys_Temp_Curve.m_structSysTempCurve.Non_Brood_diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Non_Brood_diff"))
         ' The cycle-heater object takes its fields directly, without an inner structure, but it
         ' follows the same rule: diffs are converted and the on-time is stored raw.
         m_objSysCycleHeater.Low_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "m_objSysCycleHeater.Low_Diff"))
         m_objSysCycleHeater.High_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "m_objSysCycleHeater.High_Diff"))
         m_objSysCycleHeater.Min_On_Time = GetValueFromGridByName(dg_table, "m_objSysCycleHeater.Min_On_Time")
         m_objSys_RadiantHeaters.m_structRadiantHeaters.Rad_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.Rad_Diff"))
         m_objSys_RadiantHeaters.m_structRadiantHeaters.High_Rad_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.High_Rad_Diff"))
         m_objSys_RadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time = GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.Ignition_Rad_Time")
         ' Only one pair of variable-heater settings is written. In temperature heat mode the
         ' output-temperature diffs are updated, and in any other mode the above/below diffs and
         ' the response time are updated. The set that is not chosen keeps whatever it held
         ' before.
         If m_objProgramSetup.HeatMode = VarHeatMode.ByTemp Then
            m_objSys_VariabletHeaters.LowOutputTemperatureDiff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VariableHeaters_Struct.Low_Output_Temp_Diff"))
            m_objSys_VariabletHeaters.HighOutputTemperatureDiff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VariableHeaters_Struct.High_Output_Temp_Diff"))
         Else
            m_objSys_VariabletHeaters.DiffAboveHeat = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VariableHeaters_Struct.Diff_Above_Heat"))
            m_objSys_VariabletHeaters.DiffBelowHeat = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VariableHeaters_Struct.Diff_Below_Heat"))
            m_objSys_VariabletHeaters.ResponseTime = GetValueFromGridByName(dg_table, "Sys_VariableHeaters_Struct.ResponseTime")
         End If
         ' CByte accepts 0 to 255 and rounds halves to the even number, so 2.5 is stored as 2 and
         ' 3.5 as 4. A value of 256 or a negative value raises an overflow and ends the copy here.
         m_objSys_Humidity.HumidityHyst = CByte(GetValueFromGridByName(dg_table, "Sys_Humidity_struct.Humidity_Hyst"))
         m_objSys_Humidity.HumidityBelowheat = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Humidity_struct.Humidity_Below_heat"), 1))
         ' The text stored here is the one shown in the grid. The Select below compares it with
         ' localized labels from Language, so a change of UI language changes what it must match.
         m_objSys_Humidity.strSelectedDevice = CStr(GetValueFromGridByName(dg_table, "Sys_Humidity_Treatment"))
         ' An exact match on the "none" or "level" label wins first. Otherwise the text only needs
         ' to contain the exhaust-fan or tunnel-fan label. Exhaust is tested first, so text
         ' containing both labels becomes Exh. Text that matches none of these leaves
         ' HumidityTreatment unchanged.
         Select Case m_objSys_Humidity.strSelectedDevice
            Case Language("PP_TreatmentBy0")
               m_objSys_Humidity.HumidityTreatment = TreatmentBy.None
            Case Language("PP_Level")
               m_objSys_Humidity.HumidityTreatment = TreatmentBy.Level
            Case Else
               If InStr(m_objSys_Humidity.strSelectedDevice, Language("Relay_layout_ExhFan")) <> 0 Then
                  m_objSys_Humidity.HumidityTreatment = TreatmentBy.Exh
               ElseIf InStr(m_objSys_Humidity.strSelectedDevice, Language("Relay_layout_TunnelFan")) <> 0 Then
                  m_objSys_Humidity.HumidityTreatment = TreatmentBy.Tunnel
               End If
         End Select
         ' Fan is set on every path, whichever treatment matched. The display cell is used as an
         ' index into intComboList, so it must be a position in that list that fits in a Byte.
         m_objSys_Humidity.Fan = m_objSys_Humidity.intComboList(CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Humidity_Treatment"), 1)))

         ' The heater-treatment rows are read only on version-3 or newer tables, and only for the
         ' controller type codes listed. For any other type the three fields keep their earlier
         ' values.
         If m_objSys_Humidity.Table_Version >= TableVersion.number3 Then
            Select Case m_enumPlatinumType
               Case 1101 To 1104, 1116
                  m_objSys_Humidity.Humiditybyheater = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Humidity_New.Treatment_By_Heaters"), 1))
                  ' CSng keeps the fraction of the outside temperature and the stop diff. These
                  ' two values are stored without DiffToTransmit, unlike the matching CO2 rows
                  ' below.
                  m_objSys_Humidity.Humidityoutsidetempbyheater = CSng(GetValueFromGridByName(dg_table, "Sys_Humidity_New.Treatment_Out_Temp"))
                  m_objSys_Humidity.Humiditydiffforheat = CSng(GetValueFromGridByName(dg_table, "Sys_Humidity_New.Diff_to_Stop_Treat_By_Heaters"))
            End Select
         End If

         ' The CO2 section repeats the humidity pattern: below-heat flag, treatment chosen from
         ' the device text, then Fan from the combo list.
         m_objSys_CO2.CO2Belowheat = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_CO2Level_Struct.CO2TreatmentBelowHeat"), 1))
         m_objSys_CO2.strSelectedDevice = CStr(GetValueFromGridByName(dg_table, "Sys_CO2_Treatment"))
         Select Case m_objSys_CO2.strSelectedDevice
            Case Language("PP_TreatmentBy0")
               m_objSys_CO2.CO2Treatment = TreatmentBy.None
            Case Language("PP_Level")
               m_objSys_CO2.CO2Treatment = TreatmentBy.Level
            Case Else
               If InStr(m_objSys_CO2.strSelectedDevice, Language("Relay_layout_ExhFan")) <> 0 Then
                  m_objSys_CO2.CO2Treatment = TreatmentBy.Exh
               ElseIf InStr(m_objSys_CO2.strSelectedDevice, Language("Relay_layout_TunnelFan")) <> 0 Then
                  m_objSys_CO2.CO2Treatment = TreatmentBy.Tunnel
               End If
         End Select
         m_objSys_CO2.Fan = m_objSys_CO2.intComboList(CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_CO2_Treatment"), 1)))
         ' The CO2-by-heater rows are skipped for the four listed type codes and read for every
         ' other type, which is the reverse of the humidity block's list of included types.
         If m_objSys_CO2.Table_Version >= TableVersion.number3 Then
            Select Case m_enumPlatinumType
               Case 1106, 1107, 1115, 1117
                  'hide on this controllers becuse it row is hide on database
               Case Else
                  m_objSys_CO2.CO2ByHeater = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_CO2_New.CO2ByHeater"), 1))
                  m_objSys_CO2.OutTempByHeat = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_CO2_New.OutTempByHeat"))
                  m_objSys_CO2.DiffForHeat = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_CO2_New.DiffForHeat"))
            End Select
         End If
         ' Ammonia treatment exists only from memory version 18. On older memory the ammonia
         ' object is not touched at all.
         If m_intMemoryVersion >= 18 Then
            ' This cell is assigned without CByte, unlike the humidity and CO2 below-heat flags,
            ' so VB's implicit conversion to the field's type applies.
            m_objSys_Ammonia_Pre.AmmoniaBelowheat = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_AmmoniaLevel_Struct.AmmoniaTreatmentBelowHeat"), 1)
            m_objSys_Ammonia_Pre.strSelectedDevice = GetValueFromGridByName(dg_table, "Sys_Ammonia_Treatment")
            Select Case m_objSys_Ammonia_Pre.strSelectedDevice
               Case Language("PP_TreatmentBy0")
                  m_objSys_Ammonia_Pre.AmmoniaTreatment = TreatmentBy.None
               Case Language("PP_Level")
                  m_objSys_Ammonia_Pre.AmmoniaTreatment = TreatmentBy.Level
               Case Else
                  If InStr(m_objSys_Ammonia_Pre.strSelectedDevice, Language("Relay_layout_ExhFan")) <> 0 Then
                     m_objSys_Ammonia_Pre.AmmoniaTreatment = TreatmentBy.Exh
                  ElseIf InStr(m_objSys_Ammonia_Pre.strSelectedDevice, Language("Relay_layout_TunnelFan")) <> 0 Then
                     m_objSys_Ammonia_Pre.AmmoniaTreatment = TreatmentBy.Tunnel
                  End If
            End Select
            ' As with humidity and CO2, the display cell is a position in IntComboList, and Fan is
            ' taken from that position.
            m_objSys_Ammonia_Pre.Fan = m_objSys_Ammonia_Pre.IntComboList(CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Ammonia_Treatment"), 1)))
         End If
         ' Tunnel_press, TransitionTunnel and SideVent are selections read from the display
         ' column. Wind gust and the delay, level and time rows are stored as read, and only the
         ' two temperature rows are converted.
         m_objSys_StaticPressure.m_structSysPressure.Wind_Gust = GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Wind_Gust")
         m_objSys_StaticPressure.m_structSysPressure.Tunnel_press = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.Tunnel_press"), 1)
         m_objSys_StaticPressure.m_structSysPressure.TransitionTunnel = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.TransitionTunnel"), 1)
         m_objSys_StaticPressure.m_structSysPressure.SideVent = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.SideVent"), 1)
         m_objSys_StaticPressure.m_structSysPressure.Pressure_Low_Temp = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Pressure_Low_Temp"))
         m_objSys_StaticPressure.m_structSysPressure.Pressure_Hi_Temp = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Pressure_Hi_Temp"))

         m_objSys_StaticPressure.m_structSysPressure.PressEmergencyDelay = GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.PressEmergencyDelay")
         m_objSys_StaticPressure.m_structSysPressure.EmergecyOpen = GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.EmergecyOpen")
         m_objSys_StaticPressure.m_structSysPressure.Min_Level_Low_Press = GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Min_Level_Low_Press")
         m_objSys_StaticPressure.m_structSysPressure.Tunnel_Low_Press = GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Tunnel_Low_Press")
         m_objSys_StaticPressure.m_structSysPressure.Press_Produce_Time = GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Press_Produce_Time")
         m_objSys_StaticPressure.m_structSysPressure.AtticAdvanceOpen = GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.AtticAdvanceOpen")
         ' In weight-based level control, the table version decides which structure is filled.
         ' Versions 1 and 2 use m_StructMinMaxLevel, and any later version uses
         ' m_StructMinMaxLevelVer3. Both read the same row names.
         If m_objProgramSetup.LevelControl = DalnoMex.LevelControl.ByWeight Then
            Select Case m_objSys_VentilationLevelsByWeight.Table_Version
               Case TableVersion.number1, TableVersion.number2
                  ' WarmTemperature goes through DiffToTransmit while ColdTemperature goes through
                  ' TempToTransmit, so keep each row on its own converter. AirChange is converted
                  ' by AirWeightConvertor in the Weight direction.
                  m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel.WarmTemperature = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.WarmTemperature"))
                  m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel.ColdTemperature = TempToTransmit(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.ColdTemperature"))
                  m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel.AirChange = AirWeightConvertor(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.AirChange"), DataDirection.Weight)
                  ' CShort accepts -32768 to 32767 and rounds halves to even. For example, 12.5
                  ' becomes 12, and 40000 raises an overflow.
                  m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel.CycleTime = CShort(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.CycleTime"))
                  m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel.OnTime = CShort(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.OnTime"))
                  m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel.OffTime = CShort(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.OffTime"))
                  ' HumCo2Percent and NumOfCurvePoints are reached through a cast to the version-2
                  ' structure type, not through the field's declared type.
                  CType(m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel, Sys_ByWeightMinMaxLevel.Sys_ByWeightMinMaxLevel_StructVer2).HumCo2Percent = CShort(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.HumCo2Percent"))
                  CType(m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel, Sys_ByWeightMinMaxLevel.Sys_ByWeightMinMaxLevel_StructVer2).NumOfCurvePoints = GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.NumOfCurvePoints")
               Case Else
                  m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.WarmTemperature = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.WarmTemperature"))
                  ' When the curve point is TmpSP, MedTemperature is forced to 0 and its grid row
                  ' is not read. Otherwise the row's value is converted with TempToTransmit.
                  If m_objProgramSetup.CurvePoint = CurvePoint.TmpSP Then
                     m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.MedTemperature = 0
                  Else
                     m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.MedTemperature = TempToTransmit(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.MedTemperature"))
                  End If
                  m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.ColdTemperature = TempToTransmit(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.ColdTemperature"))
                  m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.AirChange = AirWeightConvertor(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.AirChange"), DataDirection.Weight)
                  m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.CycleTime = CShort(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.CycleTime"))
                  m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.OnTime = CShort(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.OnTime"))
                  m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.OffTime = CShort(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.OffTime"))
                  m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.HumCo2Percent = CShort(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.HumCo2Percent"))
                  m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.NumOfCurvePoints = GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.NumOfCurvePoints")
            End Select
         ElseIf m_objProgramSetup.LevelControl = DalnoMex.LevelControl.ByTemperature Then
            ' Temperature-based level control hands its rows to UpdateSoftMinSetPoint. Any other
            ' level-control mode writes neither the by-weight structure nor the soft minimum.
            UpdateSoftMinSetPoint(dg_table, dg_display)
         End If
         ' Level counts, times and delays are stored as read. The exit-tunnel, wind-chill and
         ' RH-effect values are converted as diffs, and EnableWindChill is a selection read from
         ' the display column.
         m_objSys_VentilationLevels.Maxlevels = GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Max_levels")
         m_objSys_VentilationLevels.CycleTimeSec = GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Cycle_Time_Sec")
         m_objSys_VentilationLevels.HighLevelDelay = GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.High_Level_Delay")
         m_objSys_VentilationLevels.LowLevelDelay = GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Low_Level_Delay")
         m_objSys_VentilationLevels.FirstTunnelLevel = GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.First_Tunnel_Level")
         m_objSys_VentilationLevels.MaxFanToTunnel = GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Max_Fan_To_Tunnel")
         m_objSys_VentilationLevels.TunnelExitDelay = GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Tunnel_Exit_Delay")
         m_objSys_VentilationLevels.DiffToExitTunnel = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Diff_To_Exit_Tunnel"))
         m_objSys_VentilationLevels.TOutToExitTunnel = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.T_Out_To_Exit_Tunnel"))
         m_objSys_VentilationLevels.EnableWindChill = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_VentLevels_Struct.EnableWindChill"), 1)
         m_objSys_VentilationLevels.WindChillLimit = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.WindChillLimit"))
         m_objSys_VentilationLevels.RHEffect = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.RHEffect"))
         ' Curtains are always updated. The calibration rows exist only from memory version 11, so
         ' on older memory the calibration update is not called.
         UpdateCurtainsStruct(dg_table, dg_display)
         If m_intMemoryVersion >= 11 Then UpdateCurtainCalibrationStruct(dg_table, dg_display)

         ' Temperature hysteresis and the pad diff are converted as diffs. Humidity hysteresis and
         ' the minimum levels for pads 1 to 4 are stored as read.
         m_objSys_CoolPad.CoolTempHyst = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Temp_Hyst"))
         m_objSys_CoolPad.CoolHumHyst = GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Hum_Hyst")
         m_objSys_CoolPad.CoolPadDiff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_PadDiff"))
         m_objSys_CoolPad.CoolMinLevelPad1 = GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.CoolPad1")
         m_objSys_CoolPad.CoolMinLevelPad2 = GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.CoolPad2")
         m_objSys_CoolPad.CoolMinLevelPad3 = GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.CoolPad3")
         m_objSys_CoolPad.CoolMinLevelPad4 = GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.CoolPad4")
         ' The flush time is shown as a time of day and turned into a number by FromTimeToNum. The
         ' flush duration next to it is stored unconverted.
         m_objSys_CoolPad.CoolFlushTime = FromTimeToNum(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Flush_Time"))
         m_objSys_CoolPad.CoolFlushDuration = GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Flush_Duration")
         ' Fogger values go into m_structFoggers_New. Only the temperature hysteresis and
         ' Fogg_Diff are converted as diffs, and EnableRotation comes from the display column.
         m_objSys_Foggers.m_structFoggers_New.Foog_Temp_Hyst = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.Foog_Temp_Hyst"))
         m_objSys_Foggers.m_structFoggers_New.Foog_Hum_Hyst = GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.Foog_Hum_Hyst")
         m_objSys_Foggers.m_structFoggers_New.FoggMinLevel = GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.FoggMinLevel")
         m_objSys_Foggers.m_structFoggers_New.FoggMaxLevel = GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.FoggMaxLevel")
         m_objSys_Foggers.m_structFoggers_New.EnableRotation = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Foggers_Struct.EnableRotation"), 1)
         m_objSys_Foggers.m_structFoggers_New.Fogg_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.Fogg_Diff"))
         ' Light times and spike settings are stored as read. Signal and Sensor are selections, so
         ' they come from column 1 of the display grid.
         m_objSys_Light.m_structSysLight.Sunrise = GetValueFromGridByName(dg_table, "Sys_Light_Struct.Sunrise")
         m_objSys_Light.m_structSysLight.Sunset = GetValueFromGridByName(dg_table, "Sys_Light_Struct.Sunset")
         m_objSys_Light.m_structSysLight.SpikeDay = GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeDay")
         m_objSys_Light.m_structSysLight.SpikeCycle = GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeCycle")
         m_objSys_Light.m_structSysLight.SpikeTime = GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeTime")
         m_objSys_Light.m_structSysLight.SpikeAdd = GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeAdd")
         m_objSys_Light.m_structSysLight.Signal = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Light_Struct.Signal"), 1)
         m_objSys_Light.m_structSysLight.SignalBefore = GetValueFromGridByName(dg_table, "Sys_Light_Struct.SignalBefore")
         m_objSys_Light.m_structSysLight.SignalDuring = GetValueFromGridByName(dg_table, "Sys_Light_Struct.SignalDuring")
         m_objSys_Light.m_structSysLight.Sensor = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Light_Struct.Sensor"), 1)

         ' From memory version 23 the water and feed rows go into m_objSys_WaterAndFeed_Bre_New,
         ' which also receives FeedCycle. Older memory uses m_objSys_WaterAndFeed_Bre with the
         ' same row names and no FeedCycle.
         If m_intMemoryVersion >= 23 Then
            m_objSys_WaterAndFeed_Bre_New.TargetFrom = FromTimeToNum(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.TargetFrom"))
            m_objSys_WaterAndFeed_Bre_New.TargetTo = FromTimeToNum(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.TargetTo"))
            m_objSys_WaterAndFeed_Bre_New.TargetOffset = DiffToTransmit(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.TargetOffset"))
            m_objSys_WaterAndFeed_Bre_New.LineDown1 = FromTimeToNum(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.LineDown1"))
            m_objSys_WaterAndFeed_Bre_New.LineUp1 = FromTimeToNum(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.LineUp1"))
            m_objSys_WaterAndFeed_Bre_New.LineDown2 = FromTimeToNum(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.LineDown2"))
            m_objSys_WaterAndFeed_Bre_New.LineUp2 = FromTimeToNum(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.LineUp2"))
            ' CUInt rejects negative values with an overflow, so a negative cycle time entered in
            ' the grid ends the copy here.
            m_objSys_WaterAndFeed_Bre_New.WaterCycleOn = CUInt(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.WaterCycleOn"))
            m_objSys_WaterAndFeed_Bre_New.WaterCycleOff = CUInt(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.WaterCycleOff"))
            m_objSys_WaterAndFeed_Bre_New.FeederCycleOn = CUInt(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.FeederCycleOn"))
            m_objSys_WaterAndFeed_Bre_New.FeederCycleOff = CUInt(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.FeederCycleOff"))
            ' The auger cycle rows are read only when advanced feed is off. With advanced feed on,
            ' the auger values keep their previous contents.
            If m_objProgramSetup.AdvanceFeed = False Then
               m_objSys_WaterAndFeed_Bre_New.AugerCycleOn = CUInt(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.AugerCycleOn"))
               m_objSys_WaterAndFeed_Bre_New.AugerCycleOff = CUInt(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.AugerCycleOff"))
            End If
            m_objSys_WaterAndFeed_Bre_New.FeedCycle = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_WaterAndFeed_Struct.FeedCycle"), 1)
         Else
            m_objSys_WaterAndFeed_Bre.TargetFrom = FromTimeToNum(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.TargetFrom"))
            m_objSys_WaterAndFeed_Bre.TargetTo = FromTimeToNum(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.TargetTo"))
            m_objSys_WaterAndFeed_Bre.TargetOffset = DiffToTransmit(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.TargetOffset"))
            m_objSys_WaterAndFeed_Bre.LineDown1 = FromTimeToNum(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.LineDown1"))
            m_objSys_WaterAndFeed_Bre.LineUp1 = FromTimeToNum(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.LineUp1"))
            m_objSys_WaterAndFeed_Bre.LineDown2 = FromTimeToNum(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.LineDown2"))
            m_objSys_WaterAndFeed_Bre.LineUp2 = FromTimeToNum(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.LineUp2"))
            m_objSys_WaterAndFeed_Bre.WaterCycleOn = CUInt(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.WaterCycleOn"))
            m_objSys_WaterAndFeed_Bre.WaterCycleOff = CUInt(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.WaterCycleOff"))
            m_objSys_WaterAndFeed_Bre.FeederCycleOn = CUInt(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.FeederCycleOn"))
            m_objSys_WaterAndFeed_Bre.FeederCycleOff = CUInt(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.FeederCycleOff"))
            If m_objProgramSetup.AdvanceFeed = False Then
               m_objSys_WaterAndFeed_Bre.AugerCycleOn = CUInt(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.AugerCycleOn"))
               m_objSys_WaterAndFeed_Bre.AugerCycleOff = CUInt(GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.AugerCycleOff"))
            End If
         End If
         ' EnableNatural and TunnelAsNatural are selections read from the display column. The wind
         ' speeds and the stir-fan limit are converted by WindSpeedTransmit, and the delay and
         ' minimum time are stored raw.
         m_objSys_NaturalProgram.m_structNaturalSet.NaturalInTunnel = dg_display.Item(GetRowNumFromGridByName(dg_table, "SetNatural.EnableNatural"), 1)
         m_objSys_NaturalProgram.m_structNaturalSet.WindGustDelay = GetValueFromGridByName(dg_table, "SetNatural.WindGustDelay")
         m_objSys_NaturalProgram.m_structNaturalSet.DisableStirFan = WindSpeedTransmit(GetValueFromGridByName(dg_table, "SetNatural.DisableStirFan"))
         m_objSys_NaturalProgram.m_structNaturalSet.MinimumTime = GetValueFromGridByName(dg_table, "SetNatural.MinimumTime")
         m_objSys_NaturalProgram.m_structNaturalSet.TunnelAsNatural = dg_display.Item(GetRowNumFromGridByName(dg_table, "SetNatural.TunnelAsNatural"), 1)
         m_objSys_NaturalProgram.m_structNaturalSet.WindLowSpd = WindSpeedTransmit(GetValueFromGridByName(dg_table, "SetNatural.LowWindSpeed"))
         m_objSys_NaturalProgram.m_structNaturalSet.WindHighSpd = WindSpeedTransmit(GetValueFromGridByName(dg_table, "SetNatural.HighWindSpeed"))
         m_objSys_NaturalProgram.m_structNaturalSet.WindRainLowSpd = WindSpeedTransmit(GetValueFromGridByName(dg_table, "SetNatural.LowWindSpeedwithRain"))
         m_objSys_NaturalProgram.m_structNaturalSet.WindRainHighSpd = WindSpeedTransmit(GetValueFromGridByName(dg_table, "SetNatural.HighWindSpeedwithRain"))
         ' The alarm mode is the selection shown in the Advanced row's display cell.
         m_objSys_Alarm_Setting.AlarmMode = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Alarm_Setting_Struct.Advanced"), 1)
         ' Water-on-demand settings are written only when the controller is not a TmCnt and its
         ' memory version is 11 or higher. In every other case they are left untouched.
         If PlatinumType <> ControllerType.TmCnt Then
            If m_intMemoryVersion >= 11 Then
               m_objSysWaterOnDemand.Flush_Pressure = PressureToTransmit(GetValueFromGridByName(dg_table, "m_structSysWaterOnDemand.FlushPressure"))
               ' The display cell is used as a position in m_listWOD.Keys, and the key at that
               ' position becomes Device_Id. The stored id is therefore the list's key, not the
               ' displayed number.
               m_objSysWaterOnDemand.Device_Id = m_listWOD.Keys(dg_display.Item(GetRowNumFromGridByName(dg_table, "m_structSysWaterOnDemand.DeviceId"), 1))
            End If
         End If
      Catch ex As Exception
         ' The error is logged, with the controller and table command ids. It is then thrown
         ' again, so a caller can tell a partial copy from a full one.
         WriteErrorToFile("", "", m_intControllerID, m_intTableCommandID, ex.ToString)
         ' A bare Throw rethrows the same exception with its original stack trace. Throw ex would
         ' reset the trace to this line.
         Throw
      End Try
   End Sub

End Class
