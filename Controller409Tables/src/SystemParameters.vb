' Builds the system-parameters table for this controller on top of PlatinumPro.SystemParameters:
' it gathers the related section objects passed in, lays those sections out as grid rows, and
' configures how the grid shows them. InitializeTable must run first, because it fills the section
' fields and the active-feeder list that the row builders and combo lists read.
' UpdateDataGridPrecision then calls the section builders in a fixed order; each appends rows and
' records its header, combo and one-decimal rows in shared lists through ByRef counters.
' PrepareGridForDisplay later reads those lists to turn cells into combo boxes, style headers and
' format decimals.
Option Explicit On

Imports System.Windows.Forms
Imports DalnoMex
Imports DalnoMex.Utilities
''' <summary>
''' Adds the CO2New section and this controller's wiring of related objects; the other section
''' fields and the combo, header and decimal lists it fills are not declared here.
''' </summary>
Public Class SystemParameters
    Inherits PlatinumPro.SystemParameters

    Private m_objdg_display As datagridDisplay
    ''' <summary>
    ''' Set from RelatedObjects when a Sys_CO2New object is present; the humidity builder reads it
    ''' whenever the humidity section is version 4 or later, so it must be supplied in that case.
    ''' </summary>
    Protected m_objSys_CO2New As Sys_CO2New
    ''' <summary>
    ''' Declared as Object, so the assignment from RelatedObjects takes the object without a cast.
    ''' </summary>
    Protected m_objSys_MinimumVentTimer As Object

    ''' <summary>
    ''' Nothing is set up here; the fields are filled by InitializeTable.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Runs the base initialization first, then picks out this controller's section objects and
    ''' builds the active-feeder choice list used by the feed-bin combo.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)


        ' Each related object goes to its field by the simple name of its runtime type; unlisted
        ' types are ignored, and if two objects share a type name the later one wins.
        For i As Integer = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name

                Case "Sys_Temp_Curve"

                    m_objSys_Temp_Curve = _RelatedObjects(i)


                Case "Sys_RadiantHeaters"

                    m_objSys_RadiantHeaters = _RelatedObjects(i)

                    ' Links the radiant-heater table into the temperature curve, so
                    ' m_objSys_Temp_Curve must already be set here, either by the base call or by
                    ' a Sys_Temp_Curve entry earlier in RelatedObjects.
                    MyBase.m_objSys_Temp_Curve.RadiantHeatersSetPointTable = m_objSys_RadiantHeaters

                Case "Sys_VariabletHeaters"
                    m_objSys_VariabletHeaters = _RelatedObjects(i)


                Case "Sys_VentilationLevels"

                    m_objSys_VentilationLevels = _RelatedObjects(i)

                Case "Sys_StirFan"

                    m_objSys_StirFan = _RelatedObjects(i)

                Case "Sys_StaticPressure"

                    m_objSys_StaticPressure = _RelatedObjects(i)

                Case "Sys_CoolPad"
                    m_objSys_CoolPad = _RelatedObjects(i)

                Case "Sys_Foggers"
                    m_objSys_Foggers = _RelatedObjects(i)

                Case "Sys_Humidity"

                    m_objSys_Humidity = _RelatedObjects(i)

                Case "Sys_SoftMinMaxLevel"
                    m_objSys_SoftMinMaxLevel = _RelatedObjects(i)


                Case "Sys_VentAndCurtainLevels"
                    m_objSys_VentAndCurtainLevels = _RelatedObjects(i)


                    ''-- Added in Table 405
                Case "Sys_Light"
                    m_objSys_Light = _RelatedObjects(i)

                Case "FeedQuantityUpdate"

                    m_objFeedQuantityUpdate = _RelatedObjects(i)


                Case "ActiveSilo"

                    m_objActiveSilo = _RelatedObjects(i)


                Case "Sys_EmergencySet"

                    m_objSys_EmergencySet = _RelatedObjects(i)


                Case "Sys_Alarm_Setting"

                    m_objSys_Alarm_Setting = _RelatedObjects(i)

                Case "Sys_MinimumVentTimer"

                    m_objSys_MinimumVentTimer = _RelatedObjects(i)

                Case "Sys_CO2"

                    m_objSys_CO2 = _RelatedObjects(i)

                Case "Sys_WaterAndFeed"

                    m_objSys_WaterAndFeed = _RelatedObjects(i)


                Case "Sys_STDFoggers"
                    m_objSys_STDFoggers = _RelatedObjects(i)

                Case "Sys_STDVar_Speed"
                    m_objSys_STDVar_Speed = _RelatedObjects(i)

                Case "Sys_CO2New"
                    m_objSys_CO2New = _RelatedObjects(i)

            End Select
        Next

        ' Cleared first so a repeated InitializeTable call does not append the entries twice.
        m_strListActiveFeeder.Clear()

        ' From table version 80 the options are worded as silos, before that as feed bins; entry 0
        ' is the combined choice and entries 1 and 2 name the first two.
        If (Table_Version >= 80) Then
            m_strListActiveFeeder.AddRange(New String() {Language("PP_Both"), Language("PP_SiloString") & "1", Language("PP_SiloString") & "2"})
        Else
            m_strListActiveFeeder.AddRange(New String() {Language("PP_Both"), Language("PP_ActiveFeedBin") & "1", Language("PP_ActiveFeedBin") & "2"})
        End If


        ' Passes the silo count on to the feed-quantity object, which requires a
        ' FeedQuantityUpdate entry among the related objects.
        m_objFeedQuantityUpdate.SetNumberOfSilos = m_intNumberOfSilos
        ' With 4 silos the list grows to five entries, e.g. at version 80 the all-wording followed
        ' by silo 1 to silo 4, and entry 0 changes from the both-wording to the all-wording; any
        ' other count keeps three entries.
        If (m_intNumberOfSilos = 4) Then
            If (Table_Version >= 80) Then
                m_strListActiveFeeder.AddRange(New String() {Language("PP_SiloString") & "3", Language("PP_SiloString") & "4"})
                m_strListActiveFeeder(0) = Language("PP_All")
            Else
                m_strListActiveFeeder.AddRange(New String() {Language("PP_ActiveFeedBin") & "3", Language("PP_ActiveFeedBin") & "4"})
                m_strListActiveFeeder(0) = Language("PP_ALL")
            End If

        End If

    End Sub

#Region " Communication "








#End Region



    ''' <summary>
    ''' Works from the lists filled while the rows were built, so it belongs after
    ''' UpdateDataGridPrecision; column 0 holds read-only labels and column 1 the values, and the
    ''' result is True in every case.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        m_objdg_display = dg_display

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        Dim C As combo_def
        Dim l As Integer
        Dim row As Integer


        ' First pass only replaces value cells with combo-box cells; combos already flagged as
        ' added to the grid are skipped in both passes.
        For row = 0 To combo_rows.Count - 1
            C = combo_rows(row)
            If (C.ComboAlreadyAddedToGrid = False) Then
                dg_display.CellPresentation(C.grid_row, 1) = New DataGridViewComboBoxCell

            End If
        Next

        For row = 0 To combo_rows.Count - 1
            C = combo_rows(row)
            If (C.ComboAlreadyAddedToGrid = False) Then
                ' l carries the relay code for the relay-based lists and restarts at Relays.NONE
                ' for every combo row.
                l = Relays.NONE
                ' The bound is inclusive, so a combo with nof_combo_rows of 1 gets two entries, i
                ' = 0 and 1; in Case Else these become keys such as PP_Yes_No0 and PP_Yes_No1, the
                ' same keys the row builders use to show the current value.
                For i As Integer = 0 To C.nof_combo_rows
                    Select Case C.name
                        Case "RelayCode_"
                            ' Entry 0 is relay code 0; from i = 1 the codes step upward through
                            ' increase starting at Relays.TUN_FAN1.
                            If (i > 0) Then
                                If l = Relays.NONE Then
                                    l = Relays.TUN_FAN1
                                End If
                                dg_display.ComboCellList(C.grid_row, 1) = GetRelayLanguageString(increase(l))
                            Else
                                dg_display.ComboCellList(C.grid_row, 1) = GetRelayLanguageString(0)

                            End If


                        Case "FeedCycle"
                            ' Positions past the number of feed-cycle options add nothing, so this
                            ' list can be shorter than nof_combo_rows + 1.
                            If i < m_objSys_WaterAndFeed.NofFeedCycleOptions Then
                                dg_display.ComboCellList(C.grid_row, 1) = m_objSys_WaterAndFeed.FeedCycleOptions(i)
                            End If

                        ' Walks relay codes from Relays.NONE through increase; once l equals 1 it
                        ' is moved to Relays.LIGHT1, so the following entries continue from that
                        ' code.
                        Case "Sys_Light_Struct.Signal"
                            Dim txt As String = GetRelayLanguageString(increase(l))
                            dg_display.ComboCellList(C.grid_row, 1) = txt

                            If l = 1 Then
                                l = Relays.LIGHT1

                            End If

                        Case "PP_ActiveFeedBin"
                            ' Indexes the list built in InitializeTable, which has three or five
                            ' entries, so the combo's row count must fit within it.
                            dg_display.ComboCellList(C.grid_row, 1) = m_strListActiveFeeder(i)

                        Case "PP_Out_In"
                            dg_display.ComboCellList(C.grid_row, 1) = m_listStrInOutAtticText(i)


                        Case "Exh_Fan_Exist"
                            dg_display.ComboCellList(C.grid_row, 1) = m_objSys_Humidity.ListEnumFanCombo(i)

                        Case "Hum_Treatment_By"
                            ' Treatment lists map each position through ComboIntItem before
                            ' fetching its text, so the display position and the item number need
                            ' not match.
                            dg_display.ComboCellList(C.grid_row, 1) = m_objSys_Humidity.ComboListItem(m_objSys_Humidity.ComboIntItem(i))

                        Case "CO2_Treatment_By"
                            dg_display.ComboCellList(C.grid_row, 1) = m_objSys_CO2.ComboListItem(m_objSys_CO2.ComboIntItem(i))

                        Case "CO2_Treatment_By_New"
                            dg_display.ComboCellList(C.grid_row, 1) = m_objSys_CO2New.ComboListItem(m_objSys_CO2New.ComboIntItem(i))

                        Case Else
                            dg_display.ComboCellList(C.grid_row, 1) = Language(C.name & i)
                    End Select

                Next


            End If
        Next

        ' Header rows recorded by the builders are styled as headers from column 0.
        For i As Integer = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list(i), 0)
        Next

        For i As Integer = 0 To Decimal_rows.Count - 1
            ' Rows recorded as decimal show one decimal place, e.g. 2.46 displays as 2.5.
            dg_display.CellFormat(CInt(Decimal_rows(i)), 1) = "{0:0.0}"
        Next

        Return True

    End Function

#Region " Update Grid "

    ''' <summary>
    ''' The four counters are shared ByRef by every section builder, so each section starts where
    ''' the previous one ended and the call order fixes both the on-screen layout and the indices
    ''' stored in the header, combo and decimal lists.
    ''' </summary>
    Protected Overrides Sub UpdateDataGridPrecision(ByRef dg_table As datagridTable)

        Dim row As Integer = 0
        Dim combo_row_index As Integer = 0
        Dim header_row_index As Integer = 0
        Dim Decimal_row_index As Integer = 0


        UpdateTemperatueCurveSetInGrid(dg_table, row, combo_row_index, header_row_index, Decimal_row_index)

        UpdateVariableHeaterSetInGrid(dg_table, row, combo_row_index, header_row_index, Decimal_row_index)

        UpdateHumidityAndCO2ANdMinMaxLevelSetInGrid(dg_table, row, combo_row_index, header_row_index, Decimal_row_index)

        UpdatePressureSetInGrid(dg_table, row, combo_row_index, header_row_index, Decimal_row_index)

        UpdateVentLevelsSetInGrid(dg_table, row, combo_row_index, header_row_index, Decimal_row_index)


        UpdateCurtainSetInGrid(dg_table, row, combo_row_index, header_row_index, Decimal_row_index)


        UpdateCoolPadAndFoggersSetInGrid(dg_table, row, combo_row_index, header_row_index, Decimal_row_index)

        UpdateLightSetInGrid(dg_table, row, combo_row_index, header_row_index, Decimal_row_index)


        UpdateWaterAndFeedSetInGrid(dg_table, row, combo_row_index, header_row_index, Decimal_row_index)

        UpdateEmergencySetInGrid(dg_table, row, combo_row_index, header_row_index, Decimal_row_index)


        UpdateAlarmSetInGrid(dg_table, row, combo_row_index, header_row_index, Decimal_row_index)

        ' After the last section, row equals the number of rows written, which becomes the table's
        ' total row count.
        m_intTableTotalRows = row


    End Sub


    ''' <summary>
    ''' Appends the humidity and CO2 sections. Data rows hold the label in column 0, the value in
    ''' column 1, an identifying key in column 2 and their own row number in column 3; header rows
    ''' hold upper-cased text in column 0 and an empty column 1. row_num passes through increase
    ''' once per row, at that row's last cell or combo definition.
    ''' </summary>
    Protected Sub UpdateHumidityAndCO2ANdMinMaxLevelSetInGrid(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)

        With dg_table


            ' Humidity table version 4 or later uses the _New fields and a treatment-device combo;
            ' older versions use ventilation-compensation combos instead.
            If m_objSys_Humidity.Table_Version >= 4 Then


                dg_table.AddRow()
                header_rows_list.Insert(increase(header_row_index), row_num)
                .Item(row_num, 0) = Language("Sys_Param_Humidity_Header").ToString.ToUpper
                .Item(increase(row_num), 1) = ""
                dg_table.AddRow()

                .Item(row_num, 0) = Language("Sys_Humidity_struct.Humidity_Hyst")
                .Item(row_num, 1) = m_objSys_Humidity.HumidityHyst_New
                .Item(row_num, 2) = "Sys_Humidity_struct.Humidity_Hyst"
                .Item(row_num, 3) = increase(row_num)
                dg_table.AddRow()

                .Item(row_num, 0) = Language("Sys_Humidity_struct.Humidity_Below_heat")
                .Item(row_num, 1) = Language("PP_Yes_No" & m_objSys_Humidity.HumidityBelowheat_New)
                .Item(row_num, 2) = "Sys_Humidity_struct.Humidity_Below_heat"
                .Item(row_num, 3) = row_num

                Utilities.define_grid_cell_combo(increase(row_num), 1, "PP_Yes_No", combo_rows)


                dg_table.AddRow()

                .Item(row_num, 0) = Language("Sys_Humidity_Treatment")
                .Item(row_num, 1) = m_objSys_Humidity.strSelectedDevice
                .Item(row_num, 2) = "Sys_Humidity_Treatment"
                .Item(row_num, 3) = row_num

                ' The count is TotalComboItems - 1 because the inclusive loop in
                ' PrepareGridForDisplay adds one more entry, e.g. 3 items give i = 0 to 2.
                Utilities.define_grid_cell_combo(increase(row_num), m_objSys_Humidity.TotalComboItems - 1, "Hum_Treatment_By", combo_rows)

                ' CO2New version 5 or later adds the heater-treatment rows; below that the CO2
                ' section comes from the older Sys_CO2 object.
                If m_objSys_CO2New.Table_Version >= 5 Then
                    dg_table.AddRow()
                    header_rows_list.Insert(increase(header_row_index), row_num)
                    .Item(row_num, 0) = Language("Sys_Param_CO2_Header").ToString.ToUpper
                    .Item(increase(row_num), 1) = ""
                    dg_table.AddRow()

                    .Item(row_num, 0) = Language("Sys_CO2Level_Struct.CO2TreatmentBelowHeat")
                    .Item(row_num, 1) = Language("PP_Yes_No" & m_objSys_CO2New.HumidityBelowheat_New)
                    .Item(row_num, 2) = "Sys_CO2Level_Struct.CO2TreatmentBelowHeat"
                    .Item(row_num, 3) = row_num
                    Utilities.define_grid_cell_combo(increase(row_num), 1, "PP_Yes_No", combo_rows)
                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_CO2_Treatment")
                    .Item(row_num, 1) = m_objSys_CO2New.strSelectedDevice
                    .Item(row_num, 2) = "Sys_CO2_Treatment"
                    .Item(row_num, 3) = row_num
                    Utilities.define_grid_cell_combo(increase(row_num), m_objSys_CO2New.TotalComboItems - 1, "CO2_Treatment_By_New", combo_rows)

                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_Humidity_Treatment_By_Heaters")
                    .Item(row_num, 1) = Language("PP_Yes_No" & m_objSys_CO2New.HumidityTreatmentbyHeaters_New)
                    .Item(row_num, 2) = "m_objSys_CO2New.HumidityTreatmentbyHeaters_New"
                    .Item(row_num, 3) = row_num
                    Utilities.define_grid_cell_combo(increase(row_num), 1, "PP_Yes_No", combo_rows)


                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_Humidity_Treatment_Out_Temp")
                    ' The temperature value is converted by DiffToView and its row is added to
                    ' Decimal_rows, so it displays with one decimal place.
                    .Item(row_num, 1) = DiffToView(m_objSys_CO2New.OutsideTemptoTreatbyHeaters_New)
                    .Item(row_num, 2) = "m_objSys_CO2New.OutsideTemptoTreatbyHeaters_New"
                    Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                    .Item(row_num, 3) = increase(row_num)

                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_Diff_to_Stop_Treat_By_Heaters")
                    .Item(row_num, 1) = DiffToView(m_objSys_CO2New.DifftoStopTreatmentbyHeaters_New)
                    .Item(row_num, 2) = "m_objSys_CO2New.DifftoStopTreatmentbyHeaters_New"
                    Decimal_rows.Insert(increase(Decimal_row_index), row_num)
                    .Item(row_num, 3) = increase(row_num)

                Else

                    dg_table.AddRow()

                    header_rows_list.Insert(increase(header_row_index), row_num)
                    .Item(row_num, 0) = Language("Sys_Param_CO2_Header").ToString.ToUpper
                    .Item(increase(row_num), 1) = ""
                    dg_table.AddRow()

                    .Item(row_num, 0) = Language("Sys_CO2Level_Struct.CO2TreatmentBelowHeat")
                    .Item(row_num, 1) = Language("PP_Yes_No" & m_objSys_CO2.CO2Treatment)
                    .Item(row_num, 2) = "Sys_CO2Level_Struct.CO2TreatmentBelowHeat"
                    .Item(row_num, 3) = row_num

                    Utilities.define_grid_cell_combo(increase(row_num), 1, "PP_Yes_No", combo_rows)

                    dg_table.AddRow()
                    .Item(row_num, 0) = Language("Sys_CO2_Treatment")
                    .Item(row_num, 1) = m_objSys_CO2.strSelectedDevice
                    .Item(row_num, 2) = "Sys_CO2_Treatment"
                    .Item(row_num, 3) = row_num

                    Utilities.define_grid_cell_combo(increase(row_num), m_objSys_CO2.TotalComboItems - 1, "CO2_Treatment_By", combo_rows)

                End If

            Else

                ' Humidity version below 4: the older fields, with a fan-based compensation choice
                ' for both humidity and CO2.
                dg_table.AddRow()
                header_rows_list.Insert(increase(header_row_index), row_num)
                .Item(row_num, 0) = Language("Sys_Param_Humidity_Header").ToString.ToUpper
                .Item(increase(row_num), 1) = ""
                dg_table.AddRow()

                .Item(row_num, 0) = Language("Sys_Humidity_struct.Humidity_Hyst")
                .Item(row_num, 1) = m_objSys_Humidity.HumidityHyst
                .Item(row_num, 2) = "Sys_Humidity_struct.Humidity_Hyst"
                .Item(row_num, 3) = increase(row_num)
                dg_table.AddRow()

                .Item(row_num, 0) = Language("Sys_Humidity_struct.Humidity_Below_heat")
                .Item(row_num, 1) = Language("PP_Yes_No" & m_objSys_Humidity.HumidityBelowheat)
                .Item(row_num, 2) = "Sys_Humidity_struct.Humidity_Below_heat"
                .Item(row_num, 3) = row_num

                Utilities.define_grid_cell_combo(increase(row_num), 1, "PP_Yes_No", combo_rows)

                dg_table.AddRow()
                .Item(row_num, 0) = Language("Sys_Humidity_struct.Ventilation_Compensation")
                .Item(row_num, 1) = GetRelayLanguageString(CInt(m_objSys_Humidity.VentilationCompensation))
                .Item(row_num, 2) = "Sys_Humidity_struct.Ventilation_Compensation"
                .Item(row_num, 3) = row_num

                ' Fan combo count is TotalFan, giving TotalFan + 1 entries taken from
                ' ListEnumFanCombo.
                Utilities.define_grid_cell_combo(increase(row_num), CInt(m_objSys_Humidity.TotalFan), "Exh_Fan_Exist", combo_rows)

                dg_table.AddRow()
                header_rows_list.Insert(increase(header_row_index), row_num)
                .Item(row_num, 0) = Language("Sys_Param_CO2_Header").ToString.ToUpper
                .Item(increase(row_num), 1) = ""
                dg_table.AddRow()

                .Item(row_num, 0) = Language("Sys_CO2Level_Struct.CO2TreatmentBelowHeat")
                .Item(row_num, 1) = Language("PP_Yes_No" & m_objSys_CO2.CO2Treatment)
                .Item(row_num, 2) = "Sys_CO2Level_Struct.CO2TreatmentBelowHeat"
                .Item(row_num, 3) = row_num

                Utilities.define_grid_cell_combo(increase(row_num), 1, "PP_Yes_No", combo_rows)

                dg_table.AddRow()
                .Item(row_num, 0) = Language("Sys_CO2Level_Struct.Ventilation_Compensation")
                .Item(row_num, 1) = GetRelayLanguageString(CInt(m_objSys_CO2.VentilationCompensation))
                .Item(row_num, 2) = "Sys_CO2Level_Struct.Ventilation_Compensation"
                .Item(row_num, 3) = row_num

                ' The CO2 compensation combo uses the humidity object's fan count and the same
                ' Exh_Fan_Exist list.
                Utilities.define_grid_cell_combo(increase(row_num), CInt(m_objSys_Humidity.TotalFan), "Exh_Fan_Exist", combo_rows)

            End If

        End With

    End Sub

#End Region


End Class
