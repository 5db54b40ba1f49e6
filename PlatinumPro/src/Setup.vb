' Moves the controller installation settings between m_objProgramSetup, a two-column grid of
' labels and values, and the packed transmit buffer. InitializeTable runs first and picks a row
' index for each setting. SetRowsAndColsNum then sizes the grid for that layout,
' ConvertDataFromStructureToDataTable writes the labels and current values, and
' PrepareGridForDisplay turns the value cells into combo boxes with the allowed choices. After
' editing, UpdateStruct copies the cells back into m_objProgramSetup, and CopyDataForTransmit
' packs fields from m_objProgramSetup into conv_buf in a fixed order of its own, not the grid row
' order. The conversion, display, read-back and packing steps each hand off to a Ver_1, Ver_2 or
' Ver_3 method by Table_Version, and these branch again on PlatinumType and, in places, on
' m_intMemoryVersion.
Imports DalnoMex
Imports Ralsator

''' <summary>
''' Installation setup table with one label column and one value column, one row per setting. Row
''' positions depend on Table_Version, PlatinumType and m_intMemoryVersion. InitializeTable,
''' SetRowsAndColsNum, the label lists and the per-version Convert, Prepare and Update methods must
''' all agree on them, or labels, values and combo lists end up on different rows.
''' </summary>
Public Class Setup
    Inherits cPlatinumProIOBaseTable


#Region "Constatns"
    ''' <summary>
    ''' The defaults are the table version 1 layout, rows 0 to 10. InitializeTable reassigns them
    ''' for versions 2 and 3.
    ''' </summary>
    Protected m_intVentilationModeRow As Byte = 0
    ''' <summary>
    ''' InitializeTable assigns none of m_intVentilationModeRow, this field or
    ''' m_intStaticPressureUnitRow, so these three keep their defaults for every table version and
    ''' controller type. A layout that needs one of them on another row must add that assignment in
    ''' InitializeTable and the matching change to its label list.
    ''' </summary>
    Protected m_intTemperatureUnitRow As Byte = 1
    ''' <summary>
    ''' The cell shows the text for "PP_Pressure_Unit" plus CInt(PressureUnit), so a PressureUnit of
    ''' 2 shows the "PP_Pressure_Unit2" entry. The combo on this row is filled with the same key
    ''' prefix, from PressureUnits.NODATA to PressureUnits.W_KG_M2.
    ''' </summary>
    Protected m_intStaticPressureUnitRow As Byte = 2
    ''' <summary>
    ''' Row 3 here and in the 3G layouts. Every layout that InitializeTable gives a wind-speed row
    ''' at 3 moves fan air capacity down to row 4.
    ''' </summary>
    Protected m_intFanAirCapacityUnitRow As Byte = 3
    ''' <summary>
    ''' Length is row 4 here and for 3G, and row 5 where wind speed takes row 3. It is always the
    ''' 8th field CopyDataForTransmit packs, so its grid row and its buffer position do not depend
    ''' on each other.
    ''' </summary>
    Protected m_intLengthUnitRow As Byte = 4
    ''' <summary>
    ''' Weight always sits directly below length: row 5 here and for 3G, row 6 in every layout with
    ''' a wind-speed row.
    ''' </summary>
    Protected m_intWeightUnitRow As Byte = 5
    ''' <summary>
    ''' For TARGET_P_PLUS and TARGET_PC_PLUS neither table version reassigns this field, so it stays
    ''' 6, the row those layouts also give to weight unit. Their Convert and UpdateStruct branches
    ''' write and read no growing-zones value.
    ''' </summary>
    Protected m_intGrowingZonesRow As Byte = 6
    ''' <summary>
    ''' Minimum ventilation is row 7 here, in the P_PLUS layouts and in 3G. It is row 8 in every
    ''' layout that has both a wind-speed row and a growing-zones row.
    ''' </summary>
    Protected m_intMinimumVentRow As Byte = 7
    ''' <summary>
    ''' In table version 2, the WEA_PLUS, AC_PLUS, AC_PP and AC_PUR types below memory version 17
    ''' leave this at its default of 8, which is also their minimum-vent row. Neither
    ''' ConvertDataFromStructureToDataTableVer_2 nor UpdateStructVer_2 touches natural ventilation
    ''' on that path.
    ''' </summary>
    Protected m_intNaturalVentilationRow As Byte = 8
    ''' <summary>
    ''' Tunnel is row 9 in every 11-row layout and row 10 in the 12- and 13-row ones. Its combo
    ''' offers the two "PP_Yes_No" items, 0 and 1.
    ''' </summary>
    Protected m_intTunnelRow As Byte = 9
    ''' <summary>
    ''' History resolution has the highest row index in every layout InitializeTable builds (10, 11
    ''' or 12), so it sets how many rows SetRowsAndColsNum must provide for that layout.
    ''' </summary>
    Protected m_intHistoryResolutionRow As Byte = 10
    ''' <summary>
    ''' Only the version 3 AC_PP, AC_PUR, FLORA_PLUS and BRE_PP6_16 paths below use this row.
    ''' InitializeTable sets it to 11 for those layouts, so the default of 10 is never shown
    ''' alongside history resolution.
    ''' </summary>
    Protected m_intFeedArea As Byte = 10
    ''' <summary>
    ''' No default is given, so this is 0 until InitializeTable assigns a row for a layout that
    ''' shows wind speed.
    ''' </summary>
    Protected m_intWindSpeedRow As Byte
#End Region

    ''' <summary>
    ''' Table version 1 labels: entry i is written to row i of column 0. The 11 entries must match
    ''' the 11 rows and the row order of the defaults above.
    ''' </summary>
    Protected m_strListParamLanguage As New List(Of String)({"PP_Instl_Setup1", "PP_Instl_Setup2", "PP_Instl_Setup3", "PP_Instl_Setup4", "PP_Instl_Setup5", "PP_Instl_Setup6", "PP_Instl_Setup7", "PP_Instl_Setup8", "PP_Instl_Setup9", "PP_Instl_Setup10", "PP_Instl_Setup11"})
    ''' <summary>
    ''' The 11-row P_PLUS layout: Setup12 is inserted at index 3, the row InitializeTable gives to
    ''' wind speed. Setup7, the growing-zones label in the version 1 order, is dropped.
    ''' </summary>
    Protected m_strListParamLanguage_Pig As New List(Of String)({"PP_Instl_Setup1", "PP_Instl_Setup2", "PP_Instl_Setup3", "PP_Instl_Setup12", "PP_Instl_Setup4", "PP_Instl_Setup5", "PP_Instl_Setup6", "PP_Instl_Setup8", "PP_Instl_Setup9", "PP_Instl_Setup10", "PP_Instl_Setup11"})
    ''' <summary>
    ''' The 12-row layout: Setup12 sits at index 3 (wind speed) and every other label follows in
    ''' version 1 order.
    ''' </summary>
    Protected m_strListParamLanguage_ALL As New List(Of String)({"PP_Instl_Setup1", "PP_Instl_Setup2", "PP_Instl_Setup3", "PP_Instl_Setup12", "PP_Instl_Setup4", "PP_Instl_Setup5", "PP_Instl_Setup6", "PP_Instl_Setup7", "PP_Instl_Setup8", "PP_Instl_Setup9", "PP_Instl_Setup10", "PP_Instl_Setup11"})
    ''' <summary>
    ''' The 11-row 3G layout has no wind-speed row, so this keeps the version 1 order.
    ''' </summary>
    Protected m_strListParamLanguage_3G As New List(Of String)({"PP_Instl_Setup1", "PP_Instl_Setup2", "PP_Instl_Setup3", "PP_Instl_Setup4", "PP_Instl_Setup5", "PP_Instl_Setup6", "PP_Instl_Setup7", "PP_Instl_Setup8", "PP_Instl_Setup9", "PP_Instl_Setup10", "PP_Instl_Setup11"})
    ''' <summary>
    ''' The 12-row layout without a natural-ventilation row. It is the _ALL list with Setup9
    ''' removed, so tunnel and history resolution land on rows 9 and 10.
    ''' </summary>
    Protected m_strListParamLanguage_STD As New List(Of String)({"PP_Instl_Setup1", "PP_Instl_Setup2", "PP_Instl_Setup3", "PP_Instl_Setup12", "PP_Instl_Setup4", "PP_Instl_Setup5", "PP_Instl_Setup6", "PP_Instl_Setup7", "PP_Instl_Setup8", "PP_Instl_Setup10", "PP_Instl_Setup11"})
    ''' <summary>
    ''' 13 labels for the 13-row layout. Row 11 is the feed area, labelled by its own key Setup13,
    ''' and history resolution moves to row 12.
    ''' </summary>
    Protected m_strListParamLanguage_BRE_PP6_16 As New List(Of String)({"PP_Instl_Setup1", "PP_Instl_Setup2", "PP_Instl_Setup3", "PP_Instl_Setup12", "PP_Instl_Setup4", "PP_Instl_Setup5", "PP_Instl_Setup6", "PP_Instl_Setup7", "PP_Instl_Setup8", "PP_Instl_Setup9", "PP_Instl_Setup10", "PP_Instl_Setup13", "PP_Instl_Setup11"})
    Protected m_listObjValidate As New Dictionary(Of Int16, Action(Of DalnoMex.datagridDisplay))
    Protected m_listIntModifyRows As New SortedSet(Of Int16)

    ''' <summary>
    ''' Each record is one entry. Column 0 holds only labels, so change tracking starts at column 1.
    ''' </summary>
    Public Sub New()
        ' Both assignments run before any base method sees the table. 49 is this table's command
        ' ID, set the same way the Serial table sets 23. The header row is hidden because column 0
        ' already carries each row's label.
        m_intTableCommandID = 49 : _ShowColumnsHeader = False
        m_boolDataHasChange = False
        m_intRecordSize = 1 : m_intFirstDataColumnToMonitor = 1
    End Sub

    ''' <summary>
    ''' The row indexes chosen here are used by every later method, so this must run before the grid
    ''' is built or read back.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' The base call comes first. Everything after it reads m_objProgramSetup, Table_Version,
        ' PlatinumType or m_intMemoryVersion to choose the table size and the rows.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The table size is taken from the program setup, not counted from the fields packed in
        ' CopyDataForTransmit.
        m_intTotalTableDataSize = m_objProgramSetup.ControllerSetupTableSize

        ' Table version 1 has no case here and keeps the field defaults. Versions 2 and 3 keep
        ' rows 0 to 2 (ventilation mode, temperature, pressure) and move the rest per controller
        ' type.
        Select Case Table_Version


            ' Each case reassigns the rows from fan capacity through history resolution. A field a
            ' case leaves out, such as growing zones for P_PLUS or wind speed for 3G, keeps its
            ' version 1 default.
            Case 2
                Select Case PlatinumType
                    ' This layout has no growing-zones row. Wind speed takes row 3, and history
                    ' resolution ends at 10, giving 11 rows.
                    Case ControllerType.TARGET_P_PLUS, ControllerType.TARGET_PC_PLUS
                        ' Against m_strListParamLanguage_Pig these rows line up one to one. Index
                        ' 7 is Setup8 and index 8 is Setup9, so rows 7 and 8 get the minimum-vent
                        ' and natural-vent labels in version 1 order, shifted by the wind-speed
                        ' row at 3.
                        m_intWindSpeedRow = 3
                        m_intFanAirCapacityUnitRow = 4
                        m_intLengthUnitRow = 5
                        m_intWeightUnitRow = 6
                        m_intMinimumVentRow = 7
                        m_intNaturalVentilationRow = 8
                        m_intTunnelRow = 9
                        m_intHistoryResolutionRow = 10
                    ' TARGET_AC_PP and TARGET_AC_PUR share this layout only in table version 2.
                    ' Version 3 moves them to the 13-row feed-area layout.
                    Case ControllerType.TARGET_WEA_PLUS, ControllerType.TARGET_AC_PLUS, ControllerType.TARGET_AC_PP, ControllerType.TARGET_AC_PUR
                        ' At memory version 17 and later a natural-ventilation row is inserted at
                        ' 9, pushing tunnel from 9 to 10 and history resolution from 10 to 11.
                        ' SetRowsAndColsNum grows the table from 11 to 12 rows to match.
                        If m_intMemoryVersion >= 17 Then
                            ' From memory version 17 the result matches the Case Else layout below
                            ' row for row, 0 to 11, and the 12 keys of m_strListParamLanguage_ALL
                            ' label it one to one.
                            m_intWindSpeedRow = 3
                            m_intFanAirCapacityUnitRow = 4
                            m_intLengthUnitRow = 5
                            m_intWeightUnitRow = 6
                            m_intGrowingZonesRow = 7
                            m_intMinimumVentRow = 8
                            m_intNaturalVentilationRow = 9
                            m_intTunnelRow = 10
                            m_intHistoryResolutionRow = 11
                        Else

                            ' This is the layout above with natural ventilation taken out. Rows 3
                            ' to 8 are unchanged, and only tunnel and history resolution move up
                            ' by one row each.
                            m_intWindSpeedRow = 3
                            m_intFanAirCapacityUnitRow = 4
                            m_intLengthUnitRow = 5
                            m_intWeightUnitRow = 6
                            m_intGrowingZonesRow = 7
                            m_intMinimumVentRow = 8
                            m_intTunnelRow = 9
                            m_intHistoryResolutionRow = 10
                        End If
                    ' 3G layouts have no wind-speed row, so fan air capacity moves up to row 3 and
                    ' history resolution ends at row 10.
                    Case ControllerType.TARGET_3G, ControllerType.TARGET_3G_ITALY
                        ' These values are the same as the version 1 defaults, so the 3G grid
                        ' keeps the version 1 row order, and m_strListParamLanguage_3G holds the
                        ' same keys as m_strListParamLanguage. m_intWindSpeedRow is not set and
                        ' stays 0.
                        m_intFanAirCapacityUnitRow = 3
                        m_intLengthUnitRow = 4
                        m_intWeightUnitRow = 5
                        m_intGrowingZonesRow = 6
                        m_intMinimumVentRow = 7
                        m_intNaturalVentilationRow = 8
                        m_intTunnelRow = 9
                        m_intHistoryResolutionRow = 10
                    ' Any type without its own case, for example TARGET_PIG_PLUS,
                    ' TARGET_FOR_P_PLUS, TARGET_FLORA_PLUS or TARGET_BRE_PP6_16, gets the 12-row
                    ' layout with both wind speed and natural ventilation, whatever the memory
                    ' version.
                    Case Else
                        m_intWindSpeedRow = 3
                        m_intFanAirCapacityUnitRow = 4
                        m_intLengthUnitRow = 5
                        m_intWeightUnitRow = 6
                        m_intGrowingZonesRow = 7
                        m_intMinimumVentRow = 8
                        m_intNaturalVentilationRow = 9
                        m_intTunnelRow = 10
                        m_intHistoryResolutionRow = 11
                End Select
            ' P_PLUS, PC_PLUS and the 3G types get exactly the rows they had in table version 2.
            ' The other cases differ from version 2 as noted on each.
            Case 3
                Select Case PlatinumType
                    Case ControllerType.TARGET_P_PLUS, ControllerType.TARGET_PC_PLUS
                        ' These rows are identical to the version 2 P_PLUS rows, which is what
                        ' lets UpdateStructVer_2 hand these two types over to UpdateStructVer_3
                        ' unchanged.
                        m_intWindSpeedRow = 3
                        m_intFanAirCapacityUnitRow = 4
                        m_intLengthUnitRow = 5
                        m_intWeightUnitRow = 6
                        m_intMinimumVentRow = 7
                        m_intNaturalVentilationRow = 8
                        m_intTunnelRow = 9
                        m_intHistoryResolutionRow = 10

                    ' At table version 3 these two types always get the natural-ventilation row;
                    ' there is no memory-version split as in version 2.
                    Case ControllerType.TARGET_WEA_PLUS, ControllerType.TARGET_AC_PLUS
                        ' These rows equal the version 2 layout at memory version 17 and later.
                        ' WEA_PLUS and AC_PLUS therefore use the same rows in both table versions
                        ' once the controller is at 17 or above.
                        m_intWindSpeedRow = 3
                        m_intFanAirCapacityUnitRow = 4
                        m_intLengthUnitRow = 5
                        m_intWeightUnitRow = 6
                        m_intGrowingZonesRow = 7
                        m_intMinimumVentRow = 8
                        m_intNaturalVentilationRow = 9
                        m_intTunnelRow = 10
                        m_intHistoryResolutionRow = 11

                    ' These types add a feed-area row at 11, pushing history resolution to 12.
                    ' SetRowsAndColsNum gives them 13 rows.
                    Case ControllerType.TARGET_AC_PP, ControllerType.TARGET_AC_PUR, ControllerType.TARGET_FLORA_PLUS, ControllerType.TARGET_BRE_PP6_16
                        ' Rows 3 to 10 are the same as in the 12-row layout. Feed area is the only
                        ' addition, placed before history resolution rather than after it.
                        m_intWindSpeedRow = 3
                        m_intFanAirCapacityUnitRow = 4
                        m_intLengthUnitRow = 5
                        m_intWeightUnitRow = 6
                        m_intGrowingZonesRow = 7
                        m_intMinimumVentRow = 8
                        m_intNaturalVentilationRow = 9
                        m_intTunnelRow = 10
                        m_intFeedArea = 11
                        m_intHistoryResolutionRow = 12

                    ' The 3G layout is the same as in table version 2.
                    Case ControllerType.TARGET_3G, ControllerType.TARGET_3G_ITALY
                        m_intFanAirCapacityUnitRow = 3
                        m_intLengthUnitRow = 4
                        m_intWeightUnitRow = 5
                        m_intGrowingZonesRow = 6
                        m_intMinimumVentRow = 7
                        m_intNaturalVentilationRow = 8
                        m_intTunnelRow = 9
                        m_intHistoryResolutionRow = 10

                    ' As in version 2, any type not listed, for example TARGET_PIG_PLUS or
                    ' TARGET_FOR_P_PLUS, gets the 12-row layout with wind speed at 3 and history
                    ' resolution at 11.
                    Case Else
                        m_intWindSpeedRow = 3
                        m_intFanAirCapacityUnitRow = 4
                        m_intLengthUnitRow = 5
                        m_intWeightUnitRow = 6
                        m_intGrowingZonesRow = 7
                        m_intMinimumVentRow = 8
                        m_intNaturalVentilationRow = 9
                        m_intTunnelRow = 10
                        m_intHistoryResolutionRow = 11
                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Table versions other than 1 to 3 pack nothing here.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        Select Case Table_Version
            Case 1
                ' Each version method reads from m_objProgramSetup, not from the grid. For a
                ' user's edits to go out, UpdateStruct must already have copied them into
                ' m_objProgramSetup before this runs.
                CopyDataForTransmitVer_1()
            Case 2
                CopyDataForTransmitVer_2()
            Case 3
                CopyDataForTransmitVer_3()
        End Select
    End Sub

    ''' <summary>
    ''' The order of these calls is the packed layout, and it is not the grid row order. Length sits
    ''' on grid row 4 but is the 8th field packed, after HistoryResolution. Moving one call shifts
    ''' every field after it.
    ''' </summary>
    Protected Sub CopyDataForTransmitVer_1()
        ' Packing starts at position 1, the same start Serial.CopyData uses. The one shared index
        ' carries each call on from where the previous one ended.
        Dim index As Int16 = 1

        ' The field order is TemperatureUnit 1, PressureUnit 2, GrowingZone 3, MinimumVentilation
        ' 4, NaturalVentilation 5, TunnelVentilation 6, HistoryResolution 7, LengthUnit 8,
        ' CapacityUnit 9 and WeightUnit 10. UpdateStructVer_1 assigns them in this same order, so
        ' the two lists can be checked side by side.
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.TemperatureUnit, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.PressureUnit, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.GrowingZone, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.MinimumVentilation, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.NaturalVentilation, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.TunnelVentilation, DataDirection.Write, index)

        ' HistoryResolution is packed 7th, straight after TunnelVentilation, even though on the
        ' grid it is the last row. The three unit fields follow it rather than coming first.
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.HistoryResolution, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.LengthUnit, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.CapacityUnit, DataDirection.Write, index)
        ' WeightUnit is the 10th and last field of the version 1 record. Anything appended after
        ' it changes the record length that the receiving side expects.
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.WeightUnit, DataDirection.Write, index)
    End Sub
    ''' <summary>
    ''' Version 2 is the version 1 layout with SpeedUnit appended as the 11th field. The first ten
    ''' fields keep their order so the common prefix stays the same across versions.
    ''' </summary>
    Protected Sub CopyDataForTransmitVer_2()
        Dim index As Int16 = 1

        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.TemperatureUnit, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.PressureUnit, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.GrowingZone, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.MinimumVentilation, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.NaturalVentilation, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.TunnelVentilation, DataDirection.Write, index)

        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.HistoryResolution, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.LengthUnit, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.CapacityUnit, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.WeightUnit, DataDirection.Write, index)
        ' SpeedUnit is the 11th field. For the 3G types, which have no wind-speed row and for
        ' which UpdateStructVer_2 reads nothing back, the value loaded into m_objProgramSetup goes
        ' out unchanged.
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.SpeedUnit, DataDirection.Write, index)
    End Sub

    ''' <summary>
    ''' Version 3 packs the version 2 fields unchanged and appends FeedArea as the 12th field. It
    ''' does this for every controller type, including those with no feed-area row, so those types
    ''' send whatever FeedArea already holds.
    ''' </summary>
    Protected Sub CopyDataForTransmitVer_3()
        Dim index As Int16 = 1

        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.TemperatureUnit, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.PressureUnit, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.GrowingZone, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.MinimumVentilation, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.NaturalVentilation, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.TunnelVentilation, DataDirection.Write, index)

        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.HistoryResolution, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.LengthUnit, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.CapacityUnit, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.WeightUnit, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.SpeedUnit, DataDirection.Write, index)
        Utilities.ElementConverterA(conv_buf, m_objProgramSetup.FeedArea, DataDirection.Write, index)
    End Sub

    ''' <summary>
    ''' Returns True for every table version, including ones with no layout method.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        ' dg_display arrives ByRef but is passed ByVal to the version methods. They change the
        ' grid object it refers to, never the caller's reference.
        Select Case Table_Version
            Case 1
                PrepareGridForDisplayVer_1(dg_display)
            Case 2
                PrepareGridForDisplayVer_2(dg_display)
            Case 3
                PrepareGridForDisplayVer_3(dg_display)
        End Select

        Return True
    End Function

    ''' <summary>
    ''' Only the cells listed below become combos. Ventilation mode on row 0 is locked instead, and
    ''' natural ventilation on row 8 gets neither a combo nor an item list, so its value shows as
    ''' plain text.
    ''' </summary>
    Public Function PrepareGridForDisplayVer_1(ByVal dg_display As datagridDisplay) As Boolean
        ' Column 0 holds only the labels written by ConvertDataFromStructureToDataTable.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' Each row turned into a combo box here needs its item list filled below. The combos share
        ' the row indexes set in InitializeTable.
        dg_display.CellPresentation(m_intTemperatureUnitRow, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(m_intStaticPressureUnitRow, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(m_intFanAirCapacityUnitRow, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(m_intLengthUnitRow, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(m_intWeightUnitRow, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(m_intMinimumVentRow, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(m_intTunnelRow, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(m_intHistoryResolutionRow, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(m_intGrowingZonesRow, 1) = New DataGridViewComboBoxCell

        ' Row 0 shows VentMode, which no UpdateStruct method here reads back and no
        ' CopyDataForTransmit method packs. The cell is locked and grayed so it reads as
        ' display-only.
        dg_display.TheDataGrid.Rows(0).Cells(1).ReadOnly = True
        dg_display.TheDataGrid.Rows(0).Cells(1).Style.BackColor = Color.LightGray

        ' Two items each, for values 0 and 1. The key is built as prefix plus value, matching
        ' ConvertDataFromStructureToDataTable, so TemperatureUnit 1 shows as "PP_Temp_Unit1", the
        ' second item.
        For ind As Int32 = 0 To 1
            dg_display.ComboCellList(m_intTemperatureUnitRow, 1) = Language("PP_Temp_Unit" & ind)
            dg_display.ComboCellList(m_intFanAirCapacityUnitRow, 1) = Language("PP_Capacity_Unit" & ind)
            dg_display.ComboCellList(m_intLengthUnitRow, 1) = Language("PP_Length_Unit" & ind)
            dg_display.ComboCellList(m_intWeightUnitRow, 1) = Language("PP_Weight_Unit" & ind)
            ' Minimum vent and tunnel offer only "PP_Yes_No0" and "PP_Yes_No1". A
            ' MinimumVentilation or TunnelVentilation other than 0 or 1 builds a key, in
            ' ConvertDataFromStructureToDataTableVer_1, that is not among these items.
            dg_display.ComboCellList(m_intMinimumVentRow, 1) = Language("PP_Yes_No" & ind)
            dg_display.ComboCellList(m_intTunnelRow, 1) = Language("PP_Yes_No" & ind)
        Next

        ' The pressure list spans the PressureUnits enum from NODATA to W_KG_M2, so a unit added
        ' past W_KG_M2 needs this bound moved. The loop variable is a Byte, so the enum values
        ' must fit 0 to 255.
        For ind As Byte = PressureUnits.NODATA To PressureUnits.W_KG_M2
            dg_display.ComboCellList(m_intStaticPressureUnitRow, 1) = Language("PP_Pressure_Unit" & ind)
        Next

        ' 13 history-resolution choices, so the stored HistoryResolution must be 0 to 12 to match
        ' a listed item.
        For ind As Int32 = 0 To 12
            ' The keys run from "PP_Install_Setup_His_Res0" to "PP_Install_Setup_His_Res12". A
            ' HistoryResolution of 5 is shown as the text of "PP_Install_Setup_His_Res5", the
            ' sixth item.
            dg_display.ComboCellList(m_intHistoryResolutionRow, 1) = Language("PP_Install_Setup_His_Res" & ind)
        Next

        ' Growing zones are the plain numbers 1 to 4, not language keys. This matches the
        ' GrowingZone.ToString text written for the cell.
        For ind As Int32 = 1 To 4
            dg_display.ComboCellList(m_intGrowingZonesRow, 1) = ind.ToString
        Next

        Return True
    End Function

    ''' <summary>
    ''' Every path through this method builds a wind-speed item list of five units, 0 to 4. No
    ''' version 2 layout gets the four-unit list that version 3 uses below memory version 9.
    ''' </summary>
    Public Function PrepareGridForDisplayVer_2(ByVal dg_display As datagridDisplay) As Boolean
        ' One Int32 counter serves every loop, including the PressureUnits range, so the enum
        ' values are widened to Int32 here instead of being held in a Byte as in version 1.
        Dim ind As Int32

        ' Column 0 is locked once, before the type switch, so every version 2 layout gets
        ' read-only labels whichever branch runs.
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        Select Case Me.PlatinumType
            ' TARGET_P_PLUS has an empty case and goes straight to the block after End Select.
            ' TARGET_PC_PLUS, which shares its row layout, is not listed and takes Case Else
            ' instead.
            Case ControllerType.TARGET_P_PLUS

            Case ControllerType.TARGET_WEA_PLUS, ControllerType.TARGET_AC_PLUS, ControllerType.TARGET_AC_PP, ControllerType.TARGET_AC_PUR
                ' The two branches set up the same combos. Either way wind speed is offered with
                ' five units, 0 to 4.
                If m_intMemoryVersion >= 17 Then
                    dg_display.CellPresentation(m_intTemperatureUnitRow, 1) = New DataGridViewComboBoxCell
                    dg_display.CellPresentation(m_intStaticPressureUnitRow, 1) = New DataGridViewComboBoxCell
                    dg_display.CellPresentation(m_intFanAirCapacityUnitRow, 1) = New DataGridViewComboBoxCell
                    dg_display.CellPresentation(m_intLengthUnitRow, 1) = New DataGridViewComboBoxCell
                    dg_display.CellPresentation(m_intWeightUnitRow, 1) = New DataGridViewComboBoxCell
                    dg_display.CellPresentation(m_intMinimumVentRow, 1) = New DataGridViewComboBoxCell
                    dg_display.CellPresentation(m_intTunnelRow, 1) = New DataGridViewComboBoxCell
                    dg_display.CellPresentation(m_intHistoryResolutionRow, 1) = New DataGridViewComboBoxCell
                    dg_display.CellPresentation(m_intGrowingZonesRow, 1) = New DataGridViewComboBoxCell

                    dg_display.TheDataGrid.Rows(0).Cells(1).ReadOnly = True
                    dg_display.TheDataGrid.Rows(0).Cells(1).Style.BackColor = Color.LightGray

                    For ind = 0 To 1
                        dg_display.ComboCellList(m_intTemperatureUnitRow, 1) = Language("PP_Temp_Unit" & ind)
                        dg_display.ComboCellList(m_intFanAirCapacityUnitRow, 1) = Language("PP_Capacity_Unit" & ind)
                        dg_display.ComboCellList(m_intLengthUnitRow, 1) = Language("PP_Length_Unit" & ind)
                        dg_display.ComboCellList(m_intWeightUnitRow, 1) = Language("PP_Weight_Unit" & ind)
                        dg_display.ComboCellList(m_intMinimumVentRow, 1) = Language("PP_Yes_No" & ind)
                        dg_display.ComboCellList(m_intTunnelRow, 1) = Language("PP_Yes_No" & ind)
                    Next

                    For ind = PressureUnits.NODATA To PressureUnits.W_KG_M2
                        dg_display.ComboCellList(m_intStaticPressureUnitRow, 1) = Language("PP_Pressure_Unit" & ind)
                    Next

                    For ind = 0 To 12
                        dg_display.ComboCellList(m_intHistoryResolutionRow, 1) = Language("PP_Install_Setup_His_Res" & ind)
                    Next

                    For ind = 1 To 4
                        dg_display.ComboCellList(m_intGrowingZonesRow, 1) = ind.ToString
                    Next

                    ' The wind-speed cell is made a combo here, after the others. Its row exists
                    ' only in the layouts InitializeTable gives one.
                    dg_display.CellPresentation(m_intWindSpeedRow, 1) = New DataGridViewComboBoxCell
                    For ind = 0 To 4
                        dg_display.ComboCellList(m_intWindSpeedRow, 1) = Language("PP_WindSpeedUnit" & ind)
                    Next


                    Return True
                Else


                    dg_display.CellPresentation(m_intTemperatureUnitRow, 1) = New DataGridViewComboBoxCell
                    dg_display.CellPresentation(m_intStaticPressureUnitRow, 1) = New DataGridViewComboBoxCell
                    dg_display.CellPresentation(m_intWindSpeedRow, 1) = New DataGridViewComboBoxCell
                    dg_display.CellPresentation(m_intFanAirCapacityUnitRow, 1) = New DataGridViewComboBoxCell
                    dg_display.CellPresentation(m_intLengthUnitRow, 1) = New DataGridViewComboBoxCell
                    dg_display.CellPresentation(m_intWeightUnitRow, 1) = New DataGridViewComboBoxCell
                    dg_display.CellPresentation(m_intMinimumVentRow, 1) = New DataGridViewComboBoxCell
                    dg_display.CellPresentation(m_intTunnelRow, 1) = New DataGridViewComboBoxCell
                    dg_display.CellPresentation(m_intGrowingZonesRow, 1) = New DataGridViewComboBoxCell
                    dg_display.CellPresentation(m_intHistoryResolutionRow, 1) = New DataGridViewComboBoxCell

                    dg_display.TheDataGrid.Rows(0).Cells(1).ReadOnly = True
                    dg_display.TheDataGrid.Rows(0).Cells(1).Style.BackColor = Color.LightGray

                    For ind = 0 To 1
                        dg_display.ComboCellList(m_intTemperatureUnitRow, 1) = Language("PP_Temp_Unit" & ind)
                        dg_display.ComboCellList(m_intFanAirCapacityUnitRow, 1) = Language("PP_Capacity_Unit" & ind)
                        dg_display.ComboCellList(m_intLengthUnitRow, 1) = Language("PP_Length_Unit" & ind)
                        dg_display.ComboCellList(m_intWeightUnitRow, 1) = Language("PP_Weight_Unit" & ind)
                        dg_display.ComboCellList(m_intMinimumVentRow, 1) = Language("PP_Yes_No" & ind)
                        dg_display.ComboCellList(m_intTunnelRow, 1) = Language("PP_Yes_No" & ind)
                    Next

                    For ind = PressureUnits.NODATA To PressureUnits.W_KG_M2
                        dg_display.ComboCellList(m_intStaticPressureUnitRow, 1) = Language("PP_Pressure_Unit" & ind)
                    Next
                    For ind = 1 To 4
                        dg_display.ComboCellList(m_intGrowingZonesRow, 1) = ind.ToString
                    Next


                    For ind = 0 To 12
                        dg_display.ComboCellList(m_intHistoryResolutionRow, 1) = Language("PP_Install_Setup_His_Res" & ind)

                    Next


                    For ind = 0 To 4
                        dg_display.ComboCellList(m_intWindSpeedRow, 1) = Language("PP_WindSpeedUnit" & ind)
                    Next


                    Return True
                End If


            Case ControllerType.TARGET_3G, ControllerType.TARGET_3G_ITALY

            ' The full set of combos, including growing zones and five wind-speed units, is built
            ' here. The method then returns without the shared setup after End Select.
            Case ControllerType.TARGET_PIG_PLUS
                ' In version 2, PIG_PLUS has the 12-row Case Else layout from InitializeTable, so
                ' its growing-zones combo lands on row 7 and history resolution on row 11.
                dg_display.CellPresentation(m_intTemperatureUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intStaticPressureUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intFanAirCapacityUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intLengthUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intWeightUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intMinimumVentRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intTunnelRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intHistoryResolutionRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intGrowingZonesRow, 1) = New DataGridViewComboBoxCell
                dg_display.TheDataGrid.Rows(0).Cells(1).ReadOnly = True
                dg_display.TheDataGrid.Rows(0).Cells(1).Style.BackColor = Color.LightGray
                For ind = 0 To 1
                    dg_display.ComboCellList(m_intTemperatureUnitRow, 1) = Language("PP_Temp_Unit" & ind)
                    dg_display.ComboCellList(m_intFanAirCapacityUnitRow, 1) = Language("PP_Capacity_Unit" & ind)
                    dg_display.ComboCellList(m_intLengthUnitRow, 1) = Language("PP_Length_Unit" & ind)
                    dg_display.ComboCellList(m_intWeightUnitRow, 1) = Language("PP_Weight_Unit" & ind)
                    dg_display.ComboCellList(m_intMinimumVentRow, 1) = Language("PP_Yes_No" & ind)
                    dg_display.ComboCellList(m_intTunnelRow, 1) = Language("PP_Yes_No" & ind)
                Next
                For ind = PressureUnits.NODATA To PressureUnits.W_KG_M2
                    dg_display.ComboCellList(m_intStaticPressureUnitRow, 1) = Language("PP_Pressure_Unit" & ind)
                Next

                For ind = 1 To 4
                    dg_display.ComboCellList(m_intGrowingZonesRow, 1) = ind.ToString
                Next

                For ind = 0 To 12
                    dg_display.ComboCellList(m_intHistoryResolutionRow, 1) = Language("PP_Install_Setup_His_Res" & ind)
                Next
                For ind = 0 To 4
                    dg_display.ComboCellList(m_intWindSpeedRow, 1) = Language("PP_WindSpeedUnit" & ind)
                Next
                Return True
            ' VB cases do not fall through. This empty case does not run the Case Else setup; it
            ' goes on to the shared setup after End Select.
            Case ControllerType.TARGET_FOR_P_PLUS
            ' Case Else here covers TARGET_PC_PLUS, which has the 11-row P_PLUS layout, and types
            ' with no case, such as TARGET_FLORA_PLUS and TARGET_BRE_PP6_16, which have the 12-row
            ' layout. All of them get the same item lists, placed by their own row fields.
            Case Else
                dg_display.CellPresentation(m_intTemperatureUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intStaticPressureUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intFanAirCapacityUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intLengthUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intWeightUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intMinimumVentRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intTunnelRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intHistoryResolutionRow, 1) = New DataGridViewComboBoxCell

                dg_display.TheDataGrid.Rows(0).Cells(1).ReadOnly = True
                dg_display.TheDataGrid.Rows(0).Cells(1).Style.BackColor = Color.LightGray

                For ind = 0 To 1
                    dg_display.ComboCellList(m_intTemperatureUnitRow, 1) = Language("PP_Temp_Unit" & ind)
                    dg_display.ComboCellList(m_intFanAirCapacityUnitRow, 1) = Language("PP_Capacity_Unit" & ind)
                    dg_display.ComboCellList(m_intLengthUnitRow, 1) = Language("PP_Length_Unit" & ind)
                    dg_display.ComboCellList(m_intWeightUnitRow, 1) = Language("PP_Weight_Unit" & ind)
                    dg_display.ComboCellList(m_intMinimumVentRow, 1) = Language("PP_Yes_No" & ind)
                    dg_display.ComboCellList(m_intTunnelRow, 1) = Language("PP_Yes_No" & ind)
                Next

                For ind = PressureUnits.NODATA To PressureUnits.W_KG_M2
                    dg_display.ComboCellList(m_intStaticPressureUnitRow, 1) = Language("PP_Pressure_Unit" & ind)
                Next

                For ind = 1 To 4
                    dg_display.ComboCellList(m_intGrowingZonesRow, 1) = ind.ToString
                Next

                For ind = 0 To 12
                    dg_display.ComboCellList(m_intHistoryResolutionRow, 1) = Language("PP_Install_Setup_His_Res" & ind)

                Next


                For ind = 0 To 4
                    dg_display.ComboCellList(m_intWindSpeedRow, 1) = Language("PP_WindSpeedUnit" & ind)
                Next


                Return True
        End Select


        ' Only the cases with no statements reach this point: P_PLUS, 3G, 3G_ITALY and FOR_P_PLUS.
        ' Every other branch above returns before End Select.
        dg_display.CellPresentation(m_intTemperatureUnitRow, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(m_intStaticPressureUnitRow, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(m_intFanAirCapacityUnitRow, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(m_intLengthUnitRow, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(m_intWeightUnitRow, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(m_intMinimumVentRow, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(m_intTunnelRow, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(m_intHistoryResolutionRow, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(m_intGrowingZonesRow, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(m_intWindSpeedRow, 1) = New DataGridViewComboBoxCell

        dg_display.TheDataGrid.Rows(0).Cells(1).ReadOnly = True
        dg_display.TheDataGrid.Rows(0).Cells(1).Style.BackColor = Color.LightGray

        For ind = 0 To 1
            dg_display.ComboCellList(m_intTemperatureUnitRow, 1) = Language("PP_Temp_Unit" & ind)
            dg_display.ComboCellList(m_intFanAirCapacityUnitRow, 1) = Language("PP_Capacity_Unit" & ind)
            dg_display.ComboCellList(m_intLengthUnitRow, 1) = Language("PP_Length_Unit" & ind)
            dg_display.ComboCellList(m_intWeightUnitRow, 1) = Language("PP_Weight_Unit" & ind)
            dg_display.ComboCellList(m_intMinimumVentRow, 1) = Language("PP_Yes_No" & ind)
            dg_display.ComboCellList(m_intTunnelRow, 1) = Language("PP_Yes_No" & ind)
        Next

        For ind = PressureUnits.NODATA To PressureUnits.W_KG_M2
            dg_display.ComboCellList(m_intStaticPressureUnitRow, 1) = Language("PP_Pressure_Unit" & ind)
        Next
        For ind = 1 To 4
            dg_display.ComboCellList(m_intGrowingZonesRow, 1) = ind.ToString
        Next


        For ind = 0 To 12
            dg_display.ComboCellList(m_intHistoryResolutionRow, 1) = Language("PP_Install_Setup_His_Res" & ind)
        Next


        For ind = 0 To 4
            dg_display.ComboCellList(m_intWindSpeedRow, 1) = Language("PP_WindSpeedUnit" & ind)
        Next


        Return True
    End Function

    ''' <summary>
    ''' Unlike version 2, no shared block follows End Select. Each case is complete on its own, and
    ''' every case ends at the single Return True.
    ''' </summary>
    Public Function PrepareGridForDisplayVer_3(ByVal dg_display As datagridDisplay) As Boolean
        Dim ind As Int32

        Select Case Me.PlatinumType
            ' TARGET_PC_PLUS shares this case in table version 3, whereas in version 2 it falls to
            ' Case Else.
            Case ControllerType.TARGET_P_PLUS, ControllerType.TARGET_PC_PLUS
                ' Column 0 is locked inside each case here rather than once before the switch.
                ' Only the P_PLUS, WEA_PLUS and feed-area cases include this line.
                dg_display.TheDataGrid.Columns(0).ReadOnly = True

                dg_display.CellPresentation(m_intTemperatureUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intStaticPressureUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intWindSpeedRow, 1) = New DataGridViewComboBoxCell

                dg_display.CellPresentation(m_intFanAirCapacityUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intLengthUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intWeightUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intMinimumVentRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intTunnelRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intHistoryResolutionRow, 1) = New DataGridViewComboBoxCell

                dg_display.TheDataGrid.Rows(0).Cells(1).ReadOnly = True
                dg_display.TheDataGrid.Rows(0).Cells(1).Style.BackColor = Color.LightGray

                For ind = 0 To 1
                    dg_display.ComboCellList(m_intTemperatureUnitRow, 1) = Language("PP_Temp_Unit" & ind)
                    dg_display.ComboCellList(m_intFanAirCapacityUnitRow, 1) = Language("PP_Capacity_Unit" & ind)
                    dg_display.ComboCellList(m_intLengthUnitRow, 1) = Language("PP_Length_Unit" & ind)
                    dg_display.ComboCellList(m_intWeightUnitRow, 1) = Language("PP_Weight_Unit" & ind)
                    dg_display.ComboCellList(m_intMinimumVentRow, 1) = Language("PP_Yes_No" & ind)
                    dg_display.ComboCellList(m_intTunnelRow, 1) = Language("PP_Yes_No" & ind)
                Next

                For ind = PressureUnits.NODATA To PressureUnits.W_KG_M2
                    dg_display.ComboCellList(m_intStaticPressureUnitRow, 1) = Language("PP_Pressure_Unit" & ind)
                Next

                For ind = 0 To 12
                    dg_display.ComboCellList(m_intHistoryResolutionRow, 1) = Language("PP_Install_Setup_His_Res" & ind)

                Next

                ' From memory version 9 five wind-speed units, 0 to 4, are offered; before that
                ' only four, 0 to 3.
                If m_intMemoryVersion >= 9 Then
                    ' At memory version 8 only "PP_WindSpeedUnit0" to "PP_WindSpeedUnit3" are
                    ' listed. A stored SpeedUnit of 4 is still shown by
                    ' ConvertDataFromStructureToDataTableVer_3 as the "PP_WindSpeedUnit4" text,
                    ' which is not among these combo items.
                    For ind = 0 To 4
                        dg_display.ComboCellList(m_intWindSpeedRow, 1) = Language("PP_WindSpeedUnit" & ind)
                    Next
                Else
                    For ind = 0 To 3
                        dg_display.ComboCellList(m_intWindSpeedRow, 1) = Language("PP_WindSpeedUnit" & ind)
                    Next
                End If

            ' Unlike the P_PLUS case, this layout has a growing-zones row, so that combo is added
            ' too.
            Case ControllerType.TARGET_WEA_PLUS, ControllerType.TARGET_AC_PLUS

                dg_display.TheDataGrid.Columns(0).ReadOnly = True

                dg_display.CellPresentation(m_intTemperatureUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intStaticPressureUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intFanAirCapacityUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intLengthUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intWeightUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intMinimumVentRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intTunnelRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intHistoryResolutionRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intGrowingZonesRow, 1) = New DataGridViewComboBoxCell


                dg_display.TheDataGrid.Rows(0).Cells(1).ReadOnly = True
                dg_display.TheDataGrid.Rows(0).Cells(1).Style.BackColor = Color.LightGray

                For ind = 0 To 1
                    dg_display.ComboCellList(m_intTemperatureUnitRow, 1) = Language("PP_Temp_Unit" & ind)
                    dg_display.ComboCellList(m_intFanAirCapacityUnitRow, 1) = Language("PP_Capacity_Unit" & ind)
                    dg_display.ComboCellList(m_intLengthUnitRow, 1) = Language("PP_Length_Unit" & ind)
                    dg_display.ComboCellList(m_intWeightUnitRow, 1) = Language("PP_Weight_Unit" & ind)
                    dg_display.ComboCellList(m_intMinimumVentRow, 1) = Language("PP_Yes_No" & ind)
                    dg_display.ComboCellList(m_intTunnelRow, 1) = Language("PP_Yes_No" & ind)
                Next

                For ind = PressureUnits.NODATA To PressureUnits.W_KG_M2
                    dg_display.ComboCellList(m_intStaticPressureUnitRow, 1) = Language("PP_Pressure_Unit" & ind)
                Next

                For ind = 1 To 4
                    dg_display.ComboCellList(m_intGrowingZonesRow, 1) = ind.ToString
                Next

                For ind = 0 To 12
                    dg_display.ComboCellList(m_intHistoryResolutionRow, 1) = Language("PP_Install_Setup_His_Res" & ind)

                Next

                ' This wind-speed list has five entries at every memory version. Only the P_PLUS
                ' case and Case Else cut it to four below memory version 9.
                dg_display.CellPresentation(m_intWindSpeedRow, 1) = New DataGridViewComboBoxCell
                For ind = 0 To 4
                    dg_display.ComboCellList(m_intWindSpeedRow, 1) = Language("PP_WindSpeedUnit" & ind)
                Next


            ' No combo cells are set up for these types in table version 3.
            Case ControllerType.TARGET_3G, ControllerType.TARGET_3G_ITALY

            ' PIG_PLUS has no InitializeTable case in version 3 and uses the 12-row Case Else
            ' layout. This case does not lock column 0 and offers five wind-speed units at every
            ' memory version.
            Case ControllerType.TARGET_PIG_PLUS
                dg_display.CellPresentation(m_intTemperatureUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intStaticPressureUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intFanAirCapacityUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intLengthUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intWeightUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intMinimumVentRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intTunnelRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intHistoryResolutionRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intGrowingZonesRow, 1) = New DataGridViewComboBoxCell
                dg_display.TheDataGrid.Rows(0).Cells(1).ReadOnly = True
                dg_display.TheDataGrid.Rows(0).Cells(1).Style.BackColor = Color.LightGray
                For ind = 0 To 1
                    dg_display.ComboCellList(m_intTemperatureUnitRow, 1) = Language("PP_Temp_Unit" & ind)
                    dg_display.ComboCellList(m_intFanAirCapacityUnitRow, 1) = Language("PP_Capacity_Unit" & ind)
                    dg_display.ComboCellList(m_intLengthUnitRow, 1) = Language("PP_Length_Unit" & ind)
                    dg_display.ComboCellList(m_intWeightUnitRow, 1) = Language("PP_Weight_Unit" & ind)
                    dg_display.ComboCellList(m_intMinimumVentRow, 1) = Language("PP_Yes_No" & ind)
                    dg_display.ComboCellList(m_intTunnelRow, 1) = Language("PP_Yes_No" & ind)
                Next
                For ind = PressureUnits.NODATA To PressureUnits.W_KG_M2
                    dg_display.ComboCellList(m_intStaticPressureUnitRow, 1) = Language("PP_Pressure_Unit" & ind)
                Next

                For ind = 1 To 4
                    dg_display.ComboCellList(m_intGrowingZonesRow, 1) = ind.ToString
                Next

                For ind = 0 To 12
                    dg_display.ComboCellList(m_intHistoryResolutionRow, 1) = Language("PP_Install_Setup_His_Res" & ind)
                Next
                For ind = 0 To 4
                    dg_display.ComboCellList(m_intWindSpeedRow, 1) = Language("PP_WindSpeedUnit" & ind)
                Next
            ' No combo cells are set up for this type in table version 3.
            Case ControllerType.TARGET_FOR_P_PLUS


            ' Feed area is a Yes/No choice with values 0 and 1, on the row InitializeTable sets to
            ' 11 for these types.
            Case ControllerType.TARGET_BRE_PP6_16, ControllerType.TARGET_FLORA_PLUS, ControllerType.TARGET_AC_PP, ControllerType.TARGET_AC_PUR

                dg_display.TheDataGrid.Columns(0).ReadOnly = True

                dg_display.CellPresentation(m_intTemperatureUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intStaticPressureUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intFanAirCapacityUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intLengthUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intWeightUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intMinimumVentRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intTunnelRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intHistoryResolutionRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intGrowingZonesRow, 1) = New DataGridViewComboBoxCell
                ' For these types feed area is on row 11, between tunnel on row 10 and history
                ' resolution on row 12.
                dg_display.CellPresentation(m_intFeedArea, 1) = New DataGridViewComboBoxCell

                dg_display.TheDataGrid.Rows(0).Cells(1).ReadOnly = True
                dg_display.TheDataGrid.Rows(0).Cells(1).Style.BackColor = Color.LightGray

                For ind = 0 To 1
                    dg_display.ComboCellList(m_intTemperatureUnitRow, 1) = Language("PP_Temp_Unit" & ind)
                    dg_display.ComboCellList(m_intFanAirCapacityUnitRow, 1) = Language("PP_Capacity_Unit" & ind)
                    dg_display.ComboCellList(m_intLengthUnitRow, 1) = Language("PP_Length_Unit" & ind)
                    dg_display.ComboCellList(m_intWeightUnitRow, 1) = Language("PP_Weight_Unit" & ind)
                    dg_display.ComboCellList(m_intMinimumVentRow, 1) = Language("PP_Yes_No" & ind)
                    dg_display.ComboCellList(m_intTunnelRow, 1) = Language("PP_Yes_No" & ind)
                    ' Feed-area items are added in the same 0-to-1 loop as the other Yes/No rows,
                    ' so FeedArea 1 is shown as "PP_Yes_No1", the second item.
                    dg_display.ComboCellList(m_intFeedArea, 1) = Language("PP_Yes_No" & ind)
                Next

                For ind = PressureUnits.NODATA To PressureUnits.W_KG_M2
                    dg_display.ComboCellList(m_intStaticPressureUnitRow, 1) = Language("PP_Pressure_Unit" & ind)
                Next

                For ind = 0 To 12
                    dg_display.ComboCellList(m_intHistoryResolutionRow, 1) = Language("PP_Install_Setup_His_Res" & ind)

                Next

                For ind = 1 To 4
                    dg_display.ComboCellList(m_intGrowingZonesRow, 1) = ind.ToString
                Next

                dg_display.CellPresentation(m_intWindSpeedRow, 1) = New DataGridViewComboBoxCell
                For ind = 0 To 4
                    dg_display.ComboCellList(m_intWindSpeedRow, 1) = Language("PP_WindSpeedUnit" & ind)
                Next

            ' Case Else covers any type not named above. InitializeTable gives such types the
            ' 12-row layout, and column 0 is not locked in this branch.
            Case Else
                dg_display.CellPresentation(m_intTemperatureUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intStaticPressureUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intFanAirCapacityUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intLengthUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intWeightUnitRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intMinimumVentRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intTunnelRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intHistoryResolutionRow, 1) = New DataGridViewComboBoxCell
                dg_display.CellPresentation(m_intGrowingZonesRow, 1) = New DataGridViewComboBoxCell


                dg_display.TheDataGrid.Rows(0).Cells(1).ReadOnly = True
                dg_display.TheDataGrid.Rows(0).Cells(1).Style.BackColor = Color.LightGray

                For ind = 0 To 1
                    dg_display.ComboCellList(m_intTemperatureUnitRow, 1) = Language("PP_Temp_Unit" & ind)
                    dg_display.ComboCellList(m_intFanAirCapacityUnitRow, 1) = Language("PP_Capacity_Unit" & ind)
                    dg_display.ComboCellList(m_intLengthUnitRow, 1) = Language("PP_Length_Unit" & ind)
                    dg_display.ComboCellList(m_intWeightUnitRow, 1) = Language("PP_Weight_Unit" & ind)
                    dg_display.ComboCellList(m_intMinimumVentRow, 1) = Language("PP_Yes_No" & ind)
                    dg_display.ComboCellList(m_intTunnelRow, 1) = Language("PP_Yes_No" & ind)
                Next

                For ind = PressureUnits.NODATA To PressureUnits.W_KG_M2
                    dg_display.ComboCellList(m_intStaticPressureUnitRow, 1) = Language("PP_Pressure_Unit" & ind)
                Next

                For ind = 0 To 12
                    dg_display.ComboCellList(m_intHistoryResolutionRow, 1) = Language("PP_Install_Setup_His_Res" & ind)

                Next

                For ind = 1 To 4
                    dg_display.ComboCellList(m_intGrowingZonesRow, 1) = ind.ToString
                Next

                ' The wind-speed option count follows the same memory-version 9 rule as the P_PLUS
                ' case above.
                dg_display.CellPresentation(m_intWindSpeedRow, 1) = New DataGridViewComboBoxCell
                If m_intMemoryVersion >= 9 Then
                    For ind = 0 To 4
                        dg_display.ComboCellList(m_intWindSpeedRow, 1) = Language("PP_WindSpeedUnit" & ind)
                    Next
                Else
                    For ind = 0 To 3
                        dg_display.ComboCellList(m_intWindSpeedRow, 1) = Language("PP_WindSpeedUnit" & ind)
                    Next
                End If

        End Select


        Return True
    End Function

    ''' <summary>
    ''' The row count must be the highest row index in use plus one. For example, history resolution
    ''' on row 12 needs 13 rows.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        ' Column 0 holds the labels and column 1 the values in every layout, so only the row count
        ' varies below.
        m_intTableTotalColumns = 2

        Select Case Table_Version
            Case 1
                ' Version 1 has a single layout, rows 0 to 10 from the field defaults, for every
                ' controller type and memory version.
                m_intTableTotalRows = 11


            Case 2
                Select Case Me.PlatinumType
                    Case ControllerType.TARGET_P_PLUS, ControllerType.TARGET_PC_PLUS
                        m_intTableTotalRows = 11
                    ' The extra natural-ventilation row at memory version 17 pushes history
                    ' resolution to 11, so 12 rows are needed; otherwise 11.
                    Case ControllerType.TARGET_WEA_PLUS, ControllerType.TARGET_AC_PLUS, ControllerType.TARGET_3G, ControllerType.TARGET_3G_ITALY, ControllerType.TARGET_AC_PP, ControllerType.TARGET_AC_PUR
                        If m_intMemoryVersion >= 17 Then
                            m_intTableTotalRows = 12
                        Else
                            m_intTableTotalRows = 11
                        End If

                    Case Else
                        ' Types without their own case here, for example TARGET_PIG_PLUS and
                        ' TARGET_FOR_P_PLUS, get 12 rows, matching the Case Else layout whose
                        ' history row is 11.
                        m_intTableTotalRows = 12

                End Select


            Case 3
                Select Case Me.PlatinumType

                    ' Wind speed at row 3 and no growing-zones row: history resolution ends at row
                    ' 10, so 11 rows.
                    Case ControllerType.TARGET_P_PLUS, ControllerType.TARGET_PC_PLUS
                        m_intTableTotalRows = 11
                    ' Within this case the memory-version test does not change the result. Both
                    ' arms give 11 rows for TARGET_3G and TARGET_3G_ITALY and 12 for
                    ' TARGET_WEA_PLUS and TARGET_AC_PLUS.
                    Case ControllerType.TARGET_WEA_PLUS, ControllerType.TARGET_AC_PLUS, ControllerType.TARGET_3G, ControllerType.TARGET_3G_ITALY
                        If m_intMemoryVersion >= 17 Then
                            ' 3G layouts end at history resolution row 10 with no wind-speed row,
                            ' so they stay at 11 rows even at memory version 17.
                            If ((Me.PlatinumType = ControllerType.TARGET_3G_ITALY) Or (Me.PlatinumType = ControllerType.TARGET_3G)) Then
                                m_intTableTotalRows = 11
                            Else
                                m_intTableTotalRows = 12
                            End If
                        ElseIf ((Me.PlatinumType = ControllerType.TARGET_3G_ITALY) Or (Me.PlatinumType = ControllerType.TARGET_3G)) Then
                            m_intTableTotalRows = 11
                        Else
                            m_intTableTotalRows = 12
                        End If
                    ' Feed area on row 11 and history resolution on row 12 give 13 rows.
                    Case ControllerType.TARGET_BRE_PP6_16, ControllerType.TARGET_FLORA_PLUS, ControllerType.TARGET_AC_PP, ControllerType.TARGET_AC_PUR
                        m_intTableTotalRows = 13
                    Case Else
                        ' Any other type, for example TARGET_PIG_PLUS or TARGET_FOR_P_PLUS, gets
                        ' 12 rows, matching the 12-row Case Else layout of InitializeTable version
                        ' 3.
                        m_intTableTotalRows = 12

                End Select

        End Select
    End Sub

    ''' <summary>
    ''' For a Table_Version other than 1 to 3 nothing is written. UpdateHelpArray and
    ''' UpdateChangesMonitorTracker are not called either, because each version method calls them
    ''' itself at its end.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Select Case Table_Version
            Case 1
                ConvertDataFromStructureToDataTableVer_1(dg_table)
            Case 2
                ConvertDataFromStructureToDataTableVer_2(dg_table)
            Case 3
                ConvertDataFromStructureToDataTableVer_3(dg_table)
        End Select
    End Sub


    Public Sub ConvertDataFromStructureToDataTableVer_1(ByRef dg_table As datagridTable)
        Dim i As Integer
        ' Label i goes to row i, regardless of the row fields. For version 1 the 11 labels cover
        ' rows 0 to 10, the full grid that SetRowsAndColsNum sizes.
        For i = 0 To m_strListParamLanguage.Count - 1
            dg_table.AddData(Language(m_strListParamLanguage(i)), i, 0)
        Next

        ' VentMode is shown only. It is keyed like the other labels, so VentMode 2 looks up
        ' "PP_Vent_Mode2".
        dg_table.AddData(Language("PP_Vent_Mode" & CInt(m_objProgramSetup.VentMode)), m_intVentilationModeRow, 1)
        dg_table.AddData(Language("PP_Temp_Unit" & CInt(m_objProgramSetup.TemperatureUnit)), m_intTemperatureUnitRow, 1)
        dg_table.AddData(Language("PP_Pressure_Unit" & CInt(m_objProgramSetup.PressureUnit)), m_intStaticPressureUnitRow, 1)


        ' A CapacityUnit of 0 shows the text of "PP_Capacity_Unit0", the first of the two combo
        ' items PrepareGridForDisplayVer_1 adds to this row.
        dg_table.AddData(Language("PP_Capacity_Unit" & CInt(m_objProgramSetup.CapacityUnit)), m_intFanAirCapacityUnitRow, 1)
        dg_table.AddData(Language("PP_Length_Unit" & CInt(m_objProgramSetup.LengthUnit)), m_intLengthUnitRow, 1)
        dg_table.AddData(Language("PP_Weight_Unit" & CInt(m_objProgramSetup.WeightUnit)), m_intWeightUnitRow, 1)
        ' Written as plain text so that UpdateStruct can read the number straight back from
        ' dg_table.
        dg_table.AddData(m_objProgramSetup.GrowingZone.ToString, m_intGrowingZonesRow, 1)
        dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.MinimumVentilation)), m_intMinimumVentRow, 1)
        dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.TunnelVentilation)), m_intTunnelRow, 1)
        ' A HistoryResolution of 12 looks up "PP_Install_Setup_His_Res12", the 13th and last combo
        ' item. A value of 13 or more builds a key that is not in that list.
        dg_table.AddData(Language("PP_Install_Setup_His_Res" & CInt(m_objProgramSetup.HistoryResolution)), m_intHistoryResolutionRow, 1)
        ' Both calls run after every cell is filled. Moving them above the AddData calls would
        ' have them see a partly filled table.
        UpdateHelpArray(dg_table)
        UpdateChangesMonitorTracker(dg_table)
    End Sub

    Public Sub ConvertDataFromStructureToDataTableVer_2(ByRef dg_table As datagridTable)
        Dim i As Integer
        Select Case Me.PlatinumType
            Case ControllerType.TARGET_P_PLUS, ControllerType.TARGET_PC_PLUS
                ' The label list must line up with the row indexes set in InitializeTable for this
                ' type. m_strListParamLanguage_Pig places Setup12 on the wind-speed row 3.
                For i = 0 To m_strListParamLanguage_Pig.Count - 1
                    dg_table.AddData(Language(m_strListParamLanguage_Pig(i)), i, 0)
                Next

                dg_table.AddData(Language("PP_Vent_Mode" & CInt(m_objProgramSetup.VentMode)), m_intVentilationModeRow, 1)
                dg_table.AddData(Language("PP_Temp_Unit" & CInt(m_objProgramSetup.TemperatureUnit)), m_intTemperatureUnitRow, 1)
                dg_table.AddData(Language("PP_Pressure_Unit" & CInt(m_objProgramSetup.PressureUnit)), m_intStaticPressureUnitRow, 1)
                ' SpeedUnit 3 is shown as the "PP_WindSpeedUnit3" text. The version 2 combo for
                ' this layout lists "PP_WindSpeedUnit0" to "PP_WindSpeedUnit4".
                dg_table.AddData(Language("PP_WindSpeedUnit" & CInt(m_objProgramSetup.SpeedUnit)), m_intWindSpeedRow, 1)
                dg_table.AddData(Language("PP_Capacity_Unit" & CInt(m_objProgramSetup.CapacityUnit)), m_intFanAirCapacityUnitRow, 1)
                dg_table.AddData(Language("PP_Length_Unit" & CInt(m_objProgramSetup.LengthUnit)), m_intLengthUnitRow, 1)
                dg_table.AddData(Language("PP_Weight_Unit" & CInt(m_objProgramSetup.WeightUnit)), m_intWeightUnitRow, 1)
                dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.MinimumVentilation)), m_intMinimumVentRow, 1)
                ' Natural ventilation is written here on row 8. No PrepareGridForDisplay method
                ' makes that row a combo, so the Yes/No text stays a plain cell value.
                dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.NaturalVentilation)), m_intNaturalVentilationRow, 1)
                dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.TunnelVentilation)), m_intTunnelRow, 1)
                dg_table.AddData(Language("PP_Install_Setup_His_Res" & CInt(m_objProgramSetup.HistoryResolution)), m_intHistoryResolutionRow, 1)
            Case ControllerType.TARGET_WEA_PLUS, ControllerType.TARGET_AC_PLUS, ControllerType.TARGET_PIG_PLUS, ControllerType.TARGET_AC_PP, ControllerType.TARGET_AC_PUR
                ' At memory version 17 the 12-label list includes the natural-ventilation row.
                ' Before it, the 11-label _STD list omits that row, and NaturalVentilation is not
                ' shown.
                If m_intMemoryVersion >= 17 Then
                    ' From memory version 17, the 12 labels of _ALL fill rows 0 to 11 one to one
                    ' with the rows InitializeTable assigns for this group.
                    For i = 0 To m_strListParamLanguage_ALL.Count - 1
                        dg_table.AddData(Language(m_strListParamLanguage_ALL(i)), i, 0)
                    Next

                    dg_table.AddData(Language("PP_Vent_Mode" & CInt(m_objProgramSetup.VentMode)), m_intVentilationModeRow, 1)
                    dg_table.AddData(Language("PP_Temp_Unit" & CInt(m_objProgramSetup.TemperatureUnit)), m_intTemperatureUnitRow, 1)
                    dg_table.AddData(Language("PP_Pressure_Unit" & CInt(m_objProgramSetup.PressureUnit)), m_intStaticPressureUnitRow, 1)
                    dg_table.AddData(Language("PP_WindSpeedUnit" & CInt(m_objProgramSetup.SpeedUnit)), m_intWindSpeedRow, 1)

                    dg_table.AddData(Language("PP_Capacity_Unit" & CInt(m_objProgramSetup.CapacityUnit)), m_intFanAirCapacityUnitRow, 1)
                    dg_table.AddData(Language("PP_Length_Unit" & CInt(m_objProgramSetup.LengthUnit)), m_intLengthUnitRow, 1)
                    dg_table.AddData(Language("PP_Weight_Unit" & CInt(m_objProgramSetup.WeightUnit)), m_intWeightUnitRow, 1)

                    ' GrowingZone 3 is written as "3", one of the four plain-number combo items. A
                    ' value outside 1 to 4 still shows as its number but is not among those items.
                    dg_table.AddData(m_objProgramSetup.GrowingZone.ToString, m_intGrowingZonesRow, 1)

                    dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.MinimumVentilation)), m_intMinimumVentRow, 1)
                    dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.NaturalVentilation)), m_intNaturalVentilationRow, 1)
                    dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.TunnelVentilation)), m_intTunnelRow, 1)
                    dg_table.AddData(Language("PP_Install_Setup_His_Res" & CInt(m_objProgramSetup.HistoryResolution)), m_intHistoryResolutionRow, 1)

                Else

                    For i = 0 To m_strListParamLanguage_STD.Count - 1
                        dg_table.AddData(Language(m_strListParamLanguage_STD(i)), i, 0)
                    Next

                    dg_table.AddData(Language("PP_Vent_Mode" & CInt(m_objProgramSetup.VentMode)), m_intVentilationModeRow, 1)
                    dg_table.AddData(Language("PP_Temp_Unit" & CInt(m_objProgramSetup.TemperatureUnit)), m_intTemperatureUnitRow, 1)
                    dg_table.AddData(Language("PP_Pressure_Unit" & CInt(m_objProgramSetup.PressureUnit)), m_intStaticPressureUnitRow, 1)
                    dg_table.AddData(Language("PP_WindSpeedUnit" & CInt(m_objProgramSetup.SpeedUnit)), m_intWindSpeedRow, 1)

                    dg_table.AddData(Language("PP_Capacity_Unit" & CInt(m_objProgramSetup.CapacityUnit)), m_intFanAirCapacityUnitRow, 1)
                    dg_table.AddData(Language("PP_Length_Unit" & CInt(m_objProgramSetup.LengthUnit)), m_intLengthUnitRow, 1)
                    dg_table.AddData(Language("PP_Weight_Unit" & CInt(m_objProgramSetup.WeightUnit)), m_intWeightUnitRow, 1)

                    dg_table.AddData(m_objProgramSetup.GrowingZone.ToString, m_intGrowingZonesRow, 1)

                    dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.MinimumVentilation)), m_intMinimumVentRow, 1)
                    dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.TunnelVentilation)), m_intTunnelRow, 1)
                    dg_table.AddData(Language("PP_Install_Setup_His_Res" & CInt(m_objProgramSetup.HistoryResolution)), m_intHistoryResolutionRow, 1)

                End If
            ' The 3G labels have no wind-speed entry, and no SpeedUnit value is written, matching
            ' the 3G layout.
            Case ControllerType.TARGET_3G, ControllerType.TARGET_3G_ITALY
                For i = 0 To m_strListParamLanguage_3G.Count - 1
                    dg_table.AddData(Language(m_strListParamLanguage_3G(i)), i, 0)
                Next

                dg_table.AddData(Language("PP_Vent_Mode" & CInt(m_objProgramSetup.VentMode)), m_intVentilationModeRow, 1)
                dg_table.AddData(Language("PP_Temp_Unit" & CInt(m_objProgramSetup.TemperatureUnit)), m_intTemperatureUnitRow, 1)
                dg_table.AddData(Language("PP_Pressure_Unit" & CInt(m_objProgramSetup.PressureUnit)), m_intStaticPressureUnitRow, 1)

                dg_table.AddData(Language("PP_Capacity_Unit" & CInt(m_objProgramSetup.CapacityUnit)), m_intFanAirCapacityUnitRow, 1)
                dg_table.AddData(Language("PP_Length_Unit" & CInt(m_objProgramSetup.LengthUnit)), m_intLengthUnitRow, 1)
                dg_table.AddData(Language("PP_Weight_Unit" & CInt(m_objProgramSetup.WeightUnit)), m_intWeightUnitRow, 1)

                dg_table.AddData(m_objProgramSetup.GrowingZone.ToString, m_intGrowingZonesRow, 1)

                dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.MinimumVentilation)), m_intMinimumVentRow, 1)
                dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.TunnelVentilation)), m_intTunnelRow, 1)
                dg_table.AddData(Language("PP_Install_Setup_His_Res" & CInt(m_objProgramSetup.HistoryResolution)), m_intHistoryResolutionRow, 1)

            Case Else
                ' Types with no case here, for example TARGET_FOR_P_PLUS, are labelled with the 12
                ' keys of _ALL over rows 0 to 11, the Case Else rows InitializeTable gives them.
                For i = 0 To m_strListParamLanguage_ALL.Count - 1
                    dg_table.AddData(Language(m_strListParamLanguage_ALL(i)), i, 0)
                Next

                dg_table.AddData(Language("PP_Vent_Mode" & CInt(m_objProgramSetup.VentMode)), m_intVentilationModeRow, 1)
                dg_table.AddData(Language("PP_Temp_Unit" & CInt(m_objProgramSetup.TemperatureUnit)), m_intTemperatureUnitRow, 1)
                dg_table.AddData(Language("PP_Pressure_Unit" & CInt(m_objProgramSetup.PressureUnit)), m_intStaticPressureUnitRow, 1)
                dg_table.AddData(Language("PP_WindSpeedUnit" & CInt(m_objProgramSetup.SpeedUnit)), m_intWindSpeedRow, 1)

                dg_table.AddData(Language("PP_Capacity_Unit" & CInt(m_objProgramSetup.CapacityUnit)), m_intFanAirCapacityUnitRow, 1)
                dg_table.AddData(Language("PP_Length_Unit" & CInt(m_objProgramSetup.LengthUnit)), m_intLengthUnitRow, 1)
                dg_table.AddData(Language("PP_Weight_Unit" & CInt(m_objProgramSetup.WeightUnit)), m_intWeightUnitRow, 1)
                dg_table.AddData(m_objProgramSetup.GrowingZone.ToString, m_intGrowingZonesRow, 1)
                dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.MinimumVentilation)), m_intMinimumVentRow, 1)
                dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.TunnelVentilation)), m_intTunnelRow, 1)
                dg_table.AddData(Language("PP_Install_Setup_His_Res" & CInt(m_objProgramSetup.HistoryResolution)), m_intHistoryResolutionRow, 1)


        End Select

        UpdateHelpArray(dg_table)
        UpdateChangesMonitorTracker(dg_table)
    End Sub

    Public Sub ConvertDataFromStructureToDataTableVer_3(ByRef dg_table As datagridTable)
        Dim i As Integer
        Select Case Me.PlatinumType
            Case ControllerType.TARGET_P_PLUS, ControllerType.TARGET_PC_PLUS
                ' Same 11-row layout as in table version 2: no growing-zones value is written
                ' here.
                For i = 0 To m_strListParamLanguage_Pig.Count - 1
                    dg_table.AddData(Language(m_strListParamLanguage_Pig(i)), i, 0)
                Next

                dg_table.AddData(Language("PP_Vent_Mode" & CInt(m_objProgramSetup.VentMode)), m_intVentilationModeRow, 1)
                dg_table.AddData(Language("PP_Temp_Unit" & CInt(m_objProgramSetup.TemperatureUnit)), m_intTemperatureUnitRow, 1)
                dg_table.AddData(Language("PP_Pressure_Unit" & CInt(m_objProgramSetup.PressureUnit)), m_intStaticPressureUnitRow, 1)
                dg_table.AddData(Language("PP_WindSpeedUnit" & CInt(m_objProgramSetup.SpeedUnit)), m_intWindSpeedRow, 1)
                dg_table.AddData(Language("PP_Capacity_Unit" & CInt(m_objProgramSetup.CapacityUnit)), m_intFanAirCapacityUnitRow, 1)
                dg_table.AddData(Language("PP_Length_Unit" & CInt(m_objProgramSetup.LengthUnit)), m_intLengthUnitRow, 1)
                dg_table.AddData(Language("PP_Weight_Unit" & CInt(m_objProgramSetup.WeightUnit)), m_intWeightUnitRow, 1)
                dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.MinimumVentilation)), m_intMinimumVentRow, 1)
                dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.TunnelVentilation)), m_intTunnelRow, 1)
                dg_table.AddData(Language("PP_Install_Setup_His_Res" & CInt(m_objProgramSetup.HistoryResolution)), m_intHistoryResolutionRow, 1)
            Case ControllerType.TARGET_WEA_PLUS, ControllerType.TARGET_AC_PLUS
                ' WEA_PLUS and AC_PLUS get the same labels and the same values in version 3 at
                ' every memory version, unlike the version 2 split at 17.
                For i = 0 To m_strListParamLanguage_ALL.Count - 1
                    dg_table.AddData(Language(m_strListParamLanguage_ALL(i)), i, 0)
                Next

                dg_table.AddData(Language("PP_Vent_Mode" & CInt(m_objProgramSetup.VentMode)), m_intVentilationModeRow, 1)
                dg_table.AddData(Language("PP_Temp_Unit" & CInt(m_objProgramSetup.TemperatureUnit)), m_intTemperatureUnitRow, 1)
                dg_table.AddData(Language("PP_Pressure_Unit" & CInt(m_objProgramSetup.PressureUnit)), m_intStaticPressureUnitRow, 1)
                dg_table.AddData(Language("PP_WindSpeedUnit" & CInt(m_objProgramSetup.SpeedUnit)), m_intWindSpeedRow, 1)
                dg_table.AddData(Language("PP_Capacity_Unit" & CInt(m_objProgramSetup.CapacityUnit)), m_intFanAirCapacityUnitRow, 1)
                dg_table.AddData(Language("PP_Length_Unit" & CInt(m_objProgramSetup.LengthUnit)), m_intLengthUnitRow, 1)
                dg_table.AddData(Language("PP_Weight_Unit" & CInt(m_objProgramSetup.WeightUnit)), m_intWeightUnitRow, 1)
                dg_table.AddData(m_objProgramSetup.GrowingZone.ToString, m_intGrowingZonesRow, 1)
                dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.MinimumVentilation)), m_intMinimumVentRow, 1)
                ' In version 3 only this case and the feed-area case write a NaturalVentilation
                ' value. The P_PLUS, 3G and Case Else branches write none.
                dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.NaturalVentilation)), m_intNaturalVentilationRow, 1)
                dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.TunnelVentilation)), m_intTunnelRow, 1)
                dg_table.AddData(Language("PP_Install_Setup_His_Res" & CInt(m_objProgramSetup.HistoryResolution)), m_intHistoryResolutionRow, 1)
            ' The 13-label list covers the feed-area row at 11; FeedArea is shown as Yes/No.
            Case ControllerType.TARGET_FLORA_PLUS, ControllerType.TARGET_BRE_PP6_16, ControllerType.TARGET_AC_PP, ControllerType.TARGET_AC_PUR
                'FLORA Need to have column feed area

                For i = 0 To m_strListParamLanguage_BRE_PP6_16.Count - 1
                    dg_table.AddData(Language(m_strListParamLanguage_BRE_PP6_16(i)), i, 0)
                Next

                dg_table.AddData(Language("PP_Vent_Mode" & CInt(m_objProgramSetup.VentMode)), m_intVentilationModeRow, 1)
                dg_table.AddData(Language("PP_Temp_Unit" & CInt(m_objProgramSetup.TemperatureUnit)), m_intTemperatureUnitRow, 1)
                dg_table.AddData(Language("PP_Pressure_Unit" & CInt(m_objProgramSetup.PressureUnit)), m_intStaticPressureUnitRow, 1)
                dg_table.AddData(Language("PP_WindSpeedUnit" & CInt(m_objProgramSetup.SpeedUnit)), m_intWindSpeedRow, 1)
                dg_table.AddData(Language("PP_Capacity_Unit" & CInt(m_objProgramSetup.CapacityUnit)), m_intFanAirCapacityUnitRow, 1)
                dg_table.AddData(Language("PP_Length_Unit" & CInt(m_objProgramSetup.LengthUnit)), m_intLengthUnitRow, 1)
                dg_table.AddData(Language("PP_Weight_Unit" & CInt(m_objProgramSetup.WeightUnit)), m_intWeightUnitRow, 1)
                dg_table.AddData(m_objProgramSetup.GrowingZone.ToString, m_intGrowingZonesRow, 1)
                dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.MinimumVentilation)), m_intMinimumVentRow, 1)
                dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.NaturalVentilation)), m_intNaturalVentilationRow, 1)
                dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.TunnelVentilation)), m_intTunnelRow, 1)
                ' FeedArea is written to its own row, and history resolution then follows on row
                ' 12.
                dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.FeedArea)), m_intFeedArea, 1)
                dg_table.AddData(Language("PP_Install_Setup_His_Res" & CInt(m_objProgramSetup.HistoryResolution)), m_intHistoryResolutionRow, 1)
            Case ControllerType.TARGET_3G, ControllerType.TARGET_3G_ITALY
                For i = 0 To m_strListParamLanguage_3G.Count - 1
                    dg_table.AddData(Language(m_strListParamLanguage_3G(i)), i, 0)
                Next

                dg_table.AddData(Language("PP_Vent_Mode" & CInt(m_objProgramSetup.VentMode)), m_intVentilationModeRow, 1)
                dg_table.AddData(Language("PP_Temp_Unit" & CInt(m_objProgramSetup.TemperatureUnit)), m_intTemperatureUnitRow, 1)
                dg_table.AddData(Language("PP_Pressure_Unit" & CInt(m_objProgramSetup.PressureUnit)), m_intStaticPressureUnitRow, 1)

                dg_table.AddData(Language("PP_Capacity_Unit" & CInt(m_objProgramSetup.CapacityUnit)), m_intFanAirCapacityUnitRow, 1)
                dg_table.AddData(Language("PP_Length_Unit" & CInt(m_objProgramSetup.LengthUnit)), m_intLengthUnitRow, 1)
                dg_table.AddData(Language("PP_Weight_Unit" & CInt(m_objProgramSetup.WeightUnit)), m_intWeightUnitRow, 1)

                dg_table.AddData(m_objProgramSetup.GrowingZone.ToString, m_intGrowingZonesRow, 1)

                dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.MinimumVentilation)), m_intMinimumVentRow, 1)
                dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.TunnelVentilation)), m_intTunnelRow, 1)
                dg_table.AddData(Language("PP_Install_Setup_His_Res" & CInt(m_objProgramSetup.HistoryResolution)), m_intHistoryResolutionRow, 1)
            Case Else
                ' Any type without a case, for example TARGET_PIG_PLUS, gets the 12-label list
                ' over the Case Else rows, with wind speed written on row 3 and history resolution
                ' on row 11.
                For i = 0 To m_strListParamLanguage_ALL.Count - 1
                    dg_table.AddData(Language(m_strListParamLanguage_ALL(i)), i, 0)
                Next

                dg_table.AddData(Language("PP_Vent_Mode" & CInt(m_objProgramSetup.VentMode)), m_intVentilationModeRow, 1)
                dg_table.AddData(Language("PP_Temp_Unit" & CInt(m_objProgramSetup.TemperatureUnit)), m_intTemperatureUnitRow, 1)
                dg_table.AddData(Language("PP_Pressure_Unit" & CInt(m_objProgramSetup.PressureUnit)), m_intStaticPressureUnitRow, 1)
                dg_table.AddData(Language("PP_WindSpeedUnit" & CInt(m_objProgramSetup.SpeedUnit)), m_intWindSpeedRow, 1)
                dg_table.AddData(Language("PP_Capacity_Unit" & CInt(m_objProgramSetup.CapacityUnit)), m_intFanAirCapacityUnitRow, 1)
                dg_table.AddData(Language("PP_Length_Unit" & CInt(m_objProgramSetup.LengthUnit)), m_intLengthUnitRow, 1)
                dg_table.AddData(Language("PP_Weight_Unit" & CInt(m_objProgramSetup.WeightUnit)), m_intWeightUnitRow, 1)
                dg_table.AddData(m_objProgramSetup.GrowingZone.ToString, m_intGrowingZonesRow, 1)
                dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.MinimumVentilation)), m_intMinimumVentRow, 1)
                dg_table.AddData(Language("PP_Yes_No" & CInt(m_objProgramSetup.TunnelVentilation)), m_intTunnelRow, 1)
                dg_table.AddData(Language("PP_Install_Setup_His_Res" & CInt(m_objProgramSetup.HistoryResolution)), m_intHistoryResolutionRow, 1)


        End Select

        UpdateHelpArray(dg_table)
        UpdateChangesMonitorTracker(dg_table)
    End Sub

    ''' <summary>
    ''' A literal False is passed to the ByRef parameter, so nothing a version method sets in
    ''' AbortTransmit reaches this method's caller.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Table_Version
            Case 1
                UpdateStructVer_1(dg_table, dg_display, False)
            Case 2
                UpdateStructVer_2(dg_table, dg_display, False)
            Case 3
                UpdateStructVer_3(dg_table, dg_display, False)

        End Select
    End Sub

    Public Sub UpdateStructVer_1(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Fields are assigned in the same order CopyDataForTransmitVer_1 packs them, from
        ' TemperatureUnit through WeightUnit, so the two methods can be compared line by line.
        m_objProgramSetup.TemperatureUnit = dg_display.Item(m_intTemperatureUnitRow, 1)
        m_objProgramSetup.PressureUnit = dg_display.Item(m_intStaticPressureUnitRow, 1)

        ' The growing-zones cell holds GrowingZone.ToString, so its text is the value itself. It
        ' is read from dg_table, while the other rows hold translated labels and are read back
        ' through dg_display.
        m_objProgramSetup.GrowingZone = dg_table(m_intGrowingZonesRow, 1)
        m_objProgramSetup.MinimumVentilation = dg_display.Item(m_intMinimumVentRow, 1)
        m_objProgramSetup.NaturalVentilation = dg_display.Item(m_intNaturalVentilationRow, 1)
        m_objProgramSetup.TunnelVentilation = dg_display.Item(m_intTunnelRow, 1)

        m_objProgramSetup.HistoryResolution = dg_display.Item(m_intHistoryResolutionRow, 1)
        m_objProgramSetup.LengthUnit = dg_display.Item(m_intLengthUnitRow, 1)
        m_objProgramSetup.CapacityUnit = dg_display.Item(m_intFanAirCapacityUnitRow, 1)
        m_objProgramSetup.WeightUnit = dg_display.Item(m_intWeightUnitRow, 1)

    End Sub

    Public Sub UpdateStructVer_2(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Me.PlatinumType
            ' This layout has no growing-zones row, so GrowingZone keeps its loaded value and is
            ' still packed by CopyDataForTransmitVer_2. Its rows are those of table version 3.
            Case ControllerType.TARGET_P_PLUS, ControllerType.TARGET_PC_PLUS
                ' Only two arguments are passed, so UpdateStructVer_3 uses its own default for
                ' AbortTransmit.
                UpdateStructVer_3(dg_table, dg_display)

            Case ControllerType.TARGET_WEA_PLUS, ControllerType.TARGET_AC_PLUS, ControllerType.TARGET_PIG_PLUS, ControllerType.TARGET_AC_PP, ControllerType.TARGET_AC_PUR
                ' From memory version 17 all eleven version 2 fields are read, NaturalVentilation
                ' from row 9 included. The assignments follow the order CopyDataForTransmitVer_2
                ' packs them.
                If m_intMemoryVersion >= 17 Then
                    m_objProgramSetup.TemperatureUnit = dg_display.Item(m_intTemperatureUnitRow, 1)
                    m_objProgramSetup.PressureUnit = dg_display.Item(m_intStaticPressureUnitRow, 1)

                    m_objProgramSetup.GrowingZone = dg_table(m_intGrowingZonesRow, 1)
                    m_objProgramSetup.MinimumVentilation = dg_display.Item(m_intMinimumVentRow, 1)
                    m_objProgramSetup.NaturalVentilation = dg_display.Item(m_intNaturalVentilationRow, 1)
                    m_objProgramSetup.TunnelVentilation = dg_display.Item(m_intTunnelRow, 1)

                    m_objProgramSetup.HistoryResolution = dg_display.Item(m_intHistoryResolutionRow, 1)
                    m_objProgramSetup.LengthUnit = dg_display.Item(m_intLengthUnitRow, 1)
                    m_objProgramSetup.CapacityUnit = dg_display.Item(m_intFanAirCapacityUnitRow, 1)
                    m_objProgramSetup.WeightUnit = dg_display.Item(m_intWeightUnitRow, 1)

                    m_objProgramSetup.SpeedUnit = dg_display.Item(m_intWindSpeedRow, 1)
                Else
                    ' Below memory version 17 NaturalVentilation is not read, so the value loaded
                    ' into m_objProgramSetup is packed as the 5th field unchanged.
                    m_objProgramSetup.TemperatureUnit = dg_display.Item(m_intTemperatureUnitRow, 1)
                    m_objProgramSetup.PressureUnit = dg_display.Item(m_intStaticPressureUnitRow, 1)

                    m_objProgramSetup.GrowingZone = dg_table(m_intGrowingZonesRow, 1)
                    m_objProgramSetup.MinimumVentilation = dg_display.Item(m_intMinimumVentRow, 1)
                    m_objProgramSetup.TunnelVentilation = dg_display.Item(m_intTunnelRow, 1)

                    m_objProgramSetup.HistoryResolution = dg_display.Item(m_intHistoryResolutionRow, 1)
                    m_objProgramSetup.LengthUnit = dg_display.Item(m_intLengthUnitRow, 1)
                    m_objProgramSetup.CapacityUnit = dg_display.Item(m_intFanAirCapacityUnitRow, 1)
                    m_objProgramSetup.WeightUnit = dg_display.Item(m_intWeightUnitRow, 1)

                    m_objProgramSetup.SpeedUnit = dg_display.Item(m_intWindSpeedRow, 1)

                End If

            ' Nothing is read back for these types, so the loaded values are what gets packed.
            Case ControllerType.TARGET_3G, ControllerType.TARGET_3G_ITALY


            Case ControllerType.TARGET_FOR_P_PLUS

            Case Else
                ' Types with no case here, such as TARGET_FLORA_PLUS and TARGET_BRE_PP6_16, read
                ' all eleven version 2 fields from the 12-row Case Else layout: wind speed from
                ' row 3, natural ventilation from row 9 and history resolution from row 11.
                m_objProgramSetup.TemperatureUnit = dg_display.Item(m_intTemperatureUnitRow, 1)
                m_objProgramSetup.PressureUnit = dg_display.Item(m_intStaticPressureUnitRow, 1)

                m_objProgramSetup.GrowingZone = dg_table(m_intGrowingZonesRow, 1)
                m_objProgramSetup.MinimumVentilation = dg_display.Item(m_intMinimumVentRow, 1)
                m_objProgramSetup.NaturalVentilation = dg_display.Item(m_intNaturalVentilationRow, 1)
                m_objProgramSetup.TunnelVentilation = dg_display.Item(m_intTunnelRow, 1)

                m_objProgramSetup.HistoryResolution = dg_display.Item(m_intHistoryResolutionRow, 1)
                m_objProgramSetup.LengthUnit = dg_display.Item(m_intLengthUnitRow, 1)
                m_objProgramSetup.CapacityUnit = dg_display.Item(m_intFanAirCapacityUnitRow, 1)
                m_objProgramSetup.WeightUnit = dg_display.Item(m_intWeightUnitRow, 1)

                m_objProgramSetup.SpeedUnit = dg_display.Item(m_intWindSpeedRow, 1)

        End Select

    End Sub

    Public Sub UpdateStructVer_3(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Me.PlatinumType
            ' This layout has no growing-zones row, so GrowingZone keeps its loaded value and is
            ' still packed by CopyDataForTransmitVer_3.
            Case ControllerType.TARGET_P_PLUS, ControllerType.TARGET_PC_PLUS
                ' P_PLUS and PC_PLUS read ten fields, every version 3 field except GrowingZone and
                ' FeedArea, from the 11-row layout: wind speed from row 3, natural ventilation
                ' from row 8 and history resolution from row 10.
                m_objProgramSetup.TemperatureUnit = dg_display.Item(m_intTemperatureUnitRow, 1)
                m_objProgramSetup.PressureUnit = dg_display.Item(m_intStaticPressureUnitRow, 1)

                m_objProgramSetup.MinimumVentilation = dg_display.Item(m_intMinimumVentRow, 1)
                m_objProgramSetup.NaturalVentilation = dg_display.Item(m_intNaturalVentilationRow, 1)
                m_objProgramSetup.TunnelVentilation = dg_display.Item(m_intTunnelRow, 1)

                m_objProgramSetup.HistoryResolution = dg_display.Item(m_intHistoryResolutionRow, 1)
                m_objProgramSetup.LengthUnit = dg_display.Item(m_intLengthUnitRow, 1)
                m_objProgramSetup.CapacityUnit = dg_display.Item(m_intFanAirCapacityUnitRow, 1)
                m_objProgramSetup.WeightUnit = dg_display.Item(m_intWeightUnitRow, 1)
                m_objProgramSetup.SpeedUnit = dg_display.Item(m_intWindSpeedRow, 1)
            Case ControllerType.TARGET_WEA_PLUS, ControllerType.TARGET_AC_PLUS
                ' Inside this case PlatinumType is WEA_PLUS or AC_PLUS, so the inner test is True
                ' only for WEA_PLUS. Both inner arms and the arm below 17 read the same fields
                ' from the same rows, so the result depends neither on memory version nor on which
                ' of the two types is set.
                If m_intMemoryVersion >= 17 Then
                    If ((Me.PlatinumType = ControllerType.TARGET_AC_PUR) Or (Me.PlatinumType = ControllerType.TARGET_WEA_PLUS)) Then
                        m_objProgramSetup.TemperatureUnit = dg_display.Item(m_intTemperatureUnitRow, 1)
                        m_objProgramSetup.PressureUnit = dg_display.Item(m_intStaticPressureUnitRow, 1)
                        m_objProgramSetup.GrowingZone = dg_table(m_intGrowingZonesRow, 1)

                        m_objProgramSetup.MinimumVentilation = dg_display.Item(m_intMinimumVentRow, 1)
                        m_objProgramSetup.NaturalVentilation = dg_display.Item(m_intNaturalVentilationRow, 1)
                        m_objProgramSetup.TunnelVentilation = dg_display.Item(m_intTunnelRow, 1)

                        m_objProgramSetup.HistoryResolution = dg_display.Item(m_intHistoryResolutionRow, 1)
                        m_objProgramSetup.LengthUnit = dg_display.Item(m_intLengthUnitRow, 1)
                        m_objProgramSetup.CapacityUnit = dg_display.Item(m_intFanAirCapacityUnitRow, 1)
                        m_objProgramSetup.WeightUnit = dg_display.Item(m_intWeightUnitRow, 1)
                        m_objProgramSetup.SpeedUnit = dg_display.Item(m_intWindSpeedRow, 1)
                    Else
                        m_objProgramSetup.TemperatureUnit = dg_display.Item(m_intTemperatureUnitRow, 1)
                        m_objProgramSetup.PressureUnit = dg_display.Item(m_intStaticPressureUnitRow, 1)

                        m_objProgramSetup.GrowingZone = dg_table(m_intGrowingZonesRow, 1)
                        m_objProgramSetup.MinimumVentilation = dg_display.Item(m_intMinimumVentRow, 1)
                        m_objProgramSetup.NaturalVentilation = dg_display.Item(m_intNaturalVentilationRow, 1)
                        m_objProgramSetup.TunnelVentilation = dg_display.Item(m_intTunnelRow, 1)

                        m_objProgramSetup.HistoryResolution = dg_display.Item(m_intHistoryResolutionRow, 1)
                        m_objProgramSetup.LengthUnit = dg_display.Item(m_intLengthUnitRow, 1)
                        m_objProgramSetup.CapacityUnit = dg_display.Item(m_intFanAirCapacityUnitRow, 1)
                        m_objProgramSetup.WeightUnit = dg_display.Item(m_intWeightUnitRow, 1)
                        m_objProgramSetup.SpeedUnit = dg_display.Item(m_intWindSpeedRow, 1)
                    End If


                Else

                    m_objProgramSetup.TemperatureUnit = dg_display.Item(m_intTemperatureUnitRow, 1)
                    m_objProgramSetup.PressureUnit = dg_display.Item(m_intStaticPressureUnitRow, 1)

                    m_objProgramSetup.GrowingZone = dg_table(m_intGrowingZonesRow, 1)
                    m_objProgramSetup.MinimumVentilation = dg_display.Item(m_intMinimumVentRow, 1)
                    m_objProgramSetup.NaturalVentilation = dg_display.Item(m_intNaturalVentilationRow, 1)
                    m_objProgramSetup.TunnelVentilation = dg_display.Item(m_intTunnelRow, 1)

                    m_objProgramSetup.HistoryResolution = dg_display.Item(m_intHistoryResolutionRow, 1)
                    m_objProgramSetup.LengthUnit = dg_display.Item(m_intLengthUnitRow, 1)
                    m_objProgramSetup.CapacityUnit = dg_display.Item(m_intFanAirCapacityUnitRow, 1)
                    m_objProgramSetup.WeightUnit = dg_display.Item(m_intWeightUnitRow, 1)
                    m_objProgramSetup.SpeedUnit = dg_display.Item(m_intWindSpeedRow, 1)


                End If

            ' These types alone read FeedArea back from the grid. The other version 3 types pack
            ' FeedArea as loaded.
            Case ControllerType.TARGET_FLORA_PLUS, ControllerType.TARGET_BRE_PP6_16, ControllerType.TARGET_AC_PP, ControllerType.TARGET_AC_PUR
                ' This case reads the full version 3 set, all twelve packed fields, from the grid.
                m_objProgramSetup.TemperatureUnit = dg_display.Item(m_intTemperatureUnitRow, 1)
                m_objProgramSetup.PressureUnit = dg_display.Item(m_intStaticPressureUnitRow, 1)

                m_objProgramSetup.GrowingZone = dg_table(m_intGrowingZonesRow, 1)
                m_objProgramSetup.MinimumVentilation = dg_display.Item(m_intMinimumVentRow, 1)
                m_objProgramSetup.NaturalVentilation = dg_display.Item(m_intNaturalVentilationRow, 1)
                m_objProgramSetup.TunnelVentilation = dg_display.Item(m_intTunnelRow, 1)

                m_objProgramSetup.HistoryResolution = dg_display.Item(m_intHistoryResolutionRow, 1)
                m_objProgramSetup.LengthUnit = dg_display.Item(m_intLengthUnitRow, 1)
                m_objProgramSetup.CapacityUnit = dg_display.Item(m_intFanAirCapacityUnitRow, 1)
                m_objProgramSetup.WeightUnit = dg_display.Item(m_intWeightUnitRow, 1)

                ' SpeedUnit and FeedArea are read last, in the same order CopyDataForTransmitVer_3
                ' appends them as fields 11 and 12.
                m_objProgramSetup.SpeedUnit = dg_display.Item(m_intWindSpeedRow, 1)

                'FLORA
                m_objProgramSetup.FeedArea = dg_display.Item(m_intFeedArea, 1)
            ' Nothing is read back for these types in table version 3; the packed values are the
            ' loaded ones.
            Case ControllerType.TARGET_3G, ControllerType.TARGET_3G_ITALY


            Case ControllerType.TARGET_FOR_P_PLUS

            Case Else
                ' Unlisted types, for example TARGET_PIG_PLUS, read eleven fields from the 12-row
                ' Case Else layout. FeedArea is not read, so it is packed as loaded.
                m_objProgramSetup.TemperatureUnit = dg_display.Item(m_intTemperatureUnitRow, 1)
                m_objProgramSetup.PressureUnit = dg_display.Item(m_intStaticPressureUnitRow, 1)

                m_objProgramSetup.GrowingZone = dg_table(m_intGrowingZonesRow, 1)
                m_objProgramSetup.MinimumVentilation = dg_display.Item(m_intMinimumVentRow, 1)
                m_objProgramSetup.NaturalVentilation = dg_display.Item(m_intNaturalVentilationRow, 1)
                m_objProgramSetup.TunnelVentilation = dg_display.Item(m_intTunnelRow, 1)

                m_objProgramSetup.HistoryResolution = dg_display.Item(m_intHistoryResolutionRow, 1)
                m_objProgramSetup.LengthUnit = dg_display.Item(m_intLengthUnitRow, 1)
                m_objProgramSetup.CapacityUnit = dg_display.Item(m_intFanAirCapacityUnitRow, 1)
                m_objProgramSetup.WeightUnit = dg_display.Item(m_intWeightUnitRow, 1)
                m_objProgramSetup.SpeedUnit = dg_display.Item(m_intWindSpeedRow, 1)

        End Select
    End Sub

#Region "Value Validation"
    ''' <summary>
    ''' No range check is done here. The editable cells are combo boxes filled from the lists in
    ''' PrepareGridForDisplay, and the row is only handed to CheckChange.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ' col_num is not passed on. The row alone identifies the edited setting, since column 1 is
        ' the only value column.
        CheckChange(row_num, dg_table)
    End Sub

#End Region

    ''' <summary>
    ''' m_objProgramSetup is the one variable this table exposes.
    ''' </summary>
    Public Overrides Sub UpdateVariables(ByRef VariablesList As System.Collections.Generic.List(Of Object))
        ' List.Add appends, so each call adds m_objProgramSetup again. A list that is passed in
        ' twice ends up holding it twice.
        VariablesList.Add(m_objProgramSetup)
    End Sub

End Class
