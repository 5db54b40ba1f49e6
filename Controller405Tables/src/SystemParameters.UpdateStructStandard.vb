' Copies operator-edited values from a settings grid back into the system-parameter structures
' inherited from the base controller model, overriding the base class's version of this update for
' the standard setup. Each target field is found by a "Struct.Field" row name. Numeric entries
' come through GetValueFromGridByName. Choice entries come from column 1 of the display grid, at
' the row that GetRowNumFromGridByName returns for that name. Temperatures, differentials, weights
' and clock times pass through TempToTransmit, DiffToTransmit, WeightToTransmit or FromTimeToNum
' before being stored. Other values are narrowed to Byte, Short or Single, and Option Strict Off
' lets those implicit narrowings compile.
Option Strict Off
Option Explicit On
Imports Ralsator
Imports DalnoMex


''' <summary>
''' System Parameters.
''' </summary>
Partial Public Class SystemParameters
    Inherits Controller_403_Tables.SystemParameters
#Region "Set And Update"

#Region "Update Struct"
    ''' <summary>
    ''' dg_table supplies the row names and stored values, and dg_display supplies the shown cells
    ''' for selection rows. Each assignment stands alone except the curtain bitmask. A conversion
    ''' that fails stops the method with an exception, and the fields assigned before it keep their
    ''' new values. Examples are a non-numeric cell, or a value outside 0–255 passed to CByte.
    ''' </summary>
    Public Overrides Sub UpdateStructStandard(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As datagridDisplay)
        Dim i As Integer = 0
        With dg_table
            ' The cell is parsed as Single first, so a decimal entry keeps its fraction until
            ' DiffToTransmit converts it for storage.
            m_objSys_Temp_Curve.SysTempCurve.Offset = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Offset", 0, 0, Nothing)))
            m_objSys_Temp_Curve.SysTempCurve.Reminder = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Reminder", 0, 0, Nothing)))
            m_objSys_StaticPressure.m_structSysPressure.Wind_Gust = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Wind_Gust", 0, 0, Nothing))
            ' Selection rows are read from dg_display column 1 rather than through
            ' GetValueFromGridByName, so the value shown there must already be numeric for CByte
            ' to accept it.
            m_objSys_StaticPressure.m_structSysPressure.Tunnel_press = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.Tunnel_press"), 1))
            m_objSys_StaticPressure.m_structSysPressure.TransitionTunnel = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.TransitionTunnel"), 1))
            m_objSys_StaticPressure.m_structSysPressure.SideVent = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.SideVent"), 1))
            ' This delay is stored as a Short, unlike the Byte fields around it, so it can hold
            ' values above 255.
            m_objSys_StaticPressure.m_structSysPressure.PressEmergencyDelay = CShort(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.PressEmergencyDelay", 0, 0, Nothing))
            m_objSys_StaticPressure.m_structSysPressure.EmergecyOpen = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.EmergecyOpen", 0, 0, Nothing))
            m_objSys_StaticPressure.m_structSysPressure.STD_MinTunLevel = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.STD_MinTunLevel", 0, 0, Nothing))
            m_objSys_StaticPressure.m_structSysPressure.TR_Start_Fan = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.TR_Start_Fan", 0, 0, Nothing))
            m_objSys_StaticPressure.m_structSysPressure.Motor = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.Motor"), 1))
            m_objSys_StaticPressure.m_structSysPressure.Press_Produce_Time = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Press_Produce_Time", 0, 0, Nothing))
            m_objSys_StaticPressure.m_structSysPressure.SecondPressureFan = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.SecondPressureFan"), 1))
            ' Curtain is built as a bit mask: Curtain1 is bit 0, Curtain2 bit 1, Curtain3 bit 2,
            ' Curtain4 bit 3 and Tunnel bit 4. For example, Curtain1=1, Curtain3=1 and Tunnel=1
            ' give 1+4+16 = 21. The sum is only a clean mask when every flag is 0 or 1.
            m_objSys_MinimumVentTimer.min_vent.Curtain = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_MinVent_Struct.Curtain1"), 1))
            ' Byte times the Integer literal yields an Integer, which Option Strict Off converts
            ' back implicitly when it is added into Curtain.
            m_objSys_MinimumVentTimer.min_vent.Curtain += CType(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_MinVent_Struct.Curtain2"), 1), Byte) * 2
            m_objSys_MinimumVentTimer.min_vent.Curtain += CType(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_MinVent_Struct.Curtain3"), 1), Byte) * 4
            m_objSys_MinimumVentTimer.min_vent.Curtain += CType(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_MinVent_Struct.Curtain4"), 1), Byte) * 8
            m_objSys_MinimumVentTimer.min_vent.Curtain += CType(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_MinVent_Struct.Tunnel"), 1), Byte) * 16
            m_objSys_Temp_Curve.SysTempCurve.Min_Tun_Fan_On = CByte(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Min_Tun_Fan_On", 0, 0, Nothing))
            m_objSys_VentilationLevels.SysVentLevels.Tunnel_Exit_Delay = CShort(GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Tunnel_Exit_Delay", 0, 0, Nothing))
            m_objSys_Temp_Curve.SysTempCurve.Non_Brood_diff = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Non_Brood_diff", 0, 0, Nothing)))
            m_objSys_StirFan.stir_fan.Stir_Dev = CShort(GetValueFromGridByName(dg_table, "Sys_StirFan_Struct.Stir_Dev", 0, 0, Nothing))
            m_objSys_StirFan.stir_fan.stir_Duration = CShort(GetValueFromGridByName(dg_table, "Sys_StirFan_Struct.stir_Duration", 0, 0, Nothing))
            m_objSys_StirFan.stir_fan.StirFlag = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StirFan_Struct.StirFlag"), 1))
            ' The row read here carries the "_ForStandard" suffix, yet it is stored in the same
            ' High_Rad_Diff field.
            m_objSys_RadiantHeaters.rad.High_Rad_Diff = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.High_Rad_Diff_ForStandard", 0, 0, Nothing)))
            m_objSys_RadiantHeaters.rad.Ignition_Rad_Time = CByte(GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.Ignition_Rad_Time", 0, 0, Nothing))
            m_objSys_CoolPad.cool_pad.Cool_Temp_Hyst = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Temp_Hyst", 0, 0, Nothing)))
            ' Unlike the temperature hysteresis above, the humidity hysteresis is stored as the
            ' raw Single with no transmit conversion.
            m_objSys_CoolPad.cool_pad.Cool_Hum_Hyst = CSng(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Hum_Hyst", 0, 0, Nothing))
            ' The cell is taken as text and FromTimeToNum turns the time string into the numeric
            ' form the structure holds.
            m_objSys_CoolPad.cool_pad.Cool_Flush_Time = FromTimeToNum(CStr(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Flush_Time", 0, 0, Nothing)))
            m_objSys_CoolPad.cool_pad.Cool_Flush_Duration = CByte(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Flush_Duration", 0, 0, Nothing))
            m_objSys_CoolPad.cool_pad.Cool_PadDiff = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_PadDiff", 0, 0, Nothing)))
            m_objSys_VentAndCurtainLevels.m_structSysCurtain.Step_Size = CByte(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Step_Size", 0, 0, Nothing))
            m_objSys_VentAndCurtainLevels.m_structSysCurtain.Curtain_Step = CByte(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Curtain_Step", 0, 0, Nothing))
            m_objSys_VentAndCurtainLevels.m_structSysCurtain.Stage_Delay = CByte(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Stage_Delay", 0, 0, Nothing))
            m_objSys_VentAndCurtainLevels.m_structSysCurtain.TR_Curt_Stop_Fan = CShort(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan", 0, 0, Nothing))
            m_objSys_VentAndCurtainLevels.m_structSysCurtain.Curt_Stop_Fan = CShort(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Curt_Stop_Fan", 0, 0, Nothing))
            ' This lookup passes two extra arguments to GetRowNumFromGridByName, unlike the other
            ' selection rows. The same call shape is used again for Attic_Stop_Fan.
            m_objSys_VentAndCurtainLevels.m_structSysCurtain.CurtRelayLock = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.CurtRelayLock", 0, Nothing), 1))
            ' Absolute temperatures such as this one go through TempToTransmit, while hysteresis
            ' and offset values go through DiffToTransmit.
            m_objSys_VentAndCurtainLevels.m_structSysCurtain.AtticMinTemp = TempToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.AtticMinTemp", 0, 0, Nothing)))
            ' The from and to times are each converted separately by FromTimeToNum. Their row
            ' names use "Attic_From_Time" and "Attic_To_Time", while the fields are AtticFromTime
            ' and AtticToTime.
            m_objSys_VentAndCurtainLevels.m_structSysCurtain.AtticFromTime = FromTimeToNum(CStr(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_From_Time", 0, 0, Nothing)))
            m_objSys_VentAndCurtainLevels.m_structSysCurtain.AtticToTime = FromTimeToNum(CStr(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Time", 0, 0, Nothing)))
            m_objSys_VentAndCurtainLevels.m_structSysCurtain.Attic_Stop_Fan = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_Stop_Fan", 0, Nothing), 1))
            m_objSys_VentAndCurtainLevels.m_structSysCurtain.MaxTempForAttic = TempToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.MaxTempForAttic", 0, 0, Nothing)))
            ' Sunrise and Sunset are narrowed to Byte directly, with no time conversion.
            m_objSys_Light.m_structSysLight.Sunrise = CByte(GetValueFromGridByName(dg_table, "Sys_Light_Struct.Sunrise", 0, 0, Nothing))
            m_objSys_Light.m_structSysLight.Sunset = CByte(GetValueFromGridByName(dg_table, "Sys_Light_Struct.Sunset", 0, 0, Nothing))
            m_objSys_Light.m_structSysLight.SpikeDay = CShort(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeDay", 0, 0, Nothing))
            m_objSys_Light.m_structSysLight.SpikeCycle = CShort(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeCycle", 0, 0, Nothing))
            m_objSys_Light.m_structSysLight.SpikeTime = CShort(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeTime", 0, 0, Nothing))
            m_objSys_Light.m_structSysLight.SpikeAdd = CByte(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeAdd", 0, 0, Nothing))
            m_objSys_Light.m_structSysLight.Signal = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Light_Struct.Signal"), 1))
            m_objSys_Light.m_structSysLight.SignalBefore = CShort(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SignalBefore", 0, 0, Nothing))
            m_objSys_Light.m_structSysLight.SignalDuring = CShort(GetValueFromGridByName(dg_table, "Sys_Light_Struct.SignalDuring", 0, 0, Nothing))
            m_objSys_Light.m_structSysLight.Sensor = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Light_Struct.Sensor"), 1))
            m_objSys_WaterAndFeed.m_structWaterAndFeed.FeedCycle = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_WaterAndFeed_Struct.FeedCycle"), 1))
            ' Bins 1 and 2 are always written. Bin 3 is written only when m_intNumberOfSilos > 2,
            ' and bin 4 only when it is > 3. With three silos, Quantity(0) through Quantity(2) are
            ' updated and Quantity(3) keeps whatever it held before.
            m_objFeedQuantityUpdate.Quantity(0) = WeightToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_FeedInv_Struct.Total_Feed_In_Bin1", 0, 0, Nothing)))
            ' CType(..., Single) here behaves the same as the CSng used for bin 1.
            m_objFeedQuantityUpdate.Quantity(1) = WeightToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_FeedInv_Struct.Total_Feed_In_Bin2", 0, 0, Nothing), Single))
            If m_intNumberOfSilos > 2 Then m_objFeedQuantityUpdate.Quantity(2) = WeightToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_FeedInv_Struct.Total_Feed_In_Bin3", 0, 0, Nothing), Single))
            If m_intNumberOfSilos > 3 Then m_objFeedQuantityUpdate.Quantity(3) = WeightToTransmit(CType(GetValueFromGridByName(dg_table, "Sys_FeedInv_Struct.Total_Feed_In_Bin4", 0, 0, Nothing), Single))
            ' The displayed value is narrowed to Byte and then cast to the ActiveFeedBin enum. An
            ' enum cast does not check that the number matches a defined member.
            m_objActiveSilo.ActiveFeedBin = CType(CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_FeedInv_Struct.Active_Silo"), 1)), DalnoMex.ActiveFeedBin)
            ' Both backup thresholds are differentials, so each passes through DiffToTransmit.
            m_objSys_EmergencySet.emerg.Back_High_Diff = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Back_High_Diff", 0, 0, Nothing)))
            m_objSys_EmergencySet.emerg.Backup_Low_Diff = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Backup_Low_Diff", 0, 0, Nothing)))
            ' The minimum-vent on/off values for day 1 and day 50 are stored as plain Shorts with
            ' no unit conversion.
            m_objSys_EmergencySet.emerg.MV_Day_1_On = CShort(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_1_On", 0, 0, Nothing))
            m_objSys_EmergencySet.emerg.MV_Day_1_Off = CShort(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_1_Off", 0, 0, Nothing))
            m_objSys_EmergencySet.emerg.MV_Day_50_On = CShort(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_50_On", 0, 0, Nothing))
            m_objSys_EmergencySet.emerg.MV_Day_50_Off = CShort(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_50_Off", 0, 0, Nothing))
            m_objSys_EmergencySet.emerg.Fans_Delay = CByte(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Fans_Delay", 0, 0, Nothing))
            ' AlarmMode is taken from the row named "Advanced", so the selection shown there
            ' becomes the stored mode byte.
            m_objSys_Alarm_Setting.AlarmMode = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Alarm_Setting_Struct.Advanced"), 1))
            ' The fogger band is stored as a raw Single, with no transmit conversion.
            m_objSys_STDFoggers.m_floatBand = CSng(GetValueFromGridByName(dg_table, "Sys_STDFoggers_struct.m_floatBand", 0, 0, Nothing))
            ' MV_Off is a differential and is converted, while MV_Day on the next line is stored
            ' directly as a Byte.
            m_objSys_STDVar_Speed.m_objSetVarSpeedFan.MV_Off = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "Sys_SpeedFan_struct.MV_Off", 0, 0, Nothing)))
            m_objSys_STDVar_Speed.m_objSetVarSpeedFan.MV_Day = CByte(GetValueFromGridByName(dg_table, "Sys_SpeedFan_struct.MV_Day", 0, 0, Nothing))
        End With
    End Sub
#End Region

#End Region

End Class
