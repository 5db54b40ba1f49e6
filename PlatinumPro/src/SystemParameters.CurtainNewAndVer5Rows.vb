' Fills the curtain, attic and zone inlet sections of the system parameters grid, with one builder
' for the NEW vent-and-curtain table and one for the Ver5 table. Each builder appends rows to the
' passed datagridTable in a fixed order: a curtain header, two Inlet2 rows, the calibration rows
' from UpdateCurtainCalibrationSetInGrid, an attic header with five attic rows, and, for the two
' Gruper controller types, the zone inlet rows. The ByRef counters row_num, header_row_index and
' Decimal_row_index are handed along to every nested builder so that numbering carries on across
' sections. Header and decimal row numbers are also recorded in the shared lists header_rows_list
' and Decimal_rows. In each data row, column 0 holds the localized label, column 1 the displayed
' value, column 2 the untranslated key and column 3 a row number.
Imports DalnoMex
Imports POSIBindings
Imports DevicesGroupsManager
Imports System.Math

Partial Public Class SystemParameters
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Reads every value from m_objSys_VentAndCurtainLevelsNew, and the caller's counters are
    ''' updated in place for whatever section comes next.
    ''' </summary>
    Protected Overridable Sub UpdateCurtainNEWSetInGrid(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table
            'header
            .AddRow()
            ' The header's row number goes into header_rows_list at the slot given by
            ' header_row_index, and the same call moves that slot along, so later headers are
            ' inserted after this one.
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(row_num, 0) = Language("Sys_Param_Curtains_Header")
            ' A header row has only a label and an empty value cell, and it advances row_num
            ' through increase as each data row does.
            .Item(increase(row_num), 1) = ""

            .AddRow()
            .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Inlet2_Day")
            .Item(row_num, 1) = m_objSys_VentAndCurtainLevelsNew.Inlet2Day
            .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Inlet2_Day"
            ' Each data row ends by writing column 3 through increase(row_num); the following
            ' AddRow block relies on that call to address its own row, so it must stay the last
            ' write of the block.
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Inlet2_Level")
            .Item(row_num, 1) = m_objSys_VentAndCurtainLevelsNew.Inlet2Level
            .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Inlet2_Level"
            .Item(row_num, 3) = increase(row_num)

            'move to curntain
            UpdateCurtainCalibrationSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

            .AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            ' Unlike the curtain header, the attic header text is shown in upper case.
            .Item(row_num, 0) = Language("Sys_Param_Attic_Header").ToString.ToUpper
            .Item(increase(row_num), 1) = ""

            .AddRow()
            .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.AtticMinTemp")
            .Item(row_num, 1) = TempToView(m_objSys_VentAndCurtainLevelsNew.AtticMinTemp, False)
            .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.AtticMinTemp"
            ' Temperature rows are listed in Decimal_rows because TempToView gives them a display
            ' value, unlike the plain level rows.
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Attic_To_Level")
            .Item(row_num, 1) = m_objSys_VentAndCurtainLevelsNew.AtticToLevel
            .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Level"
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Attic_From_Time")
            ' The attic start and end times are stored as numbers and shown as time text through
            ' FromNumToTime.
            .Item(row_num, 1) = FromNumToTime(m_objSys_VentAndCurtainLevelsNew.AtticFromTime)
            .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_From_Time"
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Attic_To_Time")
            .Item(row_num, 1) = FromNumToTime(m_objSys_VentAndCurtainLevelsNew.AtticToTime)
            .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Time"
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.MaxTempForAttic")
            .Item(row_num, 1) = TempToView(m_objSys_VentAndCurtainLevelsNew.AtticMaxTemp, False)
            .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.MaxTempForAttic"
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3) = increase(row_num)

            ' The zone inlet section is added only for the Gruper digital and analogue controller
            ' types; for any other type the grid ends with the attic rows.
            If m_enumPlatinumType = ControllerType.Gruper_Digital Or m_enumPlatinumType = ControllerType.Gruper_Analgoue Then

                UpdateZoneInletSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

            End If
        End With
    End Sub

    ''' <summary>
    ''' Builds the same rows as the NEW builder but reads them from
    ''' m_objSys_VentAndCurtainLevelsTableVer5, and picks the header text by memory version.
    ''' </summary>
    Protected Overridable Sub UpdateCurtainSetInGridVer5(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)


        With dg_table

            'header
            .AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            ' Memory versions 0 to 21 keep the older header key. For example, version 21 shows
            ' Sys_Param_Curtains_Header, while 22, or any negative version, shows
            ' Sys_Param_Curtains_Header_New.
            If m_intMemoryVersion >= 0 AndAlso m_intMemoryVersion <= 21 Then
                .Item(row_num, 0) = Language("Sys_Param_Curtains_Header")
            Else
                .Item(row_num, 0) = Language("Sys_Param_Curtains_Header_New")
            End If

            .Item(increase(row_num), 1) = ""

            .AddRow()
            .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Inlet2_Day")
            .Item(row_num, 1) = m_objSys_VentAndCurtainLevelsTableVer5.Inlet2Day
            .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Inlet2_Day"
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Inlet2_Level")
            .Item(row_num, 1) = m_objSys_VentAndCurtainLevelsTableVer5.Inlet2Level
            .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Inlet2_Level"
            .Item(row_num, 3) = increase(row_num)

            'move to curntain
            UpdateCurtainCalibrationSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

            .AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(row_num, 0) = Language("Sys_Param_Attic_Header").ToString.ToUpper
            .Item(increase(row_num), 1) = ""

            .AddRow()
            .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.AtticMinTemp")
            .Item(row_num, 1) = TempToView(m_objSys_VentAndCurtainLevelsTableVer5.AtticMinTemp, False)
            .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.AtticMinTemp"
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Attic_To_Level")
            .Item(row_num, 1) = m_objSys_VentAndCurtainLevelsTableVer5.AtticToLevel
            .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Level"
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Attic_From_Time")
            .Item(row_num, 1) = FromNumToTime(m_objSys_VentAndCurtainLevelsTableVer5.AtticFromTime)
            .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_From_Time"
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.Attic_To_Time")
            .Item(row_num, 1) = FromNumToTime(m_objSys_VentAndCurtainLevelsTableVer5.AtticToTime)
            .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.Attic_To_Time"
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("Sys_CurtainsSetup_Struct.MaxTempForAttic")
            .Item(row_num, 1) = TempToView(m_objSys_VentAndCurtainLevelsTableVer5.AtticMaxTemp, False)
            .Item(row_num, 2) = "Sys_CurtainsSetup_Struct.MaxTempForAttic"
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3) = increase(row_num)

            ' Runs under the same Gruper check as the NEW builder, so both table layouts end their
            ' sections the same way.
            If m_enumPlatinumType = ControllerType.Gruper_Digital Or m_enumPlatinumType = ControllerType.Gruper_Analgoue Then

                UpdateZoneInletSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

            End If

        End With
    End Sub

    ''' <summary>
    ''' Adds a zone inlet header and five rows taken from the Ver5 table's m_structZoneInletSet,
    ''' whichever builder calls it.
    ''' </summary>
    Protected Overridable Sub UpdateZoneInletSetInGrid(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)


        ' IsByPosition is cast to ZoneInletOperationMode so that it can index the list of display
        ' strings for the combo cell.
        Dim objZoneInletSet As ZoneInletOperationMode = CType(m_objSys_VentAndCurtainLevelsTableVer5.m_structZoneInletSet.IsByPosition, ZoneInletOperationMode)

        With dg_table
            .AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(row_num, 0) = Language("ZoneInlet").ToString.ToUpper
            .Item(increase(row_num), 1) = ""

            .AddRow()
            .Item(row_num, 0) = Language("m_structZoneInletSet.IsByPosition")
            ' Shows the text for the mode rather than its raw number, so the combo can match the
            ' cell to one of its entries.
            .Item(row_num, 1) = m_strListZoneInletOperationMode(objZoneInletSet)
            .Item(row_num, 2) = "m_structZoneInletSet.IsByPosition"
            ' Column 3 stores row_num unchanged here, because the advancing increase call is moved
            ' into define_grid_cell_combo below so that the combo is defined on this same row.
            .Item(row_num, 3) = row_num
            ' Makes column 1 of this row a combo of ZoneInletOperationMode entries registered in
            ' combo_rows; the combo_row_index counter is not touched in this method.
            define_grid_cell_combo(increase(row_num), 1, "ZoneInletOperationMode", combo_rows, Nothing, Nothing)

            .AddRow()
            .Item(row_num, 0) = Language("m_structZoneInletSet.Compensation")
            .Item(row_num, 1) = m_objSys_VentAndCurtainLevelsTableVer5.m_structZoneInletSet.Compensation
            .Item(row_num, 2) = "m_structZoneInletSet.Compensation"
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("m_structZoneInletSet.CompensationDelay")
            .Item(row_num, 1) = m_objSys_VentAndCurtainLevelsTableVer5.m_structZoneInletSet.CompensationDelay
            .Item(row_num, 2) = "m_structZoneInletSet.CompensationDelay"
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .Item(row_num, 0) = Language("m_structZoneInletSet.maxCompnsationOpening")
            .Item(row_num, 1) = m_objSys_VentAndCurtainLevelsTableVer5.m_structZoneInletSet.MaxCompnsationOpening
            .Item(row_num, 2) = "m_structZoneInletSet.maxCompnsationOpening"
            .Item(row_num, 3) = increase(row_num)

            .AddRow()
            .item(row_num, 0) = Language("m_structZoneInletSet.Hysteresis")
            ' Hysteresis goes through DiffToView rather than TempToView, and its row is listed in
            ' Decimal_rows like the temperature rows.
            .item(row_num, 1) = DiffToView(m_objSys_VentAndCurtainLevelsTableVer5.m_structZoneInletSet.Hysteresis)
            .Item(row_num, 2) = "m_structZoneInletSet.Hysteresis"
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3) = increase(row_num)

        End With
    End Sub

End Class
