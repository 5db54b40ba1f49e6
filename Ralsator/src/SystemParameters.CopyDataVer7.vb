' Moves the system parameter settings between the buffer conv_buf and the nested groups of
' m_objSystemParameters in one fixed sequence, with data_direction deciding which way each value
' goes. The groups run from temperature curve, radiant heat, ventilation levels, stir fan,
' pressure, cooling pad, foggers, humidity and min/max level, through curtains and light, to silo,
' emergency, alarm mode and minimum vent. Every step calls Utilities.ElementConverterA with the
' same buffer, direction and nBytes counter. So a buffer position stands for a field only through
' the order of these calls. Table_Version decides whether two pairs of slots are present.
Imports DalnoMex

Partial Public Class SystemParameters
    Inherits SolnoLio.cPlatinumTable

    ''' <summary>
    ''' One method serves both directions, so the field order only has to be kept in one place.
    ''' Inserting, removing or reordering a call changes which field each buffer position maps to,
    ''' and this must be done the same way for reading and writing.
    ''' </summary>
    Private Sub CopyDataVer7(ByVal data_direction As DataDirection)

        ' Stands in for buffer slots that have no matching field in m_objSystemParameters. When
        ' reading, the content of such a slot lands here and is dropped. One local is reused for
        ' every slot of this kind, so it holds no meaning between calls.
        Dim Dummy As Byte

        ' Starts at 1 and is handed unchanged to every call below. Any change to this starting
        ' value affects the whole sequence, not just the first field.
        Dim nBytes As Integer = 1

        ' Temperature curve group. The first ten slots alternate between real fields and one Dummy
        ' slot, and their order here is the order in the buffer.
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Temp_Curve.Min_Tun_Fan_On, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Temp_Curve.Min_Heater, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Temp_Curve.Temp_Comp_Percent, data_direction, nBytes)
        ' Unnamed slot between Temp_Comp_Percent and Offset. Keeping this call keeps Offset and
        ' every later field at their expected positions.
        Call Utilities.ElementConverterA(conv_buf, Dummy, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Temp_Curve.Offset, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Temp_Curve.Reminder, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Temp_Curve.Target_Hyst, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Temp_Curve.Heater_Hyst, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Temp_Curve.Fast_Cool_respond, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Temp_Curve.Non_Brood_diff, data_direction, nBytes)
        ' Radiant heat group, with its own Dummy slot between Ignition_Rad_Time and Rad_Diff.
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Rad_Heat.Ignition_Rad_Time, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, Dummy, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Rad_Heat.Rad_Diff, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Rad_Heat.High_Rad_Diff, data_direction, nBytes)
        ' Ventilation level group. The Dummy slot after Max_Fan_To_Tunnel keeps the delay and
        ' tunnel exit fields in place.
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Vent_Level.Max_levels, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Vent_Level.First_Tunnel_Level, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Vent_Level.Max_Fan_To_Tunnel, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, Dummy, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Vent_Level.High_Level_Delay, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Vent_Level.Low_Level_Delay, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Vent_Level.Cycle_Time_Sec, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Vent_Level.Tunnel_Exit_Delay, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Vent_Level.Diff_To_Exit_Tunnel, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Vent_Level.T_Out_To_Exit_Tunnel, data_direction, nBytes)
        ' Stir fan group. StirFlag is followed by a Dummy slot before Stir_Dev.
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Stir_Fan.StirFlag, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, Dummy, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Stir_Fan.Stir_Dev, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Stir_Fan.stir_Duration, data_direction, nBytes)
        ' Pressure group, the longest run of fields here, including the version-gated pair after
        ' AtticAdvanceOpen.
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Pressure.SideVent, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Pressure.Motor, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Pressure.TR_Start_Fan, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Pressure.STD_MinTunLevel, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Pressure.Wind_Gust, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Pressure.Tunnel_press, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Pressure.TransitionTunnel, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Pressure.EmergecyOpen, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Pressure.Min_Level_Low_Press, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Pressure.Tunnel_Low_Press, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Pressure.Press_Produce_Time, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Pressure.AtticAdvanceOpen, data_direction, nBytes)
        ' The slots for SecondPressureFan and the Dummy that follows it exist only in tables of
        ' version 11 or later. For a version 10 table neither call runs, so PressEmergencyDelay
        ' comes straight after AtticAdvanceOpen. For version 11 it comes two calls later. For
        ' older tables, SecondPressureFan is neither read nor written.
        If Me.Table_Version >= 11 Then
            Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Pressure.SecondPressureFan, data_direction, nBytes)
            Utilities.ElementConverterA(conv_buf, Dummy, data_direction, nBytes)
        End If
        ' Converted for every table version. Its position depends on the branch above.
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Pressure.PressEmergencyDelay, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Pressure.Pressure_Low_Temp, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Pressure.Pressure_Hi_Temp, data_direction, nBytes)
        ' Cooling pad, fogger and humidity groups follow with no Dummy slots between them.
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Cool_Pad.Cool_Flush_Duration, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Cool_Pad.Cool_Min_Level, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Cool_Pad.Cool_Flush_Time, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Cool_Pad.Cool_Temp_Hyst, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Cool_Pad.Cool_Hum_Hyst, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Cool_Pad.Cool_PadDiff, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Foggers.FoggMinLevel, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Foggers.FoggMaxLevel, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Foggers.Foog_Temp_Hyst, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Foggers.Foog_Hum_Hyst, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Humidity.Humidity_Hyst, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Humidity.Humidity_Below_heat, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Min_Max_Level.Temp_Choice, data_direction, nBytes)
        ' Unlike the Dummy local, this slot is stored in the Min_Max_Level object, so its value is
        ' kept after a read and sent back out on a write.
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Min_Max_Level.dum, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Min_Max_Level.Soft_Diff, data_direction, nBytes)
        ' Curtain group. It has one Dummy slot after Power_Up_Calib and a version-gated pair near
        ' its end.
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Curtains.Step_Size, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Curtains.Curtain_Step, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Curtains.Stage_Delay, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Curtains.CurtRelayLock, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Curtains.Attic_To_Level, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Curtains.Inlet2_Level, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Curtains.Inlet2_Calib, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Curtains.Attic_Stop_Fan, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Curtains.Power_Up_Calib, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, Dummy, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Curtains.Attic_To_Day, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Curtains.Inlet2_Day, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Curtains.TR_Curt_Stop_Fan, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Curtains.Curt_Stop_Fan, data_direction, nBytes)
        ' AtticFromTime and AtticToTime are converted only when Table_Version is 11 or more.
        ' Otherwise TemperatureToDisableAttic directly follows Curt_Stop_Fan, and the two time
        ' fields are left untouched in either direction.
        If Me.Table_Version >= 11 Then
            Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Curtains.AtticFromTime, data_direction, nBytes)
            Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Curtains.AtticToTime, data_direction, nBytes)
        End If
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Curtains.TemperatureToDisableAttic, data_direction, nBytes)
        ' Light group. Its Dummy slot sits between Increase_Addition and Increase_Day.
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Light.Sunrise, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Light.Sunset, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Light.Increase_Addition, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, Dummy, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Light.Increase_Day, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Light.Increase_Cycle, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Light.Increase_Time, data_direction, nBytes)
        ' ActiveSilo stands on its own, outside any group, and is followed by a Dummy slot.
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.ActiveSilo, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, Dummy, data_direction, nBytes)
        ' Emergency group. The Dummy slot after Fans_Delay separates it from the day 1 and day 50
        ' on/off pairs.
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Emergency.Fans_Delay, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, Dummy, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Emergency.MV_Day_1_On, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Emergency.MV_Day_1_Off, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Emergency.MV_Day_50_On, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Emergency.MV_Day_50_Off, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Emergency.Backup_Low_Diff, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Emergency.Back_High_Diff, data_direction, nBytes)
        ' AlarmMode and Min_Vent.Curtain close the sequence. Any field added after them extends
        ' the layout at the end, leaving earlier positions unchanged.
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.AlarmMode, data_direction, nBytes)
        Call Utilities.ElementConverterA(conv_buf, m_objSystemParameters.Min_Vent.Curtain, data_direction, nBytes)

    End Sub

End Class
