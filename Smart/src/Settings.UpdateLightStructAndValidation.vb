' Moves the five light schedule windows from the edited grid into the settings structure, and
' checks each edited grid cell against limits. ValueValidation is the entry point for a cell edit.
' It reads the row name from column 2, splits it into structure, parameter and an optional
' instance number, and hands the edit to one of the Validate helpers. The helpers only set the
' shared fields m_intMinValue and m_intMaxValue, and some also adjust a neighbouring row so that
' paired values stay ordered. ValueValidation then does the range check itself. help_array keeps
' the last accepted value of each cell, and rejected edits are rolled back to it.
Imports DalnoMex

Partial Public Class Settings
    Inherits cSmartTable

#Region "Fields"
#End Region

#Region "Function"

    ''' <summary>
    ''' Runs only when the LIGHT device group exists. Otherwise all five light windows keep
    ''' their current values.
    ''' </summary>
    Private Sub UpdateLightStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        ' Each window reads its From and To cells by name; for example, index 2 uses
        ' "LightSetting.FromTime#3". The currently stored value is passed as the fallback
        ' argument, and the result goes through FromTimeToNum before it is stored.
        If m_objDeviceManager.DeviceGroupExist(DevicesGroups.LIGHT) Then
            With m_structSettings.LightSetting(0)
                .FromTime = FromTimeToNum(GetValueFromGridByName(dg_table, "LightSetting.FromTime#1", 0, 0, m_structSettings.LightSetting(0).FromTime))
                .ToTime = FromTimeToNum(GetValueFromGridByName(dg_table, "LightSetting.ToTime#1", 0, 0, m_structSettings.LightSetting(0).ToTime))
            End With

            With m_structSettings.LightSetting(1)
                .FromTime = FromTimeToNum(GetValueFromGridByName(dg_table, "LightSetting.FromTime#2", 0, 0, m_structSettings.LightSetting(1).FromTime))
                .ToTime = FromTimeToNum(GetValueFromGridByName(dg_table, "LightSetting.ToTime#2", 0, 0, m_structSettings.LightSetting(1).ToTime))
            End With

            With m_structSettings.LightSetting(2)
                .FromTime = FromTimeToNum(GetValueFromGridByName(dg_table, "LightSetting.FromTime#3", 0, 0, m_structSettings.LightSetting(2).FromTime))
                .ToTime = FromTimeToNum(GetValueFromGridByName(dg_table, "LightSetting.ToTime#3", 0, 0, m_structSettings.LightSetting(2).ToTime))
            End With

            With m_structSettings.LightSetting(3)
                .FromTime = FromTimeToNum(GetValueFromGridByName(dg_table, "LightSetting.FromTime#4", 0, 0, m_structSettings.LightSetting(3).FromTime))
                .ToTime = FromTimeToNum(GetValueFromGridByName(dg_table, "LightSetting.ToTime#4", 0, 0, m_structSettings.LightSetting(3).ToTime))
            End With

            With m_structSettings.LightSetting(4)
                .FromTime = FromTimeToNum(GetValueFromGridByName(dg_table, "LightSetting.FromTime#5", 0, 0, m_structSettings.LightSetting(4).FromTime))
                .ToTime = FromTimeToNum(GetValueFromGridByName(dg_table, "LightSetting.ToTime#5", 0, 0, m_structSettings.LightSetting(4).ToTime))
            End With

        End If

    End Sub

    ''' <summary>
    ''' Validates one edited cell in place: an invalid value is replaced by the cell's help_array
    ''' entry, and a valid one is recorded there.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal RowIndex As Integer, ByVal columnIndex As Integer, ByRef dg_table As datagridTable)

        ' The limits are reset first, so a structure that no Case below handles leaves both at 0
        ' for the range check.
        m_intMinValue = 0
        m_intMaxValue = 0
        m_intValue = dg_table(RowIndex, columnIndex)
        ' An emptied cell is not accepted; the last accepted value is put back.
        If m_intValue.ToString = "" Then
            dg_table(RowIndex, columnIndex) = help_array(RowIndex, columnIndex)
            Exit Sub
        End If

        ' Combo rows bypass every check and do not update help_array.
        If row_is_combo(RowIndex, combo_rows) = False Then
            ' Non-numeric text, or a value that CheckMinus rejects, is rolled back without a
            ' message.
            If CheckMinus(m_intValue) = False Or Not IsNumeric(m_intValue) Then
                dg_table(RowIndex, columnIndex) = help_array(RowIndex, columnIndex)
                Exit Sub
            End If
            Dim structName As String, parameterName As String, FanNumber As Integer
            ' Column 2 holds the row name as Struct.Parameter; a name without a dot makes
            ' Split(...)(1) throw.
            structName = dg_table(RowIndex, 2).ToString.Split(".")(0)
            parameterName = dg_table(RowIndex, 2).ToString.Split(".")(1)

            ' These structures have numbered instances, so "LightSetting.ToTime#4" gives
            ' parameterName "ToTime" and FanNumber 4. Their names must contain "#", because
            ' IndexOf returning -1 makes the second Substring throw.
            If structName = "MvFanSetting" OrElse structName = "OnOffFanSetting" OrElse structName = "CurtainSetting" OrElse structName = "LightSetting" OrElse structName = "TimerSetting" Then
                FanNumber = parameterName.Substring(parameterName.IndexOf("#") + 1)
                parameterName = parameterName.Substring(0, parameterName.IndexOf("#"))
            End If

            ' Exit Sub inside a helper returns only to this point, so the range check below still
            ' runs on the edited value.
            Select Case structName
                Case "TriacSetting", "VarFanSetting", "VarFan2Setting"
                    ValidateVarFanSetting(structName, parameterName, RowIndex, columnIndex, dg_table)
                Case "VariableHeatsetting"
                    ValidateVariableHeatSetting(structName, parameterName, RowIndex, columnIndex, dg_table)
                Case "MvFanSetting"
                    ValidateMVFanSetting(structName, parameterName, FanNumber, RowIndex, columnIndex, dg_table)
                Case "OnOffFanSetting"
                    ValidateOnOffFanSetting(structName, parameterName, FanNumber, RowIndex, columnIndex, dg_table)
                Case "CoolingSetting"
                    ValidateCoolingSetting(structName, parameterName, RowIndex, columnIndex, dg_table)
                Case "Room_Heat"
                    ValidateRoomHeatSetting(structName, parameterName, RowIndex, columnIndex, dg_table)
                Case "FloorHeatSetting"
                    ValidateFloorHeatSetting(structName, parameterName, RowIndex, columnIndex, dg_table)
                Case "CurtainSetting"
                    ValidateCurtainSetting(structName, parameterName, FanNumber, RowIndex, columnIndex, dg_table)
                Case "Natural"
                    ValidateNaturalSetting(structName, parameterName, RowIndex, columnIndex, dg_table)
                Case "InletSetting"
                    ValidateInletSetting(structName, parameterName, RowIndex, columnIndex, dg_table)
                Case "TimerSetting"
                    ValidateTimerSetting(structName, parameterName, RowIndex, columnIndex, dg_table)
                Case "LightSetting"
                    ValidateLightSetting(structName, parameterName, RowIndex, columnIndex, dg_table)
            End Select
            ' Time rows and TriacVarSpeedFrom are neither range-checked nor recorded in help_array
            ' here.
            If parameterName <> "FromTime" AndAlso parameterName <> "ToTime" AndAlso parameterName <> "Time" AndAlso parameterName <> "TriacVarSpeedFrom" Then
                If Not CheckMinMaxValue(m_intValue, m_intMinValue, m_intMaxValue) Then
                    ShowMinMaxMsg(Language("Smart_Msg0"), m_intMinValue, m_intMaxValue)
                    dg_table(RowIndex, columnIndex) = help_array(RowIndex, columnIndex)
                    Exit Sub
                End If

                ' Recording the accepted value makes it the rollback target for the next invalid
                ' edit of this cell.
                help_array(RowIndex, columnIndex) = m_intValue
            End If

        End If
    End Sub

    ''' <summary>
    ''' Sets limits for the variable fan rows, keeping MV_Off at or below Diff and each min at or
    ''' below its matching max.
    ''' </summary>
    Private Sub ValidateVarFanSetting(ByVal structName As String, ByVal ParameterName As String, ByVal RowIndex As Integer, ByVal columnIndex As Integer, ByRef dg_table As datagridTable)

        Select Case ParameterName
            Case "Diff"
                m_intMaxValue = DiffToView(20)
                m_intMinValue = DiffToView(-9.9F) ''WE SEND DIFF IN VIEW AND NOT REAL '
                ' When the new Diff drops below the current MV_Off, the row two below is pulled
                ' down to the new Diff. This matches the RowIndex - 2 read in the MV_Off case. For
                ' example, MV_Off 3 with a new Diff of 2 leaves both at 2.
                If GetValueFromGridByName(dg_table, structName & ".MV_Off") > m_intValue Then
                    dg_table(RowIndex + 2, columnIndex) = dg_table(RowIndex, columnIndex)
                    help_array(RowIndex + 2, columnIndex) = dg_table(RowIndex + 2, columnIndex)
                    Exit Sub
                End If
            Case "Band_Width" 'ONLY IN SYSTEM ZERO
                m_intMaxValue = 20
                m_intMinValue = 0

            Case "MV_Off" 'ONLY IN SYSTEM ZERO
                m_intMinValue = DiffToView(-20) ''WE SEND DIFF IN VIEW AND NOT REAL '
                ' MV_Off may range from DiffToView(-20) up to the Diff currently in the grid.
                m_intMaxValue = GetValueFromGridByName(dg_table, structName & ".diff")
                ' For an out-of-range value, the cell is restored here, and the later range check
                ' in ValueValidation then shows the limits message.
                If CheckMinMaxValue(m_intValue, m_intMinValue, m_intMaxValue) Then
                    ' A value above Diff is replaced by the Diff value from two rows up.
                    If Val(m_intValue) > GetValueFromGridByName(dg_table, structName & ".Diff") Then
                        dg_table(RowIndex, columnIndex) = dg_table(RowIndex - 2, columnIndex)
                        help_array(RowIndex, columnIndex) = dg_table(RowIndex, columnIndex)
                        Exit Sub
                    End If
                Else
                    dg_table(RowIndex, columnIndex) = help_array(RowIndex, columnIndex)
                End If

            ' Each minN is capped by its maxN, and each maxN is floored by its minN, so a pair
            ' stays ordered. With max1 at 80, min1 accepts 0 to 80; with min1 at 30, max1 accepts
            ' 30 to 100.
            Case "min"
                m_intMaxValue = CInt(GetValueFromGridByName(dg_table, structName & ".max"))
                m_intMinValue = 0
            Case "min0"
                m_intMaxValue = CInt(GetValueFromGridByName(dg_table, structName & ".max0"))
                m_intMinValue = 0
            Case "min1"
                m_intMaxValue = CInt(GetValueFromGridByName(dg_table, structName & ".max1"))
                m_intMinValue = 0
            Case "min2"
                m_intMaxValue = CInt(GetValueFromGridByName(dg_table, structName & ".max2"))
                m_intMinValue = 0
            Case "min3"
                m_intMaxValue = CInt(GetValueFromGridByName(dg_table, structName & ".max3"))
                m_intMinValue = 0

            Case "max"
                m_intMaxValue = 100
                m_intMinValue = CInt(GetValueFromGridByName(dg_table, structName & ".min"))
            Case "max0"
                m_intMaxValue = 100
                m_intMinValue = CInt(GetValueFromGridByName(dg_table, structName & ".min0"))

            Case "max1"
                m_intMaxValue = 100
                m_intMinValue = CInt(GetValueFromGridByName(dg_table, structName & ".min1"))
            Case "max2"
                m_intMaxValue = 100
                m_intMinValue = CInt(GetValueFromGridByName(dg_table, structName & ".min2"))
            Case "max3"
                m_intMaxValue = 100
                m_intMinValue = CInt(GetValueFromGridByName(dg_table, structName & ".min3"))

            Case "MV_FromDay"
                m_intMaxValue = 999
                m_intMinValue = 0
            Case "Volt_Min", "Volt_Max"
                m_intMaxValue = 10
                m_intMinValue = 0
        End Select

    End Sub

    ''' <summary>
    ''' Keeps the inlet openings ordered as Min_Open, then Max_Open, then Fan2_Pos, all within 0 to
    ''' 100, and keeps the voltage rows within 0 to 10.
    ''' </summary>
    Private Sub ValidateInletSetting(ByVal structName As String, ByVal ParameterName As String, ByVal RowIndex As Integer, ByVal columnIndex As Integer, ByRef dg_table As datagridTable)

        Select Case ParameterName
            Case "Min_Open"
                m_intMaxValue = CInt(GetValueFromGridByName(dg_table, structName & ".Max_Open"))
                m_intMinValue = 0

            Case "Max_Open"
                m_intMaxValue = 100
                m_intMinValue = CInt(GetValueFromGridByName(dg_table, structName & ".Min_Open"))
                If CheckMinMaxValue(m_intValue, m_intMinValue, m_intMaxValue) Then
                    ' Raising Max_Open above Fan2_Pos copies the new value into the next row, and
                    ' the cell's own value is recorded in help_array. For example, Max_Open 70
                    ' with Fan2_Pos 60 leaves both at 70.
                    If Val(m_intValue) > CInt(GetValueFromGridByName(dg_table, structName & ".Fan2_Pos")) Then
                        dg_table(RowIndex + 1, columnIndex) = m_intValue
                        help_array(RowIndex + 1, columnIndex) = dg_table(RowIndex, columnIndex)
                        Exit Sub
                    End If
                End If
            Case "Fan2_Pos"
                m_intMaxValue = 100
                ' Fan2_Pos cannot be set below the current Max_Open.
                m_intMinValue = CInt(GetValueFromGridByName(dg_table, structName & ".Max_Open"))
            Case "Volt_Min"
                m_intMaxValue = 10
                m_intMinValue = 0
            Case "Volt_Max"
                m_intMaxValue = 10
                m_intMinValue = 0
        End Select

    End Sub

    ''' <summary>
    ''' Limits of the natural ventilation rows; the time rows are not range-checked.
    ''' </summary>
    Private Sub ValidateNaturalSetting(ByVal structName As String, ByVal ParameterName As String, ByVal RowIndex As Integer, ByVal columnIndex As Integer, ByRef dg_table As datagridTable)
        Select Case ParameterName
            Case "FromDay", "ToDay"
                m_intMinValue = 0 : m_intMaxValue = 999
            ' Temperature differences are signed and are expressed through DiffToView, like the
            ' Diff rows of the fan settings.
            Case "LoTemperatureDiff", "HiTemperatureDiff", "LoOutTemperatureDiff", "HiOutTemperatureDiff"
                m_intMinValue = DiffToView(-20) : m_intMaxValue = DiffToView(20)
            Case "TemperatureBand"
                m_intMinValue = 0 : m_intMaxValue = DiffToView(20)
            Case "MaxWindSpeedEnter", "ExitWindSpeed"
                m_intMinValue = 0 : m_intMaxValue = 99
        End Select
    End Sub

    ''' <summary>
    ''' Limits of the timer rows: seconds on and off; the time rows are not range-checked.
    ''' </summary>
    Private Sub ValidateTimerSetting(ByVal structName As String, ByVal ParameterName As String, ByVal RowIndex As Integer, ByVal columnIndex As Integer, ByRef dg_table As datagridTable)
        ' Timer parameters other than these keep the zero limits set at the start of
        ' ValueValidation.
        Select Case ParameterName
            Case "TimeOn", "TimeOff"
                m_intMinValue = 0 : m_intMaxValue = 999
        End Select
    End Sub

    ''' <summary>
    ''' The light rows hold only From/To times, which ValueValidation does not range-check.
    ''' </summary>
    Private Sub ValidateLightSetting(ByVal structName As String, ByVal ParameterName As String, ByVal RowIndex As Integer, ByVal columnIndex As Integer, ByRef dg_table As datagridTable)
    End Sub

#End Region


End Class
