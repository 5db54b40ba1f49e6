' Holds a controller table with one row per day. Each row carries a minimum and maximum level, a
' cold and a warm air amount per weight unit, and, on table versions above 1, an extra middle air
' amount. CopyDataForReceive unpacks bytes from conv_buf into m_listObjMinMaxLevel, and
' ConvertDataFromStructureToDataTable shows them in a grid. ValueValidation checks each edited
' cell against help_array, UpdateStruct writes the grid back, and CopyDataForTransmit packs the
' records again. Table_Version and the program setup's CurvePoint together decide whether the
' middle column appears, and every grid method must agree on that layout.
Imports DalnoMex

Public Class MinMaxLevelWeight
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Row count for the table: 10 by default, raised to 30 in InitializeTable when the memory
    ''' version is 16 or more. Both the receive loop and SetRowsAndColsNum read it.
    ''' </summary>
    Dim NUMBER_OF_TABLE_ROWS As Short = 10
    ''' <summary>
    ''' One record per row, appended by CopyDataForReceive in row order. The grid, validation and
    ''' transmit code all index it by row number.
    ''' </summary>
    Dim m_listObjMinMaxLevel As New List(Of MinMaxLevelWeight_Struct)
    ''' <summary>
    ''' Untyped; SetTheSetPointButton stores a tool strip item, a Button or Nothing here.
    ''' </summary>
    Dim set_button
    ''' <summary>
    ''' Scratch record shared by several methods. Each loop reassigns it, so between calls it holds
    ''' the last record a loop touched.
    ''' </summary>
    Dim m_objMinMaxLevel As MinMaxLevelWeight_Struct
    Dim my_dt As DalnoMex.datagridTable
    ''' <summary>
    ''' Upper bound for both level columns, set to 30 in InitializeTable.
    ''' </summary>
    Private MAX_LEVEL As Byte

    Public Sub New()
        m_intTableCommandID = 154
        _ShowColumnsHeader = True
        enable_send_to = True
    End Sub

    ''' <summary>
    ''' Record layout for table version 1. The byte stream order is fixed by the converter calls,
    ''' not by this declaration: min, max, Day, cold air, then warm air.
    ''' </summary>
    Private Class MinMaxLevelWeight_Struct
        Public min As Byte
        Public max As Byte
        Public Day As Short
        Public MinAirPerKgCold As Single
        Public MinAirPerKgWarm As Single
    End Class


    ''' <summary>
    ''' Record used for every table version other than 1. In the byte stream its middle amount sits
    ''' between the cold and warm amounts.
    ''' </summary>
    Private Class MinMaxLevelWeight_Struct_Ver2
        Inherits MinMaxLevelWeight_Struct
        Public MinAirMid As Single
    End Class

    ''' <summary>
    ''' Sets the caption, row count and level limit. It must run before CopyDataForReceive, because
    ''' that loop's length depends on NUMBER_OF_TABLE_ROWS.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_strTableCaption = Language("MinMaxLevelByWeightCaption")
        ' Example: memory version 15 keeps 10 rows, while version 16 gets 30.
        If m_intMemoryVersion >= 16 Then
            NUMBER_OF_TABLE_ROWS = 30
        End If
        MAX_LEVEL = 30
    End Sub

    ''' <summary>
    ''' Builds one record per table row from conv_buf and picks the record type by Table_Version, so
    ''' the middle amount is read only when the stream carries it.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()
        Dim element_size As Integer
        For counter As Integer = 0 To NUMBER_OF_TABLE_ROWS - 1
            ' Ver2 is the default, so any version except exactly 1 yields records that
            ' UpdateStruct and the transmit code can cast to the extended type.
            m_objMinMaxLevel = New MinMaxLevelWeight_Struct_Ver2
            If Table_Version = 1 Then
                m_objMinMaxLevel = New MinMaxLevelWeight_Struct
            End If
            ' Size is computed once, from the first record. All rows of one table share a type, so
            ' the same size is passed to every converter call.
            If counter = 0 Then
                element_size = Utilities.sizeof(m_objMinMaxLevel) + 1
            End If
            ' Conversion order must match CopyDataForTransmit exactly, or fields shift between
            ' reading and writing.
            Utilities.ElementConverterA(conv_buf, m_objMinMaxLevel.min, m_enumDataDirection, element_size)
            Utilities.ElementConverterA(conv_buf, m_objMinMaxLevel.max, m_enumDataDirection, element_size)
            Utilities.ElementConverterA(conv_buf, m_objMinMaxLevel.Day, m_enumDataDirection, element_size)
            Utilities.ElementConverterA(conv_buf, m_objMinMaxLevel.MinAirPerKgCold, m_enumDataDirection, element_size)
            If Table_Version > 1 Then

                Utilities.ElementConverterA(conv_buf, DirectCast(m_objMinMaxLevel, MinMaxLevelWeight_Struct_Ver2).MinAirMid, m_enumDataDirection, element_size)
            End If

            Utilities.ElementConverterA(conv_buf, m_objMinMaxLevel.MinAirPerKgWarm, m_enumDataDirection, element_size)

            m_listObjMinMaxLevel.Add(m_objMinMaxLevel)

            Utilities.DisposeObject(m_objMinMaxLevel)
        Next
    End Sub

    ''' <summary>
    ''' Packs the list back into conv_buf, always with Display_Controler direction, in the same
    ''' field order as CopyDataForReceive. An empty list packs nothing.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        Dim element_size As Integer

        For counter As Integer = 0 To m_listObjMinMaxLevel.Count - 1
            If counter = 0 Then
                ' Taken from the record m_objMinMaxLevel holds on entry, before the loop reassigns
                ' it.
                element_size = Utilities.sizeof(Me.m_objMinMaxLevel) + 1
            End If
            m_objMinMaxLevel = m_listObjMinMaxLevel(counter)
            Utilities.ElementConverterA(conv_buf, m_objMinMaxLevel.min, DalnoMex.DataDirection.Display_Controler, element_size)
            Utilities.ElementConverterA(conv_buf, m_objMinMaxLevel.max, DalnoMex.DataDirection.Display_Controler, element_size)
            Utilities.ElementConverterA(conv_buf, m_objMinMaxLevel.Day, DalnoMex.DataDirection.Display_Controler, element_size)
            Utilities.ElementConverterA(conv_buf, m_objMinMaxLevel.MinAirPerKgCold, DalnoMex.DataDirection.Display_Controler, element_size)

            ' The middle amount is packed for every version above 1 regardless of CurvePoint, so a
            ' value hidden from the grid is still sent back as received.
            If Table_Version > 1 Then

                Utilities.ElementConverterA(conv_buf, DirectCast(m_objMinMaxLevel, MinMaxLevelWeight_Struct_Ver2).MinAirMid, DalnoMex.DataDirection.Display_Controler, element_size)
            End If

            Utilities.ElementConverterA(conv_buf, m_objMinMaxLevel.MinAirPerKgWarm, DalnoMex.DataDirection.Display_Controler, element_size)
        Next

    End Sub

    ''' <summary>
    ''' Sets headers in grid order: day, minimum level, cold air, optional middle, warm air, maximum
    ''' level. The running col_count lets the optional column shift the later ones without fixed
    ''' indices.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean
        Dim col_count As Integer = 0
        dg_display.TheDataGrid.Columns(Utilities.increase(col_count)).HeaderText = Language("PP_Day")
        dg_display.TheDataGrid.Columns(Utilities.increase(col_count)).HeaderText = Language("MinLevel")
        ' The unit suffix is found by appending the numeric weight_unit to the text key.
        dg_display.TheDataGrid.Columns(Utilities.increase(col_count)).HeaderText = Language("MinMaxLevelAirPerCold") & " " & Language("PP_Weight_Unit" & Val(weight_unit))

        ' Same condition as in SetRowsAndColsNum; if the two disagree, the headers and the column
        ' count no longer line up.
        If Table_Version > 1 And Me.m_objProgramSetup.CurvePoint = DalnoMex.CurvePoint.Pre_Mid_Post_Shift Then
            dg_display.TheDataGrid.Columns(Utilities.increase(col_count)).HeaderText = "<-- -->"
        End If

        dg_display.TheDataGrid.Columns(Utilities.increase(col_count)).HeaderText = Language("MinMaxLevelAirPerWarm") & " " & Language("PP_Weight_Unit" & Val(weight_unit))
        dg_display.TheDataGrid.Columns(Utilities.increase(col_count)).HeaderText = Language("MaxLevel")
        ' Indices 2 and 3 are cold air and then either middle or warm air. With the middle column,
        ' index 4 is warm air and also gets the format; without it, index 4 is the maximum level
        ' and stays unformatted.
        dg_display.ColumnFormat(2) = "{0:0.0}"
        dg_display.ColumnFormat(3) = "{0:0.0}"

        If Table_Version > 1 And Me.m_objProgramSetup.CurvePoint = DalnoMex.CurvePoint.Pre_Mid_Post_Shift Then
            dg_display.ColumnFormat(4) = "{0:0.0}"
        End If

        For i As Integer = 0 To Me.m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
        Next

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        ' Five base columns (day, minimum, cold, warm, maximum); the middle column makes six.
        Me.m_intTableTotalColumns = 5
        If Table_Version > 1 And Me.m_objProgramSetup.CurvePoint = DalnoMex.CurvePoint.Pre_Mid_Post_Shift Then
            Me.m_intTableTotalColumns += 1
        End If

        Me.m_intTableTotalRows = NUMBER_OF_TABLE_ROWS
    End Sub


    ''' <summary>
    ''' Copies each record into one grid row, converting air amounts from controller units to
    ''' display units with two decimals. It then refreshes help_array so validation can restore
    ''' these values.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim col_count As Integer = 0
        For row_count As Integer = 0 To m_listObjMinMaxLevel.Count - 1
            col_count = 0

            m_objMinMaxLevel = m_listObjMinMaxLevel.Item(row_count)
            dg_table.AddData(m_objMinMaxLevel.Day, row_count, Utilities.increase(col_count))
            dg_table.AddData(m_objMinMaxLevel.min, row_count, Utilities.increase(col_count))
            dg_table.AddData(AirWeightConvertor(m_objMinMaxLevel.MinAirPerKgCold, DalnoMex.DataDirection.Controler_display, "{0:0.00}"), row_count, Utilities.increase(col_count))

            If Table_Version > 1 And Me.m_objProgramSetup.CurvePoint = DalnoMex.CurvePoint.Pre_Mid_Post_Shift Then
                dg_table.AddData(AirWeightConvertor(DirectCast(m_objMinMaxLevel, MinMaxLevelWeight_Struct_Ver2).MinAirMid, DalnoMex.DataDirection.Controler_display, "{0:0.00}"), row_count, Utilities.increase(col_count))
            End If

            dg_table.AddData(AirWeightConvertor(m_objMinMaxLevel.MinAirPerKgWarm, DalnoMex.DataDirection.Controler_display, "{0:0.00}"), row_count, Utilities.increase(col_count))

            ' No increase call here: col_count already points at the last column, which is index 4
            ' or 5.
            dg_table.AddData(m_objMinMaxLevel.max, row_count, col_count)
        Next

        MyBase.UpdateHelpArray(dg_table)


    End Sub

    ''' <summary>
    ''' Reverse of ConvertDataFromStructureToDataTable, reading fixed column indices. The middle
    ''' column at index 3 shifts warm air to 4 and maximum to 5, and air amounts are converted back
    ''' to controller units.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        For row_count As Integer = 0 To m_listObjMinMaxLevel.Count - 1
            Me.m_listObjMinMaxLevel(row_count).Day = dg_table.Item(row_count, 0, -1)
            Me.m_listObjMinMaxLevel(row_count).min = dg_table.Item(row_count, 1, -1)
            Me.m_listObjMinMaxLevel(row_count).MinAirPerKgCold = AirWeightConvertor(dg_table.Item(row_count, 2, -1), DalnoMex.DataDirection.Display_Controler, "{0:0.00}")

            ' When the middle column is hidden, MinAirMid keeps its received value. The cast
            ' relies on CopyDataForReceive having built Ver2 records for versions above 1.
            If Table_Version > 1 And Me.m_objProgramSetup.CurvePoint = DalnoMex.CurvePoint.Pre_Mid_Post_Shift Then
                DirectCast(Me.m_listObjMinMaxLevel(row_count), MinMaxLevelWeight_Struct_Ver2).MinAirMid = AirWeightConvertor(dg_table.Item(row_count, 3, -1), DalnoMex.DataDirection.Display_Controler, "{0:0.00}")
                Me.m_listObjMinMaxLevel(row_count).MinAirPerKgWarm = AirWeightConvertor(dg_table.Item(row_count, 4, -1), DalnoMex.DataDirection.Display_Controler, "{0:0.00}")
                Me.m_listObjMinMaxLevel(row_count).max = dg_table.Item(row_count, 5, -1)
            Else
                Me.m_listObjMinMaxLevel(row_count).MinAirPerKgWarm = AirWeightConvertor(dg_table.Item(row_count, 3, -1), DalnoMex.DataDirection.Display_Controler, "{0:0.00}")
                Me.m_listObjMinMaxLevel(row_count).max = dg_table.Item(row_count, 4, -1)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Checks one edited cell. Accepted values are copied into help_array; out-of-range values show
    ''' a range message and are restored from help_array. Blank or non-numeric values, and values
    ''' failing Utilities.CheckMinus, are restored without a message.
    ''' </summary>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim max_value As Object = 0
        Dim min_value As Object = 0
        Dim cell_value As Object = dg_table(row_num, col_num, -1)

        Dim count As Integer = 0

        If cell_value.ToString = "" Then
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
            Exit Sub
        End If

        If (Not Utilities.CheckMinus(cell_value)) Or (Not IsNumeric(cell_value)) Then
            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
            Exit Sub
        End If

        Select Case col_num
            Case 0
                ' Example: memory version 21 allows days 0 to 999, while version 22 allows -7 to
                ' 999.
                Select Case Me.MemoryVersion
                    Case 1 To 21
                        min_value = 0
                    Case Else
                        min_value = -7

                End Select
                max_value = 999

                If Utilities.CheckMinMaxValue(cell_value, min_value, max_value) = True Then
                    help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
                    ' A day of 0 zeroes every other column of the row, in both the grid and
                    ' help_array.
                    If Val(dg_table(row_num, col_num, -1)) = 0 Then

                        For count = 1 To Me.m_intTableTotalColumns - 1
                            dg_table(row_num, count, -1) = 0
                            help_array(row_num, count) = 0
                        Next
                        Exit Sub

                    Else
                        ' A nonzero day on any row but the first copies all other columns from the
                        ' row above, overwriting what the row held. On the first row only the day
                        ' itself is accepted.
                        If row_num > 0 Then
                            For count = 1 To Me.m_intTableTotalColumns - 1
                                dg_table(row_num, count, -1) = dg_table(row_num - 1, count, -1)
                                help_array(row_num, count) = dg_table(row_num, count, -1)
                            Next
                            Exit Sub
                        End If
                    End If
                Else
                    Utilities.ShowMinMaxMsg(Language("PB_Message5"), min_value, max_value)
                    dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                    Exit Sub
                End If


            Case 1

                ' Minimum level runs from 1 to MAX_LEVEL.
                min_value = 1
                max_value = MAX_LEVEL

                If Utilities.CheckMinMaxValue(cell_value, min_value, max_value) = True Then

                    ' The maximum level is in the last column whatever the layout. Example:
                    ' entering 12 while the maximum is 10 raises the maximum to 12.
                    If Val(cell_value) > Val(dg_table(row_num, Me.m_intTableTotalColumns - 1, -1)) Then
                        dg_table(row_num, Me.m_intTableTotalColumns - 1, -1) = dg_table(row_num, col_num, -1)
                        help_array(row_num, Me.m_intTableTotalColumns - 1) = dg_table(row_num, col_num, -1)
                        help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
                        Exit Sub
                    Else

                        help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
                        Exit Sub

                    End If
                Else
                    Utilities.ShowMinMaxMsg(Language("PB_Message5"), min_value, max_value)
                    dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                    Exit Sub
                End If

            Case 2
                ' The limits 0.4 and 99.9 are in controller units and are converted to display
                ' units, so the allowed range follows weight_unit.
                min_value = AirWeightConvertor(0.4, DalnoMex.DataDirection.Controler_display, "{0:0.0}")
                max_value = AirWeightConvertor(99.9, DalnoMex.DataDirection.Controler_display, "{0:0.0}")
                If Utilities.CheckMinMaxValue(cell_value, min_value, max_value) = True Then
                    ' When the cold amount exceeds the next column (middle or warm air), only that
                    ' column is raised to match; columns further right are not checked.
                    If cell_value > Val(dg_table(row_num, col_num + 1, -1)) Then
                        dg_table(row_num, col_num + 1, -1) = cell_value
                        help_array(row_num, col_num + 1) = cell_value
                    End If
                    help_array(row_num, col_num) = cell_value
                    Exit Sub
                Else
                    Utilities.ShowMinMaxMsg(Language("PB_Message5"), min_value, max_value)
                    dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                    Exit Sub
                End If

            Case Else
                ' Middle layout: every branch exits, so the plain-layout Select below is reached
                ' only when the middle column is hidden.
                If Table_Version > 1 And Me.m_objProgramSetup.CurvePoint = DalnoMex.CurvePoint.Pre_Mid_Post_Shift Then
                    Select Case col_num
                        Case 3
                            ' Middle air must lie between the cold amount on its left and the warm
                            ' amount on its right, read from the grid as currently displayed.
                            min_value = dg_table(row_num, col_num - 1, -1)
                            max_value = dg_table(row_num, col_num + 1, -1)
                            If Utilities.CheckMinMaxValue(cell_value, min_value, max_value) = True Then
                                help_array(row_num, col_num) = cell_value
                                Exit Sub
                            Else
                                Utilities.ShowMinMaxMsg(Language("PB_Message5"), min_value, max_value)
                                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                                Exit Sub
                            End If


                        Case 4
                            ' Warm air must be at least the middle amount and at most 99.9
                            ' converted to display units.
                            min_value = dg_table(row_num, col_num - 1, -1)
                            max_value = AirWeightConvertor(99.9, DalnoMex.DataDirection.Controler_display, "{0:0.0}")
                            If Utilities.CheckMinMaxValue(cell_value, min_value, max_value) = True Then
                                help_array(row_num, col_num) = cell_value
                                Exit Sub
                            Else
                                Utilities.ShowMinMaxMsg(Language("PB_Message5"), min_value, max_value)
                                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                                Exit Sub
                            End If

                        Case 5
                            ' Maximum level runs from the row's minimum level up to MAX_LEVEL.
                            min_value = dg_table(row_num, 1, -1)
                            max_value = MAX_LEVEL
                            If Utilities.CheckMinMaxValue(cell_value, min_value, max_value) = True Then
                                If cell_value < Val(dg_table(row_num, 1, -1)) Then
                                    dg_table(row_num, col_num, -1) = dg_table(row_num, 1, -1)
                                    help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
                                    Exit Sub
                                Else
                                    help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
                                    Exit Sub
                                End If
                            Else
                                Utilities.ShowMinMaxMsg(Language("PB_Message5"), min_value, max_value)
                                dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                                Exit Sub
                            End If

                    End Select
                End If

                Select Case col_num
                    ' Plain layout: column 3 is warm air, bounded below by the cold amount and
                    ' above by 99.9 converted to display units.
                    Case 3

                        min_value = dg_table(row_num, col_num - 1, -1)
                        max_value = AirWeightConvertor(99.9, DalnoMex.DataDirection.Controler_display, "{0:0.0}")
                        If Utilities.CheckMinMaxValue(cell_value, min_value, max_value) = True Then
                            help_array(row_num, col_num) = cell_value
                            Exit Sub
                        Else
                            Utilities.ShowMinMaxMsg(Language("PB_Message5"), min_value, max_value)
                            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                            Exit Sub
                        End If

                    ' Plain layout: column 4 is the maximum level, bounded by the row's minimum
                    ' and MAX_LEVEL.
                    Case 4

                        min_value = dg_table(row_num, 1, -1)
                        max_value = MAX_LEVEL
                        If Utilities.CheckMinMaxValue(cell_value, min_value, max_value) = True Then
                            If cell_value < Val(dg_table(row_num, 1, -1)) Then
                                dg_table(row_num, col_num, -1) = dg_table(row_num, 1, -1)
                                help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
                                Exit Sub
                            Else
                                help_array(row_num, col_num) = dg_table(row_num, col_num, -1)
                                Exit Sub
                            End If
                        Else
                            Utilities.ShowMinMaxMsg(Language("PB_Message5"), min_value, max_value)
                            dg_table(row_num, col_num, -1) = help_array(row_num, col_num)
                            Exit Sub
                        End If

                End Select


        End Select

    End Sub


    ''' <summary>
    ''' Looks for a set-point control near the grid. It first tries btnSet on ToolStrip1 in the
    ''' grid's grandparent, then a cmdSetPoint Button in the grid's parent. An exception from a
    ''' missing control or a failed cast leaves set_button as Nothing.
    ''' </summary>
    Private Sub SetTheSetPointButton(ByVal dg_display As DalnoMex.datagridDisplay)
        Try
            Me.set_button = CType(dg_display.TheDataGrid.Parent.Parent.Controls.Item("ToolStrip1"), ToolStrip).Items("btnSet")
        Catch ex As Exception
            Me.set_button = Nothing
        End Try
        If set_button Is Nothing Then
            Try
                Me.set_button = CType(dg_display.TheDataGrid.Parent.Controls.Item("cmdSetPoint"), Button)
            Catch ex As Exception
                Me.set_button = Nothing
            End Try
        End If
    End Sub
End Class
