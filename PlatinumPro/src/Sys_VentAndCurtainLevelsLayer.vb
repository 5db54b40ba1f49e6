' Shows the vent and curtain levels table with an added zone inlet section, and writes edited zone
' inlet values back into m_structZoneInletSet. ConvertDataPrecision builds the grid: curtain rows
' first, then zone inlet rows, with the row, combo, header and decimal counters passed by
' reference through both builders. UpdateTunnelCurtainsStruct reads values back, doing the base
' curtain fields before the zone inlet fields. Rows are located by the field-name key stored in
' column 2. The memory-version range 1 to 10 is tested in both the builder and the reader, so
' numStepsToCalib is shown and saved only for those versions.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class Sys_VentAndCurtainLevelsLayer

    Inherits Sys_VentAndCurtainLevels

    ''' <summary>The zone inlet mode of the last read zone inlet set points.</summary>
    Protected m_enumZoneInletOpMode As ZoneInletOperationMode

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Set after the base call, so this tunnel curtain step key is the one in place when
        ' initialization returns.
        m_strCurtainsTunnelStepDisplayString = "Sys_CurtainsSetup_Struct.TunnelCurtain_Step"

    End Sub

    Protected Overrides Sub ConvertDataPrecision(ByRef dg_table As datagridTable)
        Dim lRow As Integer = 0
        Dim lCombo_row_index As Integer = 0
        Dim lHeader_row_index As Integer = 0
        Dim lDecimal_row_index As Integer = 0

        ' The counters are passed ByRef, so the zone inlet rows continue from where the curtain
        ' rows stop instead of overwriting them.
        UpdateCurtainSetInGrid(dg_table, lRow, lCombo_row_index, lHeader_row_index, lDecimal_row_index)
        UpdateZoneInletSetInGrid(dg_table, lRow, lCombo_row_index, lHeader_row_index, lDecimal_row_index)

        ' After both builders, lRow holds the number of rows written, which is stored as the
        ' table's row total.
        m_intTableTotalRows = lRow
        MyBase.UpdateHelpArray(dg_table)

    End Sub

    Private Sub UpdateZoneInletSetInGrid(ByRef dg_table As datagridTable, ByRef row_num As Integer,
                                          ByRef combo_row_index As Integer,
                                          ByRef header_row_index As Integer,
                                          ByRef Decimal_row_index As Integer)
        ' The stored byte is cast to the enum and then used as the index into the list of mode
        ' names shown in column 1.
        Dim lInletOperationMode As ZoneInletOperationMode = CType(m_structZoneInletSet.IsByPosition, ZoneInletOperationMode)

        With dg_table
            .AddRow()
            ' The header row's index is recorded in header_rows_list, and its value column is left
            ' empty.
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(row_num, 0) = (Language("ZoneInlet")).ToString.ToUpper
            .Item(increase(row_num), 1) = ""

            .AddRow()
            .Item(row_num, 0) = Language("m_structZoneInletSet.IsByPosition")
            .Item(row_num, 1) = m_strListZoneInletOperationMode(lInletOperationMode)
            ' Column 2 holds the key that GetValueFromGridByName and GetRowNumFromGridByName use
            ' when reading back. Column 3 holds the row position.
            .Item(row_num, 2) = "m_structZoneInletSet.IsByPosition"
            .Item(row_num, 3) = row_num
            ' Turns this row's value cell into a ZoneInletOperationMode combo and registers it in
            ' combo_rows.
            define_grid_cell_combo(increase(row_num), 1, "ZoneInletOperationMode", combo_rows)

            .AddRow()
            .Item(row_num, 0) = Language("m_structZoneInletSet.Compensation")
            .Item(row_num, 1) = m_structZoneInletSet.Compensation
            .Item(row_num, 2) = "m_structZoneInletSet.Compensation"
            .Item(row_num, 3) = increase(row_num)
            .AddRow()
            .Item(row_num, 0) = Language("m_structZoneInletSet.CompensationDelay")
            .Item(row_num, 1) = m_structZoneInletSet.CompensationDelay
            .Item(row_num, 2) = "m_structZoneInletSet.CompensationDelay"
            .Item(row_num, 3) = increase(row_num)
            .AddRow()
            .Item(row_num, 0) = Language("m_structZoneInletSet.maxCompnsationOpening")
            .Item(row_num, 1) = m_structZoneInletSet.maxCompnsationOpening
            .Item(row_num, 2) = "m_structZoneInletSet.maxCompnsationOpening"
            .Item(row_num, 3) = increase(row_num)
            .AddRow()
            .Item(row_num, 0) = Language("m_structZoneInletSet.Hysteresis")
            ' Hysteresis is shown through DiffToView, and its row is listed in Decimal_rows.
            ' UpdateZoneInletStruct reverses this with DiffToTransmit.
            .Item(row_num, 1) = DiffToView(m_structZoneInletSet.Hysteresis)
            .Item(row_num, 2) = "m_structZoneInletSet.Hysteresis"
            Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3) = increase(row_num)

            ' The calibration steps row exists only for memory versions 1 through 10. The reader
            ' checks the same range, so the row is never looked up when it is absent.
            Select Case m_intMemoryVersion
                Case 1 To 10
                    .AddRow()
                    .Item(row_num, 0) = Language("m_structZoneInletSet.numStepsToCalib")
                    .Item(row_num, 1) = m_structZoneInletSet.numStepsToCalib
                    .Item(row_num, 2) = "m_structZoneInletSet.numStepsToCalib"
                    .Item(row_num, 3) = increase(row_num)
            End Select
        End With
    End Sub

    Protected Overrides Sub UpdateTunnelCurtainsStruct(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        ' The base curtain fields are read first, then the zone inlet fields.
        MyBase.UpdateTunnelCurtainsStruct(dg_table, dg_display)

        UpdateZoneInletStruct(dg_table, dg_display)

    End Sub

    Private Sub UpdateZoneInletStruct(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)

        m_structZoneInletSet.Compensation = CType(GetValueFromGridByName(dg_table, "m_structZoneInletSet.Compensation"), Byte)
        m_structZoneInletSet.CompensationDelay = CType(GetValueFromGridByName(dg_table, "m_structZoneInletSet.CompensationDelay"), Byte)
        m_structZoneInletSet.Hysteresis = DiffToTransmit(CType(GetValueFromGridByName(dg_table, "m_structZoneInletSet.Hysteresis"), Single))
        m_structZoneInletSet.maxCompnsationOpening = CType(GetValueFromGridByName(dg_table, "m_structZoneInletSet.maxCompnsationOpening"), Byte)
        ' The mode is taken from column 1 of dg_display at the row found by its key. All the other
        ' fields come from dg_table.
        m_structZoneInletSet.IsByPosition = CType(dg_display(CInt(GetRowNumFromGridByName(dg_table, "m_structZoneInletSet.IsByPosition")), 1), Byte)


        Select Case m_intMemoryVersion
            Case 1 To 10
                m_structZoneInletSet.numStepsToCalib = CType(GetValueFromGridByName(dg_table, "m_structZoneInletSet.numStepsToCalib"), Byte)

        End Select

        ' Caches the mode as an enum in m_enumZoneInletOpMode, so it matches the set points just
        ' read.
        m_enumZoneInletOpMode = CType(m_structZoneInletSet.IsByPosition, ZoneInletOperationMode)

    End Sub

End Class
