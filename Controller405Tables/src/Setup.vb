Imports DalnoMex
Imports Ralsator
''' <summary>
''' Installation settings grid: one parameter per row, its value in column 1. Rows 0 to 10 map to
''' fixed install_setup fields, so the row order here, in ConvertDataFromStructureToDataTable and in
''' UpdateStruct must match.
''' </summary>
Public Class Setup
    Inherits Ralsator.Setup

    ''' ----------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    '''  This function is intended to be overridden in order to determine Class's data
    ''' </summary>
    ''' ----------------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub
    ''' ----------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' This method populates the provided datagridDisplay with specific cell presenetation or cell list
    ''' </summary>
    ''' <param name="dg_display">The DataGridDisplay object thats needs be populated</param>
    ''' <returns>True on success false otherwise</returns>
    ''' ----------------------------------------------------------------------------------------------------------------------------
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        'always show the parameter name read only
        dg_display.CellPresentation(1, 1) = New DataGridViewComboBoxCell
        ' Row 6 (growing zone) gets no combo box. It stays free text and is range-checked in
        ' ValueValidation instead.
        dg_display.CellPresentation(2, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(3, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(4, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(5, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(7, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(8, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(9, 1) = New DataGridViewComboBoxCell
        dg_display.CellPresentation(10, 1) = New DataGridViewComboBoxCell

        ' Row 0 only shows the vent mode. It is locked and grayed because UpdateStruct never
        ' writes Vent_Mode back.
        dg_display.TheDataGrid.Rows(0).Cells(1).ReadOnly = True
        dg_display.TheDataGrid.Rows(0).Cells(1).Style.BackColor = Color.LightGray

        'temp_unit
        For i As Integer = 0 To 1
            ' Each entry's key suffix is the stored code, so entries are added in ascending order
            ' to keep list position equal to the value in install_setup. These rows offer two
            ' codes, 0 and 1.
            dg_display.ComboCellList(1, 1) = Language("PP_Temp_Unit" & i)
            'Capacity_unit
            dg_display.ComboCellList(3, 1) = Language("PP_Capacity_Unit" & i)
            'Length_Unit
            dg_display.ComboCellList(4, 1) = Language("PP_Length_Unit" & i)
            'Weight_Unit
            dg_display.ComboCellList(5, 1) = Language("PP_Weight_Unit" & i)

            'MinimumVent
            dg_display.ComboCellList(7, 1) = Language("PP_Yes_No" & i)
            'Natural
            dg_display.ComboCellList(8, 1) = Language("PP_Yes_No" & i)
            'Tunnel
            dg_display.ComboCellList(9, 1) = Language("PP_Yes_No" & i)
        Next
        ' Six pressure units, codes 0 to 5. Concatenating the enum with & gives its number, so the
        ' keys run from PP_Pressure_Unit0 to PP_Pressure_Unit5.
        For i As PressureUnits = CType(0, PressureUnits) To CType(5, PressureUnits)
            dg_display.ComboCellList(2, 1) = Language("PP_Pressure_Unit" & i)
        Next

        ' Thirteen history choices, codes 0 to 12.
        For i As Integer = 0 To 12
            'History_Setup
            dg_display.ComboCellList(10, 1) = Language("PP_Install_Setup_His_Res" & i)
        Next

        Return True
    End Function


    ''' ----------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' This method converts the data from the data structure to the data table
    ''' </summary>
    ''' <param name="dg_table">The DataTable that provides the format to be filled</param>
    ''' ----------------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)

        ' Row labels are 1-based: row 0 reads PP_Instl_Setup1.
        For i As Integer = 0 To m_intTableTotalRows - 1
            'First column

            dg_table.AddData(Language("PP_Instl_Setup" & i + 1), i, 0)
        Next
        ' Each stored code selects its text by suffix; for example, Temp_Unit = 1 shows
        ' PP_Temp_Unit1. A code outside the ranges listed in PrepareGridForDisplay has no matching
        ' combo entry.
        dg_table.AddData(Language("PP_Vent_Mode" & install_setup.Vent_Mode), 0, 1)

        dg_table.AddData(Language("PP_Temp_Unit" & install_setup.Temp_Unit), 1, 1)
        dg_table.AddData(Language("PP_Pressure_Unit" & install_setup.Pressure_Unit), 2, 1)
        dg_table.AddData(Language("PP_Capacity_Unit" & install_setup.Capacity_unit), 3, 1)
        dg_table.AddData(Language("PP_Length_Unit" & install_setup.Length_Unit), 4, 1)
        dg_table.AddData(Language("PP_Weight_Unit" & install_setup.Weight_Unit), 5, 1)

        'Growing_Zone choose for PPM
        dg_table.AddData(install_setup.Growing_Zone, 6, 1)

        dg_table.AddData(Language("PP_Yes_No" & install_setup.MinimumVent), 7, 1)
        dg_table.AddData(Language("PP_Yes_No" & install_setup.C_Natural), 8, 1)
        dg_table.AddData(Language("PP_Yes_No" & install_setup.C_Tunnel), 9, 1)
        dg_table.AddData(Language("PP_Install_Setup_His_Res" & install_setup.History_Setup), 10, 1)
        ' Snapshot of the shown values. ValueValidation restores a rejected cell from it.
        UpdateHelpArray(dg_table)

    End Sub
    ''' ----------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' This method converts the data from data table to data grid
    ''' </summary>
    ''' <param name="dg_table">The DataTable that has the data</param>
    ''' <param name="dg_display">The DataGridDisplay that defines the way the data is displayed to the user</param>
    ''' ----------------------------------------------------------------------------------------------------------------------------
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' Each combo row is read back as a byte code. Only row 10 is checked for an empty cell.
        install_setup.Temp_Unit = CByte(dg_display(1, 1))
        install_setup.Pressure_Unit = CByte(dg_display(2, 1))
        install_setup.Capacity_unit = CByte(dg_display(3, 1))
        install_setup.Length_Unit = CByte(dg_display(4, 1))
        install_setup.Weight_Unit = CByte(dg_display(5, 1))
        ' Growing_Zone choose for PPM
        install_setup.Growing_Zone = CByte(dg_display(6, 1))

        install_setup.MinimumVent = CByte(dg_display(7, 1))
        install_setup.C_Natural = CByte(dg_display(8, 1))
        install_setup.C_Tunnel = CByte(dg_display(9, 1))
        ' An empty history cell is stored as 0 instead of being converted.
        If dg_display(10, 1) Is DBNull.Value Then 'history Setup
            install_setup.History_Setup = 0
        Else
            install_setup.History_Setup = CByte(dg_display(10, 1))
        End If

    End Sub
    ''' ----------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Checks the value of a specific cell in the datatable and if needed copy original value to the
    ''' </summary>
    ''' <param name="row_num">Ther row number of the selection</param>
    ''' <param name="col_num"> The column number of the selection</param>
    ''' <param name="dg_table">Reference to the Datatable</param>
    ''' ----------------------------------------------------------------------------------------------------------------------------
    Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        ' The bounds stay 0 unless a row case sets them.
        Dim min_value As Object = 0
        Dim max_value As Object = 0
        Dim cell_value As Object = dg_table(row_num, col_num)
        Select Case row_num
            Case 6 ' "PP_Grow_Zone"
                ' Growing_Zone choose for PPM
                If Not CheckMinus(cell_value) Or (Not IsNumeric(cell_value)) Then
                    ' A value that fails CheckMinus or is not numeric restores the previous value
                    ' with no message and skips the range check.
                    dg_table(row_num, col_num) = help_array(row_num, col_num)
                    Return
                Else
                    ' The growing zone accepts 1 to 4.
                    min_value = 1
                    max_value = 4
                End If
            ' All other rows are combo choices or locked, so they are not checked here.
            Case Else
                'Not within the tested parameters
                Return
        End Select
        ' An out-of-range value shows the bounds and reverts. For example, 5 for the growing zone
        ' is rejected and the last accepted value returns.
        If Not CheckMinMaxValue(cell_value, min_value, max_value) Then
            ShowMinMaxMsg(Language("PP_Message5"), min_value, max_value)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else 'if successful update array
            ' An accepted value becomes the new restore point for later rejections.
            help_array(row_num, col_num) = cell_value
        End If

    End Sub
End Class
