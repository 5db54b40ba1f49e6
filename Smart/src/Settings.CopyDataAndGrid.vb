' Moves the controller's settings between the conv_buf buffer and the m_structSettings structure,
' and builds and styles the settings table shown in a grid. Each Copy method passes its fields one
' by one to Utilities.ElementConverterA with the shared m_enumDataDirection, so one method serves
' both directions, and the order of its calls fixes the field order in conv_buf. The ByRef index
' is handed through every call, so the position left by one call is where the next one starts, and
' the caller sees the final value. ConvertDataFromStructureToDataTable adds the rows, with the
' analog output rows picked by table version, model, fan mode and curve. PrepareGridForDisplay
' then styles the grid from the combo_rows, header_rows_list and Decimal_rows lists.
Option Strict Off
Option Explicit On
Imports DalnoMex
Partial Public Class Settings
    Inherits cSmartTable


    ''' <summary>
    ''' Copies two fields, Temp_On then Temp_Off; swapping the lines would swap the two values
    ''' between the buffer layout and the structure.
    ''' </summary>
    Public Sub CopyRoomHeatData(ByRef index As Integer)

        Utilities.ElementConverterA(conv_buf, m_structSettings.RoomHeatSetting.Temp_On, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.RoomHeatSetting.Temp_Off, m_enumDataDirection, index)

    End Sub
    ''' <summary>
    ''' Copies three fields in a fixed order: Temp_On, Temp_Off, then Sensor.
    ''' </summary>
    Public Sub CopyFloorHeatData(ByRef index As Integer)

        Utilities.ElementConverterA(conv_buf, m_structSettings.FloorHeatSetting.Temp_On, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.FloorHeatSetting.Temp_Off, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.FloorHeatSetting.Sensor, m_enumDataDirection, index)

    End Sub
    ''' <summary>
    ''' Copies two curtain records, index 0 in full before index 1, each as 26 fields (12 basic
    ''' values, 7 vent positions, 7 per-fan positions), so 52 calls in all.
    ''' </summary>
    Public Sub CopyCurtainData(ByRef index As Integer)
        Dim i As Integer
        For i = 0 To 1
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).OpenDiff, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).CloseDiff, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).CloseWindSpeed, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).delay, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).MinOpen, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).MaxOpen, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).Step_Size, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).ActiveFans, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).WindDirFrom, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).WindDirTo, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).MinOpenWindSpeedIn, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).MinOpenWindSpeedOut, m_enumDataDirection, index)

            ' The seven numbered vent positions follow the twelve basic curtain fields within the
            ' same record.
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).Min_Vent_Pos1, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).Min_Vent_Pos2, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).Min_Vent_Pos3, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).Min_Vent_Pos4, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).Min_Vent_Pos5, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).Min_Vent_Pos6, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).Min_Vent_Pos7, m_enumDataDirection, index)

            'V1.91
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).Min_Vent_Pos_ForFan(0), m_enumDataDirection, index)
            ' The per-fan positions are written out as elements 0 to 6 rather than looped, and
            ' they follow Min_Vent_Pos7 in the layout.
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).Min_Vent_Pos_ForFan(1), m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).Min_Vent_Pos_ForFan(2), m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).Min_Vent_Pos_ForFan(3), m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).Min_Vent_Pos_ForFan(4), m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).Min_Vent_Pos_ForFan(5), m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.CurtainSetting(i).Min_Vent_Pos_ForFan(6), m_enumDataDirection, index)
        Next

    End Sub
    ''' <summary>
    ''' Copies eleven fields. The band and the difference values come first, then the wind speeds,
    ''' then the day and time window.
    ''' </summary>
    Public Sub CopyNaturalData(ByRef index As Integer)

        Utilities.ElementConverterA(conv_buf, m_structSettings.NaturalSeeting.TemperatureBand, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.NaturalSeeting.LoTemperatureDiff, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.NaturalSeeting.HiTemperatureDiff, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.NaturalSeeting.LoOutTemperatureDiff, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.NaturalSeeting.HiOutTemperatureDiff, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.NaturalSeeting.MaxWindSpeedEnter, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.NaturalSeeting.ExitWindSpeed, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.NaturalSeeting.FromDay, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.NaturalSeeting.ToDay, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.NaturalSeeting.FromTime, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.NaturalSeeting.ToTime, m_enumDataDirection, index)

    End Sub

    ''' <summary>
    ''' Copies five inlet fields, with the voltage range before the opening range and Fan2_Pos last.
    ''' </summary>
    Public Sub CopyInletData(ByRef index As Integer)

        Utilities.ElementConverterA(conv_buf, m_structSettings.InletSetting.Volt_Min, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.InletSetting.Volt_Max, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.InletSetting.Min_Open, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.InletSetting.Max_Open, m_enumDataDirection, index)
        Utilities.ElementConverterA(conv_buf, m_structSettings.InletSetting.Fan2_Pos, m_enumDataDirection, index)

    End Sub
    ''' <summary>
    ''' Copies three timer records of four fields each, 12 calls in all, with each record kept
    ''' together.
    ''' </summary>
    Public Sub CopyTimerData(ByRef index As Integer)
        Dim i As Integer
        For i = 0 To 2
            Utilities.ElementConverterA(conv_buf, m_structSettings.TimerSetting(i).FromTime, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.TimerSetting(i).ToTime, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.TimerSetting(i).TimeOn, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.TimerSetting(i).TimeOff, m_enumDataDirection, index)
        Next
    End Sub
    ''' <summary>
    ''' Copies five light records of four fields each, 20 calls in all, in record order.
    ''' </summary>
    Public Sub CopyLightData(ByRef index As Integer)
        Dim i As Integer
        For i = 0 To 4
            Utilities.ElementConverterA(conv_buf, m_structSettings.LightSetting(i).FromTime, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.LightSetting(i).ToTime, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.LightSetting(i).LightOn, m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_structSettings.LightSetting(i).LightOff, m_enumDataDirection, index)
        Next
    End Sub

    ''' <summary>
    ''' Column 0 holds labels and column 1 the editable values; the remaining columns are hidden.
    ''' Listed rows get combo cells, header styling or one-decimal formatting. Returns True on every
    ''' path.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        ' Only column 0 is made read-only, so the values in column 1 stay editable.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        Dim combo_def As combo_def
        Dim i As Integer
        ' Starts at 2, so only the label and value columns stay visible; with the five columns set
        ' in SetRowsAndColsNum, columns 2, 3 and 4 are hidden.
        For i = 2 To dg_display.TheDataGrid.Columns.Count - 1
            dg_display.TheDataGrid.Columns(i).Visible = False
        Next
        ' This first pass only turns each listed value cell into a combo cell; the next loop fills
        ' in the choices.
        For i = 0 To combo_rows.Count - 1
            combo_def = CType(combo_rows(i), combo_def)
            dg_display.CellPresentation(combo_def.grid_row, 1) = New DataGridViewComboBoxCell
        Next
        ' Every combo row takes its items from m_listStrSensor3Combo. The upper bound is
        ' inclusive, so nof_combo_rows = 3 uses items 0 to 3, four entries.
        For i = 0 To combo_rows.Count - 1
            combo_def = CType(combo_rows(i), combo_def)
            Dim k As Integer
            For k = 0 To combo_def.nof_combo_rows
                dg_display.ComboCellList(combo_def.grid_row, 1) = m_listStrSensor3Combo.Item(k)
            Next
        Next
        ' Header rows are marked through their label cell in column 0.
        For i = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list(i), 0)
        Next

        ' One decimal place: a value of 7 shows as 7.0 and 23.46 as 23.5.
        For i = 0 To Decimal_rows.Count - 1
            dg_display.CellFormat(CInt(Decimal_rows(i)), 1) = "{0:0.0}"
        Next

        Return True
    End Function

    ''' <summary>
    ''' The two visible columns match the label and value columns left shown by
    ''' PrepareGridForDisplay.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2
    End Sub
    ''' <summary>
    ''' The order of these calls is the order in which the row groups appear in the table.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        AddAnalogOutputsSettings(dg_table)
        AddDevicesSetting(dg_table)
        AddInletSettingRows(dg_table) 'V1.93
        AddNaturalSetting(dg_table)
        ' Read only after all four Add calls, so the total takes whatever row index they leave
        ' behind.
        Me.m_intTableTotalRows = m_intRowIndex
        ' Runs after the total row count is set, so the base class sees the final count.
        MyBase.UpdateHelpArray(dg_table)

    End Sub
    ''' <summary>
    ''' Heating rows always come first; the triac and fan rows that follow depend on the table
    ''' version and the controller model.
    ''' </summary>
    Private Sub AddAnalogOutputsSettings(ByRef dg_table As datagridTable)

        AddVarHeatSettingRows(dg_table)

        ' Table version 1 always gets the plain triac and fan rows, whatever the model.
        Select Case MyBase.Table_Version
            Case Is = 1 '1.54 'version 1
                AddTriacSettingRows(dg_table)
                AddVarFanSettingRows(dg_table)
            Case Else
                ' Only these three models get the by-speed rows; the number of rows per cycle and
                ' curve is set first.
                Select Case m_enumSmartType
                    Case SmartType.Smart_2, SmartType.Smart_5_2, SmartType.Smart_5_4
                        Select Case m_enumVarFanBy
                            Case VAR_FAN_BY.SENSOR
                                ' When the fan is driven by a sensor, one row is used whatever the
                                ' curve.
                                NUM_OF_ROW_FOR_CYCLE_AND_CURVE = 1
                            Case Else
                                ' Curve_1 gives 1 row, Curve_2 gives 2 and Curve_3 gives 4. Any
                                ' other curve value leaves NUM_OF_ROW_FOR_CYCLE_AND_CURVE
                                ' unchanged.
                                Select Case m_enumSmartCurve
                                    Case Is = enumSmartCurve.Curve_1
                                        NUM_OF_ROW_FOR_CYCLE_AND_CURVE = 1
                                    Case Is = enumSmartCurve.Curve_2
                                        NUM_OF_ROW_FOR_CYCLE_AND_CURVE = 2
                                    Case Is = enumSmartCurve.Curve_3
                                        NUM_OF_ROW_FOR_CYCLE_AND_CURVE = 4
                                End Select
                        End Select

                        AddTriacSettingRowsBySpeed(dg_table)
                        AddVarFanSettingRowsBySpeed(dg_table)
                        ' The second fan's rows need both conditions. A minor version of 5 skips
                        ' them, and a minor version of 6 with a triac output also skips them.
                        If ControllerVersionMinor >= 6 And Not m_boolIsTriac Then
                            AddVarFan2SettingRowsBySpeed(dg_table) 'V1.941
                        End If
                    ' All other models use the same plain rows as table version 1.
                    Case Else
                        AddTriacSettingRows(dg_table)
                        AddVarFanSettingRows(dg_table)
                End Select
        End Select

    End Sub

End Class
