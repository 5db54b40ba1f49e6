' Moves a set of static-pressure thresholds between a communication buffer, a private structure
' and a two-column editable grid, and Table_Version chooses the layout. CopyData fills or drains
' static_pressure through ElementConverter on conv_buf. ConvertDataFromStructureToDataTable writes
' labels and converted values into the grid, and PrepareGridForDisplay sets per-unit number
' formats and header rows. ValueValidation checks each edited cell against per-unit limits, using
' help_array as the fallback. UpdateStruct converts the grid back into the structure, and versions
' 1 and 4 use an 11-row layout while versions 2 and 3 use a 14-row layout that adds attic and
' Banb(2).
Imports SolnoLio
Imports DalnoMex
Imports System

Public Class StaticPressure_Precision
    Inherits cPlatinumTable

    ''' <summary>
    ''' Sits between the wire and the grid: CopyData reads or writes it against conv_buf, the
    ''' UpdateDataGrid methods read it to fill column 1, and the UpdateStruct methods overwrite it
    ''' from edited cells. Index 0 of each array belongs to grid rows 1-5 and index 1 to rows 7-10.
    ''' Banb(2) and attic appear only in the 14-row layout.
    ''' </summary>
    Private static_pressure As StaticPressure_Struct

    ''' <summary>
    ''' Configures only inherited table settings; static_pressure is not touched until CopyData or
    ''' UpdateStruct runs.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 42
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Version 4 shares the version-1 layout, and it must be tested here first because it would
        ' otherwise fall into the >= 2 branch. A version below 1 matches neither branch, so
        ' nothing is copied.
        If Me.Table_Version = 1 Or Me.Table_Version = 4 Then
            CopyDataVer1(data_direction)
        ElseIf Me.Table_Version >= 2 Then
            CopyDataVer2(data_direction)
        End If
    End Sub

    ''' <summary>
    ''' Version 1/4 layout: ten values, each passed a fixed position 1, 5, 9 ... 37, four past the
    ''' previous one. It has no attic field and only Banb(0) and Banb(1). Fields are paired by name
    ''' (index 0 then index 1), so the buffer order differs from the grid's block order.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        'Copy from Struct to Data in transmit communication mode
        'Copy from Data to Struct in receive mode

        'Reset struct whene the mode is reseive data
        If data_direction = DataDirection.FromProperty_ForView Then static_pressure.Initialize()

        ' High_Temp(1), at position 13 below, is copied like the rest even though no grid row
        ' shows or edits it.
        ElementConverter(conv_buf, static_pressure.Low_Temp(0), data_direction, 1)
        ElementConverter(conv_buf, static_pressure.Low_Temp(1), data_direction, 5)

        ElementConverter(conv_buf, static_pressure.High_Temp(0), data_direction, 9)
        ElementConverter(conv_buf, static_pressure.High_Temp(1), data_direction, 13)

        ElementConverter(conv_buf, static_pressure.Low_Alarm(0), data_direction, 17)
        ElementConverter(conv_buf, static_pressure.Low_Alarm(1), data_direction, 21)

        ElementConverter(conv_buf, static_pressure.High_Alarm(0), data_direction, 25)
        ElementConverter(conv_buf, static_pressure.High_Alarm(1), data_direction, 29)

        ElementConverter(conv_buf, static_pressure.Banb(0), data_direction, 33)
        ElementConverter(conv_buf, static_pressure.Banb(1), data_direction, 37)
    End Sub

    ''' <summary>
    ''' Layout for versions 2 and above. No position is passed, only the same size variable and the
    ''' byte-order flag IsBigEndian, so the buffer order rests on the order of these calls.
    ''' Inserting or reordering a line changes what is read or sent.
    ''' </summary>
    Private Sub CopyDataVer2(ByVal data_direction As DalnoMex.DataDirection)
        'Copy from Struct to Data in transmit communication mode
        'Copy from Data to Struct in receive mode

        Dim size As Integer = 1

        'Reset struct whene the mode is reseive data
        If data_direction = DataDirection.FromProperty_ForView Then static_pressure.Initialize()


        ' attic comes first in this layout, ahead of the Low_Temp pair; version 1 has no such
        ' field.
        ElementConverter(conv_buf, static_pressure.attic, data_direction, size, IsBigEndian)


        ElementConverter(conv_buf, static_pressure.Low_Temp(0), data_direction, size, IsBigEndian)
        ElementConverter(conv_buf, static_pressure.Low_Temp(1), data_direction, size, IsBigEndian)

        ElementConverter(conv_buf, static_pressure.High_Temp(0), data_direction, size, IsBigEndian)
        ElementConverter(conv_buf, static_pressure.High_Temp(1), data_direction, size, IsBigEndian)

        ElementConverter(conv_buf, static_pressure.Low_Alarm(0), data_direction, size, IsBigEndian)
        ElementConverter(conv_buf, static_pressure.Low_Alarm(1), data_direction, size, IsBigEndian)

        ElementConverter(conv_buf, static_pressure.High_Alarm(0), data_direction, size, IsBigEndian)
        ElementConverter(conv_buf, static_pressure.High_Alarm(1), data_direction, size, IsBigEndian)

        ' Unlike version 1, every Banb element is copied, so the array's length decides how many
        ' values follow the alarms. The 14-row grid reads and writes indices 0 to 2.
        For i As Int16 = 0 To static_pressure.Banb.Length - 1
            ElementConverter(conv_buf, static_pressure.Banb(i), data_direction, size, IsBigEndian)
        Next i

    End Sub

#Region " Grid -  Display "

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        ' Versions 1 and 4 share one display setup, and versions 2 and above add a third header
        ' row. Any version below 1 reaches the final Return False.
        If Me.Table_Version = 1 Or Me.Table_Version = 4 Then
            Return DisplayDataGridVer1(dg_display)
        ElseIf Me.Table_Version >= 2 Then
            Return DisplayDataGridVer2(dg_display)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Column 0 holds read-only labels and column 1 the values, whose number format follows the
    ''' selected pressure unit.
    ''' </summary>
    Private Function DisplayDataGridVer1(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        'DataGrid Detailes
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True

        ' kPa, psi and bar show three decimals, kg_cm2 two and mbar none. For example, 0.05 bar
        ' appears as 0.050 and 5.4 mbar as 5. A unit not listed leaves the column format as it
        ' was.
        Select Case Me._PressureUnit

            Case DalnoMex.PressureUnits.kPa, DalnoMex.PressureUnits.psi
                dg_display.ColumnFormat(1) = "{0:0.000}"

            Case DalnoMex.PressureUnits.mbar
                dg_display.ColumnFormat(1) = "{0:0}"

            Case DalnoMex.PressureUnits.bar
                dg_display.ColumnFormat(1) = "{0:0.000}"

            Case DalnoMex.PressureUnits.kg_cm2
                dg_display.ColumnFormat(1) = "{0:0.00}"
        End Select
        ' Runs after the Select for every unit, including mbar, whose format has no decimals.
        dg_display.ColumnSpecialPresentation(1, "0.000") = DalnoMex.Column_Special_Presentation.ShowDecimalZero

        'Title
        dg_display.SetRowAsHeader(0, 0)
        ' Row 6 separates the first value block (rows 1-5) from the second (rows 7-10).
        ' UpdateDataGridVer1 and Ver4 put an empty string in its value cell.
        dg_display.SetRowAsHeader(6, 0)
        Return True
    End Function

    ''' <summary>
    ''' Same setup as the version-1 display, plus header row 11 for the third block.
    ''' </summary>
    Private Function DisplayDataGridVer2(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        'DataGrid Detailes
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True

        Select Case Me._PressureUnit

            Case DalnoMex.PressureUnits.kPa, DalnoMex.PressureUnits.psi
                dg_display.ColumnFormat(1) = "{0:0.000}"

            Case DalnoMex.PressureUnits.mbar
                dg_display.ColumnFormat(1) = "{0:0}"

            Case DalnoMex.PressureUnits.bar
                dg_display.ColumnFormat(1) = "{0:0.000}"

            Case DalnoMex.PressureUnits.kg_cm2
                dg_display.ColumnFormat(1) = "{0:0.00}"
        End Select
        dg_display.ColumnSpecialPresentation(1, "0.000") = DalnoMex.Column_Special_Presentation.ShowDecimalZero

        'Title
        dg_display.SetRowAsHeader(0, 0)
        dg_display.SetRowAsHeader(6, 0)
        ' Row 11 sits above the attic and Banb(2) rows 12-13, and UpdateDataGridVer2 and Ver3
        ' leave its value cell empty.
        dg_display.SetRowAsHeader(11, 0)
        Return True
    End Function

#End Region 'Grid -  Display

#Region " Grid - update "

    ''' <summary>
    ''' Sets the grid size that the UpdateDataGrid loops and help_array rely on: 2 columns, with 11
    ''' rows for versions 1 and 4 or 14 rows otherwise.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 2
        If Me.Table_Version = 1 Or Me.Table_Version = 4 Then
            m_intTableTotalRows = 11
        Else
            ' Every other version value lands here, including values that
            ' ConvertDataFromStructureToDataTable does not handle.
            m_intTableTotalRows = 14
        End If

    End Sub

    ''' <summary>
    ''' Only versions 1 to 4 have a grid writer, and any other value leaves the table unchanged.
    ''' Version 1 converts with Pressure_Convert and m_snlZeroPressure, version 4 with
    ''' PressureConvertArm, version 2 like version 1 on 14 rows, and version 3 with PressureToView.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        If Me.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)

        ElseIf Me.Table_Version = 4 Then
            UpdateDataGridVer4(dg_table)

        ElseIf Me.Table_Version = 2 Then
            Me.UpdateDataGridVer2(dg_table)

        ElseIf Me.Table_Version = 3 Then
            Me.UpdateDataGridVer3(dg_table)
        End If

    End Sub

    ''' <summary>
    ''' Values go through Pressure_Convert with m_snlZeroPressure and mode 1, and UpdateStructVer1
    ''' reverses them with mode 0 on the same rows.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)

        ' Gives every row a default label from key PP_P_Pressure plus the row number, so row 4
        ' gets PP_P_Pressure4. Rows 8 to 10 are relabelled below.
        For i As Integer = 0 To (m_intTableTotalRows - 1)
            dg_table.AddData(Language("PP_P_Pressure" & i), i, 0)
        Next i

        ' Rows 8 to 10 get the same label keys as rows 3 to 5 because they hold the same fields
        ' (Low_Alarm, High_Alarm, Banb) for the second block. Row 7 keeps key PP_P_Pressure7.
        dg_table(8, 0, -1) = Language("PP_P_Pressure3")
        dg_table(9, 0, -1) = Language("PP_P_Pressure4")
        dg_table(10, 0, -1) = Language("PP_P_Pressure5")

        dg_table.AddData(Pressure_Convert(static_pressure.Low_Temp(0), m_snlZeroPressure, 1), 1, 1)
        dg_table.AddData(Pressure_Convert(static_pressure.High_Temp(0), m_snlZeroPressure, 1), 2, 1)
        dg_table.AddData(Pressure_Convert(static_pressure.Low_Alarm(0), m_snlZeroPressure, 1), 3, 1)
        dg_table.AddData(Pressure_Convert(static_pressure.High_Alarm(0), m_snlZeroPressure, 1), 4, 1)
        dg_table.AddData(Pressure_Convert(static_pressure.Banb(0), m_snlZeroPressure, 1), 5, 1)

        ' Row 6 is a header row, so its value cell is cleared.
        dg_table.AddData("", 6, 1)

        ' The second block has no High_Temp row: Low_Temp(1) in row 7 is followed directly by the
        ' alarms, so High_Temp(1) is never shown.
        dg_table.AddData(Pressure_Convert(static_pressure.Low_Temp(1), m_snlZeroPressure, 1), 7, 1)
        dg_table.AddData(Pressure_Convert(static_pressure.Low_Alarm(1), m_snlZeroPressure, 1), 8, 1)
        dg_table.AddData(Pressure_Convert(static_pressure.High_Alarm(1), m_snlZeroPressure, 1), 9, 1)
        dg_table.AddData(Pressure_Convert(static_pressure.Banb(1), m_snlZeroPressure, 1), 10, 1)

        ' Copies the freshly filled cells into help_array, which ValueValidation uses to restore a
        ' rejected edit. It has to run after all AddData calls.
        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' Uses the same rows and labels as version 1, but each value passes through PressureConvertArm
    ''' in the view direction. UpdateStructVer4 applies the opposite direction.
    ''' </summary>
    Private Sub UpdateDataGridVer4(ByRef dg_table As DalnoMex.datagridTable)

        For i As Integer = 0 To (m_intTableTotalRows - 1)
            dg_table.AddData(Language("PP_P_Pressure" & i), i, 0)
        Next i

        dg_table(8, 0, -1) = Language("PP_P_Pressure3")
        dg_table(9, 0, -1) = Language("PP_P_Pressure4")
        dg_table(10, 0, -1) = Language("PP_P_Pressure5")

        dg_table.AddData(PressureConvertArm(static_pressure.Low_Temp(0), DataDirection.FromProperty_ForView), 1, 1)
        dg_table.AddData(PressureConvertArm(static_pressure.High_Temp(0), DataDirection.FromProperty_ForView), 2, 1)
        dg_table.AddData(PressureConvertArm(static_pressure.Low_Alarm(0), DataDirection.FromProperty_ForView), 3, 1)
        dg_table.AddData(PressureConvertArm(static_pressure.High_Alarm(0), DataDirection.FromProperty_ForView), 4, 1)
        dg_table.AddData(PressureConvertArm(static_pressure.Banb(0), DataDirection.FromProperty_ForView), 5, 1)

        dg_table.AddData("", 6, 1)

        dg_table.AddData(PressureConvertArm(static_pressure.Low_Temp(1), DataDirection.FromProperty_ForView), 7, 1)
        dg_table.AddData(PressureConvertArm(static_pressure.Low_Alarm(1), DataDirection.FromProperty_ForView), 8, 1)
        dg_table.AddData(PressureConvertArm(static_pressure.High_Alarm(1), DataDirection.FromProperty_ForView), 9, 1)
        dg_table.AddData(PressureConvertArm(static_pressure.Banb(1), DataDirection.FromProperty_ForView), 10, 1)

        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' The loop labels only rows 0 to 8, and rows 8 to 13 are then set explicitly, so row 8 is
    ''' written twice.
    ''' </summary>
    Private Sub UpdateDataGridVer2(ByRef dg_table As DalnoMex.datagridTable)

        For i As Integer = 0 To 8
            dg_table.AddData(Language("PP_P_Pressure" & i), i, 0)
        Next i

        dg_table(8, 0, -1) = Language("PP_P_Pressure3")
        dg_table(9, 0, -1) = Language("PP_P_Pressure4")
        dg_table(10, 0, -1) = Language("PP_P_Pressure5")
        ' Row 11 (third header) uses key PP_P_Pressure8, row 12 (attic) uses PP_P_Pressure7, and
        ' row 13 (Banb(2)) uses PP_P_Pressure5, the same key as rows 5 and 10.
        dg_table(11, 0, -1) = Language("PP_P_Pressure8")
        dg_table(12, 0, -1) = Language("PP_P_Pressure7")
        dg_table(13, 0, -1) = Language("PP_P_Pressure5")

        dg_table.AddData(Pressure_Convert(static_pressure.Low_Temp(0), m_snlZeroPressure, 1), 1, 1)
        dg_table.AddData(Pressure_Convert(static_pressure.High_Temp(0), m_snlZeroPressure, 1), 2, 1)
        dg_table.AddData(Pressure_Convert(static_pressure.Low_Alarm(0), m_snlZeroPressure, 1), 3, 1)
        dg_table.AddData(Pressure_Convert(static_pressure.High_Alarm(0), m_snlZeroPressure, 1), 4, 1)
        dg_table.AddData(Pressure_Convert(static_pressure.Banb(0), m_snlZeroPressure, 1), 5, 1)

        dg_table.AddData("", 6, 1)

        dg_table.AddData(Pressure_Convert(static_pressure.Low_Temp(1), m_snlZeroPressure, 1), 7, 1)
        dg_table.AddData(Pressure_Convert(static_pressure.Low_Alarm(1), m_snlZeroPressure, 1), 8, 1)
        dg_table.AddData(Pressure_Convert(static_pressure.High_Alarm(1), m_snlZeroPressure, 1), 9, 1)
        dg_table.AddData(Pressure_Convert(static_pressure.Banb(1), m_snlZeroPressure, 1), 10, 1)

        ' Row 11 is a header row, so its value cell is cleared like row 6.
        dg_table.AddData("", 11, 1)

        ' Third block: attic goes in row 12 and Banb(2) in row 13, and UpdateStructVer2 reads them
        ' back from the same rows.
        dg_table.AddData(Pressure_Convert(static_pressure.attic, m_snlZeroPressure, 1), 12, 1)
        dg_table.AddData(Pressure_Convert(static_pressure.Banb(2), m_snlZeroPressure, 1), 13, 1)

        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' Uses the 14-row layout of version 2 but converts with PressureToView. UpdateStructVer3 uses
    ''' PressureToTransmit on the same rows.
    ''' </summary>
    Private Sub UpdateDataGridVer3(ByRef dg_table As DalnoMex.datagridTable)

        For i As Integer = 0 To 8
            dg_table.AddData(Language("PP_P_Pressure" & i), i, 0)
        Next i

        dg_table(8, 0, -1) = Language("PP_P_Pressure3")
        dg_table(9, 0, -1) = Language("PP_P_Pressure4")
        dg_table(10, 0, -1) = Language("PP_P_Pressure5")
        dg_table(11, 0, -1) = Language("PP_P_Pressure8")
        dg_table(12, 0, -1) = Language("PP_P_Pressure7")
        dg_table(13, 0, -1) = Language("PP_P_Pressure5")

        dg_table.AddData(PressureToView(static_pressure.Low_Temp(0)), 1, 1)
        dg_table.AddData(PressureToView(static_pressure.High_Temp(0)), 2, 1)
        dg_table.AddData(PressureToView(static_pressure.Low_Alarm(0)), 3, 1)
        dg_table.AddData(PressureToView(static_pressure.High_Alarm(0)), 4, 1)
        dg_table.AddData(PressureToView(static_pressure.Banb(0)), 5, 1)

        dg_table.AddData("", 6, 1)

        dg_table.AddData(PressureToView(static_pressure.Low_Temp(1)), 7, 1)
        dg_table.AddData(PressureToView(static_pressure.Low_Alarm(1)), 8, 1)
        dg_table.AddData(PressureToView(static_pressure.High_Alarm(1)), 9, 1)
        dg_table.AddData(PressureToView(static_pressure.Banb(1)), 10, 1)

        dg_table.AddData("", 11, 1)

        dg_table.AddData(PressureToView(static_pressure.attic), 12, 1)
        dg_table.AddData(PressureToView(static_pressure.Banb(2)), 13, 1)

        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' Writes the edited grid back into static_pressure for the active version. dg_display and
    ''' AbortTransmit are accepted but not used here, and versions outside 1 to 4 leave the
    ''' structure unchanged.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)

        If Me.Table_Version = 1 Then
            UpdateStructVer1(dg_table)
        ElseIf Me.Table_Version = 4 Then
            UpdateStructVer4(dg_table)
        ElseIf Me.Table_Version = 2 Then
            Me.UpdateStructVer2(dg_table)
        ElseIf Me.Table_Version = 3 Then
            Me.UpdateStructVer3(dg_table)
        End If

    End Sub

    ''' <summary>
    ''' Reads column 1 of each value row back through Pressure_Convert with mode 0, skipping header
    ''' rows 0 and 6. High_Temp(1) has no row, so it keeps the value last received. CSng throws on
    ''' text it cannot convert, and ValueValidation replaces empty and non-numeric entries with the
    ''' last accepted value.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable)

        static_pressure.Low_Temp(0) = Pressure_Convert(CSng(dg_table(1, 1, -1)), m_snlZeroPressure, 0)
        static_pressure.High_Temp(0) = Pressure_Convert(CSng(dg_table(2, 1, -1)), m_snlZeroPressure, 0)
        static_pressure.Low_Alarm(0) = Pressure_Convert(CSng(dg_table(3, 1, -1)), m_snlZeroPressure, 0)
        static_pressure.High_Alarm(0) = Pressure_Convert(CSng(dg_table(4, 1, -1)), m_snlZeroPressure, 0)
        static_pressure.Banb(0) = Pressure_Convert(CSng(dg_table(5, 1, -1)), m_snlZeroPressure, 0)

        static_pressure.Low_Temp(1) = Pressure_Convert(CSng(dg_table(7, 1, -1)), m_snlZeroPressure, 0)
        static_pressure.Low_Alarm(1) = Pressure_Convert(CSng(dg_table(8, 1, -1)), m_snlZeroPressure, 0)
        static_pressure.High_Alarm(1) = Pressure_Convert(CSng(dg_table(9, 1, -1)), m_snlZeroPressure, 0)
        static_pressure.Banb(1) = Pressure_Convert(CSng(dg_table(10, 1, -1)), m_snlZeroPressure, 0)

    End Sub

    ''' <summary>
    ''' Same as version 1, plus attic from row 12 and Banb(2) from row 13; header row 11 is skipped.
    ''' </summary>
    Private Sub UpdateStructVer2(ByVal dg_table As DalnoMex.datagridTable)

        static_pressure.Low_Temp(0) = Pressure_Convert(CSng(dg_table(1, 1, -1)), m_snlZeroPressure, 0)
        static_pressure.High_Temp(0) = Pressure_Convert(CSng(dg_table(2, 1, -1)), m_snlZeroPressure, 0)
        static_pressure.Low_Alarm(0) = Pressure_Convert(CSng(dg_table(3, 1, -1)), m_snlZeroPressure, 0)
        static_pressure.High_Alarm(0) = Pressure_Convert(CSng(dg_table(4, 1, -1)), m_snlZeroPressure, 0)
        static_pressure.Banb(0) = Pressure_Convert(CSng(dg_table(5, 1, -1)), m_snlZeroPressure, 0)

        static_pressure.Low_Temp(1) = Pressure_Convert(CSng(dg_table(7, 1, -1)), m_snlZeroPressure, 0)
        static_pressure.Low_Alarm(1) = Pressure_Convert(CSng(dg_table(8, 1, -1)), m_snlZeroPressure, 0)
        static_pressure.High_Alarm(1) = Pressure_Convert(CSng(dg_table(9, 1, -1)), m_snlZeroPressure, 0)
        static_pressure.Banb(1) = Pressure_Convert(CSng(dg_table(10, 1, -1)), m_snlZeroPressure, 0)

        static_pressure.attic = Pressure_Convert(CSng(dg_table(12, 1, -1)), m_snlZeroPressure, 0)

        static_pressure.Banb(2) = Pressure_Convert(CSng(dg_table(13, 1, -1)), m_snlZeroPressure, 0)
    End Sub

    ''' <summary>
    ''' Reads the same rows as version 1 but converts with PressureConvertArm in the
    ''' FromLanguage_ToProperty direction, the reverse of UpdateDataGridVer4.
    ''' </summary>
    Private Sub UpdateStructVer4(ByVal dg_table As DalnoMex.datagridTable)

        static_pressure.Low_Temp(0) = PressureConvertArm(CSng(dg_table(1, 1, -1)), DataDirection.FromLanguage_ToProperty)
        static_pressure.High_Temp(0) = PressureConvertArm(CSng(dg_table(2, 1, -1)), DataDirection.FromLanguage_ToProperty)
        static_pressure.Low_Alarm(0) = PressureConvertArm(CSng(dg_table(3, 1, -1)), DataDirection.FromLanguage_ToProperty)
        static_pressure.High_Alarm(0) = PressureConvertArm(CSng(dg_table(4, 1, -1)), DataDirection.FromLanguage_ToProperty)
        static_pressure.Banb(0) = PressureConvertArm(CSng(dg_table(5, 1, -1)), DataDirection.FromLanguage_ToProperty)

        static_pressure.Low_Temp(1) = PressureConvertArm(CSng(dg_table(7, 1, -1)), DataDirection.FromLanguage_ToProperty)
        static_pressure.Low_Alarm(1) = PressureConvertArm(CSng(dg_table(8, 1, -1)), DataDirection.FromLanguage_ToProperty)
        static_pressure.High_Alarm(1) = PressureConvertArm(CSng(dg_table(9, 1, -1)), DataDirection.FromLanguage_ToProperty)
        static_pressure.Banb(1) = PressureConvertArm(CSng(dg_table(10, 1, -1)), DataDirection.FromLanguage_ToProperty)

    End Sub

    ''' <summary>
    ''' Reads the 14-row layout and converts each cell with PressureToTransmit, the counterpart of
    ''' PressureToView in UpdateDataGridVer3.
    ''' </summary>
    Private Sub UpdateStructVer3(ByVal dg_table As DalnoMex.datagridTable)

        static_pressure.Low_Temp(0) = PressureToTransmit(CSng(dg_table(1, 1, -1)))
        static_pressure.High_Temp(0) = PressureToTransmit(CSng(dg_table(2, 1, -1)))
        static_pressure.Low_Alarm(0) = PressureToTransmit(CSng(dg_table(3, 1, -1)))
        static_pressure.High_Alarm(0) = PressureToTransmit(CSng(dg_table(4, 1, -1)))
        static_pressure.Banb(0) = PressureToTransmit(CSng(dg_table(5, 1, -1)))

        static_pressure.Low_Temp(1) = PressureToTransmit(CSng(dg_table(7, 1, -1)))
        static_pressure.Low_Alarm(1) = PressureToTransmit(CSng(dg_table(8, 1, -1)))
        static_pressure.High_Alarm(1) = PressureToTransmit(CSng(dg_table(9, 1, -1)))
        static_pressure.Banb(1) = PressureToTransmit(CSng(dg_table(10, 1, -1)))

        static_pressure.attic = PressureToTransmit(CSng(dg_table(12, 1, -1)))

        static_pressure.Banb(2) = PressureToTransmit(CSng(dg_table(13, 1, -1)))
    End Sub

#End Region 'Grid - update

#Region " Value Validation "

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        ' Versions 1 and 4 use fixed per-unit limits. Versions 2 and up also take some limits from
        ' other cells of the grid.
        If Me.Table_Version = 1 Or Me.Table_Version = 4 Then
            ValueValidationVer1(row_num, col_num, dg_table)
        ElseIf Me.Table_Version >= 2 Then
            ValueValidationVer2(row_num, col_num, dg_table)
        End If

    End Sub

    ''' <summary>
    ''' On any rejection the cell is set back to the copy in help_array. On success that copy is
    ''' updated, so help_array tracks the last accepted value of each cell.
    ''' </summary>
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim MaxValue, MinValue As Object

        ' Both limits start at 0, so a pressure unit that matches no Case leaves the allowed range
        ' as 0 to 0.
        MinValue = 0
        MaxValue = 0

        Dim currValue As Object = dg_table(row_num, col_num, -1)

        ' An empty cell is not treated as zero: the previous value is restored, with no range
        ' check or message.
        If currValue.ToString = "" Then dg_table(row_num, col_num, -1) = Me.help_array(row_num, col_num) : Exit Sub
        ' Input that fails CheckMinus or IsNumeric is quietly replaced by the previous value, with
        ' no message.
        If Not CheckMinus(currValue) Or Not IsNumeric(currValue) Then dg_table(row_num, col_num, -1) = Me.help_array(row_num, col_num) : Exit Sub

        Dim err_msg As String
        ' Zero in row 3 or row 8 (the Low_Alarm cells of the two blocks) only raises a warning.
        ' Execution then continues to the normal range check.
        If (row_num = 3 And currValue = 0) Or (row_num = 8 And currValue = 0) Then
            'Alarms are not set
            err_msg = ""
            err_msg = Language("PP_MessagePressure0") & vbNewLine
            err_msg = err_msg & Language("PP_MessagePressure1") & vbNewLine
            err_msg = err_msg & Language("PP_MessagePressure2") & vbNewLine
            err_msg = err_msg & Language("PP_MessagePressure3")
            MessageBox.Show(err_msg, m_strTableCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        ' Each unit has a default range, and the Banb rows 5 and 10 get a higher minimum. In mbar,
        ' for example, row 10 is checked against 5 to 102 while row 2 is checked against 0 to 102.
        Select Case _PressureUnit
            Case DalnoMex.PressureUnits.kPa
                MaxValue = 1.023
                MinValue = 0
                If (row_num = 5 Or row_num = 10) Then
                    MinValue = 0.049
                End If

            Case DalnoMex.PressureUnits.psi
                MaxValue = 0.411
                MinValue = 0
                If (row_num = 5 Or row_num = 10) Then
                    MinValue = 0.02
                End If

            Case DalnoMex.PressureUnits.mbar
                MaxValue = 102
                MinValue = 0
                If (row_num = 5 Or row_num = 10) Then
                    MinValue = 5
                End If

            Case DalnoMex.PressureUnits.bar
                MaxValue = 1.044
                MinValue = 0
                If (row_num = 5 Or row_num = 10) Then
                    MinValue = 0.05
                End If

            Case DalnoMex.PressureUnits.kg_cm2
                MaxValue = 10.44
                MinValue = 0
                If (row_num = 5 Or row_num = 10) Then
                    MinValue = 0.5
                End If

        End Select

        ' Out-of-range values show the limits and revert to the last accepted value. In-range
        ' values become the new fallback in help_array.
        If Not CheckMinMaxValue(currValue, MinValue, MaxValue) Then
            ShowMinMaxMsg(Language("PB_Message5"), MinValue, MaxValue)
            dg_table(row_num, col_num, -1) = Me.help_array(row_num, col_num)
        Else
            Me.help_array(row_num, col_num) = currValue
        End If

    End Sub

    ''' <summary>
    ''' Works like ValueValidationVer1 with slightly different unit limits, with Banb row 13 added,
    ''' and with ordering limits read from other cells of the same column.
    ''' </summary>
    Private Sub ValueValidationVer2(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim MaxValue, MinValue As Object

        MinValue = 0
        MaxValue = 0

        Dim currValue As Object = dg_table(row_num, col_num, -1)

        If currValue.ToString = "" Then dg_table(row_num, col_num, -1) = Me.help_array(row_num, col_num) : Exit Sub
        If Not CheckMinus(currValue) Or Not IsNumeric(currValue) Then dg_table(row_num, col_num, -1) = Me.help_array(row_num, col_num) : Exit Sub

        Dim err_msg As String
        If (row_num = 3 And currValue = 0) Or (row_num = 8 And currValue = 0) Then
            'Alarms are not set
            err_msg = ""
            err_msg = Language("PP_MessagePressure0") & vbNewLine
            err_msg = err_msg & Language("PP_MessagePressure1") & vbNewLine
            err_msg = err_msg & Language("PP_MessagePressure2") & vbNewLine
            err_msg = err_msg & Language("PP_MessagePressure3")
            MessageBox.Show(err_msg, m_strTableCaption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        ' These cross-cell rules are the same in every unit: row 3 is capped by row 2, row 4 is
        ' floored by row 1, row 8 is capped by row 7, and row 9 is floored by row 7. Only one side
        ' is replaced; the other keeps the unit default. For example, in kPa with row 7 at 0.3, a
        ' row-9 edit is checked against 0.3 to 1.021.
        Select Case _PressureUnit
            Case DalnoMex.PressureUnits.kPa
                MaxValue = 1.021
                MinValue = 0
                Select Case row_num
                    Case 3
                        ' The bound is the raw content of row 2, passed on as an Object without
                        ' conversion. It is read only when row 3 is edited, so changing row 2
                        ' later does not recheck row 3.
                        MaxValue = dg_table(2, col_num, -1)
                    ' Rows 5, 10 and 13 are the Banb rows of the three blocks and get a raised
                    ' minimum.
                    Case 5, 10, 13
                        MinValue = 0.05
                    Case 4
                        MinValue = dg_table(1, col_num, -1)

                    Case 8
                        'Low Alarm 
                        MaxValue = dg_table(7, col_num, -1)
                    Case 9
                        'High Alarm 
                        MinValue = dg_table(7, col_num, -1)
                End Select

            Case DalnoMex.PressureUnits.psi
                MaxValue = 0.41
                MinValue = 0
                Select Case row_num
                    Case 3
                        MaxValue = dg_table(2, col_num, -1)
                    Case 5, 10, 13
                        MinValue = 0.02
                    Case 4
                        MinValue = dg_table(1, col_num, -1)

                    Case 8
                        'Low Alarm 
                        MaxValue = dg_table(7, col_num, -1)
                    Case 9
                        'High Alarm 
                        MinValue = dg_table(7, col_num, -1)
                End Select

            Case DalnoMex.PressureUnits.mbar
                MaxValue = 102
                MinValue = 0
                Select Case row_num
                    Case 3
                        MaxValue = dg_table(2, col_num, -1)
                    Case 5, 10, 13
                        MinValue = 5
                    Case 4
                        MinValue = dg_table(1, col_num, -1)

                    Case 8
                        'Low Alarm 
                        MaxValue = dg_table(7, col_num, -1)
                    Case 9
                        'High Alarm 
                        MinValue = dg_table(7, col_num, -1)
                End Select

            Case DalnoMex.PressureUnits.bar
                MaxValue = 1.041
                MinValue = 0
                Select Case row_num
                    Case 3
                        MaxValue = dg_table(2, col_num, -1)
                    Case 5, 10, 13
                        MinValue = 0.051
                    Case 4
                        MinValue = dg_table(1, col_num, -1)

                    Case 8
                        'Low Alarm 
                        MaxValue = dg_table(7, col_num, -1)
                    Case 9
                        'High Alarm 
                        MinValue = dg_table(7, col_num, -1)
                End Select

            Case DalnoMex.PressureUnits.kg_cm2
                MaxValue = 10.41
                MinValue = 0
                Select Case row_num
                    Case 3
                        MaxValue = dg_table(2, col_num, -1)
                    Case 5, 10, 13
                        MinValue = 0.51
                    Case 4
                        MinValue = dg_table(1, col_num, -1)

                    Case 8
                        'Low Alarm 
                        MaxValue = dg_table(7, col_num, -1)
                    Case 9
                        'High Alarm 
                        MinValue = dg_table(7, col_num, -1)
                End Select

        End Select

        ' A failing check restores the value in help_array. Because cross-cell bounds are read
        ' only at edit time, cells accepted earlier stay as they are when their bound changes.
        If Not CheckMinMaxValue(currValue, MinValue, MaxValue) Then
            ShowMinMaxMsg(Language("PB_Message5"), MinValue, MaxValue)
            dg_table(row_num, col_num, -1) = Me.help_array(row_num, col_num)
        Else
            Me.help_array(row_num, col_num) = currValue
        End If
    End Sub

#End Region 'Value Validation

End Class
