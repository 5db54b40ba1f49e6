' Copies edited values from column 1 of a data grid into fields of m_objSystemParameters and into
' the two entries of m_objFeedQuantityUpdate, one grid row per field. Most rows are read from
' dg_table, but some are read from dg_display instead. Each cell is narrowed with CByte, CShort or
' CSng, or passed through DiffToTransmit, WeightToTransmit or FromTimeToNum, before it is stored.
' Rows are addressed by fixed index, so moving a row in the grid means changing its index here. A
' non-numeric or out-of-range cell makes its conversion throw, and fields assigned before that
' point keep their new values.
Imports DalnoMex.Utilities
Partial Public Class SystemParameters
    Inherits SolnoLio.cPlatinumTable
    Private Sub UpdateStructVer5S(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        With dg_table
            ' The cell goes through CSng and then DiffToTransmit, so the stored value is the
            ' converted result rather than the grid number. The other DiffToTransmit rows below
            ' work the same way.
            m_objSystemParameters.Temp_Curve.Offset = DiffToTransmit(CSng(.Item(1, 1)))
            m_objSystemParameters.Temp_Curve.Reminder = DiffToTransmit(CSng(.Item(2, 1)))
            m_objSystemParameters.Pressure.Wind_Gust = CByte(.Item(4, 1))
            ' Grid rows 5, 6 and 7 come from dg_display, not dg_table. CByte throws if the cell is
            ' outside 0 to 255 and rounds fractional values.
            m_objSystemParameters.Pressure.Tunnel_press = CByte(dg_display.Item(5, 1))
            m_objSystemParameters.Pressure.TransitionTunnel = CByte(dg_display.Item(6, 1))
            m_objSystemParameters.Pressure.SideVent = CByte(dg_display.Item(7, 1))
            ' CShort accepts delays above 255, which CByte would reject.
            m_objSystemParameters.Pressure.PressEmergencyDelay = CShort(.Item(8, 1))
            m_objSystemParameters.Pressure.EmergecyOpen = CByte(.Item(9, 1))
            m_objSystemParameters.Pressure.STD_MinTunLevel = CByte(.Item(10, 1))
            m_objSystemParameters.Pressure.TR_Start_Fan = CByte(.Item(11, 1))
            m_objSystemParameters.Pressure.Motor = CByte(dg_display.Item(12, 1))
            m_objSystemParameters.Pressure.Press_Produce_Time = CByte(.Item(13, 1))
            ' Rows 15 to 19 are packed into one value, weighted 1, 2, 4, 8 and 16. For example, 1
            ' in rows 15 and 17 with 0 elsewhere gives 1 + 4 = 5. A cell above 1 adds into higher
            ' weights.
            m_objSystemParameters.Min_Vent.Curtain = CByte(dg_display.Item(15, 1))
            m_objSystemParameters.Min_Vent.Curtain += CByte(dg_display.Item(16, 1)) * 2
            m_objSystemParameters.Min_Vent.Curtain += CByte(dg_display.Item(17, 1)) * 4
            m_objSystemParameters.Min_Vent.Curtain += CByte(dg_display.Item(18, 1)) * 8
            m_objSystemParameters.Min_Vent.Curtain += CByte(dg_display.Item(19, 1)) * 16
            m_objSystemParameters.Temp_Curve.Min_Tun_Fan_On = CByte(.Item(21, 1))
            m_objSystemParameters.Vent_Level.Tunnel_Exit_Delay = CShort(.Item(22, 1)) 'New at Version 2
            m_objSystemParameters.Temp_Curve.Non_Brood_diff = DiffToTransmit(CSng(.Item(23, 1)))
            m_objSystemParameters.Stir_Fan.Stir_Dev = CShort(.Item(25, 1))
            m_objSystemParameters.Stir_Fan.stir_Duration = CShort(.Item(26, 1))
            m_objSystemParameters.Stir_Fan.StirFlag = CByte(dg_display.Item(27, 1))
            m_objSystemParameters.Rad_Heat.High_Rad_Diff = DiffToTransmit(CSng(.Item(29, 1)))
            m_objSystemParameters.Rad_Heat.Ignition_Rad_Time = CByte(.Item(30, 1))
            m_objSystemParameters.Cool_Pad.Cool_Temp_Hyst = DiffToTransmit(CSng(.Item(32, 1)))
            ' Unlike Cool_Temp_Hyst, this value is stored as a plain CSng without DiffToTransmit.
            m_objSystemParameters.Cool_Pad.Cool_Hum_Hyst = CSng(.Item(33, 1))
            ' FromTimeToNum receives the raw cell object with no CByte, CShort or CSng applied
            ' first.
            m_objSystemParameters.Cool_Pad.Cool_Flush_Time = FromTimeToNum(.Item(34, 1))
            m_objSystemParameters.Cool_Pad.Cool_Flush_Duration = CByte(.Item(35, 1))
            m_objSystemParameters.Curtains.Step_Size = CByte(.Item(37, 1))
            m_objSystemParameters.Curtains.Curtain_Step = CByte(.Item(38, 1))
            m_objSystemParameters.Curtains.Stage_Delay = CByte(.Item(39, 1))
            m_objSystemParameters.Curtains.TR_Curt_Stop_Fan = CShort(.Item(40, 1))
            m_objSystemParameters.Curtains.Curt_Stop_Fan = CShort(.Item(41, 1))
            m_objSystemParameters.Curtains.CurtRelayLock = CByte(dg_display.Item(42, 1))
            m_objSystemParameters.Humidity.Humidity_Hyst = CByte(.Item(44, 1))
            m_objSystemParameters.Light.Sunrise = CByte(.Item(46, 1))
            m_objSystemParameters.Light.Sunset = CByte(.Item(47, 1))
            m_objSystemParameters.Light.Increase_Day = CShort(.Item(48, 1))
            m_objSystemParameters.Light.Increase_Cycle = CShort(.Item(49, 1))
            m_objSystemParameters.Light.Increase_Time = CShort(.Item(50, 1))
            m_objSystemParameters.Light.Increase_Addition = CByte(.Item(51, 1))
            ' Rows 53 and 54 fill entries 0 and 1 of m_objFeedQuantityUpdate rather than a field
            ' of m_objSystemParameters.
            m_objFeedQuantityUpdate(0) = WeightToTransmit(CSng(.Item(53, 1)))
            m_objFeedQuantityUpdate(1) = WeightToTransmit(CSng(.Item(54, 1)))
            m_objSystemParameters.ActiveSilo = CByte(dg_display.Item(55, 1))
            m_objSystemParameters.Emergency.Back_High_Diff = DiffToTransmit(CSng(.Item(57, 1)))
            m_objSystemParameters.Emergency.Backup_Low_Diff = DiffToTransmit(CSng(.Item(58, 1)))
            m_objSystemParameters.Emergency.MV_Day_1_On = CShort(.Item(59, 1))
            m_objSystemParameters.Emergency.MV_Day_1_Off = CShort(.Item(60, 1))
            m_objSystemParameters.Emergency.MV_Day_50_On = CShort(.Item(61, 1))
            m_objSystemParameters.Emergency.MV_Day_50_Off = CShort(.Item(62, 1))
            m_objSystemParameters.Emergency.Fans_Delay = CByte(.Item(63, 1))
            m_objSystemParameters.AlarmMode = CByte(dg_display.Item(65, 1))
        End With
    End Sub
End Class
