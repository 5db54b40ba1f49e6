' Builds the device part of the settings grid: for each device group that exists, it adds an
' upper-case header row and then one row per editable setting. Each setting row holds a label in
' column 0, the current value in column 1, a key naming the setting field in column 2 and its own
' row index in column 3. All methods share the running counters m_intRowIndex, m_intHeaderRowIndex
' and m_intDecimalRowIndex. They also share header_rows_list, Decimal_rows and combo_rows, which
' tag rows for special handling, so the methods must run one after another against the same table.
' AddDevicesSetting fixes the order in which the device sections appear.
Imports DalnoMex


Partial Public Class Settings
    Inherits cSmartTable

#Region "Fields"

#End Region

#Region "Methods"

#Region "Private"

    ''' <summary>
    ''' Adds the air inlet block only when INLET is among the configured analog output functions.
    ''' Its five value rows cover the fan-1 minimum and maximum opening, the position at fan 2, and
    ''' the minimum and maximum voltage.
    ''' </summary>
    Private Sub AddInletSettingRows(ByRef dg_table As datagridTable)
        If m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.INLET) Then
            dg_table.AddRow()
            ' Stores the header's row index at the next header slot before the row counter moves,
            ' so the list points at the header row rather than at the first value row.
            header_rows_list.Insert(Utilities.increase(m_intHeaderRowIndex), m_intRowIndex)
            dg_table(Utilities.increase(m_intRowIndex), 0) = (Language.Item("SM_Air").ToString.ToUpper & " " & Language.Item("SM_Inlet").ToString.ToUpper)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language.Item("SM_Fan") & " " & "1" & Language.Item("SM_Minimum") & " " & Language.Item("SM_Open") & " %"
            dg_table(m_intRowIndex, 1) = m_structSettings.InletSetting.Min_Open
            dg_table(m_intRowIndex, 2) = "InletSetting.Min_Open"
            ' The row counter goes into column 3 and is advanced through Utilities.increase. The
            ' next block writes at m_intRowIndex after AddRow, so leaving out the advance would
            ' overwrite this row.
            dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language.Item("SM_Fan") & " " & "1" & Language.Item("SM_Maximum") & " " & Language.Item("SM_Open") & " %"
            dg_table(m_intRowIndex, 1) = m_structSettings.InletSetting.Max_Open
            dg_table(m_intRowIndex, 2) = "InletSetting.Max_Open"
            dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language.Item("SM_Position") & " " & Language.Item("SM_On") & " " & Language.Item("SM_Fan") & " " & "2"
            dg_table(m_intRowIndex, 1) = m_structSettings.InletSetting.Fan2_Pos
            dg_table(m_intRowIndex, 2) = "InletSetting.Fan2_Pos"
            dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language.Item("SM_Minimum") & " " & Language.Item("SM_Volt")
            dg_table(m_intRowIndex, 1) = m_structSettings.InletSetting.Volt_Min
            dg_table(m_intRowIndex, 2) = "InletSetting.Volt_Min"
            ' Only the two voltage rows are tagged in Decimal_rows; the percentage and position
            ' rows are not.
            Decimal_rows.Insert(Utilities.increase(m_intDecimalRowIndex), m_intRowIndex)
            dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language.Item("SM_Maximum") & " " & Language.Item("SM_Volt")
            dg_table(m_intRowIndex, 1) = m_structSettings.InletSetting.Volt_Max
            dg_table(m_intRowIndex, 2) = "InletSetting.Volt_Max"
            Decimal_rows.Insert(Utilities.increase(m_intDecimalRowIndex), m_intRowIndex)
            dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)
        End If
    End Sub

    ''' <summary>
    ''' Appends every device section in a fixed order: heating, fans 1 and 2 of MV type, on/off fans
    ''' 3 to 9, cooling, curtains, three timers and light. Each helper checks its own device group,
    ''' so a missing device leaves out its section and the later sections move up.
    ''' </summary>
    Private Sub AddDevicesSetting(ByRef dg_table As datagridTable)
        AddFloorHeatSetting(dg_table)
        AddRoomHeatSetting(dg_table)
        AddMVFansSetting(dg_table, MV_FAN.Fan1)
        AddMVFansSetting(dg_table, MV_FAN.Fan2)
        AddOnOffFansSetting(dg_table, ON_OFF_FAN.Fan3)
        AddOnOffFansSetting(dg_table, ON_OFF_FAN.Fan4)
        AddOnOffFansSetting(dg_table, ON_OFF_FAN.Fan5)
        AddOnOffFansSetting(dg_table, ON_OFF_FAN.Fan6)
        AddOnOffFansSetting(dg_table, ON_OFF_FAN.Fan7)
        AddOnOffFansSetting(dg_table, ON_OFF_FAN.Fan8)
        AddOnOffFansSetting(dg_table, ON_OFF_FAN.Fan9)
        AddCoolingSetting(dg_table)
        ' Table versions 1 and 2 use the older curtain rows. Every other value, including 0, goes
        ' to AddCurtainsSettingVer3.
        Select Case Table_Version
            Case 1, 2
                AddCurtainsSetting(dg_table, Curtains.Curtain1)
                AddCurtainsSetting(dg_table, Curtains.Curtain2)

            Case Else
                AddCurtainsSettingVer3(dg_table, Curtains.Curtain1)
                AddCurtainsSettingVer3(dg_table, Curtains.Curtain2)
        End Select
        ' Timer indices are zero-based, so 0, 1 and 2 appear as TIMER 1 to TIMER 3.
        AddTimersSetting(dg_table, 0)
        AddTimersSetting(dg_table, 1)
        AddTimersSetting(dg_table, 2)
        AddLightSetting(dg_table)
    End Sub

    ''' <summary>
    ''' Floor heating gets an on and off temperature pair plus a sensor row that is edited through a
    ''' combo cell.
    ''' </summary>
    Private Sub AddFloorHeatSetting(ByRef dg_table As datagridTable)
        If m_objDeviceManager.DeviceGroupExist(DevicesGroups.FLOOR_HEAT) Then
            dg_table.AddRow()
            header_rows_list.Insert(Utilities.increase(m_intHeaderRowIndex), m_intRowIndex)
            dg_table(Utilities.increase(m_intRowIndex), 0) = Language.Item("SM_FloorHeat").ToString.ToUpper

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = m_strTempOn
            ' Both temperatures pass through DiffToView before display and are tagged as decimal
            ' rows.
            dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.FloorHeatSetting.Temp_On)
            dg_table(m_intRowIndex, 2) = "FloorHeatSetting.Temp_On"
            Decimal_rows.Insert(Utilities.increase(m_intDecimalRowIndex), m_intRowIndex)
            dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = m_strTempOff
            dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.FloorHeatSetting.Temp_Off)
            dg_table(m_intRowIndex, 2) = "FloorHeatSetting.Temp_Off"
            Decimal_rows.Insert(Utilities.increase(m_intDecimalRowIndex), m_intRowIndex)
            dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language.Item("SM_Sensor")
            ' The stored Sensor value indexes m_listStrSensor3Combo, so it must lie between 0 and
            ' Count - 1 or the lookup fails. The cell shows the sensor's text, not its number.
            dg_table(m_intRowIndex, 1) = m_listStrSensor3Combo(m_structSettings.FloorHeatSetting.Sensor)
            dg_table(m_intRowIndex, 2) = "Floor_Heat.Sensor"
            ' Unlike the other rows, this one sets column 3 without advancing the counter. The
            ' advance happens inside the define_grid_cell_combo call below, which registers the
            ' row in combo_rows with Count - 1 as the highest choice.
            dg_table(m_intRowIndex, 3) = m_intRowIndex
            Utilities.define_grid_cell_combo(Utilities.increase(Me.m_intRowIndex), m_listStrSensor3Combo.Count - 1, "Temperature3Sensor", combo_rows)
        End If
    End Sub

    ''' <summary>
    ''' Gives room heating the same on and off temperature pair as floor heating, but no sensor row.
    ''' </summary>
    Private Sub AddRoomHeatSetting(ByRef dg_table As datagridTable)
        If m_objDeviceManager.DeviceGroupExist(DevicesGroups.ROOM_HEAT) Then
            dg_table.AddRow()
            header_rows_list.Insert(Utilities.increase(m_intHeaderRowIndex), m_intRowIndex)
            dg_table(Utilities.increase(m_intRowIndex), 0) = Language.Item("SM_RoomHeat").ToString.ToUpper

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = m_strTempOn
            dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.RoomHeatSetting.Temp_On)
            dg_table(m_intRowIndex, 2) = "Room_Heat.Temp_On"
            Decimal_rows.Insert(Utilities.increase(m_intDecimalRowIndex), m_intRowIndex)
            dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = m_strTempOff
            dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.RoomHeatSetting.Temp_Off)
            dg_table(m_intRowIndex, 2) = "Room_Heat.Temp_Off"
            Decimal_rows.Insert(Utilities.increase(m_intDecimalRowIndex), m_intRowIndex)
            dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)
        End If
    End Sub

    ''' <summary>
    ''' FanNumber selects both the device group entry and the MvFanSetting element. Labels and key
    ''' suffixes use FanNumber + 1, so an enum value of 0 yields "FAN 1" and keys ending in "#1".
    ''' </summary>
    Private Sub AddMVFansSetting(ByRef dg_table As datagridTable, ByVal FanNumber As MV_FAN)
        If m_objDeviceManager.DeviceGroupExist(DevicesGroups.MV_FAN, CShort(FanNumber)) Then
            dg_table.AddRow()
            header_rows_list.Insert(Utilities.increase(m_intHeaderRowIndex), m_intRowIndex)
            dg_table(Utilities.increase(m_intRowIndex), 0) = Language.Item("SM_Fan").ToString.ToUpper & " " & CStr(FanNumber + 1)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = m_strTempOn & m_strDegree
            dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.MvFanSetting(FanNumber).TemperatureOn)
            ' Every fan uses the same field names, so the "#n" suffix keeps each fan's keys apart.
            dg_table(m_intRowIndex, 2) = "MvFanSetting.TemperatureOn#" & CStr(FanNumber + 1)
            Decimal_rows.Insert(Utilities.increase(m_intDecimalRowIndex), m_intRowIndex)
            dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = m_strTempOff & m_strDegree
            dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.MvFanSetting(FanNumber).TemperatureOff)
            dg_table(m_intRowIndex, 2) = "MvFanSetting.TemperatureOff#" & CStr(FanNumber + 1)
            Decimal_rows.Insert(Utilities.increase(m_intDecimalRowIndex), m_intRowIndex)
            dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language.Item("SM_MV") & " " & Language.Item("SM_Off") & m_strDegree
            dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.MvFanSetting(FanNumber).MV_Off)
            dg_table(m_intRowIndex, 2) = "MvFanSetting.MV_Off#" & CStr(FanNumber + 1)
            Decimal_rows.Insert(Utilities.increase(m_intDecimalRowIndex), m_intRowIndex)
            dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)

            ' The day row holds the raw value, with no DiffToView conversion and no decimal tag,
            ' unlike the three temperature rows above it.
            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language.Item("SM_MV") & " " & Language.Item("SM_Day")
            dg_table(m_intRowIndex, 1) = m_structSettings.MvFanSetting(FanNumber).FromDay
            dg_table(m_intRowIndex, 2) = "MvFanSetting.FromDay#" & CStr(FanNumber + 1)
            dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)
        End If
    End Sub

    ''' <summary>
    ''' TimerNumber is zero-based and selects both the device group entry and the TimerSetting
    ''' element. It is shown, and used in key suffixes, as TimerNumber + 1.
    ''' </summary>
    Private Sub AddTimersSetting(ByRef dg_table As datagridTable, ByVal TimerNumber As Integer)
        If m_objDeviceManager.DeviceGroupExist(DevicesGroups.TIMER, CShort(TimerNumber)) Then
            dg_table.AddRow()
            header_rows_list.Insert(Utilities.increase(m_intHeaderRowIndex), m_intRowIndex)
            dg_table(Utilities.increase(m_intRowIndex), 0) = Language.Item("SM_Timer").ToString.ToUpper & " " & CStr(TimerNumber + 1)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = m_strFromTime
            ' Start and end times are stored as numbers and turned into time text by
            ' Utilities.FromNumToTime before display.
            dg_table(m_intRowIndex, 1) = Utilities.FromNumToTime(m_structSettings.TimerSetting(TimerNumber).FromTime)
            dg_table(m_intRowIndex, 2) = "TimerSetting.FromTime#" & CStr(TimerNumber + 1)
            dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = m_strToTime
            dg_table(m_intRowIndex, 1) = Utilities.FromNumToTime(m_structSettings.TimerSetting(TimerNumber).ToTime)
            dg_table(m_intRowIndex, 2) = "TimerSetting.ToTime#" & CStr(TimerNumber + 1)
            dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language.Item("SM_Timer") & " " & Language.Item("SM_On")
            ' The on and off values are shown as stored and are not tagged as decimal rows.
            dg_table(m_intRowIndex, 1) = m_structSettings.TimerSetting(TimerNumber).TimeOn
            dg_table(m_intRowIndex, 2) = "TimerSetting.TimeOn#" & CStr(TimerNumber + 1)
            dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language.Item("SM_Timer") & " " & Language.Item("SM_Off")
            dg_table(m_intRowIndex, 1) = m_structSettings.TimerSetting(TimerNumber).TimeOff
            dg_table(m_intRowIndex, 2) = "TimerSetting.TimeOff#" & CStr(TimerNumber + 1)
            dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)
        End If
    End Sub

#End Region

#End Region

End Class
