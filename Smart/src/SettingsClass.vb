' Appends the variable-fan block of rows to a settings grid, but only when VAR_FAN is among the
' analog output functions. Each data row carries a localized label, the current value from
' m_structSettings.VarFanSetting, that field's path as text, and a row number. header_rows_list
' and Decimal_rows record which row indices are headers and which hold decimal values. The shared
' counters m_intRowIndex, m_intHeaderRowIndex and m_intDecimalRowIndex are class fields, so this
' block continues whatever numbering they already hold.
Imports System.Runtime.CompilerServices
Imports DalnoMex

Partial Public Class Settings
    Inherits cSmartTable

    Private Sub AddVarFanSettingRows(ByRef dg_table As datagridTable)
        ' Without a VAR_FAN output the method adds nothing and leaves every counter untouched.
        If m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.VAR_FAN) = False Then
            Exit Sub
        End If

        dg_table.AddRow()
        ' The header's index is recorded before the row counter moves, so the list holds the index
        ' of the header row itself.
        header_rows_list.Insert(Utilities.increase(m_intHeaderRowIndex), m_intRowIndex)
        ' Only SMART3 shows the plain label; every other smart type gets a trailing 2 on the
        ' header text.
        If (m_enumSmartType = SmartType.SMART3) Then
            dg_table(Utilities.increase(m_intRowIndex), 0) = Language("SM_Var").ToString.ToUpper & " " & Language("SM_Fan").ToString.ToUpper
        Else
            dg_table(Utilities.increase(m_intRowIndex), 0) = Language("SM_Var").ToString.ToUpper & " " & Language("SM_Fan").ToString.ToUpper & 2
        End If

        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_Temperature") & " " & Language("SM_Diff") & " " & m_strDegree
        ' Temperature-type values go through DiffToView for display, unlike the speed and day rows
        ' below, which show the raw field.
        dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.VarFanSetting.Diff)
        dg_table(m_intRowIndex, 2) = ("VarFanSetting.Diff")

        ' Registered before the counter moves so the entry matches this row; here only the three
        ' temperature rows and the two volt rows are added to Decimal_rows.
        Decimal_rows.Insert(Utilities.increase(m_intDecimalRowIndex), m_intRowIndex)
        ' Column 3 takes the result of Utilities.increase, the only call in this method that
        ' changes m_intRowIndex, so each row block must end with it or the next row reuses this
        ' index.
        dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)


        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_Temperature") & " " & Language("SM_Band") & " " & m_strDegree
        dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.VarFanSetting.Band_Width)
        dg_table(m_intRowIndex, 2) = ("VarFanSetting.Band_Width")

        Decimal_rows.Insert(Utilities.increase(m_intDecimalRowIndex), m_intRowIndex)
        dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)


        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_MV") & " " & Language("SM_Off") & " " & m_strDegree
        dg_table(m_intRowIndex, 1) = DiffToView(m_structSettings.VarFanSetting.MV_Off)
        dg_table(m_intRowIndex, 2) = ("VarFanSetting.MV_Off")

        Decimal_rows.Insert(Utilities.increase(m_intDecimalRowIndex), m_intRowIndex)
        dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)


        ' Speed and day rows are not added to Decimal_rows.
        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_Minimum") & " " & Language("SM_Speed") & " " & ("(%)")
        dg_table(m_intRowIndex, 1) = (m_structSettings.VarFanSetting.min)
        dg_table(m_intRowIndex, 2) = ("VarFanSetting.min")
        dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)


        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_Maximum") & " " & Language("SM_Speed") & " " & ("(%)")
        dg_table(m_intRowIndex, 1) = (m_structSettings.VarFanSetting.max)
        dg_table(m_intRowIndex, 2) = ("VarFanSetting.max")
        dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)


        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_MV") & " " & Language("SM_Day")
        dg_table(m_intRowIndex, 1) = (m_structSettings.VarFanSetting.MV_FromDay)
        dg_table(m_intRowIndex, 2) = ("VarFanSetting.MV_FromDay")
        dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)


        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_Minimum") & " " & Language("SM_Volt")
        dg_table(m_intRowIndex, 1) = (m_structSettings.VarFanSetting.Volt_Min)
        dg_table(m_intRowIndex, 2) = ("VarFanSetting.Volt_Min")

        Decimal_rows.Insert(Utilities.increase(m_intDecimalRowIndex), m_intRowIndex)
        dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)


        dg_table.AddRow()
        dg_table(m_intRowIndex, 0) = Language("SM_Maximum") & " " & Language("SM_Volt")
        dg_table(m_intRowIndex, 1) = (m_structSettings.VarFanSetting.Volt_Max)
        dg_table(m_intRowIndex, 2) = ("VarFanSetting.Volt_Max")

        Decimal_rows.Insert(Utilities.increase(m_intDecimalRowIndex), m_intRowIndex)
        dg_table(m_intRowIndex, 3) = Utilities.increase(m_intRowIndex)

    End Sub

End Class
