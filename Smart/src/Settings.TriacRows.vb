' Two methods append the variable-fan (triac) settings block to a settings grid, and only when
' TRIAC is among the configured analog output functions. Both add a header row, then one row per
' setting, with the label in column 0, the display value in column 1, a key string in column 2 and
' the row index in column 3. They share the row counter m_intRowIndex and the header and decimal
' index counters with the rest of the class, so rows land wherever earlier builders left off.
' AddTriacSettingRows shows single min/max speeds, while AddTriacSettingRowsBySpeed reads
' TriacSettingBySpeed and repeats the min/max pair for each curve point.
Imports DalnoMex.Utilities
Imports DalnoMex

Partial Public Class Settings
    Inherits cSmartTable

    ''' <summary>
    ''' Fills rows from m_structSettings.TriacSetting, where min and max are single values rather
    ''' than arrays.
    ''' </summary>
    Private Sub AddTriacSettingRows(ByRef dg_table As DalnoMex.datagridTable)
        ' Without a TRIAC output no rows are added and none of the shared counters move.
        If Not m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.TRIAC) Then Exit Sub
        dg_table.AddRow()
        ' Records this row's index in header_rows_list at the next header slot, before the row
        ' counter advances, so the entry points at the header row itself.
        header_rows_list.Insert(increase(m_intHeaderRowIndex), m_intRowIndex)
        ' The digit 1 is concatenated onto the upper-cased text, giving a header label ending in
        ' "1".
        dg_table(increase(m_intRowIndex), 0) = Language("SM_Var").ToString.ToUpper & " " & Language("SM_Fan").ToString.ToUpper & 1


        '#1 Triac setting
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_Temperature") & " " & Language("SM_Diff") & " " & m_strDegree
        dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.TriacSetting.Diff)
        dg_table(m_intRowIndex, 2) = "TriacSetting.Diff"
        ' Only rows whose value goes through DiffToView are listed in Decimal_rows; the speed
        ' percentages and MV_FromDay rows below are not.
        Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
        ' Column 3 is written last because increase(m_intRowIndex) is the step that moves to the
        ' next row; every earlier cell of this row uses m_intRowIndex before that call.
        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

        'משתשת_משוואה_
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_Temperature") & " " & Language("SM_Band") & " " & m_strDegree
        dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.TriacSetting.Band_Width)
        dg_table(m_intRowIndex, 2) = "TriacSetting.Band_Width"
        Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

        'משתשת_מהירות_מפוח_
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_MV") & " " & Language("SM_Off") & " " & m_strDegree
        dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.TriacSetting.MV_Off)
        dg_table(m_intRowIndex, 2) = "TriacSetting.MV_Off"
        Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

        'Min
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_Minimum") & " " & Language("SM_Speed") & " " & "(%)"
        ' Min and max are written unconverted, unlike the temperature rows that pass through
        ' DiffToView.
        dg_table(m_intRowIndex, 1) = m_structSettings.TriacSetting.min
        dg_table(m_intRowIndex, 2) = "TriacSetting.min"
        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

        'Max
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_Maximum") & " " & Language("SM_Speed") & " " & "(%)"
        dg_table(m_intRowIndex, 1) = m_structSettings.TriacSetting.max
        dg_table(m_intRowIndex, 2) = "TriacSetting.max"
        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

        'מהיום_מהירות_מפוח_
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_MV") & " " & Language("SM_Day")
        dg_table(m_intRowIndex, 1) = m_structSettings.TriacSetting.MV_FromDay
        dg_table(m_intRowIndex, 2) = "TriacSetting.MV_FromDay"
        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)
    End Sub

    ''' <summary>
    ''' Reads TriacSettingBySpeed instead of TriacSetting, and its min and max are indexed per curve
    ''' point.
    ''' </summary>
    Private Sub AddTriacSettingRowsBySpeed(ByRef dg_table As DalnoMex.datagridTable)
        Dim index As Byte = 0
        If Not m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.TRIAC) Then Exit Sub
        dg_table.AddRow()
        header_rows_list.Insert(increase(m_intHeaderRowIndex), m_intRowIndex)
        dg_table(increase(m_intRowIndex), 0) = Language("SM_Var").ToString.ToUpper & " " & Language("SM_Fan").ToString.ToUpper & 1


        '#1 Triac setting
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_Temperature") & " " & Language("SM_Diff") & " " & m_strDegree
        dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.TriacSettingBySpeed.Diff)
        ' The column-2 keys keep the "TriacSetting." prefix even though the value comes from
        ' TriacSettingBySpeed.
        dg_table(m_intRowIndex, 2) = "TriacSetting.Diff"
        Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

        'משתשת_משוואה_
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_Temperature") & " " & Language("SM_Band") & " " & m_strDegree
        dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.TriacSettingBySpeed.Band_Width)
        dg_table(m_intRowIndex, 2) = "TriacSetting.Band_Width"
        Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

        'משתשת_מהירות_מפוח_
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_MV") & " " & Language("SM_Off") & " " & m_strDegree
        dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.TriacSettingBySpeed.MV_Off)
        dg_table(m_intRowIndex, 2) = "TriacSetting.MV_Off"
        Decimal_rows.Insert(increase(m_intDecimalRowIndex), m_intRowIndex)
        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

        ' Each pass adds two rows, a minimum then a maximum, so the loop adds twice
        ' NUM_OF_ROW_FOR_CYCLE_AND_CURVE rows.
        For index = 0 To NUM_OF_ROW_FOR_CYCLE_AND_CURVE - 1
            dg_table.AddRow()
            ' Speed mode, or Curve_1, gives the plain label. Curve_2 and Curve_3 prefix it with a
            ' per-point text looked up by index.
            Select Case m_enumVarFanBy
                Case VAR_FAN_BY.SPEED
                    dg_table(m_intRowIndex, 0) = Language("SM_Minimum") & " " & Language("SM_Speed") & " " & "(%)"
                Case Else
                    Select Case m_enumSmartCurve
                        Case enumSmartCurve.Curve_1
                            dg_table(m_intRowIndex, 0) = Language("SM_Minimum") & " " & Language("SM_Speed") & " " & "(%)"
                        Case enumSmartCurve.Curve_2
                            ' The lookup key is built from the index; for index 0 it is
                            ' "SM_Speed_2_Point0".
                            dg_table(m_intRowIndex, 0) = Language("SM_Speed_2_Point" & index) & " " & Language("SM_Minimum") & " " & Language("SM_Speed") & " " & "(%)"
                        Case enumSmartCurve.Curve_3
                            ' Curve_3 uses the "SM_Speed_4_Point" key family instead.
                            dg_table(m_intRowIndex, 0) = Language("SM_Speed_4_Point" & index) & " " & Language("SM_Minimum") & " " & Language("SM_Speed") & " " & "(%)"
                    End Select
            End Select

            dg_table(m_intRowIndex, 1) = m_structSettings.TriacSettingBySpeed.min(index)
            ' The index is appended to the key, so the second point's key is "TriacSetting.min1".
            dg_table(m_intRowIndex, 2) = "TriacSetting.min" & index.ToString
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)

            dg_table.AddRow()
            Select Case m_enumVarFanBy
                Case VAR_FAN_BY.SPEED
                    dg_table(m_intRowIndex, 0) = Language("SM_Maximum") & " " & Language("SM_Speed") & " " & "(%)"
                Case Else
                    Select Case m_enumSmartCurve
                        Case enumSmartCurve.Curve_1
                            dg_table(m_intRowIndex, 0) = Language("SM_Maximum") & " " & Language("SM_Speed") & " " & "(%)"
                        Case enumSmartCurve.Curve_2
                            dg_table(m_intRowIndex, 0) = Language("SM_Speed_2_Point" & index) & " " & Language("SM_Maximum") & " " & Language("SM_Speed") & " " & "(%)"
                        Case enumSmartCurve.Curve_3
                            dg_table(m_intRowIndex, 0) = Language("SM_Speed_4_Point" & index) & " " & Language("SM_Maximum") & " " & Language("SM_Speed") & " " & "(%)"
                    End Select
            End Select

            ' Comes from the same index as the minimum just above, so each min/max pair in the
            ' grid refers to one curve point.
            dg_table(m_intRowIndex, 1) = m_structSettings.TriacSettingBySpeed.max(index)
            dg_table(m_intRowIndex, 2) = "TriacSetting.max" & index.ToString
            dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)
        Next

        'מהיום_מהירות_מפוח_
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_MV") & " " & Language("SM_Day")
        ' Added after the loop, so this row always follows the last min/max pair.
        dg_table(m_intRowIndex, 1) = m_structSettings.TriacSettingBySpeed.MV_FromDay
        dg_table(m_intRowIndex, 2) = "TriacSetting.MV_FromDay"
        dg_table(m_intRowIndex, 3) = increase(m_intRowIndex)
    End Sub
End Class
