' Edits a controller's general scale settings table (command 132) in two grids. The upper grid
' holds sex mode, tare and weight sensitivity, uniformity, curve selection and, in table version
' 6, a skip-a-day choice; the lower grid holds one checkbox per day of the chosen cycle. Most
' public overrides dispatch on Table_Version 5 or 6 to a matching private method. CopyData moves
' data between the controller buffer and global_setting, ConvertDataFromStructureToDataTable moves
' it from global_setting into the upper grid, and UpdateStruct moves grid edits back. Ticked days
' are kept as bitmasks in weight_Days: UpdateDownGrid expands a mask into checkboxes, and
' ValidateDownGrid and CopyDataVer6 rebuild the mask from them.
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports SolnoLio
Imports DalnoMex
Public Class GlobalSetting
    Inherits cPlatinumTable

    ''' <summary>
    ''' Picks which weight_Days slot holds the active bitmask. WEEK_CYCLE and DAY_CYCLE are used as
    ''' array indexes, while NO_CYCLE (2) lies outside weight_Days and marks that no lower grid is
    ''' shown.
    ''' </summary>
    Private Enum Weight_Cycle
        WEEK_CYCLE = 0
        DAY_CYCLE = 1
        NO_CYCLE = 2
    End Enum

    ''' <summary>
    ''' Holds the values exchanged with the controller buffer; every grid load, grid save and copy
    ''' in this class reads or writes this one structure.
    ''' </summary>
    Private global_setting As GlobalSetting_Struct
    ''' <summary>
    ''' Seven localized skip-a-day captions filled by UpdateDataGridVer6, where the caption at index
    ''' n stands for Weight_Cycle byte n, so a caption's position is the stored value.
    ''' </summary>
    Dim skip_option(6) As String
    ''' <summary>
    ''' List copy of skip_option that ValueValidationVer6 searches with FindIndex to turn a chosen
    ''' caption back into its index.
    ''' </summary>
    Private skip_optionList As List(Of Object)
    ''' <summary>
    ''' Value FindValueIndexInArray compares against; it must be set just before each FindIndex call
    ''' because the predicate receives only the list item.
    ''' </summary>
    Private SearchedValue As Object

    ''' <summary>
    ''' Two bitmasks of ticked days, index 0 for the week cycle and index 1 for day cycles, so
    ''' switching between cycle kinds keeps each mask; bit n-1 stands for day column n.
    ''' </summary>
    Private weight_Days(1) As Byte
    Private selected_weight_cycle As Weight_Cycle
    ''' <summary>
    ''' Lower grid description handed to the framework; UpdateDownGrid rebuilds its cell definitions
    ''' and data, and ValidateDownGrid records the edited cell in it.
    ''' </summary>
    Private m_objDownGridProperties As New GridProperties

    ''' <summary>
    ''' Localized day names filled in InitializeTable and used, in index order, as the column
    ''' captions of a week cycle.
    ''' </summary>
    Private m_listStrDays As New List(Of String)

    ''' <summary>
    ''' Registers the table as command 132 with the upper grid header hidden, sending enabled and an
    ''' empty lower grid table that UpdateDownGrid fills later.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 132
        _ShowColumnsHeader = False
        enable_send_to = True
        m_boolShowDownGrid = True
        m_objDtForDownGrid = New DataTable
    End Sub


    ''' <summary>
    ''' Refreshes row count, column count and data from m_objDtForDownGrid only while a cycle is
    ''' selected; for NO_CYCLE it returns the properties as last set, whose Data UpdateDownGrid
    ''' leaves as Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property DownGridProperties As GridProperties
        Get
            If Not selected_weight_cycle = Weight_Cycle.NO_CYCLE Then
                m_objDownGridProperties.TotalColumns = m_objDtForDownGrid.Columns.Count
                m_objDownGridProperties.TotalRows = m_objDtForDownGrid.Rows.Count
                m_objDownGridProperties.Data = m_objDtForDownGrid
                m_objDownGridProperties.ShowColumnsHeaders = True
                m_objDownGridProperties.IsReadOnly = False
            End If
            Return m_objDownGridProperties
        End Get
    End Property

    ''' <summary>
    ''' The getter reads the Sexed_Or_Mixed byte in global_setting, so it reflects the last CopyData
    ''' or UpdateStruct.
    ''' </summary>
    Public Overrides Property ScaleMode As DalnoMex.ScaleMode
        Get
            Return CType(global_setting.Sexed_Or_Mixed, ScaleMode)
        End Get
        Set(value As DalnoMex.ScaleMode)
            m_enumScaleMode = value
        End Set
    End Property
    ''' <summary>
    ''' Asks the framework to call ValidateDownGrid when a lower grid cell edit ends, handling it
    ''' here with no action at the upper level.
    ''' </summary>
    Public Overrides Sub RegisterForGridEvents(ByRef TableGridEventListObject As System.Collections.Generic.List(Of DalnoMex.TableGridEventsHandlerDefinition))
        Dim downGridEventDefinition As New DalnoMex.TableGridEventsHandlerDefinition()
        downGridEventDefinition.GridEvent = DataGridViewEvents.CellEndEdit
        downGridEventDefinition.EventHandler = AddressOf ValidateDownGrid
        downGridEventDefinition.PerformActionInUpperLevel = False
        downGridEventDefinition.ActionToPerform = ActionToPerformInUpperLevel.None
        TableGridEventListObject.Add(downGridEventDefinition)
    End Sub

    ''' <summary>
    ''' Keeps the edited grid data and recomputes the active cycle's bitmask from the checkbox row.
    ''' Example: Weight_Cycle 2 gives columns 1 to 3; ticks in columns 1 and 3 give 1 + 4 = 5, which
    ''' is stored in weight_Days(DAY_CYCLE).
    ''' </summary>
    Private Sub ValidateDownGrid(ByVal DownGridData As DalnoMex.GridProperties)
        m_objDownGridProperties.EditedCellColumn = DownGridData.EditedCellColumn
        m_objDownGridProperties.EditedCellRow = DownGridData.EditedCellRow

        ' A Nothing data set keeps the table already held, so the mask is then read from the
        ' previous contents.
        If DownGridData.Data IsNot Nothing Then

            m_objDtForDownGrid = DownGridData.Data
        End If

        ' Starts from 0 and adds 2^(n-1) for each ticked day column n.
        Dim weight_power As Int16 = 0
        Dim weight_checker As Integer

        ' Day columns run from 1 to Weight_Cycle + 1 because column 0 holds the row caption; a
        ' week (Weight_Cycle 6) covers seven columns, giving a mask of at most 127.
        For cell_num As Int16 = 1 To global_setting.Weight_Cycle + 1
            weight_checker = m_objDtForDownGrid.Rows(0).Item(cell_num)
            If Not weight_checker = 0 Then
                ' The power is a Double, and the sum is narrowed back to Int16 on assignment.
                weight_power = weight_power + 2 ^ (cell_num - 1)
                If weight_power < 0 Then
                    weight_power = 0
                End If
            End If
        Next

        ' Only the active cycle's slot changes; the other kind's mask is left as it was.
        weight_Days(selected_weight_cycle) = weight_power

    End Sub


    ''' <summary>
    ''' After the base initialisation, appends the seven localized day names from keys
    ''' PP_Time_Date_Day0 to PP_Time_Date_Day6. The list is not cleared first, and UpdateDownGrid
    ''' reads only indexes 0 to 6.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)


        For iCounter As Integer = 0 To 6
            m_listStrDays.Add(CStr(Language("PP_Time_Date_Day" & CStr(iCounter))))
        Next

    End Sub
    ''' <summary>
    ''' Handles DataGridView data errors. A ConstraintException marks the row and cell with error
    ''' text and is logged, and after that every error is suppressed and its edit cancelled.
    ''' </summary>
    Private Sub HandleGridError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs)
        Dim dgv As DataGridView = CType(sender, DataGridView)

        If TypeOf e.Exception Is ConstraintException Then

            dgv.Rows(e.RowIndex).ErrorText = "an error"
            dgv.Rows(e.RowIndex).Cells(e.ColumnIndex).ErrorText = "an error"
            Utilities.WriteErrorToFile("Scale-GlobalSetting", "HandleGridError", m_intControllerID, TableCmd, "TypeOf (e.Exception) Is ConstraintException {A}", , True, "MainScreenGridError")
            e.ThrowException = False
        End If

        Dim rowIx As Integer
        Dim colIx As Integer
        Dim Row_Index As String
        Dim Column_Index As String


        If Not CObj(e.RowIndex) Is Nothing Then
            rowIx = e.RowIndex
            Row_Index = rowIx.ToString
        End If
        If Not CObj(e.ColumnIndex) Is Nothing Then
            colIx = e.ColumnIndex
            Column_Index = colIx.ToString
        End If


        ' Set for every error, not only constraint errors, so the grid keeps its previous value
        ' instead of raising.
        e.ThrowException = False
        e.Cancel = True
    End Sub


    ''' <summary>
    ''' Calls the copy routine matching Table_Version; any other version copies nothing but still
    ''' refreshes the curve selector below.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Me.Table_Version = 5 Then

            CopyDataVer5(data_direction)
        ElseIf Me.Table_Version = 6 Then
            CopyDataVer6(data_direction)

        End If

        'Bug#75768 same as bug #50539 in table PassiveModifyChicken
        m_enumCurveSelector = global_setting.Curve_select
    End Sub

    ''' <summary>
    ''' Moves the five version 5 fields between conv_buf and global_setting in the given direction;
    ''' the last argument is the field's element position in the buffer.
    ''' </summary>
    Private Sub CopyDataVer5(ByVal data_direction As DataDirection)

        Try

            Utilities.ElementConverter(conv_buf, global_setting.Sexed_Or_Mixed, data_direction, 1)
            Utilities.ElementConverter(conv_buf, global_setting.Tare_Sensitivity, data_direction, 2)
            Utilities.ElementConverter(conv_buf, global_setting.Weight_Sensitivity, data_direction, 3)
            Utilities.ElementConverter(conv_buf, global_setting.Uniformity, data_direction, 4)
            Utilities.ElementConverter(conv_buf, global_setting.Curve_select, data_direction, 5)


        Catch ex As Exception
            ' A conversion failure is shown to the user, and the fields after the failing one are
            ' left unconverted.
            MessageBox.Show(ex.Message, "GlobalSetting::CopyDataVer5")
        End Try
    End Sub


    ''' <summary>
    ''' Version 6 adds the cycle byte and the day and week masks as elements 6 to 8. Before sending,
    ''' the mask is rebuilt from the lower grid so unsaved ticks go out. After any copy, the cycle
    ''' kind and both cached masks are taken from the structure.
    ''' </summary>
    Private Sub CopyDataVer6(ByVal data_direction As DataDirection)

        Try
            ' Runs only when writing toward the controller with a cycle active; under NO_CYCLE the
            ' lower grid has no day columns to read.
            If data_direction = DataDirection.TableToControllerAppl And Not selected_weight_cycle = Weight_Cycle.NO_CYCLE Then

                Dim weight_checker As Integer
                Dim weight_power As Int16 = 0

                For cell_num As Int16 = 1 To global_setting.Weight_Cycle + 1
                    weight_checker = m_objDtForDownGrid.Rows(0).Item(cell_num)
                    If Not weight_checker = 0 Then
                        weight_power = weight_power + 2 ^ (cell_num - 1)
                        If weight_power < 0 Then
                            weight_power = 0
                        End If
                    End If
                Next
                ' Weight_Cycle 6 is the week option, whose mask goes to Weight_Week; any other
                ' value stores into Weight_Days, so the other kind's mask is sent as it was.
                If global_setting.Weight_Cycle = 6 Then
                    global_setting.Weight_Week = weight_power
                Else
                    global_setting.Weight_Days = weight_power
                End If
            End If

            Utilities.ElementConverter(conv_buf, global_setting.Sexed_Or_Mixed, data_direction, 1)
            Utilities.ElementConverter(conv_buf, global_setting.Tare_Sensitivity, data_direction, 2)
            Utilities.ElementConverter(conv_buf, global_setting.Weight_Sensitivity, data_direction, 3)
            Utilities.ElementConverter(conv_buf, global_setting.Uniformity, data_direction, 4)
            Utilities.ElementConverter(conv_buf, global_setting.Curve_select, data_direction, 5)
            Utilities.ElementConverter(conv_buf, global_setting.Weight_Cycle, data_direction, 6)
            Utilities.ElementConverter(conv_buf, global_setting.Weight_Days, data_direction, 7)
            Utilities.ElementConverter(conv_buf, global_setting.Weight_Week, data_direction, 8)

            ' Maps the stored byte to a cycle kind: 0 means no skipping and hides the lower grid,
            ' 6 means a week, and any other value is a day cycle.
            Select Case (global_setting.Weight_Cycle)
                Case 0
                    selected_weight_cycle = Weight_Cycle.NO_CYCLE
                    m_boolShowDownGrid = False
                Case 6
                    selected_weight_cycle = Weight_Cycle.WEEK_CYCLE
                Case Else
                    selected_weight_cycle = Weight_Cycle.DAY_CYCLE
            End Select

            ' Refreshes both cached masks so the lower grid shows the values just converted.
            weight_Days(Weight_Cycle.WEEK_CYCLE) = global_setting.Weight_Week
            weight_Days(Weight_Cycle.DAY_CYCLE) = global_setting.Weight_Days

        Catch ex As Exception
            MessageBox.Show(ex.Message, "GlobalSetting::CopyDataVer6")
        End Try
    End Sub

    ''' <summary>
    ''' Returns False for a version other than 5 or 6, because the function then ends without a
    ''' Return.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean

        If Me.Table_Version = 5 Then

            Return DisplayDataGridVer5(dg_display)
        ElseIf Me.Table_Version = 6 Then
            Return DisplayDataGridVer6(dg_display)
        End If

    End Function

    ''' <summary>
    ''' Makes the caption column read-only and turns row 0 (sex mode) and row 4 (curve selector)
    ''' into combo boxes; rows 1 to 3 are formatted as whole numbers.
    ''' </summary>
    Private Function DisplayDataGridVer5(ByRef dg_display As datagridDisplay) As Boolean
        Try
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

            dg_display.TheDataGrid.Columns(0).ReadOnly = True
            dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
            dg_display.CellPresentation(4, 1) = New DataGridViewComboBoxCell

            ' Entries are assigned in the order of the numeric suffixes that UpdateDataGridVer5
            ' appends to these same keys when it chooses the displayed text.
            dg_display.ComboCellList(0, 1) = Language("PP_Sexed_Mixed0")
            dg_display.ComboCellList(0, 1) = Language("PP_Sexed_Mixed1")
            dg_display.ComboCellList(4, 1) = Language("PP_Curve_Selector0")
            dg_display.ComboCellList(4, 1) = Language("PP_Curve_Selector1")
            dg_display.ComboCellList(4, 1) = Language("PP_Curve_Selector2")


            dg_display.CellFormat(1, 1) = "{0:0}"
            dg_display.CellFormat(2, 1) = "{0:0}"
            dg_display.CellFormat(3, 1) = "{0:0}"

            Return True

        Catch ex As Exception

            MessageBox.Show(ex.Message, "GlobalSetting::DisplayDataGrid")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Same layout as version 5, plus a combo box in row 5 for the skip-a-day choice.
    ''' </summary>
    Private Function DisplayDataGridVer6(ByRef dg_display As datagridDisplay) As Boolean

        Try
            dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
            dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

            dg_display.TheDataGrid.Columns(0).ReadOnly = True
            dg_display.CellPresentation(0, 1) = New DataGridViewComboBoxCell
            dg_display.CellPresentation(4, 1) = New DataGridViewComboBoxCell
            dg_display.CellPresentation(5, 1) = New DataGridViewComboBoxCell

            dg_display.ComboCellList(0, 1) = Language("PP_Sexed_Mixed0")
            dg_display.ComboCellList(0, 1) = Language("PP_Sexed_Mixed1")
            dg_display.ComboCellList(4, 1) = Language("PP_Curve_Selector0")
            dg_display.ComboCellList(4, 1) = Language("PP_Curve_Selector1")
            dg_display.ComboCellList(4, 1) = Language("PP_Curve_Selector2")

            ' skip_option is filled only in UpdateDataGridVer6, so the upper grid must be
            ' converted before display for these entries to hold captions.
            For i As Int16 = 0 To skip_option.Length - 1
                dg_display.ComboCellList(5, 1) = skip_option(i)
            Next

            dg_display.CellFormat(1, 1) = "{0:0}"
            dg_display.CellFormat(2, 1) = "{0:0}"
            dg_display.CellFormat(3, 1) = "{0:0}"

            Return True

        Catch ex As Exception

            MessageBox.Show(ex.Message, "GlobalSetting::DisplayDataGrid")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds the lower grid in a two-row form: a header row of day numbers (or day names for a
    ''' week) and a checkbox row whose values come from the active mask.
    ''' </summary>
    Private Sub UpdateDownGridOLD(Optional UpdateGrid As Boolean = True)
        Dim weight_checker(6) As String
        m_objDtForDownGrid.Clear()
        m_objDownGridProperties.GridCellsDefinition = New List(Of GridCellDefinition)

        Dim Weight As Byte = weight_Days(selected_weight_cycle)
        If global_setting.Weight_Cycle = 6 Then
            ReDim weight_checker(7)

        End If

        weight_checker(0) = CStr((Weight And 1))

        weight_checker(1) = CStr((Weight And 2) / 2)
        weight_checker(2) = CStr((Weight And 4) / 4)
        weight_checker(3) = CStr((Weight And 8) / 8)
        weight_checker(4) = CStr((Weight And 16) / 16)
        weight_checker(5) = CStr((Weight And 32) / 32)

        If global_setting.Weight_Cycle = 6 Then

            weight_checker(6) = CStr((Weight And 64) / 64)
        End If

        For i As Int16 = 0 To weight_checker.Length - 1

            m_objDtForDownGrid.Columns.Add("")

        Next
        Dim temp_row As DataRow
        temp_row = m_objDtForDownGrid.NewRow
        temp_row.Item(0) = Language("PP_Version6")

        SetDownGridCellsDefinition(m_objDownGridProperties.GridCellsDefinition, 0, 0, GridCellType.NoCellType, True)
        Dim column_index As Int16 = 1
        For cell_column As Int16 = 1 To m_objDtForDownGrid.Columns.Count - 1
            temp_row.Item(cell_column) = cell_column

            If selected_weight_cycle = Weight_Cycle.WEEK_CYCLE Then

                temp_row.Item(cell_column) = m_listStrDays.Item(cell_column - 1)

                SetDownGridCellsDefinition(m_objDownGridProperties.GridCellsDefinition, 0, cell_column, GridCellType.NoCellType, True)
            End If

        Next
        m_objDtForDownGrid.Rows.Add(temp_row)
        temp_row = m_objDtForDownGrid.NewRow
        temp_row.Item(0) = Language("PP_Weight")
        SetDownGridCellsDefinition(m_objDownGridProperties.GridCellsDefinition, 1, 0, GridCellType.NoCellType, True)
        column_index = 1
        For cell_column As Int16 = 1 To m_objDtForDownGrid.Columns.Count - 1

            If weight_checker(cell_column - 1) = "1" Then
                temp_row.Item(cell_column) = 1
            Else
                temp_row.Item(cell_column) = 0
            End If


            SetDownGridCellsDefinition(m_objDownGridProperties.GridCellsDefinition, 1, cell_column, GridCellType.CheckBoxCell, False)
        Next
        m_objDtForDownGrid.Rows.Add(temp_row)

        Try
            m_objDownGridProperties.Data = m_objDtForDownGrid
            If UpdateGrid Then

                m_objUpdateLowerGridMethod.Invoke(m_objDownGridProperties)
            End If
        Catch ex As Exception

            Utilities.WriteErrorToFile("Scale - GlobalSetting", "show_cycle_grid", m_intControllerID, "132", ex.ToString)
        End Try


    End Sub
    ''' <summary>
    ''' Rebuilds the lower grid as one row: column 0 captions the row, then one checkbox column per
    ''' day of the cycle, ticked where the matching mask bit is set. Example: Weight_Cycle 3 with
    ''' mask 5 (binary 101) gives columns 1 to 4 holding 1, 0, 1, 0. With UpdateGrid False it only
    ''' prepares the data.
    ''' </summary>
    Private Sub UpdateDownGrid(Optional UpdateGrid As Boolean = True)
        Dim weight_checker(6) As String

        ' With no cycle, the grid data is cleared and the framework is told at once, whatever
        ' UpdateGrid says.
        If selected_weight_cycle = Weight_Cycle.NO_CYCLE Then
            m_objDownGridProperties.Data = Nothing
            m_objUpdateLowerGridMethod.Invoke(m_objDownGridProperties)
        Else


            ' Read before the reset. Reset drops columns as well as rows, so the column set can
            ' follow a change in cycle length.
            Dim weight As Byte = weight_Days(selected_weight_cycle)
            m_objDtForDownGrid.Reset()

            ' The array starts with seven entries; a week makes room for bit 6, while day cycles
            ' use at most bits 0 to 5.
            If global_setting.Weight_Cycle = 6 Then
                ReDim weight_checker(7)
            End If

            weight_checker(0) = CStr((weight And 1))

            ' Each expression isolates one bit and divides it down to 0 or 1; for example, (5 And
            ' 4) / 4 gives 1.
            weight_checker(1) = CStr((weight And 2) / 2)
            weight_checker(2) = CStr((weight And 4) / 4)
            weight_checker(3) = CStr((weight And 8) / 8)
            weight_checker(4) = CStr((weight And 16) / 16)
            weight_checker(5) = CStr((weight And 32) / 32)


            If global_setting.Weight_Cycle = 6 Then

                weight_checker(6) = CStr((weight And 64) / 64)
            End If

            m_objDownGridProperties.GridCellsDefinition = New List(Of GridCellDefinition)

            m_objDtForDownGrid.Columns.Add(Language("PP_Day") & ":")
            ' The column count follows Weight_Cycle: a value of n gives n + 1 day columns,
            ' labelled with day names for a week and with numbers otherwise.
            For i As Int16 = 1 To global_setting.Weight_Cycle + 1

                If selected_weight_cycle = Weight_Cycle.WEEK_CYCLE Then
                    m_objDtForDownGrid.Columns.Add(m_listStrDays.Item(i - 1))

                Else
                    m_objDtForDownGrid.Columns.Add(CStr(i))

                End If


            Next

            Dim temp_row As DataRow = m_objDtForDownGrid.NewRow()

            temp_row.Item(0) = Language("PP_Weight")

            SetDownGridCellsDefinition(m_objDownGridProperties.GridCellsDefinition, 0, 0, GridCellType.NoCellType, True)
            ' weight_checker(cell_column - 1) holds the bit for column cell_column, which is the
            ' same bit order ValidateDownGrid uses to rebuild the mask.
            For cell_column As Int16 = 1 To m_objDtForDownGrid.Columns.Count - 1

                If weight_checker(cell_column - 1) = "1" Then
                    temp_row.Item(cell_column) = 1

                Else

                    temp_row.Item(cell_column) = 0
                End If


                ' Day cells become editable checkboxes, while the caption cell in column 0 stays a
                ' plain cell.
                SetDownGridCellsDefinition(m_objDownGridProperties.GridCellsDefinition, 0, cell_column, GridCellType.CheckBoxCell, False)
            Next

            m_objDtForDownGrid.Rows.Add(temp_row)

            m_objDtForDownGrid.TableName = CStr(Language("DaysCycleHeader"))

            Try
                m_objDownGridProperties.ShowColumnsHeaders = True
                m_objDownGridProperties.Data = m_objDtForDownGrid

                ' The framework callback runs only when requested;
                ' ConvertDataFromStructureToDataTable passes False.
                If UpdateGrid Then
                    m_objUpdateLowerGridMethod.Invoke(m_objDownGridProperties)
                End If
            Catch ex As Exception

                Utilities.WriteErrorToFile("System Parameters - Water And Feed", "UpdateDownGrid", m_intControllerID, 0, ex.ToString)

            End Try
        End If


    End Sub
    ''' <summary>
    ''' Appends to the given list a cell definition carrying its row, column and cell type.
    ''' </summary>
    Private Sub SetDownGridCellsDefinition(ByRef Cells As List(Of GridCellDefinition), ByVal CellRow As Integer, ByVal cellColumn As Integer, Optional ByVal CellType As GridCellType = GridCellType.NoCellType, Optional ByVal IsReadOnly As Boolean = True)
        Dim objPhaseCellDefinition As New GridCellDefinition
        objPhaseCellDefinition.CellColumn = cellColumn
        objPhaseCellDefinition.CellRow = CellRow
        objPhaseCellDefinition.CellType = CellType
        Cells.Add(objPhaseCellDefinition)


    End Sub
    ''' <summary>
    ''' Version 5 has five setting rows and version 6 adds the skip-a-day row for six, which
    ''' UpdateDataGridVer6 relies on when placing its last caption.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 5
        m_intTableTotalColumns = 2
        If Me.Table_Version = 6 Then
            m_intTableTotalRows += 1
        End If
    End Sub

    ''' <summary>
    ''' Fills the upper grid for the current version, then rebuilds the lower grid without pushing
    ''' it, so DownGridProperties can serve it when asked.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Me.Table_Version = 5 Then

            UpdateDataGridVer5(dg_table)
        ElseIf Me.Table_Version = 6 Then
            UpdateDataGridVer6(dg_table)
        End If
        UpdateDownGrid(False)
    End Sub

    ''' <summary>
    ''' Writes captions from keys PP_Scale_General0 upward into column 0 and the values into column
    ''' 1. Each combo row shows the language text whose key ends with the stored byte.
    ''' UpdateHelpArray then records the values that ValueValidationVer5 falls back to.
    ''' </summary>
    Private Sub UpdateDataGridVer5(ByRef dg_table As datagridTable)

        Try

            For i As Integer = 0 To m_intTableTotalRows - 1

                dg_table.Item(i, 0) = Language("PP_Scale_General" & Trim(Str(i)))

            Next i


            dg_table.Item(0, 1) = Language("PP_Sexed_Mixed" & CStr(global_setting.Sexed_Or_Mixed))

            dg_table.Item(1, 1) = global_setting.Tare_Sensitivity
            dg_table.Item(2, 1) = global_setting.Weight_Sensitivity
            dg_table.Item(3, 1) = global_setting.Uniformity
            dg_table.Item(4, 1) = Language("PP_Curve_Selector" & CStr(global_setting.Curve_select))

            UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GlobalSetting::UpdateDataGridVer5")
        End Try

    End Sub

    ''' <summary>
    ''' Fills the skip-a-day captions and their list before the grid, because the row 5 combo list
    ''' and ValueValidationVer6 both read them.
    ''' </summary>
    Private Sub UpdateDataGridVer6(ByRef dg_table As datagridTable)

        Try
            skip_option(0) = CStr(Language("Skip_A_Day_Options_No"))
            skip_option(1) = CStr(Language("Skip_A_Day_Options_2_Day"))
            skip_option(2) = CStr(Language("Skip_A_Day_Options_3_Day"))
            skip_option(3) = CStr(Language("Skip_A_Day_Options_4_Day"))
            skip_option(4) = CStr(Language("Skip_A_Day_Options_5_Day"))
            skip_option(5) = CStr(Language("Skip_A_Day_Options_6_Day"))
            skip_option(6) = CStr(Language("Skip_A_Day_Options_Week"))

            skip_optionList = New List(Of Object)(skip_option)

            Dim i As Integer
            ' Labels rows 0 to 4 with the general captions; after the loop, i equals
            ' m_intTableTotalRows - 1, which is 5, the row that gets the skip-a-day caption.
            For i = 0 To m_intTableTotalRows - 2

                dg_table.Item(i, 0) = Language("PP_Scale_General" & Trim(Str(i)))

            Next i
            dg_table.Item(i, 0) = Language("Skip_A_Day")

            dg_table.Item(0, 1) = Language("PP_Sexed_Mixed" & CStr(global_setting.Sexed_Or_Mixed))

            dg_table.Item(1, 1) = global_setting.Tare_Sensitivity
            dg_table.Item(2, 1) = global_setting.Weight_Sensitivity
            dg_table.Item(3, 1) = global_setting.Uniformity
            dg_table.Item(4, 1) = Language("PP_Curve_Selector" & CStr(global_setting.Curve_select))

            ' Shows the caption at position Weight_Cycle, so the byte must lie from 0 to 6 or the
            ' catch below reports the error.
            dg_table.Item(5, 1) = skip_option(global_setting.Weight_Cycle)

            UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "GlobalSetting::UpdateDataGridVer5")
        End Try

    End Sub

    ''' <summary>
    ''' Saves grid edits into global_setting for the current version; AbortTransmit is not touched
    ''' here.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = Nothing)
        If Me.Table_Version = 5 Then

            UpdateStructVer5(dg_table, dg_display)
        ElseIf Me.Table_Version = 6 Then
            UpdateStructVer6(dg_table, dg_display)
        End If
    End Sub

    ''' <summary>
    ''' Combo rows are read from dg_display as bytes and numeric rows from dg_table; the numeric
    ''' values were already range-checked by ValueValidationVer5.
    ''' </summary>
    Private Sub UpdateStructVer5(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        Try

            global_setting.Sexed_Or_Mixed = CType(dg_display.Item(0, 1), Byte)
            global_setting.Tare_Sensitivity = dg_table.Item(1, 1)
            global_setting.Weight_Sensitivity = dg_table.Item(2, 1)
            global_setting.Uniformity = dg_table.Item(3, 1)
            global_setting.Curve_select = CType(dg_display.Item(4, 1), Byte)


        Catch ex As Exception
            MessageBox.Show(ex.Message, "GlobalSetting::UpdateStructVer5")
        End Try

    End Sub


    Private Sub UpdateStructVer6(ByVal dg_table As datagridTable, ByVal dg_display As datagridDisplay)
        Try

            global_setting.Sexed_Or_Mixed = CType(dg_display.Item(0, 1), Byte)
            global_setting.Tare_Sensitivity = dg_table.Item(1, 1)
            global_setting.Weight_Sensitivity = dg_table.Item(2, 1)
            global_setting.Uniformity = dg_table.Item(3, 1)
            global_setting.Curve_select = CType(dg_display.Item(4, 1), Byte)

            ' Weight_Cycle comes from the display grid, and both masks come from the cache that
            ' ValidateDownGrid keeps current.
            global_setting.Weight_Cycle = CType(dg_display.Item(5, 1), Byte)
            global_setting.Weight_Days = weight_Days(Weight_Cycle.DAY_CYCLE)
            global_setting.Weight_Week = weight_Days(Weight_Cycle.WEEK_CYCLE)


        Catch ex As Exception
            MessageBox.Show(ex.Message, "GlobalSetting::UpdateStructVer5")
        End Try

    End Sub

    ''' <summary>
    ''' Checks one edited upper grid cell using the rules of the current version.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Me.Table_Version = 5 Then

            ValueValidationVer5(row_num, col_num, dg_table)
        ElseIf Me.Table_Version = 6 Then
            ValueValidationVer6(row_num, col_num, dg_table)
        End If
    End Sub
    ''' <summary>
    ''' Rows 0 and 4 are combo boxes and are not checked. Other rows are restored from help_array
    ''' when empty, rejected by Utilities.CheckMinus or not numeric. Otherwise the value must lie
    ''' from 1 to 10 (rows 1 and 2) or from 5 to 30 (row 3), and an accepted value also updates
    ''' help_array.
    ''' </summary>
    Private Sub ValueValidationVer5(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)

        Dim min_value As Object
        Dim max_value As Object

        min_value = 0
        max_value = 0

        Dim dg_value = dg_table.Item(row_num, col_num)

        Try

            If row_num = 0 Or row_num = 4 Then
                Exit Sub
            End If

            'check that the pressed value is not empty value
            'if the value is not empty value set the pressed value in the 'help array'

            If (dg_table.Item(row_num, col_num).ToString = "") Then
                dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If


            If Not Utilities.CheckMinus(dg_value) Or Not IsNumeric(dg_value) Then
                dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If
            Select Case row_num
                Case 1, 2
                    min_value = 1
                    max_value = 10
                Case 3
                    min_value = 5
                    max_value = 30
            End Select

            ' Example: 12 in row 1 is outside 1 to 10, so the range message appears and the
            ' previous value is put back.
            If Utilities.CheckMinMaxValue(dg_value, min_value, max_value) Then
                dg_table.Item(row_num, col_num) = dg_value
                help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
            Else
                Utilities.ShowMinMaxMsg(Language("PP_Message5"), min_value, max_value)
                dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message, "GlobalSetting::ValueValidationVer2")
        End Try
    End Sub


    ''' <summary>
    ''' Rows 0 to 4 use the version 5 rules. Row 5 maps the chosen caption back to its index, stores
    ''' it as Weight_Cycle, sets the cycle kind, then rebuilds and pushes the lower grid. Example:
    ''' the third caption gives index 2, a day cycle with three columns.
    ''' </summary>
    Private Sub ValueValidationVer6(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)


        If row_num < 5 And dg_table IsNot Nothing Then

            ValueValidationVer5(row_num, col_num, dg_table)
            Exit Sub
        End If

        Dim index As Object

        Dim dg_value = dg_table.Item(row_num, col_num)
        ' Must be set before FindIndex, because FindValueIndexInArray compares each item against
        ' this field.
        SearchedValue = dg_value
        index = skip_optionList.FindIndex(AddressOf FindValueIndexInArray)
        global_setting.Weight_Cycle = index
        m_boolShowDownGrid = True

        ' FindIndex returns -1 when no caption matches; like 0, that falls to the else branch and
        ' hides the lower grid.
        If index > 0 Then
            selected_weight_cycle = Weight_Cycle.DAY_CYCLE
            If index = 6 Then
                selected_weight_cycle = Weight_Cycle.WEEK_CYCLE

            End If
            Utilities.WriteLoggerFile("Scale - GlobalSetting", "ValueValidationVer6", m_intControllerID, "132", "CALL show cycle")
        Else
            selected_weight_cycle = Weight_Cycle.NO_CYCLE
            m_boolShowDownGrid = False

        End If

        UpdateDownGrid()

    End Sub
    Private Sub ValidateDownGridOld()
        Dim flag As Boolean
        Dim weight_power As Int16 = weight_Days(selected_weight_cycle)

        For cell_num As Int16 = 1 To global_setting.Weight_Cycle + 1
            flag = m_objDtForDownGrid.Rows(1).Item(cell_num)
            If flag Then
                weight_power = weight_power - 2 ^ (cell_num - 1)
                If weight_power < 0 Then
                    weight_power = 0
                End If
            End If
        Next

        weight_Days(selected_weight_cycle) = weight_power

    End Sub
    ''' <summary>
    ''' Predicate for skip_optionList.FindIndex that compares each item with SearchedValue: strings
    ''' match ignoring case, and other values use late-bound equality.
    ''' </summary>
    Private Function FindValueIndexInArray(ByVal s As Object) As Boolean
        Dim type As String = s.GetType().Name
        Select Case type
            Case "String"
                If s.ToLower() = SearchedValue.ToLower() Then
                    Return True
                End If
            Case Else
                If s = SearchedValue Then
                    Return True
                End If
        End Select
        Return False
    End Function

End Class
