' Checks edits to cooling and on/off fan settings in a grid table. Each method picks the allowed
' range for the edited parameter, then keeps each temperature on/off pair at least 0.2 apart. The
' pairing depends on the grid layout: a Temp_On row sits directly above its Temp_Off row, so an on
' value's partner is at RowIndex + 1 and an off value's partner is at RowIndex - 1. Every value
' written to the grid is also copied into help_array, which holds the last accepted values. The
' entered value is read from m_intValue, which these methods read but never set.
Imports DalnoMex.Utilities

Partial Public Class Settings
    Inherits cSmartTable

    ''' <summary>
    ''' For To_Hum, On_Sec and Off_Sec this method only stores limits in m_intMinValue and
    ''' m_intMaxValue; only the temperature cases check the entry and adjust the neighbouring row.
    ''' </summary>
    Private Sub ValidateCoolingSetting(structName As String, ParameterName As String, RowIndex As Integer, columnIndex As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Select Case ParameterName
            Case "To_Hum"
                m_intMinValue = 0
                m_intMaxValue = 100
            Case "On_Sec", "Off_Sec"
                m_intMinValue = 0
                m_intMaxValue = 999
            Case "Temp_On"
                ' Limits pass through DiffToView before being stored, whereas the 0.2 gaps below
                ' are added without conversion.
                m_intMinValue = DiffToView(0)
                m_intMaxValue = DiffToView(20)
                If CheckMinMaxValue(m_intValue, m_intMinValue, m_intMaxValue) Then
                    ' An on value less than 0.2 above the stored Temp_Off forces the off row below
                    ' to move down.
                    If Val(m_intValue) < (GetValueFromGridByName(dg_table, structName & "." & "Temp_Off") + 0.2) Then

                        ' Off cannot drop below the minimum, so off takes the minimum and on is
                        ' raised to minimum plus 0.2; with a minimum of 0, an entry of 0.1 gives
                        ' off 0 and on 0.2.
                        If dg_table.Item(RowIndex, columnIndex, -1) <= (m_intMinValue + 0.2) Then
                            dg_table.Item(RowIndex + 1, columnIndex) = m_intMinValue
                            help_array(RowIndex + 1, columnIndex) = dg_table.Item(RowIndex + 1, columnIndex)
                            dg_table.Item(RowIndex, columnIndex) = m_intMinValue + 0.2
                            help_array(RowIndex, columnIndex) = dg_table.Item(RowIndex, columnIndex)
                        Else
                            ' Otherwise off follows on down, so an on entry of 5 puts off at 4.8.
                            dg_table.Item(RowIndex + 1, columnIndex) = dg_table.Item(RowIndex, columnIndex) - 0.2
                            help_array(RowIndex + 1, columnIndex) = dg_table.Item(RowIndex + 1, columnIndex)
                        End If
                    ElseIf dg_table.Item(RowIndex, columnIndex) - 0.2 < dg_table.Item(RowIndex + 1, columnIndex) Then
                        ' Even when on clears the stored Temp_Off, the off row is lowered if it is
                        ' within 0.2 of the new on value; on 5 and off 4.9 gives off 4.8.
                        dg_table.Item(RowIndex + 1, columnIndex) = dg_table.Item(RowIndex, columnIndex) - 0.2
                        help_array(RowIndex + 1, columnIndex) = dg_table.Item(RowIndex + 1, columnIndex)
                    End If
                Else
                    ' Out-of-range entries are undone from help_array, and the partner row is left
                    ' untouched.
                    dg_table.Item(RowIndex, columnIndex) = help_array(RowIndex, columnIndex)
                End If
                'Temp_Off
            Case "Temp_Off"
                ' Off's limits are passed to DiffToView 0.2 lower than on's.
                m_intMinValue = DiffToView(-0.2)
                m_intMaxValue = DiffToView(19.8)
                If CheckMinMaxValue(m_intValue, m_intMinValue, m_intMaxValue) Then
                    ' The entry is compared with the grid value named structName.Temp_Off plus
                    ' 0.2; when it is larger, the on row above is changed.
                    If Val(m_intValue) > (GetValueFromGridByName(dg_table, structName & "." & "Temp_Off") + 0.2) Then
                        ' At the top edge on is capped at the maximum and off drops to maximum
                        ' minus 0.2; with a maximum of 19.8, an entry of 19.7 gives on 19.8 and
                        ' off 19.6.
                        If dg_table.Item(RowIndex, columnIndex) >= (m_intMaxValue - 0.2) Then
                            dg_table.Item(RowIndex - 1, columnIndex) = m_intMaxValue
                            help_array(RowIndex - 1, columnIndex) = dg_table.Item(RowIndex - 1, columnIndex)
                            dg_table.Item(RowIndex, columnIndex) = m_intMaxValue - 0.2
                            help_array(RowIndex, columnIndex) = dg_table.Item(RowIndex, columnIndex)
                        Else
                            ' Otherwise on is set to exactly 0.2 above the new off value.
                            dg_table.Item(RowIndex - 1, columnIndex) = dg_table.Item(RowIndex, columnIndex) + 0.2
                            help_array(RowIndex - 1, columnIndex) = dg_table.Item(RowIndex - 1, columnIndex)
                        End If
                    ElseIf dg_table.Item(RowIndex, columnIndex) + 0.2 > dg_table.Item(RowIndex - 1, columnIndex) Then
                        ' On is raised only when it is less than 0.2 above the new off value.
                        dg_table.Item(RowIndex - 1, columnIndex) = dg_table.Item(RowIndex, columnIndex) + 0.2
                        help_array(RowIndex - 1, columnIndex) = dg_table.Item(RowIndex - 1, columnIndex)
                    End If
                Else
                    dg_table.Item(RowIndex, columnIndex) = help_array(RowIndex, columnIndex)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' A fan's partner is found by appending '#' and FanNumber to the parameter name, so each fan's
    ''' pair is checked only against itself.
    ''' </summary>
    Private Sub ValidateOnOffFanSetting(structName As String, ParameterName As String, FanNumber As Integer, RowIndex As Integer, columnIndex As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Select Case ParameterName
            Case "Temp_Off"
                ' Both fan parameters share the limits -9.9 to 20 before DiffToView.
                m_intMinValue = DiffToView(-9.9)
                m_intMaxValue = DiffToView(20)
                If CheckMinMaxValue(m_intValue, m_intMinValue, m_intMaxValue) Then
                    If Val(m_intValue) > GetValueFromGridByName(dg_table, structName & "." & "Temp_On#" & FanNumber) - 0.2 Then

                        ' At the top of the shared range on cannot rise further: on becomes the
                        ' maximum and off the maximum minus 0.2.
                        If dg_table.Item(RowIndex, columnIndex) >= (m_intMaxValue - 0.2) Then
                            dg_table.Item(RowIndex - 1, columnIndex) = m_intMaxValue
                            help_array(RowIndex - 1, columnIndex) = dg_table.Item(RowIndex - 1, columnIndex)
                            dg_table.Item(RowIndex, columnIndex) = m_intMaxValue - 0.2
                            help_array(RowIndex, columnIndex) = dg_table.Item(RowIndex, columnIndex)
                        Else
                            ' Otherwise on becomes off plus 0.2, so an off entry of 3 gives on
                            ' 3.2; an on value already well above off is left as it is.
                            dg_table.Item(RowIndex - 1, columnIndex) = dg_table.Item(RowIndex, columnIndex) + 0.2
                            help_array(RowIndex - 1, columnIndex) = dg_table.Item(RowIndex - 1, columnIndex)
                        End If
                    End If
                Else
                    dg_table.Item(RowIndex, columnIndex) = help_array(RowIndex, columnIndex)
                End If
            Case "Temp_On"
                m_intMinValue = DiffToView(-9.9)
                m_intMaxValue = DiffToView(20)
                If CheckMinMaxValue(m_intValue, m_intMinValue, m_intMaxValue) Then
                    ' The partner is looked up as Temp_Off#FanNumber.
                    If Val(m_intValue) < (GetValueFromGridByName(dg_table, structName & "." & "Temp_Off#" & FanNumber) + 0.2) Then

                        ' At the low edge off takes the minimum and on takes the minimum plus 0.2.
                        If dg_table.Item(RowIndex, columnIndex) <= (m_intMinValue + 0.2) Then
                            dg_table.Item(RowIndex + 1, columnIndex) = m_intMinValue
                            help_array(RowIndex + 1, columnIndex) = dg_table.Item(RowIndex + 1, columnIndex)
                            dg_table.Item(RowIndex, columnIndex) = (m_intMinValue + 0.2)
                            help_array(RowIndex, columnIndex) = dg_table.Item(RowIndex, columnIndex)
                        Else
                            dg_table.Item(RowIndex + 1, columnIndex) = dg_table.Item(RowIndex, columnIndex) - 0.2
                            help_array(RowIndex + 1, columnIndex) = dg_table.Item(RowIndex + 1, columnIndex)
                        End If
                    ElseIf dg_table.Item(RowIndex, columnIndex) - 0.2 < dg_table.Item(RowIndex + 1, columnIndex) Then
                        ' Off is lowered only when it is less than 0.2 below the new on value.
                        dg_table.Item(RowIndex + 1, columnIndex) = dg_table.Item(RowIndex, columnIndex) - 0.2
                        help_array(RowIndex + 1, columnIndex) = dg_table.Item(RowIndex + 1, columnIndex)
                    End If
                Else
                    ' Out-of-range entries fall back to the last accepted value.
                    dg_table.Item(RowIndex, columnIndex) = help_array(RowIndex, columnIndex)
                End If
        End Select
    End Sub
    
End Class
