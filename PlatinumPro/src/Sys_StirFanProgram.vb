' Edits a controller table that holds one heater program, one MinVentPropgram program and three
' sensor programs, moving their values between a raw conversion buffer, a four-column grid table
' and an on-screen grid. CopyData reads or writes the structures against conv_buf in a fixed field
' order. ConvertDataFromStructureToDataTable lays each structure out as labelled rows and records
' which rows are headers, combos or one-decimal values. PrepareGridForDisplay applies those
' records to the display, and UpdateStruct reads the edited rows back into the structures by their
' key names. The row-building step must run before PrepareGridForDisplay, because the three row
' lists it fills are what that method consumes.
Imports DalnoMex

Public Class Sys_StirFanProgram
    Inherits cPlatinumProTable
    Private ARRAY_SIZE As Int16 = 4
    Private m_structHeaterPropgram As HeaterProgram
    Private m_structMinVentPropgram As MinVentProgram
    ''' <summary>
    ''' Three sensor programs, at indices 0 to 2 because a VB array bound of 2 gives three elements.
    ''' Each one is matched by position to a letter in m_strArraySensorProgramHeaderLetters.
    ''' </summary>
    Private m_structSensorPropgram(2) As SensorProgram
    Private m_strListHeaterProgramParamString As New List(Of String)
    Private m_strListMinVentProgramParamString As New List(Of String)
    Private m_strListSensorProgramParamString As New List(Of String)
    ''' <summary>
    ''' Option texts for the VarStirFan combo, filled by InitializeTable. A sensor's VarStirFan byte
    ''' is used directly as an index into this list, so it must lie within the list's range.
    ''' </summary>
    Private m_strListStirFanCombo As New List(Of String)

    ''' <summary>
    ''' Grid row indices of section header rows, collected while the table is built and marked as
    ''' headers by PrepareGridForDisplay.
    ''' </summary>
    Private header_rows_list As New List(Of Int32)
    ''' <summary>
    ''' combo_def entries recorded through define_grid_cell_combo. PrepareGridForDisplay reads
    ''' grid_row, name and nof_combo_rows from each entry to build the drop-down cells.
    ''' </summary>
    Private combo_rows As New List(Of Object)
    ''' <summary>
    ''' Row indices whose value cell is shown with one decimal place. The heater diff row and each
    ''' sensor's diff row are added here.
    ''' </summary>
    Private Decimal_rows As New List(Of Object)

    ''' <summary>
    ''' One letter per sensor program, by index. It replaces the # in the sensor section header and
    ''' is appended to every sensor key name, which keeps the three sensors' keys distinct, e.g.
    ''' SensorPropgram.CycleOnTimeD for index 1.
    ''' </summary>
    Private m_strArraySensorProgramHeaderLetters() As String = {"C", "D", "E"}
    ''' <summary>
    ''' Sensor program fields. The array member must be allocated by Initialize before CopyData or
    ''' the grid code indexes it.
    ''' </summary>
    Private Structure SensorProgram
        Dim ID As Byte
        Dim TempDiffToOperate As Single
        Dim DiffBetweenSensorNumber() As Byte
        Dim CycleOnTime As Int16
        Dim CycleOffTime As Int16
        Dim FromLevel As Byte
        Dim ToLevel As Byte
        Dim FromTime As Int16
        Dim ToTime As Int16
        Dim StopDuringFanOperation As Byte
        Dim VarStirFan As Byte
        Dim MinStirFanSpeed As Byte
        Dim MaxStirFanSpeed As Byte
        ''' <summary>
        ''' ReDim with bound 1 gives two elements, the two sensor numbers that CopyData and the grid
        ''' address as indices 0 and 1. An array field of a structure is Nothing until it is
        ''' allocated, so indexing it without this call would throw.
        ''' </summary>
        Sub Initialize()
            ReDim DiffBetweenSensorNumber(1)
        End Sub
    End Structure
    Private Structure HeaterProgram
        Dim ID As Byte
        Dim DiffBelowTargetToOperate As Single
        Dim CycleOnTime As Int16
        Dim CycleOffTime As Int16
        Dim FromLevel As Byte
        Dim ToLevel As Byte
        Dim FromTime As Int16
        Dim ToTime As Int16
        Dim StopDuringFanOperation As Byte
    End Structure
    Private Structure MinVentProgram
        Dim ID As Byte
        Dim OperateAfterEndOfCycle As Byte
        Dim DelayForOperation As Int16
        Dim TimeForOperation As Int16
        Dim FromLevel As Byte
        Dim ToLevel As Byte
        Dim FromTime As Int16
        Dim ToTime As Int16
    End Structure
    Sub New()
        m_intTableCommandID = 164
        ' Calling Initialize on an array element changes the stored structure in place, so every
        ' sensor program gets its two-slot array here, before any data is copied.
        For i As Int32 = 0 To m_structSensorPropgram.Length - 1
            m_structSensorPropgram(i).Initialize()
        Next
        _ShowColumnsHeader = False
        m_strTableName = ""
        enable_send_to = True
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' PT_INFINITY_16 gets three entries (none plus stir fans 1 and 2), and every other type
        ' gets five (none plus 1 to 4). Entry 0 is the none option, so a VarStirFan of 2 shows the
        ' second stir fan. These counts match the highest option indices, 2 and 4, that are passed
        ' to define_grid_cell_combo when the rows are built.
        If Me.m_enumPlatinumType = ENUM_Platinum_Type.PT_INFINITY_16 Then
            Me.m_strListStirFanCombo.AddRange({Language("PP_NONE"), Language("Relay_layout_StirFan") & "1", Language("Relay_layout_StirFan") & "2"})
        Else
            Me.m_strListStirFanCombo.AddRange({Language("PP_NONE"), Language("Relay_layout_StirFan") & "1", Language("Relay_layout_StirFan") & "2", Language("Relay_layout_StirFan") & "3", Language("Relay_layout_StirFan") & "4"})
        End If
    End Sub

    ''' <summary>
    ''' One call sequence serves both directions: data_direction tells ElementConverterA whether to
    ''' fill the field from conv_buf or to write the field into it. The position i is set only once
    ''' and is passed along as the running position. The order of calls is therefore the buffer
    ''' layout, so moving, adding or dropping any call, fillers included, shifts every field after
    ''' it.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim i, k As Int32
        Dim si16Val As Int16
        Dim fVal As Single
        Dim bVal As Byte
        ' Position 1 is the first slot used, and this method never touches conv_buf(0).
        i = 1
        ' Heater block: three Byte fields, six Byte fillers, the stop flag, four Int16 times, two
        ' Int16 fillers, then the diff and a Single filler. That makes ten Bytes, six Int16s and
        ' two Singles, the same shape the MinVentPropgram block and each sensor block follow.
        Utilities.ElementConverterA(conv_buf, m_structHeaterPropgram.ID, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHeaterPropgram.FromLevel, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHeaterPropgram.ToLevel, data_direction, i)
        ' bVal, si16Val and fVal only hold slot positions that have no structure field. Whatever a
        ' read puts in them is not kept, but they let the following fields land in the right
        ' place.
        Utilities.ElementConverterA(conv_buf, bVal, data_direction, i)
        Utilities.ElementConverterA(conv_buf, bVal, data_direction, i)
        Utilities.ElementConverterA(conv_buf, bVal, data_direction, i)
        Utilities.ElementConverterA(conv_buf, bVal, data_direction, i)
        Utilities.ElementConverterA(conv_buf, bVal, data_direction, i)
        Utilities.ElementConverterA(conv_buf, bVal, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHeaterPropgram.StopDuringFanOperation, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHeaterPropgram.CycleOnTime, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHeaterPropgram.CycleOffTime, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHeaterPropgram.FromTime, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHeaterPropgram.ToTime, data_direction, i)
        Utilities.ElementConverterA(conv_buf, si16Val, data_direction, i)
        Utilities.ElementConverterA(conv_buf, si16Val, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHeaterPropgram.DiffBelowTargetToOperate, data_direction, i)
        Utilities.ElementConverterA(conv_buf, fVal, data_direction, i)

        ' MinVentPropgram block: its four Byte fields come first, then six Byte fillers. Its two
        ' times and two durations follow two Int16 fillers, and the block ends with two Single
        ' fillers.
        Utilities.ElementConverterA(conv_buf, m_structMinVentPropgram.ID, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structMinVentPropgram.FromLevel, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structMinVentPropgram.ToLevel, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structMinVentPropgram.OperateAfterEndOfCycle, data_direction, i)
        Utilities.ElementConverterA(conv_buf, bVal, data_direction, i)
        Utilities.ElementConverterA(conv_buf, bVal, data_direction, i)
        Utilities.ElementConverterA(conv_buf, bVal, data_direction, i)
        Utilities.ElementConverterA(conv_buf, bVal, data_direction, i)
        Utilities.ElementConverterA(conv_buf, bVal, data_direction, i)
        Utilities.ElementConverterA(conv_buf, bVal, data_direction, i)
        Utilities.ElementConverterA(conv_buf, si16Val, data_direction, i)
        Utilities.ElementConverterA(conv_buf, si16Val, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structMinVentPropgram.FromTime, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structMinVentPropgram.ToTime, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structMinVentPropgram.DelayForOperation, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structMinVentPropgram.TimeForOperation, data_direction, i)
        Utilities.ElementConverterA(conv_buf, fVal, data_direction, i)
        Utilities.ElementConverterA(conv_buf, fVal, data_direction, i)

        ' Three identical sensor blocks follow back to back in array order, and sensor index 0
        ' comes right after the MinVentPropgram block.
        For k = 0 To m_structSensorPropgram.Length - 1
            Utilities.ElementConverterA(conv_buf, m_structSensorPropgram(k).ID, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_structSensorPropgram(k).FromLevel, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_structSensorPropgram(k).ToLevel, data_direction, i)
            ' The fourth Byte of each sensor block is a filler, placed between ToLevel and the two
            ' sensor numbers.
            Utilities.ElementConverterA(conv_buf, bVal, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_structSensorPropgram(k).DiffBetweenSensorNumber(0), data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_structSensorPropgram(k).DiffBetweenSensorNumber(1), data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_structSensorPropgram(k).VarStirFan, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_structSensorPropgram(k).MinStirFanSpeed, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_structSensorPropgram(k).MaxStirFanSpeed, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_structSensorPropgram(k).StopDuringFanOperation, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_structSensorPropgram(k).CycleOnTime, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_structSensorPropgram(k).CycleOffTime, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_structSensorPropgram(k).FromTime, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_structSensorPropgram(k).ToTime, data_direction, i)
            Utilities.ElementConverterA(conv_buf, si16Val, data_direction, i)
            Utilities.ElementConverterA(conv_buf, si16Val, data_direction, i)
            Utilities.ElementConverterA(conv_buf, fVal, data_direction, i)
            ' The diff is the last value of the sensor block and comes after its Single filler,
            ' whereas in the heater block the diff comes before its filler.
            Utilities.ElementConverterA(conv_buf, m_structSensorPropgram(k).TempDiffToOperate, data_direction, i)
        Next

    End Sub

    ''' <summary>
    ''' Uses the row lists built by ConvertDataFromStructureToDataTable. It turns the value cells of
    ''' combo rows into drop-downs and fills their options, marks header rows, and gives decimal
    ''' rows a one-decimal format. Column 0 holds labels and is made read-only, so only the value
    ''' column can be edited.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Int32
        Dim cmb_def As combo_def

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' All combo cells are created in this first pass, and the next pass fills the option lists
        ' of cells that already exist.
        For i = 0 To combo_rows.Count - 1
            cmb_def = CType(combo_rows(i), combo_def)
            dg_display.CellPresentation(cmb_def.grid_row, 1) = New DataGridViewComboBoxCell()
        Next

        Dim j As Int32
        For i = 0 To combo_rows.Count - 1
            cmb_def = CType(combo_rows(i), combo_def)
            ' The loop bound is inclusive, so nof_combo_rows is the highest option index: 1 gives
            ' two options (0 and 1), and 4 gives five.
            For j = 0 To cmb_def.nof_combo_rows
                ' Stir-fan options come from the list built in InitializeTable. Any other combo
                ' takes its texts from language keys formed as name plus index, e.g. PP_Yes_No0
                ' and PP_Yes_No1. These are the same keys used to show the stored byte when the
                ' rows are built, so a stored 1 shows the text of option 1.
                If cmb_def.name = "StirFanCombo" Then
                    dg_display.ComboCellList(cmb_def.grid_row, 1) = (m_strListStirFanCombo(j))
                Else
                    dg_display.ComboCellList(cmb_def.grid_row, 1) = (Language.Item(cmb_def.name & j))
                End If
            Next
        Next
        For i = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list(i), 0)
        Next
        ' "{0:0.0}" shows one decimal place, so 2 is shown as 2.0.
        For i = 0 To Decimal_rows.Count - 1
            dg_display.CellFormat(CInt(Decimal_rows(i)), 1) = "{0:0.0}"
        Next

        Return True
    End Function

    ''' <summary>
    ''' The table has four columns, written by ConvertDataFromStructureToDataTable: label, value,
    ''' key name and row index. Only the first two are displayed.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 4
        m_intNumberOFColumnsToDisplay = 2
    End Sub

    ''' <summary>
    ''' Builds one row per editable value in a fixed order. Column 0 holds the translated label,
    ''' column 1 the value, column 2 the key that UpdateStruct uses to find the row, and column 3
    ''' the row's own index. gridRow, headerRow and decimal_row count the rows, header rows and
    ''' decimal rows written so far. increase hands back the current count and then advances it, so
    ''' a row is written at gridRow and the counter moves on within the same statement.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim gridRow, headerRow, decimal_row As Int32
        Dim grid_table As datagridTable

        gridRow = 0
        headerRow = 0
        decimal_row = 0
        grid_table = dg_table
        ' Each section starts with a header row. Its index is recorded in header_rows_list and its
        ' text goes into column 0 in upper case, with no value or key; the heater header is row 0.
        dg_table.AddRow()
        header_rows_list.Insert(increase(headerRow), gridRow)
        grid_table(increase(gridRow), 0) = Language("Sys_StirFanPorgHeaterHeader").ToString.ToUpper

        dg_table.AddRow()
        grid_table(gridRow, 0) = Language.Item("DiffBelowTargetToOperate")
        grid_table(gridRow, 1) = (DiffToView(m_structHeaterPropgram.DiffBelowTargetToOperate))
        grid_table(gridRow, 2) = "HeaterPropgram.DiffBelowTargetToOperate"
        Decimal_rows.Insert(increase(decimal_row), gridRow)
        ' Storing increase(gridRow) writes the current row index into column 3 and moves to the
        ' next row in one step. This diff row is row 1 and is also the first entry of
        ' Decimal_rows.
        grid_table(gridRow, 3) = increase(gridRow)

        dg_table.AddRow()
        grid_table(gridRow, 0) = Language.Item("CycleOnTime")
        grid_table(gridRow, 1) = m_structHeaterPropgram.CycleOnTime
        grid_table(gridRow, 2) = "HeaterPropgram.CycleOnTime"
        grid_table(gridRow, 3) = increase(gridRow)

        dg_table.AddRow()
        grid_table(gridRow, 0) = Language.Item("CycleOffTime")
        grid_table(gridRow, 1) = m_structHeaterPropgram.CycleOffTime
        grid_table(gridRow, 2) = "HeaterPropgram.CycleOffTime"
        grid_table(gridRow, 3) = increase(gridRow)

        dg_table.AddRow()
        grid_table(gridRow, 0) = Language.Item("FromLevel")
        grid_table(gridRow, 1) = m_structHeaterPropgram.FromLevel
        grid_table(gridRow, 2) = "HeaterPropgram.FromLevel"
        grid_table(gridRow, 3) = increase(gridRow)

        dg_table.AddRow()
        grid_table(gridRow, 0) = Language.Item("ToLevel")
        grid_table(gridRow, 1) = m_structHeaterPropgram.ToLevel
        grid_table(gridRow, 2) = "HeaterPropgram.ToLevel"
        grid_table(gridRow, 3) = increase(gridRow)

        dg_table.AddRow()
        grid_table(gridRow, 0) = Language.Item("FromTime")
        ' Stored times are numbers. FromNumToTime turns them into the text shown here, and
        ' UpdateStruct converts that text back with FromTimeToNum.
        grid_table(gridRow, 1) = Utilities.FromNumToTime(m_structHeaterPropgram.FromTime)
        grid_table(gridRow, 2) = "HeaterPropgram.FromTime"
        grid_table(gridRow, 3) = increase(gridRow)

        dg_table.AddRow()
        grid_table(gridRow, 0) = Language.Item("ToTime")
        grid_table(gridRow, 1) = Utilities.FromNumToTime(m_structHeaterPropgram.ToTime)
        grid_table(gridRow, 2) = "HeaterPropgram.ToTime"
        grid_table(gridRow, 3) = increase(gridRow)


        dg_table.AddRow()
        grid_table(gridRow, 0) = Language.Item("StopDuringFanOperation")
        grid_table(gridRow, 1) = Language.Item("PP_Yes_No" & m_structHeaterPropgram.StopDuringFanOperation)
        grid_table(gridRow, 2) = "HeaterPropgram.StopDuringFanOperation"
        ' Combo rows store their index without advancing, because the advance happens in the
        ' define_grid_cell_combo call below. That call records this row as a PP_Yes_No combo whose
        ' highest option index is 1. The cell shows the text of key PP_Yes_No plus the stored
        ' byte.
        grid_table(gridRow, 3) = gridRow
        define_grid_cell_combo(increase(gridRow), 1, "PP_Yes_No", combo_rows)

        dg_table.AddRow()
        ' The MinVentPropgram header lands at row 9, after the heater header and its eight value
        ' rows.
        header_rows_list.Insert(increase(headerRow), gridRow)
        grid_table(increase(gridRow), 0) = Language("Sys_StirFanPorgMinVentHeader").ToString.ToUpper


        dg_table.AddRow()
        grid_table(gridRow, 0) = Language.Item("OperateAfterEndOfCycle")
        grid_table(gridRow, 1) = Language.Item("PP_On_Off" & m_structMinVentPropgram.OperateAfterEndOfCycle)
        grid_table(gridRow, 2) = "MinVentPropgram.OperateAfterEndOfCycle"
        grid_table(gridRow, 3) = gridRow
        define_grid_cell_combo(increase(gridRow), 1, "PP_On_Off", combo_rows)

        dg_table.AddRow()
        grid_table(gridRow, 0) = Language.Item("DelayForOperation")
        grid_table(gridRow, 1) = m_structMinVentPropgram.DelayForOperation
        grid_table(gridRow, 2) = "MinVentPropgram.DelayForOperation"
        grid_table(gridRow, 3) = increase(gridRow)

        dg_table.AddRow()
        grid_table(gridRow, 0) = Language.Item("TimeForOperation")
        grid_table(gridRow, 1) = m_structMinVentPropgram.TimeForOperation
        grid_table(gridRow, 2) = "MinVentPropgram.TimeForOperation"
        grid_table(gridRow, 3) = increase(gridRow)

        dg_table.AddRow()
        grid_table(gridRow, 0) = Language.Item("FromLevel")
        grid_table(gridRow, 1) = m_structMinVentPropgram.FromLevel
        grid_table(gridRow, 2) = "MinVentPropgram.FromLevel"
        grid_table(gridRow, 3) = increase(gridRow)

        dg_table.AddRow()
        grid_table(gridRow, 0) = Language.Item("ToLevel")
        grid_table(gridRow, 1) = m_structMinVentPropgram.ToLevel
        grid_table(gridRow, 2) = "MinVentPropgram.ToLevel"
        grid_table(gridRow, 3) = increase(gridRow)

        dg_table.AddRow()
        grid_table(gridRow, 0) = Language.Item("FromTime")
        grid_table(gridRow, 1) = Utilities.FromNumToTime(m_structMinVentPropgram.FromTime)
        grid_table(gridRow, 2) = "MinVentPropgram.FromTime"
        grid_table(gridRow, 3) = increase(gridRow)

        dg_table.AddRow()
        grid_table(gridRow, 0) = Language.Item("ToTime")
        grid_table(gridRow, 1) = Utilities.FromNumToTime(m_structMinVentPropgram.ToTime)
        grid_table(gridRow, 2) = "MinVentPropgram.ToTime"
        grid_table(gridRow, 3) = increase(gridRow)

        ' Each sensor section is 13 rows (a header plus twelve values), or 14 when the VarStirFan
        ' row is added. The MinVentPropgram section ends at row 16, so the total is 17 + 3 × 13 =
        ' 56 rows, or 17 + 3 × 14 = 59.
        For i As Int32 = 0 To m_structSensorPropgram.Length - 1
            dg_table.AddRow()
            header_rows_list.Insert(increase(headerRow), gridRow)
            ' The # in the sensor header text is replaced by the sensor letter, giving the C, D
            ' and E sections.
            grid_table(increase(gridRow), 0) = Language("Sys_StirFanPorgSensorHeader").ToString.ToUpper.Replace("#", m_strArraySensorProgramHeaderLetters(i))

            dg_table.AddRow()
            grid_table(gridRow, 0) = Language.Item("TempDiffToOperate")
            grid_table(gridRow, 1) = DiffToView(m_structSensorPropgram(i).TempDiffToOperate)
            grid_table(gridRow, 2) = "SensorPropgram.TempDiffToOperate" & m_strArraySensorProgramHeaderLetters(i)
            Decimal_rows.Insert(increase(decimal_row), gridRow)
            grid_table(gridRow, 3) = increase(gridRow)

            dg_table.AddRow()
            grid_table(gridRow, 0) = Language.Item("DiffBetweenSensorNumber")
            grid_table(gridRow, 1) = m_structSensorPropgram(i).DiffBetweenSensorNumber(0)
            ' The two sensor-number rows share one label, so only the 0 or 1 in the key, just
            ' before the letter, tells them apart, e.g. SensorPropgram.DiffBetweenSensorNumber0C.
            grid_table(gridRow, 2) = "SensorPropgram.DiffBetweenSensorNumber0" & m_strArraySensorProgramHeaderLetters(i)
            grid_table(gridRow, 3) = increase(gridRow)

            dg_table.AddRow()
            grid_table(gridRow, 0) = Language.Item("DiffBetweenSensorNumber")
            grid_table(gridRow, 1) = m_structSensorPropgram(i).DiffBetweenSensorNumber(1)
            grid_table(gridRow, 2) = "SensorPropgram.DiffBetweenSensorNumber1" & m_strArraySensorProgramHeaderLetters(i)
            grid_table(gridRow, 3) = increase(gridRow)

            dg_table.AddRow()
            grid_table(gridRow, 0) = Language.Item("CycleOnTime")
            grid_table(gridRow, 1) = m_structSensorPropgram(i).CycleOnTime
            grid_table(gridRow, 2) = "SensorPropgram.CycleOnTime" & m_strArraySensorProgramHeaderLetters(i)
            grid_table(gridRow, 3) = increase(gridRow)

            dg_table.AddRow()
            grid_table(gridRow, 0) = Language.Item("CycleOffTime")
            grid_table(gridRow, 1) = m_structSensorPropgram(i).CycleOffTime
            grid_table(gridRow, 2) = "SensorPropgram.CycleOffTime" & m_strArraySensorProgramHeaderLetters(i)
            grid_table(gridRow, 3) = increase(gridRow)

            dg_table.AddRow()
            grid_table(gridRow, 0) = Language.Item("FromLevel")
            grid_table(gridRow, 1) = m_structSensorPropgram(i).FromLevel
            grid_table(gridRow, 2) = "SensorPropgram.FromLevel" & m_strArraySensorProgramHeaderLetters(i)
            grid_table(gridRow, 3) = increase(gridRow)

            dg_table.AddRow()
            grid_table(gridRow, 0) = Language.Item("ToLevel")
            grid_table(gridRow, 1) = m_structSensorPropgram(i).ToLevel
            grid_table(gridRow, 2) = "SensorPropgram.ToLevel" & m_strArraySensorProgramHeaderLetters(i)
            grid_table(gridRow, 3) = increase(gridRow)

            dg_table.AddRow()
            grid_table(gridRow, 0) = Language.Item("FromTime")
            grid_table(gridRow, 1) = Utilities.FromNumToTime(m_structSensorPropgram(i).FromTime)
            grid_table(gridRow, 2) = "SensorPropgram.FromTime" & m_strArraySensorProgramHeaderLetters(i)
            grid_table(gridRow, 3) = increase(gridRow)

            dg_table.AddRow()
            grid_table(gridRow, 0) = Language.Item("ToTime")
            grid_table(gridRow, 1) = Utilities.FromNumToTime(m_structSensorPropgram(i).ToTime)
            grid_table(gridRow, 2) = "SensorPropgram.ToTime" & m_strArraySensorProgramHeaderLetters(i)
            grid_table(gridRow, 3) = increase(gridRow)

            dg_table.AddRow()
            grid_table(gridRow, 0) = Language.Item("StopDuringFanOperation")
            grid_table(gridRow, 1) = Language.Item("PP_Yes_No" & m_structSensorPropgram(i).StopDuringFanOperation)
            grid_table(gridRow, 2) = "SensorPropgram.StopDuringFanOperation" & m_strArraySensorProgramHeaderLetters(i)
            grid_table(gridRow, 3) = gridRow
            define_grid_cell_combo(increase(gridRow), 1, "PP_Yes_No", combo_rows)

            ' The VarStirFan row exists only for memory versions below 11. UpdateStruct checks the
            ' same condition before looking the row up, so the two tests must change together. On
            ' newer versions the field keeps the value CopyData gave it.
            If m_intMemoryVersion < 11 Then
                dg_table.AddRow()
                grid_table(gridRow, 0) = Language.Item("VarStirFan")
                ' VarStirFan is used as the list index, so it must be 0 to 2 on PT_INFINITY_16 and
                ' 0 to 4 otherwise. A larger value makes the List(Of String) indexer throw
                ' ArgumentOutOfRangeException.
                grid_table(gridRow, 1) = m_strListStirFanCombo(m_structSensorPropgram(i).VarStirFan)
                grid_table(gridRow, 2) = "SensorPropgram.VarStirFan" & m_strArraySensorProgramHeaderLetters(i)
                grid_table(gridRow, 3) = gridRow
                ' The highest option index passed here, 2 or 4, matches the last index of the
                ' stir-fan list for that platinum type.
                If m_enumPlatinumType = ENUM_Platinum_Type.PT_INFINITY_16 Then
                    define_grid_cell_combo(increase(gridRow), 2, "StirFanCombo", combo_rows)
                Else
                    define_grid_cell_combo(increase(gridRow), 4, "StirFanCombo", combo_rows)
                End If

            End If

            ' Min and max speeds are plain value rows here, yet UpdateStruct reads them back from
            ' the display grid, the same way it reads the combos.
            dg_table.AddRow()
            grid_table(gridRow, 0) = Language.Item("MinStirFanSpeed")
            grid_table(gridRow, 1) = m_structSensorPropgram(i).MinStirFanSpeed
            grid_table(gridRow, 2) = "SensorPropgram.MinStirFanSpeed" & m_strArraySensorProgramHeaderLetters(i)
            grid_table(gridRow, 3) = increase(gridRow)

            dg_table.AddRow()
            grid_table(gridRow, 0) = Language.Item("MaxStirFanSpeed")
            grid_table(gridRow, 1) = m_structSensorPropgram(i).MaxStirFanSpeed
            grid_table(gridRow, 2) = "SensorPropgram.MaxStirFanSpeed" & m_strArraySensorProgramHeaderLetters(i)
            grid_table(gridRow, 3) = increase(gridRow)


        Next

        grid_table = Nothing
        ' gridRow now equals the number of rows written, 56 or 59, and that becomes the table's
        ' total row count.
        m_intTableTotalRows = gridRow
        UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' Reads the edited grid back into the structures. Plain values are fetched from the table by
    ''' the key names written in column 2. Combo, stir-fan and speed fields are read from column 1
    ''' of the display grid, at the row their key maps to, and converted with CByte. Keys and
    ''' conditions here must match ConvertDataFromStructureToDataTable exactly.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        ' The diff goes back through DiffToTransmit, which is paired with the DiffToView call used
        ' when the row was built.
        m_structHeaterPropgram.DiffBelowTargetToOperate = DiffToTransmit(dg_table.GetValueFromGridByName("HeaterPropgram.DiffBelowTargetToOperate"))
        m_structHeaterPropgram.CycleOnTime = dg_table.GetValueFromGridByName("HeaterPropgram.CycleOnTime")
        m_structHeaterPropgram.CycleOffTime = dg_table.GetValueFromGridByName("HeaterPropgram.CycleOffTime")
        m_structHeaterPropgram.FromLevel = dg_table.GetValueFromGridByName("HeaterPropgram.FromLevel")
        m_structHeaterPropgram.ToLevel = dg_table.GetValueFromGridByName("HeaterPropgram.ToLevel")
        m_structHeaterPropgram.FromTime = FromTimeToNum(dg_table.GetValueFromGridByName("HeaterPropgram.FromTime"))
        m_structHeaterPropgram.ToTime = FromTimeToNum(dg_table.GetValueFromGridByName("HeaterPropgram.ToTime"))

        ' CByte needs the display cell to hold a value that converts to 0 to 255. Text that cannot
        ' be converted throws InvalidCastException, and an out-of-range number throws
        ' OverflowException.
        m_structHeaterPropgram.StopDuringFanOperation = CByte(dg_display(dg_table.GetRowNumFromGridByName("HeaterPropgram.StopDuringFanOperation"), 1))

        m_structMinVentPropgram.OperateAfterEndOfCycle = CByte(dg_display(dg_table.GetRowNumFromGridByName("MinVentPropgram.OperateAfterEndOfCycle"), 1))
        m_structMinVentPropgram.DelayForOperation = dg_table.GetValueFromGridByName("MinVentPropgram.DelayForOperation")
        m_structMinVentPropgram.TimeForOperation = dg_table.GetValueFromGridByName("MinVentPropgram.TimeForOperation")
        m_structMinVentPropgram.FromLevel = dg_table.GetValueFromGridByName("MinVentPropgram.FromLevel")
        m_structMinVentPropgram.ToLevel = dg_table.GetValueFromGridByName("MinVentPropgram.ToLevel")
        m_structMinVentPropgram.FromTime = FromTimeToNum(dg_table.GetValueFromGridByName("MinVentPropgram.FromTime"))
        m_structMinVentPropgram.ToTime = FromTimeToNum(dg_table.GetValueFromGridByName("MinVentPropgram.ToTime"))

        ' The letter suffix selects each sensor's rows, so index 0 reads the C keys, 1 the D keys
        ' and 2 the E keys.
        For i As Int32 = 0 To m_structSensorPropgram.Length - 1
            m_structSensorPropgram(i).TempDiffToOperate = DiffToTransmit(dg_table.GetValueFromGridByName("SensorPropgram.TempDiffToOperate" & m_strArraySensorProgramHeaderLetters(i)))
            m_structSensorPropgram(i).DiffBetweenSensorNumber(0) = dg_table.GetValueFromGridByName("SensorPropgram.DiffBetweenSensorNumber0" & m_strArraySensorProgramHeaderLetters(i))
            m_structSensorPropgram(i).DiffBetweenSensorNumber(1) = dg_table.GetValueFromGridByName("SensorPropgram.DiffBetweenSensorNumber1" & m_strArraySensorProgramHeaderLetters(i))
            m_structSensorPropgram(i).CycleOnTime = dg_table.GetValueFromGridByName("SensorPropgram.CycleOnTime" & m_strArraySensorProgramHeaderLetters(i))
            m_structSensorPropgram(i).CycleOffTime = dg_table.GetValueFromGridByName("SensorPropgram.CycleOffTime" & m_strArraySensorProgramHeaderLetters(i))
            m_structSensorPropgram(i).FromLevel = dg_table.GetValueFromGridByName("SensorPropgram.FromLevel" & m_strArraySensorProgramHeaderLetters(i))
            m_structSensorPropgram(i).ToLevel = dg_table.GetValueFromGridByName("SensorPropgram.ToLevel" & m_strArraySensorProgramHeaderLetters(i))
            m_structSensorPropgram(i).FromTime = FromTimeToNum(dg_table.GetValueFromGridByName("SensorPropgram.FromTime" & m_strArraySensorProgramHeaderLetters(i)))
            m_structSensorPropgram(i).ToTime = FromTimeToNum(dg_table.GetValueFromGridByName("SensorPropgram.ToTime" & m_strArraySensorProgramHeaderLetters(i)))

            m_structSensorPropgram(i).StopDuringFanOperation = CByte(dg_display(dg_table.GetRowNumFromGridByName("SensorPropgram.StopDuringFanOperation" & m_strArraySensorProgramHeaderLetters(i)), 1))
            ' This is the same memory-version test used when the rows were built. Without the row,
            ' VarStirFan is left as it was.
            If m_intMemoryVersion < 11 Then
                m_structSensorPropgram(i).VarStirFan = CByte(dg_display(dg_table.GetRowNumFromGridByName("SensorPropgram.VarStirFan" & m_strArraySensorProgramHeaderLetters(i)), 1))
            End If
            m_structSensorPropgram(i).MinStirFanSpeed = CByte(dg_display(dg_table.GetRowNumFromGridByName("SensorPropgram.MinStirFanSpeed" & m_strArraySensorProgramHeaderLetters(i)), 1))
            m_structSensorPropgram(i).MaxStirFanSpeed = CByte(dg_display(dg_table.GetRowNumFromGridByName("SensorPropgram.MaxStirFanSpeed" & m_strArraySensorProgramHeaderLetters(i)), 1))
        Next
    End Sub

End Class
