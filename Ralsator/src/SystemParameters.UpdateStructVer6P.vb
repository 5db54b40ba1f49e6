' Copies the edited values of a parameter grid into the m_objSystemParameters structure and the
' two-slot m_objFeedQuantityUpdate array, one group at a time. Each field comes from a fixed row
' of column 1, mostly of dg_table and for a few rows of dg_display. Before it is stored, a value
' is used unconverted or passed through DiffToTransmit, TempToTransmit, WeightToTransmit,
' Utilities.FromTimeToNum, CByte or CShort. Because the row numbers are written into the code,
' inserting or moving a grid row shifts every later assignment onto the wrong field.
Imports DalnoMex
Imports SolnoLio

Partial Public Class SystemParameters
    Inherits cPlatinumTable


    ''' <summary>
    ''' Rows 9, 13, 16, 19, 31, 41, 50, 56, 61, 68, 72 and 80 are never read; they sit between the
    ''' groups. Both grids must use the same row numbering, since rows are taken from either one.
    ''' </summary>
    Private Sub UpdateStructVer6P(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        With dg_table
            ' In the temperature curve group, rows 1 to 8 go through DiffToTransmit, except row 5,
            ' which is stored as read, and row 7, which comes from the display grid.
            m_objSystemParameters.Temp_Curve.Offset = DiffToTransmit(.Item(1, 1, -1))

            m_objSystemParameters.Temp_Curve.Reminder = DiffToTransmit(.Item(2, 1, -1))

            m_objSystemParameters.Temp_Curve.Target_Hyst = DiffToTransmit(.Item(3, 1, -1))

            m_objSystemParameters.Temp_Curve.Heater_Hyst = DiffToTransmit(.Item(4, 1, -1))

            m_objSystemParameters.Temp_Curve.Temp_Comp_Percent = .Item(5, 1, -1)
            m_objSystemParameters.Temp_Curve.Fast_Cool_respond = DiffToTransmit(.Item(6, 1, -1))
            ' This is the first value read from dg_display through its two-argument Item. Rows 15,
            ' 18, 21, 22, 23, 71 and 81 are read the same way.
            m_objSystemParameters.Temp_Curve.Min_Heater = dg_display.Item(7, 1)

            m_objSystemParameters.Temp_Curve.Non_Brood_diff = DiffToTransmit(.Item(8, 1, -1))

            '''''''' RadiantHeat''''''''''
            m_objSystemParameters.Rad_Heat.Rad_Diff = DiffToTransmit(.Item(10, 1, -1))

            m_objSystemParameters.Rad_Heat.High_Rad_Diff = DiffToTransmit(.Item(11, 1, -1))

            ' Unlike the two differences above it, the ignition time is stored without conversion.
            m_objSystemParameters.Rad_Heat.Ignition_Rad_Time = .Item(12, 1, -1)

            ''''''''''Humidity''''''''''''''
            m_objSystemParameters.Humidity.Humidity_Hyst = .Item(14, 1, -1)
            m_objSystemParameters.Humidity.Humidity_Below_heat = dg_display.Item(15, 1)

            '''''''''''Levels''''''''''
            m_objSystemParameters.Min_Max_Level.Soft_Diff = DiffToTransmit(.Item(17, 1, -1))

            m_objSystemParameters.Min_Max_Level.Temp_Choice = dg_display.Item(18, 1)

            ''PRESSURE
            m_objSystemParameters.Pressure.Wind_Gust = CByte(.Item(20, 1, -1))

            ' The pressure group mixes sources: rows 21 to 23 come from dg_display, and the rest
            ' of the group comes from dg_table.
            m_objSystemParameters.Pressure.Tunnel_press = CByte(dg_display.Item(21, 1))

            m_objSystemParameters.Pressure.TransitionTunnel = CByte(dg_display.Item(22, 1))

            m_objSystemParameters.Pressure.SideVent = CByte(dg_display.Item(23, 1))

            ' The pressure temperatures use TempToTransmit rather than DiffToTransmit, so rows 24
            ' and 25 are converted as absolute temperatures, not differences.
            m_objSystemParameters.Pressure.Pressure_Low_Temp = TempToTransmit(.Item(24, 1, -1))

            m_objSystemParameters.Pressure.Pressure_Hi_Temp = TempToTransmit(.Item(25, 1, -1))

            ' CShort and CByte throw an OverflowException when a value is out of range, for
            ' example CByte(300). They round fractions to the nearest even number, so CByte(2.5)
            ' gives 2 and CByte(3.5) gives 4.
            m_objSystemParameters.Pressure.PressEmergencyDelay = CShort(.Item(26, 1, -1))

            m_objSystemParameters.Pressure.EmergecyOpen = CByte(.Item(27, 1, -1))

            m_objSystemParameters.Pressure.Min_Level_Low_Press = CByte(.Item(28, 1, -1))

            m_objSystemParameters.Pressure.Tunnel_Low_Press = CByte(.Item(29, 1, -1))

            m_objSystemParameters.Pressure.Press_Produce_Time = CByte(.Item(30, 1, -1))

            ''''''''''''''''''' VENT LEVEL'''''''''''''''''''
            m_objSystemParameters.Vent_Level.Max_levels = .Item(32, 1, -1)

            m_objSystemParameters.Vent_Level.First_Tunnel_Level = .Item(33, 1, -1)

            m_objSystemParameters.Vent_Level.Max_Fan_To_Tunnel = .Item(34, 1, -1)

            m_objSystemParameters.Vent_Level.Diff_To_Exit_Tunnel = DiffToTransmit(.Item(35, 1, -1))

            m_objSystemParameters.Vent_Level.T_Out_To_Exit_Tunnel = DiffToTransmit(.Item(36, 1, -1))

            m_objSystemParameters.Vent_Level.High_Level_Delay = .Item(37, 1, -1)

            m_objSystemParameters.Vent_Level.Low_Level_Delay = .Item(38, 1, -1)

            m_objSystemParameters.Vent_Level.Cycle_Time_Sec = .Item(39, 1, -1)

            m_objSystemParameters.Vent_Level.Tunnel_Exit_Delay = .Item(40, 1, -1)

            'CURTAINS
            m_objSystemParameters.Curtains.Curtain_Step = CByte(.Item(42, 1, -1))

            m_objSystemParameters.Curtains.TR_Curt_Stop_Fan = CShort(.Item(43, 1, -1))

            m_objSystemParameters.Curtains.Inlet2_Day = CShort(.Item(44, 1, -1))

            m_objSystemParameters.Curtains.Inlet2_Level = CByte(.Item(45, 1, -1))

            m_objSystemParameters.Curtains.Attic_To_Day = CShort(.Item(46, 1, -1))
            ' Attic_To_Level is narrowed with CShort, while the similar Inlet2_Level on row 45
            ' uses CByte.
            m_objSystemParameters.Curtains.Attic_To_Level = CShort(.Item(47, 1, -1))

            m_objSystemParameters.Curtains.TemperatureToDisableAttic = TempToTransmit(.Item(48, 1, -1))

            m_objSystemParameters.Curtains.Inlet2_Calib = CByte(.Item(49, 1, -1))

            ''' COOL PAD
            '#######################################################################################################'
            m_objSystemParameters.Cool_Pad.Cool_Temp_Hyst = DiffToTransmit(.Item(51, 1, -1))

            m_objSystemParameters.Cool_Pad.Cool_Hum_Hyst = .Item(52, 1, -1)

            ' Row 53 is the only value passed through Utilities.FromTimeToNum; the flush duration
            ' on the next row is stored as read.
            m_objSystemParameters.Cool_Pad.Cool_Flush_Time = Utilities.FromTimeToNum(.Item(53, 1, -1))

            m_objSystemParameters.Cool_Pad.Cool_Flush_Duration = .Item(54, 1, -1)


            m_objSystemParameters.Cool_Pad.Cool_Min_Level = .Item(55, 1, -1)

            '######################################################################################################'
            '  FOOGERS
            '######################################################################################################'

            m_objSystemParameters.Foggers.Foog_Temp_Hyst = DiffToTransmit(.Item(57, 1, -1))

            m_objSystemParameters.Foggers.Foog_Hum_Hyst = .Item(58, 1, -1)

            ' The fogger minimum and maximum levels are stored unconverted, with no check that the
            ' minimum is below the maximum.
            m_objSystemParameters.Foggers.FoggMinLevel = .Item(59, 1, -1)

            m_objSystemParameters.Foggers.FoggMaxLevel = .Item(60, 1, -1)

            '#######################################################################################################'
            '  START OF LIGHT
            m_objSystemParameters.Light.Sunrise = .Item(62, 1, -1)

            m_objSystemParameters.Light.Sunset = .Item(63, 1, -1)

            m_objSystemParameters.Light.Increase_Day = .Item(64, 1, -1)

            m_objSystemParameters.Light.Increase_Cycle = .Item(65, 1, -1)

            m_objSystemParameters.Light.Increase_Time = .Item(66, 1, -1)

            m_objSystemParameters.Light.Increase_Addition = .Item(67, 1, -1)

            ' The two feed quantities, rows 69 and 70, go into slots 0 and 1 of
            ' m_objFeedQuantityUpdate instead of into m_objSystemParameters. Both pass through
            ' WeightToTransmit.
            m_objFeedQuantityUpdate(0) = WeightToTransmit(.Item(69, 1, -1))

            m_objFeedQuantityUpdate(1) = WeightToTransmit(.Item(70, 1, -1))

            ' The active silo is read from the display grid rather than from dg_table.
            m_objSystemParameters.ActiveSilo = dg_display.Item(71, 1)

            ''EMERGENCY
            m_objSystemParameters.Emergency.Back_High_Diff = DiffToTransmit(.Item(73, 1, -1))

            m_objSystemParameters.Emergency.Backup_Low_Diff = DiffToTransmit(.Item(74, 1, -1))

            ' The day 1 and day 50 on and off values are stored without conversion.
            m_objSystemParameters.Emergency.MV_Day_1_On = .Item(75, 1, -1)

            m_objSystemParameters.Emergency.MV_Day_1_Off = .Item(76, 1, -1)

            m_objSystemParameters.Emergency.MV_Day_50_On = .Item(77, 1, -1)

            m_objSystemParameters.Emergency.MV_Day_50_Off = .Item(78, 1, -1)

            m_objSystemParameters.Emergency.Fans_Delay = .Item(79, 1, -1)

            ' The alarm mode is the last row read, row 81 of the display grid.
            m_objSystemParameters.AlarmMode = dg_display.Item(81, 1)
        End With
    End Sub

End Class
