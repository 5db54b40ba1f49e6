' Copies edited values from a settings grid back into the shared m_structSettings record, with one
' method per device group. Each method finds rows in dg_table by a text key and passes the current
' struct field along to the lookup. It then converts the result: temperatures go through
' DiffToTransmit, counts and seconds through CShort, and clock times through
' Utilities.FromTimeToNum. Floor heat, room heat and cooling are written only when
' m_objDeviceManager reports that group present, so an absent group keeps its earlier values. Each
' method writes a separate part of m_structSettings, so the calling order does not change the
' result.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports Communication
Imports Communication.Settings
Imports DeviceManager
Imports DeviceManager.InfraSmart
Imports DeviceManager.InfraSmart.SM2
Imports DalnoMex
Imports System.Windows.Forms.ListView
Imports SolnoLio

Partial Public Class Settings
	Inherits cSmartTable

#Region "Update Structures from table"
       ''' <summary>
       ''' Writes floor heat thresholds and sensor only when a FLOOR_HEAT group exists.
       ''' </summary>
       Private Sub UpdateFloorHeatStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
           If (m_objDeviceManager.DeviceGroupExist(DevicesGroups.FLOOR_HEAT)) Then
               m_structSettings.FloorHeatSetting.Temp_On = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "FloorHeatSetting.Temp_On", 0, 0, m_structSettings.FloorHeatSetting.Temp_On))
               m_structSettings.FloorHeatSetting.Temp_Off = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "FloorHeatSetting.Temp_Off", 0, 0, m_structSettings.FloorHeatSetting.Temp_Off))
               ' The sensor comes from dg_display rather than dg_table: dg_table only supplies the
               ' row number for "Floor_Heat.Sensor", and column 1 of that display row is read.
               ' CByte throws for anything that is not a number from 0 to 255, after both
               ' thresholds above are already written.
               m_structSettings.FloorHeatSetting.Sensor = CByte(dg_display.Item(Utilities.GetRowNumFromGridByName(dg_table, "Floor_Heat.Sensor"), 1))
           End If
       End Sub

       ''' <summary>
       ''' Room heat writes only the two thresholds, keyed with the "Room_Heat." prefix rather than
       ''' the struct name, and leaves the struct untouched when no ROOM_HEAT group exists.
       ''' </summary>
       Private Sub UpdateRoomHeatStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
           If (m_objDeviceManager.DeviceGroupExist(DevicesGroups.ROOM_HEAT)) Then
               m_structSettings.RoomHeatSetting.Temp_On = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "Room_Heat.Temp_On", 0, 0, m_structSettings.RoomHeatSetting.Temp_On))
               m_structSettings.RoomHeatSetting.Temp_Off = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "Room_Heat.Temp_Off", 0, 0, m_structSettings.RoomHeatSetting.Temp_Off))
           End If
       End Sub

       Private Sub UpdateMVFanStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
           ' Covers each fan from Fan1 to Fan2 inclusive, with no device-group check.
           For Fan As MV_FAN = MV_FAN.Fan1 To MV_FAN.Fan2
               ' The key suffix is the enum value plus one, because + binds tighter than &; for
               ' example, if Fan1 were 0 the key would be "MvFanSetting.TemperatureOn#1".
               m_structSettings.MvFanSetting(Fan).TemperatureOn = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "MvFanSetting.TemperatureOn#" & Fan + 1, 0, 0, m_structSettings.MvFanSetting(Fan).TemperatureOn))
               m_structSettings.MvFanSetting(Fan).TemperatureOff = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "MvFanSetting.TemperatureOff#" & Fan + 1, 0, 0, m_structSettings.MvFanSetting(Fan).TemperatureOff))
               m_structSettings.MvFanSetting(Fan).MV_Off = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "MvFanSetting.MV_Off#" & Fan + 1, 0, 0, m_structSettings.MvFanSetting(Fan).MV_Off))
               ' FromDay is a plain count, so it skips DiffToTransmit; CShort throws
               ' OverflowException outside -32768 to 32767.
               m_structSettings.MvFanSetting(Fan).FromDay = CShort(Utilities.GetValueFromGridByName(dg_table, "MvFanSetting.FromDay#" & Fan + 1, 0, 0, m_structSettings.MvFanSetting(Fan).FromDay))
           Next
       End Sub

       Private Sub UpdateTimerStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
           ' Covers Timer1 through Timer3 inclusive, again with no device-group check and the same
           ' plus-one key suffix.
           For Timer As Timers = Timers.Timer1 To Timers.Timer3
               ' FromTime and ToTime are turned into numbers by FromTimeToNum, while TimeOn and
               ' TimeOff below are taken directly with CShort.
               m_structSettings.TimerSetting(Timer).FromTime = Utilities.FromTimeToNum(Utilities.GetValueFromGridByName(dg_table, "TimerSetting.FromTime#" & Timer + 1, 0, 0, m_structSettings.TimerSetting(Timer).FromTime))
               m_structSettings.TimerSetting(Timer).ToTime = Utilities.FromTimeToNum(Utilities.GetValueFromGridByName(dg_table, "TimerSetting.ToTime#" & Timer + 1, 0, 0, m_structSettings.TimerSetting(Timer).ToTime))
               m_structSettings.TimerSetting(Timer).TimeOn = CShort(Utilities.GetValueFromGridByName(dg_table, "TimerSetting.TimeOn#" & Timer + 1, 0, 0, m_structSettings.TimerSetting(Timer).TimeOn))
               m_structSettings.TimerSetting(Timer).TimeOff = CShort(Utilities.GetValueFromGridByName(dg_table, "TimerSetting.TimeOff#" & Timer + 1, 0, 0, m_structSettings.TimerSetting(Timer).TimeOff))
           Next
       End Sub

       Private Sub UpdateCoolingStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
           If (m_objDeviceManager.DeviceGroupExist(DevicesGroups.COOL)) Then
               m_structSettings.CoolingSetting.Temp_On = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "CoolingSetting.Temp_On", 0, 0, m_structSettings.CoolingSetting.Temp_On))
               m_structSettings.CoolingSetting.Temp_Off = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "CoolingSetting.Temp_Off", 0, 0, m_structSettings.CoolingSetting.Temp_Off))
               ' To_Hum, On_Sec and Off_Sec are not temperatures and bypass DiffToTransmit; a
               ' CShort failure here leaves both thresholds above already updated.
               m_structSettings.CoolingSetting.To_Hum = CShort(Utilities.GetValueFromGridByName(dg_table, "CoolingSetting.To_Hum", 0, 0, m_structSettings.CoolingSetting.To_Hum))
               m_structSettings.CoolingSetting.On_Sec = CShort(Utilities.GetValueFromGridByName(dg_table, "CoolingSetting.On_Sec", 0, 0, m_structSettings.CoolingSetting.On_Sec))
               m_structSettings.CoolingSetting.Off_Sec = CShort(Utilities.GetValueFromGridByName(dg_table, "CoolingSetting.Off_Sec", 0, 0, m_structSettings.CoolingSetting.Off_Sec))
           End If
       End Sub

       Private Sub UpdateOnOffFavStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
           ' Covers Fan3 through Fan6, with no device-group check.
           For Fav As ON_OFF_FAN = ON_OFF_FAN.Fan3 To ON_OFF_FAN.Fan6
               ' Unlike the MV fan loop, the key suffix is the enum value itself with no plus one,
               ' so the key number is whatever value ON_OFF_FAN gives each fan.
               m_structSettings.OnOffFanSetting(Fav).Temp_On = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "OnOffFanSetting.Temp_On#" & Fav, 0, 0, m_structSettings.OnOffFanSetting(Fav).Temp_On))
               m_structSettings.OnOffFanSetting(Fav).Temp_Off = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "OnOffFanSetting.Temp_Off#" & Fav, 0, 0, m_structSettings.OnOffFanSetting(Fav).Temp_Off))
           Next
       End Sub

#End Region

End Class
