' Validates an edited cell in a settings grid by parameter name, for variable heat, floor heat,
' room heat and MV fan settings. Each routine sets the allowed range in m_intMinValue and
' m_intMaxValue, and for paired on/off parameters it checks the entered m_intValue with
' CheckMinMaxValue. A value that passes may push the paired row to keep a 0.2 gap between the two.
' A value that fails is restored from help_array. help_array mirrors the grid, so every value
' written to the grid is also copied into it, and a later revert then restores the adjusted value
' rather than an older one.
Imports DalnoMex
Partial Public Class Settings
    Inherits cSmartTable



    ''' <summary>
    ''' For min and max, only the range is set here, and each bound comes from the partner value so
    ''' that min cannot exceed max: with max at 60, a new min may range from 0 to 60. Diff_On and
    ''' Diff_Off are range-checked and kept at least 0.2 apart. The code writes to the row below
    ''' Diff_On and the row above Diff_Off, so the two rows must be adjacent in that order.
    ''' </summary>
    Private Sub ValidateVariableHeatSetting(ByVal structName As String, ByVal ParameterName As String, ByVal RowIndex As Integer, ByVal columnIndex As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Select Case ParameterName
            Case "min"
                m_intMaxValue = CInt(dg_table.GetValueFromGridByName(structName & ".max"))
                m_intMinValue = 0
            Case "max"
                m_intMaxValue = 100
                m_intMinValue = CInt(dg_table.GetValueFromGridByName(structName & ".min"))

            Case "Diff_On"
                ' Before DiffToView, Diff_On tops out at 19.8 and Diff_Off starts at -9.7, which
                ' leaves room for the 0.2 gap at both ends of the range.
                m_intMinValue = DiffToView(-9.9)
                m_intMaxValue = DiffToView(19.8)
                If CheckMinMaxValue(m_intValue, m_intMinValue, m_intMaxValue) = True Then
                    ' If Diff_On comes within 0.2 of Diff_Off, Diff_Off is raised. For example,
                    ' Diff_On 5.0 and Diff_Off 5.1 give 5.0 > 4.9, so the next row becomes
                    ' Format(5.2, "0.0") = "5.2".
                    If Val(m_intValue) > (dg_table.GetValueFromGridByName(structName & ".Diff_Off") - 0.2) Then
                        dg_table.Value(RowIndex + 1, columnIndex) = Format(dg_table.Value(RowIndex, columnIndex) + 0.2, "0.0")
                        help_array(RowIndex + 1, columnIndex) = dg_table.Value(RowIndex + 1, columnIndex)
                    End If
                Else
                    ' An out-of-range entry is dropped by restoring the last accepted value saved
                    ' in help_array.
                    dg_table.Value(RowIndex, columnIndex) = help_array(RowIndex, columnIndex)
                End If
            Case "Diff_Off"
                m_intMinValue = DiffToView(-9.7)
                m_intMaxValue = DiffToView(20.0)
                If CheckMinMaxValue(m_intValue, m_intMinValue, m_intMaxValue) = True Then
                    ' This mirrors the Diff_On case in the other direction. Diff_Off 3.0 against
                    ' Diff_On 3.1 gives 3.0 < 3.3, so the row above is lowered to "2.8".
                    If Val(m_intValue) < (dg_table.GetValueFromGridByName(structName & ".Diff_On") + 0.2) Then
                        dg_table.Value(RowIndex - 1, columnIndex) = Format(dg_table.Value(RowIndex, columnIndex) - 0.2, "0.0")
                        help_array(RowIndex - 1, columnIndex) = dg_table.Value(RowIndex - 1, columnIndex)
                    End If
                Else
                    dg_table.Value(RowIndex, columnIndex) = help_array(RowIndex, columnIndex)
                End If

            Case "Band_Width"
                m_intMaxValue = 20
                m_intMinValue = 0
            ' Both voltage limits share one fixed range of 0 to 10.
            Case "Volt_Min", "Volt_Max"
                m_intMaxValue = 10
                m_intMinValue = 0
        End Select
    End Sub

    ''' <summary>
    ''' Keeps Temp_Off at least 0.2 above Temp_On, with Temp_On on the row directly above Temp_Off.
    ''' Before DiffToView, Temp_On runs from -9.9 to 9.7 and Temp_Off from -9.7 to 9.9, so the 0.2
    ''' gap always fits inside both ranges.
    ''' </summary>
    Private Sub ValidateFloorHeatSetting(ByVal structName As String, ByVal ParameterName As String, ByVal RowIndex As Integer, ByVal columnIndex As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Select Case ParameterName
            Case "Temp_On"
                m_intMinValue = DiffToView(-9.9)
                m_intMaxValue = DiffToView(9.7)
                If CheckMinMaxValue(m_intValue, m_intMinValue, m_intMaxValue) = True Then
                    ' Both inner branches move Temp_Off to 0.2 above the new Temp_On. The first
                    ' branch adds 0.2 to m_intValue and the second adds it to the edited cell. For
                    ' example, Temp_On 2.0 with Temp_Off 2.1 sets Temp_Off to 2.2. Unlike the Diff
                    ' cases, the result is not passed through Format.
                    If Val(m_intValue) > (dg_table.GetValueFromGridByName(structName & ".Temp_Off") - 0.2) Then
                        If dg_table.Value(RowIndex + 1, columnIndex) <= m_intValue + 0.2 Then
                            dg_table.Value(RowIndex + 1, columnIndex) = m_intValue + 0.2
                            help_array(RowIndex + 1, columnIndex) = dg_table.Value(RowIndex + 1, columnIndex)
                        Else
                            dg_table.Value(RowIndex + 1, columnIndex) = dg_table.Value(RowIndex, columnIndex) + 0.2
                            help_array(RowIndex + 1, columnIndex) = dg_table.Value(RowIndex + 1, columnIndex)
                        End If
                    End If
                Else
                    dg_table.Value(RowIndex, columnIndex) = help_array(RowIndex, columnIndex)
                End If

            Case "Temp_Off"
                m_intMinValue = DiffToView(-9.7)
                m_intMaxValue = DiffToView(9.9)
                If CheckMinMaxValue(m_intValue, m_intMinValue, m_intMaxValue) = True Then
                    ' The test uses <=, so an exact 0.2 gap also triggers, which rewrites Temp_On
                    ' to the same value. Temp_Off 1.0 against Temp_On 1.0 lowers Temp_On to 0.8.
                    If Val(m_intValue) <= (dg_table.GetValueFromGridByName(structName & ".Temp_On") + 0.2) Then
                        If dg_table.Value(RowIndex - 1, columnIndex) >= m_intValue - 0.2 Then
                            dg_table.Value(RowIndex - 1, columnIndex) = dg_table.Value(RowIndex, columnIndex) - 0.2
                            help_array(RowIndex - 1, columnIndex) = dg_table.Value(RowIndex - 1, columnIndex)
                        Else
                            dg_table.Value(RowIndex - 1, columnIndex) = dg_table.Value(RowIndex, columnIndex) - 0.2
                            help_array(RowIndex - 1, columnIndex) = dg_table.Value(RowIndex - 1, columnIndex)
                        End If
                    End If
                Else
                    dg_table.Value(RowIndex, columnIndex) = help_array(RowIndex, columnIndex)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Room heat uses the same ranges, row layout and 0.2 gap rules as floor heat: Temp_Off stays
    ''' above Temp_On, which sits on the row directly above it.
    ''' </summary>
    Private Sub ValidateRoomHeatSetting(ByVal structName As String, ByVal ParameterName As String, ByVal RowIndex As Integer, ByVal columnIndex As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Select Case ParameterName
            Case "Temp_On"
                m_intMinValue = DiffToView(-9.9)
                m_intMaxValue = DiffToView(9.7)
                If CheckMinMaxValue(m_intValue, m_intMinValue, m_intMaxValue) = True Then
                    If Val(m_intValue) > (dg_table.GetValueFromGridByName(structName & ".Temp_Off") - 0.2) Then
                        If dg_table.Value(RowIndex + 1, columnIndex) <= m_intValue + 0.2 Then
                            dg_table.Value(RowIndex + 1, columnIndex) = m_intValue + 0.2
                            help_array(RowIndex + 1, columnIndex) = dg_table.Value(RowIndex + 1, columnIndex)
                        Else
                            dg_table.Value(RowIndex + 1, columnIndex) = dg_table.Value(RowIndex, columnIndex) + 0.2
                            help_array(RowIndex + 1, columnIndex) = dg_table.Value(RowIndex + 1, columnIndex)
                        End If
                    End If
                Else
                    dg_table.Value(RowIndex, columnIndex) = help_array(RowIndex, columnIndex)
                End If

            Case "Temp_Off"
                m_intMinValue = DiffToView(-9.7)
                m_intMaxValue = DiffToView(9.9)
                If CheckMinMaxValue(m_intValue, m_intMinValue, m_intMaxValue) = True Then
                    If Val(m_intValue) <= (dg_table.GetValueFromGridByName(structName & ".Temp_On") + 0.2) Then
                        If dg_table.Value(RowIndex - 1, columnIndex) >= m_intValue - 0.2 Then
                            dg_table.Value(RowIndex - 1, columnIndex) = dg_table.Value(RowIndex, columnIndex) - 0.2
                            help_array(RowIndex - 1, columnIndex) = dg_table.Value(RowIndex - 1, columnIndex)
                        Else
                            dg_table.Value(RowIndex - 1, columnIndex) = dg_table.Value(RowIndex, columnIndex) - 0.2
                            help_array(RowIndex - 1, columnIndex) = dg_table.Value(RowIndex - 1, columnIndex)
                        End If
                    End If
                Else
                    dg_table.Value(RowIndex, columnIndex) = help_array(RowIndex, columnIndex)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' MV fan parameters are looked up per fan by appending "#" and FanNumber to the grid name.
    ''' Here the order is reversed: TemperatureOn, on the row above, must stay at least 0.2 above
    ''' TemperatureOff.
    ''' </summary>
    Private Sub ValidateMVFanSetting(ByVal structName As String, ByVal ParameterName As String, ByVal FanNumber As Integer, ByVal RowIndex As Integer, ByVal columnIndex As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Select Case ParameterName
            Case "FromDay"
                m_intMinValue = 0
                m_intMaxValue = 999
            Case "MV_Off"
                m_intMinValue = DiffToView(-20)
                ' The upper limit of MV_Off is the same fan's current TemperatureOff, so MV_Off
                ' can never be set above it.
                m_intMaxValue = dg_table.GetValueFromGridByName(structName & ".TemperatureOff#" & FanNumber)
            Case "TemperatureOn"
                m_intMinValue = DiffToView(-20)
                m_intMaxValue = DiffToView(20)
                If CheckMinMaxValue(m_intValue, m_intMinValue, m_intMaxValue) = True Then
                    ' If TemperatureOn falls within 0.2 of TemperatureOff, TemperatureOff is
                    ' pushed down. For example, On 5.0 and Off 5.1 give 5.0 < 5.3, so Off becomes
                    ' 4.8.
                    If Val(m_intValue) < (dg_table.GetValueFromGridByName(structName & ".TemperatureOff#" & FanNumber) + 0.2) Then
                        ' At the bottom of the range, Off cannot drop below the minimum. Instead
                        ' Off is pinned to the minimum and the edited On cell is raised to minimum
                        ' + 0.2, and both rows are saved to help_array.
                        If dg_table.Value(RowIndex, columnIndex) <= m_intMinValue + 0.2 Then
                            dg_table.Value(RowIndex + 1, columnIndex) = m_intMinValue
                            help_array(RowIndex + 1, columnIndex) = dg_table.Value(RowIndex + 1, columnIndex)
                            dg_table.Value(RowIndex, columnIndex) = m_intMinValue + 0.2
                            help_array(RowIndex, columnIndex) = dg_table.Value(RowIndex, columnIndex)
                        Else
                            dg_table.Value(RowIndex + 1, columnIndex) = dg_table.Value(RowIndex, columnIndex) - 0.2
                            help_array(RowIndex + 1, columnIndex) = dg_table.Value(RowIndex + 1, columnIndex)
                        End If
                    Else
                        ' When the name lookup shows a wide enough gap, the row below is still
                        ' compared directly. If it sits within 0.2, it is lowered to On - 0.2.
                        If ((dg_table.Value(RowIndex, columnIndex) - 0.2) < dg_table.Value(RowIndex + 1, columnIndex)) Then
                            dg_table.Value(RowIndex + 1, columnIndex) = dg_table.Value(RowIndex, columnIndex) - 0.2
                            help_array(RowIndex + 1, columnIndex) = dg_table.Value(RowIndex + 1, columnIndex)
                        End If
                    End If
                Else
                    dg_table.Value(RowIndex, columnIndex) = help_array(RowIndex, columnIndex)
                End If
            Case "TemperatureOff"
                m_intMinValue = DiffToView(-20)
                m_intMaxValue = DiffToView(20)
                If CheckMinMaxValue(m_intValue, m_intMinValue, m_intMaxValue) = True Then
                    ' If TemperatureOff rises to within 0.2 of TemperatureOn, the row above is
                    ' pushed up. For example, Off 5.0 and On 5.1 give 5.0 > 4.9, so On becomes
                    ' 5.2.
                    If Val(m_intValue) > (dg_table.GetValueFromGridByName(structName & ".TemperatureOn#" & FanNumber) - 0.2) Then
                        ' At the top of the range, On is pinned to the maximum and the edited Off
                        ' cell is lowered to maximum - 0.2, so the gap is kept without exceeding
                        ' the limit.
                        If dg_table.Value(RowIndex, columnIndex) >= m_intMaxValue - 0.2 Then
                            dg_table.Value(RowIndex - 1, columnIndex) = m_intMaxValue
                            help_array(RowIndex - 1, columnIndex) = dg_table.Value(RowIndex - 1, columnIndex)
                            dg_table.Value(RowIndex, columnIndex) = m_intMaxValue - 0.2
                            help_array(RowIndex, columnIndex) = dg_table.Value(RowIndex, columnIndex)
                        Else
                            dg_table.Value(RowIndex - 1, columnIndex) = dg_table.Value(RowIndex, columnIndex) + 0.2
                            help_array(RowIndex - 1, columnIndex) = dg_table.Value(RowIndex - 1, columnIndex)
                        End If
                    Else
                        ' This is the row-level check matching the name-based test. It raises the
                        ' row above to Off + 0.2 whenever that row is closer than 0.2.
                        If ((dg_table.Value(RowIndex, columnIndex) + 0.2) > dg_table.Value(RowIndex - 1, columnIndex)) Then
                            dg_table.Value(RowIndex - 1, columnIndex) = dg_table.Value(RowIndex, columnIndex) + 0.2
                            help_array(RowIndex - 1, columnIndex) = dg_table.Value(RowIndex - 1, columnIndex)
                        End If
                    End If
                Else
                    dg_table.Value(RowIndex, columnIndex) = help_array(RowIndex, columnIndex)
                End If
        End Select

    End Sub

End Class
