' Copies edited system parameter values from a pair of editing grids into the in-memory parameter
' structure, choosing a row layout by table version and ventilation mode. UpdateStruct is the
' entry point and hands off to exactly one version-specific copier. The platinum version 5 copier
' defined here walks fixed rows of column 1 in dg_table, plus a few rows of dg_display. It
' converts each cell with helpers such as DiffToTransmit or TempToTransmit and stores the result
' in the sub-structures of m_objSystemParameters. The row numbers must match the grids' row
' layout, or values land in the wrong fields or a conversion fails.
Imports DalnoMex
Imports SolnoLio

Partial Public Class SystemParameters
    Inherits cPlatinumTable

#Region " Class variables "


#End Region
#Region " Methods of class "


#End Region
    ''' <summary>
    ''' Versions below 5 match no branch, so the structure is left unchanged.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If Table_Version = 5 Then
            If m_enumVentMode = DalnoMex.VentMode.PlatinumMode Then
                UpdateStructVer5P(dg_table, dg_display)
            Else
                UpdateStructVer5S(dg_table, dg_display)
            End If
        ElseIf Table_Version = 6 Then
            If m_enumVentMode = DalnoMex.VentMode.PlatinumMode Then
                UpdateStructVer6P(dg_table, dg_display)
            Else
                ' Non-platinum version 6 reuses the version 5 layout, so between versions 5 and 6
                ' only the platinum path differs.
                UpdateStructVer5S(dg_table, dg_display)
            End If
        ElseIf Table_Version >= 7 Then
            ' Every version from 7 upward uses the version 7 layouts.
            If m_enumVentMode = DalnoMex.VentMode.PlatinumMode Then
                UpdateStructVer7P(dg_table, dg_display)
            Else
                UpdateStructVer7S(dg_table, dg_display)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Row numbers that are skipped in the sequence, such as 9, 13, 16, 19 and 31, are never read.
    ''' Each run of consecutive rows fills one sub-structure, such as Temp_Curve, Rad_Heat or
    ''' Pressure. The grids arrive ByVal here, but With still reads the same grid objects the caller
    ''' passed.
    ''' </summary>
    Private Sub UpdateStructVer5P(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        With dg_table
            ' CSng raises an error for a cell that is not numeric. Fields assigned before the
            ' failing row are already stored, and the fields after it are not.
            m_objSystemParameters.Temp_Curve.Offset = DiffToTransmit(CSng(.Item(1, 1)))
            m_objSystemParameters.Temp_Curve.Reminder = DiffToTransmit(CSng(.Item(2, 1)))    ' remainder step 
            m_objSystemParameters.Temp_Curve.Target_Hyst = DiffToTransmit(CSng(.Item(3, 1)))

            m_objSystemParameters.Temp_Curve.Heater_Hyst = DiffToTransmit(CSng(.Item(4, 1)))
            ' CType to Byte throws OverflowException for values outside 0 to 255. It rounds
            ' fractions to the nearest even integer, so 2.5 becomes 2 and 3.5 becomes 4.
            m_objSystemParameters.Temp_Curve.Temp_Comp_Percent = CType(.Item(5, 1), Byte)
            m_objSystemParameters.Temp_Curve.Fast_Cool_respond = DiffToTransmit(CSng(.Item(6, 1)))
            ' Some rows, like this one, are read from dg_display through its default indexer
            ' instead of from dg_table through Item.
            m_objSystemParameters.Temp_Curve.Min_Heater = CByte(dg_display(7, 1))
            m_objSystemParameters.Temp_Curve.Non_Brood_diff = DiffToTransmit(CSng(.Item(8, 1)))  ' NON_BROOD_DIFF 

            m_objSystemParameters.Rad_Heat.Rad_Diff = DiffToTransmit(CSng(.Item(10, 1)))         ' rad_diff 
            m_objSystemParameters.Rad_Heat.High_Rad_Diff = DiffToTransmit(CSng(.Item(11, 1)))    ' High_Rad_Diff 
            m_objSystemParameters.Rad_Heat.Ignition_Rad_Time = CType(.Item(12, 1), Byte)         ' Rad_Igniter_step 
            m_objSystemParameters.Humidity.Humidity_Hyst = CType(.Item(14, 1), Byte)
            m_objSystemParameters.Humidity.Humidity_Below_heat = CByte(dg_display(15, 1))       ' Heater_below_humidity 
            m_objSystemParameters.Min_Max_Level.Soft_Diff = DiffToTransmit(CSng(.Item(17, 1)))  ' the soft differential static press
            m_objSystemParameters.Min_Max_Level.Temp_Choice = CByte(dg_display(18, 1))          ' Temp_choice_press 
            m_objSystemParameters.Pressure.Wind_Gust = CType(.Item(20, 1), Byte)
            m_objSystemParameters.Pressure.Tunnel_press = CByte(dg_display(21, 1))
            m_objSystemParameters.Pressure.TransitionTunnel = CByte(dg_display(22, 1))
            m_objSystemParameters.Pressure.SideVent = CByte(dg_display(23, 1))
            ' The two pressure temperature rows use TempToTransmit, where the differential rows
            ' use DiffToTransmit.
            m_objSystemParameters.Pressure.Pressure_Low_Temp = TempToTransmit(CSng(.Item(24, 1)))
            m_objSystemParameters.Pressure.Pressure_Hi_Temp = TempToTransmit(CSng(.Item(25, 1)))
            ' Delay fields are Short, so values up to 32767 fit, where a Byte field would overflow
            ' above 255.
            m_objSystemParameters.Pressure.PressEmergencyDelay = CType(.Item(26, 1), Short)
            m_objSystemParameters.Pressure.EmergecyOpen = CType(.Item(27, 1), Byte)
            m_objSystemParameters.Pressure.Min_Level_Low_Press = CType(.Item(28, 1), Byte) ' minimum level due to discharge pressure 
            m_objSystemParameters.Pressure.Tunnel_Low_Press = CType(.Item(29, 1), Byte) ' DECTETE PRESSURE LEVEL 
            m_objSystemParameters.Pressure.Press_Produce_Time = CType(.Item(30, 1), Byte) ' DIFF_FRESSURE_TIME_SAMPLE 
            m_objSystemParameters.Vent_Level.Max_levels = CByte(.Item(32, 1))
            m_objSystemParameters.Vent_Level.First_Tunnel_Level = CByte(.Item(33, 1))
            m_objSystemParameters.Vent_Level.Max_Fan_To_Tunnel = CByte(.Item(34, 1))
            m_objSystemParameters.Vent_Level.Diff_To_Exit_Tunnel = DiffToTransmit(CSng(.Item(35, 1)))
            m_objSystemParameters.Vent_Level.T_Out_To_Exit_Tunnel = DiffToTransmit(CSng(.Item(36, 1)))
            m_objSystemParameters.Vent_Level.High_Level_Delay = CType(.Item(37, 1), Short)
            m_objSystemParameters.Vent_Level.Low_Level_Delay = CType(.Item(38, 1), Short)
            m_objSystemParameters.Vent_Level.Cycle_Time_Sec = CType(.Item(39, 1), Short)
            m_objSystemParameters.Vent_Level.Tunnel_Exit_Delay = CType(.Item(40, 1), Short)
            m_objSystemParameters.Curtains.Curtain_Step = CType(.Item(42, 1), Byte)
            m_objSystemParameters.Curtains.TR_Curt_Stop_Fan = CType(.Item(43, 1), Short)
            m_objSystemParameters.Curtains.Inlet2_Day = CType(.Item(44, 1), Short)
            m_objSystemParameters.Curtains.Inlet2_Level = CType(.Item(45, 1), Byte)
            m_objSystemParameters.Curtains.Inlet2_Calib = CType(.Item(46, 1), Byte)
            m_objSystemParameters.Cool_Pad.Cool_Temp_Hyst = DiffToTransmit(CSng(.Item(48, 1)))
            ' The humidity hysteresis is stored as a Single with no transmit conversion, unlike
            ' the temperature hysteresis just above it.
            m_objSystemParameters.Cool_Pad.Cool_Hum_Hyst = CType(.Item(49, 1), Single)
            ' The raw cell value is passed to FromTimeToNum without a prior CSng, and
            ' FromTimeToNum produces the stored number.
            m_objSystemParameters.Cool_Pad.Cool_Flush_Time = FromTimeToNum(.Item(50, 1))
            m_objSystemParameters.Cool_Pad.Cool_Flush_Duration = CType(.Item(51, 1), Byte)
            m_objSystemParameters.Cool_Pad.Cool_Min_Level = CByte(.Item(52, 1))
            m_objSystemParameters.Foggers.Foog_Temp_Hyst = DiffToTransmit(CSng(.Item(54, 1)))
            m_objSystemParameters.Foggers.Foog_Hum_Hyst = CType(.Item(55, 1), Single)
            m_objSystemParameters.Foggers.FoggMinLevel = CByte(.Item(56, 1))                          ' min level foggers
            m_objSystemParameters.Foggers.FoggMaxLevel = CByte(.Item(57, 1))
            m_objSystemParameters.Light.Sunrise = CType(.Item(59, 1), Byte)
            m_objSystemParameters.Light.Sunset = CType(.Item(60, 1), Byte)
            m_objSystemParameters.Light.Increase_Day = CType(.Item(61, 1), Short)
            m_objSystemParameters.Light.Increase_Cycle = CType(.Item(62, 1), Short)
            m_objSystemParameters.Light.Increase_Time = CType(.Item(63, 1), Short)
            m_objSystemParameters.Light.Increase_Addition = CType(.Item(64, 1), Byte)
            ' The two feed quantity rows fill m_objFeedQuantityUpdate at indexes 0 and 1 rather
            ' than a field of m_objSystemParameters.
            m_objFeedQuantityUpdate(0) = WeightToTransmit(CSng(.Item(66, 1)))
            m_objFeedQuantityUpdate(1) = WeightToTransmit(CSng(.Item(67, 1)))
            m_objSystemParameters.ActiveSilo = CByte(dg_display(68, 1))
            m_objSystemParameters.Emergency.Back_High_Diff = DiffToTransmit(CSng(.Item(70, 1)))
            m_objSystemParameters.Emergency.Backup_Low_Diff = DiffToTransmit(CSng(.Item(71, 1)))
            m_objSystemParameters.Emergency.MV_Day_1_On = CType(.Item(72, 1), Short)
            m_objSystemParameters.Emergency.MV_Day_1_Off = CType(.Item(73, 1), Short)
            m_objSystemParameters.Emergency.MV_Day_50_On = CType(.Item(74, 1), Short)
            m_objSystemParameters.Emergency.MV_Day_50_Off = CType(.Item(75, 1), Short)
            m_objSystemParameters.Emergency.Fans_Delay = CType(.Item(76, 1), Byte)
            ' The alarm mode is the last row this layout reads, again from dg_display.
            m_objSystemParameters.AlarmMode = CByte(dg_display(78, 1))
        End With
    End Sub

End Class
