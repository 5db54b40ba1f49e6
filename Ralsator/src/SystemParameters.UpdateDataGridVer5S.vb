' Fills a two-column parameter grid from m_objSystemParameters and the feed arrays. Column 0 gets
' translated row labels, and column 1 gets the matching values in fixed row order, grouped into
' sections. Each section starts with a header row whose value cell is blank, and that row's index
' is appended to header_rows. Values are either copied as they are, passed through converters such
' as DiffToView or WeightToView, or turned into text by a Language lookup whose key is a prefix
' joined to the stored number.
Option Explicit On

Imports System.Data.OleDb
Imports SolnoLio.cPlatinumTable
Imports DalnoMex
Imports System
Imports System.Windows
Imports System.Windows.Forms


Partial Public Class SystemParameters
    Inherits SolnoLio.cPlatinumTable

    ''' <summary>
    ''' Rows are written by fixed index up to 65, so dg_table must already hold at least 66 rows and
    ''' two columns. The label loop also needs m_intTableTotalRows to be no larger than the row
    ''' count.
    ''' </summary>
    Private Sub UpdateDataGridVer5S(ByRef dg_table As datagridTable)
        Dim i As Integer

        With dg_table
            'reset the list
            ReDim header_rows(0)
            'Set Tempreture
            For i = 0 To m_intTableTotalRows - 1
                ' Each label key is the prefix plus the row index, so row 4 reads
                ' "PP_S_Set_Points4".
                .Item(i, 0) = Language("PP_S_Set_Points" & i)
            Next
            ' The array was just sized to one slot, so this leaves header_rows with a single slot
            ' for the first header index.
            ReDim Preserve header_rows(0)
            ' Row 0 is the first section header, and its value cell is cleared on the next line.
            header_rows(0) = 0
            .Item(0, 1) = ""
            'Temp Offset
            .Item(1, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Offset)
            'Temp Reminder
            .Item(2, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Reminder)
            'Vent Max Wind Stop
            ReDim Preserve header_rows(1)
            ' header_rows grows by one slot per section through ReDim Preserve, which keeps the
            ' indexes already stored. Its entries therefore stay in ascending row order.
            header_rows(1) = 3
            .Item(3, 1) = ""
            .Item(4, 1) = m_objSystemParameters.Pressure.Wind_Gust
            ' Choice values become lookup keys, so a Tunnel_press of 1 reads the text for
            ' "PP_Yes_No1".
            .Item(5, 1) = Language("PP_Yes_No" & m_objSystemParameters.Pressure.Tunnel_press)
            .Item(6, 1) = Language("PP_Yes_No" & m_objSystemParameters.Pressure.TransitionTunnel)
            .Item(7, 1) = Language("PP_Min_Vent_Press_Combo" & m_objSystemParameters.Pressure.SideVent)
            .Item(8, 1) = m_objSystemParameters.Pressure.PressEmergencyDelay
            .Item(9, 1) = m_objSystemParameters.Pressure.EmergecyOpen
            .Item(10, 1) = m_objSystemParameters.Pressure.STD_MinTunLevel
            .Item(11, 1) = m_objSystemParameters.Pressure.TR_Start_Fan
            .Item(12, 1) = Language("PP_Slow_Fast" & m_objSystemParameters.Pressure.Motor)
            .Item(13, 1) = m_objSystemParameters.Pressure.Press_Produce_Time
            'Pressure Mode End
            'Min Vent Mode Start
            ReDim Preserve header_rows(2)
            header_rows(2) = 14
            .Item(14, 1) = ""

            ' Curtain is a bit mask, and rows 15 to 19 each show one of its low five bits. Masking
            ' and then dividing by the bit's value gives 0 or 1. For example, with Curtain = 10
            ' (binary 01010), row 15 gives 10 And 1 = 0, row 16 gives (10 And 2)/2 = 1, and row 18
            ' gives (10 And 8)/8 = 1.
            .Item(15, 1) = Language("PP_Yes_No" & (m_objSystemParameters.Min_Vent.Curtain And 1))
            .Item(16, 1) = Language("PP_Yes_No" & (m_objSystemParameters.Min_Vent.Curtain And 2) / 2)
            .Item(17, 1) = Language("PP_Yes_No" & (m_objSystemParameters.Min_Vent.Curtain And 4) / 4)
            .Item(18, 1) = Language("PP_Yes_No" & (m_objSystemParameters.Min_Vent.Curtain And 8) / 8)
            .Item(19, 1) = Language("PP_Yes_No" & (m_objSystemParameters.Min_Vent.Curtain And 16) / 16)

            'Vent Mode Start
            ReDim Preserve header_rows(3)
            header_rows(3) = 20
            .Item(20, 1) = ""

            .Item(21, 1) = m_objSystemParameters.Temp_Curve.Min_Tun_Fan_On
            .Item(22, 1) = m_objSystemParameters.Vent_Level.Tunnel_Exit_Delay
            .Item(23, 1) = DiffToView(m_objSystemParameters.Temp_Curve.Non_Brood_diff)
            'Vent Mode End
            'Stir fan Mode Start 
            ReDim Preserve header_rows(4)
            header_rows(4) = 24
            .Item(24, 1) = ""

            .Item(25, 1) = m_objSystemParameters.Stir_Fan.Stir_Dev
            .Item(26, 1) = m_objSystemParameters.Stir_Fan.stir_Duration
            .Item(27, 1) = Language("PP_Stop_Cont" & m_objSystemParameters.Stir_Fan.StirFlag)
            'Stir Fan Mode End
            'Radiant Heat Mode Start
            ReDim Preserve header_rows(5)
            header_rows(5) = 28
            .Item(28, 1) = ""

            ' Temperature differences pass through DiffToView for display, like the offset and
            ' reminder rows.
            .Item(29, 1) = DiffToView(m_objSystemParameters.Rad_Heat.High_Rad_Diff)
            .Item(30, 1) = m_objSystemParameters.Rad_Heat.Ignition_Rad_Time
            'Radiant Heat Mode end
            ReDim Preserve header_rows(6)
            header_rows(6) = 31
            .Item(31, 1) = ""

            .Item(32, 1) = DiffToView(m_objSystemParameters.Cool_Pad.Cool_Temp_Hyst)
            .Item(33, 1) = m_objSystemParameters.Cool_Pad.Cool_Hum_Hyst
            ' The flush time is shown through Utilities.FromNumToTime rather than as the raw
            ' stored number.
            .Item(34, 1) = Utilities.FromNumToTime(m_objSystemParameters.Cool_Pad.Cool_Flush_Time)
            .Item(35, 1) = m_objSystemParameters.Cool_Pad.Cool_Flush_Duration
            'Cooling Mode end
            'Auto Curtains Mode Start
            ReDim Preserve header_rows(7)
            header_rows(7) = 36
            .Item(36, 1) = ""

            .Item(37, 1) = m_objSystemParameters.Curtains.Step_Size
            .Item(38, 1) = m_objSystemParameters.Curtains.Curtain_Step
            .Item(39, 1) = m_objSystemParameters.Curtains.Stage_Delay
            .Item(40, 1) = m_objSystemParameters.Curtains.TR_Curt_Stop_Fan
            .Item(41, 1) = m_objSystemParameters.Curtains.Curt_Stop_Fan
            .Item(42, 1) = Language("PP_Yes_No" & m_objSystemParameters.Curtains.CurtRelayLock)
            'Auto Curtains Mode End
            'Humidity START
            ReDim Preserve header_rows(8)
            header_rows(8) = 43
            .Item(43, 1) = ""
            .Item(44, 1) = m_objSystemParameters.Humidity.Humidity_Hyst
            'Humidity End
            'Light  Mode Start
            ReDim Preserve header_rows(9)
            header_rows(9) = 45
            .Item(45, 1) = ""

            .Item(46, 1) = m_objSystemParameters.Light.Sunrise
            .Item(47, 1) = m_objSystemParameters.Light.Sunset
            .Item(48, 1) = m_objSystemParameters.Light.Increase_Day
            .Item(49, 1) = m_objSystemParameters.Light.Increase_Cycle
            .Item(50, 1) = m_objSystemParameters.Light.Increase_Time
            .Item(51, 1) = m_objSystemParameters.Light.Increase_Addition
            'Light Mode End
            'Feed Mode Start
            ReDim Preserve header_rows(10)
            header_rows(10) = 52
            .Item(52, 1) = ""
            ' Both feed inventory entries are converted with WeightToView and then rounded to zero
            ' places before display. m_snlArrayFeedInventory must hold at least two elements.
            .Item(53, 1) = RoundNumber(WeightToView(m_snlArrayFeedInventory(0), False), 0)
            .Item(54, 1) = RoundNumber(WeightToView(m_snlArrayFeedInventory(1), False), 0)
            ' ActiveSilo is used directly as an index into m_strListActiveFeeder, so it must fall
            ' inside that list's range.
            .Item(55, 1) = m_strListActiveFeeder.Item(m_objSystemParameters.ActiveSilo)
            'Feed Mode End
            'Emerg Mode Start
            ReDim Preserve header_rows(11)
            header_rows(11) = 56
            .Item(56, 1) = ""
            .Item(57, 1) = DiffToView(m_objSystemParameters.Emergency.Back_High_Diff)
            .Item(58, 1) = DiffToView(m_objSystemParameters.Emergency.Backup_Low_Diff)
            .Item(59, 1) = m_objSystemParameters.Emergency.MV_Day_1_On
            .Item(60, 1) = m_objSystemParameters.Emergency.MV_Day_1_Off
            .Item(61, 1) = m_objSystemParameters.Emergency.MV_Day_50_On
            .Item(62, 1) = m_objSystemParameters.Emergency.MV_Day_50_Off
            .Item(63, 1) = m_objSystemParameters.Emergency.Fans_Delay
            'Emergency Mode End
            'Alarms Mode Start
            ReDim Preserve header_rows(12)
            header_rows(12) = 64
            .Item(64, 1) = ""
            ' Row 65 is the last row written, showing AlarmMode as a Yes/No lookup. Any table rows
            ' past it keep whatever values they already had.
            .Item(65, 1) = Language("PP_Yes_No" & m_objSystemParameters.AlarmMode)
        End With

    End Sub

End Class
