' Copies the values a user edited in the system-parameters grid back into this controller's
' parameter objects, one section at a time: temperature curve, heaters, humidity, CO2, ammonia,
' static pressure, ventilation, curtains, cooling, foggers, light, feed, emergency, natural
' ventilation, alarm and water on demand. Values are found by row name, either through
' GetValueFromGridByName or by reading column 1 of the display grid at the row
' GetRowNumFromGridByName returns. They then pass through DiffToTransmit, TempToTransmit,
' WindSpeedTransmit, PressureToTransmit, AirWeightConvertor or FromTimeToNum, or are simply cast.
' Which sections and fields are read depends on the memory version, each object's Table_Version,
' the controller type and program-setup settings, so the grid must hold a row for every name the
' active branches ask for. The curtain and soft-minimum sections are handed to
' UpdateCurtainsStruct, UpdateCurtainCalibrationStruct and UpdateSoftMinSetPoint.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports ControllerConfiguration
Imports DalnoMex.Ralsator


Partial Public Class SystemParameters
    Inherits cPlatinumProTable

#Region "Protected Methods"


    ''' <summary>
    ''' Writes grid values into the member objects; it returns nothing. dg_table is used to find a
    ''' row by name, and dg_display supplies the shown cell at column 1 for fields read that way.
    ''' Overridable, so a derived table class can replace the whole mapping. Fields whose branch is
    ''' skipped keep whatever value they held before the call.
    ''' </summary>
    Protected Overridable Sub UpdateStructPrecision(ByRef dg_table As DalnoMex.datagridTable, dg_display As DalnoMex.datagridDisplay)
        ' A single Try covers the whole body, so the first read or conversion that fails stops
        ' every assignment after it, including the delegated curtain and soft-minimum updates.
        Try

            ' The usual pattern: GetValueFromGridByName finds the row by its name (row and column
            ' arguments 0, 0, no extra filter), and DiffToTransmit converts the result into the
            ' stored difference form. The curve fields that follow use the same lookup.
            m_objSys_Temp_Curve.m_structSysTempCurve.Offset = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Offset", 0, 0, Nothing))
            m_objSys_Temp_Curve.m_structSysTempCurve.Reminder = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Reminder", 0, 0, Nothing))
            m_objSys_Temp_Curve.m_structSysTempCurve.Target_Hyst = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Target_Hyst", 0, 0, Nothing))
            m_objSys_Temp_Curve.m_structSysTempCurve.Heater_Hyst = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Heater_Hyst", 0, 0, Nothing))
            ' Cast straight to Byte with no conversion helper. VB rounds a fractional value to the
            ' nearest even integer (2.5 becomes 2, 3.5 becomes 4), and anything outside 0 to 255
            ' throws OverflowException, which goes to the Catch block.
            m_objSys_Temp_Curve.m_structSysTempCurve.Temp_Comp_Percent = CType(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Temp_Comp_Percent", 0, 0, Nothing), Byte)
            ' This value is cast to Single before DiffToTransmit, while the neighbouring diffs are
            ' passed as they come back from the grid.
            m_objSys_Temp_Curve.m_structSysTempCurve.Fast_Cool_respond = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Fast_Cool_respond", 0, 0, Nothing), Single))

            ' Read from the display grid instead: GetRowNumFromGridByName gives the row, and
            ' column 1 of dg_display holds the value that is cast to Byte.
            m_objSys_Temp_Curve.m_structSysTempCurve.Min_Heater = CType(dg_display(GetRowNumFromGridByName(dg_table, "Sys_TempCurve_Struct.Min_Heater", 0, Nothing), 1), Byte)


            ' Memory version 6 is the only one that skips Non_Brood_diff, so the field keeps its
            ' earlier value there. Versions 5 and 7 both read it.
            If m_intMemoryVersion <> 6 Then
                m_objSys_Temp_Curve.m_structSysTempCurve.Non_Brood_diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Non_Brood_diff", 0, 0, Nothing))
            End If
            ' Cycle-heater diffs and the minimum on-time exist only from memory version 11 up.
            ' Min_On_Time is cast to Integer, not Byte, so values above 255 are accepted here.
            If m_intMemoryVersion >= 11 Then
                m_objSysCycleHeater.Low_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "m_objSysCycleHeater.Low_Diff", 0, 0, Nothing))
                m_objSysCycleHeater.High_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "m_objSysCycleHeater.High_Diff", 0, 0, Nothing))
                m_objSysCycleHeater.Min_On_Time = CType(GetValueFromGridByName(dg_table, "m_objSysCycleHeater.Min_On_Time", 0, 0, Nothing), Integer)
            End If

            ' The radiant-heater fields are read for every controller and memory version, with no
            ' guard.
            m_objSys_RadiantHeaters.m_structRadiantHeaters.Rad_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.Rad_Diff", 0, 0, Nothing))
            m_objSys_RadiantHeaters.m_structRadiantHeaters.High_Rad_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.High_Rad_Diff", 0, 0, Nothing))
            ' The ignition time is a Byte, so 0 to 255 after rounding. A larger grid value throws
            ' and ends the update.
            m_objSys_RadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time = CType(GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.Ignition_Rad_Time", 0, 0, Nothing), Byte)

            ' The variable-heater fields to read depend on the table version. Versions 1 and 2
            ' always use low and high output diffs. Any other version chooses by heat mode and
            ' controller type. For example, a version 3 table on a Classic controller whose heat
            ' mode is not VarHeat reaches the last branch and reads DiffAboveHeat, DiffBelowHeat
            ' and ResponseTime.
            Select Case m_objSys_VariabletHeaters.Table_Version
                Case 1, 2
                    m_objSys_VariabletHeaters.LowOutputTemperatureDiff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VariableHeaters_Struct.Low_Output_Temp_Diff", 0, 0, Nothing))
                    m_objSys_VariabletHeaters.HighOutputTemperatureDiff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VariableHeaters_Struct.High_Output_Temp_Diff", 0, 0, Nothing))
                    ' VarHeatMode is read from the display grid's column 1, like the other
                    ' selection-style rows in this method.
                    m_objSys_VariabletHeaters.VarHeatMode = CType(dg_display(GetRowNumFromGridByName(dg_table, "Sys_VariableHeaters_Struct.VarHeatMode", 0, Nothing), 1), Byte)
                    ' Inside the version 1 or 2 case, ResponseTime is read only when the table
                    ' matches TableVersion.Version2. Otherwise it is left unchanged.
                    If m_objSys_VariabletHeaters.Table_Version = TableVersion.Version2 Then
                        m_objSys_VariabletHeaters.ResponseTime = CType(GetValueFromGridByName(dg_table, "Sys_VariableHeaters_Struct.ResponseTime", 0, 0, Nothing), Byte)
                    End If
                Case Else
                    ' Outside versions 1 and 2, the VarHeat heat mode selects the low and high
                    ' output diffs whatever the controller type.
                    If m_objProgramSetup.HeatMode = VarHeatMode.VarHeat Then
                        m_objSys_VariabletHeaters.LowOutputTemperatureDiff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VariableHeaters_Struct.Low_Output_Temp_Diff", 0, 0, Nothing))
                        m_objSys_VariabletHeaters.HighOutputTemperatureDiff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VariableHeaters_Struct.High_Output_Temp_Diff", 0, 0, Nothing))
                    Else
                        ' With another heat mode, Soft_Drive and Soft_Drive_18 still use the low
                        ' and high output diffs. Every other controller type uses the above-heat
                        ' and below-heat diffs.
                        Select Case m_enumPlatinumType
                            Case ControllerType.Soft_Drive, ControllerType.Soft_Drive_18
                                m_objSys_VariabletHeaters.LowOutputTemperatureDiff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VariableHeaters_Struct.Low_Output_Temp_Diff", 0, 0, Nothing))
                                m_objSys_VariabletHeaters.HighOutputTemperatureDiff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VariableHeaters_Struct.High_Output_Temp_Diff", 0, 0, Nothing))
                            Case Else
                                ' The above-heat and below-heat pair, plus ResponseTime, are
                                ' written only on this path. The low and high output fields then
                                ' keep their earlier values.
                                m_objSys_VariabletHeaters.DiffAboveHeat = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VariableHeaters_Struct.Diff_Above_Heat", 0, 0, Nothing))
                                m_objSys_VariabletHeaters.DiffBelowHeat = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VariableHeaters_Struct.Diff_Below_Heat", 0, 0, Nothing))
                                m_objSys_VariabletHeaters.ResponseTime = CType(GetValueFromGridByName(dg_table, "Sys_VariableHeaters_Struct.ResponseTime", 0, 0, Nothing), Byte)
                        End Select
                    End If
            End Select

            'Treat by humidity below heat
            m_objSys_Humidity.HumidityHyst = CType(GetValueFromGridByName(dg_table, "Sys_Humidity_struct.Humidity_Hyst", 0, 0, Nothing), Byte)
            ' HumidityBelowheat comes from column 1 of the display grid, not from the value lookup
            ' used for HumidityHyst on the line above.
            m_objSys_Humidity.HumidityBelowheat = CType(dg_display(GetRowNumFromGridByName(dg_table, "Sys_Humidity_struct.Humidity_Below_heat", 0, Nothing), 1), Byte)
            'Treatment
            If m_objSys_Humidity.Table_Version >= TableVersion.Version2 Then
                ' The chosen treatment device is kept as displayed text and then matched against
                ' localized strings from Language.Item. The mapping therefore depends on the
                ' current UI language matching the text shown in the grid.
                m_objSys_Humidity.strSelectedDevice = CStr(GetValueFromGridByName(dg_table, "Sys_Humidity_Treatment", 0, 0, Nothing))
                ' The exact-match cases cover the "none" and "level" texts. Any other text is
                ' searched for the exhaust-fan or tunnel-fan label.
                Select Case m_objSys_Humidity.strSelectedDevice
                    Case Language.Item("PP_TreatmentBy0")
                        m_objSys_Humidity.HumidityTreatment = TreatmentBy.None
                    Case Language.Item("PP_Level")
                        m_objSys_Humidity.HumidityTreatment = TreatmentBy.Level
                    Case Else
                        ' InStr returns 0 when the label is absent, so a nonzero result means the
                        ' device text contains it. Exhaust is tested first, so text containing
                        ' both labels maps to Exh.
                        If InStr(m_objSys_Humidity.strSelectedDevice, Language.Item("Relay_layout_ExhFan")) <> 0 Then
                            m_objSys_Humidity.HumidityTreatment = TreatmentBy.Exh
                        ElseIf InStr(m_objSys_Humidity.strSelectedDevice, Language.Item("Relay_layout_TunnelFan")) <> 0 Then
                            ' Text that matches none of the four leaves HumidityTreatment at its
                            ' previous value. No default is assigned.
                            m_objSys_Humidity.HumidityTreatment = TreatmentBy.Tunnel
                        End If
                End Select
                ' The display value at column 1 is used as a position in intComboList to pick the
                ' fan. A value past the end of that list throws and ends the update through the
                ' Catch block.
                m_objSys_Humidity.Fan = m_objSys_Humidity.intComboList(CType(dg_display(GetRowNumFromGridByName(dg_table, "Sys_Humidity_Treatment", 0, Nothing), 1), Byte))
                ' Only reached for tables at Version2 or above. The heater-treatment fields need
                ' Version3 as well and are limited to the controller types listed below.
                If m_objSys_Humidity.Table_Version >= TableVersion.Version3 Then
                    Select Case m_enumPlatinumType
                        ' Only these five controller types read the heater-treatment rows. Others
                        ' leave the three fields untouched.
                        Case ControllerType.Classic, ControllerType.Classic_Plus, ControllerType.Soft_Drive, ControllerType.Platinum_10, ControllerType.Platinum_10_Fans
                            m_objSys_Humidity.Humiditybyheater = CType(dg_display(GetRowNumFromGridByName(dg_table, "Sys_Humidity_New.Treatment_By_Heaters", 0, Nothing), 1), Byte)
                            ' The outside temperature and stop diff are cast to Single and stored
                            ' without DiffToTransmit. The matching CO2 fields further down do pass
                            ' through DiffToTransmit.
                            m_objSys_Humidity.Humidityoutsidetempbyheater = CType(GetValueFromGridByName(dg_table, "Sys_Humidity_New.Treatment_Out_Temp", 0, 0, Nothing), Single)
                            m_objSys_Humidity.Humiditydiffforheat = CType(GetValueFromGridByName(dg_table, "Sys_Humidity_New.Diff_to_Stop_Treat_By_Heaters", 0, 0, Nothing), Single)
                    End Select
                End If
            End If
            'CO2
            'CO2 Below Heat
            m_objSys_CO2.CO2Belowheat = CType(dg_display(GetRowNumFromGridByName(dg_table, "Sys_CO2Level_Struct.CO2TreatmentBelowHeat", 0, Nothing), 1), Byte)
            ' The CO2 treatment device is mapped the same way as humidity: exact match for none or
            ' level, a substring search for exhaust or tunnel fan, and no change when nothing
            ' matches.
            If m_objSys_CO2.Table_Version >= TableVersion.Version2 Then
                'Treatment
                m_objSys_CO2.strSelectedDevice = CStr(GetValueFromGridByName(dg_table, "Sys_CO2_Treatment", 0, 0, Nothing))
                ' Matching compares against Language.Item text, so a device string in another
                ' language falls through to the substring checks.
                Select Case m_objSys_CO2.strSelectedDevice
                    Case Language.Item("PP_TreatmentBy0")
                        m_objSys_CO2.CO2Treatment = TreatmentBy.None
                    Case Language.Item("PP_Level")
                        m_objSys_CO2.CO2Treatment = TreatmentBy.Level
                    Case Else
                        ' As with humidity, exhaust is tested before tunnel, so a string
                        ' containing both labels maps to Exh.
                        If InStr(m_objSys_CO2.strSelectedDevice, Language.Item("Relay_layout_ExhFan")) <> 0 Then
                            m_objSys_CO2.CO2Treatment = TreatmentBy.Exh
                        ElseIf InStr(m_objSys_CO2.strSelectedDevice, Language.Item("Relay_layout_TunnelFan")) <> 0 Then
                            m_objSys_CO2.CO2Treatment = TreatmentBy.Tunnel
                        End If
                End Select
                ' Fan is picked by position from intComboList, using the display value at column 1
                ' cast to Byte as the index.
                m_objSys_CO2.Fan = m_objSys_CO2.intComboList(CType(dg_display(GetRowNumFromGridByName(dg_table, "Sys_CO2_Treatment", 0, Nothing), 1), Byte))
            End If

            ' This Version3 check stands on its own, not nested inside the Version2 block as it is
            ' for humidity.
            If m_objSys_CO2.Table_Version >= TableVersion.Version3 Then
                Select Case m_enumPlatinumType
                    ' The four listed controller types have an empty case, so they skip the
                    ' CO2-by-heater fields, which keep their earlier values.
                    Case ControllerType.Platinum_Junior, ControllerType.Platinum_Junior_plus, ControllerType.Classic_Suckling, ControllerType.Platinum_10_Suckling
                    Case Else
                        m_objSys_CO2.CO2ByHeater = CType(dg_display(GetRowNumFromGridByName(dg_table, "Sys_CO2_New.CO2ByHeater", 0, Nothing), 1), Byte)
                        ' OutTempByHeat and DiffForHeat both pass through DiffToTransmit, unlike
                        ' the humidity heater fields.
                        m_objSys_CO2.OutTempByHeat = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_CO2_New.OutTempByHeat", 0, 0, Nothing))
                        m_objSys_CO2.DiffForHeat = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_CO2_New.DiffForHeat", 0, 0, Nothing))
                End Select
            End If

            'Ammonia_Pre
            If m_intMemoryVersion >= 18 Then
                ' Ammonia settings are read only from memory version 18 up, with no Table_Version
                ' check. Below that version every ammonia field keeps its earlier value.
                m_objSys_Ammonia_Pre.AmmoniaBelowheat = CType(dg_display(GetRowNumFromGridByName(dg_table, "Sys_AmmoniaLevel_Struct.AmmoniaTreatmentBelowHeat", 0, Nothing), 1), Byte)
                ' The treatment text is mapped the same way as for humidity and CO2.
                m_objSys_Ammonia_Pre.strSelectedDevice = CStr(GetValueFromGridByName(dg_table, "Sys_Ammonia_Treatment", 0, 0, Nothing))
                ' Exact matches for none or level come first. Otherwise the text is searched for
                ' the exhaust-fan and then the tunnel-fan label.
                Select Case m_objSys_Ammonia_Pre.strSelectedDevice
                    Case Language.Item("PP_TreatmentBy0")
                        m_objSys_Ammonia_Pre.AmmoniaTreatment = TreatmentBy.None
                    Case Language.Item("PP_Level")
                        m_objSys_Ammonia_Pre.AmmoniaTreatment = TreatmentBy.Level
                    Case Else
                        ' Exhaust is tested first, so text containing both labels maps to Exh.
                        ' Text matching neither leaves AmmoniaTreatment unchanged.
                        If InStr(m_objSys_Ammonia_Pre.strSelectedDevice, Language.Item("Relay_layout_ExhFan")) <> 0 Then
                            m_objSys_Ammonia_Pre.AmmoniaTreatment = TreatmentBy.Exh
                        ElseIf InStr(m_objSys_Ammonia_Pre.strSelectedDevice, Language.Item("Relay_layout_TunnelFan")) <> 0 Then
                            m_objSys_Ammonia_Pre.AmmoniaTreatment = TreatmentBy.Tunnel
                        End If
                End Select
                ' The fan comes from IntComboList at the position given by the display value. An
                ' index outside the list throws.
                m_objSys_Ammonia_Pre.Fan = m_objSys_Ammonia_Pre.IntComboList(CType(dg_display(GetRowNumFromGridByName(dg_table, "Sys_Ammonia_Treatment", 0, Nothing), 1), Byte))
            End If
            ' Static-pressure fields are read for every controller. Most are simple Byte casts, so
            ' each grid value must round to 0 to 255.
            m_objSys_StaticPressure.m_structSysPressure.Wind_Gust = CType(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Wind_Gust", 0, 0, Nothing), Byte)
            ' The tunnel, transition and side-vent rows are read from column 1 of the display
            ' grid, the form used for selection-style rows.
            m_objSys_StaticPressure.m_structSysPressure.Tunnel_press = CType(dg_display(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.Tunnel_press", 0, Nothing), 1), Byte)
            m_objSys_StaticPressure.m_structSysPressure.TransitionTunnel = CType(dg_display(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.TransitionTunnel", 0, Nothing), 1), Byte)
            m_objSys_StaticPressure.m_structSysPressure.SideVent = CType(dg_display(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.SideVent", 0, Nothing), 1), Byte)
            ' The low and high pressure temperatures are cast to Single and converted as
            ' differences with DiffToTransmit.
            m_objSys_StaticPressure.m_structSysPressure.Pressure_Low_Temp = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Pressure_Low_Temp", 0, 0, Nothing), Single))
            m_objSys_StaticPressure.m_structSysPressure.Pressure_Hi_Temp = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Pressure_Hi_Temp", 0, 0, Nothing), Single))
            ' PressEmergencyDelay is a Short, so it accepts -32768 to 32767, a wider range than
            ' the Byte fields around it.
            m_objSys_StaticPressure.m_structSysPressure.PressEmergencyDelay = CType(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.PressEmergencyDelay", 0, 0, Nothing), Short)
            m_objSys_StaticPressure.m_structSysPressure.EmergecyOpen = CType(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.EmergecyOpen", 0, 0, Nothing), Byte)
            m_objSys_StaticPressure.m_structSysPressure.Min_Level_Low_Press = CType(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Min_Level_Low_Press", 0, 0, Nothing), Byte)
            m_objSys_StaticPressure.m_structSysPressure.Tunnel_Low_Press = CType(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Tunnel_Low_Press", 0, 0, Nothing), Byte)
            m_objSys_StaticPressure.m_structSysPressure.Press_Produce_Time = CType(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Press_Produce_Time", 0, 0, Nothing), Byte)
            m_objSys_StaticPressure.m_structSysPressure.AtticAdvanceOpen = CType(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.AtticAdvanceOpen", 0, 0, Nothing), Byte)

            ' The by-weight ventilation levels are read only when level control is ByWeightCurve.
            ' With any other mode the whole section is skipped.
            If m_objProgramSetup.LevelControl = DalnoMex.LevelControl.ByWeightCurve Then
                Select Case m_objSys_VentilationLevelsByWeight.Table_Version

                    ' Versions 1 and 2 write into m_StructMinMaxLevel. Every other version writes
                    ' into m_StructMinMaxLevelVer3, which adds MedTemperature.
                    Case TableVersion.Version1, TableVersion.Version2
                        ' WarmTemperature goes through DiffToTransmit while ColdTemperature uses
                        ' TempToTransmit. A change must keep the converter that matches each
                        ' field.
                        m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel.WarmTemperature = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.WarmTemperature", 0, 0, Nothing), Single))
                        m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel.ColdTemperature = TempToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.ColdTemperature", 0, 0, Nothing), Single))
                        ' AirWeightConvertor receives the grid value, DataDirection.Weight and the
                        ' format "{0:0.00}". In .NET composite formatting that pattern gives two
                        ' decimal places.
                        m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel.AirChange = AirWeightConvertor(CType(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.AirChange", 0, 0, Nothing), Single), DataDirection.Weight, "{0:0.00}")
                        ' Cycle, on and off times are read separately as Short. This method does
                        ' not check that they agree with one another.
                        m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel.CycleTime = CType(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.CycleTime", 0, 0, Nothing), Short)
                        m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel.OnTime = CType(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.OnTime", 0, 0, Nothing), Short)
                        m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel.OffTime = CType(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.OffTime", 0, 0, Nothing), Short)
                        ' The cast requires m_StructMinMaxLevel to actually hold a
                        ' Sys_ByWeightMinMaxLevel_StructVer2. Otherwise the cast throws
                        ' InvalidCastException, the Catch block is entered, and NumOfCurvePoints
                        ' and all later sections are not written. This cast is reached for both
                        ' version 1 and version 2 tables.
                        CType(m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel, Sys_ByWeightMinMaxLevel.Sys_ByWeightMinMaxLevel_StructVer2).HumCo2Percent = CType(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.HumCo2Percent", 0, 0, Nothing), Short)
                        CType(m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevel, Sys_ByWeightMinMaxLevel.Sys_ByWeightMinMaxLevel_StructVer2).NumOfCurvePoints = CType(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.NumOfCurvePoints", 0, 0, Nothing), Byte)
                    Case Else
                        m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.WarmTemperature = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.WarmTemperature", 0, 0, Nothing), Single))
                        ' With a two-point curve, MedTemperature is forced to 0 and its grid row
                        ' is not read at all. Otherwise it is converted with TempToTransmit like
                        ' ColdTemperature.
                        If m_objProgramSetup.CurvePoint = CurvePoint.Two Then
                            m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.MedTemperature = 0
                        Else
                            m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.MedTemperature = TempToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.MedTemperature", 0, 0, Nothing), Single))
                        End If
                        m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.ColdTemperature = TempToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.ColdTemperature", 0, 0, Nothing), Single))
                        ' The air change uses the same weight-direction conversion and two-decimal
                        ' format as the older struct.
                        m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.AirChange = AirWeightConvertor(CType(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.AirChange", 0, 0, Nothing), Single), DataDirection.Weight, "{0:0.00}")
                        m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.CycleTime = CType(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.CycleTime", 0, 0, Nothing), Short)
                        m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.OnTime = CType(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.OnTime", 0, 0, Nothing), Short)
                        m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.OffTime = CType(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.OffTime", 0, 0, Nothing), Short)
                        m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.HumCo2Percent = CType(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.HumCo2Percent", 0, 0, Nothing), Short)
                        ' NumOfCurvePoints is a Byte, so the grid value must round to 0 to 255.
                        m_objSys_VentilationLevelsByWeight.m_StructMinMaxLevelVer3.NumOfCurvePoints = CType(GetValueFromGridByName(dg_table, "Sys_VentilationLevelsByWeight_Struct.NumOfCurvePoints", 0, 0, Nothing), Byte)
                End Select
            End If
            ' Only table versions 1 and 2 are handled. Any other version leaves every
            ' ventilation-level field unchanged.
            Select Case m_objSys_VentilationLevels.Table_Version
                Case TableVersion.Version1
                    ' Version 1 reads nine fields. Their order differs from the version 2 list,
                    ' which only matters for which fields are already set if a later read throws.
                    m_objSys_VentilationLevels.Maxlevels = CType(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Max_levels", 0, 0, Nothing), Byte)
                    m_objSys_VentilationLevels.FirstTunnelLevel = CType(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.First_Tunnel_Level", 0, 0, Nothing), Byte)
                    m_objSys_VentilationLevels.MaxFanToTunnel = CType(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Max_Fan_To_Tunnel", 0, 0, Nothing), Byte)
                    ' The exit-tunnel diff and the outside temperature to exit tunnel both go
                    ' through DiffToTransmit.
                    m_objSys_VentilationLevels.DiffToExitTunnel = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Diff_To_Exit_Tunnel", 0, 0, Nothing), Single))
                    m_objSys_VentilationLevels.TOutToExitTunnel = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.T_Out_To_Exit_Tunnel", 0, 0, Nothing), Single))
                    m_objSys_VentilationLevels.HighLevelDelay = CType(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.High_Level_Delay", 0, 0, Nothing), Short)
                    m_objSys_VentilationLevels.LowLevelDelay = CType(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Low_Level_Delay", 0, 0, Nothing), Short)
                    m_objSys_VentilationLevels.CycleTimeSec = CType(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Cycle_Time_Sec", 0, 0, Nothing), Short)
                    m_objSys_VentilationLevels.TunnelExitDelay = CType(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Tunnel_Exit_Delay", 0, 0, Nothing), Short)
                Case TableVersion.Version2
                    ' Version 2 reads the same nine fields as version 1 and adds the wind-chill
                    ' and RH-effect settings after them.
                    m_objSys_VentilationLevels.Maxlevels = CType(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Max_levels", 0, 0, Nothing), Byte)
                    m_objSys_VentilationLevels.CycleTimeSec = CType(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Cycle_Time_Sec", 0, 0, Nothing), Short)
                    m_objSys_VentilationLevels.HighLevelDelay = CType(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.High_Level_Delay", 0, 0, Nothing), Short)
                    m_objSys_VentilationLevels.LowLevelDelay = CType(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Low_Level_Delay", 0, 0, Nothing), Short)
                    m_objSys_VentilationLevels.FirstTunnelLevel = CType(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.First_Tunnel_Level", 0, 0, Nothing), Byte)
                    m_objSys_VentilationLevels.MaxFanToTunnel = CType(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Max_Fan_To_Tunnel", 0, 0, Nothing), Byte)
                    m_objSys_VentilationLevels.TunnelExitDelay = CType(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Tunnel_Exit_Delay", 0, 0, Nothing), Short)
                    m_objSys_VentilationLevels.DiffToExitTunnel = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Diff_To_Exit_Tunnel", 0, 0, Nothing), Single))
                    m_objSys_VentilationLevels.TOutToExitTunnel = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.T_Out_To_Exit_Tunnel", 0, 0, Nothing), Single))

                    ' EnableWindChill comes from column 1 of the display grid. WindChillLimit and
                    ' RHEffect are converted with DiffToTransmit.
                    m_objSys_VentilationLevels.EnableWindChill = CType(dg_display(GetRowNumFromGridByName(dg_table, "Sys_VentLevels_Struct.EnableWindChill", 0, Nothing), 1), Byte)
                    m_objSys_VentilationLevels.WindChillLimit = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.WindChillLimit", 0, 0, Nothing), Single))
                    m_objSys_VentilationLevels.RHEffect = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.RHEffect", 0, 0, Nothing), Single))

            End Select


            ' Curtain fields are handed to UpdateCurtainsStruct with both grids. It runs on every
            ' call, and an exception from it skips every section after this line.
            UpdateCurtainsStruct(dg_table, dg_display)
            ' Curtain calibration, like the cycle heater, requires memory version 11 or above.
            If m_intMemoryVersion >= 11 Then
                UpdateCurtainCalibrationStruct(dg_table, dg_display)
            End If

            ' Version 1 cool pads have a single minimum level. Every other version stores a
            ' separate minimum level for each of four pads.
            Select Case m_objSys_CoolPad.Table_Version

                Case TableVersion.Version1
                    m_objSys_CoolPad.CoolTempHyst = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Temp_Hyst", 0, 0, Nothing), Single))
                    ' The humidity hysteresis is cast to Single and stored as is, while the
                    ' temperature hysteresis and pad diff pass through DiffToTransmit.
                    m_objSys_CoolPad.CoolHumHyst = CType(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Hum_Hyst", 0, 0, Nothing), Single)
                    ' The flush time is read as text and turned into a number by FromTimeToNum.
                    ' The duration is a plain Byte.
                    m_objSys_CoolPad.CoolFlushTime = FromTimeToNum(CType(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Flush_Time", 0, 0, Nothing), String))
                    m_objSys_CoolPad.CoolFlushDuration = CType(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Flush_Duration", 0, 0, Nothing), Byte)
                    ' CoolMinLevel is a Byte, so the grid value must round to 0 to 255.
                    m_objSys_CoolPad.CoolMinLevel = CType(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Min_Level", 0, 0, Nothing), Byte)
                    m_objSys_CoolPad.CoolPadDiff = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_PadDiff", 0, 0, Nothing), Single))

                Case Else

                    ' These three fields are converted the same way as in the version 1 branch.
                    m_objSys_CoolPad.CoolTempHyst = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Temp_Hyst", 0, 0, Nothing), Single))
                    m_objSys_CoolPad.CoolHumHyst = CType(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Hum_Hyst", 0, 0, Nothing), Single)
                    m_objSys_CoolPad.CoolPadDiff = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_PadDiff", 0, 0, Nothing), Single))

                    ' The four rows CoolPad1 to CoolPad4 fill CoolMinLevelPad1 to CoolMinLevelPad4
                    ' in order. Each is cast to Byte.
                    m_objSys_CoolPad.CoolMinLevelPad1 = CType(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.CoolPad1", 0, 0, Nothing), Byte)
                    m_objSys_CoolPad.CoolMinLevelPad2 = CType(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.CoolPad2", 0, 0, Nothing), Byte)
                    m_objSys_CoolPad.CoolMinLevelPad3 = CType(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.CoolPad3", 0, 0, Nothing), Byte)
                    m_objSys_CoolPad.CoolMinLevelPad4 = CType(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.CoolPad4", 0, 0, Nothing), Byte)

                    ' The flush fields are read last in this branch, with the same conversions as
                    ' in version 1.
                    m_objSys_CoolPad.CoolFlushTime = FromTimeToNum(CType(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Flush_Time", 0, 0, Nothing), String))
                    m_objSys_CoolPad.CoolFlushDuration = CType(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Flush_Duration", 0, 0, Nothing), Byte)

            End Select

            ' Fogger version 1 fills m_structFoggers and version 2 fills m_structFoggers_New.
            ' Other versions write neither.
            Select Case m_objSys_Foggers.Table_Version
                Case TableVersion.Version1
                    m_objSys_Foggers.m_structFoggers.Foog_Temp_Hyst = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.Foog_Temp_Hyst", 0, 0, Nothing), Single))
                    ' The humidity hysteresis is stored as Single without conversion. The
                    ' temperature hysteresis above goes through DiffToTransmit.
                    m_objSys_Foggers.m_structFoggers.Foog_Hum_Hyst = CType(GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.Foog_Hum_Hyst", 0, 0, Nothing), Single)
                    m_objSys_Foggers.m_structFoggers.FoggMinLevel = CType(GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.FoggMinLevel", 0, 0, Nothing), Byte)
                    m_objSys_Foggers.m_structFoggers.FoggMaxLevel = CType(GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.FoggMaxLevel", 0, 0, Nothing), Byte)
                Case TableVersion.Version2
                    ' Version 2 repeats the four version 1 fields in the newer struct and then
                    ' adds rotation and a fogging diff.
                    m_objSys_Foggers.m_structFoggers_New.Foog_Temp_Hyst = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.Foog_Temp_Hyst", 0, 0, Nothing), Single))
                    m_objSys_Foggers.m_structFoggers_New.Foog_Hum_Hyst = CType(GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.Foog_Hum_Hyst", 0, 0, Nothing), Single)
                    m_objSys_Foggers.m_structFoggers_New.FoggMinLevel = CType(GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.FoggMinLevel", 0, 0, Nothing), Byte)
                    m_objSys_Foggers.m_structFoggers_New.FoggMaxLevel = CType(GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.FoggMaxLevel", 0, 0, Nothing), Byte)
                    ' EnableRotation is read from the display grid. Fogg_Diff is converted with
                    ' DiffToTransmit.
                    m_objSys_Foggers.m_structFoggers_New.EnableRotation = CType(dg_display(GetRowNumFromGridByName(dg_table, "Sys_Foggers_Struct.EnableRotation", 0, Nothing), 1), Byte)
                    m_objSys_Foggers.m_structFoggers_New.Fogg_Diff = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.Fogg_Diff", 0, 0, Nothing), Single))
            End Select


            ' Light settings are skipped only for memory version 6, the same exclusion as
            ' Non_Brood_diff.
            If m_intMemoryVersion <> 6 Then
                m_objSys_Light.m_structSysLight.Sunrise = CType(GetValueFromGridByName(dg_table, "Sys_Light_Struct.Sunrise", 0, 0, Nothing), Byte)
                m_objSys_Light.m_structSysLight.Sunset = CType(GetValueFromGridByName(dg_table, "Sys_Light_Struct.Sunset", 0, 0, Nothing), Byte)
                ' Spike day, cycle and time are Short values, while Sunrise, Sunset and SpikeAdd
                ' must fit in a Byte.
                m_objSys_Light.m_structSysLight.SpikeDay = CType(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeDay", 0, 0, Nothing), Short)
                m_objSys_Light.m_structSysLight.SpikeCycle = CType(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeCycle", 0, 0, Nothing), Short)
                m_objSys_Light.m_structSysLight.SpikeTime = CType(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeTime", 0, 0, Nothing), Short)
                m_objSys_Light.m_structSysLight.SpikeAdd = CType(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeAdd", 0, 0, Nothing), Byte)
                ' Signal and Sensor come from column 1 of the display grid. SignalBefore and
                ' SignalDuring are numeric Short lookups.
                m_objSys_Light.m_structSysLight.Signal = CType(dg_display(GetRowNumFromGridByName(dg_table, "Sys_Light_Struct.Signal", 0, Nothing), 1), Byte)
                m_objSys_Light.m_structSysLight.SignalBefore = CType(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SignalBefore", 0, 0, Nothing), Short)
                m_objSys_Light.m_structSysLight.SignalDuring = CType(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SignalDuring", 0, 0, Nothing), Short)
                ' Sensor is the last light field, and the section ends here for memory versions
                ' other than 6.
                m_objSys_Light.m_structSysLight.Sensor = CType(dg_display(GetRowNumFromGridByName(dg_table, "Sys_Light_Struct.Sensor", 0, Nothing), 1), Byte)
            End If

            ' FeedCycle is read for every controller. Quantity is read for all types except the
            ' three listed in the empty case below.
            m_objSys_WaterAndFeed.FeedCycle = CType(dg_display(GetRowNumFromGridByName(dg_table, "Sys_WaterAndFeed_Struct.FeedCycle", 0, Nothing), 1), Byte)
            Select Case m_enumPlatinumType
                ' The empty case means Soft_Drive and the two suckling types leave Quantity at its
                ' earlier value.
                Case ControllerType.Soft_Drive, ControllerType.Classic_Suckling, ControllerType.Platinum_10_Suckling
                Case Else
                    ' Quantity comes from column 1 of the display grid.
                    m_objSys_WaterAndFeed.Quantity = CType(dg_display(GetRowNumFromGridByName(dg_table, "Sys_WaterAndFeed_Struct.Quantity", 0, Nothing), 1), Byte)
            End Select

            Select Case m_enumPlatinumType
                ' The controller types listed here have an empty case, so the emergency settings
                ' are read only for the other types.
                Case ControllerType.Soft_Drive, ControllerType.Platinum_10, ControllerType.Platinum_Junior_18,
                        ControllerType.Platinum_10_Plus, ControllerType.Platinum_Junior_plus, ControllerType.Platinum_150_Plus,
                        ControllerType.Platinum_10_Fans
                Case Else
                    ' The backup high and low diffs are converted with DiffToTransmit.
                    m_objSys_EmergencySet.m_structEmergency.Back_High_Diff = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Back_High_Diff", 0, 0, Nothing), Single))
                    m_objSys_EmergencySet.m_structEmergency.Backup_Low_Diff = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Backup_Low_Diff", 0, 0, Nothing), Single))
                    ' The on and off times for day 1 and day 50 are separate Short values. They
                    ' are read as shown, with no interpolation here.
                    m_objSys_EmergencySet.m_structEmergency.MV_Day_1_On = CType(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_1_On", 0, 0, Nothing), Short)
                    m_objSys_EmergencySet.m_structEmergency.MV_Day_1_Off = CType(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_1_Off", 0, 0, Nothing), Short)
                    m_objSys_EmergencySet.m_structEmergency.MV_Day_50_On = CType(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_50_On", 0, 0, Nothing), Short)
                    m_objSys_EmergencySet.m_structEmergency.MV_Day_50_Off = CType(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_50_Off", 0, 0, Nothing), Short)
                    ' Fans_Delay is a Byte, so the grid value must round to 0 to 255.
                    m_objSys_EmergencySet.m_structEmergency.Fans_Delay = CType(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Fans_Delay", 0, 0, Nothing), Byte)
            End Select

            ' Natural ventilation is read only for a controller other than Soft_Drive whose memory
            ' version is 6 or at least 8. Version 7, for example, skips it. This condition uses
            ' the PlatinumType property rather than the m_enumPlatinumType field tested elsewhere.
            If PlatinumType <> ControllerType.Soft_Drive AndAlso (m_intMemoryVersion = 6 Or m_intMemoryVersion >= 8) Then


                ' The row named SetNatural.EnableNatural feeds NaturalInTunnel, and
                ' SetNatural.TunnelAsNatural feeds TunnelAsNatural. Both are read from the display
                ' grid.
                m_objSys_NaturalProgram.m_structNaturalSet.NaturalInTunnel = CType(dg_display(GetRowNumFromGridByName(dg_table, "SetNatural.EnableNatural", 0, Nothing), 1), Byte)
                m_objSys_NaturalProgram.m_structNaturalSet.WindGustDelay = CType(GetValueFromGridByName(dg_table, "SetNatural.WindGustDelay", 0, 0, Nothing), Short)
                ' The stir-fan disable speed and the four wind-speed limits all pass through
                ' WindSpeedTransmit after being cast to Single.
                m_objSys_NaturalProgram.m_structNaturalSet.DisableStirFan = WindSpeedTransmit(CType(GetValueFromGridByName(dg_table, "SetNatural.DisableStirFan", 0, 0, Nothing), Single))
                m_objSys_NaturalProgram.m_structNaturalSet.MinimumTime = CType(GetValueFromGridByName(dg_table, "SetNatural.MinimumTime", 0, 0, Nothing), Short)
                m_objSys_NaturalProgram.m_structNaturalSet.TunnelAsNatural = CType(dg_display(GetRowNumFromGridByName(dg_table, "SetNatural.TunnelAsNatural", 0, Nothing), 1), Byte)
                ' The low and high wind speeds, with and without rain, come from four separate
                ' rows.
                m_objSys_NaturalProgram.m_structNaturalSet.WindLowSpd = WindSpeedTransmit(CType(GetValueFromGridByName(dg_table, "SetNatural.LowWindSpeed", 0, 0, Nothing), Single))
                m_objSys_NaturalProgram.m_structNaturalSet.WindHighSpd = WindSpeedTransmit(CType(GetValueFromGridByName(dg_table, "SetNatural.HighWindSpeed", 0, 0, Nothing), Single))
                ' The rain-related wind-speed limits are stored in their own fields,
                ' WindRainLowSpd and WindRainHighSpd.
                m_objSys_NaturalProgram.m_structNaturalSet.WindRainLowSpd = WindSpeedTransmit(CType(GetValueFromGridByName(dg_table, "SetNatural.LowWindSpeedwithRain", 0, 0, Nothing), Single))
                m_objSys_NaturalProgram.m_structNaturalSet.WindRainHighSpd = WindSpeedTransmit(CType(GetValueFromGridByName(dg_table, "SetNatural.HighWindSpeedwithRain", 0, 0, Nothing), Single))
            End If
            ' AlarmMode is read for every controller and version, from the display value of the
            ' row named Sys_Alarm_Setting_Struct.Advanced.
            m_objSys_Alarm_Setting.AlarmMode = CType(dg_display(GetRowNumFromGridByName(dg_table, "Sys_Alarm_Setting_Struct.Advanced", 0, Nothing), 1), Byte)

            ' Water on demand needs a controller other than Soft_Drive and memory version 11 or
            ' above.
            If PlatinumType <> ControllerType.Soft_Drive AndAlso m_intMemoryVersion >= 11 Then
                ' The flush pressure is cast to Single and converted with PressureToTransmit.
                m_objSysWaterOnDemand.Flush_Pressure = PressureToTransmit(CType(GetValueFromGridByName(dg_table, "m_structSysWaterOnDemand.FlushPressure", 0, 0, Nothing), Single))
                ' The display value is cast to Integer and used as a position in m_listWOD.Keys,
                ' so the stored Device_Id is the key at that position. A position outside the
                ' collection throws and ends the update.
                m_objSysWaterOnDemand.Device_Id = m_listWOD.Keys(CType(dg_display(GetRowNumFromGridByName(dg_table, "m_structSysWaterOnDemand.DeviceId", 0, Nothing), 1), Integer))
            End If

            ' This compares LevelControl with the literal 3, while the by-weight check above uses
            ' the named value ByWeightCurve. When it matches, the soft minimum set point is
            ' updated last, after every other section.
            If m_objProgramSetup.LevelControl = 3 Then
                UpdateSoftMinSetPoint(dg_table, dg_display)
            End If

        Catch ex As Exception
            ' The exception is logged and then thrown again, so the caller can tell that the
            ' update stopped partway. Fields assigned before the failing line keep their new
            ' values, and every later field keeps its previous value.
            Utilities.WriteErrorToFile("", "", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", False)
            ' Throw with no operand rethrows the same exception object and keeps its original
            ' stack trace for the caller.
            Throw
        End Try
    End Sub
#End Region

End Class
