' Copies system parameters from two grids into the m_objSystemParameters structure and the
' m_objFeedQuantityUpdate array. Most values are read from the table grid by row name.
' Selection-style fields are read from the display grid's Current_Value column, at the row number
' that the table grid returns for the same name, so both grids must keep the same row order.
' Difference, temperature, weight and time values pass through their transmit converters before
' they are stored, and some fields are written only for higher Table_Version values. Option Strict
' Off lets the assignments that have no explicit cast convert at run time.
Option Strict Off
Option Explicit On

Imports System.Math
Imports DalnoMex.Utilities

Partial Public Class SystemParameters
    Inherits SolnoLio.cPlatinumTable

#Region "All Declerations"

#End Region

#Region "Tables and versions"

#End Region

#Region "Tables Structures"
#End Region

#Region "Update Structure declerations"
    ''' <summary>
    ''' Fields are filled group by group, and each one is looked up by its exact row name. Fields
    ''' not assigned here, including the version-gated ones when the table is older, keep the value
    ''' the structure already held.
    ''' </summary>
    Private Sub UpdateStructVer7S(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        Dim i As Integer = 0


        'TempCurve
        m_objSystemParameters.Temp_Curve.Offset = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Offset"))
        m_objSystemParameters.Temp_Curve.Reminder = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Reminder"))
        'StaticPressure
        m_objSystemParameters.Pressure.Wind_Gust = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Wind_Gust"))
        ' Tunnel_press, TransitionTunnel, SideVent and Motor are taken from the display grid's
        ' Current_Value column, not from the table value. CByte throws OverflowException for
        ' values outside 0 to 255.
        m_objSystemParameters.Pressure.Tunnel_press = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.Tunnel_press"), eDataGridDisplayIndices.Current_Value))
        m_objSystemParameters.Pressure.TransitionTunnel = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.TransitionTunnel"), eDataGridDisplayIndices.Current_Value))
        m_objSystemParameters.Pressure.SideVent = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.SideVent"), eDataGridDisplayIndices.Current_Value))
        ' PressEmergencyDelay is cast to Short rather than Byte, so it can hold values above 255.
        m_objSystemParameters.Pressure.PressEmergencyDelay = CShort(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.PressEmergencyDelay"))
        m_objSystemParameters.Pressure.EmergecyOpen = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.EmergecyOpen"))
        m_objSystemParameters.Pressure.STD_MinTunLevel = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.STD_MinTunLevel"))
        m_objSystemParameters.Pressure.TR_Start_Fan = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.TR_Start_Fan"))
        m_objSystemParameters.Pressure.Motor = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.Motor"), eDataGridDisplayIndices.Current_Value))
        m_objSystemParameters.Pressure.Press_Produce_Time = CByte(GetValueFromGridByName(dg_table, "Sys_StaticPressure_Struct.Press_Produce_Time"))
        ' SecondPressureFan is read only from table version 11 onward. On older tables this field
        ' is left untouched.
        If (Table_Version >= 11) Then
            m_objSystemParameters.Pressure.SecondPressureFan = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StaticPressure_Struct.SecondPressureFan"), eDataGridDisplayIndices.Current_Value))
        End If

        'MinVent
        m_objSystemParameters.Min_Vent.Curtain = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_MinVent_Struct.Curtain1"), eDataGridDisplayIndices.Current_Value)
        ' Curtain becomes a bit mask by adding each flag times its bit weight: Curtain1 is 1,
        ' Curtain2 is 2, Curtain3 is 4, Curtain4 is 8 and Tunnel is 16. With Curtain1, Curtain3
        ' and Tunnel set to 1, the result is 1 + 4 + 16 = 21. Each flag must be 0 or 1, or its
        ' weight spills into a neighbouring bit.
        m_objSystemParameters.Min_Vent.Curtain = m_objSystemParameters.Min_Vent.Curtain + CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_MinVent_Struct.Curtain2"), eDataGridDisplayIndices.Current_Value)) * 2
        m_objSystemParameters.Min_Vent.Curtain = m_objSystemParameters.Min_Vent.Curtain + CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_MinVent_Struct.Curtain3"), eDataGridDisplayIndices.Current_Value)) * 4
        m_objSystemParameters.Min_Vent.Curtain = m_objSystemParameters.Min_Vent.Curtain + CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_MinVent_Struct.Curtain4"), eDataGridDisplayIndices.Current_Value)) * 8
        m_objSystemParameters.Min_Vent.Curtain = m_objSystemParameters.Min_Vent.Curtain + CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_MinVent_Struct.Tunnel"), eDataGridDisplayIndices.Current_Value)) * 16
        'TempCurve
        m_objSystemParameters.Temp_Curve.Min_Tun_Fan_On = GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Min_Tun_Fan_On")
        'Vent levels
        m_objSystemParameters.Vent_Level.Tunnel_Exit_Delay = GetValueFromGridByName(dg_table, "Sys_VentLevels_Struct.Tunnel_Exit_Delay")

        'tempcurve
        m_objSystemParameters.Temp_Curve.Non_Brood_diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_TempCurve_Struct.Non_Brood_diff"))
        'Stir
        m_objSystemParameters.Stir_Fan.Stir_Dev = GetValueFromGridByName(dg_table, "Sys_StirFan_Struct.Stir_Dev")
        m_objSystemParameters.Stir_Fan.stir_Duration = GetValueFromGridByName(dg_table, "Sys_StirFan_Struct.stir_Duration")

        ' StirFlag is read from the display grid with no explicit cast and relies on run-time
        ' conversion. ActiveSilo and AlarmMode below work the same way.
        m_objSystemParameters.Stir_Fan.StirFlag = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_StirFan_Struct.StirFlag"), eDataGridDisplayIndices.Current_Value)
        'RadiantHeaters
        m_objSystemParameters.Rad_Heat.High_Rad_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.Rad_Diff"))
        m_objSystemParameters.Rad_Heat.Ignition_Rad_Time = GetValueFromGridByName(dg_table, "Sys_RadiantHeaters_Struct.Ignition_Rad_Time")

        'CoolPads
        m_objSystemParameters.Cool_Pad.Cool_Temp_Hyst = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Temp_Hyst"))
        ' Cool_Hum_Hyst is stored as read, while the temperature hysteresis above goes through
        ' DiffToTransmit.
        m_objSystemParameters.Cool_Pad.Cool_Hum_Hyst = GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Hum_Hyst")
        ' Cool_Flush_Time is converted with FromTimeToNum, while Cool_Flush_Duration on the next
        ' line is stored unconverted.
        m_objSystemParameters.Cool_Pad.Cool_Flush_Time = FromTimeToNum(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Flush_Time"))
        m_objSystemParameters.Cool_Pad.Cool_Flush_Duration = GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_Flush_Duration")
        m_objSystemParameters.Cool_Pad.Cool_PadDiff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_CoolPad_Struct.Cool_PadDiff"))

        'Curtains
        m_objSystemParameters.Curtains.Step_Size = CByte(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Step_Size"))
        m_objSystemParameters.Curtains.Curtain_Step = CByte(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Curtain_Step"))
        m_objSystemParameters.Curtains.Stage_Delay = CByte(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Stage_Delay"))
        ' The two stop-fan values are cast to Short, while the step and delay values above are
        ' cast to Byte.
        m_objSystemParameters.Curtains.TR_Curt_Stop_Fan = CShort(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan"))
        m_objSystemParameters.Curtains.Curt_Stop_Fan = CShort(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Curt_Stop_Fan"))
        m_objSystemParameters.Curtains.CurtRelayLock = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.CurtRelayLock"), eDataGridDisplayIndices.Current_Value))
        ' The attic fields are read only from table version 8 onward. TemperatureToDisableAttic is
        ' the only value in this method converted with TempToTransmit.
        If (Table_Version >= 8) Then
            m_objSystemParameters.Curtains.Attic_To_Day = CShort(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_To_Day"))
            m_objSystemParameters.Curtains.Attic_Stop_Fan = CByte(dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.Attic_Stop_Fan"), eDataGridDisplayIndices.Current_Value))
            m_objSystemParameters.Curtains.TemperatureToDisableAttic = TempToTransmit(GetValueFromGridByName(dg_table, "Sys_CurtainsSetup_Struct.TemperatureToDisableAttic"))
        End If


        ' Humidity_Hyst is stored exactly as the grid returns it, with no conversion.
        m_objSystemParameters.Humidity.Humidity_Hyst = GetValueFromGridByName(dg_table, "Sys_Humidity_struct.Humidity_Hyst")

        'Light
        m_objSystemParameters.Light.Sunrise = GetValueFromGridByName(dg_table, "Sys_Light_Struct.Sunrise")
        m_objSystemParameters.Light.Sunset = GetValueFromGridByName(dg_table, "Sys_Light_Struct.Sunset")
        ' The Increase_* fields read rows named Spike*, so this mapping must change if either set
        ' of names is renamed.
        m_objSystemParameters.Light.Increase_Day = GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeDay")
        m_objSystemParameters.Light.Increase_Cycle = GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeCycle")
        m_objSystemParameters.Light.Increase_Time = GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeTime")
        m_objSystemParameters.Light.Increase_Addition = GetValueFromGridByName(dg_table, "Sys_Light_Struct.SpikeAdd")


        'Feed Inventory
        m_objFeedQuantityUpdate(0) = WeightToTransmit(GetValueFromGridByName(dg_table, "Sys_FeedInv_Struct.Total_Feed_In_Bin1"))
        ' Both bin quantities are converted with WeightToTransmit and go into
        ' m_objFeedQuantityUpdate at indices 0 and 1, not into the parameter structure.
        m_objFeedQuantityUpdate(1) = WeightToTransmit(GetValueFromGridByName(dg_table, "Sys_FeedInv_Struct.Total_Feed_In_Bin2"))
        m_objSystemParameters.ActiveSilo = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_FeedInv_Struct.Active_Silo"), eDataGridDisplayIndices.Current_Value)

        'Emergency Setup
        m_objSystemParameters.Emergency.Back_High_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Back_High_Diff"))
        m_objSystemParameters.Emergency.Backup_Low_Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Backup_Low_Diff"))
        ' The minimum-ventilation on and off values for day 1 and day 50, and Fans_Delay, are
        ' stored without any conversion.
        m_objSystemParameters.Emergency.MV_Day_1_On = GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_1_On")
        m_objSystemParameters.Emergency.MV_Day_1_Off = GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_1_Off")
        m_objSystemParameters.Emergency.MV_Day_50_On = GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_50_On")
        m_objSystemParameters.Emergency.MV_Day_50_Off = GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.MV_Day_50_Off")
        m_objSystemParameters.Emergency.Fans_Delay = GetValueFromGridByName(dg_table, "Sys_EmergencySet_Struct.Fans_Delay")
        ' AlarmMode comes from the display grid's Current_Value at the row named
        ' Sys_Alarm_Setting_Struct.Advanced.
        m_objSystemParameters.AlarmMode = dg_display.Item(GetRowNumFromGridByName(dg_table, "Sys_Alarm_Setting_Struct.Advanced"), eDataGridDisplayIndices.Current_Value)


    End Sub

#End Region
End Class
