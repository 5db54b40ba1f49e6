' Fills a two-column parameter grid from m_objSystemParameters: column 0 gets a localized label
' for every row and column 1 gets the current value, converted to display units or to localized
' text. Section-heading rows get an empty value cell, and their row indexes are stored in
' header_rows so other code can tell headings from editable rows. Option Strict Off lets numeric
' fields go straight into grid cells and be concatenated into language keys without explicit
' conversions.
Option Strict Off
Option Explicit On

Imports DalnoMex

Partial Public Class SystemParameters
    Inherits SolnoLio.cPlatinumTable

    ''' <summary>
    ''' Value cells are written at fixed row indexes up to 78, so the grid needs at least 79 rows,
    ''' while labels are written for every row below m_intTableTotalRows.
    ''' </summary>
    Private Sub UpdateDataGridVer5P(ByRef dg_table As datagridTable)
        Dim dg_header = dg_table

        ' Resets header_rows to a single element before any heading index is recorded; each later
        ' ReDim Preserve grows it and keeps the indexes already stored.
        ReDim header_rows(0)


        ' Label keys are not numbered the same as rows, because the key numbers 31 and 53 are
        ' never used.
        For i As Integer = 0 To m_intTableTotalRows - 1 Step +1
            ' Rows 0 to 30 use their own number as the key suffix, for example row 30 reads
            ' "PP_Set_Points30".
            If i < 31 Then
                dg_header(i, 0) = Language.Item(CStr("PP_Set_Points" & CStr(i)))
            ElseIf i < 52 Then
                dg_header(i, 0) = Language.Item(CStr("PP_Set_Points" & CStr(i + 1)))
            Else
                ' Row 52 maps straight to key 54, and later rows shift by two, so row 53 reads
                ' "PP_Set_Points55" and row 78 reads "PP_Set_Points80".
                If i = 52 Then
                    dg_header(i, 0) = Language.Item("PP_Set_Points54")
                Else
                    dg_header(i, 0) = Language.Item(CStr("PP_Set_Points" & CStr(i + 2)))
                End If
            End If
        Next

        dg_header(0, 1) = ""
        ' Each section repeats this pattern: a blank value cell at the heading row, with that row
        ' index saved in the next header_rows slot.
        ReDim Preserve header_rows(0)
        header_rows(0) = 0

        ' Temperature differences go through DiffToView so they are shown in the display unit, not
        ' in the stored form.
        dg_header(1, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Offset)
        dg_header(2, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Reminder)
        dg_header(3, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Target_Hyst)
        dg_header(4, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Heater_Hyst)
        dg_header(5, 1) = m_objSystemParameters.Temp_Curve.Temp_Comp_Percent
        dg_header(6, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Fast_Cool_respond)
        ' Enumerated settings become text by appending the stored number to a key prefix, for
        ' example Min_Heater = 2 looks up "PP_Min_Vent_Combo2".
        dg_header(7, 1) = Language.Item("PP_Min_Vent_Combo" & m_objSystemParameters.Temp_Curve.Min_Heater)
        dg_header(8, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Non_Brood_diff)


        dg_header(9, 1) = ""
        ReDim Preserve header_rows(1)
        header_rows(1) = 9

        dg_header(10, 1) = DiffToView(m_objSystemParameters.Rad_Heat.Rad_Diff)
        dg_header(11, 1) = DiffToView(m_objSystemParameters.Rad_Heat.High_Rad_Diff)
        dg_header(12, 1) = m_objSystemParameters.Rad_Heat.Ignition_Rad_Time


        dg_header(13, 1) = ""
        ReDim Preserve header_rows(2)
        header_rows(2) = 13

        dg_header(14, 1) = m_objSystemParameters.Humidity.Humidity_Hyst
        ' A yes/no flag is shown the same way, by appending the stored value to "PP_Yes_No".
        dg_header(15, 1) = Language.Item("PP_Yes_No" & m_objSystemParameters.Humidity.Humidity_Below_heat)


        dg_header(16, 1) = ""
        ReDim Preserve header_rows(4)
        header_rows(4) = 16

        dg_header(17, 1) = DiffToView(m_objSystemParameters.Min_Max_Level.Soft_Diff)
        ' Temp_Choice is used as an index into the list of sensor-choice texts, so it must stay
        ' within that list's range.
        dg_header(18, 1) = m_listStrInOutAtticText.Item(CInt(m_objSystemParameters.Min_Max_Level.Temp_Choice))

        dg_header(19, 1) = ""
        ReDim Preserve header_rows(5)
        header_rows(5) = 19

        dg_header(20, 1) = m_objSystemParameters.Pressure.Wind_Gust
        dg_header(21, 1) = Language.Item("PP_Yes_No" & m_objSystemParameters.Pressure.Tunnel_press)
        dg_header(22, 1) = Language.Item("PP_Yes_No" & m_objSystemParameters.Pressure.TransitionTunnel)
        dg_header(23, 1) = Language.Item("PP_Min_Vent_Press_Combo" & m_objSystemParameters.Pressure.SideVent)
        dg_header(24, 1) = TempToView(m_objSystemParameters.Pressure.Pressure_Low_Temp, False)
        dg_header(25, 1) = TempToView(m_objSystemParameters.Pressure.Pressure_Hi_Temp, False)
        dg_header(26, 1) = m_objSystemParameters.Pressure.PressEmergencyDelay
        dg_header(27, 1) = m_objSystemParameters.Pressure.EmergecyOpen
        dg_header(28, 1) = m_objSystemParameters.Pressure.Min_Level_Low_Press
        dg_header(29, 1) = m_objSystemParameters.Pressure.Tunnel_Low_Press
        dg_header(30, 1) = m_objSystemParameters.Pressure.Press_Produce_Time

        ' Here the heading index is saved before its cell is blanked; the order does not matter
        ' because the two steps are independent.
        ReDim Preserve header_rows(6)
        header_rows(6) = 31
        dg_header(31, 1) = ""

        dg_header(32, 1) = m_objSystemParameters.Vent_Level.Max_levels
        dg_header(33, 1) = m_objSystemParameters.Vent_Level.First_Tunnel_Level
        dg_header(34, 1) = m_objSystemParameters.Vent_Level.Max_Fan_To_Tunnel
        dg_header(35, 1) = DiffToView(m_objSystemParameters.Vent_Level.Diff_To_Exit_Tunnel)
        dg_header(36, 1) = DiffToView(m_objSystemParameters.Vent_Level.T_Out_To_Exit_Tunnel)
        dg_header(37, 1) = m_objSystemParameters.Vent_Level.High_Level_Delay
        dg_header(38, 1) = m_objSystemParameters.Vent_Level.Low_Level_Delay
        dg_header(39, 1) = m_objSystemParameters.Vent_Level.Cycle_Time_Sec
        dg_header(40, 1) = m_objSystemParameters.Vent_Level.Tunnel_Exit_Delay

        ReDim Preserve header_rows(7)
        header_rows(7) = 41
        dg_header(41, 1) = ""

        dg_header(42, 1) = m_objSystemParameters.Curtains.Curtain_Step
        dg_header(43, 1) = m_objSystemParameters.Curtains.TR_Curt_Stop_Fan
        dg_header(44, 1) = m_objSystemParameters.Curtains.Inlet2_Day
        dg_header(45, 1) = m_objSystemParameters.Curtains.Inlet2_Level
        dg_header(46, 1) = m_objSystemParameters.Curtains.Inlet2_Calib

        dg_header(47, 1) = ""
        ReDim Preserve header_rows(8)
        header_rows(8) = 47


        dg_header(48, 1) = DiffToView(m_objSystemParameters.Cool_Pad.Cool_Temp_Hyst)
        ' The humidity hysteresis is always shown with one decimal, for example 2.35 becomes "2.4"
        ' or 2.3 becomes "2.3".
        dg_header(49, 1) = String.Format("{0:0.0}", m_objSystemParameters.Cool_Pad.Cool_Hum_Hyst)
        ' The flush time is stored as a number and converted to a time string by FromNumToTime.
        dg_header(50, 1) = FromNumToTime(m_objSystemParameters.Cool_Pad.Cool_Flush_Time)
        dg_header(51, 1) = m_objSystemParameters.Cool_Pad.Cool_Flush_Duration
        dg_header(52, 1) = m_objSystemParameters.Cool_Pad.Cool_Min_Level

        ReDim Preserve header_rows(9)
        header_rows(9) = 53
        dg_header(53, 1) = ""

        dg_header(54, 1) = DiffToView(m_objSystemParameters.Foggers.Foog_Temp_Hyst)
        dg_header(55, 1) = m_objSystemParameters.Foggers.Foog_Hum_Hyst
        dg_header(56, 1) = m_objSystemParameters.Foggers.FoggMinLevel
        dg_header(57, 1) = m_objSystemParameters.Foggers.FoggMaxLevel

        dg_header(58, 1) = "" 'Sunrise/Sunset
        ReDim Preserve header_rows(10)
        header_rows(10) = 58


        dg_header(59, 1) = m_objSystemParameters.Light.Sunrise
        dg_header(60, 1) = m_objSystemParameters.Light.Sunset
        dg_header(61, 1) = m_objSystemParameters.Light.Increase_Day
        dg_header(62, 1) = m_objSystemParameters.Light.Increase_Cycle
        dg_header(63, 1) = m_objSystemParameters.Light.Increase_Time
        dg_header(64, 1) = m_objSystemParameters.Light.Increase_Addition

        ReDim Preserve header_rows(11)
        header_rows(11) = 65
        dg_header(65, 1) = ""

        ' Both silo inventories are converted to the display weight unit and then rounded to whole
        ' numbers.
        dg_header(66, 1) = RoundNumber(WeightToView(m_snlArrayFeedInventory(0), False), 0)
        dg_header(67, 1) = RoundNumber(WeightToView(m_snlArrayFeedInventory(1), False), 0)
        ' ActiveSilo selects the feeder name by index from m_strListActiveFeeder.
        dg_header(68, 1) = m_strListActiveFeeder.Item(m_objSystemParameters.ActiveSilo)

        ReDim Preserve header_rows(12)
        header_rows(12) = 69
        dg_header(69, 1) = ""

        dg_header(70, 1) = DiffToView(m_objSystemParameters.Emergency.Back_High_Diff)
        dg_header(71, 1) = DiffToView(m_objSystemParameters.Emergency.Backup_Low_Diff)
        dg_header(72, 1) = m_objSystemParameters.Emergency.MV_Day_1_On
        dg_header(73, 1) = m_objSystemParameters.Emergency.MV_Day_1_Off
        dg_header(74, 1) = m_objSystemParameters.Emergency.MV_Day_50_On
        dg_header(75, 1) = m_objSystemParameters.Emergency.MV_Day_50_Off
        dg_header(76, 1) = m_objSystemParameters.Emergency.Fans_Delay

        ReDim Preserve header_rows(13)
        header_rows(13) = 77
        dg_header(77, 1) = ""

        'AlarmMode
        dg_header(78, 1) = Language.Item("PP_Yes_No" & m_objSystemParameters.AlarmMode)

        ' Only the local variable dg_header is cleared here; the dg_table parameter itself is not
        ' reassigned.
        dg_header = Nothing
    End Sub


End Class
