' Copies operator-edited system settings from a grid into the controller's parameter objects,
' which are inherited from the 403-table class and changed in place. Most values are looked up by
' row name in dg_table with GetValueFromGridByName. Others are read from column 1 of dg_display,
' at the row number that GetRowNumFromGridByName finds for the same name in dg_table. Each value
' is cast to the width of its struct field, and some are first passed through DiffToTransmit,
' TempToTransmit, WeightToTransmit or FromTimeToNum. m_intNumberOfSilos must be set before the
' call, because it decides which feed-bin rows are read.
Imports DalnoMex

Partial Public Class SystemParameters
    Inherits Controller_403_Tables.SystemParameters

    ''' <summary>
    ''' Overrides the 403-table version and does not call MyBase, so only the fields assigned
    ''' here are refreshed from the grid. All conversions share one Try. The first value that
    ''' fails to convert stops the rest, and the fields already assigned above it stay changed.
    ''' The error is logged and then thrown again, so the caller sends nothing.
    ''' </summary>
    Public Overrides Sub UpdateStructPrecision(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        ' Any failed cast leaves the Try, for example a non-numeric string or a value out of
        ' range. CByte accepts 0 to 255 and rounds halves to even, so 2.5 becomes 2, 3.5 becomes
        ' 4, and 256 raises an OverflowException.
        Try
            With dg_table
                ' Each Single setting is first read with CSng, which parses strings using the
                ' current culture. Whether "1.5" or "1,5" is accepted therefore depends on the
                ' machine's regional settings. The result of DiffToTransmit is what gets stored.
                m_objSys_Temp_Curve.SysTempCurve.Offset = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Offset")))
                m_objSys_Temp_Curve.SysTempCurve.Reminder = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Reminder")))
                m_objSys_Temp_Curve.SysTempCurve.Target_Hyst = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Target_Hyst")))
                m_objSys_Temp_Curve.SysTempCurve.Heater_Hyst = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Heater_Hyst")))
                ' Unlike the fields around it, this percentage is stored as a plain byte with no
                ' DiffToTransmit step. The grid value must already be a whole number from 0 to
                ' 255, or it is rounded.
                m_objSys_Temp_Curve.SysTempCurve.Temp_Comp_Percent = CByte(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Temp_Comp_Percent"))
                m_objSys_Temp_Curve.SysTempCurve.Fast_Cool_respond = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Fast_Cool_respond")))
                ' The row index comes from dg_table, but the value comes from column 1 of
                ' dg_display at that index. Both grids must therefore list the rows in the same
                ' order, or a neighbouring setting is read.
                m_objSys_Temp_Curve.SysTempCurve.Min_Heater = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_TempCurve_Struct.Min_Heater"), 1))
                m_objSys_Temp_Curve.SysTempCurve.Non_Brood_diff = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Non_Brood_diff")))

                'SYS_RADIANT_HEATERS
                m_objSys_RadiantHeaters.rad.Rad_Diff = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.Rad_Diff")))
                m_objSys_RadiantHeaters.rad.High_Rad_Diff = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.High_Rad_Diff")))
                ' The ignition time is cast straight to a byte. A grid value above 255 stops the
                ' method here, after the radiant differences above have already been written.
                m_objSys_RadiantHeaters.rad.Ignition_Rad_Time = CByte(GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.Ignition_Rad_Time"))

                'SYS_HUMIDITY
                m_objSys_Humidity.hum.Humidity_Hyst = CByte(GetValueFromGridByName(dg_table, "Sys_Humidity_struct.Humidity_Hyst"))
                m_objSys_Humidity.hum.Humidity_Below_heat = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Humidity_struct.Humidity_Below_heat"), 1))
                ' This row is grouped with the humidity settings, but it writes to a field of
                ' m_objSys_CO2 rather than a nested struct. Its row name ends in BelowHeat,
                ' matching Humidity_Below_heat just above.
                m_objSys_CO2.m_intCO2Treatment = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_CO2Level_Struct.CO2TreatmentBelowHeat"), 1))

                'SYS_MinMaxLevel
                m_objSys_SoftMinMaxLevel.soft.Soft_Diff = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_MinMaxLevel_Struct.Soft_Diff")))
                ' Temp_Choice comes from the display grid, like Min_Heater. Its index must be
                ' valid for both dg_table and dg_display.
                m_objSys_SoftMinMaxLevel.soft.Temp_Choice = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_MinMaxLevel_Struct.Temp_Choice"), 1))

                'SYS_STATIC_PRESSURE
                m_objSys_StaticPressure.m_structSysPressure.Wind_Gust = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Wind_Gust"))
                m_objSys_StaticPressure.m_structSysPressure.Tunnel_press = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.Tunnel_press"), 1))
                m_objSys_StaticPressure.m_structSysPressure.TransitionTunnel = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.TransitionTunnel"), 1))
                m_objSys_StaticPressure.m_structSysPressure.SideVent = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.SideVent"), 1))
                m_objSys_StaticPressure.m_structSysPressure.Pressure_Low_Temp = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Pressure_Low_Temp")))
                m_objSys_StaticPressure.m_structSysPressure.Pressure_Hi_Temp = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Pressure_Hi_Temp")))
                ' CShort fields accept -32768 to 32767. For example, a delay of 40000 raises an
                ' OverflowException here, and the static-pressure bytes above keep their new
                ' values.
                m_objSys_StaticPressure.m_structSysPressure.PressEmergencyDelay = CShort(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.PressEmergencyDelay"))
                m_objSys_StaticPressure.m_structSysPressure.EmergecyOpen = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.EmergecyOpen"))
                m_objSys_StaticPressure.m_structSysPressure.Min_Level_Low_Press = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Min_Level_Low_Press"))
                m_objSys_StaticPressure.m_structSysPressure.Tunnel_Low_Press = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Tunnel_Low_Press"))
                m_objSys_StaticPressure.m_structSysPressure.Press_Produce_Time = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Press_Produce_Time"))
                m_objSys_StaticPressure.m_structSysPressure.AtticAdvanceOpen = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.AtticAdvanceOpen"))

                'SYS_VENTILATION_LEVELS
                m_objSys_VentilationLevels.SysVentLevels.Max_levels = CByte(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Max_levels"))
                m_objSys_VentilationLevels.SysVentLevels.First_Tunnel_Level = CByte(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.First_Tunnel_Level"))
                m_objSys_VentilationLevels.SysVentLevels.Max_Fan_To_Tunnel = CByte(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Max_Fan_To_Tunnel"))
                ' Both tunnel-exit settings, the inside difference and the outside temperature, go
                ' through DiffToTransmit, not TempToTransmit.
                m_objSys_VentilationLevels.SysVentLevels.Diff_To_Exit_Tunnel = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Diff_To_Exit_Tunnel")))
                m_objSys_VentilationLevels.SysVentLevels.T_Out_To_Exit_Tunnel = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.T_Out_To_Exit_Tunnel")))
                m_objSys_VentilationLevels.SysVentLevels.High_Level_Delay = CShort(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.High_Level_Delay"))
                m_objSys_VentilationLevels.SysVentLevels.Low_Level_Delay = CShort(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Low_Level_Delay"))
                m_objSys_VentilationLevels.SysVentLevels.Cycle_Time_Sec = CShort(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Cycle_Time_Sec"))
                m_objSys_VentilationLevels.SysVentLevels.Tunnel_Exit_Delay = CShort(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Tunnel_Exit_Delay"))

                'SYS_CURTAINS_SETUP
                m_objSys_VentAndCurtainLevels.m_structSysCurtain.Curtain_Step = CByte(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Curtain_Step"))
                m_objSys_VentAndCurtainLevels.m_structSysCurtain.TR_Curt_Stop_Fan = CShort(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan"))
                m_objSys_VentAndCurtainLevels.m_structSysCurtain.Inlet2_Day = CShort(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Inlet2_Day"))
                m_objSys_VentAndCurtainLevels.m_structSysCurtain.Inlet2_Level = CByte(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Inlet2_Level"))
                m_objSys_VentAndCurtainLevels.m_structSysCurtain.Power_Up_Calib = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Power_Up_Calib"), 1))
                ' AtticMinTemp and MaxTempForAttic are the only values in this method passed
                ' through TempToTransmit. Every other Single temperature setting here uses
                ' DiffToTransmit.
                m_objSys_VentAndCurtainLevels.m_structSysCurtain.AtticMinTemp = TempToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.AtticMinTemp")))
                m_objSys_VentAndCurtainLevels.m_structSysCurtain.Attic_To_Level = CShort(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Level"))
                m_objSys_VentAndCurtainLevels.m_structSysCurtain.MaxTempForAttic = TempToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.MaxTempForAttic")))
                m_objSys_VentAndCurtainLevels.m_structSysCurtain.Inlet2_Calib = CByte(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Inlet2_Calib"))
                ' The grid row names Attic_From_Time and Attic_To_Time differ from the field names
                ' AtticFromTime and AtticToTime. Renaming either side means checking the string
                ' here. The cell is read as text with CStr and handed to FromTimeToNum.
                m_objSys_VentAndCurtainLevels.m_structSysCurtain.AtticFromTime = FromTimeToNum(CStr(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_From_Time")))
                m_objSys_VentAndCurtainLevels.m_structSysCurtain.AtticToTime = FromTimeToNum(CStr(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Time")))

                'Sys_CoolPad_Struct
                m_objSys_CoolPad.cool_pad.Cool_Temp_Hyst = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Temp_Hyst")))
                ' The humidity hysteresis is stored as a raw Single with no transmit conversion,
                ' while the temperature hysteresis on the line above is converted. The same split
                ' appears for the foggers.
                m_objSys_CoolPad.cool_pad.Cool_Hum_Hyst = CSng(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Hum_Hyst"))
                ' The flush time is read as text and stored through FromTimeToNum, as the attic
                ' times are. The flush duration below is a plain byte.
                m_objSys_CoolPad.cool_pad.Cool_Flush_Time = FromTimeToNum(CStr(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Flush_Time")))
                m_objSys_CoolPad.cool_pad.Cool_Flush_Duration = CByte(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Flush_Duration"))
                m_objSys_CoolPad.cool_pad.Cool_Min_Level = CByte(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Min_Level"))
                m_objSys_CoolPad.cool_pad.Cool_PadDiff = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_PadDiff")))

                'Sys_Foggers_Struct
                m_objSys_Foggers.foggers.Foog_Temp_Hyst = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.Foog_Temp_Hyst")))
                m_objSys_Foggers.foggers.Foog_Hum_Hyst = CSng(GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.Foog_Hum_Hyst"))
                m_objSys_Foggers.foggers.FoggMinLevel = CByte(GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.FoggMinLevel"))
                ' FoggMinLevel and FoggMaxLevel are stored independently. Nothing here compares
                ' them.
                m_objSys_Foggers.foggers.FoggMaxLevel = CByte(GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.FoggMaxLevel"))

                'Sys_Lights_Struct
                m_objSys_Light.m_structSysLight.Sunrise = CByte(GetValueFromGridByName(dg_table, "Sys_Light_Struct.Sunrise"))
                m_objSys_Light.m_structSysLight.Sunset = CByte(GetValueFromGridByName(dg_table, "Sys_Light_Struct.Sunset"))
                ' SpikeDay, SpikeCycle and SpikeTime are 16-bit fields, while SpikeAdd, Sunrise
                ' and Sunset are bytes. A value valid for one group can overflow the other.
                m_objSys_Light.m_structSysLight.SpikeDay = CShort(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeDay"))
                m_objSys_Light.m_structSysLight.SpikeCycle = CShort(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeCycle"))
                m_objSys_Light.m_structSysLight.SpikeTime = CShort(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeTime"))
                m_objSys_Light.m_structSysLight.SpikeAdd = CByte(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeAdd"))
                ' Signal and Sensor come from the display grid by row index, while SignalBefore
                ' and SignalDuring come from the table by name.
                m_objSys_Light.m_structSysLight.Signal = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Light_Struct.Signal"), 1))
                m_objSys_Light.m_structSysLight.SignalBefore = CShort(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SignalBefore"))
                m_objSys_Light.m_structSysLight.SignalDuring = CShort(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SignalDuring"))
                m_objSys_Light.m_structSysLight.Sensor = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Light_Struct.Sensor"), 1))

                'Sys_WaterAndFeed_Struct
                m_objSys_WaterAndFeed.m_structWaterAndFeed.FeedCycle = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_WaterAndFeed_Struct.FeedCycle"), 1))

                ' The bin quantities are indexed by FeedInvBin and converted with
                ' WeightToTransmit, one grid row per bin; a house has only as many bins as silos.
                m_objFeedQuantityUpdate.Quantity(FeedInvBin.FeedBin1) = WeightToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_FeedInv_Struct.Total_Feed_In_Bin1")))
                m_objFeedQuantityUpdate.Quantity(FeedInvBin.FeedBin2) = WeightToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_FeedInv_Struct.Total_Feed_In_Bin2")))
                ' Bins 1 and 2 are always read. With m_intNumberOfSilos = 3, bin 3 is read and bin
                ' 4 is skipped, and its row is never looked up. Bin 4 then keeps whatever value it
                ' held before, and a missing bin-4 row cannot throw.
                If m_intNumberOfSilos > 2 Then m_objFeedQuantityUpdate.Quantity(FeedInvBin.FeedBin3) = WeightToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_FeedInv_Struct.Total_Feed_In_Bin3")))
                If m_intNumberOfSilos > 3 Then m_objFeedQuantityUpdate.Quantity(FeedInvBin.FeedBin4) = WeightToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_FeedInv_Struct.Total_Feed_In_Bin4")))
                ' The byte is converted to ActiveFeedBin with CType. A VB enum cast does not check
                ' for a named member, so any value from 0 to 255 is stored as it is.
                m_objActiveSilo.ActiveFeedBin = CType(CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_FeedInv_Struct.Active_Silo"), 1)), ActiveFeedBin)

                'Sys_EMERGENCY_SET
                m_objSys_EmergencySet.emerg.Back_High_Diff = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Back_High_Diff")))
                m_objSys_EmergencySet.emerg.Backup_Low_Diff = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Backup_Low_Diff")))
                ' The day-1 and day-50 on and off values are separate 16-bit fields, each read by
                ' its own row name.
                m_objSys_EmergencySet.emerg.MV_Day_1_On = CShort(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_1_On"))
                m_objSys_EmergencySet.emerg.MV_Day_1_Off = CShort(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_1_Off"))
                m_objSys_EmergencySet.emerg.MV_Day_50_On = CShort(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_50_On"))
                m_objSys_EmergencySet.emerg.MV_Day_50_Off = CShort(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_50_Off"))
                ' Fans_Delay is a byte, unlike the 16-bit day values above it.
                m_objSys_EmergencySet.emerg.Fans_Delay = CByte(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Fans_Delay"))

                'Sys_Alarm_Setting_Struct
                m_objSys_Alarm_Setting.AlarmMode = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Alarm_Setting_Struct.Advanced"), 1))


            End With

        Catch ex As Exception
            ' m_intControllerID is cast with CByte inside the Catch, so it must be from 0 to 255
            ' for the log call to run. An empty string is passed for the first two arguments and 0
            ' for the last.
            WriteErrorToFile("", "", CByte(m_intControllerID), m_intTableCommandID, ex.ToString, 0)
            ' A bare Throw rethrows the same exception with its original stack trace. The caller
            ' sees where the conversion failed, not this line.
            Throw
        End Try
    End Sub

End Class
