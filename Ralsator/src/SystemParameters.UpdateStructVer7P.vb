' Copies one full set of system settings from a parameter grid into the shared
' m_objSystemParameters object, and copies the two bin feed quantities into
' m_objFeedQuantityUpdate. Each setting is found by its struct-qualified name. Most values come
' from GetValueFromGridByName on dg_table, while choice-style settings are read from column 1 of
' dg_display at the row that GetRowNumFromGridByName finds in dg_table. Values pass through
' DiffToTransmit, TempToTransmit, WeightToTransmit, FromTimeToNum, CByte or CShort before being
' stored, or are stored as returned. Table_Version decides how the two pressure temperatures are
' converted and whether the attic time window is written at all.
Imports SolnoLio.cPlatinumTable
Imports Ralsator.Main_Module
Imports DalnoMex.Utilities

Partial Public Class SystemParameters
    Inherits SolnoLio.cPlatinumTable

#Region "Update Struct Version 7"
    ''' <summary>
    ''' Update Struct from grid P Version 7 and Conditional(version 10 and 11)
    ''' </summary>
    Private Sub UpdateStructVer7P(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        Dim Num As Integer = 0
        With dg_table
            ' Assignments run top to bottom with no rollback. If any lookup or conversion throws,
            ' the fields above it are already overwritten and the fields below keep their previous
            ' values.
            m_objSystemParameters.Temp_Curve.Offset = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Offset", 0))
            m_objSystemParameters.Temp_Curve.Reminder = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Reminder", 0))
            m_objSystemParameters.Temp_Curve.Target_Hyst = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Target_Hyst", 0))
            m_objSystemParameters.Temp_Curve.Heater_Hyst = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Heater_Hyst", 0))
            ' Unlike its neighbours, this value skips DiffToTransmit and is stored as the grid
            ' returns it, so it gets no difference scaling.
            m_objSystemParameters.Temp_Curve.Temp_Comp_Percent = (GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Temp_Comp_Percent", 0))
            m_objSystemParameters.Temp_Curve.Fast_Cool_respond = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Fast_Cool_respond", 0))
            ' The row index comes from dg_table but the value comes from dg_display, so this
            ' relies on both grids keeping the same row order. A mismatch would silently pick
            ' another setting's display text.
            m_objSystemParameters.Temp_Curve.Min_Heater = Dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_TempCurve_Struct.Min_Heater", 0), 1)
            m_objSystemParameters.Temp_Curve.Non_Brood_diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Non_Brood_diff", 0))

            ' The radiant heater differentials are converted like the temperature curve
            ' differentials, but the ignition time below is stored unconverted.
            m_objSystemParameters.Rad_Heat.Rad_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.Rad_Diff", 0))
            m_objSystemParameters.Rad_Heat.High_Rad_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.High_Rad_Diff", 0))
            m_objSystemParameters.Rad_Heat.Ignition_Rad_Time = (GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.Ignition_Rad_Time", 0))

            ' Humidity hysteresis is kept unconverted. The next line takes its choice value from
            ' the display grid rather than the table.
            m_objSystemParameters.Humidity.Humidity_Hyst = (GetValueFromGridByName(dg_table, "Sys_Humidity_struct.Humidity_Hyst", 0))
            m_objSystemParameters.Humidity.Humidity_Below_heat = Dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Humidity_struct.Humidity_Below_heat", 0), 1)
            m_objSystemParameters.Min_Max_Level.Soft_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_MinMaxLevel_Struct.Soft_Diff", 0))
            m_objSystemParameters.Min_Max_Level.Temp_Choice = Dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_MinMaxLevel_Struct.Temp_Choice", 0), 1)
            ' CByte accepts only 0 to 255 and rounds halves to even, so 2.5 becomes 2 and 3.5
            ' becomes 4. A value such as 256 or -1 raises OverflowException and stops the copy
            ' here.
            m_objSystemParameters.Pressure.Wind_Gust = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Wind_Gust", 0))
            m_objSystemParameters.Pressure.Tunnel_press = CByte(Dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.Tunnel_press", 0), 1))
            m_objSystemParameters.Pressure.TransitionTunnel = CByte(Dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.TransitionTunnel", 0), 1))
            m_objSystemParameters.Pressure.SideVent = CByte(Dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.SideVent", 0), 1))
            ' Both branches fill the same two fields and differ only in the converter.
            ' Table_Version 10 or 11 uses DiffToTransmit, while Table_Version 9 or lower uses
            ' TempToTransmit.
            If Table_Version >= 10 Then
                m_objSystemParameters.Pressure.Pressure_Low_Temp = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Pressure_Low_Temp", 0))
                m_objSystemParameters.Pressure.Pressure_Hi_Temp = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Pressure_Hi_Temp", 0))
            Else
                m_objSystemParameters.Pressure.Pressure_Low_Temp = TempToTransmit(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Pressure_Low_Temp", 0))
                m_objSystemParameters.Pressure.Pressure_Hi_Temp = TempToTransmit(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Pressure_Hi_Temp", 0))
            End If
            ' CShort limits this delay to -32768 through 32767. Larger entries overflow instead of
            ' being clipped.
            m_objSystemParameters.Pressure.PressEmergencyDelay = CShort(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.PressEmergencyDelay", 0))
            m_objSystemParameters.Pressure.EmergecyOpen = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.EmergecyOpen", 0))
            m_objSystemParameters.Pressure.Min_Level_Low_Press = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Min_Level_Low_Press", 0))
            m_objSystemParameters.Pressure.Tunnel_Low_Press = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Tunnel_Low_Press", 0))
            m_objSystemParameters.Pressure.Press_Produce_Time = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Press_Produce_Time", 0))
            m_objSystemParameters.Pressure.AtticAdvanceOpen = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.AtticAdvanceOpen", 0))
            ' The vent level values are assigned without explicit conversion, so any narrowing
            ' happens implicitly at each field's declared type.
            m_objSystemParameters.Vent_Level.Max_levels = (GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Max_levels", 0))
            m_objSystemParameters.Vent_Level.First_Tunnel_Level = (GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.First_Tunnel_Level", 0))
            m_objSystemParameters.Vent_Level.Max_Fan_To_Tunnel = (GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Max_Fan_To_Tunnel", 0))
            ' Only the two tunnel exit thresholds in this group are converted as differences. The
            ' level counts and delays are stored as returned.
            m_objSystemParameters.Vent_Level.Diff_To_Exit_Tunnel = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Diff_To_Exit_Tunnel", 0))
            m_objSystemParameters.Vent_Level.T_Out_To_Exit_Tunnel = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.T_Out_To_Exit_Tunnel", 0))
            m_objSystemParameters.Vent_Level.High_Level_Delay = (GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.High_Level_Delay", 0))
            m_objSystemParameters.Vent_Level.Low_Level_Delay = (GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Low_Level_Delay", 0))
            m_objSystemParameters.Vent_Level.Cycle_Time_Sec = (GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Cycle_Time_Sec", 0))
            m_objSystemParameters.Vent_Level.Tunnel_Exit_Delay = (GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Tunnel_Exit_Delay", 0))
            m_objSystemParameters.Curtains.Curtain_Step = CByte(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Curtain_Step", 0))
            m_objSystemParameters.Curtains.TR_Curt_Stop_Fan = CShort(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan", 0))
            m_objSystemParameters.Curtains.Inlet2_Day = CShort(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Inlet2_Day", 0))
            m_objSystemParameters.Curtains.Inlet2_Level = CByte(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Inlet2_Level", 0))
            ' Calibration at power up is a choice setting, so its display text at column 1 is
            ' converted with CByte and must be numeric text within 0 to 255.
            m_objSystemParameters.Curtains.Power_Up_Calib = CByte(Dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Power_Up_Calib", 0), 1))
            m_objSystemParameters.Curtains.Attic_To_Day = CShort(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Day", 0))
            m_objSystemParameters.Curtains.Attic_To_Level = CShort(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Level", 0))
            ' This temperature always goes through TempToTransmit, whatever the table version,
            ' unlike the pressure temperatures above.
            m_objSystemParameters.Curtains.TemperatureToDisableAttic = TempToTransmit(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.TemperatureToDisableAttic", 0))
            m_objSystemParameters.Curtains.Inlet2_Calib = CByte(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Inlet2_Calib", 0))
            ' For tables below version 11, AtticFromTime and AtticToTime are not touched and keep
            ' whatever m_objSystemParameters already held. Their grid names use Attic_From_Time
            ' and Attic_To_Time, which differ from the field names.
            If Table_Version >= 11 Then
                m_objSystemParameters.Curtains.AtticFromTime = FromTimeToNum(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_From_Time", 0))
                m_objSystemParameters.Curtains.AtticToTime = FromTimeToNum(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Time", 0))
            End If

            m_objSystemParameters.Cool_Pad.Cool_Temp_Hyst = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Temp_Hyst", 0))
            m_objSystemParameters.Cool_Pad.Cool_Hum_Hyst = GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Hum_Hyst", 0)
            ' The flush time goes through FromTimeToNum, the same converter used for the attic
            ' window.
            m_objSystemParameters.Cool_Pad.Cool_Flush_Time = FromTimeToNum(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Flush_Time", 0))
            m_objSystemParameters.Cool_Pad.Cool_Flush_Duration = (GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Flush_Duration", 0))
            m_objSystemParameters.Cool_Pad.Cool_Min_Level = (GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Min_Level", 0))
            m_objSystemParameters.Cool_Pad.Cool_PadDiff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_PadDiff", 0))

            ' The fogger hystereses follow the cool pad pattern: the temperature value is
            ' converted as a difference and the humidity value is stored raw.
            m_objSystemParameters.Foggers.Foog_Temp_Hyst = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.Foog_Temp_Hyst", 0))
            m_objSystemParameters.Foggers.Foog_Hum_Hyst = GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.Foog_Hum_Hyst", 0)
            m_objSystemParameters.Foggers.FoggMinLevel = (GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.FoggMinLevel", 0))
            m_objSystemParameters.Foggers.FoggMaxLevel = (GetValueFromGridByName(dg_table, "Sys_Foggers_Struct.FoggMaxLevel", 0))

            m_objSystemParameters.Light.Sunrise = (GetValueFromGridByName(dg_table, "Sys_Light_Struct.Sunrise", 0))
            m_objSystemParameters.Light.Sunset = (GetValueFromGridByName(dg_table, "Sys_Light_Struct.Sunset", 0))
            ' The Increase_* fields are filled from grid rows named Spike*. Renaming either side
            ' must keep this pairing by hand.
            m_objSystemParameters.Light.Increase_Day = (GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeDay", 0))
            m_objSystemParameters.Light.Increase_Cycle = (GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeCycle", 0))
            m_objSystemParameters.Light.Increase_Time = (GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeTime", 0))
            m_objSystemParameters.Light.Increase_Addition = (GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeAdd", 0))

            ' The bin quantities go into elements 0 and 1 of m_objFeedQuantityUpdate rather than
            ' into m_objSystemParameters. Bin1 maps to index 0 and Bin2 to index 1, each passed
            ' through WeightToTransmit.
            m_objFeedQuantityUpdate(0) = WeightToTransmit(GetValueFromGridByName(dg_table, "Sys_FeedInv_Struct.Total_Feed_In_Bin1", 0))
            m_objFeedQuantityUpdate(1) = WeightToTransmit(GetValueFromGridByName(dg_table, "Sys_FeedInv_Struct.Total_Feed_In_Bin2", 0))
            ' The active silo is a choice setting, taken from the display grid column at the row
            ' of Active_Silo.
            m_objSystemParameters.ActiveSilo = Dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_FeedInv_Struct.Active_Silo", 0), 1)

            ' Both backup differentials are converted as differences. The MV day on/off values and
            ' the fan delay that follow are stored unconverted.
            m_objSystemParameters.Emergency.Back_High_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Back_High_Diff", 0))
            m_objSystemParameters.Emergency.Backup_Low_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Backup_Low_Diff", 0))
            m_objSystemParameters.Emergency.MV_Day_1_On = (GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_1_On", 0))
            m_objSystemParameters.Emergency.MV_Day_1_Off = (GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_1_Off", 0))
            m_objSystemParameters.Emergency.MV_Day_50_On = (GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_50_On", 0))
            m_objSystemParameters.Emergency.MV_Day_50_Off = (GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_50_Off", 0))
            m_objSystemParameters.Emergency.Fans_Delay = (GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Fans_Delay", 0))

            ' AlarmMode is filled from the grid row named Advanced in the alarm settings struct.
            ' Its display text is assigned with no explicit conversion.
            m_objSystemParameters.AlarmMode = Dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Alarm_Setting_Struct.Advanced", 0), 1)

        End With
    End Sub
#End Region
End Class
