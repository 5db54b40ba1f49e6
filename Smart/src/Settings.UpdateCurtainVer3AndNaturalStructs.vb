' Copies the curtain and natural-ventilation values from the settings grid into the shared
' m_structSettings structure. Each value is looked up by a row name and replaces the matching
' field, with the field's current value passed as the last argument to
' Utilities.GetValueFromGridByName. For curtains, which rows are read depends on the controller
' type, the analog output functions, the MV fan devices that exist and the relay count for the
' type. Fields whose rows are not read keep the values they already had. Temperature differentials
' are converted by DiffToTransmit before they are stored, and time values by
' Utilities.FromTimeToNum.
Option Strict Off
Imports DalnoMex

Partial Public Class Settings
    Inherits cSmartTable


    ''' <summary>
    ''' Loops from Curtain1 to Curtain2 inclusive and writes each value into that curtain's
    ''' CurtainSetting entry, so the same row names are read once per curtain with a different
    ''' suffix.
    ''' </summary>
    Private Sub UpdateCurtainStructVer3(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        For cont = Curtains.Curtain1 To Curtains.Curtain2
            With m_structSettings.CurtainSetting(cont)

                ' Row keys end in "#" followed by cont + 1. Because + binds tighter than &, the
                ' sum is computed first, so cont = 0 gives "CurtainSetting.MinVentPos#1".
                .Min_Vent_Pos1 = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPos#" & cont + 1, 0, 0, .Min_Vent_Pos1)

                ' Min_Vent_Pos2 to Min_Vent_Pos5 are shared slots, and the rows that fill them
                ' depend on the controller type chosen here.
                Select Case m_enumSmartType
                    Case SmartType.HOOD_FLOOR_HOOD_4, SmartType.HOOD_FLOOR_HOOD_8, SmartType.SMART_10__SMART_14
                        ' For these types the check is by position: only analog outputs 1 and 2
                        ' are tested. A var fan on output 1 fills Pos2 and Pos3, and a var fan on
                        ' output 2 fills Pos4 and Pos5. Both can apply at once.
                        If m_listEnumAnalogOutputsFunctions(1) = Analog_Outputs.VAR_FAN Then
                            .Min_Vent_Pos2 = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.VarFanVar1SpeedFrom#" & cont + 1, 0, 0, .Min_Vent_Pos2)
                            .Min_Vent_Pos3 = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.VarFanVar1SpeedTo#" & cont + 1, 0, 0, .Min_Vent_Pos3)
                        End If

                        If (m_listEnumAnalogOutputsFunctions(2) = Analog_Outputs.VAR_FAN) Then
                            .Min_Vent_Pos4 = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.VarFanVar2SpeedFrom#" & cont + 1, 0, 0, .Min_Vent_Pos4)
                            .Min_Vent_Pos5 = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.VarFanVar2SpeedTo#" & cont + 1, 0, 0, .Min_Vent_Pos5)
                        End If
                    Case Else
                        ' For every other type the check is whether any analog output has the
                        ' function, whatever its index. A triac fills Pos2 and Pos3, and a var fan
                        ' fills Pos4 and Pos5.
                        If m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.TRIAC) Then
                            .Min_Vent_Pos2 = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.TriacVarSpeedFrom#" & cont + 1, 0, 0, .Min_Vent_Pos2)
                            .Min_Vent_Pos3 = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.TriacVarSpeedTo#" & cont + 1, 0, 0, .Min_Vent_Pos3)
                        End If

                        If m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.VAR_FAN) Then
                            .Min_Vent_Pos4 = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.VarFanVarSpeedFrom#" & cont + 1, 0, 0, .Min_Vent_Pos4)
                            .Min_Vent_Pos5 = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.VarFanVarSpeedTo#" & cont + 1, 0, 0, .Min_Vent_Pos5)
                        End If
                End Select


                ' Pos6 and Pos7 are read only when the device manager reports the MV_FAN group for
                ' Fan1 or Fan2 respectively.
                If m_objDeviceManager.DeviceGroupExist(DevicesGroups.MV_FAN, MV_FAN.Fan1) Then
                    .Min_Vent_Pos6 = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPosMVFan1#" & cont + 1, 0, 0, .Min_Vent_Pos6)
                End If
                If m_objDeviceManager.DeviceGroupExist(DevicesGroups.MV_FAN, MV_FAN.Fan2) Then
                    .Min_Vent_Pos7 = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPosMVFan2#" & cont + 1, 0, 0, .Min_Vent_Pos7)
                End If

                ' The per-relay minimum positions are split between the curtains. Curtain1 reads A
                ' and B, both curtains read C, and Curtain2 reads D and E. On 10-relay types, F
                ' and G are read for each curtain into its own entry.
                If cont = Curtains.Curtain1 Then
                    ' The relay enum is joined into the key as its numeric value, so the key is
                    ' "CurtainSetting.MinVentPosMVFan", then that number, then "#" and the curtain
                    ' index.
                    .Min_Vent_Pos_ForFan(eRelayOutputs2._A) = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPosMVFan" & eRelayOutputs2._A & "#" & cont + 1, 0, 0, .Min_Vent_Pos_ForFan(eRelayOutputs2._A))
                    .Min_Vent_Pos_ForFan(eRelayOutputs2._B) = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPosMVFan" & eRelayOutputs2._B & "#" & cont + 1, 0, 0, .Min_Vent_Pos_ForFan(eRelayOutputs2._B))
                    ' m_listIntNOFRelayForType is indexed by the smart type, and only a count of
                    ' exactly 10 adds the F and G relays.
                    If (m_listIntNOFRelayForType.Item(m_enumSmartType) = 10) Then
                        .Min_Vent_Pos_ForFan(eRelayOutputs2._F) = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPosMVFan" & eRelayOutputs2._F & "#" & cont + 1, 0, 0, .Min_Vent_Pos_ForFan(eRelayOutputs2._F))
                        .Min_Vent_Pos_ForFan(eRelayOutputs2._G) = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPosMVFan" & eRelayOutputs2._G & "#" & cont + 1, 0, 0, .Min_Vent_Pos_ForFan(eRelayOutputs2._G))
                    End If
                End If

                .Min_Vent_Pos_ForFan(eRelayOutputs2.C) = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPosMVFan" & eRelayOutputs2.C & "#" & cont + 1, 0, 0, .Min_Vent_Pos_ForFan(eRelayOutputs2.C))
                If cont = Curtains.Curtain2 Then
                    .Min_Vent_Pos_ForFan(eRelayOutputs2.D) = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPosMVFan" & eRelayOutputs2.D & "#" & cont + 1, 0, 0, .Min_Vent_Pos_ForFan(eRelayOutputs2.D))
                    .Min_Vent_Pos_ForFan(eRelayOutputs2.E) = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPosMVFan" & eRelayOutputs2.E & "#" & cont + 1, 0, 0, .Min_Vent_Pos_ForFan(eRelayOutputs2.E))
                    ' This is the same 10-relay test as for Curtain1, so on such types F and G are
                    ' read under both the "#1" and the "#2" suffix.
                    If (m_listIntNOFRelayForType.Item(m_enumSmartType) = 10) Then
                        .Min_Vent_Pos_ForFan(eRelayOutputs2._F) = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPosMVFan" & eRelayOutputs2._F & "#" & cont + 1, 0, 0, .Min_Vent_Pos_ForFan(eRelayOutputs2._F))
                        .Min_Vent_Pos_ForFan(eRelayOutputs2._G) = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinVentPosMVFan" & eRelayOutputs2._G & "#" & cont + 1, 0, 0, .Min_Vent_Pos_ForFan(eRelayOutputs2._G))
                    End If
                End If



                ' The natural-ventilation curtain fields are read only when m_enumAllowNatural is
                ' YES. Otherwise the struct keeps its earlier values for all of them.
                If m_enumAllowNatural = (YES_NO.YES) Then
                    ' The open and close differentials pass through DiffToTransmit, while the
                    ' delay, opening limits, step, wind direction and wind speed values below are
                    ' stored exactly as read.
                    .OpenDiff = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.OpenDiff#" & cont + 1, 0, 0, .OpenDiff))
                    .CloseDiff = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.CloseDiff#" & cont + 1, 0, 0, .CloseDiff))
                    .delay = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.delay#" & cont + 1, 0, 0, .delay)
                    .MinOpen = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinOpen#" & cont + 1, 0, 0, .MinOpen)
                    .MaxOpen = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MaxOpen#" & cont + 1, 0, 0, .MaxOpen)
                    .Step_Size = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.Step_Size#" & cont + 1, 0, 0, .Step_Size)
                    .WindDirFrom = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.WindDirFrom#" & cont + 1, 0, 0, .WindDirFrom)
                    .WindDirTo = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.WindDirTo#" & cont + 1, 0, 0, .WindDirTo)
                    .CloseWindSpeed = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.CloseWindSpeed#" & cont + 1, 0, 0, .CloseWindSpeed)
                    .MinOpenWindSpeedIn = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinOpenWindSpeedIn#" & cont + 1, 0, 0, .MinOpenWindSpeedIn)
                    .MinOpenWindSpeedOut = Utilities.GetValueFromGridByName(dg_table, "CurtainSetting.MinOpenWindSpeedOut#" & cont + 1, 0, 0, .MinOpenWindSpeedOut)
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Fills the single NaturalSeeting block. Its keys carry no "#" suffix because there is only
    ''' one entry, not one per curtain.
    ''' </summary>
    Private Sub UpdateNaturalStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        With m_structSettings
            .NaturalSeeting.FromDay = Utilities.GetValueFromGridByName(dg_table, "Natural.FromDay", 0, 0, .NaturalSeeting.FromDay)
            .NaturalSeeting.ToDay = Utilities.GetValueFromGridByName(dg_table, "Natural.ToDay", 0, 0, .NaturalSeeting.ToDay)

            ' The time rows are read with the current numeric field as the last argument, and the
            ' result is converted by Utilities.FromTimeToNum before it is stored.
            .NaturalSeeting.FromTime = Utilities.FromTimeToNum(Utilities.GetValueFromGridByName(dg_table, "Natural.FromTime", 0, 0, .NaturalSeeting.FromTime))
            .NaturalSeeting.ToTime = Utilities.FromTimeToNum(Utilities.GetValueFromGridByName(dg_table, "Natural.ToTime", 0, 0, .NaturalSeeting.ToTime))

            ' The five temperature values, including TemperatureBand, go through DiffToTransmit
            ' before storage.
            .NaturalSeeting.LoTemperatureDiff = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "Natural.LoTemperatureDiff", 0, 0, .NaturalSeeting.LoTemperatureDiff))
            .NaturalSeeting.HiTemperatureDiff = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "Natural.HiTemperatureDiff", 0, 0, .NaturalSeeting.HiTemperatureDiff))
            .NaturalSeeting.LoOutTemperatureDiff = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "Natural.LoOutTemperatureDiff", 0, 0, .NaturalSeeting.LoOutTemperatureDiff))
            .NaturalSeeting.HiOutTemperatureDiff = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "Natural.HiOutTemperatureDiff", 0, 0, .NaturalSeeting.HiOutTemperatureDiff))
            .NaturalSeeting.TemperatureBand = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "Natural.TemperatureBand", 0, 0, .NaturalSeeting.TemperatureBand))
            ' The two wind speed limits are stored without conversion, in the same way as the
            ' curtain wind speeds.
            .NaturalSeeting.MaxWindSpeedEnter = Utilities.GetValueFromGridByName(dg_table, "Natural.MaxWindSpeedEnter", 0, 0, .NaturalSeeting.MaxWindSpeedEnter)
            .NaturalSeeting.ExitWindSpeed = Utilities.GetValueFromGridByName(dg_table, "Natural.ExitWindSpeed", 0, 0, .NaturalSeeting.ExitWindSpeed)
        End With
    End Sub

End Class
