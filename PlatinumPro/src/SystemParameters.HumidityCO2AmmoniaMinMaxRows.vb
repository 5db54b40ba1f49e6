' Builds the humidity, CO2, ammonia and soft min/max level sections of the system-parameter grid
' from the values held in the class's parameter objects. Each method appends rows to the given
' table and fills four columns: a localized label, the displayed value, a key string naming the
' parameter, and the row's own index. The row, header and decimal counters come in ByRef, so
' positions carry over from one call to the next and into the shared header_rows_list,
' Decimal_rows and combo_rows lists. Some rows are added only for newer table versions, and the
' heater rows only for certain controller types.
Imports DalnoMex
Partial Public Class SystemParameters
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Writes the humidity section, then the CO2 section, each as a header row followed by its
    ''' settings, with optional version-gated and controller-gated groups.
    ''' </summary>
    Protected Overridable Sub UpdateHumidityAndCO2SetInGrid(ByRef dg_table As datagridTable, ByRef row_num As Int32, ByRef combo_row_index As Int32, ByRef header_row_index As Int32, ByRef Decimal_row_index As Int32)
        Dim dgTable_loc As datagridTable = dg_table

        '---------------Sys_Humidity--------------
        dg_table.AddRow()
        ' Records this row's index at the next header slot, then advances header_row_index so the
        ' next header goes after it.
        header_rows_list.Insert(increase(header_row_index), row_num)
        dgTable_loc(row_num, 0) = Language("Sys_Param_Humidity_Header").ToString.ToUpper
        ' A header row has an uppercase title and an empty value cell; row_num moves on here, so
        ' the next AddRow fills a new row.
        dgTable_loc(increase(row_num), 1) = ""
        dg_table.AddRow()
        dgTable_loc(row_num, 0) = Language("Sys_Humidity_struct.Humidity_Hyst")
        dgTable_loc(row_num, 1) = (m_objSys_Humidity.HumidityHyst)
        dgTable_loc(row_num, 2) = "Sys_Humidity_struct.Humidity_Hyst"

        ' Hysteresis is a plain value row: it gets no combo and no Decimal_rows entry.
        dgTable_loc(row_num, 3) = increase(row_num)

        dg_table.AddRow()
        dgTable_loc(row_num, 0) = Language("Sys_Humidity_struct.Humidity_Below_heat")
        ' The stored flag is appended to the key prefix, so the displayed text is looked up per
        ' value rather than per parameter.
        dgTable_loc(row_num, 1) = Language("PP_Yes_No" & m_objSys_Humidity.HumidityBelowheat)
        dgTable_loc(row_num, 2) = "Sys_Humidity_struct.Humidity_Below_heat"

        dgTable_loc(row_num, 3) = row_num

        ' Registers column 1 of this row as a yes/no combo and advances row_num, closing the row.
        define_grid_cell_combo(increase(row_num), 1, "PP_Yes_No", combo_rows)
        ' The treatment device row exists only from table version 02 on; older tables skip
        ' straight to the heater check.
        If m_objSys_Humidity.Table_Version >= TableVersion._02 Then
            dg_table.AddRow()
            dgTable_loc(row_num, 0) = Language("Sys_Humidity_Treatment")
            dgTable_loc(row_num, 1) = Me.m_objSys_Humidity.strSelectedDevice
            dgTable_loc(row_num, 2) = "Sys_Humidity_Treatment"
            dgTable_loc(row_num, 3) = row_num
            ' The combo limit is the device list's count minus one, so it follows the list's
            ' length.
            define_grid_cell_combo(increase(row_num), Me.m_objSys_Humidity.StrComboList.count - 1, "Humidity_StrComboList", combo_rows)
        End If

        If m_objSys_Humidity.Table_Version >= TableVersion._03 Then
            Select Case m_enumPlatinumType
                ' The humidity-heater group is added only for these five controller types; every
                ' other type gets nothing here.
                Case ControllerType._1101, ControllerType._1102, ControllerType._1103, ControllerType._1104, ControllerType._1116
                    dg_table.AddRow()
                    header_rows_list.Insert(increase(header_row_index), row_num) '--------humidity heater
                    dgTable_loc(row_num, 0) = Language("Sys_Param_Humidity_Heater_Header").ToString.ToUpper
                    dgTable_loc(increase(row_num), 1) = ""
                    dg_table.AddRow()
                    dgTable_loc(row_num, 0) = Language("Sys_Humidity_New.Treatment_By_Heaters")
                    dgTable_loc(row_num, 1) = Language("PP_Yes_No" & m_objSys_Humidity.Humiditybyheater)
                    dgTable_loc(row_num, 2) = "Sys_Humidity_New.Treatment_By_Heaters"
                    dgTable_loc(row_num, 3) = row_num

                    define_grid_cell_combo(increase(row_num), 1, "PP_Yes_No", combo_rows)

                    dg_table.AddRow()
                    dgTable_loc(row_num, 0) = Language("Sys_Humidity_New.Treatment_Out_Temp")
                    ' Temperature differences pass through DiffToView for display, and the row is
                    ' listed in Decimal_rows so it is treated as a decimal cell.
                    dgTable_loc(row_num, 1) = MyBase.DiffToView(m_objSys_Humidity.Humidityoutsidetempbyheater)
                    dgTable_loc(row_num, 2) = "Sys_Humidity_New.Treatment_Out_Temp"
                    Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                    ' The row index is stored while row_num is advanced, closing the row.
                    dgTable_loc(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    dgTable_loc(row_num, 0) = Language("Sys_Humidity_New.Diff_to_Stop_Treat_By_Heaters")
                    dgTable_loc(row_num, 1) = MyBase.DiffToView(m_objSys_Humidity.Humiditydiffforheat)
                    dgTable_loc(row_num, 2) = "Sys_Humidity_New.Diff_to_Stop_Treat_By_Heaters"
                    Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                    dgTable_loc(row_num, 3) = increase(row_num)
            End Select

        End If

        dg_table.AddRow()
        header_rows_list.Insert(increase(header_row_index), row_num)
        dgTable_loc(row_num, 0) = Language("Sys_Param_CO2_Header").ToString.ToUpper
        dgTable_loc(increase(row_num), 1) = ""
        dg_table.AddRow()
        dgTable_loc(row_num, 0) = Language("Sys_CO2Level_Struct.CO2TreatmentBelowHeat")
        dgTable_loc(row_num, 1) = Language("PP_Yes_No" & m_objSys_CO2.CO2Belowheat)
        dgTable_loc(row_num, 2) = "Sys_CO2Level_Struct.CO2TreatmentBelowHeat"

        dgTable_loc(row_num, 3) = row_num

        define_grid_cell_combo(increase(row_num), 1, "PP_Yes_No", combo_rows)
        ' The CO2 treatment device row mirrors the humidity one and has the same version 02 gate.
        If m_objSys_CO2.Table_Version >= TableVersion._02 Then
            dg_table.AddRow()
            dgTable_loc(row_num, 0) = Language("Sys_CO2_Treatment")
            dgTable_loc(row_num, 1) = Me.m_objSys_CO2.strSelectedDevice
            dgTable_loc(row_num, 2) = "Sys_CO2_Treatment"
            dgTable_loc(row_num, 3) = row_num
            define_grid_cell_combo(increase(row_num), Me.m_objSys_CO2.StrComboList.count - 1, "CO2_StrComboList", combo_rows)
        End If

        If m_objSys_CO2.Table_Version >= TableVersion._03 Then
            Select Case m_enumPlatinumType
                ' This empty case leaves out the CO2-heater group for these four types; every
                ' other type falls to Case Else and gets it, which is the reverse of the humidity
                ' selection.
                Case ControllerType._1106, ControllerType._1107, ControllerType._1115, ControllerType._1117
                Case Else
                    dg_table.AddRow()
                    header_rows_list.Insert(increase(header_row_index), row_num)
                    dgTable_loc(row_num, 0) = Language("Sys_Param_CO2_Heater_Header").ToString.ToUpper
                    dgTable_loc(increase(row_num), 1) = ""
                    dg_table.AddRow()
                    dgTable_loc(row_num, 0) = Language("Sys_CO2_New.CO2ByHeater")
                    dgTable_loc(row_num, 1) = Language("PP_Yes_No" & m_objSys_CO2.CO2ByHeater)
                    dgTable_loc(row_num, 2) = "Sys_CO2_New.CO2ByHeater"
                    dgTable_loc(row_num, 3) = row_num

                    define_grid_cell_combo(increase(row_num), 1, "PP_Yes_No", combo_rows)

                    dg_table.AddRow()
                    dgTable_loc(row_num, 0) = Language("Sys_CO2_New.OutTempByHeat")
                    dgTable_loc(row_num, 1) = MyBase.DiffToView(m_objSys_CO2.OutTempByHeat)
                    dgTable_loc(row_num, 2) = "Sys_CO2_New.OutTempByHeat"
                    ' As with the humidity heater rows, this difference value is marked decimal
                    ' before row_num advances.
                    Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                    dgTable_loc(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    dgTable_loc(row_num, 0) = Language("Sys_CO2_New.DiffForHeat")
                    dgTable_loc(row_num, 1) = MyBase.DiffToView(m_objSys_CO2.DiffForHeat)
                    dgTable_loc(row_num, 2) = "Sys_CO2_New.DiffForHeat"
                    Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                    dgTable_loc(row_num, 3) = increase(row_num)
            End Select
        End If

        ' Clears only the local reference; the caller's table stays in dg_table.
        dgTable_loc = Nothing
    End Sub
    ''' <summary>
    ''' Writes the ammonia header, the below-heat yes/no row and the treatment device row, with no
    ''' table-version or controller-type check.
    ''' </summary>
    Protected Overridable Sub UpdateAmmoniaSetInGrid(ByRef dg_table As datagridTable, ByRef row_num As Int32, ByRef combo_row_index As Int32, ByRef header_row_index As Int32, ByRef Decimal_row_index As Int32)
        Dim dgTable_loc As datagridTable = dg_table

        dg_table.AddRow()
        header_rows_list.Insert(increase(header_row_index), row_num)
        dgTable_loc(row_num, 0) = Language("Sys_Param_Ammonia_Header").ToString.ToUpper
        dgTable_loc(increase(row_num), 1) = ""
        dg_table.AddRow()

        dgTable_loc(row_num, 0) = Language("Sys_AmmoniaLevel_Struct.AmmoniaTreatmentBelowHeat")
        dgTable_loc(row_num, 1) = Language("PP_Yes_No" & m_objSys_Ammonia_Pre.AmmoniaBelowheat)
        dgTable_loc(row_num, 2) = "Sys_AmmoniaLevel_Struct.AmmoniaTreatmentBelowHeat"
        dgTable_loc(row_num, 3) = row_num
        ' The yes/no combo closes the row, so the AddRow after it starts the device row.
        define_grid_cell_combo(increase(row_num), 1, "PP_Yes_No", combo_rows)
        dg_table.AddRow()

        dgTable_loc(row_num, 0) = Language("Sys_Ammonia_Treatment")
        dgTable_loc(row_num, 1) = Me.m_objSys_Ammonia_Pre.strSelectedDevice
        dgTable_loc(row_num, 2) = "Sys_Ammonia_Treatment"
        dgTable_loc(row_num, 3) = row_num
        ' The device combo is bounded by the ammonia list's count minus one, like the humidity and
        ' CO2 device rows.
        define_grid_cell_combo(increase(row_num), Me.m_objSys_Ammonia_Pre.StrComboList.count - 1, "Ammonia_StrComboList", combo_rows)
    End Sub
    ''' <summary>
    ''' Writes the soft level header, the soft difference as a decimal row and the temperature
    ''' choice as a combo row.
    ''' </summary>
    Protected Overridable Sub UpdateMinMaxLevelSetInGrid(ByRef dg_table As datagridTable, ByRef row_num As Int32, ByRef combo_row_index As Int32, ByRef header_row_index As Int32, ByRef Decimal_row_index As Int32)
        Dim dgTable_loc As datagridTable = dg_table
        dg_table.AddRow()
        header_rows_list.Insert(increase(header_row_index), row_num)
        dgTable_loc(row_num, 0) = Language("Sys_Param_Soft_Level_Header").ToString.ToUpper
        dgTable_loc(increase(row_num), 1) = ""

        dg_table.AddRow()
        dgTable_loc(row_num, 0) = Language("Sys_MinMaxLevel_Struct.Soft_Diff")
        ' The difference comes from the nested m_StructMinMaxLevel structure and is converted by
        ' DiffToView for display.
        dgTable_loc(row_num, 1) = MyBase.DiffToView(m_objSys_SoftMinMaxLevel.m_StructMinMaxLevel.Soft_Diff)
        dgTable_loc(row_num, 2) = "Sys_MinMaxLevel_Struct.Soft_Diff"
        Decimal_rows.Insert(increase(Decimal_row_index), row_num)
        dgTable_loc(row_num, 3) = increase(row_num)

        dg_table.AddRow()
        dgTable_loc(row_num, 0) = Language("Sys_MinMaxLevel_Struct.Temp_Choice")
        ' The stored choice is used directly as a position in m_listStrInOutAtticText, so a choice
        ' of 0 shows the list's first text.
        dgTable_loc(row_num, 1) = Me.m_listStrInOutAtticText.Item(CInt(m_objSys_SoftMinMaxLevel.m_StructMinMaxLevel.Temp_Choice))
        dgTable_loc(row_num, 2) = "Sys_MinMaxLevel_Struct.Temp_Choice"
        dgTable_loc(row_num, 3) = row_num
        ' Unlike the yes/no combos, this one passes 2 as its limit and uses the PP_Out_In list.
        define_grid_cell_combo(increase(row_num), 2, "PP_Out_In", combo_rows)
    End Sub
End Class
