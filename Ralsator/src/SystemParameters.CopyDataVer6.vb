' Copies the system-parameter settings in m_objSystemParameters to or from the conv_buf buffer,
' with one routine serving both directions. The direction argument is passed unchanged to every
' ElementConverterA call, so packing and unpacking use the same ordered field list and cannot
' drift apart. One index variable is passed from the first call to the last, so the order of the
' calls sets the layout: adding, removing or reordering a line moves the position of every field
' after it. Option Strict Off lets implicit narrowing conversions and late binding compile in this
' file.
Option Strict Off
Option Explicit On

Imports DalnoMex
Imports SolnoLio

Partial Public Class SystemParameters
    Inherits SolnoLio.cPlatinumTable


    ''' <summary>
    ''' Goes through the parameter groups in a fixed order, plus a few top-level members, and hands
    ''' each one to ElementConverterA with the buffer, the direction and the running index. Any edit
    ''' to this list therefore changes reads and writes together.
    ''' </summary>
    Private Sub CopyDataVer6(ByVal data_direction As DalnoMex.DataDirection)
        ' Fills buffer slots that have no matching parameter field. It is one local Byte, so every
        ' such slot shares it. It starts at zero and is gone when the method returns.
        Dim dummy As Byte
        ' The buffer position, passed to each call in turn, so where each element lands depends on
        ' every call before it.
        Dim index As Integer

        ' Counting starts at 1. All later positions follow from this value and the preceding
        ' calls, so changing it shifts the whole layout.
        index = 1
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Temp_Curve.Min_Tun_Fan_On, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Temp_Curve.Min_Heater, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Temp_Curve.Temp_Comp_Percent, data_direction, index)
        ' The first dummy slot, between Temp_Comp_Percent and Offset. Removing it would move
        ' Offset and every later field by one element in both directions.
        Utilities.ElementConverterA(Me.conv_buf, dummy, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Temp_Curve.Offset, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Temp_Curve.Reminder, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Temp_Curve.Target_Hyst, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Temp_Curve.Heater_Hyst, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Temp_Curve.Fast_Cool_respond, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Temp_Curve.Non_Brood_diff, data_direction, index)
        ' The radiant-heat group begins here. A dummy slot again separates Ignition_Rad_Time from
        ' Rad_Diff.
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Rad_Heat.Ignition_Rad_Time, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, dummy, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Rad_Heat.Rad_Diff, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Rad_Heat.High_Rad_Diff, data_direction, index)
        ' Ventilation-level settings. A dummy slot follows Max_Fan_To_Tunnel, before the two level
        ' delays.
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Vent_Level.Max_levels, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Vent_Level.First_Tunnel_Level, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Vent_Level.Max_Fan_To_Tunnel, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, dummy, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Vent_Level.High_Level_Delay, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Vent_Level.Low_Level_Delay, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Vent_Level.Cycle_Time_Sec, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Vent_Level.Tunnel_Exit_Delay, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Vent_Level.Diff_To_Exit_Tunnel, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Vent_Level.T_Out_To_Exit_Tunnel, data_direction, index)
        ' Stir-fan group, with a dummy slot right after StirFlag.
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Stir_Fan.StirFlag, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, dummy, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Stir_Fan.Stir_Dev, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Stir_Fan.stir_Duration, data_direction, index)
        ' The pressure settings are the longest run. Their only gap is the dummy slot after
        ' Press_Produce_Time.
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Pressure.SideVent, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Pressure.Motor, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Pressure.TR_Start_Fan, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Pressure.STD_MinTunLevel, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Pressure.Wind_Gust, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Pressure.Tunnel_press, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Pressure.TransitionTunnel, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Pressure.EmergecyOpen, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Pressure.Min_Level_Low_Press, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Pressure.Tunnel_Low_Press, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Pressure.Press_Produce_Time, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, dummy, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Pressure.PressEmergencyDelay, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Pressure.Pressure_Low_Temp, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Pressure.Pressure_Hi_Temp, data_direction, index)
        ' From the cooling pad through the curtains there are no dummy slots, so each field
        ' directly follows the one before it.
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Cool_Pad.Cool_Flush_Duration, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Cool_Pad.Cool_Min_Level, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Cool_Pad.Cool_Flush_Time, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Cool_Pad.Cool_Temp_Hyst, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Cool_Pad.Cool_Hum_Hyst, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Foggers.FoggMinLevel, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Foggers.FoggMaxLevel, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Foggers.Foog_Temp_Hyst, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Foggers.Foog_Hum_Hyst, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Humidity.Humidity_Hyst, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Humidity.Humidity_Below_heat, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Min_Max_Level.Temp_Choice, data_direction, index)
        ' dum is a field of Min_Max_Level, not the local dummy. What is converted here stays on
        ' the parameter object instead of being dropped.
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Min_Max_Level.dum, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Min_Max_Level.Soft_Diff, data_direction, index)
        ' The curtain settings interleave attic, inlet and stop-fan values. Their exact sequence
        ' is part of the layout.
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Curtains.Step_Size, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Curtains.Curtain_Step, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Curtains.Stage_Delay, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Curtains.CurtRelayLock, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Curtains.Attic_To_Level, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Curtains.Inlet2_Level, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Curtains.Inlet2_Calib, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Curtains.Attic_Stop_Fan, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Curtains.Attic_To_Day, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Curtains.Inlet2_Day, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Curtains.TR_Curt_Stop_Fan, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Curtains.Curt_Stop_Fan, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Curtains.TemperatureToDisableAttic, data_direction, index)
        ' The light schedule, with a dummy slot between Increase_Addition and Increase_Day.
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Light.Sunrise, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Light.Sunset, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Light.Increase_Addition, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, dummy, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Light.Increase_Day, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Light.Increase_Cycle, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Light.Increase_Time, data_direction, index)
        ' ActiveSilo is a direct member of the parameter object, not part of a group. Another
        ' dummy slot follows it.
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.ActiveSilo, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, dummy, data_direction, index)
        ' Fans_Delay sits between two dummy slots, so it has a gap on each side.
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Emergency.Fans_Delay, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, dummy, data_direction, index)
        ' The on/off pairs for the two days run back to back in on-then-off order. Swapping two of
        ' these lines would change which field gets which stored value.
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Emergency.MV_Day_1_On, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Emergency.MV_Day_1_Off, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Emergency.MV_Day_50_On, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Emergency.MV_Day_50_Off, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Emergency.Backup_Low_Diff, data_direction, index)
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Emergency.Back_High_Diff, data_direction, index)
        ' AlarmMode, like ActiveSilo, is a top-level member placed among the grouped settings.
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.AlarmMode, data_direction, index)
        ' Min_Vent.Curtain is the last element. The final index value is not used after this call,
        ' in either direction.
        Utilities.ElementConverterA(Me.conv_buf, Me.m_objSystemParameters.Min_Vent.Curtain, data_direction, index)
    End Sub

End Class
