' Holds one controller's natural-ventilation settings in a structure and moves them between a byte
' buffer, a data table and an on-screen grid. CopyData moves the structure to or from conv_buf in
' a fixed field order. ConvertDataFromStructureToDataTable lays the fields out as eleven labelled
' rows and records header, combo and one-decimal rows in instance lists, which
' PrepareGridForDisplay then uses to style the grid. ValueValidation checks each edit against
' help_array, which holds the last accepted values, and UpdateStruct reads the grid back into the
' structure by each row's key in column 2.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class Sys_NaturalProgram
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Wind speeds are kept here in transmit form. UpdateDataGrid passes them through WindSpeedView
    ''' for display, and UpdateStruct passes edited values back through WindSpeedTransmit.
    ''' </summary>
    Public Structure NaturalProgram_Struct
        Public WindLowSpd As Single
        Public WindHighSpd As Single
        Public WindRainLowSpd As Single
        Public WindRainHighSpd As Single

        Public WindGustDelay As Integer
        Public MinimumTime As Integer
        Public DisableStirFan As Single
        ''' <summary>
        ''' Shown and edited as the "SetNatural.EnableNatural" row. Its value 0 or 1 selects the
        ''' matching "PP_Yes_No" text.
        ''' </summary>
        Public NaturalInTunnel As Byte
        Public TunnelAsNatural As Byte
    End Structure
    ''' <summary>
    ''' Row indexes of section headers, plus the combo and one-decimal row lists. UpdateDataGrid
    ''' fills them and PrepareGridForDisplay reads them, so the table must be built before the grid
    ''' is prepared.
    ''' </summary>
    Protected header_rows() As Byte
    Protected header_rows_list As New List(Of Integer)
    Protected combo_rows As New List(Of Object)
    Protected Decimal_rows As New List(Of Object)

    ''' <summary>
    ''' Combo item texts, filled in InitializeTable. Index 0 and index 1 match the flag values 0 and
    ''' 1.
    ''' </summary>
    Protected m_strList_SysNaturalProgram As New List(Of String)
    Protected m_strList_SysTunnelAsNatural As New List(Of String)

    Public m_structNaturalSet As NaturalProgram_Struct

    Public Sub New()
        MyBase.New()
        ' 222 identifies this table's command and is also passed to WriteErrorToFile when
        ' UpdateStruct fails.
        m_intTableCommandID = 222
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The order matters: list position j becomes the combo item for flag value j, so
        ' "PP_Yes_No0" must come first.
        m_strList_SysNaturalProgram.AddRange(New String() {Language("PP_Yes_No0"), Language("PP_Yes_No1")})
        m_strList_SysTunnelAsNatural.AddRange(New String() {Language("PP_Yes_No0"), Language("PP_Yes_No1")})
    End Sub
    ''' <summary>
    ''' The same counter i is passed to every conversion, so this call order fixes where each field
    ''' sits in conv_buf. Reordering these lines would shift every later field.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim i As Integer = 1
        Utilities.ElementConverterA(conv_buf, m_structNaturalSet.WindLowSpd, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structNaturalSet.WindHighSpd, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structNaturalSet.WindRainLowSpd, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structNaturalSet.WindRainHighSpd, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structNaturalSet.WindGustDelay, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structNaturalSet.MinimumTime, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structNaturalSet.DisableStirFan, data_direction, i)

        Utilities.ElementConverterA(conv_buf, m_structNaturalSet.NaturalInTunnel, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structNaturalSet.TunnelAsNatural, data_direction, i)
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        dg_display.TheDataGrid.Columns(0).ReadOnly = True

        Dim i As Integer
        Dim combo As combo_def
        ' The first pass turns each pending combo row's value cell into a combo cell. The second
        ' pass fills the items, so the cell must already exist when items are added.
        For i = 0 To combo_rows.Count - 1
            combo = combo_rows(i)
            If Not combo.ComboAlreadyAddedToGrid Then dg_display.CellPresentation(combo.grid_row, 1) = New DataGridViewComboBoxCell
        Next

        Dim j As Integer
        Dim range As Integer
        For i = 0 To combo_rows.Count - 1
            combo = combo_rows(i)
            Try
                If Not combo.ComboAlreadyAddedToGrid Then
                    range = combo.nof_combo_rows
                    ' The loop runs from 0 up to and including nof_combo_rows. An exception from a
                    ' list lookup is caught below, and the loop then moves on to the next combo.
                    For j = 0 To range
                        If combo.name = "EnableNatural" Then
                            dg_display.ComboCellList(combo.grid_row, 1) = m_strList_SysNaturalProgram(j)
                        ElseIf combo.name = "TunnelAsNatural" Then
                            dg_display.ComboCellList(combo.grid_row, 1) = m_strList_SysTunnelAsNatural(j)
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try
        Next


        ' Header rows collected by UpdateDataGrid are styled as headers on column 0.
        For i = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list(i), 0)
        Next

        For i = 0 To Decimal_rows.Count - 1
            ' Shows one decimal place, so a value of 12.34 displays as "12.3".
            dg_display.CellFormat(Decimal_rows(i), 1) = "{0:0.0}"
        Next

        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        ' Five table columns hold the label, the value, the lookup key, the row index and one
        ' more, while only the label and value columns are displayed.
        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        ' All four counters start at zero, and UpdateDataGrid advances them through ByRef. After
        ' the call, row_num is the number of rows that were added.
        Dim row_num As Integer = 0
        Dim combo_row_index As Integer = 0
        Dim header_row_index As Integer = 0
        Dim Decimal_row_index As Integer = 0

        UpdateDataGrid(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

        m_intTableTotalRows = row_num
        ' Snapshots the freshly built values into help_array, which ValueValidation restores from
        ' whenever an edit is rejected.
        MyBase.UpdateHelpArray(dg_table)
    End Sub
    Protected Sub UpdateDataGrid(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer _
                                 , ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)

        With dg_table
            ' Each row writes column 0 with translated label text, column 1 with the value and
            ' column 2 with the key text. Column 2 is the name that UpdateStruct and
            ' ValueValidation use to find the row again. Within a row, the statement that calls
            ' increase(row_num) always comes last, after the other cells have been written with
            ' row_num.
            dg_table.AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(increase(row_num), 0) = Language("SetNatural.HeaderNatural").ToString.ToUpper

            dg_table.AddRow()
            .Item(row_num, 0) = Language("SetNatural.EnableNatural")
            ' A flag of 1 builds the key "PP_Yes_No1", which is the same text the combo list holds
            ' at index 1.
            .Item(row_num, 1) = Language("PP_Yes_No" & m_structNaturalSet.NaturalInTunnel)
            .Item(row_num, 2) = "SetNatural.EnableNatural"
            .Item(row_num, 3) = row_num

            ' Registers the row just filled as a combo in column 1, under the name that
            ' PrepareGridForDisplay matches to choose its item list.
            define_grid_cell_combo(increase(row_num), 1, "EnableNatural", combo_rows)

            dg_table.AddRow()
            .Item(row_num, 0) = Language("SetNatural.WindGustDelay")
            .Item(row_num, 1) = m_structNaturalSet.WindGustDelay
            .Item(row_num, 2) = "SetNatural.WindGustDelay"
            .Item(row_num, 3) = increase(row_num)

            dg_table.AddRow()
            .Item(row_num, 0) = Language("SetNatural.DisableStirFan")
            .Item(row_num, 1) = WindSpeedView(m_structNaturalSet.DisableStirFan)

            .Item(row_num, 2) = "SetNatural.DisableStirFan"
            ' Speed rows are marked for one-decimal formatting only when SpeedUnit is not
            ' ReptoStirHigh.
            If SpeedUnit <> SpeedUnits.ReptoStirHigh Then Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3) = increase(row_num)

            dg_table.AddRow()
            .Item(row_num, 0) = Language("SetNatural.MinimumTime")
            .Item(row_num, 1) = m_structNaturalSet.MinimumTime
            .Item(row_num, 2) = "SetNatural.MinimumTime"
            .Item(row_num, 3) = increase(row_num)

            dg_table.AddRow()
            .Item(row_num, 0) = Language("SetNatural.TunnelAsNatural")
            .Item(row_num, 1) = Language("PP_Yes_No" & m_structNaturalSet.TunnelAsNatural)
            .Item(row_num, 2) = "SetNatural.TunnelAsNatural"
            .Item(row_num, 3) = row_num

            define_grid_cell_combo(increase(row_num), 1, "TunnelAsNatural", combo_rows)
            dg_table.AddRow()
            header_rows_list.Insert(increase(header_row_index), row_num)
            .Item(increase(row_num), 0) = Language("SetNatural.HeaderWindRain").ToString.ToUpper

            dg_table.AddRow()
            .Item(row_num, 0) = Language("SetNatural.LowWindSpeed")
            .Item(row_num, 1) = WindSpeedView(m_structNaturalSet.WindLowSpd)
            .Item(row_num, 2) = "SetNatural.LowWindSpeed"
            If SpeedUnit <> SpeedUnits.ReptoStirHigh Then Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3) = increase(row_num)

            dg_table.AddRow()
            .Item(row_num, 0) = Language("SetNatural.HighWindSpeed")
            .Item(row_num, 1) = WindSpeedView(m_structNaturalSet.WindHighSpd)
            .Item(row_num, 2) = "SetNatural.HighWindSpeed"
            If SpeedUnit <> SpeedUnits.ReptoStirHigh Then Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3) = increase(row_num)

            dg_table.AddRow()
            .Item(row_num, 0) = Language("SetNatural.LowWindSpeedwithRain")
            .Item(row_num, 1) = WindSpeedView(m_structNaturalSet.WindRainLowSpd)
            .Item(row_num, 2) = "SetNatural.LowWindSpeedwithRain"
            If SpeedUnit <> SpeedUnits.ReptoStirHigh Then Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3) = increase(row_num)


            dg_table.AddRow()
            .Item(row_num, 0) = Language("SetNatural.HighWindSpeedwithRain")
            .Item(row_num, 1) = WindSpeedView(m_structNaturalSet.WindRainHighSpd)
            .Item(row_num, 2) = "SetNatural.HighWindSpeedwithRain"
            If SpeedUnit <> SpeedUnits.ReptoStirHigh Then Decimal_rows.Insert(increase(Decimal_row_index), row_num)
            .Item(row_num, 3) = increase(row_num)

        End With
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay _
                                   , Optional ByRef AbortTransmit As Boolean = False)

        Try
            ' Both flags are read from the display cell instead of the table. The row index is
            ' found by looking up the key in column 2.
            m_structNaturalSet.NaturalInTunnel = dg_display.Item(GetRowNumFromGridByName(dg_table, "SetNatural.EnableNatural", 0), 1)
            ' CShort throws on text out of Short range. The catch then logs the error, and fields
            ' assigned before the failing line keep their new values while later fields stay
            ' unchanged.
            m_structNaturalSet.WindGustDelay = CShort(GetValueFromGridByName(dg_table, "SetNatural.WindGustDelay", 0))
            m_structNaturalSet.DisableStirFan = WindSpeedTransmit(GetValueFromGridByName(dg_table, "SetNatural.DisableStirFan", 0))
            m_structNaturalSet.MinimumTime = CShort(GetValueFromGridByName(dg_table, "SetNatural.MinimumTime", 0))
            m_structNaturalSet.TunnelAsNatural = dg_display.Item(GetRowNumFromGridByName(dg_table, "SetNatural.TunnelAsNatural", 0), 1)
            m_structNaturalSet.WindLowSpd = WindSpeedTransmit(GetValueFromGridByName(dg_table, "SetNatural.LowWindSpeed", 0))
            m_structNaturalSet.WindHighSpd = WindSpeedTransmit(GetValueFromGridByName(dg_table, "SetNatural.HighWindSpeed", 0))
            m_structNaturalSet.WindRainLowSpd = WindSpeedTransmit(GetValueFromGridByName(dg_table, "SetNatural.LowWindSpeedwithRain", 0))
            m_structNaturalSet.WindRainHighSpd = WindSpeedTransmit(GetValueFromGridByName(dg_table, "SetNatural.HighWindSpeedwithRain", 0))

        Catch ex As Exception
            WriteErrorToFile(, , m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try
    End Sub
    Public Overrides Sub ValueValidation(row_num As Integer, col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_val As Object = 0
        Dim max_val As Object = 0

        Dim new_val As Object = dg_table.Item(row_num, col_num)

        ' An empty cell is treated as a cancelled edit, and the last accepted value is put back.
        If new_val.ToString = "" Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        ' Combo rows skip every check here and never update help_array.
        If Not row_is_combo(row_num, combo_rows) Then
            ' A failed CheckMinus or a non-numeric entry restores the previous value without
            ' showing a message.
            If Not CheckMinus(new_val) Or Not IsNumeric(new_val) Then
                dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If

            Dim field_name As String = dg_table.Item(row_num, 2)
            Dim s As String = field_name.ToString.Split(".")(0)


            ' min_val and max_val start at 0. A key with no case below therefore accepts only 0.
            Select Case field_name
                Case "SetNatural.DisableStirFan"
                    min_val = 0
                    ' The 50 limit goes through WindSpeedView rather than being compared
                    ' directly.
                    max_val = WindSpeedView(50)
                Case "SetNatural.MinimumTime"
                    min_val = 0
                    max_val = 99
                Case "SetNatural.WindGustDelay"
                    min_val = 0
                    max_val = 600


                ' Each low/high pair is kept strictly ordered. If HighWindSpeed reads 20,
                ' LowWindSpeed accepts 0 to 19. If LowWindSpeed reads 5, HighWindSpeed accepts 6
                ' up to the converted 50 limit.
                Case "SetNatural.LowWindSpeed"
                    min_val = 0
                    max_val = GetValueFromGridByName(dg_table, "SetNatural.HighWindSpeed", 0) - 1
                Case "SetNatural.HighWindSpeed"
                    min_val = GetValueFromGridByName(dg_table, "SetNatural.LowWindSpeed", 0) + 1
                    max_val = WindSpeedView(50)

                ' The rain pair follows the same rule, using only the two rain rows.
                Case "SetNatural.LowWindSpeedwithRain"
                    min_val = 0
                    max_val = GetValueFromGridByName(dg_table, "SetNatural.HighWindSpeedwithRain", 0) - 1
                Case "SetNatural.HighWindSpeedwithRain"
                    min_val = GetValueFromGridByName(dg_table, "SetNatural.LowWindSpeedwithRain", 0) + 1
                    max_val = WindSpeedView(50)
            End Select

            ' A rejected value shows the bounds in a message and is replaced by help_array's copy.
            If Not CheckMinMaxValue(new_val, min_val, max_val) Then
                ShowMinMaxMsg(Language("PP_Message5"), min_val, max_val)
                dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            Else
                ' Recording the accepted value makes it the one restored by any later rejected
                ' edit of this cell.
                help_array(row_num, col_num) = new_val

            End If

        End If
    End Sub
End Class
