' Fills the SystemParameters settings grid and prepares it for display.
' ConvertDataFromStructureToDataTable chooses one of four layout builders from the memory version,
' the vent mode and the controller type code, and then builds the help array. Each builder runs
' section methods in a fixed order. All of them share a row counter and three index counters, and
' the final row count becomes m_intTableTotalRows. PrepareGridForDisplay then uses the row lists
' (combo_rows, header_rows_list and Decimal_rows) to turn value cells into combo boxes, mark
' header rows, set number formats and lock a block of rows.
Imports DalnoMex
Imports DalnoMex.clsLanguage
Imports PlatinumPro.PlatinumProTable

Partial Public Class SystemParameters
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Grid row indexes of section header rows; PrepareGridForDisplay passes each one to
    ''' SetRowAsHeader with column 0.
    ''' </summary>
    Protected header_rows_list As New List(Of Integer)
    ''' <summary>
    ''' Entries are read back as combo_def, so each one must convert to combo_def; each gives a grid
    ''' row, a list name and an option count for one combo cell.
    ''' </summary>
    Protected combo_rows As New List(Of Object)
    ''' <summary>
    ''' Row indexes, converted with CInt, whose value cells get a one or two decimal number format.
    ''' </summary>
    Protected Decimal_rows As New List(Of Object)
    ''' <summary>
    ''' First row of the block made read-only in PrepareGridForDisplay; SetRowsAndColsNum resets it
    ''' to 0.
    ''' </summary>
    Protected StartRowToLockCell As Short



    ''' <summary>
    ''' Runs after the table is filled. The value column is centred and the variable column is
    ''' read-only. Combo cells are created first and filled second, then header rows, decimal
    ''' formats and the locked rows are applied. The only return in the method gives True.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim objCell As combo_def
        Dim combo_list As New List(Of combo_def)
        Dim i, j As Integer

        dg_display.ColumnAlignment(COL_VARIABLE) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(COL_VALUE) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(COL_VARIABLE).ReadOnly = True

        'call this function after changing  dg.Columns(dg.Columns.Count - 1) to combobox
        For i = 0 To combo_rows.Count - 1
            objCell = combo_rows(i)
            ' First pass: every combo row not yet added gets a new DataGridViewComboBoxCell in the
            ' value column, so the second pass has a combo cell to add options to.
            If Not objCell.ComboAlreadyAddedToGrid Then
                dg_display.CellPresentation(objCell.grid_row, COL_VALUE) = New DataGridViewComboBoxCell
            End If
        Next

        ' Second pass: the list name chooses which option source fills the combo, and j indexes
        ' into that source.
        For i = 0 To combo_rows.Count - 1
            objCell = combo_rows(i)
            ' An exception while filling one row skips that row's remaining options without any
            ' report, and the loop goes on with the next combo row.
            Try
                If objCell.ComboAlreadyAddedToGrid = False Then
                    ' The bound is inclusive. With nof_combo_rows = 2, options 0, 1 and 2 are
                    ' added, so each source needs at least nof_combo_rows + 1 entries.
                    For j = 0 To objCell.nof_combo_rows
                        If objCell.name = "Tunnel" Then
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_strListTunnel(j)
                        ElseIf objCell.name = "VentLevel" Then
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_strVentLevel(j)

                        ElseIf objCell.name = "PressureTunnel" Then
                            ' Keyed collections are read by position: the j-th key is taken and
                            ' its value becomes the option text.
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_listTunnelFan(m_listTunnelFan.Keys(j))

                        ElseIf objCell.name = "Attic_Stop_Fan" Then
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_strListAttic_Stop_Fan(j)

                        ElseIf objCell.name = "Attic_Stop_Fan_New" Then
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_listFans(m_listFans.Keys(j))

                        ElseIf objCell.name = "FeedCycle" Then
                            ' Only the first NofFeedCycleOptions indexes are added, so a larger
                            ' nof_combo_rows does not index past the feed cycle options.
                            If j < m_objSys_WaterAndFeed.NofFeedCycleOptions Then
                                dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_objSys_WaterAndFeed(j)
                            End If
                        ElseIf objCell.name = "Sys_Light_Struct.Signal" Then
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_strListLight(j)
                        ElseIf objCell.name = "PP_ActiveFeedBin" Then
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_strListActiveFeeder(j)
                        ElseIf objCell.name = "PP_Min_Vent_Press" Then
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_strListVentPress(j)
                        ElseIf objCell.name = "PP_VarHeatMode" Then
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_strListVarHeatMode(j)
                        ElseIf objCell.name = "PP_FloorHeatMode" Then
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_strListFloorHeat(j)
                        ElseIf objCell.name = "Quantity" Then
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_strListQuantity(j)
                        ElseIf objCell.name = "QuantityVer25" Then
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_strListQuantityVer25(j)
                        ElseIf objCell.name = "PowerUpCalib" Then
                            ' PowerUpCalib shares the Quantity option list instead of having a
                            ' list of its own.
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_strListQuantity(j)
                        ElseIf objCell.name = "PP_Out_In" Then
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_listStrInOutAtticText(j)

                        ElseIf objCell.name = "ZoneInletOperationMode" Then
                            ' Only this branch marks its row as added. On j = 0 the value cell is
                            ' replaced once more and comboAddedToGrid is called, so later options
                            ' for this row go into that same new cell.
                            If Not combo_rows(i).ComboAlreadyAddedToGrid Then
                                dg_display.CellPresentation(objCell.grid_row, COL_VALUE) = New DataGridViewComboBoxCell
                                combo_rows(i).comboAddedToGrid()
                            End If
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_strListZoneInletOperationMode(j)
                        ElseIf objCell.name = "Humidity_StrComboList" Then
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_objSys_Humidity.StrComboList(j)

                        ElseIf objCell.name = "CO2_StrComboList" Then
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_objSys_CO2.StrComboList(j)
                        ElseIf objCell.name = "Ammonia_StrComboList" Then
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_objSys_Ammonia_Pre.StrComboList(j)

                        ElseIf objCell.name = "EnableNatural" Then
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_strList_SysNaturalProgram(j)
                        ElseIf objCell.name = "EnableRotation" Then
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_strList_SysEnableRotation(j)
                        ElseIf objCell.name = "TunnelAsNatural" Then
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_strList_SysTunnelAsNatural(j)
                        ElseIf objCell.name = "PP_Stop_Run" Then
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_strList_SysStop_Run(j)
                        ElseIf objCell.name = "HumTreatmentSTD" Then
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_strList_SysHumTreatmentSTD(j)
                        ElseIf objCell.name = "TempChoice" Then
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_strListTempChoice(j)
                        ElseIf objCell.name = "STDStir" Then
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_strListSTDStir(j)
                        ElseIf objCell.name = "m_listWOD" Then
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = m_listWOD(m_listWOD.Keys(j))


                        Else
                            ' Any name not listed is treated as a language key prefix with the
                            ' index appended. For example, name "Mode" with j = 1 looks up
                            ' Language("Mode1").
                            dg_display.ComboCellList(objCell.grid_row, COL_VALUE) = Language(objCell.name & j)

                        End If
                    Next
                End If
            Catch ex As Exception

            End Try

        Next
        ' Marks every recorded header row as a header, passing 0 as the second argument.
        For i = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list.Item(i), 0)
        Next

        ' Rows are matched by their translated label text, so the comparison follows the current
        ' language. Two labels get two decimals (2.5 shows as "2.50") and every other row gets one
        ' ("2.5").
        For i = 0 To Decimal_rows.Count - 1
            If dg_display.Item(CInt(Decimal_rows(i)), COL_VARIABLE) = Language("MinMaxLevelByWeightSetPointAirChange") Then
                dg_display.CellFormat(CInt(Decimal_rows(i)), COL_VALUE) = "{0:0.00}"
            ElseIf dg_display.Item(CInt(Decimal_rows(i)), COL_VARIABLE) = Language("m_structSysWaterOnDemand.FlushPressure") Then
                dg_display.CellFormat(CInt(Decimal_rows(i)), COL_VALUE) = "{0:0.00}"
            Else
                dg_display.CellFormat(CInt(Decimal_rows(i)), COL_VALUE) = "{0:0.0}"
            End If
        Next
        ' Both ends are included. With StartRowToLockCell = 0 and m_intNumberOfSilos = 3, rows 0
        ' through 3 become read-only, which is silos + 1 rows.
        For i = StartRowToLockCell To StartRowToLockCell + m_intNumberOfSilos
            dg_display.TheDataGrid.Rows.Item(i).ReadOnly = True
        Next
        Return True
    End Function
    ''' <summary>
    ''' Resets the lock start row and sets the table to five columns, of which the first two are
    ''' displayed.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        StartRowToLockCell = 0
        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' Memory versions 0 to 7 ignore the controller type and choose only by vent mode:
        ' precision layout or standard layout.
        Select Case m_intMemoryVersion
            Case 0 To 7
                If VentMode = DalnoMex.VentMode.PRECISION Then
                    UpdateDataGridPrecision(dg_table)
                Else
                    UpdateDataGridVerStandard(dg_table)
                End If
            Case Else
                ' For later versions, type codes 1106 and 1117 always use the pigs layout,
                ' whatever the vent mode.
                Select Case m_enumPlatinumType
                    Case CType(1106, ControllerType), CType(1117, ControllerType)
                        UpdateDataGridPigs(dg_table)
                    Case Else
                        If VentMode = DalnoMex.VentMode.PRECISION Then
                            ' In precision mode, codes 1116 and 1102 use the breeder layout and
                            ' every other code uses the plain precision layout. Outside precision
                            ' mode the standard layout is used.
                            If m_enumPlatinumType = CType(1116, ControllerType) Or m_enumPlatinumType = CType(1102, ControllerType) Then
                                UpdateDataGridPrecisionBreeder(dg_table)
                            Else
                                UpdateDataGridPrecision(dg_table)
                            End If
                        Else
                            UpdateDataGridVerStandard(dg_table)
                        End If
                End Select
        End Select

        ' The help array is built after whichever layout ran, so it sees the finished table.
        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' Builds the precision layout by calling section methods in row order. The four counters start
    ''' at zero and the same variables are passed to every section.
    ''' </summary>
    Protected Overridable Sub UpdateDataGridPrecision(ByRef dg_table As datagridTable)
        Dim row_num, combo_row_index, header_row_index, Decimal_row_index As Integer
        row_num = 0
        combo_row_index = 0
        header_row_index = 0
        Decimal_row_index = 0

        UpdateTemperatueCurveSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        UpdateVariableHeaterSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        UpdateHumidityAndCO2SetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        ' The ammonia section appears only from memory version 18 on.
        If m_intMemoryVersion >= 18 Then
            UpdateAmmoniaSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End If

        UpdatePressureSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

        ' At most one level section is added: by-weight or min/max, depending on the program
        ' setup. Any other LevelControl value adds neither.
        If m_objProgramSetup.LevelControl = DalnoMex.LevelControl.VentLeveByWeight Then
            UpdateVentLevelsByWeghtSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        ElseIf m_objProgramSetup.LevelControl = DalnoMex.LevelControl.MinMaxLEVEL Then
            UpdateMinMaxLevelSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End If

        UpdateVentLevelsSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

        ' Cases are tested in order, so version 17 goes to the NEW curtain section and 17 To 23 in
        ' effect covers 18 to 23. Case Else covers version 0 and versions above 23, so version 0
        ' and version 30 both use Ver7.
        Select Case m_intMemoryVersion
            Case 1 To 16
                UpdateCurtainSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
            Case 17
                UpdateCurtainNEWSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
            Case 17 To 23
                UpdateCurtainSetInGridVer5(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
            Case Else
                UpdateCurtainSetInGridVer7(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End Select

        UpdateCoolPadAndFoggersSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        ' Version 6 is the only version that leaves out the light section.
        If Not m_intMemoryVersion = 6 Then
            UpdateLightSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End If

        UpdateWaterAndFeedSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

        ' The seven listed type codes have an empty case, so they get no emergency section; every
        ' other code gets one.
        Select Case m_enumPlatinumType
            Case CType(1103, ControllerType), CType(1104, ControllerType), CType(1111, ControllerType), CType(1113, ControllerType), CType(1115, ControllerType), CType(1116, ControllerType), CType(1119, ControllerType)
            Case Else
                UpdateEmergencySetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End Select

        ' The natural program needs version 6 or version 8 and above, and type code 1103 never
        ' gets it. For example, version 7 skips it.
        If m_intMemoryVersion = 6 Or m_intMemoryVersion >= 8 Then
            If Not PlatinumType = CType(1103, ControllerType) Then
                UpdateNaturalProgram(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
            End If
        End If
        ' Water on demand starts at version 11, again except for type code 1103.
        If m_intMemoryVersion >= 11 Then
            If Not PlatinumType = CType(1103, ControllerType) Then
                UpdateWaterOnDemand(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
            End If
        End If

        UpdateAlarmSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        ' The row count reached after the alarm section becomes the table's total row count.
        m_intTableTotalRows = row_num


    End Sub


    ''' <summary>
    ''' Pigs layout, with its own temperature, floor heater, pressure, curtain and water/feed
    ''' sections. It has no level control section and no light section.
    ''' </summary>
    Protected Overridable Sub UpdateDataGridPigs(ByRef dg_table As datagridTable)
        Dim row_num, combo_row_index, header_row_index, Decimal_row_index As Integer
        row_num = 0
        combo_row_index = 0
        header_row_index = 0
        Decimal_row_index = 0

        UpdateTemperatueCurveSetInGridForPigs(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        UpdateVariableHeaterSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        UpdateFloorHeaterSetInGridForPigs(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        UpdateHumidityAndCO2SetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        If m_intMemoryVersion >= 18 Then
            UpdateAmmoniaSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End If

        UpdatePressureSetInGridForPigs(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

        UpdateVentLevelsSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

        ' Versions 1 to 16 use the pigs curtain section and 17 uses NEW. Every other version,
        ' including 0 and those above 23, uses Ver5.
        Select Case m_intMemoryVersion
            Case 1 To 16
                UpdateCurtainSetInGridForPigs(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
            Case 17
                UpdateCurtainNEWSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
            Case Else
                UpdateCurtainSetInGridVer5(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End Select

        UpdateCoolPadAndFoggersSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        UpdateWaterAndFeedSetInGridForPigs(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)


        ' Codes 1117 and 1120 have empty cases and skip the emergency section.
        Select Case m_enumPlatinumType
            Case CType(1117, ControllerType)
            Case CType(1120, ControllerType)
            Case Else
                UpdateEmergencySetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End Select

        ' The natural program is added for every type code except 1103, with no memory version
        ' check here.
        If Not PlatinumType = CType(1103, ControllerType) Then
            UpdateNaturalProgram(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End If

        UpdateAlarmSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        m_intTableTotalRows = row_num

    End Sub

    ''' <summary>
    ''' Standard layout, built mostly from the ForSTD section methods in a fixed order.
    ''' </summary>
    Protected Overridable Sub UpdateDataGridVerStandard(ByRef dg_table As datagridTable)

        Dim row_num, combo_row_index, header_row_index, Decimal_row_index As Integer
        row_num = 0
        combo_row_index = 0
        header_row_index = 0
        Decimal_row_index = 0

        UpdateTemperatueCurveSetInGridForSTD(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        ' Humidity is added from version 11 on. CO2 and ammonia are added together from version 18
        ' on.
        If m_intMemoryVersion >= 11 Then
            UpdateHumSetInGridForSTD(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End If
        If m_intMemoryVersion >= 18 Then
            UpdateCo2SetInGridForSTD(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
            UpdateAmmoniaSetInGridForSTD(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End If
        UpdatePressureSetInGridForSTD(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        UpdateTempTimerSetInGridForSTD(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

        ' The old stir fan section covers versions 1 to 23. Version 0 and versions above 23 use
        ' the new one.
        Select Case m_intMemoryVersion
            Case 1 To 23
                UpdateStirFanSetInGridForSTD(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
            Case Else
                UpdateStirFanSetInGridForSTDNew(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End Select

        UpdateRadiantHeaterSetInGridForSTD(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

        UpdateCoolPadSetInGridForSTD(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        If m_intMemoryVersion >= 11 Then
            UpdateCurtainCalibrationSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End If
        ' Four curtain variants. For example, version 20 uses NewSTD, version 17 uses the shared
        ' UpdateCurtainSetInGrid, and version 0 falls to NewSTDNew.
        Select Case m_intMemoryVersion
            Case 1 To 16
                UpdateCurtainAtticSetInGridForSTD(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
            Case 17
                UpdateCurtainSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
            Case 18 To 23
                UpdateCurtainSetInGridNewSTD(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
            Case Else
                UpdateCurtainSetInGridNewSTDNew(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End Select

        UpdateLightSetInGridForSTD(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        ' Type codes 1109 and 1113 get the breeder water/feed section only from version 17 on; the
        ' Ver23 form is used from 23 on, followed by feed inventory. All other cases use the
        ' standard water/feed section.
        If m_intMemoryVersion >= 17 Then
            Select Case m_enumPlatinumType
                Case CType(1109, ControllerType), CType(1113, ControllerType)
                    If m_intMemoryVersion >= 23 Then
                        UpdateWaterAndFeedBreederMemVer23SetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
                    Else
                        UpdateWaterAndFeedBreederSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
                    End If
                    UpdateFeedInventorySetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
                Case Else
                    UpdateWaterAndFeedSetInGridForSTD(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
            End Select
        Else
            UpdateWaterAndFeedSetInGridForSTD(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End If

        ' Uses the same seven-code exclusion list for the emergency section as the precision
        ' layout.
        Select Case m_enumPlatinumType
            Case CType(1103, ControllerType), CType(1104, ControllerType), CType(1111, ControllerType), CType(1113, ControllerType), CType(1115, ControllerType), CType(1116, ControllerType), CType(1119, ControllerType)
            Case Else
                UpdateEmergencySetInGridForSTD(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End Select

        UpdateFoggersSetInGridForSTD(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        UpdateVSpeedSetInGridForSTD(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        If m_intMemoryVersion >= 11 Then
            If Not PlatinumType = CType(1103, ControllerType) Then
                UpdateWaterOnDemand(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
            End If
        End If
        UpdateAlarmSetInGridForSTD(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        m_intTableTotalRows = row_num

    End Sub

    ''' <summary>
    ''' Breeder precision layout. It follows the precision order, but it uses breeder water/feed
    ''' sections, adds feed inventory and leaves out the emergency section.
    ''' </summary>
    Protected Overridable Sub UpdateDataGridPrecisionBreeder(ByRef dg_table As datagridTable)
        Dim row_num, combo_row_index, header_row_index, Decimal_row_index As Integer
        row_num = 0
        combo_row_index = 0
        header_row_index = 0
        Decimal_row_index = 0

        UpdateTemperatueCurveSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        UpdateVariableHeaterSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        UpdateHumidityAndCO2SetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        If m_intMemoryVersion >= 18 Then
            UpdateAmmoniaSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End If
        UpdatePressureSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

        If m_objProgramSetup.LevelControl = DalnoMex.LevelControl.VentLeveByWeight Then
            UpdateVentLevelsByWeghtSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        ElseIf m_objProgramSetup.LevelControl = DalnoMex.LevelControl.MinMaxLEVEL Then
            UpdateMinMaxLevelSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End If

        UpdateVentLevelsSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

        ' Any version outside 17 to 23, including those below 17, uses the Ver7 curtain section.
        Select Case m_intMemoryVersion
            Case 17
                UpdateCurtainNEWSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
            Case 18 To 23
                UpdateCurtainSetInGridVer5(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
            Case Else
                UpdateCurtainSetInGridVer7(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End Select

        UpdateCoolPadAndFoggersSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        UpdateLightSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)


        If m_intMemoryVersion >= 23 Then
            UpdateWaterAndFeedBreederMemVer23SetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        Else
            UpdateWaterAndFeedBreederSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        End If

        UpdateFeedInventorySetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

        ' Natural program and water on demand are added here with no version or type check.
        UpdateNaturalProgram(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

        UpdateWaterOnDemand(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        UpdateAlarmSetInGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        m_intTableTotalRows = row_num


    End Sub

End Class
