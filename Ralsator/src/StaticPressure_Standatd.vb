' Keeps a static-pressure settings table in step between a raw controller buffer (conv_buf),
' in-memory structures and an editable grid, with Table_Version choosing one of four layouts.
' Versions 1 and 2 store values in the press array of low/high set points and alarms, while
' versions 3 and 4 use new_static_pressure_struct, split into minimum-vent, tunnel and attic
' groups. CopyData moves fields between conv_buf and the structures,
' ConvertDataFromStructureToDataTable fills grid rows, PrepareGridForDisplay formats them,
' ValueValidation checks each edited cell, and UpdateStruct writes the grid back. For versions 3
' and 4 the grid fill records header and value rows in header_rows_list and Decimal_rows, so it
' must run before PrepareGridForDisplay. Every public entry point does nothing for a version
' outside 1 to 4, and PrepareGridForDisplay then returns False.
Imports SolnoLio
Imports DalnoMex.Utilities

Public Class StaticPressure_Standatd : Inherits cPlatinumTable
    Private Enum CONVERT_TYPE
        ARM
        XA
    End Enum
    ''' <summary>
    ''' Starting size of press, giving two records (indexes 0 and 1) for version 1; InitializeTable
    ''' enlarges press for version 2.
    ''' </summary>
    Private ARRAY_SIZE As Short = 2
    ''' <summary>
    ''' Low/high set point and low/high alarm records used only by versions 1 and 2; CopyDataVer1/2
    ''' fill them from conv_buf, and the grid methods map one record to one column (version 1) or
    ''' one row block (version 2).
    ''' </summary>
    Private press(ARRAY_SIZE - 1) As PressureStandard_Struct
    ''' <summary>
    ''' Holds the twelve version 3 and 4 values in three groups: mv_pressure (two low/high target
    ''' pairs plus alarms), tunnel_pressure (targets plus alarms) and attic_pressure (targets only).
    ''' </summary>
    Private new_static_pressure_struct As New_PressureStandard_Struct
    Private header_rows As Byte()
    ''' <summary>
    ''' Row indexes of the group header rows, written by UpdateDataGridVer3/4 and read by
    ''' DisplayDataGridVer3 to mark those rows as headers.
    ''' </summary>
    Private header_rows_list As New List(Of Integer)
    ''' <summary>
    ''' Row indexes of every value row, written by UpdateDataGridVer3/4 and read by
    ''' DisplayDataGridVer3 to give each value cell a unit-dependent number format.
    ''' </summary>
    Private Decimal_rows As New List(Of Object)

    ''' <summary>
    ''' Sets the command identifier this table uses with the base class, hides the column header row
    ''' and allows the table to be sent.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 41
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub
    ''' <summary>
    ''' Chooses the buffer layout from Table_Version; versions 3 and 4 share the same byte layout,
    ''' so only the grid mapping separates them.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
            Case 2
                CopyDataVer2(data_direction)
            Case 3, 4
                CopyDataVer3(data_direction)
        End Select
    End Sub
    ''' <summary>
    ''' Walks conv_buf one press record at a time, copying four 4-byte fields in the direction
    ''' data_direction gives.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim cnt As Integer = 0
        ' i is the 1-based start of each record and cnt the press index. For example, with a
        ' 16-byte record and m_intTotalTableDataSize of 32, i takes 1 and 17 and fills press(0)
        ' and press(1); a larger size would step past the end of press.
        For i As Integer = 1 To m_intTotalTableDataSize Step Len(press(0))
            ElementConverter(conv_buf, press(cnt).Low_Set, data_direction, i)
            ' The four fields sit at offsets 0, 4, 8 and 12 of each record, in the order Low_Set,
            ' High_Set, Low_Alarm, High_Alarm.
            ElementConverter(conv_buf, press(cnt).High_Set, data_direction, i + 4)
            ElementConverter(conv_buf, press(cnt).Low_Alarm, data_direction, i + 8)
            ElementConverter(conv_buf, press(cnt).High_Alarm, data_direction, i + 12)
            cnt += 1
        Next
    End Sub
    ''' <summary>
    ''' Same record walk as version 1, but press has three entries here because InitializeTable
    ''' resized it for version 2.
    ''' </summary>
    Private Sub CopyDataVer2(ByVal data_direction As DalnoMex.DataDirection)
        Dim cnt As Integer = 0
        ' The upper bound is one less than the data size, so no record starts on the very last
        ' byte. For example, a 16-byte record and a size of 48 give i = 1, 17, 33, filling
        ' press(0) to press(2).
        For i As Integer = 1 To m_intTotalTableDataSize - 1 Step Len(press(0))
            ElementConverter(conv_buf, press(cnt).Low_Set, data_direction, i)
            ElementConverter(conv_buf, press(cnt).High_Set, data_direction, i + 4)
            ElementConverter(conv_buf, press(cnt).Low_Alarm, data_direction, i + 8)
            ElementConverter(conv_buf, press(cnt).High_Alarm, data_direction, i + 12)
            cnt += 1
        Next
    End Sub
    ''' <summary>
    ''' Moves the twelve version 3 and 4 values in a fixed sequence, starting at buffer position 1.
    ''' </summary>
    Private Sub CopyDataVer3(ByVal data_direction As DalnoMex.DataDirection)
        Dim ptr As Integer = 1
        ' Every call receives the same ptr, and this method never moves it itself, so the order of
        ' these calls alone defines the field order in conv_buf: the minimum-vent first pair,
        ' second pair and alarms, then the tunnel targets and alarms, then the attic targets.
        ' Reordering the lines changes the wire layout.
        ElementConverterA(conv_buf, new_static_pressure_struct.mv_pressure.LowTarget(0), data_direction, ptr)
        ElementConverterA(conv_buf, new_static_pressure_struct.mv_pressure.LowTarget(1), data_direction, ptr)
        ElementConverterA(conv_buf, new_static_pressure_struct.mv_pressure.HighTarget(0), data_direction, ptr)
        ElementConverterA(conv_buf, new_static_pressure_struct.mv_pressure.HighTarget(1), data_direction, ptr)
        ElementConverterA(conv_buf, new_static_pressure_struct.mv_pressure.LowAlarm, data_direction, ptr)
        ElementConverterA(conv_buf, new_static_pressure_struct.mv_pressure.HighAlarm, data_direction, ptr)
        ElementConverterA(conv_buf, new_static_pressure_struct.tunnel_pressure.LowTarget, data_direction, ptr)
        ElementConverterA(conv_buf, new_static_pressure_struct.tunnel_pressure.HighTarget, data_direction, ptr)
        ElementConverterA(conv_buf, new_static_pressure_struct.tunnel_pressure.LowAlarm, data_direction, ptr)
        ElementConverterA(conv_buf, new_static_pressure_struct.tunnel_pressure.HighAlarm, data_direction, ptr)
        ElementConverterA(conv_buf, new_static_pressure_struct.attic_pressure.LowTarget, data_direction, ptr)
        ElementConverterA(conv_buf, new_static_pressure_struct.attic_pressure.HighTarget, data_direction, ptr)
    End Sub
    ''' <summary>
    ''' Converts one pressure between controller and display form. On an ARM controller only
    ''' data_direction matters; otherwise the zero offset and the convert argument are passed on.
    ''' Grid-filling callers pass convert = 1 and Copy_From_Struct_To_Table, while struct-updating
    ''' callers leave convert at 0 and the direction at Copy_From_Table_To_Struct. The result is
    ''' returned as Object, so callers rely on implicit conversion when storing it.
    ''' </summary>
    Private Function ConvertPressure(ByVal Pressure As Single, Optional ByVal Zero_Press As Single = 0, Optional ByVal convert As Single = 0, Optional ByVal data_direction As DalnoMex.DataDirection = DalnoMex.DataDirection.Copy_From_Table_To_Struct) As Object
        If m_boolArmControllerType Then
            Return PressureConvertArm(Pressure, data_direction)
        Else
            Return Pressure_Convert(Pressure, Zero_Press, convert)
        End If
    End Function
    ''' <summary>
    ''' Base initialisation runs first so that Table_Version is known before the version-specific
    ''' sizing below.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        If Table_Version = 2 Then
            'VERSION 2 
            _ShowColumnsHeader = False
            ' Version 2 needs a third record for the attic pair; ReDim without Preserve also
            ' clears any values already in press.
            ARRAY_SIZE = 3
            ReDim press(2)
        End If
        ' The new-style structure is initialised for every version, including 1 and 2, which never
        ' read it.
        new_static_pressure_struct.init()
    End Sub
    ''' <summary>
    ''' Applies version-specific formatting to the display grid after the data table has been
    ''' filled; versions 3 and 4 share one display routine.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Select Case Table_Version
            Case 1
                Return DisplayDataGridVer1(dg_display)
            Case 2
                Return DisplayDataGridVer2(dg_display)
            Case 3, 4
                Return DisplayDataGridVer3(dg_display)
        End Select
    End Function
    ''' <summary>
    ''' Version 1 grid: column 0 holds read-only row labels, and columns 1 and 2 hold one press
    ''' record each.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        'set first column
        dg_display.TheDataGrid.Columns(0).HeaderText = ""
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.TheDataGrid.Columns(1).HeaderText = Language("PP_PRESSURE_side")
        dg_display.TheDataGrid.Columns(2).HeaderText = Language("PP_PRESSURE_tunnel")
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnAlignment(2) = DataGridViewContentAlignment.MiddleCenter
        dg_display.ColumnSpecialPresentation(1, "0.000") = DalnoMex.Column_Special_Presentation.Minus
        ' Pascal values show as whole numbers, inch_Hg with two decimals, and the other listed
        ' units with three. Any other unit leaves the column formats unchanged.
        Select Case _PressureUnit
            Case DalnoMex.PressureUnits.in_wg
                dg_display.ColumnFormat(1) = "{0:0.000}"
                dg_display.ColumnFormat(2) = "{0:0.000}"
            Case DalnoMex.PressureUnits.Pascal
                dg_display.ColumnFormat(1) = "{0:0}"
                dg_display.ColumnFormat(2) = "{0:0}"
            Case DalnoMex.PressureUnits.mm_ba, DalnoMex.PressureUnits.Pascal10
                dg_display.ColumnFormat(1) = "{0:0.000}"
                dg_display.ColumnFormat(2) = "{0:0.000}"
            Case DalnoMex.PressureUnits.inch_Hg
                dg_display.ColumnFormat(1) = "{0:0.00}"
                dg_display.ColumnFormat(2) = "{0:0.00}"
        End Select
        Return True
    End Function
    ''' <summary>
    ''' Version 2 grid is a single value column split into three blocks, each opened by a header row
    ''' whose label comes from UpdateDataGridVer2.
    ''' </summary>
    Private Function DisplayDataGridVer2(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        'rows 1,6,11 are headers
        dg_display.SetRowAsHeader(0, 0)
        dg_display.SetRowAsHeader(5, 0)
        dg_display.SetRowAsHeader(10, 0)
        dg_display.ColumnSpecialPresentation(1, "0.000") = DalnoMex.Column_Special_Presentation.Minus
        dg_display.TheDataGrid.Columns(0).ReadOnly = True
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        'set column formatting
        Select Case _PressureUnit
            Case DalnoMex.PressureUnits.in_wg
                For i As Integer = 1 To 4
                    dg_display.ColumnFormat(i) = "{0:0.000}"
                    dg_display.ColumnFormat(i + 5) = "{0:0.000}"
                Next
            Case DalnoMex.PressureUnits.Pascal
                For i As Integer = 1 To 4
                    dg_display.ColumnFormat(i) = "{0:0}"
                    dg_display.ColumnFormat(i + 5) = "{0:0}"
                Next
            Case DalnoMex.PressureUnits.mm_ba, DalnoMex.PressureUnits.Pascal10
                For i As Integer = 1 To 4
                    dg_display.ColumnFormat(i) = "{0:0.000}"
                    dg_display.ColumnFormat(i + 5) = "{0:0.000}"
                Next
            Case DalnoMex.PressureUnits.inch_Hg
                For i As Integer = 1 To 4
                    dg_display.ColumnFormat(i) = "{0:0.00}"
                    dg_display.ColumnFormat(i + 5) = "{0:0.00}"
                Next
        End Select
        'static pressure
        dg_display.ColumnFormat(11) = "{0:0.000}"
        dg_display.ColumnFormat(12) = "{0:0.000}"
        Return True
    End Function
    ''' <summary>
    ''' Formatting depends on the row lists recorded during the grid fill. If UpdateDataGridVer3/4
    ''' has not run yet, both lists are empty and no header rows or cell formats are applied.
    ''' </summary>
    Private Function DisplayDataGridVer3(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        ' Marks each recorded group header row (rows 0, 7 and 12 in the layout
        ' UpdateDataGridVer3/4 builds) as a header.
        For i As Integer = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list(i), 0)
        Next
        dg_display.ColumnSpecialPresentation(1, "0.000") = DalnoMex.Column_Special_Presentation.Minus
        ' Sets the value cell of each recorded row to the unit's decimal format, using the same
        ' unit-to-decimals mapping as the other display versions.
        For i As Integer = 0 To Decimal_rows.Count - 1
            Select Case _PressureUnit
                Case DalnoMex.PressureUnits.in_wg
                    dg_display.CellFormat(Decimal_rows(i), 1) = "{0:0.000}"
                Case DalnoMex.PressureUnits.Pascal
                    dg_display.CellFormat(Decimal_rows(i), 1) = "{0:0}"
                Case DalnoMex.PressureUnits.mm_ba, DalnoMex.PressureUnits.Pascal10
                    dg_display.CellFormat(Decimal_rows(i), 1) = "{0:0.000}"
                Case DalnoMex.PressureUnits.inch_Hg
                    dg_display.CellFormat(Decimal_rows(i), 1) = "{0:0.00}"
            End Select
            ' Column 2 holds the row's key string, so the attic rows are recognised by their key
            ' and reset to three decimals after the unit format has been applied.
            If dg_display(Decimal_rows(i), 2).ToString.Contains("Attic") Then
                dg_display.CellFormat(Decimal_rows(i), 1) = "{0:0.000}"
            End If
        Next
        Return True
    End Function
    ''' <summary>
    ''' Grid size per version. Version 1 has 4 parameter rows by 3 columns (labels plus two
    ''' records). Version 2 has 13 rows: three headers plus 4, 4 and 2 values.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Select Case Table_Version
            Case 1
                m_intTableTotalColumns = 3
                m_intTableTotalRows = 4
            Case 2
                m_intTableTotalColumns = 2
                m_intTableTotalRows = 13
            ' Versions 3 and 4 have 15 rows (three headers plus 6, 4 and 2 values) and five
            ' columns: label, value, key string and row index, with only the first two columns
            ' counted for display.
            Case 3, 4
                m_intTableTotalColumns = 5
                m_intNumberOFColumnsToDisplay = 2
                m_intTableTotalRows = 15
        End Select
    End Sub
    ''' <summary>
    ''' Unlike the other dispatchers, this one separates version 3 from version 4, because they
    ''' convert values for the grid differently.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Select Case Table_Version
            Case 1
                UpdateDataGridVer1(dg_table)
            Case 2
                UpdateDataGridVer2(dg_table)
            Case 3
                UpdateDataGridVer3(dg_table)
            Case 4
                UpdateDataGridVer4(dg_table)
        End Select
    End Sub
    ''' <summary>
    ''' Fills the version 1 grid with a label column and one column per press record, then refreshes
    ''' the validation fallback data.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)
        'add headers to rows
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table.AddData(Language("PP_PRESSURE" & i + 1), i, 0)
        Next

        ' With m_intTableTotalColumns = 3, i runs over 1 and 2, so column 1 shows press(0) and
        ' column 2 shows press(1). Rows 0 to 3 are Low_Set, High_Set, Low_Alarm and High_Alarm.
        For i As Integer = 1 To m_intTableTotalColumns - 1
            dg_table.AddData(ConvertPressure(press(i - 1).Low_Set, m_snlZeroPressure, 1), 0, i)
            dg_table.AddData(ConvertPressure(press(i - 1).High_Set, m_snlZeroPressure, 1), 1, i)
            dg_table.AddData(ConvertPressure(press(i - 1).Low_Alarm, m_snlZeroPressure, 1), 2, i)
            dg_table.AddData(ConvertPressure(press(i - 1).High_Alarm, m_snlZeroPressure, 1), 3, i)
        Next
        ' Called once every cell is filled. The ValueValidation methods fall back on help_array
        ' values whenever they reject an edit.
        UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' Writes the three block headers, the row labels and the ten values at fixed row indexes,
    ''' which UpdateStructVer2 and ValueValidationVer2 read back at the same positions.
    ''' </summary>
    Private Sub UpdateDataGridVer2(ByRef dg_table As DalnoMex.datagridTable)
        dg_table.AddData(Language("Static_pressure_STD_MinVentHeader"), 0, 0)
        dg_table.AddData(Language("Static_pressure_STD_TunnelVentHeader"), 5, 0)
        dg_table.AddData(Language("Static_pressure_STD_AtticHeader"), 10, 0)
        'add headers to rows
        For i As Integer = 1 To 4
            dg_table.AddData(Language("PP_PRESSURE" & i), i, 0)
            dg_table.AddData(Language("PP_PRESSURE" & i), i + 5, 0)
        Next
        'static pressure
        dg_table.AddData(Language("PP_PRESSURE1"), 11, 0)
        dg_table.AddData(Language("PP_PRESSURE2"), 12, 0)

        ' Block one, rows 1 to 4, holds press(0) in the order Low_Set, High_Set, Low_Alarm,
        ' High_Alarm; block two repeats this for press(1) at rows 6 to 9.
        dg_table.AddData(ConvertPressure(press(0).Low_Set, m_snlZeroPressure, 1), 1, 1)
        dg_table.AddData(ConvertPressure(press(0).High_Set, m_snlZeroPressure, 1), 2, 1)
        dg_table.AddData(ConvertPressure(press(0).Low_Alarm, m_snlZeroPressure, 1), 3, 1)
        dg_table.AddData(ConvertPressure(press(0).High_Alarm, m_snlZeroPressure, 1), 4, 1)

        dg_table.AddData(ConvertPressure(press(1).Low_Set, m_snlZeroPressure, 1), 6, 1)
        dg_table.AddData(ConvertPressure(press(1).High_Set, m_snlZeroPressure, 1), 7, 1)
        dg_table.AddData(ConvertPressure(press(1).Low_Alarm, m_snlZeroPressure, 1), 8, 1)
        dg_table.AddData(ConvertPressure(press(1).High_Alarm, m_snlZeroPressure, 1), 9, 1)

        ' The attic block carries only the set points of press(2), at rows 11 and 12; its alarm
        ' fields are not shown.
        dg_table.AddData(ConvertPressure(press(2).Low_Set, m_snlZeroPressure, 1), 11, 1)
        dg_table.AddData(ConvertPressure(press(2).High_Set, m_snlZeroPressure, 1), 12, 1)
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Builds the version 3 and 4 row layout. Each value row gets a label (column 0), a converted
    ''' value (column 1), a key string (column 2) and its own row index (column 3). The increments
    ''' place the minimum-vent header at row 0 with values at 1 to 6, the tunnel header at 7 with
    ''' values at 8 to 11, and the attic header at 12 with values at 13 and 14, fifteen rows in all.
    ''' </summary>
    Private Sub UpdateDataGridVer3(ByRef dg_table As DalnoMex.datagridTable)
        Dim rw As Integer = 0
        Dim cnt As Integer = 0
        Dim row_cnt As Integer = 0
        ' Records header row 0 before rw moves on. row_cnt numbers the header entries 0, 1 and 2
        ' across the three groups.
        header_rows_list.Insert(row_cnt.increase(), rw)
        ' The header label is written at the current row, and the increment makes the first value
        ' land on the next row.
        dg_table(rw.increase(), 0) = Language("Static_pressure_STD_MinVentHeader")
        dg_table(rw, 0) = Language("StaticPressure_FirstLow")
        dg_table(rw, 1) = ConvertPressure(new_static_pressure_struct.mv_pressure.LowTarget(0), m_snlZeroPressure, 1, DalnoMex.DataDirection.Copy_From_Struct_To_Table)
        dg_table(rw, 2) = "StaticPressure_FirstLow"

        Decimal_rows.Insert(cnt.increase, rw)
        ' Column 3 stores the current row index, and rw then moves to the next row. The
        ' Decimal_rows entry just above is taken before this step, so it records the row that was
        ' filled.
        dg_table(rw, 3) = rw.increase()
        dg_table(rw, 0) = Language("StaticPressure_FirstHigh")
        dg_table(rw, 1) = ConvertPressure(new_static_pressure_struct.mv_pressure.HighTarget(0), m_snlZeroPressure, 1, DalnoMex.DataDirection.Copy_From_Struct_To_Table)
        dg_table(rw, 2) = "StaticPressure_FirstHigh"

        Decimal_rows.Insert(cnt.increase, rw)
        dg_table(rw, 3) = rw.increase()
        dg_table(rw, 0) = Language("StaticPressure_SecondLow")
        dg_table(rw, 1) = ConvertPressure(new_static_pressure_struct.mv_pressure.LowTarget(1), m_snlZeroPressure, 1, DalnoMex.DataDirection.Copy_From_Struct_To_Table)
        dg_table(rw, 2) = "StaticPressure_SecondLow"

        Decimal_rows.Insert(cnt.increase, rw)
        dg_table(rw, 3) = rw.increase()
        dg_table(rw, 0) = Language("StaticPressure_SecondHigh")
        dg_table(rw, 1) = ConvertPressure(new_static_pressure_struct.mv_pressure.HighTarget(1), m_snlZeroPressure, 1, DalnoMex.DataDirection.Copy_From_Struct_To_Table)
        dg_table(rw, 2) = "StaticPressure_SecondHigh"

        Decimal_rows.Insert(cnt.increase, rw)
        dg_table(rw, 3) = rw.increase()
        dg_table(rw, 0) = Language("StaticPressure_LowAlarm")
        dg_table(rw, 1) = ConvertPressure(new_static_pressure_struct.mv_pressure.LowAlarm, m_snlZeroPressure, 1, DalnoMex.DataDirection.Copy_From_Struct_To_Table)
        dg_table(rw, 2) = "StaticPressure_LowAlarm_MV"

        Decimal_rows.Insert(cnt.increase, rw)
        dg_table(rw, 3) = rw.increase()
        dg_table(rw, 0) = Language("StaticPressure_HighAlarm")
        dg_table(rw, 1) = ConvertPressure(new_static_pressure_struct.mv_pressure.HighAlarm, m_snlZeroPressure, 1, DalnoMex.DataDirection.Copy_From_Struct_To_Table)
        dg_table(rw, 2) = "StaticPressure_HighAlarm_MV"

        Decimal_rows.Insert(cnt.increase, rw)
        dg_table(rw, 3) = rw.increase()

        ' At this point rw is 7, right after the six minimum-vent value rows, so the tunnel header
        ' goes there.
        header_rows_list.Insert(row_cnt.increase, (rw))
        dg_table(rw.increase(), 0) = Language("Static_pressure_STD_TunnelVentHeader")

        dg_table(rw, 0) = Language("StaticPressure_Low")
        dg_table(rw, 1) = ConvertPressure(new_static_pressure_struct.tunnel_pressure.LowTarget, m_snlZeroPressure, 1, DalnoMex.DataDirection.Copy_From_Struct_To_Table)
        dg_table(rw, 2) = "StaticPressure_Low_Tunnel"

        Decimal_rows.Insert(cnt.increase, rw)
        dg_table(rw, 3) = rw.increase()
        dg_table(rw, 0) = Language("StaticPressure_High")
        dg_table(rw, 1) = ConvertPressure(new_static_pressure_struct.tunnel_pressure.HighTarget, m_snlZeroPressure, 1, DalnoMex.DataDirection.Copy_From_Struct_To_Table)
        dg_table(rw, 2) = "StaticPressure_High_Tunnel"

        Decimal_rows.Insert(cnt.increase, rw)
        dg_table(rw, 3) = rw.increase()
        dg_table(rw, 0) = Language("StaticPressure_LowAlarm")
        dg_table(rw, 1) = ConvertPressure(new_static_pressure_struct.tunnel_pressure.LowAlarm, m_snlZeroPressure, 1, DalnoMex.DataDirection.Copy_From_Struct_To_Table)
        dg_table(rw, 2) = "StaticPressure_LowAlarm_Tunnel"

        Decimal_rows.Insert(cnt.increase, rw)
        dg_table(rw, 3) = rw.increase()
        dg_table(rw, 0) = Language("StaticPressure_HighAlarm")
        dg_table(rw, 1) = ConvertPressure(new_static_pressure_struct.tunnel_pressure.HighAlarm, m_snlZeroPressure, 1, DalnoMex.DataDirection.Copy_From_Struct_To_Table)
        dg_table(rw, 2) = "StaticPressure_HighAlarm_Tunnel"

        Decimal_rows.Insert(cnt.increase, rw)
        dg_table(rw, 3) = rw.increase()

        ' rw is 12 here, after tunnel rows 8 to 11, so the attic header takes row 12 and its two
        ' values take rows 13 and 14.
        header_rows_list.Insert(row_cnt.increase, (rw))
        dg_table(rw.increase(), 0) = Language("Static_pressure_STD_AtticHeader")

        dg_table(rw, 0) = Language("StaticPressure_Low")
        dg_table(rw, 1) = ConvertPressure(new_static_pressure_struct.attic_pressure.LowTarget, m_snlZeroPressure, 1, DalnoMex.DataDirection.Copy_From_Struct_To_Table)
        dg_table(rw, 2) = "StaticPressure_Low_Attic"

        Decimal_rows.Insert(cnt.increase, rw)
        dg_table(rw, 3) = rw.increase()
        dg_table(rw, 0) = Language("StaticPressure_High")
        dg_table(rw, 1) = ConvertPressure(new_static_pressure_struct.attic_pressure.HighTarget, m_snlZeroPressure, 1, DalnoMex.DataDirection.Copy_From_Struct_To_Table)
        dg_table(rw, 2) = "StaticPressure_High_Attic"

        Decimal_rows.Insert(cnt.increase, rw)
        dg_table(rw, 3) = rw.increase()
        ' Refreshes the validation fallback data once all fifteen rows exist.
        UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' Same rows, keys and bookkeeping as UpdateDataGridVer3, so DisplayDataGridVer3 and
    ''' ValueValidationVer3 serve both versions; only the value conversion differs.
    ''' </summary>
    Private Sub UpdateDataGridVer4(ByRef dg_table As DalnoMex.datagridTable)
        Dim rw As Integer = 0
        Dim cnt As Integer = 0
        Dim row_cnt As Integer = 0
        header_rows_list.Insert(row_cnt.increase(), rw)
        dg_table(rw.increase(), 0) = Language("Static_pressure_STD_MinVentHeader")
        dg_table(rw, 0) = Language("StaticPressure_FirstLow")
        ' Version 4 converts with PressureToView instead of ConvertPressure and passes no zero
        ' offset; UpdateStructVer4 reverses it with PressureToTransmit.
        dg_table(rw, 1) = PressureToView(new_static_pressure_struct.mv_pressure.LowTarget(0))
        dg_table(rw, 2) = "StaticPressure_FirstLow"
        Decimal_rows.Insert(cnt.increase, rw)
        dg_table(rw, 3) = rw.increase()

        dg_table(rw, 0) = Language("StaticPressure_FirstHigh")
        dg_table(rw, 1) = PressureToView(new_static_pressure_struct.mv_pressure.HighTarget(0))
        dg_table(rw, 2) = "StaticPressure_FirstHigh"

        Decimal_rows.Insert(cnt.increase, rw)
        dg_table(rw, 3) = rw.increase()
        dg_table(rw, 0) = Language("StaticPressure_SecondLow")
        dg_table(rw, 1) = PressureToView(new_static_pressure_struct.mv_pressure.LowTarget(1))
        dg_table(rw, 2) = "StaticPressure_SecondLow"

        Decimal_rows.Insert(cnt.increase, rw)
        dg_table(rw, 3) = rw.increase()
        dg_table(rw, 0) = Language("StaticPressure_SecondHigh")
        dg_table(rw, 1) = PressureToView(new_static_pressure_struct.mv_pressure.HighTarget(1))
        dg_table(rw, 2) = "StaticPressure_SecondHigh"

        Decimal_rows.Insert(cnt.increase, rw)
        dg_table(rw, 3) = rw.increase()
        dg_table(rw, 0) = Language("StaticPressure_LowAlarm")
        dg_table(rw, 1) = PressureToView(new_static_pressure_struct.mv_pressure.LowAlarm)
        dg_table(rw, 2) = "StaticPressure_LowAlarm_MV"

        Decimal_rows.Insert(cnt.increase, rw)
        dg_table(rw, 3) = rw.increase()
        dg_table(rw, 0) = Language("StaticPressure_HighAlarm")
        dg_table(rw, 1) = PressureToView(new_static_pressure_struct.mv_pressure.HighAlarm)
        dg_table(rw, 2) = "StaticPressure_HighAlarm_MV"

        Decimal_rows.Insert(cnt.increase, rw)
        dg_table(rw, 3) = rw.increase()
        header_rows_list.Insert(row_cnt.increase, (rw))
        dg_table(rw.increase(), 0) = Language("Static_pressure_STD_TunnelVentHeader")

        dg_table(rw, 0) = Language("StaticPressure_Low")
        dg_table(rw, 1) = PressureToView(new_static_pressure_struct.tunnel_pressure.LowTarget)
        dg_table(rw, 2) = "StaticPressure_Low_Tunnel"

        Decimal_rows.Insert(cnt.increase, rw)
        dg_table(rw, 3) = rw.increase()
        dg_table(rw, 0) = Language("StaticPressure_High")
        dg_table(rw, 1) = PressureToView(new_static_pressure_struct.tunnel_pressure.HighTarget)
        dg_table(rw, 2) = "StaticPressure_High_Tunnel"

        Decimal_rows.Insert(cnt.increase, rw)
        dg_table(rw, 3) = rw.increase()
        dg_table(rw, 0) = Language("StaticPressure_LowAlarm")
        dg_table(rw, 1) = PressureToView(new_static_pressure_struct.tunnel_pressure.LowAlarm)
        dg_table(rw, 2) = "StaticPressure_LowAlarm_Tunnel"

        Decimal_rows.Insert(cnt.increase, rw)
        dg_table(rw, 3) = rw.increase()
        dg_table(rw, 0) = Language("StaticPressure_HighAlarm")
        dg_table(rw, 1) = PressureToView(new_static_pressure_struct.tunnel_pressure.HighAlarm)
        dg_table(rw, 2) = "StaticPressure_HighAlarm_Tunnel"

        Decimal_rows.Insert(cnt.increase, rw)
        dg_table(rw, 3) = rw.increase()

        header_rows_list.Insert(row_cnt.increase, (rw))
        dg_table(rw.increase(), 0) = Language("Static_pressure_STD_AtticHeader")

        dg_table(rw, 0) = Language("StaticPressure_Low")
        dg_table(rw, 1) = PressureToView(new_static_pressure_struct.attic_pressure.LowTarget)
        dg_table(rw, 2) = "StaticPressure_Low_Attic"

        Decimal_rows.Insert(cnt.increase, rw)
        dg_table(rw, 3) = rw.increase()
        dg_table(rw, 0) = Language("StaticPressure_High")
        dg_table(rw, 1) = PressureToView(new_static_pressure_struct.attic_pressure.HighTarget)
        dg_table(rw, 2) = "StaticPressure_High_Attic"

        Decimal_rows.Insert(cnt.increase, rw)
        dg_table(rw, 3) = rw.increase()
        UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' Writes edited grid values back into the structure for the current version. AbortTransmit is
    ''' not set by any branch here.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display)
        ElseIf Table_Version = 2 Then
            UpdateStructVer2(dg_table, dg_display)
        ElseIf Table_Version = 4 Then
            UpdateStructVer4(dg_table, dg_display)
        ElseIf Table_Version = 3 Then
            UpdateStructVer3(dg_table, dg_display)
        End If
    End Sub
    ''' <summary>
    ''' Reverse of UpdateDataGridVer1: rows 0 to 3 of columns 1 and 2 go back into press(0) and
    ''' press(1). The convert argument is left at its default of 0.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        For i As Integer = 1 To m_intTableTotalColumns - 1
            press(i - 1).Low_Set = ConvertPressure(dg_table(0, i), m_snlZeroPressure)
            press(i - 1).High_Set = ConvertPressure(dg_table(1, i), m_snlZeroPressure)
            press(i - 1).Low_Alarm = ConvertPressure(dg_table(2, i), m_snlZeroPressure)
            press(i - 1).High_Alarm = ConvertPressure(dg_table(3, i), m_snlZeroPressure)
        Next
    End Sub

    ''' <summary>
    ''' Reads the fixed row positions written by UpdateDataGridVer2. Rows 0, 5 and 10 are headers
    ''' and are skipped, and only the attic set points at rows 11 and 12 are read for press(2).
    ''' </summary>
    Private Sub UpdateStructVer2(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)
        press(0).Low_Set = ConvertPressure(dg_table(1, 1), m_snlZeroPressure)
        press(0).High_Set = ConvertPressure(dg_table(2, 1), m_snlZeroPressure)
        press(0).Low_Alarm = ConvertPressure(dg_table(3, 1), m_snlZeroPressure)
        press(0).High_Alarm = ConvertPressure(dg_table(4, 1), m_snlZeroPressure)

        press(1).Low_Set = ConvertPressure(dg_table(6, 1), m_snlZeroPressure)
        press(1).High_Set = ConvertPressure(dg_table(7, 1), m_snlZeroPressure)
        press(1).Low_Alarm = ConvertPressure(dg_table(8, 1), m_snlZeroPressure)
        press(1).High_Alarm = ConvertPressure(dg_table(9, 1), m_snlZeroPressure)

        press(2).Low_Set = ConvertPressure(dg_table(11, 1), m_snlZeroPressure)
        press(2).High_Set = ConvertPressure(dg_table(12, 1), m_snlZeroPressure)
    End Sub

    ''' <summary>
    ''' Converts each value back with PressureToTransmit, the counterpart of PressureToView in
    ''' UpdateDataGridVer4.
    ''' </summary>
    Private Sub UpdateStructVer4(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        ' Values are found by key rather than by row. The keys are the strings UpdateDataGridVer4
        ' writes to column 2, so the two lists must be kept in step.
        new_static_pressure_struct.mv_pressure.LowTarget(0) = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_FirstLow", 0, 0, Nothing))
        new_static_pressure_struct.mv_pressure.HighTarget(0) = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_FirstHigh", 0, 0, Nothing))
        new_static_pressure_struct.mv_pressure.LowTarget(1) = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_SecondLow", 0, 0, Nothing))
        new_static_pressure_struct.mv_pressure.HighTarget(1) = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_SecondHigh", 0, 0, Nothing))
        new_static_pressure_struct.mv_pressure.LowAlarm = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_LowAlarm_MV", 0, 0, Nothing))
        new_static_pressure_struct.mv_pressure.HighAlarm = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_HighAlarm_MV", 0, 0, Nothing))
        new_static_pressure_struct.tunnel_pressure.LowTarget = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_Low_Tunnel", 0, 0, Nothing))
        new_static_pressure_struct.tunnel_pressure.HighTarget = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_High_Tunnel", 0, 0, Nothing))
        new_static_pressure_struct.tunnel_pressure.LowAlarm = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_LowAlarm_Tunnel", 0, 0, Nothing))
        new_static_pressure_struct.tunnel_pressure.HighAlarm = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_HighAlarm_Tunnel", 0, 0, Nothing))
        new_static_pressure_struct.attic_pressure.LowTarget = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_Low_Attic", 0, 0, Nothing))
        new_static_pressure_struct.attic_pressure.HighTarget = PressureToTransmit(GetValueFromGridByName(dg_table, "StaticPressure_High_Attic", 0, 0, Nothing))
    End Sub
    ''' <summary>
    ''' Version 3 write-back looks values up by the same keys as UpdateStructVer4 but converts them
    ''' with ConvertPressure.
    ''' </summary>
    Private Sub UpdateStructVer3(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay)

        ' Unlike versions 1 and 2, no zero offset is passed here, so Zero_Press and convert take
        ' their default of 0, and the direction defaults to table-to-struct.
        new_static_pressure_struct.mv_pressure.LowTarget(0) = ConvertPressure(GetValueFromGridByName(dg_table, "StaticPressure_FirstLow", 0, 0, Nothing))
        new_static_pressure_struct.mv_pressure.HighTarget(0) = ConvertPressure(GetValueFromGridByName(dg_table, "StaticPressure_FirstHigh", 0, 0, Nothing))
        new_static_pressure_struct.mv_pressure.LowTarget(1) = ConvertPressure(GetValueFromGridByName(dg_table, "StaticPressure_SecondLow", 0, 0, Nothing))
        new_static_pressure_struct.mv_pressure.HighTarget(1) = ConvertPressure(GetValueFromGridByName(dg_table, "StaticPressure_SecondHigh", 0, 0, Nothing))
        new_static_pressure_struct.mv_pressure.LowAlarm = ConvertPressure(GetValueFromGridByName(dg_table, "StaticPressure_LowAlarm_MV", 0, 0, Nothing))
        new_static_pressure_struct.mv_pressure.HighAlarm = ConvertPressure(GetValueFromGridByName(dg_table, "StaticPressure_HighAlarm_MV", 0, 0, Nothing))
        new_static_pressure_struct.tunnel_pressure.LowTarget = ConvertPressure(GetValueFromGridByName(dg_table, "StaticPressure_Low_Tunnel", 0, 0, Nothing))
        new_static_pressure_struct.tunnel_pressure.HighTarget = ConvertPressure(GetValueFromGridByName(dg_table, "StaticPressure_High_Tunnel", 0, 0, Nothing))
        new_static_pressure_struct.tunnel_pressure.LowAlarm = ConvertPressure(GetValueFromGridByName(dg_table, "StaticPressure_LowAlarm_Tunnel", 0, 0, Nothing))
        new_static_pressure_struct.tunnel_pressure.HighAlarm = ConvertPressure(GetValueFromGridByName(dg_table, "StaticPressure_HighAlarm_Tunnel", 0, 0, Nothing))
        new_static_pressure_struct.attic_pressure.LowTarget = ConvertPressure(GetValueFromGridByName(dg_table, "StaticPressure_Low_Attic", 0, 0, Nothing))
        new_static_pressure_struct.attic_pressure.HighTarget = ConvertPressure(GetValueFromGridByName(dg_table, "StaticPressure_High_Attic", 0, 0, Nothing))
    End Sub
    ''' <summary>
    ''' Checks one edited cell; versions 3 and 4 share a validator because their grids have the same
    ''' layout.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        If Table_Version = 1 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        ElseIf Table_Version = 2 Then
            ValueValidationVer2(row_num, col_num, dg_table)
        ElseIf Table_Version = 3 Or Table_Version = 4 Then
            ValueValidationVer3(row_num, col_num, dg_table)
        End If
    End Sub
    ''' <summary>
    ''' Validates an edit in the version 1 grid. Each step either accepts the value and stores it in
    ''' help_array as the new fallback, or restores the previous fallback value into the cell and
    ''' returns.
    ''' </summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        Dim max_value As Object = 0
        Dim min_value As Object = 0
        Dim cell_dif As Single
        Dim val As Object = dg_table(row_num, col_num)
        ' An emptied cell is not treated as an error; it silently reverts to the last accepted
        ' value.
        If val.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' The value is rejected when it is not numeric or when CheckMinus does not accept it.
        If (Not CheckMinus(val)) Or (Not IsNumeric(val)) Then

            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Row 2 is Low_Alarm. A zero value there only raises a warning built from four message
        ' lines; execution continues, so the zero can still be accepted by the range check.
        If row_num = 2 And val = 0 Then
            Dim str As String = ""
            str = Language("PP_MessagePressure0") & vbCrLf
            str = str & Language("PP_MessagePressure1") & vbCrLf
            str = str & Language("PP_MessagePressure2") & vbCrLf
            str = str & Language("PP_MessagePressure3")
            MessageBox.Show(str, m_strTableCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        ' cell_dif is the minimum gap kept between the low and high set points, and max_value is
        ' the upper limit for each unit. A unit not listed leaves both at 0.
        Select Case _PressureUnit
            Case DalnoMex.PressureUnits.in_wg
                cell_dif = 0.035
                max_value = 1.021
            Case DalnoMex.PressureUnits.mm_ba
                cell_dif = 0.014
                max_value = 0.411
            Case DalnoMex.PressureUnits.Pascal
                cell_dif = 4
                max_value = 102
            Case DalnoMex.PressureUnits.Pascal10
                cell_dif = 0.036
                max_value = 1.041
            Case DalnoMex.PressureUnits.inch_Hg
                cell_dif = 0.36
                max_value = 10.41
        End Select

        ' Low_Set (row 0) is capped by High_Set minus the gap, and High_Set (row 1) must sit at
        ' least one gap above Low_Set, up to the unit maximum. Both alarm rows range from 0 to the
        ' unit maximum.
        Select Case row_num
            Case 0
                min_value = 0
                ' Worked example in in_wg: with High_Set at 0.500, the cap becomes 0.500 - 0.035 =
                ' 0.465. Formatting to three decimals and parsing back rounds away floating error
                ' in the subtraction.
                max_value = CSng(String.Format("{0:0.000}", dg_table(row_num + 1, col_num) - cell_dif))
            Case 1
                ' Worked example in in_wg: with Low_Set at 0.100, High_Set must lie between 0.135
                ' and 1.021.
                min_value = CSng(String.Format("{0:0.000}", dg_table(row_num - 1, col_num) + cell_dif))
            Case 2, 3
                min_value = 0
        End Select
        If (Not CheckMinMaxValue(val, min_value, max_value)) Then

            ShowMinMaxMsg(Language("PB_Message5"), min_value, max_value)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' The accepted value becomes the fallback that later rejected edits of this cell revert
        ' to.
        help_array(row_num, col_num) = val

        Exit Sub

    End Sub
    ''' <summary>
    ''' Same checks as ValueValidationVer1, adjusted to the three-block row layout of version 2.
    ''' </summary>
    Private Sub ValueValidationVer2(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        Dim max_value As Object = 0
        Dim min_value As Object = 0
        Dim cell_dif As Single
        Dim val As Object = dg_table(row_num, col_num)
        If val.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub

        End If

        If (Not CheckMinus(val)) Or (Not IsNumeric(val)) Then

            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Rows 3 and 8 hold the Low_Alarm values of the first two blocks. A zero there triggers
        ' the warning, but the value is not rejected for that reason.
        If (row_num = 3 Or row_num = 8 Or row_num = 5) And val = 0 Then
            Dim str As String = ""
            str = Language("PP_MessagePressure0") & vbCrLf
            str = str & Language("PP_MessagePressure1") & vbCrLf
            str = str & Language("PP_MessagePressure2") & vbCrLf
            str = str & Language("PP_MessagePressure3")
            MessageBox.Show(str, m_strTableCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        Select Case _PressureUnit
            Case DalnoMex.PressureUnits.in_wg
                cell_dif = 0.035
                max_value = 1.021
            Case DalnoMex.PressureUnits.mm_ba
                cell_dif = 0.014
                max_value = 0.411
            Case DalnoMex.PressureUnits.Pascal
                cell_dif = 4
                max_value = 102
            Case DalnoMex.PressureUnits.Pascal10
                cell_dif = 0.036
                max_value = 1.041
            Case DalnoMex.PressureUnits.inch_Hg
                cell_dif = 0.36
                max_value = 10.41
        End Select

        ' Shifting by one maps value rows onto their position within each block. For example, row
        ' 1, 6 or 11 gives 0, 5 or 10, a low set point capped by the row below. Row 2, 7 or 12
        ' gives 1, 6 or 11, a high set point bounded below by the row above. Alarm rows 3, 4, 8
        ' and 9 range from 0 to the maximum.
        Select Case row_num - 1
            Case 0, 5, 10
                min_value = 0
                max_value = CSng(String.Format("{0:0.000}", dg_table(row_num + 1, col_num) - cell_dif))
            Case 1, 6, 11
                min_value = CSng(String.Format("{0:0.000}", dg_table(row_num - 1, col_num) + cell_dif))
            Case 2, 3, 7, 8
                min_value = 0
        End Select
        If (Not CheckMinMaxValue(val, min_value, max_value)) Then

            ShowMinMaxMsg(Language("PB_Message5"), min_value, max_value)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        help_array(row_num, col_num) = val

        Exit Sub
    End Sub
    ''' <summary>
    ''' Shared validator for versions 3 and 4. Instead of fixed row numbers, it picks each rule from
    ''' the key string stored in column 2.
    ''' </summary>
    Private Sub ValueValidationVer3(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        Dim max_value As Object = 0
        Dim min_value As Object = 0
        Dim cell_dif As Single
        Dim val As Object = dg_table(row_num, col_num)
        If val.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub

        End If

        If (Not CheckMinus(val)) Or (Not IsNumeric(val)) Then

            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' The key is read from column 2 of the edited row, where UpdateDataGridVer3/4 placed it.
        Dim str As String = dg_table(row_num, 2)
        ' Matches both LowAlarm_MV and LowAlarm_Tunnel (rows 5 and 10). A zero value only produces
        ' the warning.
        If str.Contains("LowAlarm") And val = 0 Then
            Dim str1 As String = ""
            str1 = Language("PP_MessagePressure0") & vbCrLf
            str1 = str1 & Language("PP_MessagePressure1") & vbCrLf
            str1 = str1 & Language("PP_MessagePressure2") & vbCrLf
            str1 = str1 & Language("PP_MessagePressure3")
            MessageBox.Show(str1, m_strTableCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        Select Case _PressureUnit
            Case DalnoMex.PressureUnits.in_wg
                cell_dif = 0.035
                max_value = 1.021
            Case DalnoMex.PressureUnits.mm_ba
                cell_dif = 0.014
                max_value = 0.411
            Case DalnoMex.PressureUnits.Pascal
                cell_dif = 4
                max_value = 102
            Case DalnoMex.PressureUnits.Pascal10
                cell_dif = 0.036
                max_value = 1.041
            Case DalnoMex.PressureUnits.inch_Hg
                cell_dif = 0.36
                max_value = 10.41
        End Select

        ' Each Low key is bounded by the row below and each High key by the row above. This relies
        ' on every High row directly following its Low row (rows 1/2, 3/4, 8/9 and 13/14), so a
        ' row reorder must keep those pairs adjacent.
        Select Case str
            Case "StaticPressure_FirstLow", "StaticPressure_SecondLow", "StaticPressure_Low_Tunnel", "StaticPressure_Low_Attic"
                min_value = 0
                ' Worked example in Pascal: with the matching high at 50, the low may range from 0
                ' to 46.
                max_value = CSng(String.Format("{0:0.000}", dg_table(row_num + 1, col_num) - cell_dif))
            Case "StaticPressure_FirstHigh", "StaticPressure_SecondHigh", "StaticPressure_High_Tunnel", "StaticPressure_High_Attic"
                ' Worked example in Pascal: with the matching low at 20, the high must lie between
                ' 24 and 102.
                min_value = CSng(String.Format("{0:0.000}", dg_table(row_num - 1, col_num) + cell_dif))
            Case Else
                min_value = 0
        End Select
        If (Not CheckMinMaxValue(val, min_value, max_value)) Then

            ShowMinMaxMsg(Language("PB_Message5"), min_value, max_value)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        help_array(row_num, col_num) = val

        Exit Sub

    End Sub

End Class
