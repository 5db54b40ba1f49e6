' Fills a two-column parameter grid for the 6P layout: column 0 gets a localized caption from
' Language, and column 1 gets the matching value from m_objSystemParameters or the feed inventory
' array. The rows form thirteen fixed sections, each opened by a header row whose value cell is
' blanked, and each header's row index is recorded in the class-level header_rows array. Values
' are shown as stored, through DiffToView, TempToView or WeightToView, through time or one-decimal
' formatting, or as localized choice text whose key is built from the stored number. Every row
' position is hard-coded, so inserting a parameter means shifting all later row indexes and
' header_rows entries together.
Imports System.Data.SqlClient
Imports DalnoMex
Partial Public Class SystemParameters
    Inherits SolnoLio.cPlatinumTable
#Region "update data grid"
    ''---------version 6P-------------
    Private Sub UpdateDataGridVer6P(ByRef dg_table As datagridTable)
        Dim i As Integer
        Dim o_col() As Integer = {0, 1, 2, 3, 4}
        Dim col() As String = {"caption", "val", "name", "row", "format"}

        ' Every write below goes to the passed grid object, and the fixed layout addresses rows 0
        ' through 81 directly, whatever m_intTableTotalRows holds.
        With dg_table
            ' ReDim without Preserve discards the header indexes left by any earlier call, so
            ' header_rows is rebuilt from scratch each time, starting with one slot.
            ReDim header_rows(0)
            ' Default pass: each row up to m_intTableTotalRows - 1 first gets a numbered caption,
            ' e.g. row 5 gets Language("PP_Set_Points5"); rows 0 to 81 are all overwritten below,
            ' so only rows beyond 81 keep this caption.
            For i = 0 To m_intTableTotalRows - 1
                .Item(i, 0) = Language("PP_Set_Points" & i)
            Next
            ' Row 0 is the first section header, so its value cell is blanked; each later header
            ' blanks its own value cell inside its section.
            .Item(0, 1) = ""


            'Curve Set Up
            ReDim Preserve header_rows(0)
            ' Every section follows the same steps: grow header_rows with ReDim Preserve so
            ' earlier entries survive, store the header's row index, blank its value cell and put
            ' the section title in column 0.
            header_rows(0) = 0
            .Item(0, 0) = Language("Sys_Param_Temp_Curve_Header")
            .Item(1, 0) = Language("Sys_TempCurve_Struct.Offset")
            ' The stored differential passes through DiffToView before display; the same call is
            ' used for the hysteresis and diff fields below, while Temp_Comp_Percent on row 5 is
            ' shown as stored.
            .Item(1, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Offset)

            .Item(2, 0) = Language("Sys_TempCurve_Struct.Reminder")
            .Item(2, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Reminder)

            .Item(3, 0) = Language("Sys_TempCurve_Struct.Target_Hyst")
            .Item(3, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Target_Hyst)

            .Item(4, 0) = Language("Sys_TempCurve_Struct.Heater_Hyst")
            .Item(4, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Heater_Hyst)

            .Item(5, 0) = Language("Sys_TempCurve_Struct.Temp_Comp_Percent")
            .Item(5, 1) = m_objSystemParameters.Temp_Curve.Temp_Comp_Percent

            .Item(6, 0) = Language("Sys_TempCurve_Struct.Fast_Cool_respond")
            .Item(6, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Fast_Cool_respond)

            .Item(7, 0) = Language("Sys_TempCurve_Struct.Min_Heater")
            ' Enumerated settings become text by appending the stored number to a key prefix, e.g.
            ' a Min_Heater value of 2 looks up "PP_Min_Vent_Combo2"; what appears for a number
            ' without a matching key depends on Language.
            .Item(7, 1) = Language("PP_Min_Vent_Combo" & m_objSystemParameters.Temp_Curve.Min_Heater)

            .Item(8, 0) = Language("Sys_TempCurve_Struct.Non_Brood_diff")
            .Item(8, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Non_Brood_diff)


            'Radiant Heaters
            .Item(9, 1) = ""
            ReDim Preserve header_rows(1)
            ' The recorded header indexes are 0, 9, 13, 16, 19, 31, 41, 50, 56, 61, 68, 72 and 80.
            ' They match the rows whose column 0 receives a section title.
            header_rows(1) = 9
            .Item(9, 0) = Language("Sys_Param_Radiant_Header")

            .Item(10, 0) = Language("Sys_RadiantHeaters_Struct.Rad_Diff")
            .Item(10, 1) = DiffToView(m_objSystemParameters.Rad_Heat.Rad_Diff)

            .Item(11, 0) = Language("Sys_RadiantHeaters_Struct.High_Rad_Diff")
            .Item(11, 1) = DiffToView(m_objSystemParameters.Rad_Heat.High_Rad_Diff)

            .Item(12, 0) = Language("Sys_RadiantHeaters_Struct.Ignition_Rad_Time")
            .Item(12, 1) = m_objSystemParameters.Rad_Heat.Ignition_Rad_Time


            'Humidity
            .Item(13, 1) = ""

            ReDim Preserve header_rows(2)
            header_rows(2) = 13
            .Item(13, 0) = Language("Sys_Param_Humidity_Header")

            .Item(14, 0) = Language("Sys_Humidity_struct.Humidity_Hyst")
            .Item(14, 1) = m_objSystemParameters.Humidity.Humidity_Hyst

            .Item(15, 0) = Language("Sys_Humidity_struct.Humidity_Below_heat")
            ' Yes/no flags use the same key-building scheme: a stored 0 looks up "PP_Yes_No0" and
            ' 1 looks up "PP_Yes_No1". The prefix is reused for Tunnel_press, TransitionTunnel and
            ' AlarmMode.
            .Item(15, 1) = Language("PP_Yes_No" & m_objSystemParameters.Humidity.Humidity_Below_heat)

            'Soft Level 
            .Item(16, 1) = ""
            ReDim Preserve header_rows(4)
            header_rows(4) = 16
            .Item(16, 0) = Language("Sys_Param_Soft_Level_Header")

            .Item(17, 0) = Language("Sys_MinMaxLevel_Struct.Soft_Diff")
            .Item(17, 1) = DiffToView(m_objSystemParameters.Min_Max_Level.Soft_Diff)

            .Item(18, 0) = Language("Sys_MinMaxLevel_Struct.Temp_Choice")
            ' Temp_Choice is used directly as an index into m_listStrInOutAtticText, so it has to
            ' be a valid position in that collection for the lookup to succeed.
            .Item(18, 1) = m_listStrInOutAtticText(m_objSystemParameters.Min_Max_Level.Temp_Choice)


            'Pressure
            .Item(19, 1) = ""
            ReDim Preserve header_rows(5)
            header_rows(5) = 19
            .Item(19, 0) = Language("Sys_Param_Pressuer_Header")

            .Item(20, 0) = Language("Sys_StaticPressure_Struct.Wind_Gust")
            .Item(20, 1) = m_objSystemParameters.Pressure.Wind_Gust

            .Item(21, 0) = Language("Sys_StaticPressure_Struct.Tunnel_press")
            .Item(21, 1) = Language("PP_Yes_No" & m_objSystemParameters.Pressure.Tunnel_press)

            .Item(22, 0) = Language("Sys_StaticPressure_Struct.TransitionTunnel")
            .Item(22, 1) = Language("PP_Yes_No" & m_objSystemParameters.Pressure.TransitionTunnel)

            .Item(23, 0) = Language("Sys_StaticPressure_Struct.SideVent")
            ' SideVent uses its own prefix, PP_Min_Vent_Press_Combo, so its choice texts are a
            ' separate set from the Min_Heater texts on row 7.
            .Item(23, 1) = Language("PP_Min_Vent_Press_Combo" & m_objSystemParameters.Pressure.SideVent)

            .Item(24, 0) = Language("Sys_StaticPressure_Struct.Pressure_Low_Temp")
            ' The absolute pressure temperature limits go through TempToView rather than
            ' DiffToView, unlike the differentials elsewhere in the grid.
            .Item(24, 1) = TempToView(m_objSystemParameters.Pressure.Pressure_Low_Temp)

            .Item(25, 0) = Language("Sys_StaticPressure_Struct.Pressure_Hi_Temp")
            .Item(25, 1) = TempToView(m_objSystemParameters.Pressure.Pressure_Hi_Temp)

            .Item(26, 0) = Language("Sys_StaticPressure_Struct.PressEmergencyDelay")
            .Item(26, 1) = m_objSystemParameters.Pressure.PressEmergencyDelay

            .Item(27, 0) = Language("Sys_StaticPressure_Struct.EmergecyOpen")
            .Item(27, 1) = m_objSystemParameters.Pressure.EmergecyOpen

            .Item(28, 0) = Language("Sys_StaticPressure_Struct.Min_Level_Low_Press")
            .Item(28, 1) = m_objSystemParameters.Pressure.Min_Level_Low_Press

            .Item(29, 0) = Language("Sys_StaticPressure_Struct.Tunnel_Low_Press")
            .Item(29, 1) = m_objSystemParameters.Pressure.Tunnel_Low_Press

            .Item(30, 0) = Language("Sys_StaticPressure_Struct.Press_Produce_Time")
            .Item(30, 1) = m_objSystemParameters.Pressure.Press_Produce_Time


            'Ventilation Level Settings
            ReDim Preserve header_rows(6)
            header_rows(6) = 31
            .Item(31, 1) = ""
            .Item(31, 0) = Language("Sys_Param_Vent_Level_Header")

            .Item(32, 0) = Language("Sys_VentLevels_Struct.Max_levels")
            .Item(32, 1) = m_objSystemParameters.Vent_Level.Max_levels

            .Item(33, 0) = Language("Sys_VentLevels_Struct.First_Tunnel_Level")
            .Item(33, 1) = m_objSystemParameters.Vent_Level.First_Tunnel_Level

            .Item(34, 0) = Language("Sys_VentLevels_Struct.Max_Fan_To_Tunnel")
            .Item(34, 1) = m_objSystemParameters.Vent_Level.Max_Fan_To_Tunnel

            .Item(35, 0) = Language("Sys_VentLevels_Struct.Diff_To_Exit_Tunnel")
            ' Both tunnel-exit values, including T_Out_To_Exit_Tunnel, pass through DiffToView
            ' rather than TempToView.
            .Item(35, 1) = DiffToView(m_objSystemParameters.Vent_Level.Diff_To_Exit_Tunnel)

            .Item(36, 0) = Language("Sys_VentLevels_Struct.T_Out_To_Exit_Tunnel")
            .Item(36, 1) = DiffToView(m_objSystemParameters.Vent_Level.T_Out_To_Exit_Tunnel)

            .Item(37, 0) = Language("Sys_VentLevels_Struct.High_Level_Delay")
            .Item(37, 1) = m_objSystemParameters.Vent_Level.High_Level_Delay

            .Item(38, 0) = Language("Sys_VentLevels_Struct.Low_Level_Delay")
            .Item(38, 1) = m_objSystemParameters.Vent_Level.Low_Level_Delay

            .Item(39, 0) = Language("Sys_VentLevels_Struct.Cycle_Time_Sec")
            .Item(39, 1) = m_objSystemParameters.Vent_Level.Cycle_Time_Sec

            .Item(40, 0) = Language("Sys_VentLevels_Struct.Tunnel_Exit_Delay")
            .Item(40, 1) = m_objSystemParameters.Vent_Level.Tunnel_Exit_Delay


            'Curtains Setup
            ReDim Preserve header_rows(7)
            header_rows(7) = 41
            .Item(41, 1) = ""
            .Item(41, 0) = Language("Sys_Param_Curtains_Header")

            .Item(42, 0) = Language("Sys_CurtainsSetup_Struct.Curtain_Step")
            .Item(42, 1) = m_objSystemParameters.Curtains.Curtain_Step

            .Item(43, 0) = Language("Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan")
            .Item(43, 1) = m_objSystemParameters.Curtains.TR_Curt_Stop_Fan

            .Item(44, 0) = Language("Sys_CurtainsSetup_Struct.Inlet2_Day")
            .Item(44, 1) = m_objSystemParameters.Curtains.Inlet2_Day

            .Item(45, 0) = Language("Sys_CurtainsSetup_Struct.Inlet2_Level")
            .Item(45, 1) = m_objSystemParameters.Curtains.Inlet2_Level

            .Item(46, 0) = Language("Sys_CurtainsSetup_Struct.Attic_To_Day")
            .Item(46, 1) = m_objSystemParameters.Curtains.Attic_To_Day

            .Item(47, 0) = Language("Sys_CurtainsSetup_Struct.Attic_To_Level")
            .Item(47, 1) = m_objSystemParameters.Curtains.Attic_To_Level

            .Item(48, 0) = Language("Sys_CurtainsSetup_Struct.TemperatureToDisableAttic")
            ' TemperatureToDisableAttic is the only curtain value converted with TempToView; the
            ' other curtain fields are shown as stored.
            .Item(48, 1) = TempToView(m_objSystemParameters.Curtains.TemperatureToDisableAttic)

            .Item(49, 0) = Language("Sys_CurtainsSetup_Struct.Inlet2_Calib")
            .Item(49, 1) = m_objSystemParameters.Curtains.Inlet2_Calib


            'Cooling Pad
            .Item(50, 1) = ""
            ReDim Preserve header_rows(8)
            header_rows(8) = 50

            .Item(50, 0) = Language("Sys_Param_Cool_Pad_Header")

            .Item(51, 0) = Language("Sys_CoolPad_Struct.Cool_Temp_Hyst")
            .Item(51, 1) = DiffToView(m_objSystemParameters.Cool_Pad.Cool_Temp_Hyst)

            .Item(52, 0) = Language("Sys_CoolPad_Struct.Cool_Hum_Hyst")
            ' Cool_Hum_Hyst is formatted with the "0.0" custom pattern, giving one decimal place,
            ' e.g. 5 becomes "5.0" and 12.34 becomes "12.3"; unlike most value cells, this one
            ' receives a string.
            .Item(52, 1) = String.Format("{0:0.0}", m_objSystemParameters.Cool_Pad.Cool_Hum_Hyst)

            .Item(53, 0) = Language("Sys_CoolPad_Struct.Cool_Flush_Time")
            ' Cool_Flush_Time passes through Utilities.FromNumToTime instead of being shown as a
            ' plain number, while the flush duration on the next row is shown as stored.
            .Item(53, 1) = Utilities.FromNumToTime(m_objSystemParameters.Cool_Pad.Cool_Flush_Time)

            .Item(54, 0) = Language("Sys_CoolPad_Struct.Cool_Flush_Duration")
            .Item(54, 1) = m_objSystemParameters.Cool_Pad.Cool_Flush_Duration

            .Item(55, 0) = Language("Sys_CoolPad_Struct.Cool_Min_Level")
            .Item(55, 1) = m_objSystemParameters.Cool_Pad.Cool_Min_Level


            'Foggers
            ReDim Preserve header_rows(9)
            header_rows(9) = 56
            .Item(56, 1) = ""

            .Item(56, 0) = Language("Sys_Param_Foggers_Header")

            .Item(57, 0) = Language("Sys_Foggers_Struct.Foog_Temp_Hyst")
            .Item(57, 1) = DiffToView(m_objSystemParameters.Foggers.Foog_Temp_Hyst)

            .Item(58, 0) = Language("Sys_Foggers_Struct.Foog_Hum_Hyst")
            ' Foog_Hum_Hyst is shown as stored, without the one-decimal formatting used for the
            ' cooling pad's humidity hysteresis on row 52.
            .Item(58, 1) = m_objSystemParameters.Foggers.Foog_Hum_Hyst

            .Item(59, 0) = Language("Sys_Foggers_Struct.FoggMinLevel")
            .Item(59, 1) = m_objSystemParameters.Foggers.FoggMinLevel

            .Item(60, 0) = Language("Sys_Foggers_Struct.FoggMaxLevel")
            .Item(60, 1) = m_objSystemParameters.Foggers.FoggMaxLevel
            'Lights
            .Item(61, 1) = ""
            ReDim Preserve header_rows(10)
            header_rows(10) = 61

            .Item(61, 0) = Language("Sys_Param_Lights_Header")

            .Item(62, 0) = Language("Sys_Light_Struct.Sunrise")
            .Item(62, 1) = m_objSystemParameters.Light.Sunrise

            .Item(63, 0) = Language("Sys_Light_Struct.Sunset")
            .Item(63, 1) = m_objSystemParameters.Light.Sunset

            .Item(64, 0) = Language("Sys_Light_Struct.SpikeDay")
            ' The caption keys for rows 64 to 67 use Spike names, while the values come from the
            ' Increase_ fields; each caption is paired with the field on the same row.
            .Item(64, 1) = m_objSystemParameters.Light.Increase_Day

            .Item(65, 0) = Language("Sys_Light_Struct.SpikeCycle")
            .Item(65, 1) = m_objSystemParameters.Light.Increase_Cycle

            .Item(66, 0) = Language("Sys_Light_Struct.SpikeTime")
            .Item(66, 1) = m_objSystemParameters.Light.Increase_Time

            .Item(67, 0) = Language("Sys_Light_Struct.SpikeAdd")
            .Item(67, 1) = m_objSystemParameters.Light.Increase_Addition

            'Feed Silos
            ReDim Preserve header_rows(11)

            header_rows(11) = 68
            .Item(68, 1) = ""
            .Item(68, 0) = Language("Sys_Param_Feed_Header")

            ' One caption text serves both bins: the "#" placeholder in the localized string is
            ' replaced with the bin number. For example, a text "Feed in bin #" would read "Feed
            ' in bin 1" here and "Feed in bin 2" on row 70.
            .Item(69, 0) = (Language("Sys_FeedInv_Struct.Total_Feed_In_Bin").ToString).Replace("#", "1")
            ' Bin weights are read from m_snlArrayFeedInventory at indexes 0 and 1, passed through
            ' WeightToView, and then given to RoundNumber with 0 as its second argument.
            .Item(69, 1) = RoundNumber(WeightToView(m_snlArrayFeedInventory(0)), 0)

            .Item(70, 0) = (Language("Sys_FeedInv_Struct.Total_Feed_In_Bin").ToString).Replace("#", "2")
            .Item(70, 1) = RoundNumber(WeightToView(m_snlArrayFeedInventory(1)), 0)

            .Item(71, 0) = Language("Sys_FeedInv_Struct.Active_Silo")
            ' ActiveSilo selects an entry of m_strListActiveFeeder by index, so it has to be a
            ' valid position in that list.
            .Item(71, 1) = m_strListActiveFeeder(m_objSystemParameters.ActiveSilo)

            'Mini Emergency
            ReDim Preserve header_rows(12)
            header_rows(12) = 72
            .Item(72, 1) = ""

            .Item(72, 0) = Language("Sys_Param_Emergency_Header")

            .Item(73, 0) = Language("Sys_EmergencySet_Struct.Back_High_Diff")
            .Item(73, 1) = DiffToView(m_objSystemParameters.Emergency.Back_High_Diff)

            .Item(74, 0) = Language("Sys_EmergencySet_Struct.Backup_Low_Diff")
            .Item(74, 1) = DiffToView(m_objSystemParameters.Emergency.Backup_Low_Diff)

            .Item(75, 0) = Language("Sys_EmergencySet_Struct.MV_Day_1_On")
            .Item(75, 1) = m_objSystemParameters.Emergency.MV_Day_1_On

            .Item(76, 0) = Language("Sys_EmergencySet_Struct.MV_Day_1_Off")
            .Item(76, 1) = m_objSystemParameters.Emergency.MV_Day_1_Off

            .Item(77, 0) = Language("Sys_EmergencySet_Struct.MV_Day_50_On")
            .Item(77, 1) = m_objSystemParameters.Emergency.MV_Day_50_On

            .Item(78, 0) = Language("Sys_EmergencySet_Struct.MV_Day_50_Off")
            .Item(78, 1) = m_objSystemParameters.Emergency.MV_Day_50_Off

            .Item(79, 0) = Language("Sys_EmergencySet_Struct.Fans_Delay")
            .Item(79, 1) = m_objSystemParameters.Emergency.Fans_Delay

            'Alarm Settings 
            ReDim Preserve header_rows(13)
            ' Rows 80 and 81 close the layout; any row after 81 keeps the PP_Set_Points caption
            ' from the first loop and whatever value cell the grid already held.
            header_rows(13) = 80

            .Item(80, 1) = ""
            .Item(80, 0) = Language("Sys_Param_Alarm_Header")

            .Item(81, 0) = Language("Sys_Alarm_Setting_Struct.Advanced")
            ' AlarmMode uses the PP_Yes_No prefix, so the advanced alarm setting appears as the
            ' localized yes/no text for its stored number.
            .Item(81, 1) = Language("PP_Yes_No" & m_objSystemParameters.AlarmMode)

        End With
    End Sub


#End Region
End Class
