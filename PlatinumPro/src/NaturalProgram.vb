' Keeps one two-part settings record (conditions and operations), moves it between the base class
' buffer conv_buf and a two-column editable grid, and reads edits back before sending. CopyData
' fills the record from the buffer or writes it out, in a layout chosen by Table_Version.
' ConvertDataFromStructureToDataTable builds the grid rows and records which rows are headers,
' one-decimal values and combos. PrepareGridForDisplay then uses those lists to style the display,
' so it has to run after the table is built. UpdateStruct reads values back by key name, restores
' a section if any of its fields fails, and asks the caller to abort. The version test 1, 2 or 66
' appears in CopyData, UpdateDataGridOperation and UpdateStructOperation, and all three must keep
' the same split.
Imports DalnoMex.Utilities
Imports DalnoMex

''' <summary>
''' Uses conv_buf, Table_Version, m_objProgramSetup and the grid helpers from cPlatinumProTable;
''' only the record layout and the row building are defined here.
''' </summary>
Public Class NaturalProgram
    Inherits cPlatinumProTable

    ''' <summary>
    ''' The declaration order does not fix the wire layout; the sequence of ElementConverterA calls
    ''' in CopyDataVer2 and CopyDataVer3 does.
    ''' </summary>
    Private Structure NATURAL_PROGRAM
        Dim NATURAL_CONDITIONS As Natural_Condition
        Dim NATURAL_OPERATIONS As Natural_Operation
    End Structure

    ''' <summary>
    ''' From_Time and To_Time are stored as numbers and only turned into time text for the grid by
    ''' FromNumToTime, then back by FromTimeToNum.
    ''' </summary>
    Private Structure Natural_Condition
        Dim Low_Out_Temp_Target_Diff As Single
        Dim High_Out_Temp_Target_Diff As Single
        Dim Min_Wind_Speed_to_Enter As Single
        Dim Max_Wind_Speed_to_Exit As Single
        Dim Min_Speed_For_Tunnel_Temp As Single
        Dim From_Day As Short
        Dim To_Day As Short
        Dim From_Time As Short
        Dim To_Time As Short
    End Structure

    ''' <summary>
    ''' Wind_Rain_Effect is used as a suffix on the key "PP_Yes_No", so 0 shows PP_Yes_No0 and 1
    ''' shows PP_Yes_No1; other values would build a key with no matching combo entry.
    ''' </summary>
    Private Structure Natural_Operation
        Dim Low_Temp_Target_Diff As Single
        Dim High_Temp_Target_Diff As Single
        Dim Stage_Delay As Short
        Dim Step_size As Byte
        Dim Min_Curtain_Position As Byte
        Dim From_Day_Min_Curtain_Position As Byte
        Dim To_Day_Min_Curtain_Position As Byte
        Dim Max_Curtain_Position As Byte
        Dim Wind_Rain_Effect As Byte
    End Structure

    Protected header_rows() As Byte
    ''' <summary>
    ''' Grid row indexes that PrepareGridForDisplay styles as section headers, filled while the
    ''' table is built.
    ''' </summary>
    Protected header_rows_list As New List(Of Integer)
    ''' <summary>
    ''' combo_def entries added through define_grid_cell_combo; PrepareGridForDisplay casts each one
    ''' back to combo_def.
    ''' </summary>
    Protected combo_rows As New List(Of Object)
    ''' <summary>
    ''' Grid row indexes that get the one-decimal format "{0:0.0}" in column 1.
    ''' </summary>
    Protected Decimal_rows As New List(Of Object)
    ''' <summary>
    ''' Localized yes/no texts whose list index equals the stored Wind_Rain_Effect value, because
    ''' entry 0 is added from PP_Yes_No0 and entry 1 from PP_Yes_No1.
    ''' </summary>
    Protected m_strListWindRainEffect As New List(Of String)

    ''' <summary>
    ''' The one record shared by CopyData, the grid builders and UpdateStruct; every path reads or
    ''' writes its fields directly.
    ''' </summary>
    Private m_structNaturalProgram As NATURAL_PROGRAM
    ''' <summary>
    ''' Set by either UpdateStruct section on an exception and turned into AbortTransmit by
    ''' UpdateStruct.
    ''' </summary>
    Private m_blnUpdateStructFailed As Boolean


    ''' <summary>
    ''' Sets the command ID sent for this table, hides the column headers, turns on the send-to
    ''' option and names the table.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = &HE0
        _ShowColumnsHeader = False
        enable_send_to = True
        m_strTableName = "NaturalProgram"

    End Sub

    ''' <summary>
    ''' Loads the two combo texts after the base setup; the yes/no combo in PrepareGridForDisplay
    ''' reads them by index, so this has to run before the grid is shown.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_strListWindRainEffect.Add(Language.Item("PP_Yes_No0"))
        m_strListWindRainEffect.Add(Language.Item("PP_Yes_No1"))
    End Sub


    ''' <summary>
    ''' Versions 1, 2 and 66 use the shorter layout; any other version number, including new ones,
    ''' falls to the longer layout.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Select Case Table_Version
            Case 1, 2, 66
                CopyDataVer2(data_direction)
            Case Else
                CopyDataVer3(data_direction)
        End Select
    End Sub

    ''' <summary>
    ''' Sixteen fields: nine condition fields and seven operation fields, with a single minimum
    ''' curtain position.
    ''' </summary>
    Public Sub CopyDataVer2(ByVal data_direction As DataDirection)
        ' Position 0 of conv_buf is skipped; my_index is passed by reference and moves on with
        ' each converted field, so the field order here is the buffer order.
        Dim my_index As Integer = 1

        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.Low_Out_Temp_Target_Diff, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.High_Out_Temp_Target_Diff, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.Min_Wind_Speed_to_Enter, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.Max_Wind_Speed_to_Exit, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.Min_Speed_For_Tunnel_Temp, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.From_Day, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.To_Day, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.From_Time, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.To_Time, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Low_Temp_Target_Diff, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.High_Temp_Target_Diff, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Stage_Delay, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Step_size, data_direction, my_index)
        ' In this layout Max_Curtain_Position follows Min_Curtain_Position directly; the per-day
        ' minimum fields are not read or written.
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Min_Curtain_Position, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Max_Curtain_Position, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Wind_Rain_Effect, data_direction, my_index)
    End Sub
    ''' <summary>
    ''' Eighteen fields: the same sixteen as version 2, plus the two per-day minimum curtain
    ''' positions placed between Min_Curtain_Position and Max_Curtain_Position.
    ''' </summary>
    Public Sub CopyDataVer3(ByVal data_direction As DataDirection)
        Dim my_index As Integer = 1

        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.Low_Out_Temp_Target_Diff, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.High_Out_Temp_Target_Diff, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.Min_Wind_Speed_to_Enter, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.Max_Wind_Speed_to_Exit, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.Min_Speed_For_Tunnel_Temp, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.From_Day, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.To_Day, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.From_Time, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_CONDITIONS.To_Time, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Low_Temp_Target_Diff, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.High_Temp_Target_Diff, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Stage_Delay, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Step_size, data_direction, my_index)
        ' Min_Curtain_Position is still carried in this layout, but the grid no longer shows it
        ' for these versions, so it keeps its current struct value when written.
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Min_Curtain_Position, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.From_Day_Min_Curtain_Position, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.To_Day_Min_Curtain_Position, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Max_Curtain_Position, data_direction, my_index)
        ElementConverterA(conv_buf, m_structNaturalProgram.NATURAL_OPERATIONS.Wind_Rain_Effect, data_direction, my_index)
    End Sub

    ''' <summary>
    ''' Styles the display grid from the lists filled by ConvertDataFromStructureToDataTable. If it
    ''' runs before them, it finds no headers, decimal rows or combos.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        dg_display.ColumnAlignment(0) = DataGridViewContentAlignment.MiddleLeft
        dg_display.ColumnAlignment(1) = DataGridViewContentAlignment.MiddleCenter

        ' Column 0 holds the label text, so only the value column can be edited.
        dg_display.TheDataGrid.Columns.Item(0).ReadOnly = True

        Dim cm As combo_def
        ' Turns each listed value cell into a combo box cell before any items are added to it;
        ' combos already on the grid are left alone.
        For i = 0 To combo_rows.Count - 1
            cm = combo_rows.Item(i)
            If Not cm.ComboAlreadyAddedToGrid Then
                dg_display.CellPresentation(cm.grid_row, 1) = New DataGridViewComboBoxCell
            End If
        Next

        'add items to combo boxes
        Dim k As Integer
        ' Second pass adds the items. It is separate so that every combo cell exists before items
        ' are set.
        For i = 0 To combo_rows.Count - 1
            cm = combo_rows.Item(i)
            ' An exception while one combo is filled is swallowed; that combo keeps the items it
            ' already got and the loop goes on to the next.
            Try


                If Not cm.ComboAlreadyAddedToGrid Then
                    ' The bound is inclusive. With nof_combo_rows = 1, k takes 0 and 1, the two
                    ' entries of m_strListWindRainEffect; a larger value would index past the list
                    ' and end up in the Catch.
                    For k = 0 To cm.nof_combo_rows
                        Select Case cm.name
                            '  PP_Yes_No0=no
                            '  PP_Yes_No1=yes
                            Case "PP_Yes_No"

                                ' Only combos named "PP_Yes_No" get items; any other name is
                                ' ignored.
                                dg_display.ComboCellList(cm.grid_row, 1) = m_strListWindRainEffect(k)
                        End Select
                    Next
                End If

            Catch ex As Exception

            End Try

        Next


        ' Each header row is styled from column 0.
        For i = 0 To header_rows_list.Count - 1
            dg_display.SetRowAsHeader(header_rows_list.Item(i), 0)
        Next

        ' Values in these rows show one decimal place, e.g. 2.25 displays as 2.3 with standard
        ' .NET rounding.
        For i = 0 To Decimal_rows.Count - 1
            dg_display.CellFormat(Decimal_rows.Item(i), 1) = "{0:0.0}"
        Next

        Return True
    End Function


    ''' <summary>
    ''' Five table columns are built (label, value, key name, row number and whatever else the base
    ''' uses), but only the label and value columns are shown.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2
    End Sub

    ''' <summary>
    ''' The counters start at 0 on each build and are passed by reference, so the operation rows
    ''' continue where the condition rows stopped.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim row_num As Integer = 0
        Dim combo_row_index As Integer = 0
        Dim header_row_index As Integer = 0
        Dim Decimal_row_index As Integer = 0

        UpdateDataGridCondition(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)
        UpdateDataGridOperation(dg_table, row_num, combo_row_index, header_row_index, Decimal_row_index)

        ' Runs after both sections so that the help data covers every row added.
        MyBase.UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' Adds the header plus nine rows. With row_num starting at 0 and moving on once per row, the
    ''' header is row 0, FromDay is row 1 and so on to Min_Speed_For_Tunnel_Temp at row 9.
    ''' </summary>
    Protected Sub UpdateDataGridCondition(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        With dg_table
            .AddRow()
            ' Inserting at the running index keeps this pass's header entries in row order at the
            ' front of the list.
            header_rows_list.Insert(header_row_index.increase, row_num)
            ' The header row gets only its upper-cased title; the last write on the row advances
            ' row_num.
            .Item(row_num.increase, 0) = Language.Item("NatCondition.Header").ToString.ToUpper

            .AddRow()
            .Item(row_num, 0) = Language.Item("NatCondition.FromDay")
            .Item(row_num, 1) = m_structNaturalProgram.NATURAL_CONDITIONS.From_Day
            ' Column 2 stores the key that GetValueFromGridByName later uses to find this row, so
            ' the key must match the one in UpdateStructCondition exactly.
            .Item(row_num, 2) = "NatCondition.FromDay"
            ' Column 3 gets the row's own index, and the same call advances row_num for the next
            ' row.
            .Item(row_num, 3) = row_num.increase

            .AddRow()
            .Item(row_num, 0) = Language.Item("NatCondition.ToDay")
            .Item(row_num, 1) = m_structNaturalProgram.NATURAL_CONDITIONS.To_Day
            .Item(row_num, 2) = "NatCondition.ToDay"
            .Item(row_num, 3) = row_num.increase
            
            .AddRow()
            .Item(row_num, 0) = Language.Item("NatCondition.From_Time")
            ' Times are shown as text from FromNumToTime and parsed back with FromTimeToNum in
            ' UpdateStructCondition.
            .Item(row_num, 1) = FromNumToTime(m_structNaturalProgram.NATURAL_CONDITIONS.From_Time)
            .Item(row_num, 2) = "NatCondition.From_Time"
            .Item(row_num, 3) = row_num.increase
            
            .AddRow()
            .Item(row_num, 0) = Language.Item("NatCondition.To_Time")
            .Item(row_num, 1) = FromNumToTime(m_structNaturalProgram.NATURAL_CONDITIONS.To_Time)
            .Item(row_num, 2) = "NatCondition.To_Time"
            .Item(row_num, 3) = row_num.increase


            .AddRow()
            .Item(row_num, 0) = Language.Item("NatCondition.Low_Out_Temp_Target_Diff")
            ' Temperature differences are converted for view here and by DiffToTransmit on the way
            ' back, and they always get the one-decimal format.
            .Item(row_num, 1) = DiffToView(m_structNaturalProgram.NATURAL_CONDITIONS.Low_Out_Temp_Target_Diff)
            .Item(row_num, 2) = "NatCondition.Low_Out_Temp_Target_Diff"
            Decimal_rows.Insert(Decimal_row_index.increase, row_num)
            .Item(row_num, 3) = row_num.increase

            .AddRow()
            .Item(row_num, 0) = Language.Item("NatCondition.High_Out_Temp_Target_Diff")
            .Item(row_num, 1) = DiffToView(m_structNaturalProgram.NATURAL_CONDITIONS.High_Out_Temp_Target_Diff)
            .Item(row_num, 2) = "NatCondition.High_Out_Temp_Target_Diff"
            Decimal_rows.Insert(Decimal_row_index.increase, row_num)
            .Item(row_num, 3) = row_num.increase

            .AddRow()
            .Item(row_num, 0) = Language.Item("NatCondition.Min_Wind_Speed_to_Enter")
            .Item(row_num, 1) = WindSpeedView(m_structNaturalProgram.NATURAL_CONDITIONS.Min_Wind_Speed_to_Enter)
            .Item(row_num, 2) = "NatCondition.Min_Wind_Speed_to_Enter"
            ' The range covers every SpeedUnits value from km_hr to miles_hr in enum order; only
            ' those units get the one-decimal format, and other units show the value unformatted.
            Select Case m_objProgramSetup.SpeedUnit
                Case SpeedUnits.km_hr To SpeedUnits.miles_hr
                    Decimal_rows.Insert(Decimal_row_index.increase, row_num)
            End Select
            .Item(row_num, 3) = row_num.increase

            .AddRow()
            .Item(row_num, 0) = Language.Item("NatCondition.Max_Wind_Speed_to_Exit")
            .Item(row_num, 1) = WindSpeedView(m_structNaturalProgram.NATURAL_CONDITIONS.Max_Wind_Speed_to_Exit)
            .Item(row_num, 2) = "NatCondition.Max_Wind_Speed_to_Exit"
            Select Case m_objProgramSetup.SpeedUnit
                Case SpeedUnits.km_hr To SpeedUnits.miles_hr
                    Decimal_rows.Insert(Decimal_row_index.increase, row_num)
            End Select
            .Item(row_num, 3) = row_num.increase

            .AddRow()
            .Item(row_num, 0) = Language.Item("NatCondition.Min_Speed_For_Tunnel_Temp")
            .Item(row_num, 1) = WindSpeedView(m_structNaturalProgram.NATURAL_CONDITIONS.Min_Speed_For_Tunnel_Temp)
            .Item(row_num, 2) = "NatCondition.Min_Speed_For_Tunnel_Temp"
            Select Case m_objProgramSetup.SpeedUnit
                Case SpeedUnits.km_hr To SpeedUnits.miles_hr
                    Decimal_rows.Insert(Decimal_row_index.increase, row_num)
            End Select
            .Item(row_num, 3) = row_num.increase

        End With
    End Sub
    ''' <summary>
    ''' Adds the operation header plus six rows for versions 1, 2 and 66, or seven rows otherwise.
    ''' Continuing from row 10, that gives 18 or 19 rows in total.
    ''' </summary>
    Protected Sub UpdateDataGridOperation(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)

        With dg_table
            '-------------------------- Operation-------------------------------------------
            .AddRow()
            header_rows_list.Insert(header_row_index.increase, row_num)
            ' Same header pattern as the condition section, using the header index carried over
            ' from it.
            .Item(row_num.increase, 0) = Language.Item("NatOperation.Header").ToString.ToUpper

            .AddRow()
            .Item(row_num, 0) = Language.Item("NatOperation.Low_Temp_Target_Diff")
            .Item(row_num, 1) = DiffToView(m_structNaturalProgram.NATURAL_OPERATIONS.Low_Temp_Target_Diff)
            .Item(row_num, 2) = "NatOperation.Low_Temp_Target_Diff"
            Decimal_rows.Insert(Decimal_row_index.increase, row_num)
            .Item(row_num, 3) = row_num.increase

            .AddRow()
            .Item(row_num, 0) = Language.Item("NatOperation.High_Temp_Target_Diff")
            .Item(row_num, 1) = DiffToView(m_structNaturalProgram.NATURAL_OPERATIONS.High_Temp_Target_Diff)
            .Item(row_num, 2) = "NatOperation.High_Temp_Target_Diff"
            Decimal_rows.Insert(Decimal_row_index.increase, row_num)
            .Item(row_num, 3) = row_num.increase

            .AddRow()
            .Item(row_num, 0) = Language.Item("NatOperation.Curtain_Step_size")
            .Item(row_num, 1) = m_structNaturalProgram.NATURAL_OPERATIONS.Step_size
            .Item(row_num, 2) = "NatOperation.Curtain_Step_size"
            .Item(row_num, 3) = row_num.increase

            .AddRow()
            .Item(row_num, 0) = Language.Item("NatOperation.Curtain_Delay")
            .Item(row_num, 1) = m_structNaturalProgram.NATURAL_OPERATIONS.Stage_Delay
            .Item(row_num, 2) = "NatOperation.Curtain_Delay"
            .Item(row_num, 3) = row_num.increase

            ' Older versions show the single minimum position; newer versions show the two per-day
            ' minimums instead. UpdateStructOperation reads back with the same split.
            Select Case Table_Version
                Case 1, 2, 66
                    .AddRow()
                    .Item(row_num, 0) = Language.Item("NatOperation.Min_Curtain_Position")
                    .Item(row_num, 1) = m_structNaturalProgram.NATURAL_OPERATIONS.Min_Curtain_Position
                    .Item(row_num, 2) = "NatOperation.Min_Curtain_Position"
                    .Item(row_num, 3) = row_num.increase

                Case Else
                    .AddRow()
                    .Item(row_num, 0) = Language.Item("NatOperation.From_Day_Min_Curtain_Position")
                    .Item(row_num, 1) = m_structNaturalProgram.NATURAL_OPERATIONS.From_Day_Min_Curtain_Position
                    .Item(row_num, 2) = "NatOperation.From_Day_Min_Curtain_Position"
                    .Item(row_num, 3) = row_num.increase

                    .AddRow()
                    .Item(row_num, 0) = Language.Item("NatOperation.To_Day_Min_Curtain_Position")
                    .Item(row_num, 1) = m_structNaturalProgram.NATURAL_OPERATIONS.To_Day_Min_Curtain_Position
                    .Item(row_num, 2) = "NatOperation.To_Day_Min_Curtain_Position"
                    .Item(row_num, 3) = row_num.increase

            End Select

            .AddRow()
            .Item(row_num, 0) = Language.Item("NatOperation.Max_Curtain_Position")
            .Item(row_num, 1) = m_structNaturalProgram.NATURAL_OPERATIONS.Max_Curtain_Position
            .Item(row_num, 2) = "NatOperation.Max_Curtain_Position"
            .Item(row_num, 3) = row_num.increase

            .AddRow()
            .Item(row_num, 0) = Language.Item("NatOperation.Wind_Rain_Effect")
            ' Shows the localized text chosen by the stored 0 or 1, the same text the combo lists
            ' at that index.
            .Item(row_num, 1) = Language.Item("PP_Yes_No" & m_structNaturalProgram.NATURAL_OPERATIONS.Wind_Rain_Effect)
            .Item(row_num, 2) = "NatOperation.Wind_Rain_Effect"
            ' Column 3 is written without advancing, because the combo definition below still
            ' needs this row; the advance happens inside that call.
            .Item(row_num, 3) = row_num
            define_grid_cell_combo(row_num.increase, 1, "PP_Yes_No", combo_rows, Nothing, Nothing)
        End With
        ' After the final advance row_num equals the number of rows built, e.g. 19 for the longer
        ' layout.
        m_intTableTotalRows = row_num
    End Sub

    ''' <summary>
    ''' Both sections always run, even when the first one fails, and each rolls back on its own.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        m_blnUpdateStructFailed = False
        UpdateStructCondition(dg_table, dg_display)
        UpdateStructOperation(dg_table, dg_display)
        ' AbortTransmit is only ever set to True here and is never cleared, so the caller's value
        ' stays as it was when both sections succeed.
        If m_blnUpdateStructFailed Then AbortTransmit = True
    End Sub

     
    Protected Overridable Sub UpdateStructCondition(ByRef dg_table As datagridTable, dg_display As datagridDisplay)
        ' An exception stops at the failing field. All condition fields then get their old struct
        ' values back and UpdateStruct asks the caller to abort the transmit.
        Dim savedConditions As Natural_Condition = m_structNaturalProgram.NATURAL_CONDITIONS
        Try

            With dg_table
                ' CShort throws when the cell cannot be converted or is outside the Short range,
                ' and that sends control to the restore in the Catch.
                m_structNaturalProgram.NATURAL_CONDITIONS.From_Day = CShort(GetValueFromGridByName(dg_table, "NatCondition.FromDay", 0, 0, Nothing))
                m_structNaturalProgram.NATURAL_CONDITIONS.To_Day = CShort(GetValueFromGridByName(dg_table, "NatCondition.ToDay", 0, 0, Nothing))

                ' The time text is parsed back into the stored number, the reverse of
                ' FromNumToTime in the builder.
                m_structNaturalProgram.NATURAL_CONDITIONS.From_Time = FromTimeToNum(CStr(GetValueFromGridByName(dg_table, "NatCondition.From_Time", 0, 0, Nothing)))
                m_structNaturalProgram.NATURAL_CONDITIONS.To_Time = FromTimeToNum(CStr(GetValueFromGridByName(dg_table, "NatCondition.To_Time", 0, 0, Nothing)))

                m_structNaturalProgram.NATURAL_CONDITIONS.Low_Out_Temp_Target_Diff = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "NatCondition.Low_Out_Temp_Target_Diff", 0, 0, Nothing)))
                m_structNaturalProgram.NATURAL_CONDITIONS.High_Out_Temp_Target_Diff = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "NatCondition.High_Out_Temp_Target_Diff", 0, 0, Nothing)))

                ' Wind speeds are turned back into the stored form by WindSpeedTransmit, the
                ' reverse step of WindSpeedView in the builder.
                m_structNaturalProgram.NATURAL_CONDITIONS.Min_Wind_Speed_to_Enter = WindSpeedTransmit(CSng(GetValueFromGridByName(dg_table, "NatCondition.Min_Wind_Speed_to_Enter", 0, 0, Nothing)))
                m_structNaturalProgram.NATURAL_CONDITIONS.Max_Wind_Speed_to_Exit = WindSpeedTransmit(CSng(GetValueFromGridByName(dg_table, "NatCondition.Max_Wind_Speed_to_Exit", 0, 0, Nothing)))

                m_structNaturalProgram.NATURAL_CONDITIONS.Min_Speed_For_Tunnel_Temp = WindSpeedTransmit(CSng(GetValueFromGridByName(dg_table, "NatCondition.Min_Speed_For_Tunnel_Temp", 0, 0, Nothing)))

            End With

        Catch ex As Exception
            ' Structures are value types, so this puts back the snapshot taken before the Try and
            ' undoes any fields already overwritten.
            m_structNaturalProgram.NATURAL_CONDITIONS = savedConditions
            m_blnUpdateStructFailed = True

        End Try
    End Sub

    Protected Overridable Sub UpdateStructOperation(ByRef dg_table As datagridTable, dg_display As datagridDisplay)
        ' Same as the condition part: a failure part way restores the old operation fields and
        ' UpdateStruct asks the caller to abort the transmit.
        Dim savedOperations As Natural_Operation = m_structNaturalProgram.NATURAL_OPERATIONS
        Try

            With dg_table
                m_structNaturalProgram.NATURAL_OPERATIONS.Low_Temp_Target_Diff = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "NatOperation.Low_Temp_Target_Diff", 0, 0, Nothing)))
                m_structNaturalProgram.NATURAL_OPERATIONS.High_Temp_Target_Diff = DiffToTransmit(CSng(GetValueFromGridByName(dg_table, "NatOperation.High_Temp_Target_Diff", 0, 0, Nothing)))
                ' This uses an implicit narrowing to Byte instead of CByte; a value such as 300
                ' still throws OverflowException and triggers the rollback.
                m_structNaturalProgram.NATURAL_OPERATIONS.Step_size = GetValueFromGridByName(dg_table, "NatOperation.Curtain_Step_size", 0, 0, Nothing)
                m_structNaturalProgram.NATURAL_OPERATIONS.Stage_Delay = CShort(GetValueFromGridByName(dg_table, "NatOperation.Curtain_Delay", 0, 0, Nothing))

                Select Case Table_Version
                    Case 1, 2, 66
                        ' CByte rejects values outside 0 to 255, e.g. 300, which restores all the
                        ' operation fields.
                        m_structNaturalProgram.NATURAL_OPERATIONS.Min_Curtain_Position = CByte(GetValueFromGridByName(dg_table, "NatOperation.Min_Curtain_Position", 0, 0, Nothing))
                    Case Else
                        m_structNaturalProgram.NATURAL_OPERATIONS.From_Day_Min_Curtain_Position = CByte(GetValueFromGridByName(dg_table, "NatOperation.From_Day_Min_Curtain_Position", 0, 0, Nothing))
                        m_structNaturalProgram.NATURAL_OPERATIONS.To_Day_Min_Curtain_Position = CByte(GetValueFromGridByName(dg_table, "NatOperation.To_Day_Min_Curtain_Position", 0, 0, Nothing))
                End Select

                m_structNaturalProgram.NATURAL_OPERATIONS.Max_Curtain_Position = CByte(GetValueFromGridByName(dg_table, "NatOperation.Max_Curtain_Position", 0, 0, Nothing))

                ' Unlike the other fields, this value comes from the display grid's value cell at
                ' the row found by key name, and it is converted to Byte on assignment.
                m_structNaturalProgram.NATURAL_OPERATIONS.Wind_Rain_Effect = dg_display.Item(GetRowNumFromGridByName(dg_table, "NatOperation.Wind_Rain_Effect", 0, Nothing), 1)
            End With

        Catch ex As Exception
            ' Restores the snapshot so that no partly updated operation fields reach CopyData.
            m_structNaturalProgram.NATURAL_OPERATIONS = savedOperations
            m_blnUpdateStructFailed = True

        End Try
    End Sub


End Class
