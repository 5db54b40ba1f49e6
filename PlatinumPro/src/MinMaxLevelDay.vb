Imports System.Windows.Forms
Imports ZalviNo
Imports DalnoMex

''' <summary>
''' Implements the settings of minimum and maximum level for each day
''' </summary>
Public Class MinMaxLevelDay
    Inherits cPlatinumProTable
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Name:			MinMaxLevelDay
    ' Inputs:		None
    ' Outputs:		New instance
    ' Function:		Constructor
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub New()
        MyBase.New()
        MyBase.m_intTableCommandID = 31
        MyBase._ShowColumnsHeader = True
        MyBase.enable_send_to = True
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Name:			InitializeTable
    ' Inputs:		TablePreferncesSet, RelatedObjects
    ' Outputs:		None
    ' Function:		General table preferences initialization
    '               populates table data size, total rows and coumns,
    '               version dependency, etc...
    ' Parameters:-
    '      i/p:     TablePreferncesSet
    ' Remarks:      called once upon creation
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, _
                                 Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        If MyBase.m_intMemoryVersion >= 16 Then
            ' ARRAY_SIZE is initialised to 11 before min_max_level is declared, so the array
            ' starts with 11 slots. Later memory versions need 31, and the ReDim discards any
            ' earlier contents.
            ARRAY_SIZE = 31
            ReDim min_max_level(ARRAY_SIZE - 1)
        End If
        ' ValueValidation and LoadChart use this as the upper level bound and the chart's Y axis
        ' limit, so it must be set before either of them runs.
        MAX_LEVEL = 30
        MyBase.m_strTableName = Language("Sys_Param_Soft_Level_Header")
        Select Case MyBase.m_objProgramSetup.LevelControl
            Case DalnoMex.LevelControl.CurveRatio
                ' CurveRatio appends to the existing caption, WeightDemandUnit replaces it, and
                ' Soft prefixes it.
                MyBase.m_strTableCaption &= " " & Language("PP_WithCurve")
            Case DalnoMex.LevelControl.WeightDemandUnit
                MyBase.m_strTableCaption = Language("MinMaxLevelByWeightCaption")
            Case DalnoMex.LevelControl.Soft
                MyBase.m_strTableCaption = Language("PP_Soft") & " " & MyBase.m_strTableCaption
        End Select
    End Sub

    ' Variable to hold the level size
    Private ARRAY_SIZE As Short = 11

    'Variable to hold an array on levels structure
    Private min_max_level(ARRAY_SIZE - 1) As MinMaxLevelDay_Struct

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Name:			CopyData
    ' Inputs:		DataDirection [DataDirection.TO_BUFFER=0 or DataDirection.FROM_BUFFER=1]
    ' Outputs:		None
    ' Function:		Copies data from the array to the buffer and vice versa according to the inputs 
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim j, i As Integer
        Dim k As Integer
        Dim t_size As Integer
        j = 0
        i = 1
        t_size = MyBase.m_intTotalTableDataSize
        Dim element_size As Integer
        ' Len of a structure gives its storage size. The loop below steps through the buffer by
        ' this size.
        element_size = Len(min_max_level(1))
        ' One record per step, and buffer position i is 1-based. For example, a 155-byte table
        ' with a 5-byte element gives k = 1, 6, ..., 151, which is 31 records in array slots 0 to
        ' 30. The total size must not need more records than the array holds.
        For k = 1 To t_size Step element_size
            ' The five fields are converted in this order in both directions, so the order must
            ' match the record layout in the buffer.
            Utilities.ElementConverterA(conv_buf, min_max_level(j).Day, data_direction, i)
            Utilities.ElementConverterA(conv_buf, min_max_level(j).cold_min, data_direction, i)
            Utilities.ElementConverterA(conv_buf, min_max_level(j).min, data_direction, i)
            Utilities.ElementConverterA(conv_buf, min_max_level(j).max, data_direction, i)
            Utilities.ElementConverterA(conv_buf, min_max_level(j).dummy, data_direction, i)
            j += 1
        Next
    End Sub

    'Set Point button object
    Private set_button

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Name:			PrepareGridForDisplay
    ' Inputs:		dg_display - reference to the data grid display class
    ' Outputs:		True if successfully loaded
    ' Function:		defines the tables colums and their properties like: format, column aligment, columns header etc...
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer
        'make sure the Set Point button exists in case the table being displayed on a ToolStrip
        SetTheSetPointButton(dg_display)
        ' Only None, CurveRatio and Soft can be displayed. Any other mode returns False, and the
        ' Set Point button is enabled only in Soft mode.
        If MyBase.m_objProgramSetup.LevelControl = DalnoMex.LevelControl.None Or MyBase.m_objProgramSetup.LevelControl = DalnoMex.LevelControl.CurveRatio Then
            dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Day").ToString
            dg_display.TheDataGrid.Columns(1).HeaderText = Language("MinLevel").ToString
            dg_display.TheDataGrid.Columns(2).HeaderText = Language("MaxLevel").ToString
            dg_display.ColumnFormat(0) = "{0:0}"
            For i = 0 To MyBase.m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next
            If set_button IsNot Nothing Then set_button.Enabled = False
            Return True
        ElseIf MyBase.m_objProgramSetup.LevelControl = DalnoMex.LevelControl.Soft Then
            dg_display.TheDataGrid.Columns(0).HeaderText = Language("PP_Day").ToString
            dg_display.TheDataGrid.Columns(1).HeaderText = Language("MinSoft").ToString
            dg_display.TheDataGrid.Columns(2).HeaderText = Language("MinLevel").ToString
            dg_display.TheDataGrid.Columns(3).HeaderText = Language("MaxLevel").ToString
            dg_display.ColumnFormat(0) = "{0:0}"
            For i = 0 To MyBase.m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next
            If set_button IsNot Nothing Then set_button.Enabled = True
            Return True
        Else
            Return False
        End If
    End Function


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Name:			SetRowsAndColsNum
    ' Inputs:		None
    ' Outputs:		None
    ' Function:		sets the total number of table columns and rows
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Sub SetRowsAndColsNum()
        ' Modes other than these leave the row and column counts unchanged.
        If MyBase.m_objProgramSetup.LevelControl = DalnoMex.LevelControl.None Or MyBase.m_objProgramSetup.LevelControl = DalnoMex.LevelControl.CurveRatio Then
            MyBase.m_intTableTotalColumns = 3
            ' Array slot 0 is never shown in the grid, so the grid has one row fewer than the
            ' array.
            MyBase.m_intTableTotalRows = ARRAY_SIZE - 1
        End If
        If MyBase.m_objProgramSetup.LevelControl = DalnoMex.LevelControl.Soft Then
            MyBase.m_intTableTotalColumns = 4
            MyBase.m_intTableTotalRows = ARRAY_SIZE - 1
        End If
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Name:			ConvertDataFromStructureToDataTable
    ' Inputs:		reference to data table class
    ' Outputs:		None
    ' Function:		converts the data from it's structure into table's data table, column by column
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Dim i As Integer
        If MyBase.m_objProgramSetup.LevelControl = DalnoMex.LevelControl.None Or MyBase.m_objProgramSetup.LevelControl = DalnoMex.LevelControl.CurveRatio Then
            ' Grid row r holds array slot r + 1. Slot 0 is only read and written by CopyData.
            For i = 1 To MyBase.m_intTableTotalRows
                dg_table.AddData(min_max_level(i).Day, i - 1, 0)
                dg_table.AddData(min_max_level(i).min, i - 1, 1)
                dg_table.AddData(min_max_level(i).max, i - 1, 2)
            Next
        ElseIf MyBase.m_objProgramSetup.LevelControl = DalnoMex.LevelControl.Soft Then
            For i = 1 To MyBase.m_intTableTotalRows
                dg_table.AddData(min_max_level(i).Day, i - 1, 0)
                dg_table.AddData(min_max_level(i).cold_min, i - 1, 1)
                dg_table.AddData(min_max_level(i).min, i - 1, 2)
                dg_table.AddData(min_max_level(i).max, i - 1, 3)
            Next
        End If
        ' Takes a snapshot of the loaded values. ValueValidation restores a cell from it whenever
        ' input is rejected.
        MyBase.UpdateHelpArray(dg_table)
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Name:			UpdateStruct
    ' Inputs:		reference to dg_table and dg_display
    ' Outputs:		AbortTransmit - will be set to true if a message is shown asking a question abort transmittion (optional)
    ' Function:		converts the data from datagrid to the data struct column by column
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Integer
        If MyBase.m_objProgramSetup.LevelControl = DalnoMex.LevelControl.None Or MyBase.m_objProgramSetup.LevelControl = DalnoMex.LevelControl.CurveRatio Then
            For i = 1 To MyBase.m_intTableTotalRows
                min_max_level(i).Day = dg_table(i - 1, 0)
                min_max_level(i).min = dg_table(i - 1, 1)
                min_max_level(i).max = dg_table(i - 1, 2)
                ' Cold_min cannot be edited in this mode, but it is kept no greater than min. For
                ' example, min 5 with cold_min 8 stores cold_min 5.
                If min_max_level(i).min < min_max_level(i).cold_min Then min_max_level(i).cold_min = min_max_level(i).min
                ' Dummy is always zeroed before the record is written back to the buffer.
                min_max_level(i).dummy = 0
            Next
        ElseIf MyBase.m_objProgramSetup.LevelControl = DalnoMex.LevelControl.Soft Then
            For i = 1 To MyBase.m_intTableTotalRows
                min_max_level(i).Day = dg_table(i - 1, 0)
                min_max_level(i).cold_min = dg_table(i - 1, 1)
                min_max_level(i).min = dg_table(i - 1, 2)
                min_max_level(i).max = dg_table(i - 1, 3)
                min_max_level(i).dummy = 0
            Next

        End If
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Name:			ValueValidation
    ' Inputs:		row_num, col_num, dg_table
    ' Outputs:		None
    ' Function:		performs the table cell value validation
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min, max As Object
        min = 0
        max = 0
        Dim holdValue As Object
        Dim r As Integer
        Dim c As Integer
        holdValue = dg_table(row_num, col_num)

        ' An empty or non-numeric entry silently restores the last accepted value, and no message
        ' is shown.
        If holdValue.ToString = "" Then  'am i leaving a cell empty ?
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        If Not Utilities.CheckMinus(holdValue) Or Not IsNumeric(holdValue) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Exit Sub
        End If

        If MyBase.m_objProgramSetup.LevelControl = DalnoMex.LevelControl.None Or MyBase.m_objProgramSetup.LevelControl = DalnoMex.LevelControl.CurveRatio Then
            'Day column
            Select Case col_num
                ' Day range is 0 to 999 for memory versions 1 to 21, and -7 to 999 for all others.
                Case 0 : min = If(MemoryVersion >= 1 AndAlso MemoryVersion <= 21, 0, -7) : max = 999
                    If Utilities.CheckMinMaxValue(holdValue, min, max) Then
                        'SYS-664 - in version 23 color data row can be deleted - same was added as in others tables in PT
                        '          zero day with no data cause code to crash on array index out of bounds exeption
                        'SYS-1127 - zero day row can't be deleted
                        If Val(dg_table(row_num, col_num)) = 0 Then ' In all Versions
                            For r = 1 To 2
                                dg_table(row_num, r) = 0
                                help_array(row_num, r) = 0
                            Next r
                        ElseIf row_num = 0 Then
                            ' Row 0 has no earlier row to copy from. It gets level 1 only when its
                            ' stored day was 0, that is, when the row is just being activated.
                            If help_array(row_num, col_num) = 0 Then
                                For r = 1 To 2
                                    dg_table(row_num, r) = 1
                                    help_array(row_num, r) = 1
                                Next r
                            Else
                                'all ok - go on
                            End If
                        Else
                            ' Walks back to the nearest earlier row whose first level is above 0.
                            ' If none is found the loop ends with c = 0, so row 0 is tested next.
                            ' For row 1 the loop never runs and c is also 0.
                            For c = row_num - 1 To 1 Step -1
                                If Val(dg_table(c, 1)) > 0 Then
                                    Exit For
                                End If
                            Next c
                            If Val(dg_table(c, 1)) = 0 Then
                                For r = 1 To 2
                                    dg_table(row_num, r) = 1
                                    help_array(row_num, r) = 1
                                Next r
                            Else
                                If Val(dg_table(row_num, col_num)) <> help_array(row_num, col_num) Then
                                    For r = 1 To 2
                                        ' Carries the previous active row's levels forward, but
                                        ' only when the day value differs from the stored one.
                                        dg_table(row_num, r) = dg_table(c, r)
                                        help_array(row_num, r) = dg_table(c, r)
                                    Next r
                                End If
                            End If
                        End If
                        help_array(row_num, col_num) = dg_table(row_num, col_num)
                    Else
                        Utilities.ShowMinMaxMsg(Language("PB_Message5"), min, max)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    End If
                    Exit Sub

                ' If the new minimum exceeds the maximum, the maximum is raised to the same value.
                Case 1 : min = 1 : max = MAX_LEVEL
                    If Utilities.CheckMinMaxValue(holdValue, min, max) Then
                        If Val(holdValue) > Val(dg_table(row_num, 2)) Then
                            dg_table(row_num, 2) = dg_table(row_num, col_num)
                            help_array(row_num, 2) = dg_table(row_num, col_num)
                            help_array(row_num, col_num) = dg_table(row_num, col_num)
                        Else
                            help_array(row_num, col_num) = dg_table(row_num, col_num)
                        End If
                    Else
                        Utilities.ShowMinMaxMsg(Language("PB_Message5"), min, max)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    End If
                    Exit Sub

                ' The lower bound is the row's current minimum, so the maximum can never be
                ' entered below it.
                Case 2 : min = dg_table(row_num, col_num - 1) : max = MAX_LEVEL
                    If Utilities.CheckMinMaxValue(holdValue, min, max) Then
                        If holdValue < Val(dg_table(row_num, 1)) Then
                            dg_table(row_num, col_num) = dg_table(row_num, 1)
                            help_array(row_num, col_num) = dg_table(row_num, col_num)
                        Else
                            help_array(row_num, col_num) = dg_table(row_num, col_num)
                        End If
                    Else
                        Utilities.ShowMinMaxMsg(Language("PB_Message5"), min, max)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    End If
                    Exit Sub
            End Select
        ElseIf MyBase.m_objProgramSetup.LevelControl = DalnoMex.LevelControl.Soft Then
            'Day column
            Select Case col_num
                Case 0 : min = If(MemoryVersion >= 1 AndAlso MemoryVersion <= 21, 0, -7) : max = 999
                    If Utilities.CheckMinMaxValue(holdValue, min, max) Then
                        'SYS-664 - in version 23 color data row can be deleted - same was added as in others tables in PT
                        '          zero day with no data cause code to crash on array index out of bounds exeption
                        'SYS-1127 - zero day row can't be deleted
                        If Val(dg_table(row_num, col_num)) = 0 Then ' In all Versions
                            For r = 1 To 3
                                dg_table(row_num, r) = 0
                                help_array(row_num, r) = 0
                            Next r
                        ElseIf row_num = 0 Then
                            If help_array(row_num, col_num) = 0 Then
                                For r = 1 To 3
                                    dg_table(row_num, r) = 1
                                    help_array(row_num, r) = 1
                                Next r
                            Else
                                'all ok - go on
                            End If
                        Else
                            ' Walks back to the nearest earlier row whose soft minimum is above 0.
                            ' If none is found the loop ends with c = 0, so row 0 is tested next.
                            For c = row_num - 1 To 1 Step -1
                                If Val(dg_table(c, 1)) > 0 Then
                                    Exit For
                                End If
                            Next c
                            If Val(dg_table(c, 1)) = 0 Then
                                For r = 1 To 3
                                    dg_table(row_num, r) = 1
                                    help_array(row_num, r) = 1
                                Next r
                            Else
                                If Val(dg_table(row_num, 1)) = 0 Then
                                    For r = 1 To 3
                                        ' Carries the previous active row's levels forward only
                                        ' when this row's soft minimum is still 0, so levels
                                        ' already entered are kept.
                                        dg_table(row_num, r) = dg_table(c, r)
                                        help_array(row_num, r) = dg_table(c, r)
                                    Next r
                                Else
                                    'all ok - go on
                                End If
                            End If
                        End If
                        help_array(row_num, col_num) = dg_table(row_num, col_num)
                    Else
                        Utilities.ShowMinMaxMsg(Language("PB_Message5"), min, max)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    End If
                    Exit Sub
                ' A soft minimum pushes min and max up when they are lower. For example, soft 12
                ' with min 10 and max 11 becomes 12, 12, 12.
                Case 1 : min = 1 : max = MAX_LEVEL
                    If Utilities.CheckMinMaxValue(holdValue, min, max) Then
                        help_array(row_num, col_num) = dg_table(row_num, col_num)
                        If Val(holdValue) > Val(dg_table(row_num, 2)) Then
                            dg_table(row_num, 2) = dg_table(row_num, col_num)
                            help_array(row_num, 2) = dg_table(row_num, col_num)
                        End If
                        If Val(holdValue) > Val(dg_table(row_num, 3)) Then
                            dg_table(row_num, 3) = dg_table(row_num, col_num)
                            help_array(row_num, 3) = dg_table(row_num, col_num)
                        End If
                    Else
                        Utilities.ShowMinMaxMsg(Language("PB_Message5"), min, max)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    End If
                    Exit Sub
                ' The lower bound is the soft minimum, and a new min above max raises max to
                ' match.
                Case 2 : min = dg_table(row_num, col_num - 1) : max = MAX_LEVEL
                    If Utilities.CheckMinMaxValue(holdValue, min, max) Then
                        If holdValue > Val(dg_table(row_num, 3)) Then
                            dg_table(row_num, 3) = holdValue
                            help_array(row_num, 3) = holdValue
                        End If
                        help_array(row_num, col_num) = dg_table(row_num, col_num)
                    Else
                        Utilities.ShowMinMaxMsg(Language("PB_Message5"), min, max)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    End If
                    Exit Sub
                ' The lower bound is the row's min, which keeps soft minimum <= min <= max in each
                ' row.
                Case 3 : min = dg_table(row_num, col_num - 1) : max = MAX_LEVEL
                    If Utilities.CheckMinMaxValue(holdValue, min, max) Then
                        If holdValue < Val(dg_table(row_num, 2)) Then
                            dg_table(row_num, col_num) = dg_table(row_num, 2)
                            help_array(row_num, col_num) = dg_table(row_num, col_num)
                        Else
                            help_array(row_num, col_num) = dg_table(row_num, col_num)
                        End If
                    Else
                        Utilities.ShowMinMaxMsg(Language("PB_Message5"), min, max)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    End If
                    Exit Sub
            End Select
        End If
        ' Reached only when the mode or column is not handled above. Min and max are still 0 here.
        If Not Utilities.CheckMinMaxValue(holdValue, min, max) Then
            Utilities.ShowMinMaxMsg(Language("PB_Message5"), min, max)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
        Else
            help_array(row_num, col_num) = holdValue
        End If
    End Sub

    'Variable to keep the maximum allowed level
    Private MAX_LEVEL As Byte

    Private _LevelControl As DalnoMex.LevelControl
    ''' <summary>
    ''' The methods in this class read m_objProgramSetup.LevelControl, not this property.
    ''' </summary>
    Public Property LevelControl() As DalnoMex.LevelControl
        Get
            Return Me._LevelControl
        End Get
        Set(value As DalnoMex.LevelControl)
            Me._LevelControl = value
        End Set
    End Property
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Name:			LoadChart
    ' Inputs:		dg_table - reference to a data table class with table date
    '               file_path = chart data file path
    '               form_title = required chart form title
    ' Outputs:		True if Chart Object was created successfully
    ' Function:		Fills the chart instance with tables data
    '               Creates the chart form and draws the chart
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        Dim i As Integer
        Dim dt_temp_chart As New DataTable
        Dim first_day As Integer = 0

        m_objChart = Nothing

        ' The chart works on a copy. Grid values change only through ChangeChartValues, which also
        ' validates them.
        dt_temp_chart = dg_table.GetDataTable.Copy

        ' Counts the rows before the first day of 0, which ends the curve. For example, days 1, 7,
        ' 14, 0 give 3. If no day is 0, the count is the full row count.
        For i = 0 To dt_temp_chart.Rows.Count - 1
            If dt_temp_chart.Rows(i).Item(0) = 0 Then
                Exit For
            End If
            first_day += 1
        Next

        MyBase.m_objChart = New Chart(dt_temp_chart, form_title, first_day, file_path, MyBase.TableCaption, table_index.MinMaxLevelDay, 0)
        MyBase.m_objChart.Language = LangCollection
        MyBase.m_objChart.AllowUpdateChart = True
        MyBase.m_objChart.MaxYAxis = MAX_LEVEL
        MyBase.m_objChart.InitializeChart()
        'SYS-292
        For i = 0 To MyBase.m_objChart.NumberOfSeries - 1
            ' Whole-number format. ChangeChartValues compares grid text with this formatting, so
            ' it also sets how chart values are rounded.
            MyBase.m_objChart.SeriesFormat(i) = "0"
        Next
        ' Must be stored before the handler is attached, because ChangeChartValues reads it.
        my_dt = dg_table
        AddHandler MyBase.m_objChart.ActiveChart.MouseUp, AddressOf ChangeChartValues
        MyBase.m_objChart.ShowChart()
        Return True
    End Function

    'public object to hold a reference to a data grid table 
    Private my_dt As datagridTable

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Name:			ChangeChartValues
    ' Inputs:		sender and MouseEventArg e
    ' Outputs:		None
    ' Function:		Handles the MouseUp event from each series plot area, if the value in data grid is different from one on chart, the grid value taken (and converted to noraml format), validated, and written on the chart...
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub ChangeChartValues(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim current_chart As Dundas.Charting.WinControl.Chart = sender
        Dim i As Integer
        Dim changed As Boolean = False
        ' Series z maps to grid column z + 1, since column 0 is the day, and point i maps to grid
        ' row i. Only the first differing point is taken per mouse-up.
        For z As Integer = 0 To current_chart.Series.Count - 1
            If current_chart.Series(z).Enabled Then
                For i = 0 To current_chart.Series(z).Points.Count - 1
                    Dim mydouble() As Double
                    mydouble = current_chart.Series(z).Points(i).YValues
                    If my_dt(i, z + 1) <> String.Format("{0:" & Me.m_objChart.SeriesFormat(z) & "}", mydouble(0)) Then
                        my_dt(i, z + 1) = String.Format("{0:" & Me.m_objChart.SeriesFormat(z) & "}", mydouble(0))
                        ' Validation may clamp this value or adjust other cells in the row, so the
                        ' chart is rebuilt from the grid below.
                        ValueValidation(i, z + 1, my_dt)
                        changed = True
                        Exit For
                    End If
                Next
            End If
            If changed Then
                Exit For
            End If
        Next
        'something has changed lets refresh the chart

        For z As Integer = 0 To current_chart.Series.Count - 1
            For i = 0 To current_chart.Series(z).Points.Count - 1
                Dim mp As New Dundas.Charting.WinControl.DataPoint(i + 1, CDbl(my_dt(i, z + 1)))
                current_chart.Series(z).Points(i) = mp
                If changed Then current_chart.Invalidate()
            Next

        Next
    End Sub

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Name:			SetTheSetPointButton
    ' Inputs:		dg_display - reference to a data grid display object, used to find the  parent toolbar, if any
    ' Outputs:		None
    ' Function:		find the Set Point (Send To PC) button and disable the button until the table is not valid
    '               calls ValidateTable which is table specific
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub SetTheSetPointButton(ByVal dg_display As datagridDisplay)
        Dim toolbar As ToolStrip
        Try
            ' A toolbar two levels up is tried first. A missing parent or toolbar throws, and the
            ' exception is caught, leaving set_button as Nothing.
            toolbar = dg_display.TheDataGrid.Parent.Parent.Controls("ToolStrip1")
            set_button = toolbar.Items("btnSet")
        Catch ex As Exception
            set_button = Nothing
        End Try
        If set_button Is Nothing Then
            Try
                ' Falls back to a button on the direct parent. set_button is an untyped Object, so
                ' .Enabled is late-bound and works for either kind of control.
                set_button = CType(dg_display.TheDataGrid.Parent.Controls("cmdSetPoint"), Button) 'take the second Set Point button - first one is switch
            Catch ex As Exception
                set_button = Nothing
            End Try
        End If
    End Sub
End Class
