' Builds the pig-house and standard-controller sections of the system-parameters grid by appending
' rows to a shared datagridTable. The sections cover curtains and attic, water and feed with silo
' inventory, the temperature curve, and humidity treatment. Every routine takes the same five
' ByRef counters, so sections can be called one after another and each keeps writing where the
' previous one stopped. Each data row holds the localized label in column 0, the display value in
' column 1, the field key in column 2 and its own row index in column 3. Header, decimal and combo
' rows are recorded in the class-level lists as they are created.
Imports DalnoMex
Partial Public Class SystemParameters
    Inherits cPlatinumProTable


#Region "Curtains Setup"
    ''' <summary>
    ''' Appends the curtain and attic block. The layout depends on m_intMemoryVersion: versions 0 to
    ''' 10 include the tunnel curtain step and write the Inlet2 calibration and power-up calibration
    ''' rows inline. Later versions drop the step row and hand calibration rows to
    ''' UpdateCurtainCalibrationSetInGrid. On return, row_num points one past the last row written.
    ''' </summary>
    Protected Overridable Sub UpdateCurtainSetInGridForPigs(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        Select Case m_intMemoryVersion
            Case 0 To 10
                With dg_table
                    dg_table.AddRow()
                    ' The header row's index is inserted at the current header_row_index slot, and
                    ' the slot then advances so the next section header lands after it.
                    header_rows_list.Insert(header_row_index.Increase(), row_num)
                    .Item(row_num, 0) = Language("Sys_Param_Curtains_Header")
                    ' Column 1 of the header is set blank, and row_num moves past the header to
                    ' the next row.
                    .Item(row_num.Increase(), 1) = ""
                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.TunnelCurtain_Step")
                    .Item(row_num, 1) = m_objSys_VentAndCurtainLevels.CurtainStep
                    .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.TunnelCurtain_Step"
                    ' Column 3 keeps the row's own index, and row_num then advances so the
                    ' following AddRow is filled at a fresh position.
                    .Item(row_num, 3) = row_num.Increase()
                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan")
                    .Item(row_num, 1) = m_objSys_VentAndCurtainLevels.TRCurtStopFan
                    .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan"
                    .Item(row_num, 3) = row_num.Increase()
                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Inlet2_Day")
                    .Item(row_num, 1) = m_objSys_VentAndCurtainLevels.Inlet2Day
                    .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Inlet2_Day"
                    .Item(row_num, 3) = row_num.Increase()
                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Inlet2_Level")
                    .Item(row_num, 1) = m_objSys_VentAndCurtainLevels.Inlet2Level
                    .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Inlet2_Level"
                    .Item(row_num, 3) = row_num.Increase()
                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Inlet2_Calib")
                    .Item(row_num, 1) = m_objSys_VentAndCurtainLevels.Inlet2Calib
                    .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Inlet2_Calib"
                    .Item(row_num, 3) = row_num.Increase()
                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Power_Up_Calib")
                    ' The display text is looked up by appending the stored value to the resource
                    ' prefix. For example, a PowerUpCalib of 1 reads the key "PP_Yes_No1".
                    .Item(row_num, 1) = Language("PP_Yes_No" & m_objSys_VentAndCurtainLevels.PowerUpCalib)
                    .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Power_Up_Calib"
                    .Item(row_num, 3) = row_num
                    ' The row index is stored before advancing because define_grid_cell_combo
                    ' needs the row that holds the yes/no value, not the next one.
                    define_grid_cell_combo(row_num.Increase(), 1, "PP_Yes_No", combo_rows)

                    dg_table.AddRow()
                    header_rows_list.Insert(header_row_index.Increase(), row_num)
                    ' Unlike the curtain header, the attic header label is shown in upper case.
                    .Item(row_num, 0) = Language("Sys_Param_Attic_Header").ToString.ToUpper
                    .Item(row_num.Increase(), 1) = ""
                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.AtticMinTemp")
                    .Item(row_num, 1) = TempToView(m_objSys_VentAndCurtainLevels.AtticMinTemp)
                    .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.AtticMinTemp"
                    ' Registers this row in Decimal_rows, because the temperature from TempToView
                    ' needs decimal handling. This is done before row_num advances so the recorded
                    ' index is this row.
                    Decimal_rows.Insert(Decimal_row_index.Increase(), row_num)
                    .Item(row_num, 3) = row_num.Increase()
                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Attic_To_Level")
                    .Item(row_num, 1) = m_objSys_VentAndCurtainLevels.AtticToLevel
                    .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Level"
                    .Item(row_num, 3) = row_num.Increase()
                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Attic_From_Time")
                    ' The stored attic start time is a number, and FromNumToTime converts it to a
                    ' time string for display.
                    .Item(row_num, 1) = FromNumToTime(m_objSys_VentAndCurtainLevels.AtticFromTime)
                    .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_From_Time"
                    .Item(row_num, 3) = row_num.Increase()
                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Attic_To_Time")
                    .Item(row_num, 1) = FromNumToTime(m_objSys_VentAndCurtainLevels.AtticToTime)
                    .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Time"
                    .Item(row_num, 3) = row_num.Increase()
                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.MaxTempForAttic")
                    .Item(row_num, 1) = TempToView(m_objSys_VentAndCurtainLevels.MaxTempForAttic)
                    .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.MaxTempForAttic"
                    Decimal_rows.Insert(Decimal_row_index.Increase(), row_num)
                    .Item(row_num, 3) = row_num.Increase()
                End With
            Case Else
                With dg_table
                    dg_table.AddRow()
                    header_rows_list.Insert(header_row_index.Increase(), row_num)
                    .Item(row_num, 0) = Language("Sys_Param_Curtains_Header")
                    .Item(row_num.Increase(), 1) = ""
                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan")
                    .Item(row_num, 1) = m_objSys_VentAndCurtainLevels.TRCurtStopFan
                    .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.TR_Curt_Stop_Fan"
                    .Item(row_num, 3) = row_num.Increase()
                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Inlet2_Day")
                    .Item(row_num, 1) = m_objSys_VentAndCurtainLevels.Inlet2Day
                    .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Inlet2_Day"
                    .Item(row_num, 3) = row_num.Increase()
                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Inlet2_Level")
                    .Item(row_num, 1) = m_objSys_VentAndCurtainLevels.Inlet2Level
                    .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Inlet2_Level"
                    .Item(row_num, 3) = row_num.Increase()
                    ' Receives the same ByRef counters, so the calibration rows it adds continue
                    ' the numbering. The attic header that follows is placed after them.
                    UpdateCurtainCalibrationSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

                    dg_table.AddRow()
                    header_rows_list.Insert(header_row_index.Increase(), row_num)
                    .Item(row_num, 0) = Language("Sys_Param_Attic_Header").ToString.ToUpper
                    .Item(row_num.Increase(), 1) = ""
                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.AtticMinTemp")
                    .Item(row_num, 1) = TempToView(m_objSys_VentAndCurtainLevels.AtticMinTemp)
                    .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.AtticMinTemp"
                    Decimal_rows.Insert(Decimal_row_index.Increase(), row_num)
                    .Item(row_num, 3) = row_num.Increase()
                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Attic_To_Level")
                    .Item(row_num, 1) = m_objSys_VentAndCurtainLevels.AtticToLevel
                    .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Level"
                    .Item(row_num, 3) = row_num.Increase()
                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Attic_From_Time")
                    .Item(row_num, 1) = FromNumToTime(m_objSys_VentAndCurtainLevels.AtticFromTime)
                    .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_From_Time"
                    .Item(row_num, 3) = row_num.Increase()
                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Attic_To_Time")
                    .Item(row_num, 1) = FromNumToTime(m_objSys_VentAndCurtainLevels.AtticToTime)
                    .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Time"
                    .Item(row_num, 3) = row_num.Increase()
                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.MaxTempForAttic")
                    ' In this branch the value comes from AtticMaxTemp, while the row keeps the
                    ' MaxTempForAttic key used by the older layout.
                    .Item(row_num, 1) = TempToView(m_objSys_VentAndCurtainLevels.AtticMaxTemp)
                    .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.MaxTempForAttic"
                    Decimal_rows.Insert(Decimal_row_index.Increase(), row_num)
                    .Item(row_num, 3) = row_num.Increase()
                End With
        End Select
    End Sub
#End Region
#Region "Water And Feed"

    ''' <summary>
    ''' Appends a water-and-feed header with a feed-cycle combo row, then a feed header with one
    ''' inventory row per silo. When FeedScaleFlag is off, it also adds an active-silo combo row.
    ''' </summary>
    Protected Overridable Sub UpdateWaterAndFeedSetInGridForPigs(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table
            dg_table.AddRow()
            header_rows_list.Insert(header_row_index.Increase(), row_num)
            .Item(row_num, 0) = Language("Sys_Param_WaterAndFeed_Header").ToString.ToUpper
            .Item(row_num.Increase(), 1) = ""
            dg_table.AddRow()
            .Item(row_num, 0) = Language("Sys_WaterAndFeed_Struct.FeedCycle")
            ' The water-and-feed object is indexed by its own FeedCycle value to produce the text
            ' shown in the cell.
            .Item(row_num, 1) = m_objSys_WaterAndFeed(m_objSys_WaterAndFeed.FeedCycle)
            .Item(row_num, 2) = "Sys_WaterAndFeed_Struct.FeedCycle"
            .Item(row_num, 3) = row_num
            ' Binds a "FeedCycle" combo to column 1 of this row. The numeric argument here is 7,
            ' compared with 1 for the yes/no lists.
            define_grid_cell_combo(row_num.Increase(), 7, "FeedCycle", combo_rows)
        End With

        dg_table.AddRow()
        header_rows_list.Insert(header_row_index.Increase(), row_num)
        dg_table.Item(row_num, 0) = Language("Sys_Param_Feed_Header").ToString.ToUpper
        dg_table.Item(row_num.Increase(), 1) = ""
        ' Records the first row after the feed header, which is where the silo inventory rows
        ' begin.
        StartRowToLockCell = row_num

        ' Silos are numbered from 1 in labels, keys and m_objFeedQuantity. With m_intNumberOfSilos
        ' = 0, no inventory rows are added.
        For i As Integer = 0 To m_intNumberOfSilos - 1
            dg_table.AddRow()
            ' The "#" placeholder in the label takes the one-based silo number, so i = 2 gives
            ' "3".
            dg_table.Item(row_num, 0) = Language("Sys_FeedInv_Struct.Total_Feed_In_Silo").ToString.Replace("#", (i + 1).ToString)
            ' Formats the weight with "{0:0}" so it shows as a whole number, for example 1234.6
            ' becomes "1235".
            dg_table.Item(row_num, 1) = String.Format("{0:0}", WeightToViewNoFormat(m_objFeedQuantity(i + 1)))
            ' The key uses the "Total_Feed_In_Bin" prefix plus the silo number, although the label
            ' comes from the "Total_Feed_In_Silo" resource.
            dg_table.Item(row_num, 2) = "Sys_FeedInv_Struct.Total_Feed_In_Bin" & (i + 1).ToString
            dg_table.Item(row_num, 3) = row_num.Increase()
        Next

        ' The active-silo selector is added only when FeedScaleFlag is false. Otherwise the
        ' section ends after the silo rows.
        If Not FeedScaleFlag Then
            dg_table.AddRow()
            dg_table.Item(row_num, 0) = Language("Sys_FeedInv_Struct.Active_Silo")
            dg_table.Item(row_num, 1) = m_strListActiveFeeder(m_objActiveSilo.ActiveFeedBin)
            dg_table.Item(row_num, 2) = "Sys_FeedInv_Struct.Active_Silo"
            dg_table.Item(row_num, 3) = row_num

            ' The combo is sized by the silo count and bound to the active-silo row before row_num
            ' advances.
            define_grid_cell_combo(row_num.Increase(), m_intNumberOfSilos, "PP_ActiveFeedBin", combo_rows)

        End If

    End Sub
#End Region
#Region "Temperatue Curve set screen"
    ''' <summary>
    ''' Appends the temperature-curve header followed by Offset and Reminder rows. Both values pass
    ''' through DiffToView and are registered as decimal rows.
    ''' </summary>
    Protected Sub UpdateTemperatueCurveSetInGridForSTD(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table
            dg_table.AddRow()
            header_rows_list.Insert(header_row_index.Increase(), row_num)
            ' This header writes its label and advances row_num in one step, leaving column 1
            ' untouched.
            .Item(row_num.Increase(), 0) = Language("Sys_Param_Temp_Curve_Header").ToString.ToUpper
            dg_table.AddRow()
            .Item(row_num, 0) = Language("Sys_TempCurve_Struct.Offset")
            .Item(row_num, 1) = DiffToView(m_objSys_Temp_Curve.m_structSysTempCurve.Offset)
            .Item(row_num, 2) = "Sys_TempCurve_Struct.Offset"
            ' Offset is a temperature difference, so the row is registered in Decimal_rows at its
            ' own index.
            Decimal_rows.Insert(Decimal_row_index.Increase(), row_num)
            .Item(row_num, 3) = row_num.Increase()
            dg_table.AddRow()

            .Item(row_num, 0) = Language("Sys_TempCurve_Struct.Reminder")
            .Item(row_num, 1) = DiffToView(m_objSys_Temp_Curve.m_structSysTempCurve.Reminder)
            .Item(row_num, 2) = "Sys_TempCurve_Struct.Reminder"
            Decimal_rows.Insert(Decimal_row_index.Increase(), row_num)
            .Item(row_num, 3) = row_num.Increase()

        End With
    End Sub
#End Region

#Region "Hum Set"
    ''' <summary>
    ''' Appends the humidity header and the Band, Delay and MinOffTime value rows from the standard
    ''' humidity treatment structure. It ends with a BelowHeat yes/no row.
    ''' </summary>
    Protected Sub UpdateHumSetInGridForSTD(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)

        With dg_table
            dg_table.AddRow()
            header_rows_list.Insert(header_row_index.Increase(), row_num)
            .Item(row_num.Increase(), 0) = Language("Sys_Param_Humidity_Header").ToString.ToUpper
            dg_table.AddRow()
            .Item(row_num, 0) = Language("Sys_Hum_Treatment_Struct.Band")
            .Item(row_num, 1) = m_objSysHumidity_STD.Sys_Hum_Treatment_Struct.Band
            .Item(row_num, 2) = "Sys_Hum_Treatment_Struct.Band"
            .Item(row_num, 3) = row_num.Increase()
            dg_table.AddRow()
            .Item(row_num, 0) = Language("Sys_Hum_Treatment_Struct.Delay")
            .Item(row_num, 1) = m_objSysHumidity_STD.Sys_Hum_Treatment_Struct.Delay
            .Item(row_num, 2) = "Sys_Hum_Treatment_Struct.Delay"
            .Item(row_num, 3) = row_num.Increase()
            dg_table.AddRow()
            .Item(row_num, 0) = Language("Sys_Hum_Treatment_Struct.MinOffTime")
            .Item(row_num, 1) = m_objSysHumidity_STD.Sys_Hum_Treatment_Struct.MinOffTime
            .Item(row_num, 2) = "Sys_Hum_Treatment_Struct.MinOffTime"
            .Item(row_num, 3) = row_num.Increase()
            dg_table.AddRow()
            .Item(row_num, 0) = Language("Sys_Hum_Treatment_Struct.BelowHeat")
            ' BelowHeat is shown through the same "PP_Yes_No" plus value key lookup used for the
            ' curtain power-up row.
            .Item(row_num, 1) = Language("PP_Yes_No" & m_objSysHumidity_STD.Sys_Hum_Treatment_Struct.BelowHeat)
            .Item(row_num, 2) = "Sys_Hum_Treatment_Struct.BelowHeat"
            .Item(row_num, 3) = row_num
            ' The combo on this row is defined with the "HumTreatmentSTD" list name rather than
            ' "PP_Yes_No", even though the displayed text comes from the yes/no resources.
            define_grid_cell_combo(row_num.Increase(), 1, "HumTreatmentSTD", combo_rows)
        End With
    End Sub
#End Region


End Class
