Option Explicit On

Imports DalnoMex
Imports SolnoLio

Partial Public Class AlarmSetting
    Inherits cTable

    ''' <summary>
    ''' Set in InitializeTable and Nothing until then. Every Advanced check dereferences it.
    ''' </summary>
    Private m_objSys_Alarm_Setting As Sys_Alarm_Setting
    Private alarm_set_comm As alarm_set_comm_Struct

    Sub New()

        ' Call the New sub of the base class
        MyBase.New()

        ' Setup the base class variables.
        m_intTableCommandID = 51      ' Menu_3_5
        _ShowColumnsHeader = False

        ' Set the table name
        m_strTableName = "Menu_3_5P"

        ' Done in the constructor so the structure is ready before CopyData or the grid methods
        ' touch it.
        Call alarm_set_comm.Initialize()

#If D_ND = 0 Then
        ' Compiled in only when D_ND is 0.
        enable_send_to = True
#End If

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, _
            Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        ' Call the base class first.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Find the related Objects
        For i As Integer = 0 To _RelatedObjects.Count - 1
            ' Matching is by type name as a string. If the class is renamed,
            ' m_objSys_Alarm_Setting stays Nothing and the Advanced checks throw. If several
            ' objects match, the last one wins.
            Select Case _RelatedObjects(i).GetType().Name
                Case "Sys_Alarm_Setting"
                    m_objSys_Alarm_Setting = CType(_RelatedObjects(i), Sys_Alarm_Setting)
            End Select
        Next

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' Only table version 6 is copied. Any other version leaves both the structure and conv_buf
        ' untouched.
        If Table_Version = 6 Then
            Call CopyDataVer6(data_direction)
            Exit Sub
        End If
    End Sub

    Private Sub CopyDataVer6(ByVal data_direction As DataDirection)

        ' Field order here is the byte layout of the device buffer. Moving, adding or removing a
        ' call shifts every field after it, so the same order must hold for both directions. Index
        ' starts at 1, so byte 0 of conv_buf is never read or written here.
        Dim index As Integer = 1

        Try

            ' ElementConverter advances index past each field, so each call starts where the
            ' previous one ended. IsBigEndian decides the byte order of the multi-byte fields.
            Call ElementConverter(conv_buf, alarm_set_comm.Alarm_Snooze, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Alarm_test_day, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Feed_OverFlow_Delay_min, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Feed_OverFlow_Relay, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.OverFlow_Light, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.OverFlow_Delay, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.OverFlow_ExDelay, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Shortage_Light, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Shortage_Delay, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Dry_Alarm_Relay(0), data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Dry_Alarm_Relay(1), data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Dry_Alarm_Relay(2), data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Dry_Alarm_Relay(3), data_direction, index, IsBigEndian)
            ' Dummy keeps its slot in the sequence. Dropping it would move every field read after
            ' it.
            Call ElementConverter(conv_buf, alarm_set_comm.Dummy, data_direction, index, IsBigEndian)

            Call ElementConverter(conv_buf, alarm_set_comm.Alarm_Delay, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Alarm_Test_Begin, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Alarm_Test_Sec, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Dry_Alarm_Delay, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Low_Feed_Begin, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Low_Feed_End, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Day1_Curve, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Day2_Curve, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Shortage_Begin, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Shortage_End, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Scales_Fault(0), data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Scales_Fault(1), data_direction, index, IsBigEndian)

            Call ElementConverter(conv_buf, alarm_set_comm.OverFlow_At1, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.OverFlow_At2, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.OverFlow_At_Night, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Shortage, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Low_Feed_1, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Low_Feed_2, data_direction, index, IsBigEndian)

            Call ElementConverter(conv_buf, alarm_set_comm.Circuit_Temp, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Sens_Low_Alarm_Diff, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Sens_High_Alarm_Diff, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Sens_Low_Temp_Limit, data_direction, index, IsBigEndian)
            Call ElementConverter(conv_buf, alarm_set_comm.Sens_high_Temp_Limit, data_direction, index, IsBigEndian)


        Catch Err As Exception
            ' If a conversion throws, the fields before it have already been copied and the ones
            ' after it have not.
            MessageBox.Show(Err.Message, "BirdInventory::CopyDataVer1")
        End Try

    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' Any other version falls through and returns the default False.
        If Table_Version = 6 Then
            Return DisplayDataGridVer6(dg_display)
        Else

        End If
    End Function

    Private Function DisplayDataGridVer6(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        ' Only column 1 is editable, and column 0 holds the row labels.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' Row #0 = Alarm Delay
        ' Row #1 = Alarm TimeOut
        ' Row #2 = Sensors
        ' Row #3 = Low Temperature Limit
        ' Row #4 = High Temperature Limit
        ' Row #5 = Low Temperature Diff
        ' Row #6 = High Temperature Diff
        ' Row #7 = Daily Test
        ' Row #8 = Test Time
        ' Row #9 = Test Day
        ' Row #10 = Test Duration
        ' Row #11 = Feeder Overflow
        ' Row #12 = Feeder OverFlow Delay (min)
        ' Row #13 = Feeder OverFlow Relay Action when using only 1 relay

        dg_display.SetRowAsHeader(2, 0)
        ' Header rows 2, 7 and 11 get empty values in the fill step and are not read back.
        dg_display.SetRowAsHeader(7, 0)
        dg_display.SetRowAsHeader(11, 0)

        Dim CellComboBox As DataGridViewComboBoxCell

        ' Row #9 = Test Day
        CellComboBox = New DataGridViewComboBoxCell()
        dg_display.CellPresentation(9, 1) = CellComboBox
        ' Eight entries, PPE_Day0 to PPE_Day7. The fill step shows Alarm_test_day through the same
        ' keys, so list order must match the stored day value.
        For ctr As Integer = 0 To 7
            dg_display.ComboCellList(9, 1) = Language("PPE_Day" & ctr)
        Next

        ' Row #0 = Alarm Delay
        dg_display.CellFormat(0, 1) = "{0:0}"
        ' Row #1 = Alarm TimeOut
        dg_display.CellFormat(1, 1) = "{0:0}"
        ' Row #3 = Low Temperature Limit
        dg_display.CellFormat(3, 1) = "{0:0.0}"
        ' Row #4 = High Temperature Limit
        dg_display.CellFormat(4, 1) = "{0:0.0}"
        ' Row #5 = Low Temperature Diff
        dg_display.CellFormat(5, 1) = "{0:0.0}"
        ' Row #6 = High Temperature Diff
        dg_display.CellFormat(6, 1) = "{0:0.0}"
        ' Row #8 = Test Time
        dg_display.CellFormat(8, 1) = "{0:00:00}"
        ' Row #10 = Test Duration
        dg_display.CellFormat(10, 1) = "{0:0}"
        ' Row #12 = Feeder OverFlow Delay (min)
        dg_display.CellFormat(12, 1) = "{0:0}"

        ' Row #13 = Feeder OverFlow Relay Action when using only 1 relay
        CellComboBox = New DataGridViewComboBoxCell()
        dg_display.CellPresentation(13, 1) = CellComboBox
        ' Options keyed PPE_Feeder_Off_Combo0 to 2, in the same order the fill step uses to show
        ' Feed_OverFlow_Relay.
        dg_display.ComboCellList(13, 1) = Language("PPE_Feeder_Off_Combo0")
        dg_display.ComboCellList(13, 1) = Language("PPE_Feeder_Off_Combo1")
        dg_display.ComboCellList(13, 1) = Language("PPE_Feeder_Off_Combo2")

        ' Advanced Parameters
        If m_objSys_Alarm_Setting.SysAlarmSetting.Advanced = 1 Then
            ' Row #14 = After RUN (Before processing Advanced Parameters)
            dg_display.SetRowAsHeader(14, 0)
            ' Section headers 14, 19, 28, 34, 37 and 43 match the rows the fill step sets to empty
            ' text.
            dg_display.SetRowAsHeader(19, 0)
            dg_display.SetRowAsHeader(28, 0)
            dg_display.SetRowAsHeader(34, 0)
            dg_display.SetRowAsHeader(37, 0)
            dg_display.SetRowAsHeader(43, 0)

            ' Row #20 = Overflow - Is Enable For Light
            CellComboBox = New DataGridViewComboBoxCell()
            dg_display.CellPresentation(20, 1) = CellComboBox

            ' Order 0 then 1 matches the suffix the fill step builds from OverFlow_Light.
            dg_display.ComboCellList(20, 1) = Language("PPE_Combo_Yes_No0")
            dg_display.ComboCellList(20, 1) = Language("PPE_Combo_Yes_No1")

            ' Row #31 = Shortage - Is Enable For Light
            CellComboBox = New DataGridViewComboBoxCell()
            dg_display.CellPresentation(31, 1) = CellComboBox

            ' Order 0 then 1 matches the suffix the fill step builds from Shortage_Light.
            dg_display.ComboCellList(31, 1) = Language("PPE_Combo_Yes_No0")
            dg_display.ComboCellList(31, 1) = Language("PPE_Combo_Yes_No1")

            ' Row #22 = OverFlow Level Start Warning
            dg_display.CellFormat(22, 1) = "{0:0.0}"
            ' Row #24 = OverFlow Level End Warning
            dg_display.CellFormat(24, 1) = "{0:0.0}"
            ' Row #25 = OverFlow Level At Night
            dg_display.CellFormat(25, 1) = "{0:0.0}"
            ' Row #32 = Shortage Level Start Warning
            dg_display.CellFormat(32, 1) = "{0:0.0}"
            ' Row #44 = Circuit Temperature
            dg_display.CellFormat(44, 1) = "{0:0.0}"

            ' Advanced parameters Time to HH:MM
            dg_display.CellFormat(15, 1) = "{0:00:00}"
            ' Time rows 15, 16, 29, 30, 35 and 36 are the ones filled with FromNumToTime and read
            ' back with FromTimeToNum.
            dg_display.CellFormat(16, 1) = "{0:00:00}"
            dg_display.CellFormat(29, 1) = "{0:00:00}"
            dg_display.CellFormat(30, 1) = "{0:00:00}"
            dg_display.CellFormat(35, 1) = "{0:00:00}"
            dg_display.CellFormat(36, 1) = "{0:00:00}"
        End If

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

        If Table_Version = 6 Then
            m_intTableTotalColumns = 2
            ' Row count must agree with the Advanced tests in the display, fill and read-back
            ' methods. 14 rows are 0 to 13, and 45 rows are 0 to 44.
            If m_objSys_Alarm_Setting.SysAlarmSetting.Advanced = 0 Then
                m_intTableTotalRows = 14
            Else
                m_intTableTotalRows = 45
            End If
            Exit Sub
        End If

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        If Table_Version = 6 Then
            Call UpdateDataGridVer6(dg_table)
            Exit Sub
        End If

    End Sub

    Private Sub UpdateDataGridVer6(ByRef dg_table As datagridTable)

        Try

            ' Labels come from keys PPE_AlarmSet0 up to the row count less one, so each row needs
            ' its own language key. The count is set by SetRowsAndColsNum, which must run first.
            For i As Integer = 0 To m_intTableTotalRows - 1
                dg_table(i, 0, -1) = Language("PPE_AlarmSet" & i)
            Next
            ' Grid order differs from buffer order. A field moved here must also move in
            ' UpdateStructVer6, while CopyDataVer6 keeps its own order.
            dg_table(0, 1, -1) = alarm_set_comm.Alarm_Delay
            dg_table(1, 1, -1) = alarm_set_comm.Alarm_Snooze
            ' Row #2 = Sensors
            dg_table(2, 1, -1) = ""
            dg_table(3, 1, -1) = TempToView(alarm_set_comm.Sens_Low_Temp_Limit, False)
            dg_table(4, 1, -1) = TempToView(alarm_set_comm.Sens_high_Temp_Limit, False)
            ' Diffs use DiffToView, not TempToView. They must stay paired with DiffToTransmit on
            ' read-back.
            dg_table(5, 1, -1) = DiffToView(alarm_set_comm.Sens_Low_Alarm_Diff)
            dg_table(6, 1, -1) = DiffToView(alarm_set_comm.Sens_High_Alarm_Diff)

            ' Row #7 = Daily Test
            dg_table(7, 1, -1) = ""

            ' Row #8 = Test Time to HH:MM
            dg_table(8, 1, -1) = FromNumToTime(alarm_set_comm.Alarm_Test_Begin)

            ' Row #9 = Test Day
            dg_table(9, 1, -1) = Language("PPE_Day" & alarm_set_comm.Alarm_test_day)

            ' Row #10 = Test Duration
            dg_table(10, 1, -1) = alarm_set_comm.Alarm_Test_Sec

            ' Row #11 = Feeder Overflow
            dg_table(11, 1, -1) = ""

            ' Row #12 = Feeder OverFlow Delay (min)
            dg_table(12, 1, -1) = alarm_set_comm.Feed_OverFlow_Delay_min

            ' Row #13 = Feeder OverFlow Relay Action when using only 1 relay
            dg_table(13, 1, -1) = Language("PPE_Feeder_Off_Combo" & alarm_set_comm.Feed_OverFlow_Relay)

            ' Advanced rows exist only when Advanced is 1, matching the 45-row count. Level values
            ' (rows 22, 24, 25, 32) are tenths on the device: a stored 125 shows as 12.5, and the
            ' read-back multiplies by 10 to store 125 again.
            If m_objSys_Alarm_Setting.SysAlarmSetting.Advanced = 1 Then

                ' Row #14
                dg_table(14, 1, -1) = ""

                ' Row #15 = Sounds In LowFeed Hour Start to HH:MM
                dg_table(15, 1, -1) = FromNumToTime(alarm_set_comm.Low_Feed_Begin)
                ' Row #16 = Sounds In LowFeed Hour End
                dg_table(16, 1, -1) = FromNumToTime(alarm_set_comm.Low_Feed_End)
                ' Row #17
                dg_table(17, 1, -1) = alarm_set_comm.Low_Feed_1
                ' Row #18
                dg_table(18, 1, -1) = alarm_set_comm.Low_Feed_2

                ' Row #19 = OverFlow
                dg_table(19, 1, -1) = ""

                ' Row #20 = Overflow - Is Enable For Light
                dg_table(20, 1, -1) = Language("PPE_Combo_Yes_No" & alarm_set_comm.OverFlow_Light)
                ' Row #21 = Day (1/2) Overflow CoolingCurve = Smart Ramp or Limit
                dg_table(21, 1, -1) = alarm_set_comm.Day1_Curve
                ' Row #22 = OverFlow Level Start Warning
                dg_table(22, 1, -1) = alarm_set_comm.OverFlow_At1 / 10
                ' Row #23
                dg_table(23, 1, -1) = alarm_set_comm.Day2_Curve
                ' Row #24 = OverFlow Level End Warning
                dg_table(24, 1, -1) = alarm_set_comm.OverFlow_At2 / 10
                ' Row #25
                dg_table(25, 1, -1) = alarm_set_comm.OverFlow_At_Night / 10
                ' Row #26
                dg_table(26, 1, -1) = alarm_set_comm.OverFlow_Delay
                ' Row #27
                dg_table(27, 1, -1) = alarm_set_comm.OverFlow_ExDelay

                ' Row #28 = Shortage
                dg_table(28, 1, -1) = ""

                ' Row #29 = Sounds For Feeds Hour Start
                dg_table(29, 1, -1) = FromNumToTime(alarm_set_comm.Shortage_Begin)
                ' Row #30 = Sounds For Feeds Hour End
                dg_table(30, 1, -1) = FromNumToTime(alarm_set_comm.Shortage_End)
                ' Row #31 = Shortage - Is Enable For Light
                dg_table(31, 1, -1) = Language("PPE_Combo_Yes_No" & alarm_set_comm.Shortage_Light)
                ' Row #32 = Shortage Level Start Warning
                dg_table(32, 1, -1) = alarm_set_comm.Shortage / 10
                ' Row #33
                dg_table(33, 1, -1) = alarm_set_comm.Shortage_Delay
                ' Row #34 = Scale Fault
                dg_table(34, 1, -1) = ""

                ' Row #35 = hour start
                dg_table(35, 1, -1) = FromNumToTime(alarm_set_comm.Scales_Fault(0))
                ' Row #36 = hour end
                dg_table(36, 1, -1) = FromNumToTime(alarm_set_comm.Scales_Fault(1))

                ' Row #37 = Dry Alarm
                dg_table(37, 1, -1) = ""
                ' Relay rows 38 to 41 map to Dry_Alarm_Relay(0) to (3), a fixed offset of 38. The
                ' read-back uses the same offset.
                dg_table(38, 1, -1) = alarm_set_comm.Dry_Alarm_Relay(0)
                dg_table(39, 1, -1) = alarm_set_comm.Dry_Alarm_Relay(1)
                dg_table(40, 1, -1) = alarm_set_comm.Dry_Alarm_Relay(2)
                dg_table(41, 1, -1) = alarm_set_comm.Dry_Alarm_Relay(3)
                dg_table(42, 1, -1) = alarm_set_comm.Dry_Alarm_Delay
                ' Row #43 = Temperature Sensor fault
                dg_table(43, 1, -1) = ""
                ' Row #44 = Circuit Temperature
                dg_table(44, 1, -1) = TempToView(alarm_set_comm.Circuit_Temp, False)
            End If


            ' Reached only when every row above was filled without an exception.
            Call UpdateHelpArray(dg_table)

        Catch Err As Exception
            ' Rows after the failing one keep whatever they held before.
            MessageBox.Show(Err.Message, "BirdInventory::UpdateDataGridVer1")
        End Try

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, _
           ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        ' Other versions leave the structure unchanged. A version 6 copy that stops sets AbortTransmit.
        If Table_Version = 6 Then
            Call UpdateStructVer6(dg_table, dg_display, AbortTransmit)
            Exit Sub
        End If

    End Sub

    Private Sub UpdateStructVer6(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay, ByRef AbortTransmit As Boolean)
        ' Rows are read by fixed index and header rows are skipped. When Advanced is not 1, the
        ' advanced fields keep the values last copied from the device, so a send still carries
        ' them.
        Try
            ' A cell that is empty or does not fit the target type throws here. Fields assigned
            ' before it keep their new values and later fields keep the old ones.
            alarm_set_comm.Alarm_Delay = CType(dg_display.Item(0, 1), Short)

            ' Row #1 = Alarm TimeOut
            alarm_set_comm.Alarm_Snooze = CType(dg_display.Item(1, 1), Byte)

            ' Row #2 = Sensors
            ' Row #3 = Low Temperature Limit
            alarm_set_comm.Sens_Low_Temp_Limit = TempToTransmit(CType(dg_display.Item(3, 1), Single))
            ' Row #4 = High Temperature Limit
            alarm_set_comm.Sens_high_Temp_Limit = TempToTransmit(CType(dg_display.Item(4, 1), Single))
            ' Row #5 = Low Temperature Diff
            alarm_set_comm.Sens_Low_Alarm_Diff = DiffToTransmit(CType(dg_display.Item(5, 1), Single))
            ' Row #6 = High Temperature Diff
            alarm_set_comm.Sens_High_Alarm_Diff = DiffToTransmit(CType(dg_display.Item(6, 1), Single))
            ' Row #7 = Daily Test

            ' Row #8 = Test Time
            alarm_set_comm.Alarm_Test_Begin = FromTimeToNum(dg_display.Item(8, 1))
            ' Row #9 = Test Day
            alarm_set_comm.Alarm_test_day = CType(dg_display.Item(9, 1), Byte)
            ' Row #10 = Test Duration
            alarm_set_comm.Alarm_Test_Sec = CType(dg_display.Item(10, 1), Short)
            ' Row #11 = Feeder Overflow
            ' Row #12 = Feeder OverFlow Delay (min)
            alarm_set_comm.Feed_OverFlow_Delay_min = CType(dg_display.Item(12, 1), Byte)
            ' Row #13 = Feeder OverFlow Relay Action when using only 1 relay
            alarm_set_comm.Feed_OverFlow_Relay = CType(dg_display.Item(13, 1), Byte)

            ' Advanced Parameters
            If m_objSys_Alarm_Setting.SysAlarmSetting.Advanced = 1 Then
                ' Row #15 = Sounds In LowFeed Hour Start
                alarm_set_comm.Low_Feed_Begin = FromTimeToNum(dg_display.Item(15, 1))
                ' Row #16 = Sounds In LowFeed Hour End
                alarm_set_comm.Low_Feed_End = FromTimeToNum(dg_display.Item(16, 1))
                ' Row #17
                alarm_set_comm.Low_Feed_1 = CType(dg_display.Item(17, 1), UShort)
                ' Row #18
                alarm_set_comm.Low_Feed_2 = CType(dg_display.Item(18, 1), UShort)
                ' Row #19 = OverFlow
                ' Row #20 = Overflow - Is Enable For Light
                alarm_set_comm.OverFlow_Light = CType(dg_display.Item(20, 1), Byte)
                ' Row #21 = Day (1/2) Overflow CoolingCurve = Smart Ramp or Limit
                alarm_set_comm.Day1_Curve = CType(dg_display.Item(21, 1), Short)
                ' Row #22 = OverFlow Level Start Warning
                alarm_set_comm.OverFlow_At1 = CType(dg_display.Item(22, 1) * 10, UShort)
                ' Row #23
                alarm_set_comm.Day2_Curve = CType(dg_display.Item(23, 1), Short)
                ' Row #24 = OverFlow Level End Warning
                alarm_set_comm.OverFlow_At2 = CType(dg_display.Item(24, 1) * 10, UShort)

                ' Row #25
                alarm_set_comm.OverFlow_At_Night = CType(dg_display.Item(25, 1) * 10, UShort)
                ' Row #26
                alarm_set_comm.OverFlow_Delay = CType(dg_display.Item(26, 1), Byte)
                ' Row #27
                alarm_set_comm.OverFlow_ExDelay = CType(dg_display.Item(27, 1), Byte)

                ' Row #28 = Shortage
                ' Row #29 = Sounds For Feeds Hour Start
                alarm_set_comm.Shortage_Begin = FromTimeToNum(dg_display.Item(29, 1))
                ' Row #30 = Sounds For Feeds Hour End
                alarm_set_comm.Shortage_End = FromTimeToNum(dg_display.Item(30, 1))
                ' Row #31 = Shortage - Is Enable For Light
                alarm_set_comm.Shortage_Light = CType(dg_display.Item(31, 1), Byte)
                ' Row #32 = Shortage Level Start Warning
                alarm_set_comm.Shortage = CType(dg_display.Item(32, 1) * 10, UShort)
                ' Row #33
                alarm_set_comm.Shortage_Delay = CType(dg_display.Item(33, 1), Byte)
                ' Row #34 = Scale Fault
                ' Row #35 = hour start
                alarm_set_comm.Scales_Fault(0) = FromTimeToNum(dg_display.Item(35, 1))
                ' Row #36 = hour end
                alarm_set_comm.Scales_Fault(1) = FromTimeToNum(dg_display.Item(36, 1))

                ' Row #37 = Dry Alarm
                alarm_set_comm.Dry_Alarm_Relay(0) = CType(dg_display.Item(38, 1), Byte)
                ' Same row-to-index mapping as the fill step, rows 38 to 41 to relays 0 to 3.
                alarm_set_comm.Dry_Alarm_Relay(1) = CType(dg_display.Item(39, 1), Byte)
                alarm_set_comm.Dry_Alarm_Relay(2) = CType(dg_display.Item(40, 1), Byte)
                alarm_set_comm.Dry_Alarm_Relay(3) = CType(dg_display.Item(41, 1), Byte)
                alarm_set_comm.Dry_Alarm_Delay = CType(dg_display.Item(42, 1), Short)
                ' Row #43 = Temperature Sensor fault
                ' Row #44 = Circuit Temperature
                alarm_set_comm.Circuit_Temp = TempToTransmit(CType(dg_display.Item(44, 1), Single))
            End If

        Catch err As Exception
            AbortTransmit = True
            MessageBox.Show(err.Message, "AlarmSetting::UpdateStructVer2")
        End Try

    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)


        If Table_Version = 6 Then
            Call ValueValidationVer6(row_num, col_num, dg_table)
        End If

    End Sub

End Class
