' Copies curtain parameters edited in a settings grid back into the shared
' m_structSettings.CurtainSetting entries, one pass per curtain from Curtain1 through Curtain2.
' Each field is looked up by a row name built from a setting name and a per-curtain suffix, and
' the field's current value is passed into Utilities.GetValueFromGridByName on the same call.
' Groups of fields are read only when the controller's configuration enables them (analog output
' functions, MV fan device groups, relay count, natural ventilation), so fields outside an enabled
' group keep whatever value the struct already held.
Imports System.text
Imports System.Xml.Serialization
Imports DalnoMex

Partial Public Class Settings
    Inherits cSmartTable

#Region "Structs per type"


    ''' <summary>
    ''' Fills the struct in place through the With block, so m_structSettings must already hold the
    ''' previous settings before this runs, because each grid lookup receives that previous value as
    ''' its last argument.
    ''' </summary>
    Private Sub UpdateCurtainStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Curtains are iterated by enum value, so the loop covers every value from Curtain1 to
        ' Curtain2 inclusive.
        For ixCurtain As Curtains = Curtains.Curtain1 To Curtains.Curtain2
            With m_structSettings.CurtainSetting(ixCurtain)
                ' In the row name, + binds tighter than &, so ixCurtain + 1 is added before
                ' concatenation; with a curtain value of 0 the name is
                ' "CurtainSetting.MinVentPos#1".
                .Min_Vent_Pos1 = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPos#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).Min_Vent_Pos1)

                ' The TRIAC speed range is read only when TRIAC is among the configured analog
                ' output functions; otherwise Min_Vent_Pos2 and Min_Vent_Pos3 stay unchanged.
                If m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.TRIAC) Then
                    .Min_Vent_Pos2 = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.TriacVarSpeedFrom#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).Min_Vent_Pos2)
                    .Min_Vent_Pos3 = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.TriacVarSpeedTo#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).Min_Vent_Pos3)
                End If

                ' The same gating applies to the variable fan speed range held in Min_Vent_Pos4
                ' and Min_Vent_Pos5, keyed on VAR_FAN.
                If m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.VAR_FAN) Then
                    .Min_Vent_Pos4 = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.VarFanVarSpeedFrom#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).Min_Vent_Pos4)
                    .Min_Vent_Pos5 = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.VarFanVarSpeedTo#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).Min_Vent_Pos5)
                End If

                ' Min_Vent_Pos6 and Min_Vent_Pos7 follow MV fans 1 and 2 (device group MV_FAN)
                ' respectively.
                If m_objDeviceManager.DeviceGroupExist(DevicesGroups.MV_FAN, 0) Then
                    .Min_Vent_Pos6 = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPosMVFan1#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).Min_Vent_Pos6)
                End If

                ' The second argument selects the group index, 1 here versus 0 above, and each is
                ' checked on its own, so either fan can be present without the other.
                If m_objDeviceManager.DeviceGroupExist(DevicesGroups.MV_FAN, 1) Then
                    .Min_Vent_Pos7 = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPosMVFan2#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).Min_Vent_Pos7)
                End If

                ' Per-fan minimum positions are split between curtains: Curtain1 reads indexes 0,
                ' 1 and 2, Curtain2 reads 2, 3 and 4, and both read 5 and 6 on a ten-relay type.
                ' Indexes not read for a curtain keep their prior values.
                If ixCurtain = Curtains.Curtain1 Then
                    ' The fan index is concatenated as a digit, so index 0 with a curtain value of
                    ' 0 gives "CurtainSetting.MinVentPosMVFan0#1".
                    .Min_Vent_Pos_ForFan(0) = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPosMVFan" & 0 & "#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).Min_Vent_Pos_ForFan(0))
                    .Min_Vent_Pos_ForFan(1) = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPosMVFan" & 1 & "#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).Min_Vent_Pos_ForFan(1))
                    ' The relay count is looked up for the current smart type, and only a count of
                    ' exactly 10 enables the extra indexes 5 and 6.
                    If m_listIntNOFRelayForType(m_enumSmartType) = 10 Then
                        .Min_Vent_Pos_ForFan(5) = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPosMVFan" & 5 & "#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).Min_Vent_Pos_ForFan(5))
                        .Min_Vent_Pos_ForFan(6) = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPosMVFan" & 6 & "#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).Min_Vent_Pos_ForFan(6))
                    End If
                End If

                ' Index 2 is read for both curtains, each from the row carrying its own suffix.
                .Min_Vent_Pos_ForFan(2) = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPosMVFan" & 2 & "#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).Min_Vent_Pos_ForFan(2))
                If ixCurtain = Curtains.Curtain2 Then
                    .Min_Vent_Pos_ForFan(3) = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPosMVFan" & 3 & "#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).Min_Vent_Pos_ForFan(3))
                    .Min_Vent_Pos_ForFan(4) = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPosMVFan" & 4 & "#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).Min_Vent_Pos_ForFan(4))
                    If m_listIntNOFRelayForType(m_enumSmartType) = 10 Then
                        .Min_Vent_Pos_ForFan(5) = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPosMVFan" & 5 & "#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).Min_Vent_Pos_ForFan(5))
                        .Min_Vent_Pos_ForFan(6) = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPosMVFan" & 6 & "#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).Min_Vent_Pos_ForFan(6))
                    End If
                End If

                ' Natural ventilation parameters are read only when it is allowed; with any other
                ' value the whole block is skipped and the stored values are kept.
                If m_enumAllowNatural = YES_NO.YES Then
                    ' The grid value is converted to Single and passed through DiffToTransmit
                    ' before storing, unlike the other fields, which are stored as read; CloseDiff
                    ' below gets the same conversion.
                    .OpenDiff = DiffToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.OpenDiff#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).OpenDiff)))
                    .CloseDiff = DiffToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.CloseDiff#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).CloseDiff)))
                    .delay = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.delay#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).delay)
                    .MinOpen = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinOpen#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).MinOpen)
                    .MaxOpen = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MaxOpen#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).MaxOpen)
                    .Step_Size = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.Step_Size#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).Step_Size)
                    .WindDirFrom = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.WindDirFrom#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).WindDirFrom)
                    .WindDirTo = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.WindDirTo#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).WindDirTo)
                    .CloseWindSpeed = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.CloseWindSpeed#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).CloseWindSpeed)
                    .MinOpenWindSpeedIn = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinOpenWindSpeedIn#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).MinOpenWindSpeedIn)
                    .MinOpenWindSpeedOut = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinOpenWindSpeedOut#" & ixCurtain + 1, 0, , m_structSettings.CurtainSetting(ixCurtain).MinOpenWindSpeedOut)
                End If
            End With
        Next
    End Sub


#End Region

End Class
