' Checks values entered in a curtain settings grid and defines the class that holds every setting
' group in memory. ValidateCurtainSetting puts the bounds for the named parameter into the shared
' m_intMinValue and m_intMaxValue fields and tests the shared m_intValue against them for paired
' parameters. It keeps MinOpen/MaxOpen, each From/To speed pair and OpenDiff/CloseDiff ordered by
' writing into the neighbouring grid row. help_array supplies the value a rejected cell is
' restored from and is updated whenever a neighbour is adjusted. structSettings sizes its arrays
' and initializes its by-speed members when constructed.
Imports DalnoMex
Imports ZalviNo

Partial Public Class Settings
    Inherits cSmartTable
#Region "Private func"

#Region "Validate values"
    ''' <summary>
    ''' Partners are found by the name structName.Param#CurtainNumber, but corrections are written
    ''' by position, so a To, MaxOpen or CloseDiff row must sit directly below its From, MinOpen or
    ''' OpenDiff row. For parameters with only a bounds assignment, the Select ends with no check or
    ''' grid write in this method.
    ''' </summary>
    Private Sub ValidateCurtainSetting(ByVal structName As String, _
                                       ByVal ParameterName As String, _
                                       ByVal CurtainNumber As Integer, _
                                       ByVal RowIndex As Integer, _
                                       ByVal columnIndex As Integer, _
                                       ByRef dg_table As datagridTable)
        Dim index As Integer
        Select Case ParameterName
            Case "delay"
                ' Only delay has a lower bound above zero.
                m_intMinValue = 10 : m_intMaxValue = 999
            Case "MinOpen"
                m_intMinValue = 0 : m_intMaxValue = 100
                ' An in-range MinOpen above the current MaxOpen raises MaxOpen to match, e.g.
                ' MinOpen 70 against MaxOpen 50 sets the next row to 70. An in-range value that is
                ' not above MaxOpen ends the Select without touching the grid or help_array.
                If CheckMinMaxValue(m_intValue, m_intMinValue, m_intMaxValue) Then
                    If Val(m_intValue) > CInt(Utilities.GetValueFromGridByName(dg_table, structName & ".MaxOpen#" & CurtainNumber, 0, index, Nothing)) Then
                        dg_table(RowIndex + 1, columnIndex, -1) = dg_table(RowIndex, columnIndex, -1)
                        ' help_array must follow the pushed partner, or a later rejection of that
                        ' cell would restore the old, now smaller value.
                        help_array(RowIndex + 1, columnIndex) = dg_table(RowIndex + 1, columnIndex, -1)
                        Exit Sub
                    End If
                Else
                    ' Out of range: show the bounds, then put back the value held in help_array
                    ' for this cell.
                    ShowMinMaxMsg(Language("Smart_Msg0"), m_intMinValue, m_intMaxValue)
                    dg_table(RowIndex, columnIndex, -1) = help_array(RowIndex, columnIndex)
                    exit sub
                End If
            Case "MaxOpen"
                ' The lower bound is the current MinOpen, e.g. MinOpen 30 gives MaxOpen a range of
                ' 30 to 100, so the pair cannot be inverted from this side.
                m_intMinValue = CInt(Utilities.GetValueFromGridByName(dg_table, structName & ".MinOpen#" & CurtainNumber, 0, index, Nothing)) : m_intMaxValue = 100
            Case "Step_Size"
                m_intMinValue = 0 : m_intMaxValue = 100
            Case "MinVentPos"
                m_intMinValue = 0 : m_intMaxValue = 100
            Case "TriacVarSpeedFrom"
                m_intMinValue = 0 : m_intMaxValue = 100
                ' Same pattern as MinOpen: an in-range From above its To pushes the To row up to
                ' the same value.
                If CheckMinMaxValue(m_intValue, m_intMinValue, m_intMaxValue) Then
                    If Val(m_intValue) > CInt(Utilities.GetValueFromGridByName(dg_table, structName & ".TriacVarSpeedTo#" & CurtainNumber, 0, index, Nothing)) Then
                        dg_table(RowIndex + 1, columnIndex, -1) = dg_table(RowIndex, columnIndex, -1)
                        help_array(RowIndex + 1, columnIndex) = dg_table(RowIndex + 1, columnIndex, -1)
                        Exit Sub
                    End If
                Else
                    ShowMinMaxMsg(Language("Smart_Msg0"), m_intMinValue, m_intMaxValue)
                    dg_table(RowIndex, columnIndex, -1) = help_array(RowIndex, columnIndex)
                    Exit Sub
                End If
            Case "TriacVarSpeedTo"
                ' To is bounded below by the current From value, mirroring MaxOpen.
                m_intMinValue = CInt(Utilities.GetValueFromGridByName(dg_table, structName & ".TriacVarSpeedFrom#" & CurtainNumber, 0, index, Nothing)) : m_intMaxValue = 100
            Case "VarFanVarSpeedFrom"
                m_intMinValue = 0 : m_intMaxValue = 100
                ' First variable fan speed pair, handled like the triac pair.
                If CheckMinMaxValue(m_intValue, m_intMinValue, m_intMaxValue) Then
                    If Val(m_intValue) > CInt(Utilities.GetValueFromGridByName(dg_table, structName & ".VarFanVarSpeedTo#" & CurtainNumber, 0, index, Nothing)) Then
                        dg_table(RowIndex + 1, columnIndex, -1) = dg_table(RowIndex, columnIndex, -1)
                        help_array(RowIndex + 1, columnIndex) = dg_table(RowIndex + 1, columnIndex, -1)
                        Exit Sub
                    End If
                Else
                    ShowMinMaxMsg(Language("Smart_Msg0"), m_intMinValue, m_intMaxValue)
                    dg_table(RowIndex, columnIndex, -1) = help_array(RowIndex, columnIndex)
                    Exit Sub
                End If
            Case "VarFanVarSpeedTo"
                m_intMinValue = CInt(Utilities.GetValueFromGridByName(dg_table, structName & ".VarFanVarSpeedFrom#" & CurtainNumber, 0, index, Nothing)) : m_intMaxValue = 100
            ' Speed pair 1 follows the same rule.
            Case "VarFanVar1SpeedFrom"
                m_intMinValue = 0 : m_intMaxValue = 100
                If CheckMinMaxValue(m_intValue, m_intMinValue, m_intMaxValue) Then
                    If Val(m_intValue) > CInt(Utilities.GetValueFromGridByName(dg_table, structName & ".VarFanVar1SpeedTo#" & CurtainNumber, 0, index, Nothing)) Then
                        dg_table(RowIndex + 1, columnIndex, -1) = dg_table(RowIndex, columnIndex, -1)
                        help_array(RowIndex + 1, columnIndex) = dg_table(RowIndex + 1, columnIndex, -1)
                        Exit Sub
                    End If

                Else
                    ShowMinMaxMsg(Language("Smart_Msg0"), m_intMinValue, m_intMaxValue)
                    dg_table(RowIndex, columnIndex, -1) = help_array(RowIndex, columnIndex)
                    exit sub
                End If
            Case "VarFanVar1SpeedTo"
                m_intMinValue = CInt(Utilities.GetValueFromGridByName(dg_table, structName & ".VarFanVar1SpeedFrom#" & CurtainNumber, 0, index, Nothing)) : m_intMaxValue = 100
            ' Speed pair 2 follows the same rule.
            Case "VarFanVar2SpeedFrom"
                m_intMinValue = 0 : m_intMaxValue = 100
                If CheckMinMaxValue(m_intValue, m_intMinValue, m_intMaxValue) Then
                    If Val(m_intValue) > CInt(Utilities.GetValueFromGridByName(dg_table, structName & ".VarFanVar2SpeedTo#" & CurtainNumber, 0, index, Nothing)) Then
                        dg_table(RowIndex + 1, columnIndex, -1) = dg_table(RowIndex, columnIndex, -1)
                        help_array(RowIndex + 1, columnIndex) = dg_table(RowIndex + 1, columnIndex, -1)
                        Exit Sub
                    End If
                Else
                    ShowMinMaxMsg(Language("Smart_Msg0"), m_intMinValue, m_intMaxValue)
                    dg_table(RowIndex, columnIndex, -1) = help_array(RowIndex, columnIndex)
                    Exit Sub
                End If
            Case "VarFanVar2SpeedTo"
                ' Lower bound is speed pair 2's From value.
                m_intMinValue = CInt(Utilities.GetValueFromGridByName(dg_table, structName & ".VarFanVar2SpeedFrom#" & CurtainNumber, 0, index, Nothing)) : m_intMaxValue = 100
            Case "MinVentPosOnOffFan"
                m_intMinValue = 0 : m_intMaxValue = 100
            Case "MinVentPosMVFan0", "MinVentPosMVFan1", "MinVentPosMVFan2", _
                    "MinVentPosMVFan3", "MinVentPosMVFan4", "MinVentPosMVFan5", "MinVentPosMVFan6"
                m_intMinValue = 0 : m_intMaxValue = 100
            ' Both ends of the wind direction window accept the full 0 to 360 range.
            Case "WindDirFrom", "WindDirTo"
                m_intMinValue = 0 : m_intMaxValue = 360
            Case "MinOpenWindSpeedIn", "MinOpenWindSpeedOut"
                m_intMinValue = 0 : m_intMaxValue = 100
            Case "OpenDiff"
                ' The raw limits for OpenDiff are shifted 0.5 above those of CloseDiff, matching
                ' the 0.5 gap kept between the two.
                m_intMinValue = DiffToView(-19.5!)
                m_intMaxValue = DiffToView(20.0!)
                If CheckMinMaxValue(m_intValue, m_intMinValue, m_intMaxValue) Then
                    ' OpenDiff must stay at least 0.5 above CloseDiff; e.g. OpenDiff 2 with
                    ' CloseDiff 2 fails 2 < 2.5, so the CloseDiff row below becomes 1.5.
                    If Val(m_intValue) < (Utilities.GetValueFromGridByName(dg_table, structName & ".CloseDiff#" & CurtainNumber, 0, index, Nothing) + 0.5) Then
                        dg_table(RowIndex + 1, columnIndex, -1) = dg_table(RowIndex, columnIndex, -1) - 0.5
                        help_array(RowIndex + 1, columnIndex) = dg_table(RowIndex + 1, columnIndex, -1)
                        Exit Sub
                    End If
                Else
                    ' Unlike the other parameters, an out-of-range difference is restored
                    ' silently, without ShowMinMaxMsg.
                    dg_table(RowIndex, columnIndex, -1) = help_array(RowIndex, columnIndex)
                    exit sub
                End If
            Case "CloseDiff"
                m_intMinValue = DiffToView(-20.0!)
                m_intMaxValue = DiffToView(19.5!)
                
                If CheckMinMaxValue(m_intValue, m_intMinValue, m_intMaxValue) Then
                    ' Mirror of OpenDiff: e.g. CloseDiff 3 with OpenDiff 3 passes 3 > 2.5, so the
                    ' OpenDiff row above, at RowIndex - 1, becomes 3.5.
                    If Val(m_intValue) > Utilities.GetValueFromGridByName(dg_table, structName & ".OpenDiff#" & CurtainNumber, 0, index, Nothing) - 0.5 Then
                        dg_table(RowIndex - 1, columnIndex, -1) = dg_table(RowIndex, columnIndex, -1) + 0.5
                        help_array(RowIndex - 1, columnIndex) = dg_table(RowIndex - 1, columnIndex, -1)
                        Exit Sub
                    End If
                Else
                    dg_table(RowIndex, columnIndex, -1) = help_array(RowIndex, columnIndex)
                    exit sub
                End If

            ' Upper bound here is 99, not the 100 used by the wind speed minimum-opening cases.
            Case "CloseWindSpeed"
                m_intMinValue = 0 : m_intMaxValue = 99
        End Select
    End Sub
#End Region

    ''' <summary>
    ''' to manage all settings in memory and send to computer
    ''' </summary>
    Private Class structSettings
        Public TriacSetting As SM_VAR_FAN
        Public VarFanSetting As SM_VAR_FAN
        Public TriacSettingBySpeed As SM_VAR_FAN_BY_SPEED
        Public VarFanSettingBySpeed As SM_VAR_FAN_BY_SPEED
        Public VarFan2SettingBySpeed As SM_VAR_FAN_BY_SPEED
        Public VariableHeatsetting As SM_VAR_HEAT
        Public MvFanSetting() As SM_MV_FAN
        Public OnOffFanSetting() As SM_ON_OFF_FAN
        Public CoolingSetting As SM_COOLING
        Public RoomHeatSetting As SM_ROOM_HEAT
        Public FloorHeatSetting As SM_FLOOR_HEAT
        Public CurtainSetting() As SM_SET_Curtain
        Public NaturalSeeting As SM_NATURAL_CON
        Public InletSetting As SM_INLET
        Public TimerSetting() As SM_TIMER
        Public LightSetting() As SM_LIGHT

        ''' <summary>
        ''' ReDim takes upper bounds, so the arrays get 2 MV fan, 8 on/off fan, 2 curtain, 3 timer
        ''' and 5 light entries.
        ''' </summary>
        Public Sub New()
            ReDim MvFanSetting(1)
            ReDim OnOffFanSetting(7)
            ReDim CurtainSetting(1)
            ' The loop limit must match CurtainSetting's upper bound of 1 so each curtain gets its
            ' own 7-entry array (indexes 0 to 6).
            For i As Integer = 0 To 1
                ReDim CurtainSetting(i).Min_Vent_Pos_ForFan(6)
            Next
            ReDim TimerSetting(2)
            ReDim LightSetting(4)
            ' Only the by-speed members are initialized here; the other single members receive no
            ' setup in this constructor.
            TriacSettingBySpeed.initialize()
            VarFanSettingBySpeed.initialize()
            VarFan2SettingBySpeed.initialize()
        End Sub
    End Class
#End Region
End Class
