' Builds the curtain section of a settings grid as one block of rows per curtain. Each block
' starts with a header row whose position is recorded in header_rows_list. Each following row
' holds four columns: a localized label, the current value from m_structSettings.CurtainSetting, a
' key string of the form "CurtainSetting.Name#n" with a one-based curtain number, and a row index.
' Which rows appear depends on the device manager, the analog output functions in use and the
' relay count of the current smart type. The class fields m_intRowIndex and m_intHeaderRowIndex
' carry the write position through this method and through the on/off fan and natural ventilation
' helpers, which append to the same table.
Imports DalnoMex
Partial Public Class Settings
    Inherits cSmartTable

#Region "Tables with rows"


#End Region
#Region "Curtain Setting"
    ''' <summary>
    ''' Adds nothing unless a CURTAIN_OPEN device group exists for CurtainNumber; otherwise the
    ''' table grows in place, one AddRow per row written.
    ''' </summary>
    Private Sub AddCurtainsSetting(ByRef dg_table As DalnoMex.datagridTable, ByVal CurtainNumber As Curtains)
        Dim MVFan As MV_FAN
        If m_objDeviceManager.DeviceGroupExist(DevicesGroups.CURTAIN_OPEN, CurtainNumber) Then
            dg_table.AddRow()
            ' The current row index is inserted into header_rows_list at the slot given by the
            ' header counter, marking the row about to be written as a section header.
            header_rows_list.Insert(Utilities.increase(m_intHeaderRowIndex), m_intRowIndex)
            ' For CurtainNumber 0 the header reads the upper-cased "SM_Curtain" text followed by "
            ' 1", matching the "#1" suffix on this block's keys.
            dg_table(Utilities.increase(m_intRowIndex), 0) = Language("SM_Curtain").ToString().ToUpper() & " " & CStr(CurtainNumber + 1)
            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language("SM_Minimum") & " " & Language("SM_Position")
            dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos1
            dg_table(m_intRowIndex, 2) = "CurtainSetting.MinVentPos#" & CStr(CurtainNumber + 1)
            ' Column 3 stores the value Utilities.increase returns for the row counter, the same
            ' call that moves writing on to the next added row.
            dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)
            ' Two rows for the variable speed 1 range, with Min_Vent_Pos2 as From and
            ' Min_Vent_Pos3 as To, appear only when TRIAC is among the analog output functions.
            If m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.TRIAC) Then
                dg_table.AddRow()

                dg_table(m_intRowIndex, 0) = Language("SM_Variable") & " " & Language("SM_Speed") & " " & "1" & " " & Language("SM_From")
                dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos2
                dg_table(m_intRowIndex, 2) = "CurtainSetting.TriacVarSpeedFrom#" & CStr(CurtainNumber + 1)
                dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)

                dg_table.AddRow()

                dg_table(m_intRowIndex, 0) = Language("SM_Variable") & " " & Language("SM_Speed") & " " & "1" & " " & Language("SM_To")
                dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos3
                dg_table(m_intRowIndex, 2) = "CurtainSetting.TriacVarSpeedTo#" & CStr(CurtainNumber + 1)
                dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)
            End If
            ' The variable speed 2 range, with Min_Vent_Pos4 and Min_Vent_Pos5, appears only when
            ' a VAR_FAN analog output is present.
            If m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.VAR_FAN) Then
                dg_table.AddRow()

                dg_table(m_intRowIndex, 0) = Language("SM_Variable") & " " & Language("SM_Speed") & " " & "2" & " " & Language("SM_From")
                dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos4
                dg_table(m_intRowIndex, 2) = "CurtainSetting.VarFanVarSpeedFrom#" & CStr(CurtainNumber + 1)
                dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)

                dg_table.AddRow()

                dg_table(m_intRowIndex, 0) = Language("SM_Variable") & " " & Language("SM_Speed") & " " & "2" & " " & Language("SM_To")
                dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos5
                dg_table(m_intRowIndex, 2) = "CurtainSetting.VarFanVarSpeedTo#" & CStr(CurtainNumber + 1)
                dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)
            End If
            ' The MV fan groups 0 and 1 are checked regardless of which curtain is being built, so
            ' each curtain's block gets its own minimum vent row with its own key suffix.
            If m_objDeviceManager.DeviceGroupExist(DevicesGroups.MV_FAN, CShort(0)) Then
                dg_table.AddRow()
                MVFan = MV_FAN.Fan1
                ' Removing "Fan" from the enum name leaves only the fan number, so Fan1 is
                ' labelled "1".
                dg_table(m_intRowIndex, 0) = Language("SM_Minimum") & " " & Language("SM_Vent") & " " & Language("SM_Fan") & " " & MVFan.ToString().Replace("Fan", "")
                dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos6
                dg_table(m_intRowIndex, 2) = "CurtainSetting.MinVentPosMVFan1#" & CStr(CurtainNumber + 1)

                dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)
            End If
            If m_objDeviceManager.DeviceGroupExist(DevicesGroups.MV_FAN, CShort(1)) Then
                dg_table.AddRow()
                MVFan = MV_FAN.Fan2
                dg_table(m_intRowIndex, 0) = Language("SM_Minimum") & " " & Language("SM_Vent") & " " & Language("SM_Fan") & " " & MVFan.ToString().Replace("Fan", "")
                dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos7
                dg_table(m_intRowIndex, 2) = "CurtainSetting.MinVentPosMVFan2#" & CStr(CurtainNumber + 1)

                dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)
            End If
            ' On/off fan rows are split between curtains: curtain 0 gets Fan3 and Fan4, plus Fan8
            ' and Fan9 when the smart type has 10 relays.
            If CurtainNumber = 0 Then
                AddCurtainsOnOffFanSetting(dg_table, CurtainNumber, ON_OFF_FAN.Fan3)
                AddCurtainsOnOffFanSetting(dg_table, CurtainNumber, ON_OFF_FAN.Fan4)
                If m_listIntNOFRelayForType(m_enumSmartType) = 10 Then
                    AddCurtainsOnOffFanSetting(dg_table, CurtainNumber, ON_OFF_FAN.Fan8)
                    AddCurtainsOnOffFanSetting(dg_table, CurtainNumber, ON_OFF_FAN.Fan9)
                End If
            End If

            ' Fan5 is added for every curtain that passes the CURTAIN_OPEN check.
            AddCurtainsOnOffFanSetting(dg_table, CurtainNumber, ON_OFF_FAN.Fan5)
            ' Curtain2 gets Fan6 and Fan7, and also Fan8 and Fan9 when the relay count is 10.
            If CurtainNumber = Curtains.Curtain2 Then
                AddCurtainsOnOffFanSetting(dg_table, CurtainNumber, ON_OFF_FAN.Fan6)
                AddCurtainsOnOffFanSetting(dg_table, CurtainNumber, ON_OFF_FAN.Fan7)
                If m_listIntNOFRelayForType(m_enumSmartType) = 10 Then
                    AddCurtainsOnOffFanSetting(dg_table, CurtainNumber, ON_OFF_FAN.Fan8)
                    AddCurtainsOnOffFanSetting(dg_table, CurtainNumber, ON_OFF_FAN.Fan9)
                End If
            End If
            ' Natural ventilation rows are written last and close each curtain block.
            AddCurtainsNaturalSetting(dg_table, CurtainNumber)

        End If
    End Sub

#End Region

End Class
