' Copies edited analog-output settings from a grid table, where rows are found by name, back into
' the shared m_structSettings structure, with one private routine per output struct. Each routine
' finds every field by a dotted name string through GetValueFromGridByName, passes the field's
' current value as the last argument, and writes the result into the matching struct member.
' Differential fields go through DiffToTransmit before they are stored, while limits and voltages
' are stored as read. The BySpeed variants read per-row min and max arrays from indexed names and
' otherwise reuse the same names as their single-value counterparts, so both structs are filled
' from one set of grid rows.
Imports Velvono.Com
Imports DeviceCommands
Imports DalnoMex
Imports DalnoMex.Utilities

Partial Public Class Settings
    Inherits cSmartTable

    ''' <summary>
    ''' Fills TriacSetting from the grid: the three differential fields go through DiffToTransmit
    ''' and the other five are assigned as returned by the lookup.
    ''' </summary>
    Private Sub UpdateTRIACStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' When no analog output is set to TRIAC, the routine exits before touching TriacSetting,
        ' so its previous contents stay in place.
        If Not m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.TRIAC) Then Exit Sub
        ' Each lookup receives the field's current value as its final argument, and the name
        ' string has to match the grid row name exactly for the row to be found.
        m_structSettings.TriacSetting.Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "TriacSetting.Diff", 0, 0, m_structSettings.TriacSetting.Diff))
        m_structSettings.TriacSetting.Band_Width = DiffToTransmit(GetValueFromGridByName(dg_table, "TriacSetting.Band_Width", 0, 0, m_structSettings.TriacSetting.Band_Width))
        m_structSettings.TriacSetting.MV_Off = DiffToTransmit(GetValueFromGridByName(dg_table, "TriacSetting.MV_Off", 0, 0, m_structSettings.TriacSetting.MV_Off))
        m_structSettings.TriacSetting.min = GetValueFromGridByName(dg_table, "TriacSetting.min", 0, 0, m_structSettings.TriacSetting.min)
        m_structSettings.TriacSetting.max = GetValueFromGridByName(dg_table, "TriacSetting.max", 0, 0, m_structSettings.TriacSetting.max)
        m_structSettings.TriacSetting.MV_FromDay = GetValueFromGridByName(dg_table, "TriacSetting.MV_FromDay", 0, 0, m_structSettings.TriacSetting.MV_FromDay)
        m_structSettings.TriacSetting.Volt_Min = GetValueFromGridByName(dg_table, "TriacSetting.Volt_Min", 0, 0, m_structSettings.TriacSetting.Volt_Min)
        m_structSettings.TriacSetting.Volt_Max = GetValueFromGridByName(dg_table, "TriacSetting.Volt_Max", 0, 0, m_structSettings.TriacSetting.Volt_Max)
    End Sub

    ''' <summary>
    ''' Uses the same TRIAC check and the same conversions as UpdateTRIACStruct, but here min and
    ''' max are arrays with one entry per row of the cycle-and-curve table.
    ''' </summary>
    Private Sub UpdateTRIACStructBySpeed(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Not m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.TRIAC) Then Exit Sub

        ' These are the plain "TriacSetting." names, not a separate BySpeed set, so the same grid
        ' rows feed whichever of the two TRIAC structs is being updated.
        m_structSettings.TriacSettingBySpeed.Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "TriacSetting.Diff", 0, 0, m_structSettings.TriacSettingBySpeed.Diff))
        m_structSettings.TriacSettingBySpeed.Band_Width = DiffToTransmit(GetValueFromGridByName(dg_table, "TriacSetting.Band_Width", 0, 0, m_structSettings.TriacSettingBySpeed.Band_Width))
        m_structSettings.TriacSettingBySpeed.MV_Off = DiffToTransmit(GetValueFromGridByName(dg_table, "TriacSetting.MV_Off", 0, 0, m_structSettings.TriacSettingBySpeed.MV_Off))

        ' The Byte counter x runs from 0 through NUM_OF_ROW_FOR_CYCLE_AND_CURVE - 1, so it gives
        ' one lookup per array entry.
        For x As Byte = 0 To NUM_OF_ROW_FOR_CYCLE_AND_CURVE - 1
            ' The row name is built by appending x in plain decimal. With a count of 3 the rows
            ' read are "TriacSetting.min0", "TriacSetting.min1" and "TriacSetting.min2", and index
            ' 10 would give "TriacSetting.min10" with no padding.
            m_structSettings.TriacSettingBySpeed.min(x) = GetValueFromGridByName(dg_table, "TriacSetting.min" & x, 0, 0, m_structSettings.TriacSettingBySpeed.min(x))
        Next
        For x As Byte = 0 To NUM_OF_ROW_FOR_CYCLE_AND_CURVE - 1
            ' The max rows follow the same suffix pattern in a separate pass, so every min entry
            ' is written before any max entry.
            m_structSettings.TriacSettingBySpeed.max(x) = GetValueFromGridByName(dg_table, "TriacSetting.max" & x, 0, 0, m_structSettings.TriacSettingBySpeed.max(x))
        Next

        ' The scalar fields after the arrays use the unsuffixed names shared with TriacSetting.
        m_structSettings.TriacSettingBySpeed.MV_FromDay = GetValueFromGridByName(dg_table, "TriacSetting.MV_FromDay", 0, 0, m_structSettings.TriacSettingBySpeed.MV_FromDay)
        m_structSettings.TriacSettingBySpeed.Volt_Min = GetValueFromGridByName(dg_table, "TriacSetting.Volt_Min", 0, 0, m_structSettings.TriacSettingBySpeed.Volt_Min)
        m_structSettings.TriacSettingBySpeed.Volt_Max = GetValueFromGridByName(dg_table, "TriacSetting.Volt_Max", 0, 0, m_structSettings.TriacSettingBySpeed.Volt_Max)
    End Sub
    ''' <summary>
    ''' Unlike the TRIAC, inlet and heater routines, this one does not check
    ''' m_listEnumAnalogOutputsFunctions, so VarFanSetting is refreshed from the grid every time the
    ''' routine is called.
    ''' </summary>
    Private Sub UpdateVarFanStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        m_structSettings.VarFanSetting.Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "VarFanSetting.Diff", 0, 0, m_structSettings.VarFanSetting.Diff))
        m_structSettings.VarFanSetting.Band_Width = DiffToTransmit(GetValueFromGridByName(dg_table, "VarFanSetting.Band_Width", 0, 0, m_structSettings.VarFanSetting.Band_Width))
        m_structSettings.VarFanSetting.MV_Off = DiffToTransmit(GetValueFromGridByName(dg_table, "VarFanSetting.MV_Off", 0, 0, m_structSettings.VarFanSetting.MV_Off))
        m_structSettings.VarFanSetting.min = GetValueFromGridByName(dg_table, "VarFanSetting.min", 0, 0, m_structSettings.VarFanSetting.min)
        m_structSettings.VarFanSetting.max = GetValueFromGridByName(dg_table, "VarFanSetting.max", 0, 0, m_structSettings.VarFanSetting.max)
        m_structSettings.VarFanSetting.MV_FromDay = GetValueFromGridByName(dg_table, "VarFanSetting.MV_FromDay", 0, 0, m_structSettings.VarFanSetting.MV_FromDay)
        m_structSettings.VarFanSetting.Volt_Min = GetValueFromGridByName(dg_table, "VarFanSetting.Volt_Min", 0, 0, m_structSettings.VarFanSetting.Volt_Min)
        m_structSettings.VarFanSetting.Volt_Max = GetValueFromGridByName(dg_table, "VarFanSetting.Volt_Max", 0, 0, m_structSettings.VarFanSetting.Volt_Max)
    End Sub
    ''' <summary>
    ''' This is the per-row form of UpdateVarFanStruct and it also has no configuration check. It
    ''' reads the shared "VarFanSetting." names plus indexed min and max rows, in the same way as
    ''' the TRIAC BySpeed routine.
    ''' </summary>
    Private Sub UpdateVarFanStructBySpeed(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        m_structSettings.VarFanSettingBySpeed.Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "VarFanSetting.Diff", 0, 0, m_structSettings.VarFanSettingBySpeed.Diff))
        m_structSettings.VarFanSettingBySpeed.Band_Width = DiffToTransmit(GetValueFromGridByName(dg_table, "VarFanSetting.Band_Width", 0, 0, m_structSettings.VarFanSettingBySpeed.Band_Width))
        m_structSettings.VarFanSettingBySpeed.MV_Off = DiffToTransmit(GetValueFromGridByName(dg_table, "VarFanSetting.MV_Off", 0, 0, m_structSettings.VarFanSettingBySpeed.MV_Off))

        For x As Byte = 0 To NUM_OF_ROW_FOR_CYCLE_AND_CURVE - 1
            ' Row names run "VarFanSetting.min0", "VarFanSetting.min1" and so on, with the index
            ' appended in decimal.
            m_structSettings.VarFanSettingBySpeed.min(x) = GetValueFromGridByName(dg_table, "VarFanSetting.min" & x, 0, 0, m_structSettings.VarFanSettingBySpeed.min(x))
        Next
        For x As Byte = 0 To NUM_OF_ROW_FOR_CYCLE_AND_CURVE - 1
            m_structSettings.VarFanSettingBySpeed.max(x) = GetValueFromGridByName(dg_table, "VarFanSetting.max" & x, 0, 0, m_structSettings.VarFanSettingBySpeed.max(x))
        Next

        m_structSettings.VarFanSettingBySpeed.MV_FromDay = GetValueFromGridByName(dg_table, "VarFanSetting.MV_FromDay", 0, 0, m_structSettings.VarFanSettingBySpeed.MV_FromDay)
        m_structSettings.VarFanSettingBySpeed.Volt_Min = GetValueFromGridByName(dg_table, "VarFanSetting.Volt_Min", 0, 0, m_structSettings.VarFanSettingBySpeed.Volt_Min)
        m_structSettings.VarFanSettingBySpeed.Volt_Max = GetValueFromGridByName(dg_table, "VarFanSetting.Volt_Max", 0, 0, m_structSettings.VarFanSettingBySpeed.Volt_Max)
    End Sub


    ''' <summary>
    ''' Handles the second variable fan, whose grid rows carry the "VarFan2Setting." prefix; only a
    ''' BySpeed form of this struct is filled here.
    ''' </summary>
    Private Sub UpdateVarFan2StructBySpeed(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Instead of searching the whole list, this checks one fixed position: only a VAR_FAN
        ' entry at index 2 enables the update, so VAR_FAN at any other position leaves
        ' VarFan2SettingBySpeed unchanged. The list must also hold an entry at index 2 for this
        ' read to succeed.
        If m_listEnumAnalogOutputsFunctions(2) <> Analog_Outputs.VAR_FAN Then Exit Sub

        m_structSettings.VarFan2SettingBySpeed.Diff = DiffToTransmit(GetValueFromGridByName(dg_table, "VarFan2Setting.Diff", 0, 0, m_structSettings.VarFan2SettingBySpeed.Diff))
        m_structSettings.VarFan2SettingBySpeed.Band_Width = DiffToTransmit(GetValueFromGridByName(dg_table, "VarFan2Setting.Band_Width", 0, 0, m_structSettings.VarFan2SettingBySpeed.Band_Width))
        m_structSettings.VarFan2SettingBySpeed.MV_Off = DiffToTransmit(GetValueFromGridByName(dg_table, "VarFan2Setting.MV_Off", 0, 0, m_structSettings.VarFan2SettingBySpeed.MV_Off))

        ' Same per-row suffix scheme as the other BySpeed routines, for example
        ' "VarFan2Setting.min0" for the first row.
        For x As Byte = 0 To NUM_OF_ROW_FOR_CYCLE_AND_CURVE - 1
            m_structSettings.VarFan2SettingBySpeed.min(x) = GetValueFromGridByName(dg_table, "VarFan2Setting.min" & x, 0, 0, m_structSettings.VarFan2SettingBySpeed.min(x))
        Next
        For x As Byte = 0 To NUM_OF_ROW_FOR_CYCLE_AND_CURVE - 1
            m_structSettings.VarFan2SettingBySpeed.max(x) = GetValueFromGridByName(dg_table, "VarFan2Setting.max" & x, 0, 0, m_structSettings.VarFan2SettingBySpeed.max(x))
        Next

        m_structSettings.VarFan2SettingBySpeed.MV_FromDay = GetValueFromGridByName(dg_table, "VarFan2Setting.MV_FromDay", 0, 0, m_structSettings.VarFan2SettingBySpeed.MV_FromDay)
        m_structSettings.VarFan2SettingBySpeed.Volt_Min = GetValueFromGridByName(dg_table, "VarFan2Setting.Volt_Min", 0, 0, m_structSettings.VarFan2SettingBySpeed.Volt_Min)
        m_structSettings.VarFan2SettingBySpeed.Volt_Max = GetValueFromGridByName(dg_table, "VarFan2Setting.Volt_Max", 0, 0, m_structSettings.VarFan2SettingBySpeed.Volt_Max)
    End Sub

    ''' <summary>
    ''' The inlet struct has no differential values, so all five fields are stored exactly as the
    ''' lookup returns them, with no DiffToTransmit step.
    ''' </summary>
    Private Sub UpdateInletStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Not m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.INLET) Then Exit Sub
        ' The routine runs only when some analog output is set to INLET, which the check on the
        ' line above enforces.
        m_structSettings.InletSetting.Min_Open = GetValueFromGridByName(dg_table, "InletSetting.Min_Open", 0, 0, m_structSettings.InletSetting.Min_Open)
        m_structSettings.InletSetting.Max_Open = GetValueFromGridByName(dg_table, "InletSetting.Max_Open", 0, 0, m_structSettings.InletSetting.Max_Open)
        m_structSettings.InletSetting.Fan2_Pos = GetValueFromGridByName(dg_table, "InletSetting.Fan2_Pos", 0, 0, m_structSettings.InletSetting.Fan2_Pos)
        m_structSettings.InletSetting.Volt_Min = GetValueFromGridByName(dg_table, "InletSetting.Volt_Min", 0, 0, m_structSettings.InletSetting.Volt_Min)
        m_structSettings.InletSetting.Volt_Max = GetValueFromGridByName(dg_table, "InletSetting.Volt_Max", 0, 0, m_structSettings.InletSetting.Volt_Max)
    End Sub

    ''' <summary>
    ''' For the variable heater, the on and off differentials and the band width are converted
    ''' through DiffToTransmit, the limits and voltages are stored as read, and the sensor choice
    ''' comes from the display grid.
    ''' </summary>
    Private Sub UpdateVarHeatStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Not m_listEnumAnalogOutputsFunctions.Contains(Analog_Outputs.VAR_HEATER) Then Exit Sub
        m_structSettings.VariableHeatsetting.Diff_On = DiffToTransmit(GetValueFromGridByName(dg_table, "VariableHeatsetting.Diff_On", 0, 0, m_structSettings.VariableHeatsetting.Diff_On))
        m_structSettings.VariableHeatsetting.Diff_Off = DiffToTransmit(GetValueFromGridByName(dg_table, "VariableHeatsetting.Diff_Off", 0, 0, m_structSettings.VariableHeatsetting.Diff_Off))
        m_structSettings.VariableHeatsetting.Band_Width = DiffToTransmit(GetValueFromGridByName(dg_table, "VariableHeatsetting.Band_Width", 0, 0, m_structSettings.VariableHeatsetting.Band_Width))
        m_structSettings.VariableHeatsetting.min = GetValueFromGridByName(dg_table, "VariableHeatsetting.min", 0, 0, m_structSettings.VariableHeatsetting.min)
        m_structSettings.VariableHeatsetting.max = GetValueFromGridByName(dg_table, "VariableHeatsetting.max", 0, 0, m_structSettings.VariableHeatsetting.max)
        ' The sensor is not read through GetValueFromGridByName. The row index found by name in
        ' dg_table is used to index dg_display, and the cell in column 1 of that row is assigned,
        ' which relies on the rows of dg_table and dg_display lining up.
        m_structSettings.VariableHeatsetting.Sensor = dg_display(GetRowNumFromGridByName(dg_table, "VariableHeatsetting.Sensor", 0, Nothing), 1)
        ' The voltage limits go back to the by-name lookup and are stored without conversion.
        m_structSettings.VariableHeatsetting.Volt_Min = GetValueFromGridByName(dg_table, "VariableHeatsetting.Volt_Min", 0, 0, m_structSettings.VariableHeatsetting.Volt_Min)
        m_structSettings.VariableHeatsetting.Volt_Max = GetValueFromGridByName(dg_table, "VariableHeatsetting.Volt_Max", 0, 0, m_structSettings.VariableHeatsetting.Volt_Max)
    End Sub

End Class
