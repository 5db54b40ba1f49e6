' Fills a shared four-column grid with standard-model system parameters: curtain and attic
' settings, light schedule and signal, water and feed with silo inventory, and emergency backup
' settings. Each routine appends a header row and then one row per setting, with a localized label
' in column 0, the display value in column 1, the setting's key string in column 2 and a row index
' in column 3. The row counter and the header and decimal list indexes are passed ByRef, so
' consecutive calls continue where the previous one stopped. Header rows, decimal rows and combo
' rows are recorded in class-level lists alongside the grid.
Imports DalnoMex
Partial Public Class SystemParameters
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Builds the curtain block, then the attic block, and for the 1107 Plus and 1115 Plus V1.01
    ''' models appends the zone inlet block through UpdateZoneInletSetInGrid. All row and list
    ''' indexes are carried on to that call.
    ''' </summary>
    Protected Overridable Sub UpdateCurtainSetInGridNewSTDNew(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table
            dg_table.AddRow()
            ' Stores the header's grid row in header_rows_list at the next header slot, so the
            ' header rows can be picked out later by their index.
            header_rows_list.Insert(Utilities.increase(header_row_index), row_num)
            .Data(row_num, 0) = Language("Sys_Param_Curtains_Header")
            ' A header row has only a label, so its value cell is blanked. The same
            ' Utilities.increase call moves row_num on to the row that the following AddRow
            ' creates.
            .Data(Utilities.increase(row_num), 1) = ""
            'STD
            dg_table.AddRow()
            .Data(row_num, 0) = Language("m_structCurtain.MinPosition")
            .Data(row_num, 1) = m_objSysSTD_Curtain.MinPosition
            .Data(row_num, 2) = "m_structCurtain.MinPosition"
            ' Column 3 gets the result of Utilities.increase(row_num). That is the same call that
            ' advances the counter, so every plain value row ends with this write.
            .Data(row_num, 3) = Utilities.increase(row_num)
            dg_table.AddRow()
            .Data(row_num, 0) = Language("m_structCurtain.StepsDelay")
            .Data(row_num, 1) = m_objSysSTD_Curtain.StepsDelay
            .Data(row_num, 2) = "m_structCurtain.StepsDelay"
            .Data(row_num, 3) = Utilities.increase(row_num)
            dg_table.AddRow()
            .Data(row_num, 0) = Language("m_structCurtain.StepSizePercent")
            .Data(row_num, 1) = m_objSysSTD_Curtain.StepSizePercent
            .Data(row_num, 2) = "m_structCurtain.StepSizePercent"
            .Data(row_num, 3) = Utilities.increase(row_num)
            'attic
            dg_table.AddRow()
            ' The attic section opens a second header inside the same routine, so header_row_index
            ' advances twice in one call.
            header_rows_list.Insert(Utilities.increase(header_row_index), row_num)
            .Data(row_num, 0) = CStr(Language("Sys_Param_Attic_Header")).ToUpper
            .Data(Utilities.increase(row_num), 1) = ""
            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_CurtainsSetup_Struct.AtticMinTemp")
            ' Attic temperatures are stored raw and shown through TempToView. The row is then
            ' added to Decimal_rows so the cell is handled as a decimal value rather than a whole
            ' number.
            .Data(row_num, 1) = TempToView(m_objSys_VentAndCurtainLevelsTableVer7.AtticMinTemp)
            .Data(row_num, 2) = "Sys_CurtainsSetup_Struct.AtticMinTemp"
            Decimal_rows.Insert(Utilities.increase(Decimal_row_index), row_num)
            .Data(row_num, 3) = Utilities.increase(row_num)
            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_CurtainsSetup_Struct.MaxTempForAttic")
            .Data(row_num, 1) = TempToView(m_objSys_VentAndCurtainLevelsTableVer7.AtticMaxTemp)
            .Data(row_num, 2) = "Sys_CurtainsSetup_Struct.MaxTempForAttic"
            Decimal_rows.Insert(Utilities.increase(Decimal_row_index), row_num)
            .Data(row_num, 3) = Utilities.increase(row_num)
            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Attic_From_Time")
            ' Attic from and to times are stored as numbers and turned into time text by
            ' Utilities.FromNumToTime before they are displayed.
            .Data(row_num, 1) = Utilities.FromNumToTime(m_objSys_VentAndCurtainLevelsTableVer7.AtticFromTime)
            .Data(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_From_Time"
            .Data(row_num, 3) = Utilities.increase(row_num)
            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Attic_To_Time")
            .Data(row_num, 1) = Utilities.FromNumToTime(m_objSys_VentAndCurtainLevelsTableVer7.AtticToTime)
            .Data(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Time"
            .Data(row_num, 3) = Utilities.increase(row_num)
            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Attic_Stop_Fan_STD")
            ' The stored fan index is used directly as a position in m_listTunnelFan, so the cell
            ' shows that entry's text rather than the number.
            .Data(row_num, 1) = m_listTunnelFan(m_objSys_VentAndCurtainLevelsTableVer7.AtticStopFanNew)
            .Data(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_Stop_Fan_STD"
            .Data(row_num, 3) = row_num
            ' Combo rows write row_num into column 3 without advancing it, and the advance happens
            ' inside the define_grid_cell_combo call. The combo's size is the maximum number of
            ' exhaust fans plus the maximum number of tunnel output devices, plus 1. For example,
            ' 4 exhaust fans and 6 tunnel fans give 11.
            Utilities.define_grid_cell_combo(Utilities.increase(row_num), CShort(m_objDevicesGroupsManager.MaxDevicesInGroup("ExhaustFan", TypeOfIO.Output) + m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelFan", TypeOfIO.Output)) + 1, "PressureTunnel", combo_rows)
            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Temp_Choice")
            ' TempChoice is converted to an integer to index m_strListTempChoice, and the matching
            ' combo is defined with 1 as its count argument.
            .Data(row_num, 1) = m_strListTempChoice(CInt(m_objSys_VentAndCurtainLevelsTableVer7.TempChoice))
            .Data(row_num, 2) = "Sys_CurtainsSetup_Struct.Temp_Choice"
            .Data(row_num, 3) = row_num
            Utilities.define_grid_cell_combo(Utilities.increase(row_num), 1, "TempChoice", combo_rows)
            'pressure
            If m_enumPlatinumType = DeviceConfigurationType.Platinum_1107_Plus_V1_01 Or m_enumPlatinumType = DeviceConfigurationType.Platinum_1115_Plus_V1_01 Then
                UpdateZoneInletSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Builds the light block: schedule and spike values shown as stored, followed by the signal
    ''' selection, its before and during values, and the sensor yes/no row.
    ''' </summary>
    Protected Overridable Sub UpdateLightSetInGridForSTD(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table
            dg_table.AddRow()
            header_rows_list.Insert(Utilities.increase(header_row_index), row_num)
            .Data(row_num, 0) = CStr(Language("Sys_Param_Lights_Header")).ToUpper
            .Data(Utilities.increase(row_num), 1) = ""
            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_Light_Struct.Sunrise")
            .Data(row_num, 1) = m_objSys_Light.m_structSysLight.Sunrise
            .Data(row_num, 2) = "Sys_Light_Struct.Sunrise"
            .Data(row_num, 3) = Utilities.increase(row_num)
            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_Light_Struct.Sunset")
            .Data(row_num, 1) = m_objSys_Light.m_structSysLight.Sunset
            .Data(row_num, 2) = "Sys_Light_Struct.Sunset"
            .Data(row_num, 3) = Utilities.increase(row_num)
            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_Light_Struct.SpikeDay")
            .Data(row_num, 1) = m_objSys_Light.m_structSysLight.SpikeDay
            .Data(row_num, 2) = "Sys_Light_Struct.SpikeDay"
            .Data(row_num, 3) = Utilities.increase(row_num)
            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_Light_Struct.SpikeCycle")
            .Data(row_num, 1) = m_objSys_Light.m_structSysLight.SpikeCycle
            .Data(row_num, 2) = "Sys_Light_Struct.SpikeCycle"
            .Data(row_num, 3) = Utilities.increase(row_num)
            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_Light_Struct.SpikeTime")
            .Data(row_num, 1) = m_objSys_Light.m_structSysLight.SpikeTime
            .Data(row_num, 2) = "Sys_Light_Struct.SpikeTime"
            .Data(row_num, 3) = Utilities.increase(row_num)
            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_Light_Struct.SpikeAdd")
            .Data(row_num, 1) = m_objSys_Light.m_structSysLight.SpikeAdd
            .Data(row_num, 2) = "Sys_Light_Struct.SpikeAdd"
            .Data(row_num, 3) = Utilities.increase(row_num)
            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_Light_Struct.Signal")
            ' X is declared once and reused for the Sensor value further down. Here it is
            ' converted to an integer to index the light signal list.
            Dim X As Object = m_objSys_Light.m_structSysLight.Signal
            .Data(row_num, 1) = m_strListLight(CInt(X))
            .Data(row_num, 2) = "Sys_Light_Struct.Signal"
            .Data(row_num, 3) = row_num
            ' The count passed here is m_strListLight.Count - 1, so it tracks the size of the
            ' list. A list of 3 entries passes 2.
            Utilities.define_grid_cell_combo(Utilities.increase(row_num), m_strListLight.Count - 1, "Sys_Light_Struct.Signal", combo_rows)

            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_Light_Struct.SignalBefore")
            .Data(row_num, 1) = m_objSys_Light.m_structSysLight.SignalBefore
            .Data(row_num, 2) = "Sys_Light_Struct.SignalBefore"
            .Data(row_num, 3) = Utilities.increase(row_num)
            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_Light_Struct.SignalDuring")
            .Data(row_num, 1) = m_objSys_Light.m_structSysLight.SignalDuring
            .Data(row_num, 2) = "Sys_Light_Struct.SignalDuring"
            .Data(row_num, 3) = Utilities.increase(row_num)

            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_Light_Struct.Sensor")
            X = m_objSys_Light.m_structSysLight.Sensor
            ' The sensor value is appended to the "PP_Yes_No" key, so the stored number selects
            ' which localized yes/no text is shown. The combo uses the same key prefix.
            .Data(row_num, 1) = Language("PP_Yes_No" & X)
            .Data(row_num, 2) = "Sys_Light_Struct.Sensor"
            .Data(row_num, 3) = row_num
            Utilities.define_grid_cell_combo(Utilities.increase(row_num), 1, "PP_Yes_No", combo_rows)


        End With
    End Sub
    ''' <summary>
    ''' Builds the water and feed block, then the feed inventory block. The feed block contains one
    ''' row per silo and, when FeedScaleFlag is false, an active silo selector.
    ''' </summary>
    Protected Overridable Sub UpdateWaterAndFeedSetInGridForSTD(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table
            dg_table.AddRow()
            header_rows_list.Insert(Utilities.increase(header_row_index), row_num)
            .Data(row_num, 0) = CStr(Language("Sys_Param_WaterAndFeed_Header")).ToUpper
            .Data(Utilities.increase(row_num), 1) = ""
            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_WaterAndFeed_Struct.FeedCycle")
            ' The displayed value is m_objSys_WaterAndFeed indexed by its own FeedCycle value. The
            ' combo below is defined with a count of 7.
            .Data(row_num, 1) = m_objSys_WaterAndFeed(m_objSys_WaterAndFeed.FeedCycle)
            .Data(row_num, 2) = "Sys_WaterAndFeed_Struct.FeedCycle"
            .Data(row_num, 3) = row_num
            ' Count 7 is passed as the FeedCycle combo size.
            Utilities.define_grid_cell_combo(Utilities.increase(row_num), 7, "FeedCycle", combo_rows)
            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_WaterAndFeed_Struct.Quantity")
            ' Memory version 25 and above shows Quantity with the LangKey_SetWaterFeed texts and
            ' the QuantityVer25 combo. Older versions show it as a yes/no row. In both branches
            ' the key in column 2 is the same.
            If m_intMemoryVersion >= 25 Then
                .Data(row_num, 1) = Language("LangKey_SetWaterFeed" & m_objSys_WaterAndFeed.Quantity)
                .Data(row_num, 2) = "Sys_WaterAndFeed_Struct.Quantity"
                .Data(row_num, 3) = row_num
                Utilities.define_grid_cell_combo(Utilities.increase(row_num), 1, "QuantityVer25", combo_rows)
            Else
                ' Before memory version 25, Quantity is shown with the yes/no texts, using the
                ' same prefix method as the light sensor row.
                .Data(row_num, 1) = Language("PP_Yes_No" & m_objSys_WaterAndFeed.Quantity)
                .Data(row_num, 2) = "Sys_WaterAndFeed_Struct.Quantity"
                .Data(row_num, 3) = row_num
                Utilities.define_grid_cell_combo(Utilities.increase(row_num), 1, "Quantity", combo_rows)
            End If

            dg_table.AddRow()
            ' The feed inventory gets its own header, so this routine also moves header_row_index
            ' on twice.
            header_rows_list.Insert(Utilities.increase(header_row_index), row_num)
            .Data(row_num, 0) = CStr(Language("Sys_Param_Feed_Header")).ToUpper
            .Data(Utilities.increase(row_num), 1) = ""
            ' The first silo row, which follows the feed header, is stored as StartRowToLockCell.
            ' It is stored even when there are no silos, in which case it points at the next row
            ' added.
            StartRowToLockCell = CShort(row_num)
            For i As Integer = 0 To m_intNumberOfSilos - 1
                dg_table.AddRow()
                ' The label's "#" is replaced with the 1-based silo number. With 3 silos the rows
                ' show silo 1, 2 and 3.
                .Data(row_num, 0) = CStr(Language("Sys_FeedInv_Struct.Total_Feed_In_Silo")).Replace("#", (i + 1).ToString)
                ' m_objFeedQuantity is read with a 1-based index. The weight goes through
                ' WeightToViewNoFormat and "{0:0}", so it is shown rounded with no decimal places.
                .Data(row_num, 1) = String.Format("{0:0}", WeightToViewNoFormat(m_objFeedQuantity(i + 1)))
                ' The key uses "Bin" with the silo number, for example
                ' Sys_FeedInv_Struct.Total_Feed_In_Bin2 for the second silo, while the label text
                ' comes from the Silo language key.
                .Data(row_num, 2) = "Sys_FeedInv_Struct.Total_Feed_In_Bin" & (i + 1).ToString
                .Data(row_num, 3) = Utilities.increase(row_num)
            Next
            ' The active silo selector is added only when FeedScaleFlag is false. Otherwise the
            ' feed block ends after the silo rows.
            If Not FeedScaleFlag Then
                dg_table.AddRow()
                .Data(row_num, 0) = Language("Sys_FeedInv_Struct.Active_Silo")
                .Data(row_num, 1) = m_strListActiveFeeder(m_objActiveSilo.ActiveFeedBin)
                .Data(row_num, 2) = "Sys_FeedInv_Struct.Active_Silo"
                .Data(row_num, 3) = row_num
                ' The combo count passed here equals the number of silos. m_strListActiveFeeder is
                ' indexed by the stored ActiveFeedBin.
                Utilities.define_grid_cell_combo(Utilities.increase(row_num), m_intNumberOfSilos, "PP_ActiveFeedBin", combo_rows)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Builds the emergency block: two differential values shown through DiffToView as decimal
    ''' rows, then day 1 and day 50 on/off values and the fan delay, all shown as stored.
    ''' </summary>
    Protected Overridable Sub UpdateEmergencySetInGridForSTD(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table
            dg_table.AddRow()
            header_rows_list.Insert(Utilities.increase(header_row_index), row_num)
            .Data(row_num, 0) = CStr(Language("Sys_Param_Emergency_Header")).ToUpper
            .Data(Utilities.increase(row_num), 1) = ""
            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_EmergencySet_Struct.Back_High_Diff")
            ' The stored difference goes through DiffToView, and the row is added to Decimal_rows,
            ' so it is handled as a decimal value like the attic temperatures.
            .Data(row_num, 1) = DiffToView(m_objSys_EmergencySet.m_structEmergency.Back_High_Diff)
            .Data(row_num, 2) = "Sys_EmergencySet_Struct.Back_High_Diff"
            Decimal_rows.Insert(Utilities.increase(Decimal_row_index), row_num)
            .Data(row_num, 3) = Utilities.increase(row_num)
            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_EmergencySet_Struct.Backup_Low_Diff")
            .Data(row_num, 1) = DiffToView(m_objSys_EmergencySet.m_structEmergency.Backup_Low_Diff)
            .Data(row_num, 2) = "Sys_EmergencySet_Struct.Backup_Low_Diff"
            Decimal_rows.Insert(Utilities.increase(Decimal_row_index), row_num)
            .Data(row_num, 3) = Utilities.increase(row_num)
            dg_table.AddRow()
            ' The day 1 and day 50 on and off values, and the fan delay after them, are written
            ' without conversion. Each row advances row_num through column 3, like the other plain
            ' rows.
            .Data(row_num, 0) = Language("Sys_EmergencySet_Struct.MV_Day_1_On")
            .Data(row_num, 1) = m_objSys_EmergencySet.m_structEmergency.MV_Day_1_On
            .Data(row_num, 2) = "Sys_EmergencySet_Struct.MV_Day_1_On"
            .Data(row_num, 3) = Utilities.increase(row_num)
            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_EmergencySet_Struct.MV_Day_1_Off")
            .Data(row_num, 1) = m_objSys_EmergencySet.m_structEmergency.MV_Day_1_Off
            .Data(row_num, 2) = "Sys_EmergencySet_Struct.MV_Day_1_Off"
            .Data(row_num, 3) = Utilities.increase(row_num)
            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_EmergencySet_Struct.MV_Day_50_On")
            .Data(row_num, 1) = m_objSys_EmergencySet.m_structEmergency.MV_Day_50_On
            .Data(row_num, 2) = "Sys_EmergencySet_Struct.MV_Day_50_On"
            .Data(row_num, 3) = Utilities.increase(row_num)
            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_EmergencySet_Struct.MV_Day_50_Off")
            .Data(row_num, 1) = m_objSys_EmergencySet.m_structEmergency.MV_Day_50_Off
            .Data(row_num, 2) = "Sys_EmergencySet_Struct.MV_Day_50_Off"
            .Data(row_num, 3) = Utilities.increase(row_num)
            dg_table.AddRow()
            .Data(row_num, 0) = Language("Sys_EmergencySet_Struct.Fans_Delay")
            .Data(row_num, 1) = m_objSys_EmergencySet.m_structEmergency.Fans_Delay
            .Data(row_num, 2) = "Sys_EmergencySet_Struct.Fans_Delay"
            .Data(row_num, 3) = Utilities.increase(row_num)
        End With
    End Sub
End Class
