' For version 5 tables only, fills a five-column data table and styles its grid so that just two
' columns show: left-aligned read-only labels and centred values. Some values use combo boxes
' whose items come from Language lookups, some rows are headers, and some values show one decimal
' place. The combo_rows, header_rows_list and Decimal_rows lists drive this styling.
' SetRowsAndColsNum sets the column counts that the hiding loop relies on.
Imports System.Windows.Forms

Partial Public Class ControlSettings_8C
    Inherits SolnoLio.cSmartTable

#Region "Public Methods"
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        ' Other versions leave the grid unchanged.
        If (Me.Table_Version = 5) Then
            Return DisplayDataGridVer5(dg_display)
        Else
            Return True
        End If

    End Function

#End Region

#Region "Private Methods"
    Private Function DisplayDataGridVer5(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim i, j, t As Integer
        Dim cmb_def As DalnoMex.combo_def

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        ' Only columns 0 (label) and 1 (value) stay visible, matching two displayed of five
        ' columns.
        For i = 2 To dg_display.TheDataGrid.Columns.Count - 1 Step 1
            dg_display.TheDataGrid.Columns(i).Visible = False
        Next

        ' Each combo definition's grid_row gets a combo cell in the value column; every cell is
        ' placed before any item list is filled.
        For i = 0 To combo_rows.Count - 1 Step 1
            cmb_def = CType(combo_rows(i), DalnoMex.combo_def)
            dg_display.CellPresentation(cmb_def.grid_row, 1) = New DataGridViewComboBoxCell
        Next

        For i = 0 To combo_rows.Count - 1 Step 1
            cmb_def = CType(combo_rows(i), DalnoMex.combo_def)
            ' The bound is inclusive, so nof_combo_rows + 1 entries are read; with 2 the keys are
            ' name & "0", name & "1", name & "2".
            For t = 0 To cmb_def.nof_combo_rows Step 1
                ' Each key is the definition's name with the index t appended.
                dg_display.ComboCellList(cmb_def.grid_row, 1) = Language(cmb_def.name & t)
            Next
        Next

        For i = 0 To header_rows_list.Count - 1 Step 1
            dg_display.SetRowAsHeader(header_rows_list(i), 0)
        Next

        For j = 0 To Decimal_rows.Count - 1 Step 1
            ' One decimal place, so 12.34 shows as 12.3.
            dg_display.CellFormat(CInt(Decimal_rows(j)), 1) = "{0:0.0}"
        Next

        Return (True)

    End Function

#End Region

#Region "Table content functions"
    Public Overrides Sub SetRowsAndColsNum()
        ' Five columns in total with two shown, so columns 2 to 4 are the ones hidden during
        ' display.
        Me.m_intTableTotalColumns = 5
        Me.m_intNumberOFColumnsToDisplay = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        ' Other versions leave dg_table as it was passed in.
        If (Me.Table_Version = 5) Then UpdateDataGridVer5(dg_table)
    End Sub

#End Region

End Class
