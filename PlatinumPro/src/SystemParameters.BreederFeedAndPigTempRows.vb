' Appends rows to a parameter datagridTable for breeder water and feed settings, feed inventory,
' and the pig temperature curve, cycle heater and radiant heater settings. Each row gets four
' columns: a localized label, the value as shown, a key string, and the row's own index. The ByRef
' counters row_num, header_row_index and Decimal_row_index come back advanced, so a caller can run
' these methods one after another and each section begins where the previous one ended. Header
' rows are also recorded in header_rows_list, rows shown through DiffToView in Decimal_rows, and
' combo rows are passed to define_grid_cell_combo with combo_rows.
Imports DalnoMex.Utilities

Partial Public Class SystemParameters
    Inherits cPlatinumProTable


#Region "System Parameters"
#End Region
#Region "Const"


#End Region


#Region "Update  data on datagrid - Machine Mode Set Defaults"

#Region "Update Water and Feed Broeder ver23 Set in Grid for Piglets"

    ''' <summary>
    ''' Every AddRow here is matched by exactly one increase(row_num), so row_num stays on the next
    ''' free row. The combo row below writes row_num directly to column 3, and the other rows write
    ''' increase(row_num) there; for both to hold the row's own index, increase must return the old
    ''' value and then advance. Without the auger section this adds 17 rows: 4 + 5 + 3 + 3 + 2. With
    ''' it the total is 20.
    ''' </summary>
    Protected Sub UpdateWaterAndFeedBreederMemVer23SetInGrid(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table
            .AddRow()
            ' Insert runs before increase(row_num), so header_rows_list records this header row
            ' and not the one after it. The entry goes at position header_row_index, which then
            ' advances, so headers are listed in the order they are added.
            header_rows_list.Insert(increase(header_row_index), row_num)
            ' The header text is upper-cased and its row index is stored in header_rows_list. This
            ' row gets only column 0, so it has no key or index in columns 2 and 3.
            .Item(increase(row_num), 0) = Language("WaterAndFeedBreeder.HeaderTaget").ToString.ToUpper

            .AddRow()
            .Item(row_num, 0) = Language("WaterAndFeedBreeder.TargetFrom")
            ' The stored number is converted with FromNumToTime before it is shown. TargetTo and
            ' the four feed line rows below do the same.
            .Item(row_num, 1) = DalnoMex.Utilities.FromNumToTime(m_objSys_WaterAndFeed_Bre_New.m_structWaterAndFeed.TargetFrom)
            .Item(row_num, 2) = "WaterAndFeedBreeder.TargetFrom"
            ' Column 3 holds this row's index, and the same call moves row_num on to the row
            ' AddRow adds next.
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("WaterAndFeedBreeder.TargetTo")
            .Item(row_num, 1) = DalnoMex.Utilities.FromNumToTime(m_objSys_WaterAndFeed_Bre_New.m_structWaterAndFeed.TargetTo)
            .Item(row_num, 2) = "WaterAndFeedBreeder.TargetTo"
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("WaterAndFeedBreeder.TargetOffset")
            ' TargetOffset is the only value in this method passed through DiffToView, and the
            ' next lines also register its row in Decimal_rows.
            .Item(row_num, 1) = (DiffToView(m_objSys_WaterAndFeed_Bre_New.m_structWaterAndFeed.TargetOffset))
            .Item(row_num, 2) = "WaterAndFeedBreeder.TargetOffset"
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3) = increase(row_num)


            .AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(increase(row_num), 0) = Language("WaterAndFeedBreeder.HeaderFeedLine").ToString.ToUpper

            .AddRow()
            .Item(row_num, 0) = Language("WaterAndFeedBreeder.LineDown1")
            .Item(row_num, 1) = DalnoMex.Utilities.FromNumToTime(m_objSys_WaterAndFeed_Bre_New.m_structWaterAndFeed.LineDown1)
            .Item(row_num, 2) = "WaterAndFeedBreeder.LineDown1"
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("WaterAndFeedBreeder.LineUp1")
            .Item(row_num, 1) = DalnoMex.Utilities.FromNumToTime(m_objSys_WaterAndFeed_Bre_New.m_structWaterAndFeed.LineUp1)
            .Item(row_num, 2) = "WaterAndFeedBreeder.LineUp1"
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("WaterAndFeedBreeder.LineDown2")
            .Item(row_num, 1) = DalnoMex.Utilities.FromNumToTime(m_objSys_WaterAndFeed_Bre_New.m_structWaterAndFeed.LineDown2)
            .Item(row_num, 2) = "WaterAndFeedBreeder.LineDown2"
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("WaterAndFeedBreeder.LineUp2")
            .Item(row_num, 1) = DalnoMex.Utilities.FromNumToTime(m_objSys_WaterAndFeed_Bre_New.m_structWaterAndFeed.LineUp2)
            .Item(row_num, 2) = "WaterAndFeedBreeder.LineUp2"
            .Item(row_num, 3) = increase(row_num)


            .AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(increase(row_num), 0) = Language("WaterAndFeedBreeder.HeaderWaterCycle").ToString.ToUpper

            .AddRow()
            ' The label key ends in ".Sec" but the key in column 2 does not, so column 2 is not
            ' always the label key. The same holds for the other cycle rows.
            .Item(row_num, 0) = Language("WaterAndFeedBreeder.WaterCycleOn.Sec")
            .Item(row_num, 1) = m_objSys_WaterAndFeed_Bre_New.m_structWaterAndFeed.WaterCycleOn
            .Item(row_num, 2) = "WaterAndFeedBreeder.WaterCycleOn"
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("WaterAndFeedBreeder.WaterCycleOff.Sec")
            .Item(row_num, 1) = m_objSys_WaterAndFeed_Bre_New.m_structWaterAndFeed.WaterCycleOff
            .Item(row_num, 2) = "WaterAndFeedBreeder.WaterCycleOff"
            .Item(row_num, 3) = increase(row_num)


            .AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(increase(row_num), 0) = Language("WaterAndFeedBreeder.HeaderFeederCycle").ToString.ToUpper

            .AddRow()
            .Item(row_num, 0) = Language("WaterAndFeedBreeder.FeederCycleOn.Sec")
            .Item(row_num, 1) = m_objSys_WaterAndFeed_Bre_New.m_structWaterAndFeed.FeederCycleOn
            .Item(row_num, 2) = "WaterAndFeedBreeder.FeederCycleOn"
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("WaterAndFeedBreeder.FeederCycleOff.Sec")
            .Item(row_num, 1) = m_objSys_WaterAndFeed_Bre_New.m_structWaterAndFeed.FeederCycleOff
            .Item(row_num, 2) = "WaterAndFeedBreeder.FeederCycleOff"
            .Item(row_num, 3) = increase(row_num)


            ' The auger header and its two rows are added only when AdvanceFeed is False.
            ' Otherwise the section is skipped and row_num does not advance for it.
            If m_objProgramSetup.AdvanceFeed = False Then
                .AddRow()
                header_rows_list.Insert(increase(header_row_index), row_num)
                .Item(increase(row_num), 0) = Language("WaterAndFeedBreeder.HeaderAugerCycle").ToString.ToUpper

                .AddRow()
                .Item(row_num, 0) = Language("WaterAndFeedBreeder.AugerCycleOn.Sec")
                .Item(row_num, 1) = m_objSys_WaterAndFeed_Bre_New.m_structWaterAndFeed.AugerCycleOn
                .Item(row_num, 2) = "WaterAndFeedBreeder.AugerCycleOn"
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("WaterAndFeedBreeder.AugerCycleOff.Sec")
                .Item(row_num, 1) = (m_objSys_WaterAndFeed_Bre_New.m_structWaterAndFeed.AugerCycleOff)
                .Item(row_num, 2) = "WaterAndFeedBreeder.AugerCycleOff"
                .Item(row_num, 3) = increase(row_num)
            End If

            .AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            ' This header is written in two steps: column 0 gets the text, and column 1 is set to
            ' an empty string while row_num advances. The first style advances row_num on column 0
            ' instead.
            .Item(row_num, 0) = Language("Sys_Param_WaterAndFeed_Header").ToString.ToUpper
            .Item(increase(row_num), 1) = ""

            .AddRow()
            .Item(row_num, 0) = Language("Sys_WaterAndFeed_Struct.FeedCycle")
            ' This value is read from m_objSys_WaterAndFeed through its default indexer, using its
            ' own FeedCycle field. The other rows in this method read
            ' m_objSys_WaterAndFeed_Bre_New.
            .Item(row_num, 1) = m_objSys_WaterAndFeed(m_objSys_WaterAndFeed.FeedCycle)
            .Item(row_num, 2) = "Sys_WaterAndFeed_Struct.FeedCycle"
            .Item(row_num, 3) = row_num
            ' Column 3 was set explicitly above, so row_num is advanced here instead. The row is
            ' handed to define_grid_cell_combo with the count 7 and the list key "FeedCycle".
            define_grid_cell_combo(increase(row_num), 7, "FeedCycle", combo_rows)

        End With
    End Sub

#End Region

#Region "Update Feed Inventory Set In Grid"
    ''' <summary>
    ''' Overridable, so a derived class can replace this section. The method adds 1 header, one row
    ''' per silo, and one Active_Silo row unless FeedScaleFlag is set. For example, 3 silos with no
    ''' feed scale give 5 rows.
    ''' </summary>
    Protected Overridable Sub UpdateFeedInventorySetInGrid(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)

        With dg_table
            .AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(row_num, 0) = Language("Sys_Param_Feed_Header").ToString.ToUpper
            .Item(increase(row_num), 1) = ""
            ' row_num has already moved past the header, so StartRowToLockCell is the index of the
            ' first silo row.
            StartRowToLockCell = CShort(row_num)
            ' i runs from 0, but labels, keys and m_objFeedQuantity use i + 1. With 3 silos the
            ' keys are Total_Feed_In_Bin1 to Total_Feed_In_Bin3. With 0 silos the loop adds no
            ' rows.
            For i As Int32 = 0 To m_intNumberOfSilos - 1
                .AddRow()
                ' The "#" in the localized label is replaced with the 1-based silo number.
                .Item(row_num, 0) = Language("Sys_FeedInv_Struct.Total_Feed_In_Silo").ToString.Replace("#", (i + 1).ToString)
                ' The "{0:0}" format shows the value from WeightToViewNoFormat with no decimal
                ' places.
                .Item(row_num, 1) = String.Format("{0:0}", WeightToViewNoFormat(m_objFeedQuantity.Item(i + 1)))
                ' The key uses "Bin" where the label key uses "Silo", so code that reads column 2
                ' must match on Total_Feed_In_Bin.
                .Item(row_num, 2) = "Sys_FeedInv_Struct.Total_Feed_In_Bin" & (i + 1).ToString
                .Item(row_num, 3) = increase(row_num)
            Next

            If Not FeedScaleFlag Then
                ' ActiveSilo
                .AddRow()
                .Item(row_num, 0) = Language("Sys_FeedInv_Struct.Active_Silo")
                ' The shown text is the entry of m_strListActiveFeeder at index ActiveFeedBin. The
                ' combo below is given m_intNumberOfSilos as its count.
                .Item(row_num, 1) = m_strListActiveFeeder(m_objActiveSilo.ActiveFeedBin)
                .Item(row_num, 2) = "Sys_FeedInv_Struct.Active_Silo"
                .Item(row_num, 3) = row_num
                define_grid_cell_combo(increase(row_num), m_intNumberOfSilos, "PP_ActiveFeedBin", combo_rows)
            End If

        End With
    End Sub

#End Region
#Region "update temp curve setInGrid For Pigs"

    ''' <summary>
    ''' The method adds a header and 7 rows, then 4 cycle heater rows when m_intMemoryVersion is at
    ''' least 11, then 4 radiant rows. That makes 12 rows, or 16 with the cycle heater section.
    ''' </summary>
    Protected Sub UpdateTemperatueCurveSetInGridForPigs(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)

        With dg_table
            .AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(increase(row_num), 0) = Language("Sys_Param_Temp_Curve_Header").ToString.ToUpper

            .AddRow()
            .Item(row_num, 0) = Language("Sys_TempCurve_Struct.Offset")
            .Item(row_num, 1) = DiffToView(m_objSys_Temp_Curve.m_structSysTempCurve.Offset)
            .Item(row_num, 2) = "Sys_TempCurve_Struct.Offset"
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("Sys_TempCurve_Struct.Reminder")
            .Item(row_num, 1) = DiffToView(m_objSys_Temp_Curve.m_structSysTempCurve.Reminder)
            .Item(row_num, 2) = "Sys_TempCurve_Struct.Reminder"
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("Sys_TempCurve_Struct.Target_Hyst")
            .Item(row_num, 1) = DiffToView(m_objSys_Temp_Curve.m_structSysTempCurve.Target_Hyst)
            .Item(row_num, 2) = "Sys_TempCurve_Struct.Target_Hyst"
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("Sys_TempCurve_Struct.Heater_Hyst")
            .Item(row_num, 1) = DiffToView(m_objSys_Temp_Curve.m_structSysTempCurve.Heater_Hyst)
            .Item(row_num, 2) = "Sys_TempCurve_Struct.Heater_Hyst"
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("Sys_TempCurve_Struct.Temp_Comp_Percent")
            ' Temp_Comp_Percent is written as stored, without DiffToView, so it is not registered
            ' in Decimal_rows.
            .Item(row_num, 1) = m_objSys_Temp_Curve.m_structSysTempCurve.Temp_Comp_Percent
            .Item(row_num, 2) = "Sys_TempCurve_Struct.Temp_Comp_Percent"
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("Sys_TempCurve_Struct.Fast_Cool_respond")
            .Item(row_num, 1) = DiffToView(m_objSys_Temp_Curve.m_structSysTempCurve.Fast_Cool_respond)
            .Item(row_num, 2) = "Sys_TempCurve_Struct.Fast_Cool_respond"
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("Sys_TempCurve_Struct.Min_Heater")
            ' The shown text comes from a Language key built by appending the stored value; for
            ' example, Min_Heater = 1 reads "PP_Min_Vent_Combo1". The combo below uses the same
            ' "PP_Min_Vent_Combo" prefix with a count of 2.
            .Item(row_num, 1) = Language("PP_Min_Vent_Combo" & m_objSys_Temp_Curve.m_structSysTempCurve.Min_Heater)
            .Item(row_num, 2) = "Sys_TempCurve_Struct.Min_Heater"
            .Item(row_num, 3) = row_num
            define_grid_cell_combo(increase(row_num), 2, "PP_Min_Vent_Combo", combo_rows)

            ' Set Point Cycle heater
            If m_intMemoryVersion >= 11 Then
                ' This cycle heater section, checked by the version test above, is added only when
                ' m_intMemoryVersion is 11 or higher. Below that, no rows are added and no header
                ' is recorded for it.
                .AddRow()
                header_rows_list.Insert(increase(header_row_index), row_num)
                .Item(row_num, 0) = Language("PP_Set_Points.Var_CycleHeater0").ToString.ToUpper
                .Item(increase(row_num), 1) = ""

                .AddRow()
                .Item(row_num, 0) = Language("m_objSysCycleHeater.Low_Diff")
                ' Low_Diff and High_Diff are read straight from m_objSysCycleHeater rather than
                ' from a nested struct. Like the other DiffToView values, they go into
                ' Decimal_rows.
                .Item(row_num, 1) = DiffToView(m_objSysCycleHeater.Low_Diff)
                .Item(row_num, 2) = "m_objSysCycleHeater.Low_Diff"
                Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("m_objSysCycleHeater.High_Diff")
                .Item(row_num, 1) = DiffToView(m_objSysCycleHeater.High_Diff)
                .Item(row_num, 2) = "m_objSysCycleHeater.High_Diff"
                Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                .Item(row_num, 3) = increase(row_num)

                .AddRow()
                .Item(row_num, 0) = Language("m_objSysCycleHeater.Min_On_Time")
                .Item(row_num, 1) = m_objSysCycleHeater.Min_On_Time
                .Item(row_num, 2) = "m_objSysCycleHeater.Min_On_Time"
                .Item(row_num, 3) = increase(row_num)
            End If

            ' The radiant section is added whatever m_intMemoryVersion is, so its rows start right
            ' after the cycle heater rows, or after Min_Heater when that section is skipped.
            .AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(row_num, 0) = Language("Sys_Param_Radiant_Header").ToString.ToUpper
            .Item(increase(row_num), 1) = ""

            .AddRow()
            .Item(row_num, 0) = Language("Sys_RadiantHeaters_Struct.Rad_Diff")
            .Item(row_num, 1) = DiffToView(m_objSys_RadiantHeaters.m_structRadiantHeaters.Rad_Diff)
            .Item(row_num, 2) = "Sys_RadiantHeaters_Struct.Rad_Diff"
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("Sys_RadiantHeaters_Struct.High_Rad_Diff")
            .Item(row_num, 1) = DiffToView(m_objSys_RadiantHeaters.m_structRadiantHeaters.High_Rad_Diff)
            .Item(row_num, 2) = "Sys_RadiantHeaters_Struct.High_Rad_Diff"
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("Sys_RadiantHeaters_Struct.Ignition_Rad_Time")
            ' Ignition_Rad_Time is shown as stored and is not registered in Decimal_rows.
            .Item(row_num, 1) = m_objSys_RadiantHeaters.m_structRadiantHeaters.Ignition_Rad_Time
            .Item(row_num, 2) = "Sys_RadiantHeaters_Struct.Ignition_Rad_Time"
            .Item(row_num, 3) = increase(row_num)


        End With
    End Sub

#End Region

#End Region


End Class
