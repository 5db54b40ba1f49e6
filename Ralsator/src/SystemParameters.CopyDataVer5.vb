' Copies every field of the system-parameters object, one group after another, into or out of
' conv_buf through a single ordered run of ElementConverterA calls. The same DataDirection
' argument goes unchanged to every call, and the method has no branch of its own. Both directions
' therefore share one call list, and that list is the only place the element layout is written
' down. A single position counter i is passed through all the calls, and a local Byte b fills the
' slots that match no field.
Option Strict Off
Option Explicit On
Imports DalnoMex.Utilities
Partial Public Class SystemParameters
    Inherits SolnoLio.cPlatinumTable

    ''' <summary>
    ''' The groups come in a fixed order: temperature curve, radiant heat, vent levels, stir fan,
    ''' pressure, cool pad, foggers, humidity, min/max level, curtains, light, active silo,
    ''' emergency, then alarm mode and min vent. If one group gains or loses an element, every group
    ''' after it moves.
    ''' </summary>
    Private Sub CopyDataVer5(ByVal data_direction As DalnoMex.DataDirection)

        ' b is one scratch Byte reused for every unused slot, and Nothing gives a Byte the value
        ' 0. The same variable is passed each time. So if a call stores into b, that value stays
        ' in b and is the one handed to the next unused-slot call.
        Dim b As Byte = Nothing

        ' Counting starts at 1, not 0, and i is never reset here. Each field's position therefore
        ' depends on every call before it, so inserting, removing or reordering a call moves every
        ' element that follows.
        Dim i As Integer = 1
        ' Option Strict Off lets fields of different types reach ElementConverterA through
        ' implicit narrowing conversions. Changing a field's type here will not raise a compile
        ' error.
        ElementConverterA(conv_buf, m_objSystemParameters.Temp_Curve.Min_Tun_Fan_On, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Temp_Curve.Min_Heater, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Temp_Curve.Temp_Comp_Percent, data_direction, i)
        ' This call and each later call with b match no field. They keep the fields that follow at
        ' their positions. Removing this one would move Offset and everything after it back by one
        ' element.
        ElementConverterA(conv_buf, b, data_direction, i)

        ElementConverterA(conv_buf, m_objSystemParameters.Temp_Curve.Offset, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Temp_Curve.Reminder, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Temp_Curve.Target_Hyst, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Temp_Curve.Heater_Hyst, data_direction, i)


        ElementConverterA(conv_buf, m_objSystemParameters.Temp_Curve.Fast_Cool_respond, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Temp_Curve.Non_Brood_diff, data_direction, i)


        ElementConverterA(conv_buf, m_objSystemParameters.Rad_Heat.Ignition_Rad_Time, data_direction, i)
        ' An unused slot inside the radiant-heat group, between Ignition_Rad_Time and Rad_Diff.
        ElementConverterA(conv_buf, b, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Rad_Heat.Rad_Diff, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Rad_Heat.High_Rad_Diff, data_direction, i)

        ElementConverterA(conv_buf, m_objSystemParameters.Vent_Level.Max_levels, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Vent_Level.First_Tunnel_Level, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Vent_Level.Max_Fan_To_Tunnel, data_direction, i)
        ' An unused slot between Max_Fan_To_Tunnel and High_Level_Delay.
        ElementConverterA(conv_buf, b, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Vent_Level.High_Level_Delay, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Vent_Level.Low_Level_Delay, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Vent_Level.Cycle_Time_Sec, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Vent_Level.Tunnel_Exit_Delay, data_direction, i)

        ElementConverterA(conv_buf, m_objSystemParameters.Vent_Level.Diff_To_Exit_Tunnel, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Vent_Level.T_Out_To_Exit_Tunnel, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Stir_Fan.StirFlag, data_direction, i)
        ' An unused slot after StirFlag, before the rest of the stir-fan fields.
        ElementConverterA(conv_buf, b, data_direction, i)

        ElementConverterA(conv_buf, m_objSystemParameters.Stir_Fan.Stir_Dev, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Stir_Fan.stir_Duration, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Pressure.SideVent, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Pressure.Motor, data_direction, i)

        ElementConverterA(conv_buf, m_objSystemParameters.Pressure.TR_Start_Fan, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Pressure.STD_MinTunLevel, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Pressure.Wind_Gust, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Pressure.Tunnel_press, data_direction, i)

        ElementConverterA(conv_buf, m_objSystemParameters.Pressure.TransitionTunnel, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Pressure.EmergecyOpen, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Pressure.Min_Level_Low_Press, data_direction, i)

        ElementConverterA(conv_buf, m_objSystemParameters.Pressure.Tunnel_Low_Press, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Pressure.Press_Produce_Time, data_direction, i)
        ' An unused slot between Press_Produce_Time and PressEmergencyDelay.
        ElementConverterA(conv_buf, b, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Pressure.PressEmergencyDelay, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Pressure.Pressure_Low_Temp, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Pressure.Pressure_Hi_Temp, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Cool_Pad.Cool_Flush_Duration, data_direction, i)

        ElementConverterA(conv_buf, m_objSystemParameters.Cool_Pad.Cool_Min_Level, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Cool_Pad.Cool_Flush_Time, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Cool_Pad.Cool_Temp_Hyst, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Cool_Pad.Cool_Hum_Hyst, data_direction, i)

        ElementConverterA(conv_buf, m_objSystemParameters.Foggers.FoggMinLevel, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Foggers.FoggMaxLevel, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Foggers.Foog_Temp_Hyst, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Foggers.Foog_Hum_Hyst, data_direction, i)

        ElementConverterA(conv_buf, m_objSystemParameters.Humidity.Humidity_Hyst, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Humidity.Humidity_Below_heat, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Min_Max_Level.Temp_Choice, data_direction, i)
        ' Min_Max_Level.dum is a member of the parameter object, not the local b. Its value is
        ' kept on the object like any other field, rather than discarded.
        ElementConverterA(conv_buf, m_objSystemParameters.Min_Max_Level.dum, data_direction, i)

        ElementConverterA(conv_buf, m_objSystemParameters.Min_Max_Level.Soft_Diff, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Curtains.Step_Size, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Curtains.Curtain_Step, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Curtains.Stage_Delay, data_direction, i)

        ElementConverterA(conv_buf, m_objSystemParameters.Curtains.CurtRelayLock, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Curtains.Inlet2_Level, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Curtains.Inlet2_Calib, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Curtains.Inlet2_Day, data_direction, i)

        ElementConverterA(conv_buf, m_objSystemParameters.Curtains.TR_Curt_Stop_Fan, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Curtains.Curt_Stop_Fan, data_direction, i)

        ElementConverterA(conv_buf, m_objSystemParameters.Light.Sunrise, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Light.Sunset, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Light.Increase_Addition, data_direction, i)
        ' An unused slot between Increase_Addition and Increase_Day.
        ElementConverterA(conv_buf, b, data_direction, i)

        ElementConverterA(conv_buf, m_objSystemParameters.Light.Increase_Day, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Light.Increase_Cycle, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Light.Increase_Time, data_direction, i)

        ' ActiveSilo sits directly on the parameter object rather than in a sub-group. An unused
        ' slot follows it before the emergency group.
        ElementConverterA(conv_buf, m_objSystemParameters.ActiveSilo, data_direction, i)
        ElementConverterA(conv_buf, b, data_direction, i)

        ElementConverterA(conv_buf, m_objSystemParameters.Emergency.Fans_Delay, data_direction, i)
        ' The emergency group has an unused slot after Fans_Delay. After it come the Day_1 and
        ' Day_50 On/Off values, then the two backup diffs.
        ElementConverterA(conv_buf, b, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Emergency.MV_Day_1_On, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Emergency.MV_Day_1_Off, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Emergency.MV_Day_50_On, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Emergency.MV_Day_50_Off, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Emergency.Backup_Low_Diff, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Emergency.Back_High_Diff, data_direction, i)

        ' AlarmMode and Min_Vent.Curtain are the last two elements. A call added after them leaves
        ' every earlier position as it was, while one inserted anywhere above moves everything
        ' below it.
        ElementConverterA(conv_buf, m_objSystemParameters.AlarmMode, data_direction, i)
        ElementConverterA(conv_buf, m_objSystemParameters.Min_Vent.Curtain, data_direction, i)


    End Sub
End Class
