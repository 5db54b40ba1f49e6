' Builds the variable fan 2 and variable heater sections of a settings grid. Each method appends a
' header row and then one row per setting: a label in column 0, the current value from
' m_structSettings in column 1, a dotted key naming the setting in column 2, and the row number in
' column 3. Both methods share the running counters m_intRowIndex, m_intHeaderRowIndex and
' m_intDecimalRowIndex with the rest of the class. They also write into header_rows_list,
' Decimal_rows and combo_rows, so header, decimal and combo rows are marked by index. Every cell
' write relies on m_intRowIndex naming the row the preceding AddRow just created, so the counter
' must match the table on entry and advance once per row.
Imports System.Math
Imports DalnoMex.Utilities
Imports DalnoMex
Imports DalnoMex.usercontrols_generic
Imports SolnoLio

Partial Public Class Settings
    Inherits cSmartTable

    ''' <summary>
    ''' Adds the fan 2 block only when the third analog output (index 2) is VAR_FAN; otherwise the
    ''' table and all counters are left untouched. With N = NUM_OF_ROW_FOR_CYCLE_AND_CURVE, it adds
    ''' 1 header, 3 temperature rows, 2N speed rows and 3 closing rows, and five of those rows are
    ''' recorded as decimal.
    ''' </summary>
    Private Sub AddVarFan2SettingRowsBySpeed(ByRef dg_table As datagridTable)
        Dim i As Byte = Nothing


        If m_listEnumAnalogOutputsFunctions(2) = Analog_Outputs.VAR_FAN Then
            dg_table.AddRow()
            ' The header's row index is recorded before any label is written. For types with no
            ' title below (Case Else), the header row is added and recorded but left without a title.
            header_rows_list.Insert(increase(m_intHeaderRowIndex), m_intRowIndex)
            ' Both listed groups of types get the same upper-cased title ending in 2.
            Select Case m_enumOriginalSmartType
                Case SmartType.CONDENSER_SM16, SmartType.CONNDENSER_SM8PF, SmartType.OPTIMA
                    dg_table(increase(m_intRowIndex), 0) = Language("SM_Var").ToString.ToUpper & " " & Language("SM_Fan").ToString.ToUpper & " " & CStr(2)
                Case SmartType.CONDENSER_UNIT, SmartType.UNIT_CONTROL, SmartType.UNIT_CONTROL_PF
                    dg_table(increase(m_intRowIndex), 0) = Language("SM_Var").ToString.ToUpper & " " & Language("SM_Fan").ToString.ToUpper & " " & CStr(2)
                Case Else
                    increase(m_intRowIndex)
            End Select

            dg_table.AddRow()
            ' Temperature values pass through DiffToView before display, and their row numbers go
            ' into Decimal_rows, which marks them as decimal values.
            dg_table(m_intRowIndex, 0) = Language("SM_Temperature") & " " & Language("SM_Diff") & " " & m_strDegree
            dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.VarFan2SettingBySpeed.Diff)
            dg_table(m_intRowIndex, 2) = "VarFan2Setting.Diff"
            Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
            ' Column 3 gets the result of increase on the row counter, and the same call moves the
            ' counter on, so the next AddRow and its writes target a fresh row.
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language("SM_Temperature") & " " & Language("SM_Band") & " " & m_strDegree
            dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.VarFan2SettingBySpeed.Band_Width)
            dg_table(m_intRowIndex, 2) = "VarFan2Setting.Band_Width"
            Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language("SM_MV") & " " & Language("SM_Off") & " " & m_strDegree
            dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.VarFan2SettingBySpeed.MV_Off)
            dg_table(m_intRowIndex, 2) = "VarFan2Setting.MV_Off"
            Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

            ' Each pass adds two rows, a minimum then a maximum, for element i of the min and max
            ' arrays, so both arrays need at least NUM_OF_ROW_FOR_CYCLE_AND_CURVE entries. With a
            ' count of 2, the keys come out as min0, max0, min1, max1.
            For i = 0 To NUM_OF_ROW_FOR_CYCLE_AND_CURVE - 1

                dg_table.AddRow()
                ' When the fan works by speed, every pair gets the same plain label. Otherwise the
                ' curve setting picks a per-point prefix from a language key built from i; for
                ' example, Curve_2 with i = 1 looks up SM_Speed_2_Point1. Any other curve value
                ' leaves column 0 empty.
                Select Case m_enumVarFanBy
                    Case VAR_FAN_BY.Speed
                        dg_table(m_intRowIndex, 0) = Language("SM_Minimum") & " " & Language("SM_Speed") & " " & "(%)"
                    Case Else
                        Select Case m_enumSmartCurve
                            Case enumSmartCurve.Curve_1
                                dg_table(m_intRowIndex, 0) = Language("SM_Minimum") & " " & Language("SM_Speed") & " " & "(%)"
                            Case enumSmartCurve.Curve_2
                                dg_table(m_intRowIndex, 0) = Language("SM_Speed_2_Point" & i) & " " & Language("SM_Minimum") & " " & Language("SM_Speed") & " " & "(%)"
                            Case enumSmartCurve.Curve_3
                                dg_table(m_intRowIndex, 0) = Language("SM_Speed_4_Point" & i) & " " & Language("SM_Minimum") & " " & Language("SM_Speed") & " " & "(%)"
                            Case Else
                        End Select
                End Select
                ' Speed percentages are written as stored, without DiffToView, and are not added
                ' to Decimal_rows.
                dg_table(m_intRowIndex, 1) = m_structSettings.VarFan2SettingBySpeed.min(i)
                dg_table(m_intRowIndex, 2) = "VarFan2Setting.min" & i.ToString
                dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)
                dg_table.AddRow()
                Select Case m_enumVarFanBy
                    Case VAR_FAN_BY.Speed
                        dg_table(m_intRowIndex, 0) = Language("SM_Maximum") & " " & Language("SM_Speed") & " " & "(%)"
                    Case Else
                        Select Case m_enumSmartCurve
                            Case enumSmartCurve.Curve_1
                                dg_table(m_intRowIndex, 0) = Language("SM_Maximum") & " " & Language("SM_Speed") & " " & "(%)"
                            Case enumSmartCurve.Curve_2
                                dg_table(m_intRowIndex, 0) = Language("SM_Speed_2_Point" & i) & " " & Language("SM_Maximum") & " " & Language("SM_Speed") & " " & "(%)"
                            Case enumSmartCurve.Curve_3
                                dg_table(m_intRowIndex, 0) = Language("SM_Speed_4_Point" & i) & " " & Language("SM_Maximum") & " " & Language("SM_Speed") & " " & "(%)"
                            Case Else
                        End Select
                End Select
                ' The maximum row mirrors the minimum row for the same i, so the keys in column 2
                ' pair up as minN and maxN.
                dg_table(m_intRowIndex, 1) = m_structSettings.VarFan2SettingBySpeed.max(i)
                dg_table(m_intRowIndex, 2) = "VarFan2Setting.max" & i.ToString
                dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)
            Next

            ' The MV day value is a whole-number row, with no conversion and no Decimal_rows
            ' entry.
            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language("SM_MV") & " " & Language("SM_Day")
            dg_table(m_intRowIndex, 1) = m_structSettings.VarFan2SettingBySpeed.MV_FromDay
            dg_table(m_intRowIndex, 2) = "VarFan2Setting.MV_FromDay"
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

            dg_table.AddRow()
            ' Voltage limits are not converted by DiffToView but are still marked as decimal rows.
            dg_table(m_intRowIndex, 0) = Language("SM_Minimum") & " " & Language("SM_Volt")
            dg_table(m_intRowIndex, 1) = m_structSettings.VarFan2SettingBySpeed.Volt_Min
            dg_table(m_intRowIndex, 2) = "VarFan2Setting.Volt_Min"
            Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language("SM_Maximum") & " " & Language("SM_Volt")
            dg_table(m_intRowIndex, 1) = m_structSettings.VarFan2SettingBySpeed.Volt_Max
            dg_table(m_intRowIndex, 2) = "VarFan2Setting.Volt_Max"
            Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

        End If

    End Sub
    ''' <summary>
    ''' Adds the heater block when any analog output is VAR_HEATER, as one header plus eight rows,
    ''' five of them decimal. Unlike the fan 2 block, its header always gets a title.
    ''' </summary>
    Private Sub AddVarHeatSettingRows(ByRef dg_table As datagridTable)
        'FOR VAR HEAT
        If m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.VAR_HEATER) Then
            dg_table.AddRow()
            header_rows_list.Insert(increase(m_intHeaderRowIndex), m_intRowIndex)
            dg_table(increase(m_intRowIndex), 0) = Language("SM_Var").ToString.ToUpper & " " & Language("SM_Heat").ToString.ToUpper
            dg_table.AddRow()
            ' The on, off and band temperatures follow the same pattern as the fan temperatures:
            ' converted by DiffToView and recorded in Decimal_rows.
            dg_table(m_intRowIndex, 0) = Language("SM_Temperature") & " " & Language("SM_On") & " " & m_strDegree
            dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.VariableHeatsetting.Diff_On)
            dg_table(m_intRowIndex, 2) = "VariableHeatsetting.Diff_On"
            Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language("SM_Temperature") & " " & Language("SM_Off") & " " & m_strDegree
            dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.VariableHeatsetting.Diff_Off)
            dg_table(m_intRowIndex, 2) = "VariableHeatsetting.Diff_Off"
            Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language("SM_Temperature") & " " & Language("SM_Band") & " " & m_strDegree
            dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.VariableHeatsetting.Band_Width)
            dg_table(m_intRowIndex, 2) = "VariableHeatsetting.Band_Width"
            Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

            dg_table.AddRow()
            ' The heater minimum and maximum percentages are single values rather than per-point
            ' arrays, and they are not marked decimal.
            dg_table(m_intRowIndex, 0) = Language("SM_Minimum") & " (%)"
            dg_table(m_intRowIndex, 1) = m_structSettings.VariableHeatsetting.min
            dg_table(m_intRowIndex, 2) = "VariableHeatsetting.min"
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language("SM_Maximum") & " (%)"
            dg_table(m_intRowIndex, 1) = m_structSettings.VariableHeatsetting.max
            dg_table(m_intRowIndex, 2) = "VariableHeatsetting.max"
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language("SM_Sensor")
            ' Sensor holds an index into m_listStrSensor3Combo, so the cell shows that entry's
            ' text and Sensor must lie within the list.
            dg_table(m_intRowIndex, 1) = m_listStrSensor3Combo(m_structSettings.VariableHeatsetting.Sensor)
            dg_table(m_intRowIndex, 2) = "VariableHeatsetting.Sensor"
            ' Here column 3 takes the current index without advancing; the counter moves on inside
            ' the define_grid_cell_combo call below instead, which keeps the one-step-per-row
            ' rule.
            dg_table(m_intRowIndex, 3) = m_intRowIndex
            ' Registers the row in combo_rows with the Temperature3Sensor kind, passing Count - 1,
            ' the last valid index of the sensor list; a four-entry list gives 3.
            define_grid_cell_combo(increase(m_intRowIndex), m_listStrSensor3Combo.Count - 1, "Temperature3Sensor", combo_rows)

            dg_table.AddRow()
            dg_table(m_intRowIndex, 0) = Language("SM_Minimum") & " " & Language("SM_Volt")
            dg_table(m_intRowIndex, 1) = m_structSettings.VariableHeatsetting.Volt_Min
            dg_table(m_intRowIndex, 2) = "VariableHeatsetting.Volt_Min"
            Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

            dg_table.AddRow()
            ' The last row advances the counter past the block, leaving m_intRowIndex pointing at
            ' the index for whatever section the caller adds next.
            dg_table(m_intRowIndex, 0) = Language("SM_Maximum") & " " & Language("SM_Volt")
            dg_table(m_intRowIndex, 1) = m_structSettings.VariableHeatsetting.Volt_Max
            dg_table(m_intRowIndex, 2) = "VariableHeatsetting.Volt_Max"
            Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)
        End If
    End Sub
End Class
