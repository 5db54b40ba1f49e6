' Sets up a two-column parameter grid for the system parameters table and fills its data table,
' choosing a routine by Table_Version and vent mode. PrepareGridForDisplay hands the grid to one
' display builder. For versions 5 and 6 the builders use fixed row numbers for combo cells, header
' rows and number formats; from version 7 on they read combo_rows, header_rows_list and
' Decimal_rows. SetRowsAndColsNum works out the row total for the same version and mode pairs.
' ConvertDataFromStructureToDataTable picks the matching Update routine and then refreshes the
' help array.
Option Strict Off
Option Explicit On
Imports System.Math
Imports VB = Microsoft.VisualBasic
Partial Public Class SystemParameters
	Inherits SolnoLio.cPlatinumTable

    'DISPLAY DATA GRID
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' Version 6 in a non-pitch mode reuses the version 5 S layout. A version below 5 matches
        ' no branch, so the function returns the Boolean default, False, and the grid is left
        ' untouched.
        If Table_Version = 5 Then
            If m_enumVentMode = DalnoMex.VentMode.PITCH Then
                PrepareGridForDisplay = DisplayDataGridVer5P(dg_display)
            Else
                PrepareGridForDisplay = DisplayDataGridVer5S(dg_display)
            End If
        ElseIf Table_Version = 6 Then
            If m_enumVentMode = DalnoMex.VentMode.PITCH Then
                PrepareGridForDisplay = DisplayDataGridVer6P(dg_display)
            Else
                PrepareGridForDisplay = DisplayDataGridVer5S(dg_display)
            End If
        ElseIf Table_Version >= 7 Then
            ' One builder serves both vent modes from version 7 on, because the row layout comes
            ' from the class's lists and not from fixed numbers.
            PrepareGridForDisplay = DisplayDataGridVer7(dg_display)
        End If

    End Function

    'DISPLAY DATA GRID
    Private Function DisplayDataGridVer5P(ByRef dg_display As DalnoMex.datagridDisplay)

        ' Column 0 holds the parameter labels and is left-aligned and read-only. Only column 1,
        ' the centred value column, takes input.
        dg_display.ColumnAlignment(0) = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' These value cells become combo boxes. The list entries added below go to exactly these
        ' rows, so a row added here needs matching ComboCellList assignments.
        dg_display.CellPresentation(7, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(15, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(18, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(21, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(22, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(23, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(68, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(78, 1) = New System.Windows.Forms.DataGridViewComboBoxCell

        Dim i As Integer
        'SET THE HEADLINES ROWS AS HEADER
        For i = 0 To Me.header_rows.Length - 1
            dg_display.SetRowAsHeader(Me.header_rows(i), 0)
        Next

        ' Each pass assigns one localized entry per combo, and the key is built from a prefix and
        ' the index. Passes 0 and 1 therefore use keys "PP_Yes_No0" and "PP_Yes_No1".
        For i = 0 To 1

            dg_display.ComboCellList(15, 1) = Language.Item("PP_Yes_No" & CStr(i))
            dg_display.ComboCellList(21, 1) = Language.Item("PP_Yes_No" & CStr(i))
            dg_display.ComboCellList(22, 1) = Language.Item("PP_Yes_No" & CStr(i))
            dg_display.ComboCellList(78, 1) = Language.Item("PP_Yes_No" & CStr(i))

            dg_display.ComboCellList(23, 1) = Language.Item("PP_Min_Vent_Press_Combo" & CStr(i))
        Next
        ' Row 18 gets two entries in this order: the outside text in upper case, then the inside
        ' text as it stands.
        dg_display.ComboCellList(18, 1) = Language.Item("PP_Out").ToString.ToUpper
        dg_display.ComboCellList(18, 1) = Language.Item("PP_Inside")
        ' Row 7 gets three minimum-vent entries, for indices 0 to 2. The feeder row gets entries
        ' only for i = 1 and 2, so m_strListActiveFeeder(0) is not offered in this layout.
        For i = 0 To 2
            dg_display.ComboCellList(7, 1) = Language.Item("PP_Min_Vent_Combo" & CStr(i))
            If i > 0 Then
                dg_display.ComboCellList(68, 1) = Me.m_strListActiveFeeder(i)
            End If
        Next
        ' "{0:0.0}" shows one decimal place, so 12.34 displays as "12.3".
        dg_display.CellFormat(1, 1) = "{0:0.0}"
        dg_display.CellFormat(2, 1) = "{0:0.0}"
        dg_display.CellFormat(3, 1) = "{0:0.0}"
        dg_display.CellFormat(4, 1) = "{0:0.0}"
        dg_display.CellFormat(6, 1) = "{0:0.0}"
        dg_display.CellFormat(8, 1) = "{0:0.0}"
        dg_display.CellFormat(10, 1) = "{0:0.0}"
        dg_display.CellFormat(11, 1) = "{0:0.0}"
        dg_display.CellFormat(17, 1) = "{0:0.0}"
        dg_display.CellFormat(24, 1) = "{0:0.0}"
        dg_display.CellFormat(25, 1) = "{0:0.0}"
        dg_display.CellFormat(35, 1) = "{0:0.0}"
        dg_display.CellFormat(36, 1) = "{0:0.0}"
        dg_display.CellFormat(48, 1) = "{0:0.0}"
        dg_display.CellFormat(49, 1) = "{0:0.0}"
        dg_display.CellFormat(54, 1) = "{0:0.0}"
        dg_display.CellFormat(55, 1) = "{0:0.0}"
        dg_display.CellFormat(70, 1) = "{0:0.0}"
        dg_display.CellFormat(71, 1) = "{0:0.0}"

        ' These two rows show whole numbers only, so 12.6 displays as "13".
        dg_display.CellFormat(66, 1) = "{0:0}"
        dg_display.CellFormat(67, 1) = "{0:0}"
        Return True

    End Function
    'DISPLAY DATA GRID
    Private Function DisplayDataGridVer6P(ByRef dg_display As DalnoMex.datagridDisplay)

        ' Same layout as the version 5 pitch builder except for the rows after 48. For example,
        ' rows 49, 54, 70 and 78 there become 52, 57, 73 and 81 here. This three-row shift matches
        ' the three rows SetRowsAndColsNum adds for version 6.
        dg_display.ColumnAlignment(0) = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        dg_display.CellPresentation(7, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(15, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(18, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(21, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(22, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(23, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(71, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(81, 1) = New System.Windows.Forms.DataGridViewComboBoxCell

        Dim i As Integer
        'SET THE HEADLINES ROWS AS HEADER
        For i = 0 To Me.header_rows.Length - 1
            dg_display.SetRowAsHeader(Me.header_rows(i), 0)
        Next

        For i = 0 To 1

            dg_display.ComboCellList(15, 1) = Language.Item("PP_Yes_No" & CStr(i))
            dg_display.ComboCellList(21, 1) = Language.Item("PP_Yes_No" & CStr(i))
            dg_display.ComboCellList(22, 1) = Language.Item("PP_Yes_No" & CStr(i))
            dg_display.ComboCellList(81, 1) = Language.Item("PP_Yes_No" & CStr(i))

            dg_display.ComboCellList(23, 1) = Language.Item("PP_Min_Vent_Press_Combo" & CStr(i))
        Next

        ' As in version 5, the feeder combo (here row 71) skips index 0 of m_strListActiveFeeder.
        For i = 0 To 2
            dg_display.ComboCellList(7, 1) = Language.Item("PP_Min_Vent_Combo" & CStr(i))
            If i > 0 Then
                dg_display.ComboCellList(71, 1) = Me.m_strListActiveFeeder(i)
            End If

        Next

        ' Row 18 offers three upper-cased choices here, adding attic to outside and inside.
        dg_display.ComboCellList(18, 1) = Language.Item("PP_Out").ToString.ToUpper
        dg_display.ComboCellList(18, 1) = Language.Item("PP_Inside").ToString.ToUpper
        dg_display.ComboCellList(18, 1) = Language.Item("PP_Attic").ToString.ToUpper

        dg_display.CellFormat(1, 1) = "{0:0.0}"
        dg_display.CellFormat(2, 1) = "{0:0.0}"
        dg_display.CellFormat(3, 1) = "{0:0.0}"
        dg_display.CellFormat(4, 1) = "{0:0.0}"
        dg_display.CellFormat(6, 1) = "{0:0.0}"
        dg_display.CellFormat(8, 1) = "{0:0.0}"
        dg_display.CellFormat(10, 1) = "{0:0.0}"
        dg_display.CellFormat(11, 1) = "{0:0.0}"
        dg_display.CellFormat(17, 1) = "{0:0.0}"
        dg_display.CellFormat(24, 1) = "{0:0.0}"
        dg_display.CellFormat(25, 1) = "{0:0.0}"
        dg_display.CellFormat(35, 1) = "{0:0.0}"
        dg_display.CellFormat(36, 1) = "{0:0.0}"
        dg_display.CellFormat(48, 1) = "{0:0.0}"
        dg_display.CellFormat(51, 1) = "{0:0.0}"
        dg_display.CellFormat(52, 1) = "{0:0.0}"
        dg_display.CellFormat(57, 1) = "{0:0.0}"
        dg_display.CellFormat(58, 1) = "{0:0.0}"
        dg_display.CellFormat(73, 1) = "{0:0.0}"
        dg_display.CellFormat(74, 1) = "{0:0.0}"

        ' Rows 69 and 70 are whole-number fields, the version 5 rows 66 and 67 shifted by three.
        dg_display.CellFormat(69, 1) = "{0:0}"
        dg_display.CellFormat(70, 1) = "{0:0}"
        Return True

    End Function

    ''' <summary>
    ''' Builds the grid from data instead of fixed row numbers. Each combo_def in combo_rows names a
    ''' grid row, a language key prefix and a count. Header rows and one-decimal rows come from
    ''' header_rows_list and Decimal_rows.
    ''' </summary>
    Private Function DisplayDataGridVer7(ByRef dg_display As DalnoMex.datagridDisplay)

        Dim combo_def As DalnoMex.combo_def

        dg_display.ColumnAlignment(0) = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        Dim i As Integer
        Dim j As Integer
        'Insert combos
        For i = 0 To Me.combo_rows.Count - 1
            combo_def = CType(Me.combo_rows(i), DalnoMex.combo_def)
            ' All combo cells are created in a first pass, before any list entries are added in
            ' the second pass.
            dg_display.CellPresentation(combo_def.grid_row, 1) = New System.Windows.Forms.DataGridViewComboBoxCell

        Next

        'INSERT COMBO LISTS
        'set combos list items
        Dim relay As modConsts.Relays
        For i = 0 To Me.combo_rows.Count - 1
            combo_def = CType(Me.combo_rows(i), DalnoMex.combo_def)
            ' relay is reset for every combo definition, so each relay combo builds its list from
            ' the start.
            relay = modConsts.Relays.NONE
            ' The loop is inclusive, so a combo gets nof_combo_rows + 1 entries; a count of 2
            ' gives entries for j = 0, 1 and 2.
            For j = 0 To combo_def.nof_combo_rows
                ' For "RelayCode_" at j = 0 this test fails and the entry comes from the Else
                ' branch as language key "RelayCode_0". From j = 1, relay starts at TUN_FAN1,
                ' passes through DalnoMex.Utilities.increase, and the integer result selects the
                ' relay text.
                If combo_def.name = "RelayCode_" And j > 0 Then
                    If relay = modConsts.Relays.NONE Then relay = modConsts.Relays.TUN_FAN1

                    dg_display.ComboCellList(combo_def.grid_row, 1) = Me.GetRelayLanguageString(CInt(DalnoMex.Utilities.increase(relay)))
                ElseIf combo_def.name = "PP_ActiveFeedBin" Then
                    ' Unlike the version 5 and 6 pitch builders, the feeder list here starts at
                    ' index 0.
                    dg_display.ComboCellList(combo_def.grid_row, 1) = Me.m_strListActiveFeeder(j)
                ElseIf combo_def.name = "PP_Out_In" Then
                    ' In/out choices come from m_listStrInOutAtticText by position, not from
                    ' language keys.
                    dg_display.ComboCellList(combo_def.grid_row, 1) = Me.m_listStrInOutAtticText(j)
                Else
                    ' Any other combo uses its name plus the index as the language key. A name of
                    ' "PP_Yes_No" with nof_combo_rows = 1 reads "PP_Yes_No0" and "PP_Yes_No1".
                    dg_display.ComboCellList(combo_def.grid_row, 1) = _
                        Language.Item(combo_def.name & CStr(j))
                End If
            Next
        Next
        'SET THE HEADER ROWS
        For i = 0 To Me.header_rows_list.Count - 1
            dg_display.SetRowAsHeader(Me.header_rows_list.Item(i), 0)
        Next

        For i = 0 To Me.Decimal_rows.Count - 1
            ' Only one-decimal formats are applied here; no row gets the whole-number format the
            ' version 5 and 6 builders use.
            dg_display.CellFormat(CInt(Me.Decimal_rows.Item(i)), 1) = "{0:0.0}"
        Next
        Return True
    End Function
    'DISPLAY DATA GRID
    Private Function DisplayDataGridVer5S(ByRef dg_display As DalnoMex.datagridDisplay)

        ' Non-pitch layout, also used for version 6 non-pitch tables. Its highest row is 65, which
        ' fits within the 66 base rows.
        dg_display.ColumnAlignment(0) = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        dg_display.CellPresentation(5, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(6, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(7, 1) = New System.Windows.Forms.DataGridViewComboBoxCell

        dg_display.CellPresentation(12, 1) = New System.Windows.Forms.DataGridViewComboBoxCell

        dg_display.CellPresentation(15, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(16, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(17, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(18, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(19, 1) = New System.Windows.Forms.DataGridViewComboBoxCell

        dg_display.CellPresentation(27, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(42, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(55, 1) = New System.Windows.Forms.DataGridViewComboBoxCell
        dg_display.CellPresentation(65, 1) = New System.Windows.Forms.DataGridViewComboBoxCell

        Dim i As Integer
        'SET THE HEADLINES ROWS AS HEADER
        For i = 0 To Me.header_rows.Length - 1
            dg_display.SetRowAsHeader(Me.header_rows(i), 0)
        Next

        ' Two-entry combos are filled together: yes/no rows, the minimum-vent pressure row 7,
        ' slow/fast row 12 and stop/continue row 27.
        For i = 0 To 1
            dg_display.ComboCellList(5, 1) = Language.Item("PP_Yes_No" & CStr(i))
            dg_display.ComboCellList(6, 1) = Language.Item("PP_Yes_No" & CStr(i))
            dg_display.ComboCellList(15, 1) = Language.Item("PP_Yes_No" & CStr(i))
            dg_display.ComboCellList(16, 1) = Language.Item("PP_Yes_No" & CStr(i))
            dg_display.ComboCellList(17, 1) = Language.Item("PP_Yes_No" & CStr(i))
            dg_display.ComboCellList(18, 1) = Language.Item("PP_Yes_No" & CStr(i))
            dg_display.ComboCellList(19, 1) = Language.Item("PP_Yes_No" & CStr(i))
            dg_display.ComboCellList(42, 1) = Language.Item("PP_Yes_No" & CStr(i))
            dg_display.ComboCellList(65, 1) = Language.Item("PP_Yes_No" & CStr(i))

            dg_display.ComboCellList(7, 1) = Language.Item("PP_Min_Vent_Press_Combo" & CStr(i))

            dg_display.ComboCellList(12, 1) = Language.Item("PP_Slow_Fast" & CStr(i))
            dg_display.ComboCellList(27, 1) = Language.Item("PP_Stop_Cont" & CStr(i))
        Next
        ' Unlike the pitch builders, all three feeder entries, indices 0 to 2, are offered on row
        ' 55.
        For i = 0 To 2

            dg_display.ComboCellList(55, 1) = Me.m_strListActiveFeeder(i)

        Next
        dg_display.CellFormat(1, 1) = "{0:0.0}"
        dg_display.CellFormat(2, 1) = "{0:0.0}"
        dg_display.CellFormat(23, 1) = "{0:0.0}"
        dg_display.CellFormat(29, 1) = "{0:0.0}"
        dg_display.CellFormat(32, 1) = "{0:0.0}"
        dg_display.CellFormat(33, 1) = "{0:0.0}"
        dg_display.CellFormat(57, 1) = "{0:0.0}"
        dg_display.CellFormat(58, 1) = "{0:0.0}"
        ' Rows 53 and 54 show whole numbers; the other formatted rows show one decimal.
        dg_display.CellFormat(53, 1) = "{0:0}"
        dg_display.CellFormat(54, 1) = "{0:0}"
        Return True

    End Function
    Public Overrides Sub SetRowsAndColsNum()
        ' The table holds five columns, but only the first two (label and value) are shown.
        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2
        'CHECK THE NUMBER OF ROWS
        m_intTableTotalRows = 66
        If m_enumVentMode = DalnoMex.VentMode.PITCH Then
            Me.m_intTableTotalRows = 79
        End If
        ' Worked totals: version 7 pitch is 79 + 3 + 2 = 84, version 11 pitch is 79 + 8 + 1 = 88,
        ' and version 8 non-pitch is 66 + 4 = 70. Versions 5 and 12 and above match no case and
        ' keep the base count.
        Select Case Me.Table_Version
            Case 6
                m_intTableTotalRows += 3
            Case 7
                m_intTableTotalRows += 3
                If m_enumVentMode = DalnoMex.VentMode.PITCH Then m_intTableTotalRows += 2
            Case 8, 9, 10
                m_intTableTotalRows += 4
                If m_enumVentMode = DalnoMex.VentMode.PITCH Then m_intTableTotalRows += 2
            Case 11
                m_intTableTotalRows += 8
                ' "+= +1" adds one row.
                If m_enumVentMode = DalnoMex.VentMode.PITCH Then m_intTableTotalRows += +1
        End Select

    End Sub

    ''' <summary>
    ''' Fills dg_table from the parameter structure using the same version and mode split as the
    ''' display, except that from version 7 on pitch and non-pitch have separate routines.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        If Me.Table_Version = 5 Then
            If m_enumVentMode = DalnoMex.VentMode.PITCH Then
                UpdateDataGridVer5P(dg_table)
            Else
                UpdateDataGridVer5S(dg_table)
            End If
        ElseIf Me.Table_Version = 6 Then
            If Me.VentMode = DalnoMex.VentMode.PITCH Then
                UpdateDataGridVer6P(dg_table)
            Else
                UpdateDataGridVer5S(dg_table)
            End If
        ElseIf Me.Table_Version >= 7 Then
            If Me.VentMode = DalnoMex.VentMode.PITCH Then
                UpdateDataGridVer7P(dg_table)
            Else
                UpdateDataGridVer7S(dg_table)
            End If
        End If
        ' UpdateHelpArray runs after every branch, and also runs when no update routine matched (a
        ' version below 5).
        UpdateHelpArray(dg_table)

    End Sub


End Class
