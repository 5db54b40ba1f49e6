' Copies edited settings from a pair of grids back into the controller's parameter objects,
' converting each cell to the stored type or unit of its field. Each value is located by its row
' name in dg_table. Plain numeric or text cells are read by that name, while choice cells are read
' from column 1 of dg_display at the row number the name resolves to, and some of those choices
' become a device key by position in a fan or device list. Which fields are written, and into
' which of several versioned objects, depends on m_intMemoryVersion and on the controller type.
' Nothing is wrapped in error handling, so a failed conversion stops the update with the earlier
' fields already changed.
Imports DalnoMex.clsControllerMemory
Imports DalnoMex

Partial Public Class SystemParameters
    Inherits cPlatinumProTable

#Region "Functions"


    ''' <summary>
    ''' Every row is found by name in dg_table, but choice values are read from dg_display using
    ''' that row number, so the two grids must list rows in the same order or a choice is taken from
    ''' the wrong row.
    ''' </summary>
    Protected Overridable Sub UpdateStructStandard(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        ' Offset and Reminder are differences, so the entered Single goes through DiffToTransmit
        ' before it is stored, the same path used for every other diff, offset and MV_Off field in
        ' this method; CSng throws if the cell text is not numeric.
        m_objSys_Temp_Curve.m_structSysTempCurve.Offset = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Offset")))
        m_objSys_Temp_Curve.m_structSysTempCurve.Reminder = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Reminder")))

        'Version 11
        If m_intMemoryVersion >= 11 Then
            ' Humidity treatment fields exist only from memory version 11, and older versions
            ' leave the object as it was. CByte accepts 0 to 255 and rounds halves to even, so 2.5
            ' becomes 2 and 256 throws OverflowException.
            m_objSysHumidity_STD.Sys_Hum_Treatment_Struct.Band = CByte(GetValueFromGridByName(dg_table, "Sys_Hum_Treatment_Struct.Band"))
            m_objSysHumidity_STD.Sys_Hum_Treatment_Struct.Delay = CInt(GetValueFromGridByName(dg_table, "Sys_Hum_Treatment_Struct.Delay"))
            m_objSysHumidity_STD.Sys_Hum_Treatment_Struct.MinOffTime = CByte(GetValueFromGridByName(dg_table, "Sys_Hum_Treatment_Struct.MinOffTime"))
            ' BelowHeat is a choice rather than a typed number: the name only locates the row, and
            ' the stored byte is the content of column 1 of dg_display on that row.
            m_objSysHumidity_STD.Sys_Hum_Treatment_Struct.BelowHeat = CByte(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_Hum_Treatment_Struct.BelowHeat")), 1))
        End If

        'Version 18
        If m_intMemoryVersion >= 18 Then
            ' CO2 and ammonia treatment settings are written only from memory version 18; Delay is
            ' converted with CInt, while MinOffTime and BelowHeat must fit in a byte.
            m_objSys_CO2_STD.Delay = CInt(GetValueFromGridByName(dg_table, "Sys_CO2_STD.DelayBeforeTreatment"))
            m_objSys_CO2_STD.MinOffTime = CByte(GetValueFromGridByName(dg_table, "Sys_CO2_STD.CycleMinimumOFFtime"))
            m_objSys_CO2_STD.BelowHeat = CByte(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_CO2_STD.TreatmentbelowHeat")), 1))

            m_objSys_Ammonia_STD.Delay = CInt(GetValueFromGridByName(dg_table, "Sys_Ammonia_STD.DelayBeforeTreatment"))
            m_objSys_Ammonia_STD.MinOffTime = CByte(GetValueFromGridByName(dg_table, "Sys_Ammonia_STD.CycleMinimumOFFtime"))
            m_objSys_Ammonia_STD.BelowHeat = CByte(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_Ammonia_STD.TreatmentbelowHeat")), 1))

        End If

        ' Static pressure fields are written for every memory version; Wind_Gust and the other
        ' plain values come from the named cell, while Tunnel_press, TransitionTunnel and SideVent
        ' are choices taken from column 1 of the display row.
        m_objSys_StaticPressure.m_structSysPressure.Wind_Gust = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Wind_Gust"))
        m_objSys_StaticPressure.m_structSysPressure.Tunnel_press = CByte(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.Tunnel_press")), 1))
        m_objSys_StaticPressure.m_structSysPressure.TransitionTunnel = CByte(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.TransitionTunnel")), 1))
        m_objSys_StaticPressure.m_structSysPressure.SideVent = CByte(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.SideVent")), 1))
        ' PressEmergencyDelay is a Short, so entries must lie between -32768 and 32767, and
        ' anything larger throws OverflowException.
        m_objSys_StaticPressure.m_structSysPressure.PressEmergencyDelay = CShort(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.PressEmergencyDelay"))
        m_objSys_StaticPressure.m_structSysPressure.EmergecyOpen = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.EmergecyOpen"))
        m_objSys_StaticPressure.m_structSysPressure.STD_MinTunLevel = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.STD_MinTunLevel"))
        m_objSys_StaticPressure.m_structSysPressure.TR_Start_Fan = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.TR_Start_Fan"))
        m_objSys_StaticPressure.m_structSysPressure.Press_Produce_Time = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Press_Produce_Time"))
        ' SecondPressureFan is stored twice from the same display cell: once here as the raw byte,
        ' and again on the next line as a tunnel fan key.
        m_objSys_StaticPressure.m_structSysPressure.SecondPressureFan = CByte(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.SecondPressureFan")), 1))
        ' The display value is used as a position in m_listTunnelFan.Keys, so a choice of 2 stores
        ' the third key in enumeration order; a position that is negative or past the end yields
        ' the key type's default instead of throwing.
        m_objSys_StaticPressure.m_structSysPressure.SecondPressureFanVer2 = m_listTunnelFan.Keys.ElementAtOrDefault(CInt(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.SecondPressureFan")), 1)))

        ' Min_Tun_Fan_On belongs to the temperature curve object but is stored as a plain byte,
        ' with no DiffToTransmit conversion.
        m_objSys_Temp_Curve.m_structSysTempCurve.Min_Tun_Fan_On = CByte(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Min_Tun_Fan_On"))

        m_objSys_VentilationLevels.TunnelExitDelay = CShort(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Tunnel_Exit_Delay"))

        m_objSys_Temp_Curve.m_structSysTempCurve.Non_Brood_diff = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Non_Brood_diff")))

        ' The two branches differ only in where Duration comes from: versions 1 to 23 use the
        ' named value, and all others use column 1 of the display row. Version 0 is outside 1 To
        ' 23, so it takes the Case Else path together with versions 24 and up.
        Select Case m_intMemoryVersion
            Case 1 To 23
                m_objSys_StirFan.m_structSetStirFan.DelayTime = CShort(GetValueFromGridByName(dg_table, "Sys_StirFan_Struct.DelayTime"))
                m_objSys_StirFan.m_structSetStirFan.Duration = CShort(GetValueFromGridByName(dg_table, "Sys_StirFan_Struct.Duration"))
                m_objSys_StirFan.m_structSetStirFan.StopContFlag = CByte(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_StirFan_Struct.StopContFlag")), 1))
                m_objSys_StirFan.m_structSetStirFan.Output = CByte(GetValueFromGridByName(dg_table, "Sys_StirFan_Struct.Output"))

            Case Else
                m_objSys_StirFan.m_structSetStirFan.DelayTime = CShort(GetValueFromGridByName(dg_table, "Sys_StirFan_Struct.DelayTime"))
                m_objSys_StirFan.m_structSetStirFan.Duration = CShort(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_StirFan_Struct.Duration")), 1))
                m_objSys_StirFan.m_structSetStirFan.StopContFlag = CByte(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_StirFan_Struct.StopContFlag")), 1))
                m_objSys_StirFan.m_structSetStirFan.Output = CByte(GetValueFromGridByName(dg_table, "Sys_StirFan_Struct.Output"))
        End Select

        ' High_Rad_Diff is a difference and is converted with DiffToTransmit, while
        ' Ignition_Rad_Time is stored as a plain byte.
        m_objSys_RadiantHeaters.m_structRadiantHeaters.High_Rad_Diff = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.High_Rad_Diff")))
        m_objSys_RadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time = CByte(GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.Ignition_Rad_Time"))

        ' CoolHumHyst is stored as the entered Single with no conversion, unlike the temperature
        ' differences, and CoolFlushTime is parsed from its text by FromTimeToNum.
        m_objSys_CoolPad.CoolHumHyst = CSng(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Hum_Hyst"))
        m_objSys_CoolPad.CoolFlushTime = FromTimeToNum(CStr(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Flush_Time")))
        m_objSys_CoolPad.CoolFlushDuration = CByte(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Flush_Duration"))

        ' Versions 0 to 10 keep inlet and power-up calibration on the shared vent and curtain
        ' levels object; from version 11 the same grid pair is handed to
        ' UpdateCurtainCalibrationStruct instead.
        Select Case m_intMemoryVersion
            Case 0 To 10
                m_objSys_VentAndCurtainLevels.Inlet2Calib = CByte(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Inlet2_Calib"))
                m_objSys_VentAndCurtainLevels.PowerUpCalib = CByte(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Power_Up_Calib")), 1))
            Case Else
                UpdateCurtainCalibrationStruct(dg_table, dg_display)
        End Select

        'version 17
        If m_intMemoryVersion >= 17 Then
            ' Curtain step settings are written only from version 17 onward; StepsDelay is a
            ' Short, and MinPosition and StepSizePercent are bytes.
            m_objSysSTD_Curtain.MinPosition = CByte(GetValueFromGridByName(dg_table, "m_structCurtain.MinPosition"))
            m_objSysSTD_Curtain.StepsDelay = CShort(GetValueFromGridByName(dg_table, "m_structCurtain.StepsDelay"))
            m_objSysSTD_Curtain.StepSizePercent = CByte(GetValueFromGridByName(dg_table, "m_structCurtain.StepSizePercent"))
        End If

        ' Attic settings go to a different object for each range of memory versions: 0 to 15 use
        ' the _STD rows and the original levels object, 16 to 17 the New object, 18 to 23 the Ver5
        ' table, and 24 and up the Ver7 table. Versions 16 and 17 store neither a stop fan nor
        ' TempChoice.
        Select Case m_intMemoryVersion
            Case 0 To 15
                ' Attic limits are absolute temperatures, so they go through TempToTransmit rather
                ' than DiffToTransmit, while the from and to times are parsed from text by
                ' FromTimeToNum.
                m_objSys_VentAndCurtainLevels.AtticMinTemp = TempToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.AtticMinTemp_STD")))
                m_objSys_VentAndCurtainLevels.AtticMaxTemp = TempToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.AtticMaxTemp_STD")))
                m_objSys_VentAndCurtainLevels.AtticFromTime = FromTimeToNum(CStr(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_From_Time_STD")))
                m_objSys_VentAndCurtainLevels.AtticToTime = FromTimeToNum(CStr(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Time_STD")))
                ' In versions 0 to 15 the stop fan position indexes m_listFans, whereas versions
                ' 18 and up index m_listTunnelFan with the same row name; a position out of range
                ' stores the key type's default.
                m_objSys_VentAndCurtainLevels.AtticStopFanNew = m_listFans.Keys.ElementAtOrDefault(CInt(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_Stop_Fan_STD")), 1)))

            Case 16 To 17
                m_objSys_VentAndCurtainLevelsNew.AtticMinTemp = TempToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.AtticMinTemp")))
                ' AtticToLevel passes through CShort before CByte, so 12.6 is rounded to 13 by
                ' CShort and then stored as 13, while anything outside 0 to 255 still throws at
                ' the CByte step.
                m_objSys_VentAndCurtainLevelsNew.AtticToLevel = CByte(CShort(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Level")))
                m_objSys_VentAndCurtainLevelsNew.AtticFromTime = FromTimeToNum(CStr(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_From_Time")))
                m_objSys_VentAndCurtainLevelsNew.AtticToTime = FromTimeToNum(CStr(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Time")))
                m_objSys_VentAndCurtainLevelsNew.AtticMaxTemp = TempToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.MaxTempForAttic")))

            Case 18 To 23
                m_objSys_VentAndCurtainLevelsTableVer5.AtticMinTemp = TempToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.AtticMinTemp")))
                m_objSys_VentAndCurtainLevelsTableVer5.AtticToLevel = CByte(CShort(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Level")))
                m_objSys_VentAndCurtainLevelsTableVer5.AtticFromTime = FromTimeToNum(CStr(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_From_Time")))
                m_objSys_VentAndCurtainLevelsTableVer5.AtticToTime = FromTimeToNum(CStr(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Time")))
                m_objSys_VentAndCurtainLevelsTableVer5.AtticMaxTemp = TempToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.MaxTempForAttic")))
                m_objSys_VentAndCurtainLevelsTableVer5.TempChoice = CByte(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Temp_Choice")), 1))
                m_objSys_VentAndCurtainLevelsTableVer5.AtticStopFanNew = m_listTunnelFan.Keys.ElementAtOrDefault(CInt(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_Stop_Fan_STD")), 1)))

            Case Else
                ' Versions 24 and up read exactly the same rows as versions 18 to 23 and differ
                ' only in writing to the Ver7 table.
                m_objSys_VentAndCurtainLevelsTableVer7.AtticMinTemp = TempToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.AtticMinTemp")))
                m_objSys_VentAndCurtainLevelsTableVer7.AtticToLevel = CByte(CShort(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Level")))
                m_objSys_VentAndCurtainLevelsTableVer7.AtticFromTime = FromTimeToNum(CStr(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_From_Time")))
                m_objSys_VentAndCurtainLevelsTableVer7.AtticToTime = FromTimeToNum(CStr(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Time")))
                m_objSys_VentAndCurtainLevelsTableVer7.AtticMaxTemp = TempToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.MaxTempForAttic")))
                m_objSys_VentAndCurtainLevelsTableVer7.TempChoice = CByte(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Temp_Choice")), 1))
                m_objSys_VentAndCurtainLevelsTableVer7.AtticStopFanNew = m_listTunnelFan.Keys.ElementAtOrDefault(CInt(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_Stop_Fan_STD")), 1)))

        End Select

        ' Light settings are written for every version and controller type; Signal and Sensor are
        ' choices from the display row, and the spike and signal timings are Shorts.
        m_objSys_Light.m_structSysLight.Sunrise = CByte(GetValueFromGridByName(dg_table, "Sys_Light_Struct.Sunrise"))
        m_objSys_Light.m_structSysLight.Sunset = CByte(GetValueFromGridByName(dg_table, "Sys_Light_Struct.Sunset"))
        m_objSys_Light.m_structSysLight.SpikeDay = CShort(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeDay"))
        m_objSys_Light.m_structSysLight.SpikeCycle = CShort(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeCycle"))
        m_objSys_Light.m_structSysLight.SpikeTime = CShort(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeTime"))
        m_objSys_Light.m_structSysLight.SpikeAdd = CByte(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeAdd"))
        m_objSys_Light.m_structSysLight.Signal = CByte(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_Light_Struct.Signal")), 1))
        m_objSys_Light.m_structSysLight.SignalBefore = CShort(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SignalBefore"))
        m_objSys_Light.m_structSysLight.SignalDuring = CShort(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SignalDuring"))
        m_objSys_Light.m_structSysLight.Sensor = CByte(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_Light_Struct.Sensor")), 1))

        'Version 16 - Breeder add 1 day to feed cycle (changes to power cycle)
        Select Case m_intMemoryVersion
            ' Before version 16, every controller type stores FeedCycle and Quantity, both as
            ' choices from column 1 of the display row.
            Case 0 To 15
                m_objSys_WaterAndFeed.FeedCycle = CByte(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_WaterAndFeed_Struct.FeedCycle")), 1))
                m_objSys_WaterAndFeed.Quantity = CByte(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_WaterAndFeed_Struct.Quantity")), 1))

            Case Else
                ' From version 16, Breeder and B_SE controllers write the breeder water and feed
                ' objects, while other types store the same two fields as the older versions.
                Select Case m_enumPlatinumType
                    Case DalnoMex.ControllerType.Breeder, DalnoMex.ControllerType.B_SE
                        ' Version 23 and up write the _Bre_New object with Short cycle times;
                        ' versions 16 to 22 write _Bre, whose cycle times are converted with
                        ' CUShort.
                        If m_intMemoryVersion >= 23 Then
                            m_objSys_WaterAndFeed_Bre_New.TargetFrom = DalnoMex.Utilities.FromTimeToNum(CStr(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.TargetFrom")))
                            m_objSys_WaterAndFeed_Bre_New.TargetTo = DalnoMex.Utilities.FromTimeToNum(CStr(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.TargetTo")))
                            m_objSys_WaterAndFeed_Bre_New.TargetOffset = DiffToTransmit(CSng(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.TargetOffset")))
                            m_objSys_WaterAndFeed_Bre_New.LineDown1 = DalnoMex.Utilities.FromTimeToNum(CStr(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.LineDown1")))
                            m_objSys_WaterAndFeed_Bre_New.LineUp1 = DalnoMex.Utilities.FromTimeToNum(CStr(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.LineUp1")))
                            m_objSys_WaterAndFeed_Bre_New.LineDown2 = DalnoMex.Utilities.FromTimeToNum(CStr(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.LineDown2")))
                            m_objSys_WaterAndFeed_Bre_New.LineUp2 = DalnoMex.Utilities.FromTimeToNum(CStr(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.LineUp2")))
                            m_objSys_WaterAndFeed_Bre_New.WaterCycleOn = CShort(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.WaterCycleOn"))
                            m_objSys_WaterAndFeed_Bre_New.WaterCycleOff = CShort(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.WaterCycleOff"))
                            m_objSys_WaterAndFeed_Bre_New.FeederCycleOn = CShort(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.FeederCycleOn"))
                            m_objSys_WaterAndFeed_Bre_New.FeederCycleOff = CShort(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.FeederCycleOff"))
                            ' When AdvanceFeed is set, the auger cycle times are not read and the
                            ' object keeps its previous auger values; versions 16 to 22 write them
                            ' unconditionally.
                            If Not m_objProgramSetup.AdvanceFeed Then
                                m_objSys_WaterAndFeed_Bre_New.AugerCycleOn = CShort(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.AugerCycleOn"))
                                m_objSys_WaterAndFeed_Bre_New.AugerCycleOff = CShort(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.AugerCycleOff"))
                            End If
                            ' The breeder FeedCycle is taken from the shared
                            ' Sys_WaterAndFeed_Struct row, and no Quantity is read for breeder
                            ' types.
                            m_objSys_WaterAndFeed_Bre_New.FeedCycle = CByte(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_WaterAndFeed_Struct.FeedCycle")), 1))
                        Else
                            m_objSys_WaterAndFeed_Bre.TargetFrom = DalnoMex.Utilities.FromTimeToNum(CStr(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.TargetFrom")))
                            m_objSys_WaterAndFeed_Bre.TargetTo = DalnoMex.Utilities.FromTimeToNum(CStr(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.TargetTo")))
                            m_objSys_WaterAndFeed_Bre.TargetOffset = DiffToTransmit(CSng(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.TargetOffset")))
                            m_objSys_WaterAndFeed_Bre.LineDown1 = DalnoMex.Utilities.FromTimeToNum(CStr(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.LineDown1")))
                            m_objSys_WaterAndFeed_Bre.LineUp1 = DalnoMex.Utilities.FromTimeToNum(CStr(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.LineUp1")))
                            m_objSys_WaterAndFeed_Bre.LineDown2 = DalnoMex.Utilities.FromTimeToNum(CStr(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.LineDown2")))
                            m_objSys_WaterAndFeed_Bre.LineUp2 = DalnoMex.Utilities.FromTimeToNum(CStr(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.LineUp2")))
                            ' CShort runs first, so the accepted range is 0 to 32767 rather than
                            ' the full UShort range: 40000 throws at CShort, and -5 passes CShort
                            ' but throws at CUShort.
                            m_objSys_WaterAndFeed_Bre.WaterCycleOn = CUShort(CShort(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.WaterCycleOn")))
                            m_objSys_WaterAndFeed_Bre.WaterCycleOff = CUShort(CShort(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.WaterCycleOff")))
                            m_objSys_WaterAndFeed_Bre.FeederCycleOn = CUShort(CShort(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.FeederCycleOn")))
                            m_objSys_WaterAndFeed_Bre.FeederCycleOff = CUShort(CShort(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.FeederCycleOff")))
                            m_objSys_WaterAndFeed_Bre.AugerCycleOn = CUShort(CShort(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.AugerCycleOn")))
                            m_objSys_WaterAndFeed_Bre.AugerCycleOff = CUShort(CShort(DalnoMex.Utilities.GetValueFromGridByName(dg_table, "WaterAndFeedBreeder.AugerCycleOff")))
                        End If
                    Case Else
                        m_objSys_WaterAndFeed.FeedCycle = CByte(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_WaterAndFeed_Struct.FeedCycle")), 1))
                        m_objSys_WaterAndFeed.Quantity = CByte(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_WaterAndFeed_Struct.Quantity")), 1))
                End Select
        End Select

        ' Emergency backup settings are skipped for SE, B_SE, ECL, GC, CNV, Therm and Tunnel
        ' controllers, which leaves those fields unchanged; any other type writes them.
        Select Case m_enumPlatinumType
            Case DalnoMex.ControllerType.SE, DalnoMex.ControllerType.B_SE, DalnoMex.ControllerType.ECL, DalnoMex.ControllerType.GC, DalnoMex.ControllerType.CNV, DalnoMex.ControllerType.Therm, DalnoMex.ControllerType.Tunnel

            Case Else
                ' The backup differences go through DiffToTransmit, while the minimum ventilation
                ' on and off times for day 1 and day 50 are stored as Shorts.
                m_objSys_EmergencySet.m_structEmergency.Back_High_Diff = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Back_High_Diff")))
                m_objSys_EmergencySet.m_structEmergency.Backup_Low_Diff = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Backup_Low_Diff")))
                m_objSys_EmergencySet.m_structEmergency.MV_Day_1_On = CShort(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_1_On"))
                m_objSys_EmergencySet.m_structEmergency.MV_Day_1_Off = CShort(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_1_Off"))
                m_objSys_EmergencySet.m_structEmergency.MV_Day_50_On = CShort(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_50_On"))
                m_objSys_EmergencySet.m_structEmergency.MV_Day_50_Off = CShort(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_50_Off"))
                m_objSys_EmergencySet.m_structEmergency.Fans_Delay = CByte(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Fans_Delay"))
        End Select

        ' AlarmMode is taken from column 1 of the display row named Advanced and converted to a
        ' byte.
        m_objSys_Alarm_Setting.AlarmMode = CByte(dg_display(CInt(GetRowNumFromGridByName(dg_table, "Sys_Alarm_Setting_Struct.Advanced")), 1))

        ' The fogger band is stored as the raw Single, whereas MV_Off is a difference and goes
        ' through DiffToTransmit.
        m_objSys_STDFoggers.m_floatBand = CSng(GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.Foog_Hum_Hyst"))
        m_objSys_STDVar_Speed.m_objSetVarSpeedFan.MV_Off = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_SpeedFan_struct.MV_Off")))
        m_objSys_STDVar_Speed.m_objSetVarSpeedFan.MV_Day = CByte(GetValueFromGridByName(dg_table, "Sys_SpeedFan_struct.MV_Day"))

        ' Water on demand fields are written from version 11 for every controller type except GC.
        If PlatinumType <> DalnoMex.ControllerType.GC AndAlso m_intMemoryVersion >= 11 Then
            ' The result of PressureToTransmit is passed through CSng before it is stored as
            ' Flush_Pressure.
            m_objSysWaterOnDemand.Flush_Pressure = CSng(PressureToTransmit(CSng(GetValueFromGridByName(dg_table, "m_structSysWaterOnDemand.FlushPressure"))))
            ' The display value selects a key by position in m_listWOD.Keys, and CUInt stores that
            ' key as the device id; a position past the end gives the default key rather than an
            ' exception.
            m_objSysWaterOnDemand.Device_Id = CUInt(m_listWOD.Keys.ElementAtOrDefault(CInt(dg_display(CInt(GetRowNumFromGridByName(dg_table, "m_structSysWaterOnDemand.DeviceId")), 1))))
        End If

    End Sub

#End Region

End Class
