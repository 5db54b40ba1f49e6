' Holds a table of eleven minimum/maximum level records and moves it between a raw conversion
' buffer, an editable grid and a chart. CopyData unpacks or packs the buffer record by record.
' SetRowsAndColsNum, PrepareGridForDisplay, ConvertDataFromStructureToDataTable and UpdateStruct
' shape the grid and copy records 1 to 10 into it and back, converting units on the way.
' ValueValidation checks each edited cell and restores rejected cells from help_array. LoadChart
' plots the grid, and chart drags are written back through the same validation. Every step
' branches on the LevelControl mode, and nothing happens unless Table_Version is 1.
Imports DalnoMex
Imports SolnoLio

Public Class MinMaxLevelWeight
    Inherits cTable
    ''' <summary>
    ''' Record count of the table; element 0 is packed and unpacked but never shown in the grid,
    ''' which uses elements 1 to 10.
    ''' </summary>
    Private Const ARRAY_SIZE As Short = 11

    ''' <summary>
    ''' Both CopyData and the grid methods read and write this array. Each record holds Day, two
    ''' Cfm_Lb values, max and dummy.
    ''' </summary>
    Private min_max_level(Me.ARRAY_SIZE - 1) As MinMaxLevelWeight_Struct
    ''' <summary>
    ''' Selects the layout. CM_ByWeight gives three grid columns (Day, Cfm_Lb(1), max). Every other
    ''' mode gives four (Day, Cfm_Lb(0), Cfm_Lb(1), max).
    ''' </summary>
    Private _LevelControl As LevelControl
    ''' <summary>
    ''' Grid table kept by LoadChart so the chart's MouseUp handler can reach the grid.
    ''' </summary>
    Private my_dt As datagridTable

    ''' <summary>
    ''' Every record is initialised here so that the Cfm_Lb arrays exist before CopyData or the grid
    ''' code index into them.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 33
        For i As Integer = 0 To Me.ARRAY_SIZE - 1
            min_max_level(i).Initialize()
        Next
        _ShowColumnsHeader = True
        m_strTableName = "Menu_1_2P"
        enable_send_to = True
    End Sub

    ''' <summary>
    ''' Must be set before SetRowsAndColsNum and the grid methods run, because each of them picks
    ''' its column count and mapping from this value.
    ''' </summary>
    Public Property LevelControl() As LevelControl
        Get
            Return _LevelControl
        End Get
        Set(ByVal Value As LevelControl)
            _LevelControl = Value
        End Set
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If Me.Table_Version = 1 Then
            Call CopyDataVer1(data_direction)
        End If
    End Sub

    ' ver 1
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim clm As Integer = 1
        Dim k As Integer = 0 ' row index of array

        Dim i As Integer = 1

        ' The byte length of one record is the step through the buffer. Records are read until
        ' m_intTotalTableDataSize bytes are covered, filling array elements from 0 upward.
        Dim size As Integer = Len(min_max_level(1))
        Dim loop_size As Integer = m_intTotalTableDataSize

        Do While i <= loop_size

            ' The field order Day, Cfm_Lb(0), Cfm_Lb(1), max, dummy is the record layout in
            ' conv_buf. The same sequence serves both data directions, so it must not be
            ' reordered.
            Utilities.ElementConverter(conv_buf, min_max_level(k).Day, data_direction, clm, IsBigEndian)

            For j As Integer = 0 To 1
                Utilities.ElementConverter(conv_buf, min_max_level(k).Cfm_Lb(j), data_direction, clm, IsBigEndian)
            Next

            Utilities.ElementConverter(conv_buf, min_max_level(k).max, data_direction, clm, IsBigEndian)

            Utilities.ElementConverter(conv_buf, min_max_level(k).dummy, data_direction, clm, IsBigEndian)

            k += 1
            i += size
        Loop
        ' Only the CM_SoftMin mode changes the caption above the grid.
        If Me._LevelControl = LevelControl.CM_SoftMin Then
            Me.m_strUpperInfoLabelText = CStr(Me.Language.Item("PPE_Min_Max_Caption2"))
        End If
    End Sub

    ''' <summary>
    ''' Returns False when Table_Version is not 1, because the function result is never assigned in
    ''' that case.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        If Table_Version = 1 Then
            PrepareGridForDisplay = DisplayDataGridVer1(dg_display)
        End If
    End Function

    Private Function DisplayDataGridVer1(ByRef dg_display As datagridDisplay) As Boolean
        Dim i As Integer
        ' Each header key is built from "PPE_Min_Max", Val of the mode, an underscore and the
        ' column index, so every mode needs its own set of language entries.
        For i = 0 To m_intTableTotalColumns - 1
            ' set header text
            dg_display.TheDataGrid.Columns(i).HeaderText = CStr(Language.Item("PPE_Min_Max" & Val(Me._LevelControl) & "_" & i))
        Next

        ' The formats match the column mapping. Columns holding a Cfm_Lb value show one decimal;
        ' Day and max show whole numbers.
        If Me._LevelControl = LevelControl.CM_ByWeight Then
            dg_display.ColumnFormat(0) = "{0:0}"
            dg_display.ColumnFormat(1) = "{0:0.0}"
            dg_display.ColumnFormat(2) = "{0:0}"

            For i = 0 To m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next

            Return True
        Else
            dg_display.ColumnFormat(0) = "{0:0}"
            dg_display.ColumnFormat(1) = "{0:0.0}"
            dg_display.ColumnFormat(2) = "{0:0.0}"
            dg_display.ColumnFormat(3) = "{0:0}"

            For i = 0 To m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next

            Return True
        End If
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then
            If _LevelControl = LevelControl.CM_ByWeight Then
                Me.m_intTableTotalColumns = 3
                Me.m_intTableTotalRows = 10
            Else
                Me.m_intTableTotalColumns = 4
                Me.m_intTableTotalRows = 10
            End If

        End If
    End Sub

    ''' <summary>
    ''' Grid row r shows array element r+1. Cfm_Lb values go through Min_Max_View, so the grid
    ''' always shows display units.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            Call UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim i As Integer

        If _LevelControl = LevelControl.CM_ByWeight Then
            For i = 0 To Me.m_intTableTotalRows - 1
                dg_table.AddData(Me.min_max_level(i + 1).Day, i, 0)
                dg_table.AddData(Min_Max_View(Me.min_max_level(i + 1).Cfm_Lb(1)), i, 1)
                dg_table.AddData(Me.min_max_level(i + 1).max, i, 2)
            Next
        Else
            For i = 0 To Me.m_intTableTotalRows - 1
                dg_table.AddData(Me.min_max_level(i + 1).Day, i, 0)
                dg_table.AddData(Min_Max_View(Me.min_max_level(i + 1).Cfm_Lb(0)), i, 1)
                dg_table.AddData(Min_Max_View(Me.min_max_level(i + 1).Cfm_Lb(1)), i, 2)
                dg_table.AddData(Me.min_max_level(i + 1).max, i, 3)
            Next
        End If

        ' help_array must match the grid here, because ValueValidation puts rejected cells back
        ' from it.
        Call UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            Call UpdateStructVer1(dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Reverses UpdateDataGridVer1 through Min_Max_Transmit. In CM_ByWeight mode, Cfm_Lb(0) is left
    ''' as it was, since it has no column there.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable)
        Dim i As Integer

        If _LevelControl = LevelControl.CM_ByWeight Then
            For i = 0 To Me.m_intTableTotalRows - 1
                Me.min_max_level(i + 1).Day = CShort(dg_table(i, 0))
                Me.min_max_level(i + 1).Cfm_Lb(1) = Min_Max_Transmit(CSng(dg_table(i, 1)))
                Me.min_max_level(i + 1).max = CByte(dg_table(i, 2))
            Next
        Else
            For i = 0 To Me.m_intTableTotalRows - 1
                Me.min_max_level(i + 1).Day = CShort(dg_table(i, 0))
                Me.min_max_level(i + 1).Cfm_Lb(0) = Min_Max_Transmit(CSng(dg_table(i, 1)))
                Me.min_max_level(i + 1).Cfm_Lb(1) = Min_Max_Transmit(CSng(dg_table(i, 2)))
                Me.min_max_level(i + 1).max = CByte(dg_table(i, 3))
            Next
        End If

    End Sub

    ''' <summary>
    ''' Divides by 1.699 for metric capacity and by 2.206 for metric weight. Example: with only
    ''' weight metric, a stored 22.06 shows as 10.0.
    ''' </summary>
    Private Function Min_Max_View(ByVal value As Single) As Single
        If capacity_unit = CapcityUnits.CP_UT_METRIC Then
            value = CSng(value / 1.699)
        End If

        If weight_unit = WeightUnits.WT_UT_METRIC Then
            value = CSng(value / 2.206)
        End If

        Return value
    End Function

    ''' <summary>
    ''' Exact inverse of Min_Max_View. Example: with both units metric, 10 becomes 10 × 1.699 ×
    ''' 2.206 ≈ 37.48.
    ''' </summary>
    Public Function Min_Max_Transmit(ByVal value As Single) As Single
        If capacity_unit = CapcityUnits.CP_UT_METRIC Then
            value = CSng(value * 1.699)
        End If

        If weight_unit = WeightUnits.WT_UT_METRIC Then
            value = CSng(value * 2.206)
        End If

        Return value
    End Function

    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        If Table_Version = 1 Then
            Call ValueValidationVer1(row_num, col_num, dg_table)
        End If
    End Sub

    ''' <summary>
    ''' Checks one edited cell. A blank, negative-rejected or non-numeric entry is put back from
    ''' help_array with no message. An accepted value is recorded in help_array as the new fallback.
    ''' </summary>
    Public Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim i As Integer
        Dim min_value As Object = 0
        Dim max_value As Object = 0
        Dim value As Object = dg_table(row_num, col_num)

        If value.ToString = "" Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Return
        End If

        If Not Utilities.CheckMinus(value) Or Not IsNumeric(value) Then
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Return
        End If

        If Me._LevelControl = LevelControl.CM_ByWeight Then
            Select Case col_num
                Case 0
                    ' Time
                    min_value = 0
                    max_value = 999

                    If Utilities.CheckMinMaxValue(value, min_value, max_value) Then
                        help_array(row_num, col_num) = value
                        ' A Day of 0 switches the row off by zeroing its value columns.
                        If Val(dg_table(row_num, col_num)) = 0 Then
                            For i = 1 To 2
                                dg_table(row_num, i) = 0
                                help_array(row_num, i) = 0
                            Next
                        Else
                            ' A row just switched on takes its values from the nearest earlier row
                            ' whose column 1 is above 0, or gets 1s.
                            If row_num = 0 Then
                                For i = 1 To 2
                                    dg_table(row_num, i) = 1
                                    help_array(row_num, i) = 1
                                Next
                            Else
                                ' If no row from row_num-1 down to 1 matches, i ends at 0, so the
                                ' check below falls back to row 0. Example: editing row 3 with
                                ' rows 2 and 1 at 0 copies from row 0 if it is above 0, otherwise
                                ' it writes 1s.
                                For i = row_num - 1 To 1 Step -1
                                    If Val(dg_table(i, 1)) > 0 Then
                                        Exit For
                                    End If
                                Next

                                If Val(dg_table(i, 1)) = 0 Then
                                    For k As Integer = 1 To 2
                                        dg_table(row_num, k) = 1
                                        help_array(row_num, k) = 1
                                    Next
                                Else
                                    For j As Integer = 1 To 2
                                        dg_table(row_num, j) = dg_table(i, j)
                                        help_array(row_num, j) = dg_table(i, j)
                                    Next
                                End If
                            End If
                        End If
                    Else
                        Utilities.ShowMinMaxMsg(CStr(Language.Item("PPE_Message3")), min_value, max_value)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    End If

                    Return
                Case 1

                    min_value = 1
                    max_value = 99.9

                    ' An accepted value that converts below the hidden Cfm_Lb(0) pulls Cfm_Lb(0)
                    ' down to it in the record. This keeps the unseen value from exceeding the
                    ' edited one. The cell itself is checked again below.
                    If Utilities.CheckMinMaxValue(value, min_value, max_value) AndAlso Min_Max_Transmit(CSng(Val(value))) < min_max_level(row_num + 1).Cfm_Lb(0) Then
                        min_max_level(row_num + 1).Cfm_Lb(0) = Min_Max_Transmit(CSng(Val(value)))
                    End If

                ' Case 2 is column max, limited to 1 to 30.
                Case 2
                    min_value = 1
                    max_value = 30
            End Select
        Else ' By Level
            Select Case col_num
                Case 0  ' Time
                    min_value = 0
                    max_value = 999

                    If Utilities.CheckMinMaxValue(value, min_value, max_value) Then
                        help_array(row_num, col_num) = value
                        If Val(dg_table(row_num, col_num)) = 0 Then
                            For i = 1 To 3
                                dg_table(row_num, i) = 0
                                help_array(row_num, i) = 0
                            Next
                        Else
                            If row_num = 0 Then
                                For i = 1 To 3
                                    dg_table(row_num, i) = 1
                                    help_array(row_num, i) = 1
                                Next
                            Else
                                For i = row_num - 1 To 1 Step -1
                                    If Val(dg_table(i, 1)) > 0 Then
                                        Exit For
                                    End If
                                Next

                                If Val(dg_table(i, 1)) = 0 Then
                                    For k As Integer = 1 To 3
                                        dg_table(row_num, k) = 1
                                        help_array(row_num, k) = 1
                                    Next
                                Else
                                    For j As Integer = 1 To 3
                                        dg_table(row_num, j) = dg_table(i, j)
                                        help_array(row_num, j) = dg_table(i, j)
                                    Next
                                End If
                            End If
                        End If
                    Else
                        Utilities.ShowMinMaxMsg(CStr(Language.Item("PPE_Message3")), min_value, max_value)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    End If

                    Return
                ' Raising Low above High drags High up to the same value. Example: Low 40 with
                ' High 30 leaves both at 40.
                Case 1      ' Low
                    min_value = 0
                    max_value = 99.9

                    If Utilities.CheckMinMaxValue(value, min_value, max_value) Then
                        If Val(value) > Val(dg_table(row_num, 2)) Then
                            dg_table(row_num, 2) = dg_table(row_num, col_num)
                            help_array(row_num, 2) = dg_table(row_num, col_num)
                            help_array(row_num, col_num) = dg_table(row_num, col_num)
                        Else
                            help_array(row_num, col_num) = dg_table(row_num, col_num)
                        End If
                    Else
                        Utilities.ShowMinMaxMsg(CStr(Language.Item("PPE_Message3")), min_value, max_value)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    End If

                    Return
                Case 2  ' High
                    ' High may not go below the Low in the same row, so the lower limit comes from
                    ' the cell to its left.
                    min_value = dg_table(row_num, col_num - 1)
                    max_value = 99.9
                Case 3  ' Max Degree
                    min_value = 1
                    max_value = 30
            End Select
        End If

        ' Shared range check for the cases that don't return early. The limits default to 0 for
        ' any column the Select doesn't list.
        If Not Utilities.CheckMinMaxValue(value, min_value, max_value) Then
            Utilities.ShowMinMaxMsg(CStr(Language.Item("PPE_Message3")), min_value, max_value)
            dg_table(row_num, col_num) = help_array(row_num, col_num)
            Return
        End If

        help_array(row_num, col_num) = value
    End Sub

    ''' <summary>
    ''' Copies the grid data, counts the series and builds a chart of fixed size 99.9 on the Y axis,
    ''' matching the value column limit. It then keeps the grid so mouse edits on the chart can
    ''' update it.
    ''' </summary>
    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        m_objChart = Nothing

        Dim orgDt As DataTable
        Dim series_number As Integer

        orgDt = New DataTable
        series_number = 0

        orgDt = dg_table.GetDataTable.Copy

        ' count series number in table
        For i As Integer = 0 To orgDt.Rows.Count - 1
            ' Counting stops at the first row whose Day is 0. Example: days 5, 12, 0, 7 give two.
            If orgDt.Rows(i).Item(0) <> 0 Then
                series_number += 1
            Else
                Exit For
            End If
        Next

        'create chart
        m_objChart = New ZalviNo.Chart(orgDt, form_title, series_number, file_path, Me.TableCaption, table_index.MinMaxLevelByWieght, 0)

        ' initialize chart
        m_objChart.Language = Me.LangCollection
        m_objChart.AllowUpdateChart = True
        m_objChart.MaxYAxis = 99.9

        m_objChart.InitializeChart()

        ' Series n shows grid column n+1, so the formats repeat the grid column formats shifted by
        ' one.
        If _LevelControl = LevelControl.CM_ByWeight Then
            m_objChart.SeriesFormat(0) = "0.0"
            m_objChart.SeriesFormat(1) = "0"
        Else
            m_objChart.SeriesFormat(0) = "0.0"
            m_objChart.SeriesFormat(1) = "0.0"
            m_objChart.SeriesFormat(2) = "0"
        End If

        my_dt = dg_table
        AddHandler m_objChart.ActiveChart.MouseUp, AddressOf ChangeChartValues
        m_objChart.ShowChart()
        Return True
    End Function

    ''' <summary>
    ''' After a drag, finds the first enabled series point whose formatted Y value differs from its
    ''' grid cell. Only that one cell is written and validated, and every point is then rebuilt from
    ''' the grid.
    ''' </summary>
    Private Sub ChangeChartValues(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim dummy_series As Integer

        Dim my_chart As Dundas.Charting.WinControl.Chart = CType(sender, Dundas.Charting.WinControl.Chart)

        Dim Series As Dundas.Charting.WinControl.SeriesCollection = my_chart.Series
        Dim Points As Dundas.Charting.WinControl.DataPointCollection
        Dim one_point As Dundas.Charting.WinControl.DataPoint
        Dim tt() As Double

        Dim GotUpdate As Boolean = False
        Dim datapoint As Integer

        Dim new_datapoint As Dundas.Charting.WinControl.DataPoint
        Dim series_num, datapoint_num As Integer

        For dummy_series = 0 To my_chart.Series.Count - 1
            If Series.Item(dummy_series).Enabled Then
                Points = my_chart.Series.Item(dummy_series).Points()
                For datapoint = 0 To Points.Count - 1
                    one_point = Points.Item(datapoint)
                    tt = one_point.YValues
                    ' Values are compared as text in the series format, so a drag smaller than the
                    ' shown precision, such as 12.3 to 12.34 with "0.0", is not an edit.
                    If my_dt.Item(datapoint, dummy_series + 1) <> String.Format("{0:" & m_objChart.SeriesFormat(dummy_series) & "}", tt(0)) Then
                        my_dt.Item(datapoint, dummy_series + 1) = String.Format("{0:" & m_objChart.SeriesFormat(dummy_series) & "}", tt(0))
                        ' Validation may reject the value or change neighbouring cells, such as
                        ' raising High or zeroing a row.
                        Call ValueValidation(datapoint, dummy_series + 1, my_dt)
                        GotUpdate = True
                        Exit For
                    End If
                Next
            End If
            If GotUpdate Then
                Exit For
            End If
        Next

        ' Rebuilding from the grid makes a rejected drag jump back and shows any side effects of
        ' validation. X values start at 1.
        For series_num = 0 To my_chart.Series.Count - 1
            For datapoint_num = 0 To my_chart.Series(series_num).Points.Count - 1
                new_datapoint = New Dundas.Charting.WinControl.DataPoint(datapoint_num + 1, CDbl(my_dt.Item(datapoint_num, series_num + 1)))
                my_chart.Series.Item(series_num).Points.Item(datapoint_num) = new_datapoint
                If GotUpdate Then
                    my_chart.Invalidate()
                End If
            Next
        Next
    End Sub

End Class ' MinMaxLevelWeight
