' Builds one curtain's block of rows in a settings grid, with one row for each minimum-vent
' setting that fits the installed devices and the controller type. Each row holds a localized
' label, the stored value from m_structSettings.CurtainSetting, a setting key with a 1-based
' curtain suffix, and the result of increase(m_intRowIndex). m_intRowIndex and m_intHeaderRowIndex
' are class state shared by both methods and across calls, so blocks and rows land in the order
' they are added. AddCurtainsSettingVer3 writes the header and most rows, passes each on/off fan
' to AddCurtainsOnOffFanSetting, and ends with AddCurtainsNaturalSetting.
Option Explicit On
Imports DalnoMex

Partial Public Class Settings
    Inherits cSmartTable

#Region "Variables"

#End Region

#Region "Functions & Sub New"

    ''' <summary>
    ''' Adds nothing unless a CURTAIN_OPEN device group exists for this curtain. Otherwise it
    ''' appends a header, then rows in a fixed order: minimum position, speed ranges, MV fans,
    ''' on/off fans, natural settings.
    ''' </summary>
    Private Sub AddCurtainsSettingVer3(ByRef dg_table As datagridTable, ByVal CurtainNumber As Curtains)
        If (m_objDeviceManager.DeviceGroupExist(DevicesGroups.CURTAIN_OPEN, CurtainNumber)) Then
            dg_table.AddRow()
            ' Records this header's grid row in header_rows_list at the slot given by
            ' m_intHeaderRowIndex, which is advanced through increase.
            header_rows_list.Insert(increase(m_intHeaderRowIndex), m_intRowIndex)
            ' With CurtainNumber 0 the title is the upper-cased curtain word followed by "1".
            dg_table(increase(m_intRowIndex), 0) = Language("SM_Curtain").ToString.ToUpper & " " & (CurtainNumber + 1)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language("SM_Minimum") & " " & Language("SM_Position")
            dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos1
            ' The key suffix adds 1 to the curtain enum, so an enum value of 0 gives "#1".
            dg_table(m_intRowIndex, 2) = "CurtainSetting.MinVentPos#" & (CurtainNumber + 1)
            ' Rows advance only through increase, so each row keeps the order AddRow, then columns
            ' 0 to 2, then column 3.
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)
            ' These three types check analog outputs 1 and 2 by position. All other types search
            ' the whole list for any TRIAC or VAR_FAN output.
            Select Case m_enumSmartType
                Case SmartType.SM1024WithCurtain, SmartType.SN3200, SmartType.SM4000
                    ' In both branches Min_Vent_Pos2/3 are the from/to pair for speed 1 and Pos4/5
                    ' the pair for speed 2. Only the keys differ: Var1/Var2 here, Triac/VarFan in
                    ' the other branch.
                    If (m_listEnumAnalogOutputsFunctions(1) = Analog_Outputs.VAR_FAN) Then
                        dg_table.AddRow()
                        dg_table(m_intRowIndex, 0) = Language("SM_Variable") & " " & Language("SM_Speed") & " " & "1" & " " & Language("SM_From")
                        dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos2
                        dg_table(m_intRowIndex, 2) = "CurtainSetting.VarFanVar1SpeedFrom#" & (CurtainNumber + 1)
                        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

                        dg_table.AddRow()
                        dg_table(m_intRowIndex, 0) = Language("SM_Variable") & " " & Language("SM_Speed") & " " & "1" & " " & Language("SM_To")
                        dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos3
                        dg_table(m_intRowIndex, 2) = "CurtainSetting.VarFanVar1SpeedTo#" & (CurtainNumber + 1)
                        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)
                    End If

                    If (m_listEnumAnalogOutputsFunctions(2) = Analog_Outputs.VAR_FAN) Then
                        dg_table.AddRow()
                        dg_table(m_intRowIndex, 0) = Language("SM_Variable") & " " & Language("SM_Speed") & " " & "2" & " " & Language("SM_From")
                        dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos4
                        dg_table(m_intRowIndex, 2) = "CurtainSetting.VarFanVar2SpeedFrom#" & (CurtainNumber + 1)
                        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

                        dg_table.AddRow()
                        dg_table(m_intRowIndex, 0) = Language("SM_Variable") & " " & Language("SM_Speed") & " " & "2" & " " & Language("SM_To")
                        dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos5
                        dg_table(m_intRowIndex, 2) = "CurtainSetting.VarFanVar2SpeedTo#" & (CurtainNumber + 1)
                        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)
                    End If
                Case Else
                    ' Any TRIAC output fills the speed 1 pair under TriacVarSpeed keys.
                    If m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.TRIAC) Then
                        dg_table.AddRow()
                        dg_table(m_intRowIndex, 0) = Language("SM_Variable") & " " & Language("SM_Speed") & " " & "1" & " " & Language("SM_From")
                        dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos2
                        dg_table(m_intRowIndex, 2) = "CurtainSetting.TriacVarSpeedFrom#" & (CurtainNumber + 1)
                        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

                        dg_table.AddRow()
                        dg_table(m_intRowIndex, 0) = Language("SM_Variable") & " " & Language("SM_Speed") & " " & "1" & " " & Language("SM_To")
                        dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos3
                        dg_table(m_intRowIndex, 2) = "CurtainSetting.TriacVarSpeedTo#" & (CurtainNumber + 1)
                        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)
                    End If

                    ' Any VAR_FAN output fills the speed 2 pair, keyed without a speed number.
                    If m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.VAR_FAN) Then
                        dg_table.AddRow()
                        dg_table(m_intRowIndex, 0) = Language("SM_Variable") & " " & Language("SM_Speed") & " " & "2" & " " & Language("SM_From")
                        dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos4
                        dg_table(m_intRowIndex, 2) = "CurtainSetting.VarFanVarSpeedFrom#" & (CurtainNumber + 1)
                        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

                        dg_table.AddRow()
                        dg_table(m_intRowIndex, 0) = Language("SM_Variable") & " " & Language("SM_Speed") & " " & "2" & " " & Language("SM_To")
                        dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos5
                        dg_table(m_intRowIndex, 2) = "CurtainSetting.VarFanVarSpeedTo#" & (CurtainNumber + 1)
                        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)
                    End If

            End Select

            ' Fan1 is stored in Min_Vent_Pos6 and Fan2 in Min_Vent_Pos7. Removing "Fan" from the
            ' enum name leaves only its suffix, so Fan1 is labelled "1".
            If (m_objDeviceManager.DeviceGroupExist(DevicesGroups.MV_FAN, MV_FAN.Fan1)) Then
                dg_table.AddRow()
                dg_table(m_intRowIndex, 0) = Language("SM_Minimum") & " " & Language("SM_Vent") & " " & Language("SM_Fan") & " " & MV_FAN.Fan1.ToString.Replace("Fan", "")
                dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos6
                dg_table(m_intRowIndex, 2) = "CurtainSetting.MinVentPosMVFan1#" & (CurtainNumber + 1)
                dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)
            End If

            If (m_objDeviceManager.DeviceGroupExist(DevicesGroups.MV_FAN, MV_FAN.Fan2)) Then
                dg_table.AddRow()
                dg_table(m_intRowIndex, 0) = Language("SM_Minimum") & " " & Language("SM_Vent") & " " & Language("SM_Fan") & " " & MV_FAN.Fan2.ToString.Replace("Fan", "")
                dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos7
                dg_table(m_intRowIndex, 2) = "CurtainSetting.MinVentPosMVFan2#" & (CurtainNumber + 1)
                dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)
            End If

            ' Curtain1 gets Fan3 and Fan4, Curtain2 gets Fan6 and Fan7, and both also get Fan8 and
            ' Fan9 when m_listIntNOFRelayForType gives 10 for the current type. Each fan still
            ' needs its device group to exist.
            If (CurtainNumber = Curtains.Curtain1) Then
                AddCurtainsOnOffFanSetting(dg_table, CurtainNumber, ON_OFF_FAN.Fan3)
                AddCurtainsOnOffFanSetting(dg_table, CurtainNumber, ON_OFF_FAN.Fan4)
                If (m_listIntNOFRelayForType(m_enumSmartType) = 10) Then
                    AddCurtainsOnOffFanSetting(dg_table, CurtainNumber, ON_OFF_FAN.Fan8)
                    AddCurtainsOnOffFanSetting(dg_table, CurtainNumber, ON_OFF_FAN.Fan9)
                End If
            End If

            ' Fan5 is offered for every curtain. It comes after Curtain1's extra fans and before
            ' Curtain2's.
            AddCurtainsOnOffFanSetting(dg_table, CurtainNumber, ON_OFF_FAN.Fan5)
            If (CurtainNumber = Curtains.Curtain2) Then
                AddCurtainsOnOffFanSetting(dg_table, CurtainNumber, ON_OFF_FAN.Fan6)
                AddCurtainsOnOffFanSetting(dg_table, CurtainNumber, ON_OFF_FAN.Fan7)
                If (m_listIntNOFRelayForType(m_enumSmartType) = 10) Then
                    AddCurtainsOnOffFanSetting(dg_table, CurtainNumber, ON_OFF_FAN.Fan8)
                    AddCurtainsOnOffFanSetting(dg_table, CurtainNumber, ON_OFF_FAN.Fan9)
                End If
            End If

            ' Natural settings always close the block, after every fan row.
            AddCurtainsNaturalSetting(dg_table, CurtainNumber)
        End If

    End Sub

    ''' <summary>
    ''' Appends a row only when this fan's ON_OFF_FAN group exists. It uses the caller's row
    ''' counter, so its rows appear in call order.
    ''' </summary>
    Private Sub AddCurtainsOnOffFanSetting(ByRef dg_table As datagridTable, ByVal CurtainNumber As Curtains, ByVal OnOffFan As ON_OFF_FAN)
        If (m_objDeviceManager.DeviceGroupExist(DevicesGroups.ON_OFF_FAN, OnOffFan)) Then
            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language("SM_Fan") & " " & OnOffFan.ToString.Replace("Fan", "")
            dg_table(m_intRowIndex, 1) = m_structSettings.CurtainSetting(CurtainNumber).Min_Vent_Pos_ForFan(OnOffFan)
            ' The & operator turns the enum into its numeric value rather than its name. The key
            ' therefore holds the number behind OnOffFan, while the label uses the name. These
            ' keys share the MinVentPosMVFan prefix with the MV fan rows.
            dg_table(m_intRowIndex, 2) = "CurtainSetting.MinVentPosMVFan" & OnOffFan & "#" & (CurtainNumber + 1)
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)
        End If
    End Sub

#End Region

End Class
