' Appends the variable-fan settings section to a settings grid, one row per value, for the
' controller models that have a variable fan output. Every row has a translated label in column 0,
' the shown value in column 1, a "VarFanSetting.<field>" key in column 2 and the result of
' increase on the row counter in column 3. The counters m_intRowIndex, m_intHeaderRowIndex and
' m_intDecimalRowIndex are class fields that are never reset here, so the rows continue from where
' earlier rows left them. The header row is recorded in header_rows_list and the fractional rows
' in Decimal_rows, and the speed labels depend on m_enumVarFanBy and m_enumSmartCurve.
Imports System.Reflection.MethodBase
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

Partial Public Class Settings
    Inherits cSmartTable

#Region "Smart Table"

    ''' <summary>
    ''' Models not listed in either outer Case add no rows at all. For a listed model the section
    ''' has 7 + 2 × NUM_OF_ROW_FOR_CYCLE_AND_CURVE rows: one header, three temperature rows, a
    ''' min/max pair per point, then the day row and two voltage rows. With the constant at 2 that
    ''' gives 11 rows.
    ''' </summary>
    Private Sub AddVarFanSettingRowsBySpeed(ByRef dg_table As datagridTable)
        ' This Byte counter indexes both the min/max arrays and the per-point label keys.
        Dim loop1 As Byte = 0

        ' Both branches add the same row sequence; they differ only in how the variable fan output
        ' is detected and in which header text can apply.
        Select Case m_enumOriginalSmartType
            Case SmartType.Smart_4, SmartType.Smart_4_2, SmartType.Smart_3_Yaad, SmartType.Smart_Valley, SmartType.Smart_Agres
                ' A variable fan function at any position in the list counts. Without one, the
                ' method leaves before adding a row, so the table and the counters stay untouched.
                If Not m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.VAR_FAN) Then
                    Exit Sub
                End If

                dg_table.AddRow()
                ' The arguments are evaluated before m_intRowIndex moves, so the header slot
                ' stores the index of the row just added.
                header_rows_list.Insert(increase(m_intHeaderRowIndex), m_intRowIndex)

                ' Models 4, 4_2 and Agres get a header ending in a space and "1". Valley and
                ' 3_Yaad have 2 appended straight after the fan word, with no space.
                Select Case m_enumOriginalSmartType
                    Case SmartType.Smart_4, SmartType.Smart_4_2, SmartType.Smart_Agres
                        ' The rows below write at m_intRowIndex directly, so they rely on this
                        ' increase call having moved the counter off the header row.
                        dg_table.item(increase(m_intRowIndex), 0) = Language("SM_Var").ToString.ToUpper & " " & Language("SM_Fan").ToString.ToUpper & " " & 1
                    Case SmartType.Smart_Valley, SmartType.Smart_3_Yaad
                        dg_table.item(increase(m_intRowIndex), 0) = Language("SM_Var").ToString.ToUpper & " " & Language("SM_Fan").ToString.ToUpper & 2
                    Case SmartType.Smart_Heating
                    Case SmartType.Smart_Cooling
                End Select

                dg_table.AddRow()
                ' Diff, band and MV off are temperature values. They go through DiffToView for
                ' display and carry the degree unit in their label.
                dg_table.item(m_intRowIndex, 0) = Language("SM_Temperature") & " " & Language("SM_Diff") & " " & m_strDegree
                dg_table.item(m_intRowIndex, 1) = DiffToView(m_structSettings.VarFanSettingBySpeed.Diff)
                dg_table.item(m_intRowIndex, 2) = "VarFanSetting.Diff"
                ' Fractional rows are listed in Decimal_rows at the next decimal slot. This is
                ' done before the row counter moves on the next line, so the stored index is this
                ' row's.
                Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
                ' The next row's cells are written at m_intRowIndex, so this increase call is what
                ' keeps each row from overwriting the one before.
                dg_table.item(m_intRowIndex, 3) = increase(m_intRowIndex)

                dg_table.AddRow()
                dg_table.item(m_intRowIndex, 0) = Language("SM_Temperature") & " " & Language("SM_Band") & " " & m_strDegree
                dg_table.item(m_intRowIndex, 1) = DiffToView(m_structSettings.VarFanSettingBySpeed.Band_Width)
                dg_table.item(m_intRowIndex, 2) = "VarFanSetting.Band_Width"
                Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
                dg_table.item(m_intRowIndex, 3) = increase(m_intRowIndex)

                dg_table.AddRow()
                dg_table.item(m_intRowIndex, 0) = Language("SM_MV") & " " & Language("SM_Off") & " " & m_strDegree
                dg_table.item(m_intRowIndex, 1) = DiffToView(m_structSettings.VarFanSettingBySpeed.MV_Off)
                dg_table.item(m_intRowIndex, 2) = "VarFanSetting.MV_Off"
                Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
                dg_table.item(m_intRowIndex, 3) = increase(m_intRowIndex)

                ' Each pass adds two rows for point loop1, minimum then maximum. With the constant
                ' at 2 the keys run VarFanSetting.min0, max0, min1, max1.
                For loop1 = 0 To NUM_OF_ROW_FOR_CYCLE_AND_CURVE - 1
                    dg_table.AddRow()
                    ' In by-speed mode and for Curve_1, every point gets the same plain label.
                    ' Curve_2 and Curve_3 put a per-point text in front, found by appending loop1
                    ' to the key, so point 1 of Curve_2 looks up "SM_Speed_2_Point1". If neither
                    ' the mode nor the curve matches, column 0 of the row is left unset.
                    Select Case m_enumVarFanBy
                        Case VAR_FAN_BY.VarFanBySpeed
                            dg_table.item(m_intRowIndex, 0) = Language("SM_Minimum") & " " & Language("SM_Speed") & " " & "(%)"
                        Case VAR_FAN_BY.VarFanBy_2_4_Point
                            Select Case m_enumSmartCurve
                                Case enumSmartCurve.Curve_1
                                    dg_table.item(m_intRowIndex, 0) = Language("SM_Minimum") & " " & Language("SM_Speed") & " " & "(%)"
                                Case enumSmartCurve.Curve_2
                                    dg_table.item(m_intRowIndex, 0) = Language("SM_Speed_2_Point" & loop1) & " " & Language("SM_Minimum") & " " & Language("SM_Speed") & " " & "(%)"
                                Case enumSmartCurve.Curve_3
                                    dg_table.item(m_intRowIndex, 0) = Language("SM_Speed_4_Point" & loop1) & " " & Language("SM_Minimum") & " " & Language("SM_Speed") & " " & "(%)"
                            End Select
                    End Select

                    ' Speed percentages are shown as stored, without DiffToView, and are not added
                    ' to Decimal_rows.
                    dg_table.item(m_intRowIndex, 1) = m_structSettings.VarFanSettingBySpeed.min(loop1)
                    ' The key suffix is the point number, the same index used for the array read
                    ' above.
                    dg_table.item(m_intRowIndex, 2) = "VarFanSetting.min" & loop1.ToString
                    dg_table.item(m_intRowIndex, 3) = increase(m_intRowIndex)

                    dg_table.AddRow()
                    Select Case m_enumVarFanBy
                        Case VAR_FAN_BY.VarFanBySpeed
                            dg_table.item(m_intRowIndex, 0) = Language("SM_Maximum") & " " & Language("SM_Speed") & " " & "(%)"
                        Case VAR_FAN_BY.VarFanBy_2_4_Point
                            Select Case m_enumSmartCurve
                                Case enumSmartCurve.Curve_1
                                    dg_table.item(m_intRowIndex, 0) = Language("SM_Maximum") & " " & Language("SM_Speed") & " " & "(%)"
                                Case enumSmartCurve.Curve_2
                                    dg_table.item(m_intRowIndex, 0) = Language("SM_Speed_2_Point" & loop1) & " " & Language("SM_Maximum") & " " & Language("SM_Speed") & " " & "(%)"
                                Case enumSmartCurve.Curve_3
                                    dg_table.item(m_intRowIndex, 0) = Language("SM_Speed_4_Point" & loop1) & " " & Language("SM_Maximum") & " " & Language("SM_Speed") & " " & "(%)"
                            End Select
                    End Select

                    ' The maximum row pairs with the minimum row just added, using the same point
                    ' index for its array read and key suffix.
                    dg_table.item(m_intRowIndex, 1) = m_structSettings.VarFanSettingBySpeed.max(loop1)
                    dg_table.item(m_intRowIndex, 2) = "VarFanSetting.max" & loop1.ToString
                    dg_table.item(m_intRowIndex, 3) = increase(m_intRowIndex)
                Next

                ' The day value is shown as stored and is not marked as decimal.
                dg_table.AddRow()
                dg_table.item(m_intRowIndex, 0) = Language("SM_MV") & " " & Language("SM_Day")
                dg_table.item(m_intRowIndex, 1) = m_structSettings.VarFanSettingBySpeed.MV_FromDay
                dg_table.item(m_intRowIndex, 2) = "VarFanSetting.MV_FromDay"
                dg_table.item(m_intRowIndex, 3) = increase(m_intRowIndex)

                dg_table.AddRow()
                ' The voltage limits skip DiffToView but, unlike the speeds, are registered in
                ' Decimal_rows.
                dg_table.item(m_intRowIndex, 0) = Language("SM_Minimum") & " " & Language("SM_Volt")
                dg_table.item(m_intRowIndex, 1) = m_structSettings.VarFanSettingBySpeed.Volt_Min
                dg_table.item(m_intRowIndex, 2) = "VarFanSetting.Volt_Min"
                Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
                dg_table.item(m_intRowIndex, 3) = increase(m_intRowIndex)

                dg_table.AddRow()
                dg_table.item(m_intRowIndex, 0) = Language("SM_Maximum") & " " & Language("SM_Volt")
                dg_table.item(m_intRowIndex, 1) = m_structSettings.VarFanSettingBySpeed.Volt_Max
                dg_table.item(m_intRowIndex, 2) = "VarFanSetting.Volt_Max"
                Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
                dg_table.item(m_intRowIndex, 3) = increase(m_intRowIndex)

            ' Smart_2 repeats the same row sequence but checks only one entry of the analog output
            ' function list.
            Case SmartType.Smart_2
                ' Only the entry at index 1, the second in the zero-based list, enables the
                ' section. A variable fan function at any other position leaves the section out.
                If m_listEnumAnalogOutputsFunctions.Item(1) <> Analog_Outputs.VAR_FAN Then
                    Exit Sub
                End If

                dg_table.AddRow()
                ' As in the first branch, the header slot gets the row index before m_intRowIndex
                ' moves past the header.
                header_rows_list.Insert(increase(m_intHeaderRowIndex), m_intRowIndex)

                ' Inside this branch only the Smart_2 case can match, so the header is always the
                ' form with 2 appended straight after the fan word.
                Select Case m_enumOriginalSmartType
                    Case SmartType.Smart_4, SmartType.Smart_4_2, SmartType.Smart_Agres
                        dg_table.item(increase(m_intRowIndex), 0) = Language("SM_Var").ToString.ToUpper & " " & Language("SM_Fan").ToString.ToUpper & " " & 1
                    Case SmartType.Smart_Valley, SmartType.Smart_3_Yaad, SmartType.Smart_2
                        dg_table.item(increase(m_intRowIndex), 0) = Language("SM_Var").ToString.ToUpper & " " & Language("SM_Fan").ToString.ToUpper & 2
                    Case SmartType.Smart_Heating
                    Case SmartType.Smart_Cooling
                End Select

                dg_table.AddRow()
                dg_table.item(m_intRowIndex, 0) = Language("SM_Temperature") & " " & Language("SM_Diff") & " " & m_strDegree
                dg_table.item(m_intRowIndex, 1) = DiffToView(m_structSettings.VarFanSettingBySpeed.Diff)
                dg_table.item(m_intRowIndex, 2) = "VarFanSetting.Diff"
                ' Diff, band and MV off are listed as decimal rows here too, each before the row
                ' counter moves on.
                Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
                dg_table.item(m_intRowIndex, 3) = increase(m_intRowIndex)

                dg_table.AddRow()
                dg_table.item(m_intRowIndex, 0) = Language("SM_Temperature") & " " & Language("SM_Band") & " " & m_strDegree
                dg_table.item(m_intRowIndex, 1) = DiffToView(m_structSettings.VarFanSettingBySpeed.Band_Width)
                dg_table.item(m_intRowIndex, 2) = "VarFanSetting.Band_Width"
                Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
                dg_table.item(m_intRowIndex, 3) = increase(m_intRowIndex)

                dg_table.AddRow()
                dg_table.item(m_intRowIndex, 0) = Language("SM_MV") & " " & Language("SM_Off") & " " & m_strDegree
                dg_table.item(m_intRowIndex, 1) = DiffToView(m_structSettings.VarFanSettingBySpeed.MV_Off)
                dg_table.item(m_intRowIndex, 2) = "VarFanSetting.MV_Off"
                Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
                dg_table.item(m_intRowIndex, 3) = increase(m_intRowIndex)

                ' The min/max pairing, labelling and key naming are the same as in the loop of the
                ' first branch.
                For loop1 = 0 To NUM_OF_ROW_FOR_CYCLE_AND_CURVE - 1
                    dg_table.AddRow()

                    Select Case m_enumVarFanBy
                        Case VAR_FAN_BY.VarFanBySpeed
                            dg_table.item(m_intRowIndex, 0) = Language("SM_Minimum") & " " & Language("SM_Speed") & " " & "(%)"
                        Case VAR_FAN_BY.VarFanBy_2_4_Point
                            Select Case m_enumSmartCurve
                                Case enumSmartCurve.Curve_1
                                    dg_table.item(m_intRowIndex, 0) = Language("SM_Minimum") & " " & Language("SM_Speed") & " " & "(%)"
                                Case enumSmartCurve.Curve_2
                                    dg_table.item(m_intRowIndex, 0) = Language("SM_Speed_2_Point" & loop1) & " " & Language("SM_Minimum") & " " & Language("SM_Speed") & " " & "(%)"
                                Case enumSmartCurve.Curve_3
                                    dg_table.item(m_intRowIndex, 0) = Language("SM_Speed_4_Point" & loop1) & " " & Language("SM_Minimum") & " " & Language("SM_Speed") & " " & "(%)"
                            End Select
                    End Select

                    dg_table.item(m_intRowIndex, 1) = m_structSettings.VarFanSettingBySpeed.min(loop1)
                    dg_table.item(m_intRowIndex, 2) = "VarFanSetting.min" & loop1.ToString
                    dg_table.item(m_intRowIndex, 3) = increase(m_intRowIndex)

                    dg_table.AddRow()
                    Select Case m_enumVarFanBy
                        Case VAR_FAN_BY.VarFanBySpeed
                            dg_table.item(m_intRowIndex, 0) = Language("SM_Maximum") & " " & Language("SM_Speed") & " " & "(%)"
                        Case VAR_FAN_BY.VarFanBy_2_4_Point
                            Select Case m_enumSmartCurve
                                Case enumSmartCurve.Curve_1
                                    dg_table.item(m_intRowIndex, 0) = Language("SM_Maximum") & " " & Language("SM_Speed") & " " & "(%)"
                                Case enumSmartCurve.Curve_2
                                    dg_table.item(m_intRowIndex, 0) = Language("SM_Speed_2_Point" & loop1) & " " & Language("SM_Maximum") & " " & Language("SM_Speed") & " " & "(%)"
                                Case enumSmartCurve.Curve_3
                                    dg_table.item(m_intRowIndex, 0) = Language("SM_Speed_4_Point" & loop1) & " " & Language("SM_Maximum") & " " & Language("SM_Speed") & " " & "(%)"
                            End Select
                    End Select

                    dg_table.item(m_intRowIndex, 1) = m_structSettings.VarFanSettingBySpeed.max(loop1)
                    dg_table.item(m_intRowIndex, 2) = "VarFanSetting.max" & loop1.ToString
                    dg_table.item(m_intRowIndex, 3) = increase(m_intRowIndex)
                Next

                ' The closing rows match the first branch: the day row is not marked, and the two
                ' voltage rows are marked decimal.
                dg_table.AddRow()
                dg_table.item(m_intRowIndex, 0) = Language("SM_MV") & " " & Language("SM_Day")
                dg_table.item(m_intRowIndex, 1) = m_structSettings.VarFanSettingBySpeed.MV_FromDay
                dg_table.item(m_intRowIndex, 2) = "VarFanSetting.MV_FromDay"
                dg_table.item(m_intRowIndex, 3) = increase(m_intRowIndex)

                dg_table.AddRow()
                dg_table.item(m_intRowIndex, 0) = Language("SM_Minimum") & " " & Language("SM_Volt")
                dg_table.item(m_intRowIndex, 1) = m_structSettings.VarFanSettingBySpeed.Volt_Min
                dg_table.item(m_intRowIndex, 2) = "VarFanSetting.Volt_Min"
                Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
                dg_table.item(m_intRowIndex, 3) = increase(m_intRowIndex)

                dg_table.AddRow()
                dg_table.item(m_intRowIndex, 0) = Language("SM_Maximum") & " " & Language("SM_Volt")
                dg_table.item(m_intRowIndex, 1) = m_structSettings.VarFanSettingBySpeed.Volt_Max
                dg_table.item(m_intRowIndex, 2) = "VarFanSetting.Volt_Max"
                Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
                ' After this call, m_intRowIndex and m_intDecimalRowIndex are left advanced past
                ' this section's rows.
                dg_table.item(m_intRowIndex, 3) = increase(m_intRowIndex)

        End Select
    End Sub

#End Region

End Class
