' Fills the system-parameters data grid with the rows of several settings groups: water and feed,
' feed silos, emergency, natural ventilation with wind and rain, alarm, and water on demand. Each
' method appends rows to the passed grid and advances the shared row counter row_num by reference,
' so calls can be chained and each section starts where the previous one stopped. Every row uses
' one column layout: the localized label in column 0, the displayed value in column 1, a field key
' string in column 2 and a row index in column 3. Header rows are recorded in header_rows_list,
' rows that show fractional values in Decimal_rows, and selectable rows are registered through
' define_grid_cell_combo with combo_rows.
#Region " IMPORTS "

Imports System.Drawing
Imports DalnoMex
Imports DalnoMex.TypeUtilities
Imports DalnoMex.ControlsUtilities
Imports DalnoMex.Utilities


#End Region 'IMPORTS

Partial Public Class SystemParameters : Inherits cPlatinumProTable

#Region " DECLARATIONS "


 
#End Region 'DECLARATIONS

#Region " DATA GRID HANDLING "
  '----------------------------------------------------------------------------------------------
  Protected Overridable Sub UpdateWaterAndFeedSetInGrid(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Int32, _
                                                        ByRef combo_row_index As Int32, ByRef header_row_index As Int32, ByRef Decimal_row_index As Int32)

    ' Builds the water and feed section, then the feed section. The quantity row depends on
    ' controller type and memory version, and the active silo row depends on FeedScaleFlag, so the
    ' number of rows added varies and callers must rely on the updated row_num rather than a fixed
    ' count.
    With dg_table
      'Add Water and Feed enter header row
      dg_table.AddRow()
      ' The header's row index is stored at position header_row_index, which increase then
      ' advances, so headers are listed in the order they are added across all sections.
      header_rows_list.Insert(increase(header_row_index), row_num)
      ' Language returns an object here, so it is cast to String before the header text is
      ' upper-cased.
      .Item(row_num, 0) = CType(Language("Sys_Param_WaterAndFeed_Header"), String).ToUpper
      ' Header rows get an empty value cell, and this last write goes through increase so the next
      ' row is added below the header.
      .Item(increase(row_num), 1) = ""

      'Add Water and Feed Cycle row
      dg_table.AddRow()
      .Item(row_num, 0) = Language("Sys_WaterAndFeed_Struct.FeedCycle")
      .Item(row_num, 1) = m_objSys_WaterAndFeed.FeedCycle
      .Item(row_num, 2) = "Sys_WaterAndFeed_Struct.FeedCycle"
      ' Combo rows store their own index in column 3 first, then pass the same index to
      ' define_grid_cell_combo through increase, so both refer to this row before row_num moves
      ' on.
      .Item(row_num, 3) = row_num
      define_grid_cell_combo(increase(row_num), PP_NUM_OF_FeedCycle, "FeedCycle", combo_rows)

      ' The listed Nova controller types get no quantity row; every other type adds one.
      Select Case m_enumPlatinumType
        Case ControllerType.NovaProGainEasy, ControllerType.NovaProOutside, ControllerType.Nova
        Case Else
          'Add Water and Feed Quantity row
          dg_table.AddRow()
          .Item(row_num, 0) = Language("Sys_WaterAndFeed_Struct.Quantity")
          ' From memory version 25 the quantity is picked from the PP_WaterAndFeed_QUANTITY list,
          ' and its text is the language key LangKey_SetWaterFeed followed by the stored number,
          ' so a Quantity of 2 shows the text of LangKey_SetWaterFeed2.
          If (m_intMemoryVersion >= 25) Then
            .Item(row_num, 1) = Language("LangKey_SetWaterFeed" & CStr(m_objSys_WaterAndFeed.Quantity))
            .Item(row_num, 2) = "Sys_WaterAndFeed_Struct.Quantity"
            .Item(row_num, 3) = row_num
            define_grid_cell_combo(increase(row_num), PP_WaterAndFeed_QUANTITY, "QuantityVer25", combo_rows)
          Else
            ' Older memory versions treat quantity as yes or no, so a stored 1 shows the text of
            ' key PP_Yes_No1 and the combo uses the PP_Yes_No list.
            .Item(row_num, 1) = Language("PP_Yes_No" & CStr(m_objSys_WaterAndFeed.Quantity))
            .Item(row_num, 2) = "Sys_WaterAndFeed_Struct.Quantity"
            .Item(row_num, 3) = row_num
            define_grid_cell_combo(increase(row_num), PP_Yes_No, "Quantity", combo_rows)
          End If

      End Select

      'Add Feed header row
      dg_table.AddRow()
      header_rows_list.Insert(increase(header_row_index), row_num)
      .Item(row_num, 0) = CType(Language("Sys_Param_Feed_Header"), String).ToUpper
      .Item(increase(row_num), 1) = ""

      ' StartRowToLockCell is taken after the feed header has been passed, so it holds the index
      ' of the first silo row.
      StartRowToLockCell = row_num 'Points to Total_Feed_In_Silo row

      ' Below memory version 5 the silo amounts are read directly from m_snlArrayFeedInventory;
      ' from version 5 on they come from m_objFeedQuantity converted by WeightToViewNoFormat.
      If m_intMemoryVersion < 5 Then
        'Add line for every active silo
        For i = 0 To m_intNumberOfSilos - 1
          dg_table.AddRow()
          ' Silos are numbered from 1 in the grid: for i = 0 the "#" in the label becomes "1" and
          ' the key ends in Total_Feed_In_Bin1, so column 2 does not repeat the label's language
          ' key here.
          .Item(row_num, 0) = CStr(Language("Sys_FeedInv_Struct.Total_Feed_In_Silo")).Replace("#", (i + 1).ToString)
          ' The "{0:0}" format shows the amount as a whole number, so a value of 12.6 is displayed
          ' as 13.
          .Item(row_num, 1) = String.Format("{0:0}", m_snlArrayFeedInventory(i))
          .Item(row_num, 2) = "Sys_FeedInv_Struct.Total_Feed_In_Bin" & (i + 1).ToString
          .Item(row_num, 3) = increase(row_num)
        Next
        dg_table.AddRow()
        .Item(row_num, 0) = Language("Sys_FeedInv_Struct.Active_Silo")
        ' ActiveFeedBin is converted to Integer and used as an index into m_strListActiveFeeder to
        ' show the name of the selected silo.
        .Item(row_num, 1) = m_strListActiveFeeder(CInt(m_objActiveSilo.ActiveFeedBin))
        .Item(row_num, 2) = "Sys_FeedInv_Struct.Active_Silo"
        .Item(row_num, 3) = row_num
        ' The active silo combo is sized by m_intNumberOfSilos, the same count that drove the silo
        ' loop above.
        define_grid_cell_combo(increase(row_num), m_intNumberOfSilos, "PP_ActiveFeedBin", combo_rows)
      Else
        'Add line for every active silo
        For i = 0 To m_intNumberOfSilos - 1
          dg_table.AddRow()
          .Item(row_num, 0) = CStr(Language("Sys_FeedInv_Struct.Total_Feed_In_Silo")).Replace("#", (i + 1).ToString)
          ' m_objFeedQuantity is read from index 1, so silo i uses element i + 1, matching the
          ' number shown in its label.
          .Item(row_num, 1) = String.Format("{0:0}", WeightToViewNoFormat(m_objFeedQuantity(i + 1)))
          .Item(row_num, 2) = "Sys_FeedInv_Struct.Total_Feed_In_Bin" & (i + 1).ToString
          .Item(row_num, 3) = increase(row_num)
        Next

        ' When FeedScaleFlag is set the active silo row is left out, and the feed section ends
        ' with the last silo row.
        If (Not FeedScaleFlag) Then
          dg_table.AddRow()
          .Item(row_num, 0) = Language("Sys_FeedInv_Struct.Active_Silo")
          .Item(row_num, 1) = m_strListActiveFeeder(CInt(m_objActiveSilo.ActiveFeedBin))
          .Item(row_num, 2) = "Sys_FeedInv_Struct.Active_Silo"
          .Item(row_num, 3) = row_num
          define_grid_cell_combo(increase(row_num), m_intNumberOfSilos, "PP_ActiveFeedBin", combo_rows)
        End If
      End If

    End With

  End Sub 'UpdateWaterAndFeedSetInGrid

  '----------------------------------------------------------------------------------------------
  Protected Overridable Sub UpdateEmergencySetInGrid(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Int32, _
                                                     ByRef combo_row_index As Int32, ByRef header_row_index As Int32, ByRef Decimal_row_index As Int32)

    ' Adds the emergency header and seven value rows; only the two difference rows are marked as
    ' decimal, the rest show the struct values as stored.
    With dg_table
      dg_table.AddRow()
      header_rows_list.Insert(increase(header_row_index), row_num)
      .Item(row_num, 0) = CType(Language("Sys_Param_Emergency_Header"), String).ToUpper
      .Item(increase(row_num), 1) = ""

      dg_table.AddRow()
      .Item(row_num, 0) = Language("Sys_EmergencySet_Struct.Back_High_Diff")
      ' DiffToView converts the stored back difference into its display form before it is placed
      ' in the value cell.
      .Item(row_num, 1) = DiffToView(m_objSys_EmergencySet.m_structEmergency.Back_High_Diff)
      .Item(row_num, 2) = "Sys_EmergencySet_Struct.Back_High_Diff"

      ' The row is entered in Decimal_rows before column 3 advances row_num, so the recorded index
      ' is this row.
      Decimal_rows.Insert(increase(Decimal_row_index), row_num)
      .Item(row_num, 3) = increase(row_num)

      dg_table.AddRow()
      .Item(row_num, 0) = Language("Sys_EmergencySet_Struct.Backup_Low_Diff")
      .Item(row_num, 1) = DiffToView(m_objSys_EmergencySet.m_structEmergency.Backup_Low_Diff)
      .Item(row_num, 2) = "Sys_EmergencySet_Struct.Backup_Low_Diff"

      Decimal_rows.Insert(increase(Decimal_row_index), row_num)
      .Item(row_num, 3) = increase(row_num)

      ' The minimum ventilation on and off values and the fans delay are written unconverted and
      ' are not registered as decimal or combo rows.
      dg_table.AddRow()
      .Item(row_num, 0) = Language("Sys_EmergencySet_Struct.MV_Day_1_On")
      .Item(row_num, 1) = m_objSys_EmergencySet.m_structEmergency.MV_Day_1_On
      .Item(row_num, 2) = "Sys_EmergencySet_Struct.MV_Day_1_On"
      .Item(row_num, 3) = increase(row_num)

      dg_table.AddRow()
      .Item(row_num, 0) = Language("Sys_EmergencySet_Struct.MV_Day_1_Off")
      .Item(row_num, 1) = m_objSys_EmergencySet.m_structEmergency.MV_Day_1_Off
      .Item(row_num, 2) = "Sys_EmergencySet_Struct.MV_Day_1_Off"
      .Item(row_num, 3) = increase(row_num)

      dg_table.AddRow()
      .Item(row_num, 0) = Language("Sys_EmergencySet_Struct.MV_Day_50_On")
      .Item(row_num, 1) = m_objSys_EmergencySet.m_structEmergency.MV_Day_50_On
      .Item(row_num, 2) = "Sys_EmergencySet_Struct.MV_Day_50_On"
      .Item(row_num, 3) = increase(row_num)

      dg_table.AddRow()
      .Item(row_num, 0) = Language("Sys_EmergencySet_Struct.MV_Day_50_Off")
      .Item(row_num, 1) = m_objSys_EmergencySet.m_structEmergency.MV_Day_50_Off
      .Item(row_num, 2) = "Sys_EmergencySet_Struct.MV_Day_50_Off"
      .Item(row_num, 3) = increase(row_num)

      dg_table.AddRow()
      .Item(row_num, 0) = Language("Sys_EmergencySet_Struct.Fans_Delay")
      .Item(row_num, 1) = m_objSys_EmergencySet.m_structEmergency.Fans_Delay
      .Item(row_num, 2) = "Sys_EmergencySet_Struct.Fans_Delay"
      .Item(row_num, 3) = increase(row_num)

    End With

  End Sub 'UpdateEmergencySetInGrid

  Protected Overridable Sub UpdateNaturalProgram(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Int32, _
                                                 ByRef combo_row_index As Int32, ByRef header_row_index As Int32, ByRef Decimal_row_index As Int32)

    ' Adds two sections, natural and wind with rain; their header rows write the title through
    ' increase in column 0 and leave the value cell unset, unlike the other sections.
    With dg_table
      dg_table.AddRow()
      header_rows_list.Insert(increase(header_row_index), row_num)

      .Item(increase(row_num), 0) = CType(Language("SetNatural.HeaderNatural"), String).ToUpper

      dg_table.AddRow()
      .Item(row_num, 0) = Language("SetNatural.EnableNatural")
      ' The stored NaturalInTunnel value selects the yes or no text, e.g. 0 shows the text of key
      ' PP_Yes_No0.
      .Item(row_num, 1) = Language("PP_Yes_No" & CStr(m_objSys_NaturalProgram.m_structNaturalSet.NaturalInTunnel))
      .Item(row_num, 2) = "SetNatural.EnableNatural"
      .Item(row_num, 3) = row_num
      define_grid_cell_combo(increase(row_num), PP_Yes_No, "EnableNatural", combo_rows)

      dg_table.AddRow()
      .Item(row_num, 0) = Language("SetNatural.WindGustDelay")
      .Item(row_num, 1) = m_objSys_NaturalProgram.m_structNaturalSet.WindGustDelay
      .Item(row_num, 2) = "SetNatural.WindGustDelay"
      .Item(row_num, 3) = increase(row_num)

      dg_table.AddRow()
      .Item(row_num, 0) = Language("SetNatural.DisableStirFan")
      ' Wind speeds pass through WindSpeedView and are flagged decimal only when the speed unit is
      ' not RPM, so in RPM the same rows stay whole numbers.
      .Item(row_num, 1) = WindSpeedView(m_objSys_NaturalProgram.m_structNaturalSet.DisableStirFan)
      .Item(row_num, 2) = "SetNatural.DisableStirFan"
      If SpeedUnit <> SpeedUnits.RPM Then
        Decimal_rows.Insert(increase(Decimal_row_index), row_num)
      End If

      .Item(row_num, 3) = increase(row_num)

      dg_table.AddRow()
      .Item(row_num, 0) = Language("SetNatural.MinimumTime")
      .Item(row_num, 1) = m_objSys_NaturalProgram.m_structNaturalSet.MinimumTime
      .Item(row_num, 2) = "SetNatural.MinimumTime"
      .Item(row_num, 3) = increase(row_num)

      dg_table.AddRow()
      .Item(row_num, 0) = Language("SetNatural.TunnelAsNatural")
      ' TunnelAsNatural uses the same yes or no lookup and combo list as the enable row.
      .Item(row_num, 1) = Language("PP_Yes_No" & CStr(m_objSys_NaturalProgram.m_structNaturalSet.TunnelAsNatural))
      .Item(row_num, 2) = "SetNatural.TunnelAsNatural"
      .Item(row_num, 3) = row_num
      define_grid_cell_combo(increase(row_num), PP_Yes_No, "TunnelAsNatural", combo_rows)

      dg_table.AddRow()

      ' A second header is registered inside this method, so header_row_index advances twice per
      ' call.
      header_rows_list.Insert(increase(header_row_index), row_num)

      .Item(increase(row_num), 0) = CType(Language("SetNatural.HeaderWindRain"), String).ToUpper

      dg_table.AddRow()
      .Item(row_num, 0) = Language("SetNatural.LowWindSpeed")
      ' The four wind rows below all follow the RPM rule above for decimal marking.
      .Item(row_num, 1) = WindSpeedView(m_objSys_NaturalProgram.m_structNaturalSet.WindLowSpd)
      .Item(row_num, 2) = "SetNatural.LowWindSpeed"
      If SpeedUnit <> SpeedUnits.RPM Then
        Decimal_rows.Insert(increase(Decimal_row_index), row_num)
      End If
      .Item(row_num, 3) = increase(row_num)

      dg_table.AddRow()
      .Item(row_num, 0) = Language("SetNatural.HighWindSpeed")
      .Item(row_num, 1) = WindSpeedView(m_objSys_NaturalProgram.m_structNaturalSet.WindHighSpd)
      .Item(row_num, 2) = "SetNatural.HighWindSpeed"
      If SpeedUnit <> SpeedUnits.RPM Then
        Decimal_rows.Insert(increase(Decimal_row_index), row_num)
      End If
      .Item(row_num, 3) = increase(row_num)

      dg_table.AddRow()
      .Item(row_num, 0) = Language("SetNatural.LowWindSpeedwithRain")
      .Item(row_num, 1) = WindSpeedView(m_objSys_NaturalProgram.m_structNaturalSet.WindRainLowSpd)
      .Item(row_num, 2) = "SetNatural.LowWindSpeedwithRain"
      If SpeedUnit <> SpeedUnits.RPM Then
        Decimal_rows.Insert(increase(Decimal_row_index), row_num)
      End If
      .Item(row_num, 3) = increase(row_num)

      dg_table.AddRow()
      .Item(row_num, 0) = Language("SetNatural.HighWindSpeedwithRain")
      .Item(row_num, 1) = WindSpeedView(m_objSys_NaturalProgram.m_structNaturalSet.WindRainHighSpd)
      .Item(row_num, 2) = "SetNatural.HighWindSpeedwithRain"
      If SpeedUnit <> SpeedUnits.RPM Then
        Decimal_rows.Insert(increase(Decimal_row_index), row_num)
      End If

      .Item(row_num, 3) = increase(row_num)

    End With

  End Sub 'UpdateNaturalProgram
  '----------------------------------------------------------------------------------------------
  Protected Overridable Sub UpdateAlarmSetInGrid(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Int32, _
                                                 ByRef combo_row_index As Int32, ByRef header_row_index As Int32, ByRef Decimal_row_index As Int32)

    ' Adds the alarm header and one yes or no row for the alarm mode.
    With dg_table
      dg_table.AddRow()
      header_rows_list.Insert(increase(header_row_index), row_num)
      .Item(row_num, 0) = CType(Language("Sys_Param_Alarm_Header"), String).ToUpper
      .Item(increase(row_num), 1) = ""

      dg_table.AddRow()
      .Item(row_num, 0) = Language("Sys_Alarm_Setting_Struct.Advanced")
      ' AlarmMode selects the yes or no text through the PP_Yes_No language key.
      .Item(row_num, 1) = Language("PP_Yes_No" & CStr(m_objSys_Alarm_Setting.AlarmMode))
      .Item(row_num, 2) = "Sys_Alarm_Setting_Struct.Advanced"
      .Item(row_num, 3) = row_num
      define_grid_cell_combo(row_num, PP_Yes_No, "PP_Yes_No", combo_rows)
    End With

  End Sub 'UpdateAlarmSetInGrid

  '----------------------------------------------------------------------------------------------
  Protected Overridable Sub UpdateWaterOnDemand(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Int32, _
                                                ByRef combo_row_index As Int32, ByRef header_row_index As Int32, ByRef Decimal_row_index As Int32)

    ' Adds the water on demand header, a flush pressure row and a device selection row.
    With dg_table
      dg_table.AddRow()
      header_rows_list.Insert(increase(header_row_index), row_num)
      .Item(row_num, 0) = CType(Language("Sys_Param_WaterOnDemand_Header"), String).ToUpper
      .Item(increase(row_num), 1) = ""

      dg_table.AddRow()
      .Item(row_num, 0) = Language("m_structSysWaterOnDemand.FlushPressure")
      ' PressureToView converts the stored flush pressure into the display unit before it is
      ' shown.
      .Item(row_num, 1) = PressureToView(m_objSysWaterOnDemand.Flush_Pressure)
      .Item(row_num, 2) = "m_structSysWaterOnDemand.FlushPressure"
      ' Flush pressure is flagged decimal for every pressure unit except BAR and technical
      ' atmosphere, which stay whole numbers.
      If m_objProgramSetup.PressureUnit <> PressureUnits.BAR And m_objProgramSetup.PressureUnit <> PressureUnits.ATTECHNICALATMOSPHERE Then
        Decimal_rows.Insert(increase(Decimal_row_index), row_num)
      End If
      .Item(row_num, 3) = increase(row_num)

      dg_table.AddRow()
      .Item(row_num, 0) = Language("m_structSysWaterOnDemand.DeviceId")
      ' Device_Id is used as an index into m_listWOD to show the selected device name.
      .Item(row_num, 1) = m_listWOD(m_objSysWaterOnDemand.Device_Id)
      .Item(row_num, 2) = "m_structSysWaterOnDemand.DeviceId"
      .Item(row_num, 3) = row_num
      ' The combo count passed is m_listWOD.Count - 1, so a list of four entries passes 3.
      define_grid_cell_combo(increase(row_num), m_listWOD.Count - 1, "m_listWOD", combo_rows)
    End With

  End Sub 'UpdateWaterOnDemand

#End Region 'DATA GRID HANDLING

End Class 'SystemParameters
