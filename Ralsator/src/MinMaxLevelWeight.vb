''' <summary>
''' Keeps ten rows, each keyed by a day number and holding minimum and maximum levels and cold and
''' warm minimum air-per-weight values. It moves them between conv_buf, a five-column grid and back.
''' Air values pass through AirWeightConvertor toward the screen when the grid is filled and back
''' when it is read, so stored and displayed numbers can differ by weight unit. ValueValidation
''' checks one edited cell against its column's range and restores rejected entries from help_array.
''' It also keeps the row consistent: a zero day clears the row, a new day copies the row above, and
''' min and max levels stay in order.
''' </summary>
Public Class MinMaxLevelWeight
    Inherits cPlatinumTable

    Private Const ARRAY_SIZE As Short = 10
    ''' <summary>
    ''' Holds exactly ten elements (0 to 9), matching the fixed loops and the ten grid rows.
    ''' </summary>
    Dim m_listObjMinMaxLevel(ARRAY_SIZE - 1) As MinMaxLevelWeight_Struct
    Private set_button As Object
    Private my_dt As DalnoMex.datagridTable

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 154   'tcpip.msgbTableCommand.CMD_SP_SOFT_TYPE_LEVEL
        Me._ShowColumnsHeader = True
        enable_send_to = True    'Do no remove can cause problems
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Runs after the base initialization, so in this level-control mode this caption replaces
        ' whatever caption that left.
        If Me.m_enumLevelControl = 2 Then
            Me.m_strTableCaption = Language.Item("Sys_Param_Soft_Level_Header")
        End If
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' The same offset_size variable goes to every call, starting at the element size plus one.
        Dim offset_size As Integer = Utilities.sizeof(Me.m_listObjMinMaxLevel(0)) + 1
        Dim ind As Integer = 0

        ' For each record the buffer order is min, max, Day, cold air, warm air. Both directions
        ' use this order, so changing it would misread every record.
        For ind = 0 To 9
            Utilities.ElementConverterA(Me.conv_buf, Me.m_listObjMinMaxLevel(ind).min, data_direction, offset_size)
            Utilities.ElementConverterA(Me.conv_buf, Me.m_listObjMinMaxLevel(ind).max, data_direction, offset_size)

            Utilities.ElementConverterA(Me.conv_buf, Me.m_listObjMinMaxLevel(ind).Day, data_direction, offset_size)
            Utilities.ElementConverterA(Me.conv_buf, Me.m_listObjMinMaxLevel(ind).MinAirPerKgCold, data_direction, offset_size)
            Utilities.ElementConverterA(Me.conv_buf, Me.m_listObjMinMaxLevel(ind).MinAirPerKgWarm, data_direction, offset_size)

        Next
    End Sub

    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_Day")
        dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("MinLevel")
        ' The header adds the weight-unit text chosen by the numeric value of weight_unit, because
        ' the values in these columns are converted to that unit.
        dg_display.TheDataGrid.Columns(2).HeaderText = Language.Item("MinMaxLevelAirPerCold") & " " & Language.Item("PP_Weight_Unit" & Val(Me.weight_unit))
        dg_display.TheDataGrid.Columns(3).HeaderText = Language.Item("MinMaxLevelAirPerWarm") & " " & Language.Item("PP_Weight_Unit" & Val(Me.weight_unit))
        dg_display.TheDataGrid.Columns(4).HeaderText = Language.Item("MaxLevel")

        ' The air columns display one decimal, although conversion to the grid rounds with two.
        dg_display.ColumnFormat(2) = "{0:0.0}"
        dg_display.ColumnFormat(3) = "{0:0.0}"

        Dim i As Integer
        For i = 0 To m_intTableTotalColumns - 1
            dg_display.ColumnAlignment(i) = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        Next
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        m_intTableTotalRows = 10

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)
        Dim i As Integer

        For i = 0 To 9
            ' The grid column order (Day, min, cold, warm, max) differs from the buffer order used
            ' in CopyData.
            dg_table.AddData(Me.m_listObjMinMaxLevel(i).Day, i, 0)
            dg_table.AddData(Me.m_listObjMinMaxLevel(i).min, i, 1)
            dg_table.AddData(AirWeightConvertor(Me.m_listObjMinMaxLevel(i).MinAirPerKgCold, DalnoMex.DataDirection.to_screen, "{0:0.00}"), i, 2)
            dg_table.AddData(AirWeightConvertor(Me.m_listObjMinMaxLevel(i).MinAirPerKgWarm, DalnoMex.DataDirection.to_screen, "{0:0.00}"), i, 3)
            dg_table.AddData(Me.m_listObjMinMaxLevel(i).max, i, 4)

        Next
        ' Stores the values just shown in help_array; ValueValidation restores rejected cells from
        ' it.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Integer

        For i = 0 To 9
            Me.m_listObjMinMaxLevel(i).Day = dg_table.Item(i, 0)
            Me.m_listObjMinMaxLevel(i).min = dg_table.Item(i, 1)

            ' Converts the displayed air values back from the screen unit before storing them.
            Me.m_listObjMinMaxLevel(i).MinAirPerKgCold = AirWeightConvertor(dg_table.Item(i, 2), DalnoMex.DataDirection.from_screen, "{0:0.00}")
            Me.m_listObjMinMaxLevel(i).MinAirPerKgWarm = AirWeightConvertor(dg_table.Item(i, 3), DalnoMex.DataDirection.from_screen, "{0:0.00}")

            Me.m_listObjMinMaxLevel(i).max = dg_table.Item(i, 4)

        Next
    End Sub

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        Dim min, max As Object, j As Integer
        Dim val As Object
        min = 0 : max = 0
        val = dg_table.Item(row_num, col_num)
        j = 0
        ' An empty, negative or non-numeric entry is replaced by the last accepted value from
        ' help_array, without a message.
        If val.ToString = "" Then
            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)

        ElseIf Not Utilities.CheckMinus(val) Or Not IsNumeric(val) Then

            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)

        Else
            Select Case col_num

                Case 0
                    min = 0
                    max = 999

                    If Utilities.CheckMinMaxValue(val, min, max) Then
                        ' Day 0 sets every other cell in the row, and its help_array entry, to 0.
                        If Val(dg_table.Item(row_num, col_num)) = 0 Then
                            For j = 1 To Me.m_intTableTotalColumns - 1
                                dg_table.Item(row_num, j) = 0
                                Me.help_array(row_num, j) = 0
                            Next
                        Else
                            ' A nonzero day on any row except the first copies the row above into
                            ' columns 1 to 4 as the new accepted values.
                            If row_num > 0 Then
                                For j = 1 To Me.m_intTableTotalColumns - 1
                                    dg_table.Item(row_num, j) = dg_table.Item(row_num - 1, j)
                                    Me.help_array(row_num, j) = dg_table.Item(row_num, j)
                                Next
                            End If
                        End If
                    Else
                        Utilities.ShowMinMaxMsg(Language.Item("PB_Message5"), min, max)
                        dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                    End If

                Case 1
                    min = 1
                    max = 30
                    If Utilities.CheckMinMaxValue(val, min, max) Then
                        ' Raising min above max also raises max. For example, min 12 with max 10
                        ' sets max to 12 in both the grid and help_array.
                        If Val(val) > Val(dg_table.Item(row_num, 4)) Then
                            dg_table.Item(row_num, 4) = dg_table.Item(row_num, col_num)
                            help_array(row_num, 4) = dg_table.Item(row_num, col_num)
                            help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
                        Else
                            help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
                        End If
                    Else
                        Utilities.ShowMinMaxMsg(Language.Item("PB_Message5"), min, max)
                        dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                    End If
                Case 2, 3
                    ' The limits 0.4 and 99.9 are converted into the displayed weight unit, so the
                    ' check matches what the user sees.
                    min = AirWeightConvertor(0.4, DalnoMex.DataDirection.to_screen, "{0:0.0}")
                    max = AirWeightConvertor(99.9, DalnoMex.DataDirection.to_screen, "{0:0.0}")

                    If Not Utilities.CheckMinMaxValue(val, min, max) Then
                        Utilities.ShowMinMaxMsg(Language.Item("PB_Message5"), min, max)
                        dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                    Else
                        help_array(row_num, col_num) = val
                    End If
                Case 4
                    ' The lower limit is this row's minimum level. A max below that limit, or
                    ' above 30, is refused with a message and the old value is restored.
                    min = dg_table.Item(row_num, 1)
                    max = 30
                    If Utilities.CheckMinMaxValue(val, min, max) Then
                        If val < Val(dg_table.Item(row_num, 1)) Then
                            dg_table.Item(row_num, col_num) = dg_table.Item(row_num, 1)
                            help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
                        Else
                            help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
                        End If
                    Else
                        Utilities.ShowMinMaxMsg(Language.Item("PB_Message5"), min, max)
                        dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                    End If

            End Select
        End If

    End Sub
    ''' <summary>
    ''' Searches the same two places as the version in MinMaxLevelByTime: "btnSet" in "ToolStrip1"
    ''' first, then the "cmdSetPoint" button, leaving Nothing if both fail.
    ''' </summary>
    Private Sub SetTheSetPointButton(ByVal dg_display As DalnoMex.datagridDisplay)
        Try
            set_button = CType(dg_display.TheDataGrid.Parent.Parent.Controls("ToolStrip1"), ToolStrip).Items("btnSet")
        Catch ex As Exception
            set_button = Nothing
        End Try

        If set_button Is Nothing Then
            Try
                set_button = CType(dg_display.TheDataGrid.Parent.Controls("cmdSetPoint"), Button)
            Catch ex As Exception
                set_button = Nothing
            End Try
        End If
    End Sub
End Class
