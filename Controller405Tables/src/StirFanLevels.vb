''' <summary>
''' Adapts the base stir-fan level table to stir-fan relays STIRFAN1..STIRFAN15. After base
''' initialization it rebuilds the variable-speed fan lists for stir-fan analog outputs 1 to 4. It
''' places the image columns right after those fans and starts data copying at index 9.
''' GetActualDevices lists the existing relays in enum order. SetLevelDevicesData then walks that
''' list, filling DeviceID and, optionally, the fan mode by position. It looks up each mode by the
''' relay's offset from STIRFAN1, so relay STIRFAN3 uses bit or slot 2.
''' </summary>
Public Class StirFanLevels
    Inherits Ralsator.StirFanLevels

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Me.m_ListboolExistVarSpeedFan.Clear()
        Me.m_listEnumVarSpeed.Clear()
        GetExistVarSpeedFans(Ralsator.modConsts.Analog_Outputs.VARIABLE_STIR_FAN_1, Ralsator.modConsts.Analog_Outputs.VARIABLE_STIR_FAN_4)
        Me.m_intImagesStartColumn = m_listEnumVarSpeed.Count + 1
        Me.m_intCopyDataStartIndex = 9
    End Sub

    Protected Overrides Sub GetActualDevices()
        ' Takes every existing relay from STIRFAN1 to STIRFAN15, in enum order.
        For heater As modConsts.Relays = modConsts.Relays.STIRFAN1 To modConsts.Relays.STIRFAN15
            If RelayExist(heater) Then
                Me.m_listEnumStirFans.Add(heater)
            End If
        Next
    End Sub

    Protected Overrides Sub SetLevelDevicesData(ByRef LevelCompleteInfo As Object, Optional ByVal GetFanMode As Boolean = True)
        Dim level_indx As Integer
        Dim level_mode As StirFanWorkingMode

        For counter As Integer = 0 To Me.m_listEnumStirFans.Count - 1
            If GetFanMode Then
                level_mode = GetDeviceFanMode(LevelCompleteInfo.LevelStirFanTotalMode, Me.m_listEnumStirFans(counter) - modConsts.Relays.STIRFAN1)
                LevelCompleteInfo.DeviceFanModes(level_indx) = level_mode
            End If
            LevelCompleteInfo.DeviceID(level_indx) = Me.m_listEnumStirFans(counter)
            level_indx += 1
        Next counter
    End Sub
End Class
