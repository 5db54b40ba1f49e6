' Holds a stir-fan program table made of one heater program, one minimum-ventilation program and
' three sensor programs, and moves these values between a byte buffer and an editable two-column
' grid. CopyData reads or writes the structures in a fixed order through the inherited conv_buf.
' ConvertDataFromStructureToDataTable builds the grid rows and records which rows are headers,
' combo boxes or one-decimal values. PrepareGridForDisplay then styles the grid from those lists,
' and UpdateStruct reads the edited rows back by the key names stored in column 2. The key strings
' in the builder and in UpdateStruct must stay identical.
Imports DalnoMex
Imports SolnoLio.cPlatinumTable
Public Class Sys_StirFanProgram
    Inherits SolnoLio.cPlatinumTable

    ''' <summary>
    ''' Every sensor program gets its two-entry DiffBetweenSensorNumber array here, so CopyData and
    ''' the grid code can index entries 0 and 1 without a null array.
    ''' </summary>
    Sub New()
        m_intTableCommandID = 164
        ' The call works in place because an array element of a structure type is a variable, not
        ' a copy. A plain For Each over the array would change only copies.
        For i = 0 To m_structSensorPropgram.Length - 1
            m_structSensorPropgram(i).Initialize()
        Next i
        _ShowColumnsHeader = False
        m_strTableName = ""
    End Sub
    ''' <summary>
    ''' CopyData fills this structure, and the grid edits it. ID has no grid row, so it keeps the
    ''' value CopyData last read. DiffBetweenSensorNumber stays Nothing until Initialize runs.
    ''' </summary>
    Private Structure SensorProgram
        Dim ID As Byte
        Dim TempDiffToOperate As Single
        Dim DiffBetweenSensorNumber() As Byte
        Dim CycleOnTime As Short
        Dim CycleOffTime As Short
        Dim FromLevel As Byte
        Dim ToLevel As Byte
        Dim FromTime As Short
        Dim ToTime As Short
        Dim StopDuringFanOperation As Byte
        Dim VarStirFan As Byte
        Dim MinStirFanSpeed As Byte
        Dim MaxStirFanSpeed As Byte

        ''' <summary>
        ''' ReDim with upper bound 1 gives two elements, indexes 0 and 1. These match the two
        ''' sensor-number slots in CopyData and the two grid rows.
        ''' </summary>
        Sub Initialize()
            ReDim DiffBetweenSensorNumber(1)
        End Sub
    End Structure
    ''' <summary>
    ''' CopyData fills this single instance, and the grid edits it. ID is not shown in the grid, so
    ''' UpdateStruct leaves it at the value CopyData read.
    ''' </summary>
    Private Structure HeaterProgram
        Dim ID As Byte
        Dim DiffBelowTargetToOperate As Single
        Dim CycleOnTime As Short
        Dim CycleOffTime As Short
        Dim FromLevel As Byte
        Dim ToLevel As Byte
        Dim FromTime As Short
        Dim ToTime As Short
        Dim StopDuringFanOperation As Byte
    End Structure
    ''' <summary>
    ''' Like the heater program, ID appears only in the buffer layout. Every other field has its own
    ''' grid row.
    ''' </summary>
    Private Structure MinVentProgram
        Dim ID As Byte
        Dim OperateAfterEndOfCycle As Byte
        Dim DelayForOperation As Short
        Dim TimeForOperation As Short
        Dim FromLevel As Byte
        Dim ToLevel As Byte
        Dim FromTime As Short
        Dim ToTime As Short
    End Structure
    Dim ARRAY_SIZE As Short = 4
    Private m_structHeaterPropgram As HeaterProgram
    Private m_structMinVentPropgram As MinVentProgram
    ''' <summary>
    ''' Upper bound 2 gives three sensor programs. Index i pairs with
    ''' m_strArraySensorProgramHeaderLetters(i) for headers and row keys.
    ''' </summary>
    Private m_structSensorPropgram(2) As SensorProgram
    Private m_strListHeaterProgramParamString As New List(Of String)
    Private m_strListMinVentProgramParamString As New List(Of String)
    Private m_strListSensorProgramParamString As New List(Of String)
    ''' <summary>
    ''' Index 0 is the "none" text, and indexes 1 to 4 are numbered stir fans. A sensor program's
    ''' VarStirFan byte is used directly as an index into this list.
    ''' </summary>
    Private m_strListStirFanCombo As New List(Of String)
    ''' <summary>
    ''' Row numbers of section headers, filled during table building and read by
    ''' PrepareGridForDisplay.
    ''' </summary>
    Private header_rows_list As New List(Of Integer)
    ''' <summary>
    ''' combo_def entries created by define_grid_cell_combo during table building. Each one gives a
    ''' grid row, an item-name prefix and the highest item index.
    ''' </summary>
    Private combo_rows As New List(Of Object)
    ''' <summary>
    ''' Rows whose value column is formatted with one decimal place. These are the two kinds of
    ''' temperature-difference rows.
    ''' </summary>
    Private Decimal_rows As New List(Of Object)

    ''' <summary>
    ''' One letter per sensor program. Each letter replaces "#" in the section header and is
    ''' appended to every row key of that program, so keys stay unique across the three programs.
    ''' The array needs at least as many entries as m_structSensorPropgram, or indexing fails.
    ''' </summary>
    Private m_strArraySensorProgramHeaderLetters() As String = {"C", "D", "E"}

    ''' <summary>
    ''' Builds the localized stir-fan choices after the base initialization. Language is available
    ''' from that point on.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Five entries give indexes 0 to 4. This matches the highest index 4 that the VarStirFan
        ' rows pass to define_grid_cell_combo.
        m_strListStirFanCombo.AddRange({Language("PP_NONE"),
                                        Language("Relay_layout_StirFan") & "1",
                                        Language("Relay_layout_StirFan") & "2",
                                        Language("Relay_layout_StirFan") & "3",
                                        Language("Relay_layout_StirFan") & "4"})
    End Sub

    ''' <summary>
    ''' The same sequence of calls serves both directions, so the buffer layout is set by the call
    ''' order and not by the field order in the structures. Each of the five blocks has ten Byte
    ''' slots, then six Short slots, then two Single slots. Inserting, removing or reordering a call
    ''' shifts every later field.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim temp_Byte As Byte
        Dim temp_Single As Single
        Dim tempShort As Short
        Dim ndx As Integer

        ' i is the running buffer position shared by every call. Each converter call moves it past
        ' the element just handled, so the blocks follow one another with no explicit offsets.
        Dim i As Integer = 1
        ElementConverterA(conv_buf, m_structHeaterPropgram.ID, data_direction, i)
        ElementConverterA(conv_buf, m_structHeaterPropgram.FromLevel, data_direction, i)
        ElementConverterA(conv_buf, m_structHeaterPropgram.ToLevel, data_direction, i)
        ' The temp_Byte, tempShort and temp_Single locals fill layout slots whose values no field
        ' keeps. When reading, they are overwritten and dropped.
        ElementConverterA(conv_buf, temp_Byte, data_direction, i)
        ElementConverterA(conv_buf, temp_Byte, data_direction, i)
        ElementConverterA(conv_buf, temp_Byte, data_direction, i)
        ElementConverterA(conv_buf, temp_Byte, data_direction, i)
        ElementConverterA(conv_buf, temp_Byte, data_direction, i)
        ElementConverterA(conv_buf, temp_Byte, data_direction, i)
        ElementConverterA(conv_buf, m_structHeaterPropgram.StopDuringFanOperation, data_direction, i)
        ' Short section of the heater block: four fields followed by two unused slots, six in all.
        ElementConverterA(conv_buf, m_structHeaterPropgram.CycleOnTime, data_direction, i)
        ElementConverterA(conv_buf, m_structHeaterPropgram.CycleOffTime, data_direction, i)
        ElementConverterA(conv_buf, m_structHeaterPropgram.FromTime, data_direction, i)
        ElementConverterA(conv_buf, m_structHeaterPropgram.ToTime, data_direction, i)
        ElementConverterA(conv_buf, tempShort, data_direction, i)
        ElementConverterA(conv_buf, tempShort, data_direction, i)
        ' Single section: the heater difference, then one unused slot.
        ElementConverterA(conv_buf, m_structHeaterPropgram.DiffBelowTargetToOperate, data_direction, i)
        ElementConverterA(conv_buf, temp_Single, data_direction, i)

        ' The minimum-ventilation block starts directly after the heater block's last Single. It
        ' uses the same ten-byte, six-short, two-single shape.
        ElementConverterA(conv_buf, m_structMinVentPropgram.ID, data_direction, i)
        ElementConverterA(conv_buf, m_structMinVentPropgram.FromLevel, data_direction, i)
        ElementConverterA(conv_buf, m_structMinVentPropgram.ToLevel, data_direction, i)
        ElementConverterA(conv_buf, m_structMinVentPropgram.OperateAfterEndOfCycle, data_direction, i)
        ElementConverterA(conv_buf, temp_Byte, data_direction, i)
        ElementConverterA(conv_buf, temp_Byte, data_direction, i)
        ElementConverterA(conv_buf, temp_Byte, data_direction, i)
        ElementConverterA(conv_buf, temp_Byte, data_direction, i)
        ElementConverterA(conv_buf, temp_Byte, data_direction, i)
        ElementConverterA(conv_buf, temp_Byte, data_direction, i)
        ' In this block the two unused Short slots come before the time fields, unlike in the
        ' heater block.
        ElementConverterA(conv_buf, tempShort, data_direction, i)
        ElementConverterA(conv_buf, tempShort, data_direction, i)
        ElementConverterA(conv_buf, m_structMinVentPropgram.FromTime, data_direction, i)
        ElementConverterA(conv_buf, m_structMinVentPropgram.ToTime, data_direction, i)
        ElementConverterA(conv_buf, m_structMinVentPropgram.DelayForOperation, data_direction, i)
        ElementConverterA(conv_buf, m_structMinVentPropgram.TimeForOperation, data_direction, i)
        ElementConverterA(conv_buf, temp_Single, data_direction, i)
        ElementConverterA(conv_buf, temp_Single, data_direction, i)


        ' Three identical blocks, one per sensor program, in array order.
        For ndx = 0 To m_structSensorPropgram.Length - 1
            ElementConverterA(conv_buf, m_structSensorPropgram(ndx).ID, data_direction, i)
            ElementConverterA(conv_buf, m_structSensorPropgram(ndx).FromLevel, data_direction, i)
            ElementConverterA(conv_buf, m_structSensorPropgram(ndx).ToLevel, data_direction, i)
            ElementConverterA(conv_buf, temp_Byte, data_direction, i)
            ' This needs the two-element array that the constructor creates through Initialize.
            ElementConverterA(conv_buf, m_structSensorPropgram(ndx).DiffBetweenSensorNumber(0), data_direction, i)
            ElementConverterA(conv_buf, m_structSensorPropgram(ndx).DiffBetweenSensorNumber(1), data_direction, i)
            ElementConverterA(conv_buf, m_structSensorPropgram(ndx).VarStirFan, data_direction, i)
            ElementConverterA(conv_buf, m_structSensorPropgram(ndx).MinStirFanSpeed, data_direction, i)
            ElementConverterA(conv_buf, m_structSensorPropgram(ndx).MaxStirFanSpeed, data_direction, i)
            ElementConverterA(conv_buf, m_structSensorPropgram(ndx).StopDuringFanOperation, data_direction, i)
            ElementConverterA(conv_buf, m_structSensorPropgram(ndx).CycleOnTime, data_direction, i)
            ElementConverterA(conv_buf, m_structSensorPropgram(ndx).CycleOffTime, data_direction, i)
            ElementConverterA(conv_buf, m_structSensorPropgram(ndx).FromTime, data_direction, i)
            ElementConverterA(conv_buf, m_structSensorPropgram(ndx).ToTime, data_direction, i)
            ElementConverterA(conv_buf, tempShort, data_direction, i)
            ElementConverterA(conv_buf, tempShort, data_direction, i)
            ElementConverterA(conv_buf, temp_Single, data_direction, i)
            ' Here the unused Single comes first, and the temperature difference comes second.
            ElementConverterA(conv_buf, m_structSensorPropgram(ndx).TempDiffToOperate, data_direction, i)
        Next ndx

    End Sub

    ''' <summary>
    ''' Styles the grid from the row lists filled by ConvertDataFromStructureToDataTable. If that
    ''' has not run, the lists are empty and only column alignment and the read-only label column
    ''' are applied.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim combo_row As combo_def
        Dim k As Integer
        Dim combo_ndx As Integer

        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' All combo cells are created before any items are added. The second loop then fills these
        ' cells.
        For k = 0 To combo_rows.Count - 1
            combo_row = CType(combo_rows(k), combo_def)
            dg_display.CellPresentation(combo_row.grid_row, 1) = New DataGridViewComboBoxCell
        Next
        ' Items come from the stir-fan list or from localized keys formed as prefix plus index.
        ' For example, prefix "PP_Yes_No" with highest index 1 gives "PP_Yes_No0" and
        ' "PP_Yes_No1".
        For k = 0 To combo_rows.Count - 1
            combo_row = combo_rows(k)
            Dim combo_rel_num As Relays = Relays.NONE
            ' The bound is inclusive: nof_combo_rows is the highest item index, not a count. A
            ' stir-fan row defined with 4 adds items 0 to 4, which are all five list entries.
            For combo_ndx = 0 To combo_row.nof_combo_rows
                ' Stir-fan items are already-localized strings, so they are taken from the list
                ' instead of being looked up by key.
                If combo_row.name = "StirFanCombo" Then
                    dg_display.ComboCellList(combo_row.grid_row, 1) = m_strListStirFanCombo(combo_ndx)
                Else
                    dg_display.ComboCellList(combo_row.grid_row, 1) = Language(combo_row.name & combo_ndx)
                End If
            Next

        Next

        ' Header rows are 0, 9, 17, 31 and 45 for the layout built below.
        For k = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list(k), 0)
        Next

        ' "{0:0.0}" shows one decimal place, so a value such as 1.25 displays as 1.3.
        For k = 0 To Decimal_rows.Count - 1
            dg_display.CellFormat(Decimal_rows(k), 1) = "{0:0.0}"
        Next

        Return True
    End Function

    ''' <summary>
    ''' Four stored columns hold the label, the value, the key name and the row number. Only the
    ''' label and value columns are displayed.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        m_intNumberOFColumnsToDisplay = 2
    End Sub

    ''' <summary>
    ''' Rebuilds every row from the structures. k is the current row, j is the next free slot in
    ''' header_rows_list, and s is the next free slot in Decimal_rows. The first Insert at index 0
    ''' into an empty list shows that increase returns the counter before advancing it. Totals: the
    ''' heater section has nine rows, the ventilation section eight, and each sensor section
    ''' fourteen. That gives 59 rows, numbered 0 to 58.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer
        Dim s As Integer = 0
        Dim k As Integer = 0
        Dim j As Integer = 0

        ' The lists are cleared so repeated rebuilds do not pile up stale row numbers for
        ' PrepareGridForDisplay.
        header_rows_list.Clear()
        combo_rows.Clear()
        Decimal_rows.Clear()

        With dg_table
            dg_table.AddRow()
            ' The header row number is recorded before k moves past it. A header row fills only
            ' column 0, so it has no key and UpdateStruct never reads it.
            header_rows_list.Insert(increase(j), k)
            dg_table(increase(k), 0) = Language("Sys_StirFanPorgHeaterHeader").ToString.ToUpper
            '---------------------------------------------------------------------------------------
            dg_table.AddRow()
            dg_table(k, 0) = Language("DiffBelowTargetToOperate")
            ' The stored difference is converted for display here, and UpdateStruct converts it
            ' back with DiffToTransmit.
            dg_table(k, 1) = DiffToView(m_structHeaterPropgram.DiffBelowTargetToOperate)
            dg_table(k, 2) = "HeaterPropgram.DiffBelowTargetToOperate"
            ' The row is recorded while k still points at it. The increase on the next line then
            ' moves k to the next row.
            Decimal_rows.Insert(increase(s), k)
            dg_table(k, 3) = increase(k)
            '---------------------------------------------------------------------------------------
            dg_table.AddRow()
            dg_table(k, 0) = Language("CycleOnTime")
            dg_table(k, 1) = m_structHeaterPropgram.CycleOnTime
            dg_table(k, 2) = "HeaterPropgram.CycleOnTime"
            dg_table(k, 3) = increase(k)
            '---------------------------------------------------------------------------------------
            dg_table.AddRow()
            dg_table(k, 0) = Language("CycleOffTime")
            dg_table(k, 1) = m_structHeaterPropgram.CycleOffTime
            dg_table(k, 2) = "HeaterPropgram.CycleOffTime"
            dg_table(k, 3) = increase(k)
            '---------------------------------------------------------------------------------------
            dg_table.AddRow()
            dg_table(k, 0) = Language("FromLevel")
            dg_table(k, 1) = m_structHeaterPropgram.FromLevel
            dg_table(k, 2) = "HeaterPropgram.FromLevel"
            dg_table(k, 3) = increase(k)
            '---------------------------------------------------------------------------------------
            dg_table.AddRow()
            dg_table(k, 0) = Language("ToLevel")
            dg_table(k, 1) = m_structHeaterPropgram.ToLevel
            dg_table(k, 2) = "HeaterPropgram.ToLevel"
            dg_table(k, 3) = increase(k)
            '---------------------------------------------------------------------------------------
            dg_table.AddRow()
            dg_table(k, 0) = Language("FromTime")
            ' Stored times go through FromNumToTime for display, and FromTimeToNum reverses this
            ' in UpdateStruct.
            dg_table(k, 1) = FromNumToTime(m_structHeaterPropgram.FromTime)
            dg_table(k, 2) = "HeaterPropgram.FromTime"
            dg_table(k, 3) = increase(k)
            '--------------------------------------------------------------------------------------- 
            dg_table.AddRow()
            dg_table(k, 0) = Language("ToTime")
            dg_table(k, 1) = FromNumToTime(m_structHeaterPropgram.ToTime)
            dg_table(k, 2) = "HeaterPropgram.ToTime"
            dg_table(k, 3) = increase(k)
            '---------------------------------------------------------------------------------------
            dg_table.AddRow()
            dg_table(k, 0) = Language("StopDuringFanOperation")
            ' The shown text is the localized key built from the stored byte. For example, 1 gives
            ' "PP_Yes_No1", the same key PrepareGridForDisplay uses for combo item 1.
            dg_table(k, 1) = Language("PP_Yes_No" & m_structHeaterPropgram.StopDuringFanOperation)
            dg_table(k, 2) = "HeaterPropgram.StopDuringFanOperation"
            ' On combo rows, column 3 gets plain k, because the increase happens in the next call.
            ' That call passes the current row to define_grid_cell_combo with highest item index
            ' 1, then advances k.
            dg_table(k, 3) = k
            define_grid_cell_combo(increase(k), 1, "PP_Yes_No", combo_rows)
            '---------------------------------------------------------------------------------------
            dg_table.AddRow()
            ' This becomes row 9, right after the heater's eight value rows at 1 to 8.
            header_rows_list.Insert(increase(j), k)
            dg_table(increase(k), 0) = Language("Sys_StirFanPorgMinVentHeader").ToString.ToUpper
            '---------------------------------------------------------------------------------------
            dg_table.AddRow()

            dg_table(k, 0) = Language("OperateAfterEndOfCycle")
            dg_table(k, 1) = Language("PP_On_Off" & m_structMinVentPropgram.OperateAfterEndOfCycle)
            dg_table(k, 2) = "MinVentPropgram.OperateAfterEndOfCycle"
            dg_table(k, 3) = k
            define_grid_cell_combo(increase(k), 1, "PP_On_Off", combo_rows)
            '---------------------------------------------------------------------------------------
            dg_table.AddRow()
            dg_table(k, 0) = Language("DelayForOperation")
            dg_table(k, 1) = m_structMinVentPropgram.DelayForOperation
            dg_table(k, 2) = "MinVentPropgram.DelayForOperation"
            dg_table(k, 3) = increase(k)
            '--------------------------------------------------------------------------------------- 
            dg_table.AddRow()
            dg_table(k, 0) = Language("TimeForOperation")
            dg_table(k, 1) = m_structMinVentPropgram.TimeForOperation
            dg_table(k, 2) = "MinVentPropgram.TimeForOperation"
            dg_table(k, 3) = increase(k)
            '---------------------------------------------------------------------------------------
            dg_table.AddRow()
            dg_table(k, 0) = Language("FromLevel")
            dg_table(k, 1) = m_structMinVentPropgram.FromLevel
            dg_table(k, 2) = "MinVentPropgram.FromLevel"
            dg_table(k, 3) = increase(k)
            '---------------------------------------------------------------------------------------
            dg_table.AddRow()
            dg_table(k, 0) = Language("ToLevel")
            dg_table(k, 1) = m_structMinVentPropgram.ToLevel
            dg_table(k, 2) = "MinVentPropgram.ToLevel"
            dg_table(k, 3) = increase(k)
            '---------------------------------------------------------------------------------------
            dg_table.AddRow()
            dg_table(k, 0) = Language("FromTime")
            dg_table(k, 1) = FromNumToTime(m_structMinVentPropgram.FromTime)
            dg_table(k, 2) = "MinVentPropgram.FromTime"
            dg_table(k, 3) = increase(k)
            '--------------------------------------------------------------------------------------- 
            dg_table.AddRow()
            dg_table(k, 0) = Language("ToTime")
            dg_table(k, 1) = FromNumToTime(m_structMinVentPropgram.ToTime)
            dg_table(k, 2) = "MinVentPropgram.ToTime"
            dg_table(k, 3) = increase(k)
            '--------------------------------------------------------------------------------------- 

            For i = 0 To m_structSensorPropgram.Length - 1
                ' Each pass adds a header plus thirteen value rows. For the first program, the
                ' header is row 17, the temperature difference is row 18, and the combo rows are
                ' 27 and 28.
                dg_table.AddRow()
                header_rows_list.Insert(increase(j), k)
                ' The "#" in the localized header text is replaced with this program's letter.
                dg_table(increase(k), 0) = Language("Sys_StirFanPorgSensorHeader").ToString.ToUpper.Replace("#", m_strArraySensorProgramHeaderLetters(i))
                '---------------------------------------------------------------------------------------
                dg_table.AddRow()
                dg_table(k, 0) = Language("TempDiffToOperate")
                dg_table(k, 1) = DiffToView(m_structSensorPropgram(i).TempDiffToOperate)
                ' The letter suffix makes each key unique across programs. UpdateStruct rebuilds
                ' exactly the same strings to find the rows.
                dg_table(k, 2) = "SensorPropgram.TempDiffToOperate" & m_strArraySensorProgramHeaderLetters(i)
                Decimal_rows.Insert(increase(s), k)
                dg_table(k, 3) = increase(k)
                '---------------------------------------------------------------------------------------
                dg_table.AddRow()
                dg_table(k, 0) = Language("DiffBetweenSensorNumber")
                dg_table(k, 1) = m_structSensorPropgram(i).DiffBetweenSensorNumber(0)
                dg_table(k, 2) = "SensorPropgram.DiffBetweenSensorNumber0" & m_strArraySensorProgramHeaderLetters(i)
                dg_table(k, 3) = increase(k)
                '---------------------------------------------------------------------------------------
                dg_table.AddRow()
                dg_table(k, 0) = Language("DiffBetweenSensorNumber")
                dg_table(k, 1) = m_structSensorPropgram(i).DiffBetweenSensorNumber(1)
                dg_table(k, 2) = "SensorPropgram.DiffBetweenSensorNumber1" & m_strArraySensorProgramHeaderLetters(i)
                dg_table(k, 3) = increase(k)
                '---------------------------------------------------------------------------------------
                dg_table.AddRow()
                dg_table(k, 0) = Language("CycleOnTime")
                dg_table(k, 1) = m_structSensorPropgram(i).CycleOnTime
                dg_table(k, 2) = "SensorPropgram.CycleOnTime" & m_strArraySensorProgramHeaderLetters(i)
                dg_table(k, 3) = increase(k)
                '--------------------------------------------------------------------------------------- 
                dg_table.AddRow()
                dg_table(k, 0) = Language("CycleOffTime")
                dg_table(k, 1) = m_structSensorPropgram(i).CycleOffTime
                dg_table(k, 2) = "SensorPropgram.CycleOffTime" & m_strArraySensorProgramHeaderLetters(i)
                dg_table(k, 3) = increase(k)
                '--------------------------------------------------------------------------------------- 
                dg_table.AddRow()
                dg_table(k, 0) = Language("FromLevel")
                dg_table(k, 1) = m_structSensorPropgram(i).FromLevel
                dg_table(k, 2) = "SensorPropgram.FromLevel" & m_strArraySensorProgramHeaderLetters(i)
                dg_table(k, 3) = increase(k)
                '--------------------------------------------------------------------------------------- 
                dg_table.AddRow()
                dg_table(k, 0) = Language("ToLevel")
                dg_table(k, 1) = m_structSensorPropgram(i).ToLevel
                dg_table(k, 2) = "SensorPropgram.ToLevel" & m_strArraySensorProgramHeaderLetters(i)
                dg_table(k, 3) = increase(k)
                '--------------------------------------------------------------------------------------- 
                dg_table.AddRow()
                dg_table(k, 0) = Language("FromTime")
                dg_table(k, 1) = FromNumToTime(m_structSensorPropgram(i).FromTime)
                dg_table(k, 2) = "SensorPropgram.FromTime" & m_strArraySensorProgramHeaderLetters(i)
                dg_table(k, 3) = increase(k)
                '--------------------------------------------------------------------------------------- 
                dg_table.AddRow()
                dg_table(k, 0) = Language("ToTime")
                dg_table(k, 1) = FromNumToTime(m_structSensorPropgram(i).ToTime)
                dg_table(k, 2) = "SensorPropgram.ToTime" & m_strArraySensorProgramHeaderLetters(i)
                dg_table(k, 3) = increase(k)
                '--------------------------------------------------------------------------------------- 
                dg_table.AddRow()
                dg_table(k, 0) = Language("StopDuringFanOperation")
                dg_table(k, 1) = Language("PP_Yes_No" & m_structSensorPropgram(i).StopDuringFanOperation)
                dg_table(k, 2) = "SensorPropgram.StopDuringFanOperation" & m_strArraySensorProgramHeaderLetters(i)
                dg_table(k, 3) = k
                define_grid_cell_combo(increase(k), 1, "PP_Yes_No", combo_rows)
                '--------------------------------------------------------------------------------------- 
                dg_table.AddRow()
                dg_table(k, 0) = Language("VarStirFan")
                ' The stored byte indexes the five-entry stir-fan list, so a value above 4 raises
                ' ArgumentOutOfRangeException here.
                dg_table(k, 1) = m_strListStirFanCombo(m_structSensorPropgram(i).VarStirFan)
                dg_table(k, 2) = "SensorPropgram.VarStirFan" & m_strArraySensorProgramHeaderLetters(i)
                dg_table(k, 3) = k
                ' Highest item index 4 makes PrepareGridForDisplay add all five stir-fan list
                ' entries to this combo.
                define_grid_cell_combo(increase(k), 4, "StirFanCombo", combo_rows)
                '--------------------------------------------------------------------------------------- 
                dg_table.AddRow()
                dg_table(k, 0) = Language("MinStirFanSpeed")
                dg_table(k, 1) = m_structSensorPropgram(i).MinStirFanSpeed
                dg_table(k, 2) = "SensorPropgram.MinStirFanSpeed" & m_strArraySensorProgramHeaderLetters(i)
                dg_table(k, 3) = increase(k)
                '--------------------------------------------------------------------------------------- 
                dg_table.AddRow()
                dg_table(k, 0) = Language("MaxStirFanSpeed")
                dg_table(k, 1) = m_structSensorPropgram(i).MaxStirFanSpeed
                dg_table(k, 2) = "SensorPropgram.MaxStirFanSpeed" & m_strArraySensorProgramHeaderLetters(i)
                dg_table(k, 3) = increase(k)
                '---------------------------------------------------------------------------------------
            Next i
        End With
        ' k now equals the number of rows added, which is 59.
        m_intTableTotalRows = k

        ' This is called only after every row, key and row number exists.
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Writes edited grid values back into the structures, finding each row by the key stored in
    ''' column 2. Any key renamed in ConvertDataFromStructureToDataTable must be renamed here too.
    ''' The ID fields have no rows and keep their buffer values.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Integer
        With dg_table
            ' DiffToTransmit reverses the DiffToView conversion used when the row was built.
            m_structHeaterPropgram.DiffBelowTargetToOperate = DiffToTransmit(.GetValueFromGridByName("HeaterPropgram.DiffBelowTargetToOperate"))
            m_structHeaterPropgram.CycleOnTime = .GetValueFromGridByName("HeaterPropgram.CycleOnTime")
            m_structHeaterPropgram.CycleOffTime = .GetValueFromGridByName("HeaterPropgram.CycleOffTime")
            ' The grid value is converted implicitly to the field's type, so a level outside a
            ' Byte's 0 to 255 range, such as 300, raises OverflowException.
            m_structHeaterPropgram.FromLevel = .GetValueFromGridByName("HeaterPropgram.FromLevel")
            m_structHeaterPropgram.ToLevel = .GetValueFromGridByName("HeaterPropgram.ToLevel")
            m_structHeaterPropgram.FromTime = FromTimeToNum(.GetValueFromGridByName("HeaterPropgram.FromTime"))
            m_structHeaterPropgram.ToTime = FromTimeToNum(.GetValueFromGridByName("HeaterPropgram.ToTime"))
            ' Combo rows are read from column 1 of the display grid at the row found by key, not
            ' from the data table.
            m_structHeaterPropgram.StopDuringFanOperation = dg_display(GetRowNumFromGridByName(dg_table, "HeaterPropgram.StopDuringFanOperation"), 1)
            m_structMinVentPropgram.OperateAfterEndOfCycle = dg_display(GetRowNumFromGridByName(dg_table, "MinVentPropgram.OperateAfterEndOfCycle"), 1)
            m_structMinVentPropgram.DelayForOperation = .GetValueFromGridByName("MinVentPropgram.DelayForOperation")
            m_structMinVentPropgram.TimeForOperation = .GetValueFromGridByName("MinVentPropgram.TimeForOperation")

            m_structMinVentPropgram.FromLevel = .GetValueFromGridByName("MinVentPropgram.FromLevel")
            m_structMinVentPropgram.ToLevel = .GetValueFromGridByName("MinVentPropgram.ToLevel")
            m_structMinVentPropgram.FromTime = FromTimeToNum(.GetValueFromGridByName("MinVentPropgram.FromTime"))
            m_structMinVentPropgram.ToTime = FromTimeToNum(.GetValueFromGridByName("MinVentPropgram.ToTime"))
            ' Keys are rebuilt with the same letter for each index, so program i reads only its
            ' own rows.
            For i = 0 To m_structSensorPropgram.Length - 1
                m_structSensorPropgram(i).TempDiffToOperate = DiffToTransmit(.GetValueFromGridByName("SensorPropgram.TempDiffToOperate" & m_strArraySensorProgramHeaderLetters(i)))
                m_structSensorPropgram(i).DiffBetweenSensorNumber(0) = .GetValueFromGridByName("SensorPropgram.DiffBetweenSensorNumber0" & m_strArraySensorProgramHeaderLetters(i))
                m_structSensorPropgram(i).DiffBetweenSensorNumber(1) = .GetValueFromGridByName("SensorPropgram.DiffBetweenSensorNumber1" & m_strArraySensorProgramHeaderLetters(i))
                m_structSensorPropgram(i).CycleOnTime = .GetValueFromGridByName("SensorPropgram.CycleOnTime" & m_strArraySensorProgramHeaderLetters(i))
                m_structSensorPropgram(i).CycleOffTime = .GetValueFromGridByName("SensorPropgram.CycleOffTime" & m_strArraySensorProgramHeaderLetters(i))
                m_structSensorPropgram(i).FromLevel = .GetValueFromGridByName("SensorPropgram.FromLevel" & m_strArraySensorProgramHeaderLetters(i))
                m_structSensorPropgram(i).ToLevel = .GetValueFromGridByName("SensorPropgram.ToLevel" & m_strArraySensorProgramHeaderLetters(i))
                m_structSensorPropgram(i).FromTime = FromTimeToNum(.GetValueFromGridByName("SensorPropgram.FromTime" & m_strArraySensorProgramHeaderLetters(i)))
                m_structSensorPropgram(i).ToTime = FromTimeToNum(.GetValueFromGridByName("SensorPropgram.ToTime" & m_strArraySensorProgramHeaderLetters(i)))

                m_structSensorPropgram(i).StopDuringFanOperation = dg_display(GetRowNumFromGridByName(dg_table, "SensorPropgram.StopDuringFanOperation" & m_strArraySensorProgramHeaderLetters(i)), 1)
                ' The value read here lands in a Byte that CopyData writes to the buffer and that
                ' later indexes the stir-fan list when the table is rebuilt.
                m_structSensorPropgram(i).VarStirFan = dg_display(GetRowNumFromGridByName(dg_table, "SensorPropgram.VarStirFan" & m_strArraySensorProgramHeaderLetters(i)), 1)
                ' Both speed rows are also read from the display grid, even though they are plain
                ' numeric rows and not combo rows.
                m_structSensorPropgram(i).MinStirFanSpeed = dg_display(GetRowNumFromGridByName(dg_table, "SensorPropgram.MinStirFanSpeed" & m_strArraySensorProgramHeaderLetters(i)), 1)
                m_structSensorPropgram(i).MaxStirFanSpeed = dg_display(GetRowNumFromGridByName(dg_table, "SensorPropgram.MaxStirFanSpeed" & m_strArraySensorProgramHeaderLetters(i)), 1)

            Next
        End With
    End Sub


End Class
