' Builds the cooling, light and on/off fan sections of the mixed settings grid, each made of a
' header row followed by one row per setting. Each method appends rows to the table passed in and
' advances the shared row counter m_intRowIndex, so sections stack in the order they are called
' and depend on that counter being carried from one call to the next. Each setting row holds a
' label, a displayed value and a key string naming the settings field it shows. Header rows and
' temperature rows are also recorded in header_rows_list and Decimal_rows at their own running
' indexes.
Imports DalnoMex

Partial Public Class Settings
    Inherits cSmartTable

#Region "MIXED SETTING DATAGRID"

    ''' <summary>
    ''' Adds a cooling header and five rows: on and off temperatures, humidity, and on and off
    ''' seconds, all read from m_structSettings.CoolingSetting.
    ''' </summary>
    Private Sub AddCoolingSetting(ByRef dg_table As datagridTable)
        ' When no cooling device group exists, the method returns before adding anything, so
        ' neither the table nor any counter changes.
        If m_objDeviceManager.DeviceGroupExist(DevicesGroups.COOL, -1) = False Then Exit Sub
        dg_table.AddRow()
        ' Records the header row's index in header_rows_list before increase advances
        ' m_intRowIndex for the header text, so the recorded index is the row just added.
        header_rows_list.Insert(increase(m_intHeaderRowIndex), m_intRowIndex)
        dg_table(increase(m_intRowIndex), 0, -1) = Language("SM_Cooling").ToString.ToUpper
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_Cool") & " " & m_strTempOn & m_strDegree
        ' Temperatures go through DiffToView for display, while the raw settings value stays in
        ' the struct.
        dg_table(m_intRowIndex, 1, -1) = DiffToView(m_structSettings.CoolingSetting.Temp_On)
        dg_table(m_intRowIndex, 2, -1) = "CoolingSetting.Temp_On"
        ' Only the two temperature rows are listed in Decimal_rows; the humidity and seconds rows
        ' below are not.
        Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
        ' Column 3 gets the result of increase, which also advances m_intRowIndex so the next
        ' AddRow fills the following index.
        dg_table(m_intRowIndex, 3, -1) = increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_Cool") & " " & m_strTempOff & m_strDegree
        dg_table(m_intRowIndex, 1, -1) = DiffToView(m_structSettings.CoolingSetting.Temp_Off)
        dg_table(m_intRowIndex, 2, -1) = "CoolingSetting.Temp_Off"
        Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
        dg_table(m_intRowIndex, 3, -1) = increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_Cool") & " " & Language("SM_To") & " " & Language("SM_Humidity")
        ' Humidity is shown as stored, without DiffToView.
        dg_table(m_intRowIndex, 1, -1) = m_structSettings.CoolingSetting.To_Hum
        dg_table(m_intRowIndex, 2, -1) = "CoolingSetting.To_Hum"
        dg_table(m_intRowIndex, 3, -1) = increase(m_intRowIndex)


        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_Cool") & " " & Language("SM_On") & m_strSec
        dg_table(m_intRowIndex, 1, -1) = m_structSettings.CoolingSetting.On_Sec
        dg_table(m_intRowIndex, 2, -1) = "CoolingSetting.On_Sec"
        dg_table(m_intRowIndex, 3, -1) = increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = Language("SM_Cool") & " " & Language("SM_Off") & m_strSec
        dg_table(m_intRowIndex, 1, -1) = m_structSettings.CoolingSetting.Off_Sec
        dg_table(m_intRowIndex, 2, -1) = "CoolingSetting.Off_Sec"
        dg_table(m_intRowIndex, 3, -1) = increase(m_intRowIndex)
    End Sub

    ''' <summary>
    ''' Adds a light header and ten rows, a from time and a to time for each of the five
    ''' LightSetting entries, each time shown through FromNumToTime.
    ''' </summary>
    Private Sub AddLightSetting(ByRef dg_table As datagridTable)
        If m_objDeviceManager.DeviceGroupExist(DevicesGroups.LIGHT, -1) = False Then Exit Sub
        dg_table.AddRow()
        header_rows_list.Insert(increase(m_intHeaderRowIndex), m_intRowIndex)
        dg_table(increase(m_intRowIndex), 0, -1) = Language("SM_Light").ToString.ToUpper
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = "#1 " & Language("SM_From") & " " & Language("SM_Time")
        ' Labels and keys number the entries from 1, but the array is read from 0, so entry #1 is
        ' LightSetting(0) and entry #5 is LightSetting(4).
        dg_table(m_intRowIndex, 1, -1) = FromNumToTime(m_structSettings.LightSetting(0).FromTime)
        ' The key suffix after # is the one-based entry number, so LightSetting.FromTime#1 refers
        ' to LightSetting(0).
        dg_table(m_intRowIndex, 2, -1) = "LightSetting.FromTime#1"
        dg_table(m_intRowIndex, 3, -1) = increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = "#1 " & Language("SM_To") & " " & Language("SM_Time")
        dg_table(m_intRowIndex, 1, -1) = FromNumToTime(m_structSettings.LightSetting(0).ToTime)
        dg_table(m_intRowIndex, 2, -1) = "LightSetting.ToTime#1"
        dg_table(m_intRowIndex, 3, -1) = increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = "#2 " & Language("SM_From") & " " & Language("SM_Time")
        dg_table(m_intRowIndex, 1, -1) = FromNumToTime(m_structSettings.LightSetting(1).FromTime)
        dg_table(m_intRowIndex, 2, -1) = "LightSetting.FromTime#2"
        dg_table(m_intRowIndex, 3, -1) = increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = "#2 " & Language("SM_To") & " " & Language("SM_Time")
        dg_table(m_intRowIndex, 1, -1) = FromNumToTime(m_structSettings.LightSetting(1).ToTime)
        dg_table(m_intRowIndex, 2, -1) = "LightSetting.ToTime#2"
        dg_table(m_intRowIndex, 3, -1) = increase(m_intRowIndex)


        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = "#3 " & Language("SM_From") & " " & Language("SM_Time")
        dg_table(m_intRowIndex, 1, -1) = FromNumToTime(m_structSettings.LightSetting(2).FromTime)
        dg_table(m_intRowIndex, 2, -1) = "LightSetting.FromTime#3"
        dg_table(m_intRowIndex, 3, -1) = increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = "#3 " & Language("SM_To") & " " & Language("SM_Time")
        dg_table(m_intRowIndex, 1, -1) = FromNumToTime(m_structSettings.LightSetting(2).ToTime)
        dg_table(m_intRowIndex, 2, -1) = "LightSetting.ToTime#3"
        dg_table(m_intRowIndex, 3, -1) = increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = "#4 " & Language("SM_From") & " " & Language("SM_Time")
        dg_table(m_intRowIndex, 1, -1) = FromNumToTime(m_structSettings.LightSetting(3).FromTime)
        dg_table(m_intRowIndex, 2, -1) = "LightSetting.FromTime#4"
        dg_table(m_intRowIndex, 3, -1) = increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = "#4 " & Language("SM_To") & " " & Language("SM_Time")
        dg_table(m_intRowIndex, 1, -1) = FromNumToTime(m_structSettings.LightSetting(3).ToTime)
        dg_table(m_intRowIndex, 2, -1) = "LightSetting.ToTime#4"
        dg_table(m_intRowIndex, 3, -1) = increase(m_intRowIndex)


        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = "#5 " & Language("SM_From") & " " & Language("SM_Time")
        dg_table(m_intRowIndex, 1, -1) = FromNumToTime(m_structSettings.LightSetting(4).FromTime)
        dg_table(m_intRowIndex, 2, -1) = "LightSetting.FromTime#5"
        dg_table(m_intRowIndex, 3, -1) = increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = "#5 " & Language("SM_To") & " " & Language("SM_Time")
        dg_table(m_intRowIndex, 1, -1) = FromNumToTime(m_structSettings.LightSetting(4).ToTime)
        dg_table(m_intRowIndex, 2, -1) = "LightSetting.ToTime#5"
        dg_table(m_intRowIndex, 3, -1) = increase(m_intRowIndex)

    End Sub

    ''' <summary>
    ''' Adds a header and two temperature rows for one on/off fan, and is called once per fan with
    ''' its ON_OFF_FAN value.
    ''' </summary>
    Private Sub AddOnOffFansSetting(ByRef dg_table As datagridTable, FanNumber As ON_OFF_FAN)
        ' The existence check is made for this fan only, so a fan with no devices adds no section
        ' while other fans may still add theirs.
        If m_objDeviceManager.DeviceGroupExist(DevicesGroups.ON_OFF_FAN, FanNumber) = False Then Exit Sub
        dg_table.AddRow()
        header_rows_list.Insert(increase(m_intHeaderRowIndex), m_intRowIndex)
        ' The header uses the enum member's name with the text Fan removed, so the label depends
        ' on how the members are named.
        dg_table(increase(m_intRowIndex), 0, -1) = Language("SM_Fan").ToString.ToUpper & " " & FanNumber.ToString.Replace("Fan", "")

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = m_strTempOn & m_strDegree
        dg_table(m_intRowIndex, 1, -1) = DiffToView(m_structSettings.OnOffFanSetting(FanNumber).Temp_On)
        ' Joining the enum with & gives its numeric value, not its name, so the key ends in the
        ' fan's number, which is also the index used for OnOffFanSetting.
        dg_table(m_intRowIndex, 2, -1) = "OnOffFanSetting.Temp_On#" & FanNumber
        ' Both fan temperature rows are recorded as decimal rows, like the cooling temperatures.
        Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
        dg_table(m_intRowIndex, 3, -1) = increase(m_intRowIndex)

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0, -1) = m_strTempOff & m_strDegree
        dg_table(m_intRowIndex, 1, -1) = DiffToView(m_structSettings.OnOffFanSetting(FanNumber).Temp_Off)
        dg_table(m_intRowIndex, 2, -1) = "OnOffFanSetting.Temp_Off#" & FanNumber
        Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
        dg_table(m_intRowIndex, 3, -1) = increase(m_intRowIndex)

    End Sub
#End Region
End Class
