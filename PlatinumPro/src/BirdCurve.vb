' Keeps a 30-entry growth curve (a day number per entry plus weights indexed by curve and by sex)
' and moves it between a byte buffer, an editable grid, a chart and a one-row lower grid that
' shows the weight interpolated for the current growth day. InitializeTable must run first: it
' stores the related setting, time and offset objects and sizes the lower grid from the scale
' mode. CopyData serializes the whole array, and ConvertDataFromStructureToDataTable shows the
' curve picked by _GlobalSetting.CurveSelector and then refreshes the lower grid. UpdateStruct
' writes grid edits back into that same curve. ValueValidation checks each edited cell and rolls
' rejected values back from help_array, whether the edit comes from the grid or from a point
' dragged on the chart.
Option Explicit On
Imports System.Windows.Forms
Imports DalnoMex
Public Class BirdCurve
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Each entry holds a Day and a Weight array. CopyData uses first indices 0 to 2, which
    ''' UpdateStruct and ConvertDataFromStructureToDataTable pick through CurveSelector. Second
    ''' index 0 is shown as female and 1 as male.
    ''' </summary>
    Private bird_curve(29) As BirdCurve_Struct   ' conv_buf is an array of bytes
    ' that hold the temp data before its sending
    ' to the house.
    Private _ReferenceWeight As ReferenceWeight
    ''' <summary>
    ''' Typed Object, so CurveSelector and ScaleMode are read from it by late binding.
    ''' </summary>
    Private _GlobalSetting As Object
    Private _Time As Time
    Private _Offset As Sys_BirdCurveNew
  

    Dim t_date As String
    Dim dd1 As Integer
    Dim arr_tdate(13) As String
    Dim arr_dd1(13) As Integer
    Dim arr_week(13) As Integer

    Dim my_dt As DalnoMex.datagridTable

    ' data will be set from outside this class
    Public Sub New()
        MyBase.New()


        m_intTableCommandID = 44             '#define DIRECT_BIRD_CURVE
        _ShowColumnsHeader = True
        ' Init structure bird_curve
        For i As Integer = 0 To 29
            bird_curve(i).Initialize()
        Next
        enable_send_to = True

        ' The record size is taken from one entry, so it follows the struct layout automatically.
        m_intRecordSize = Len(bird_curve(0))
        m_boolUseGraph = True
        m_boolShowDownGrid = True
        ' Starts with no columns or rows. InitializeTable adds them once the scale mode is known.
        m_objDtForDownGrid = New DataTable

        ' set the table rows number
        m_intTableTotalRows = 30

    End Sub

    Public Overrides ReadOnly Property DownGridProperties As GridProperties
        Get
            ' Only one alignment entry is supplied, whatever the column count of the lower grid.
            Dim gp As New GridProperties
            gp.TotalColumns = m_objDtForDownGrid.Columns.Count
            gp.TotalRows = m_objDtForDownGrid.Rows.Count
            gp.ColumnsAlignment = New List(Of DataGridViewContentAlignment)
            gp.ColumnsAlignment.Add(DataGridViewContentAlignment.MiddleCenter)
            gp.Data = m_objDtForDownGrid
            Return gp
        End Get
    End Property


    ''' <summary>
    ''' The Table has to load data from related objects ,
    ''' therefore we have to find it and set it within the object.
    ''' </summary>
    ''' <param name="TablePreferncesSet"></param>
    ''' <param name="RelatedObjects"></param>
    ''' <remarks></remarks>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' load the required objects into the inner variables
        For i = 0 To _RelatedObjects.Count - 1
            ' Objects are matched by runtime type name. A later object of the same type replaces
            ' an earlier one, and a type that never appears leaves its field Nothing, which
            ' UpdateDownGrid and the conversions would then hit.
            Select Case _RelatedObjects(i).GetType.Name
                Case "ReferenceWeight"
                    _ReferenceWeight = _RelatedObjects(i)
                Case "GlobalSetting"
                    _GlobalSetting = _RelatedObjects(i)
                Case "Time"
                    _Time = _RelatedObjects(i)
                Case "Sys_BirdCurveNew"
                    _Offset = _RelatedObjects(i)
            End Select
        Next


        ' Both-sex modes need a day column plus two weight columns, single-sex modes a day column
        ' plus one. Any other mode leaves the column count as the base class set it.
        Select Case m_enumScaleMode
            Case ScaleMode.FemaleMale, ScaleMode.OneSex
                m_intTableTotalColumns = 3
            Case ScaleMode.FemaleOnly, ScaleMode.MaleOnly
                m_intTableTotalColumns = 2
        End Select


        ' add columns and rows
        For i = 0 To m_intTableTotalColumns - 1
            ' Each call appends columns and a row to the same lower-grid table, so it expects one
            ' call per instance.
            m_objDtForDownGrid.Columns.Add()
        Next

        m_objDtForDownGrid.Rows.Add()

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' One position counter is handed to every conversion call in turn, so the buffer order is
        ' fixed by the loop order below.
        Dim element As Integer = 1
        Dim k As Integer = 0
        Dim i As Integer = 0

        ' Every block runs exactly 30 times (i from 0 to 29, k always equal to i). Together they
        ' lay out all 30 days first, then 30 weights for each pair (0,0), (0,1), (1,0), (1,1),
        ' (2,0), (2,1). Reordering these loops changes the byte layout.
        Do
            Utilities.ElementConverterA(conv_buf, bird_curve(k).Day, data_direction, element)
            k += 1
            i += 1
        Loop While i <= 29
        k = 0
        i = 0
        Do
            Utilities.ElementConverterA(conv_buf, bird_curve(k).Weight(0, 0), data_direction, element)

            k += 1
            i += 1
        Loop While i <= 29
        k = 0
        i = 0
        Do
            Utilities.ElementConverterA(conv_buf, bird_curve(k).Weight(0, 1), data_direction, element)

            k += 1
            i += 1
        Loop While i <= 29

        k = 0
        i = 0
        Do
            Utilities.ElementConverterA(conv_buf, bird_curve(k).Weight(1, 0), data_direction, element)

            k += 1
            i += 1
        Loop While i <= 29
        k = 0
        i = 0
        Do
            Utilities.ElementConverterA(conv_buf, bird_curve(k).Weight(1, 1), data_direction, element)

            k += 1
            i += 1
        Loop While i <= 29
        k = 0
        i = 0
        Do
            Utilities.ElementConverterA(conv_buf, bird_curve(k).Weight(2, 0), data_direction, element)

            k += 1
            i += 1
        Loop While i <= 29
        k = 0
        i = 0
        Do
            Utilities.ElementConverterA(conv_buf, bird_curve(k).Weight(2, 1), data_direction, element)

            k += 1
            i += 1
        Loop While i <= 29
    End Sub

    ''' <summary>
    ''' Design grid and texts.
    ''' </summary>
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As datagridDisplay) As Boolean
        Try
            For i As Integer = 0 To m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next

            ' Column 0 is always the day, shown as a whole number.
            dg_display.TheDataGrid.Columns(0).HeaderText = Language.Item("PP_Day")
            dg_display.ColumnFormat(0) = "{0:0}"

            Select Case m_enumScaleMode
                Case ScaleMode.FemaleMale, ScaleMode.OneSex

                    dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("PP_Female") & " " & Language.Item("PP_Weight")
                    dg_display.TheDataGrid.Columns(2).HeaderText = Language.Item("PP_Male") & " " & Language.Item("PP_Weight")

                    ' Grams get three decimals and any other unit two, for both weight columns.
                    If weight_unit = WeightUnits.grams Then
                        dg_display.ColumnFormat(1) = "{0:0.000}"
                        dg_display.ColumnFormat(2) = "{0:0.000}"
                    Else
                        dg_display.ColumnFormat(1) = "{0:0.00}"
                        dg_display.ColumnFormat(2) = "{0:0.00}"
                    End If
                Case ScaleMode.FemaleOnly
                    dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("PP_Female") & " " & Language.Item("PP_Weight")
                    If weight_unit = WeightUnits.grams Then
                        dg_display.ColumnFormat(1) = "{0:0.000}"
                    Else
                        dg_display.ColumnFormat(1) = "{0:0.00}"
                    End If
                Case ScaleMode.MaleOnly
                    dg_display.TheDataGrid.Columns(1).HeaderText = Language.Item("PP_Male") & " " & Language.Item("PP_Weight")
                    If weight_unit = WeightUnits.grams Then
                        dg_display.ColumnFormat(1) = "{0:0.000}"
                    Else
                        dg_display.ColumnFormat(1) = "{0:0.00}"
                    End If
            End Select

            ' Cell 0 of the lower grid holds the label. UpdateDownGrid fills the weight cells to
            ' its right.
            m_objDtForDownGrid.Rows(0).Item(0) = Language.Item("PP_Now")

            Return True
        Catch ex As Exception
            ' Any failure is reported and returns False, leaving the grid partly formatted.
            MessageBox.Show(ex.Message, "BirdCurve::DisplayDataGrid")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Convert data from a datatable to the data structure.
    ''' </summary>
    ''' <param name="dg_table">A datatable.</param>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable)
        Try

            Select Case m_enumScaleMode
                Case ScaleMode.FemaleMale, ScaleMode.OneSex

                    For i As Integer = 0 To m_intTableTotalRows - 1

                        ' Only the curve picked by CurveSelector is shown. Weights pass through
                        ' WeightToView before display.
                        dg_table.Item(i, 0) = bird_curve(i).Day
                        dg_table.Item(i, 1) = WeightToView(bird_curve(i).Weight(_GlobalSetting.CurveSelector, 0))
                        dg_table.Item(i, 2) = WeightToView(bird_curve(i).Weight(_GlobalSetting.CurveSelector, 1))

                    Next
                    For j = 1 To 2
                        ' The lower grid is recomputed for each weight column after the whole
                        ' table is filled, because the interpolation reads several rows.
                        UpdateDownGrid(j, dg_table.GetDataTable)
                    Next
                Case ScaleMode.FemaleOnly

                    For i As Integer = 0 To m_intTableTotalRows - 1

                        dg_table.Item(i, 0) = bird_curve(i).Day
                        dg_table.Item(i, 1) = WeightToView(bird_curve(i).Weight(_GlobalSetting.CurveSelector, 0))

                    Next
                    UpdateDownGrid(1, dg_table.GetDataTable)
                Case ScaleMode.MaleOnly
                    For i As Integer = 0 To m_intTableTotalRows - 1

                        dg_table.Item(i, 0) = bird_curve(i).Day
                        ' In male-only mode the male weights (second index 1) go into grid column
                        ' 1.
                        dg_table.Item(i, 1) = WeightToView(bird_curve(i).Weight(_GlobalSetting.CurveSelector, 1))

                    Next
                    UpdateDownGrid(1, dg_table.GetDataTable)
            End Select

            ' Called last so it works on the table as just filled.
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdCurve::CopyDataVer1")
        End Try

    End Sub

    ''' <summary>
    ''' Update the structure from the data table.
    ''' </summary>
    ''' <param name="dg_table">A datatable.</param>
    ''' <remarks></remarks>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, ByRef dg_display As datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        Try
            Select Case m_enumScaleMode
                Case ScaleMode.FemaleMale, ScaleMode.OneSex
                    For i = 1 To m_intTableTotalRows
                        ' Values come from the display grid, not dg_table. Only the curve chosen
                        ' by CurveSelector is overwritten, and the other curves in the array keep
                        ' their values.
                        bird_curve(i - 1).Day = dg_display.Item(i - 1, 0)
                        bird_curve(i - 1).Weight(_GlobalSetting.CurveSelector, 0) = WeightToTransmit(CSng(dg_display.Item(i - 1, 1)))
                        bird_curve(i - 1).Weight(_GlobalSetting.CurveSelector, 1) = WeightToTransmit(CSng(dg_display.Item(i - 1, 2)))
                    Next
                Case ScaleMode.FemaleOnly
                    For i = 1 To m_intTableTotalRows
                        bird_curve(i - 1).Day = dg_display.Item(i - 1, 0)
                        bird_curve(i - 1).Weight(_GlobalSetting.CurveSelector, 0) = WeightToTransmit(CSng(dg_display.Item(i - 1, 1)))
                    Next
                Case ScaleMode.MaleOnly
                    For i = 1 To m_intTableTotalRows
                        bird_curve(i - 1).Day = dg_display.Item(i - 1, 0)
                        ' Male-only mode reads grid column 1 back into second index 1, mirroring
                        ' the display mapping.
                        bird_curve(i - 1).Weight(_GlobalSetting.CurveSelector, 1) = WeightToTransmit(CSng(dg_display.Item(i - 1, 1)))

                    Next
            End Select
        Catch ex As Exception
            ' A failing cell stops the loop, so entries before it are already updated and later
            ' ones are not. AbortTransmit is never changed here.
            MessageBox.Show(ex.Message, "BirdCurve::UpdateStructVer1")
        End Try

    End Sub

    ''' <summary>
    ''' Method that treats with value validation.
    ''' </summary>
    ''' <param name="dg_table">A datatable.</param>
    ''' <remarks></remarks>
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim min_value As Object = 0
        Dim max_value As Object = 0
       
        Dim my_val As Object = dg_table.Item(row_num, col_num)
        Try
            ' An empty cell is treated as no edit and restores the last accepted value from
            ' help_array.
            If dg_table.Item(row_num, col_num).ToString = "" Then
                ' nothing has been entered which means not to change the cell's value
                dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If

            Select Case col_num
                Case 0
                    ' Days must fall in 0 to 999.
                    max_value = 999
                    min_value = 0
                Case 1
                    max_value = 99
                    ' From memory version 24 on, column 1 may go down to -7.
                    If MemoryVersion >= 24 Then
                        min_value = -7
                    Else
                        min_value = 0
                    End If
                    If MemoryVersion >= 24 Then
                        ' if column is "diff from first day" and the value greater than -7 (not minus an day)
                        If DalnoMex.Utilities.CheckMinus(my_val) Then
                            Exit Select
                        Else
                            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                            Exit Sub
                        End If
                    Else
                        ' Before version 24, column 1 is checked here against 0 to 99 and the
                        ' method ends.
                        If DalnoMex.Utilities.CheckMinMaxValue(my_val, min_value, max_value) Then
                            help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
                        Else
                            DalnoMex.Utilities.ShowMinMaxMsg(Language.Item("PP_Message5"), min_value, max_value)

                            dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                        End If
                        Exit Sub
                    End If
                Case 2
                    ' Column 2 never allows negative values, whatever the memory version.
                    max_value = 99
                    min_value = 0

                    If DalnoMex.Utilities.CheckMinMaxValue(my_val, min_value, max_value) Then
                        dg_table.Item(row_num, col_num) = dg_table.Item(row_num, col_num)
                        help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
                    Else
                        DalnoMex.Utilities.ShowMinMaxMsg(Language.Item("PP_Message5"), min_value, max_value)

                        dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
                    End If
                    Exit Sub

            End Select


            ' Reached for column 0 and for column 1 from version 24. An accepted value also
            ' becomes the new rollback value in help_array.
            If DalnoMex.Utilities.CheckMinMaxValue(my_val, min_value, max_value) Then
                dg_table.Item(row_num, col_num) = my_val
                help_array(row_num, col_num) = dg_table.Item(row_num, col_num)
            Else
                DalnoMex.Utilities.ShowMinMaxMsg(Language.Item("PP_Message5"), min_value, max_value)

                dg_table.Item(row_num, col_num) = help_array(row_num, col_num)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdCurve::ValueValidationVer1")
        End Try
    End Sub

    ''' <summary>
    ''' Computes the weight for the current growth day from the curve in TheGridDt and writes it,
    ''' formatted, into the lower grid's col_num cell, then pushes the lower grid out.
    ''' </summary>
    Private Sub UpdateDownGrid(ByVal col_num As Integer, ByVal TheGridDt As DataTable)

        Dim gp As New GridProperties
        Dim offset As Single
        ' The offset applies only from memory version 22, converted to display units like the
        ' weights.
        If m_intMemoryVersion >= 22 Then
            offset = WeightToView(_Offset.Offset_BirdCurve)
        Else
            offset = 0.0F
        End If


        Try
            ' Kilograms show two decimals and any other unit three. Both branches otherwise follow
            ' the same steps.
            If MyBase.WeightUnit = WeightUnits.kilograms Then

                ' Before the first curve day, the first row's weight plus the offset is shown with
                ' no interpolation.
                If m_intGrowthDay < TheGridDt.Rows.Item(0)(0) Then
                    m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.00}", TheGridDt.Rows.Item(0).Item(col_num) + offset)
                Else
                    Dim i As Integer = 30
                    ' Walks back from the last row, past trailing rows with day zero, until row i-1
                    ' has a day not above the growth day, stopping at row 0. For example, with
                    ' days 0, 7, 14 and growth day 10,
                    ' it stops with i-1 pointing at day 7. It expects the grid to hold at least 30
                    ' rows.
                    While (i > 1 And (TheGridDt.Rows.Item(i - 1).Item(0) = 0 Or m_intGrowthDay < TheGridDt.Rows.Item(i - 1).Item(0)))

                        i -= 1
                    End While
                    m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.00}", TheGridDt.Rows.Item(i - 1).Item(col_num) + offset)
                    ' Interpolation runs only when a next row exists and its weight is positive.
                    If i < 30 AndAlso (TheGridDt.Rows.Item(i).Item(col_num) > 0 And TheGridDt.Rows.Item(i).Item(0) - TheGridDt.Rows.Item(i - 1).Item(0)) Then

                        ' Adds the share of the step from row i-1 to row i that the growth day has
                        ' covered, with _Time.GetTime / 1440 added to the growth day as a
                        ' fractional part. For example, days 7 and 14 with weights 0.20 and 0.50,
                        ' growth day 10 and a zero time part give 0.20 + 0.30 × 3 / 7, shown as
                        ' 0.33.
                        m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.00}", m_objDtForDownGrid.Rows(0)(col_num) + ((TheGridDt.Rows.Item(i).Item(col_num) - TheGridDt.Rows.Item(i - 1).Item(col_num)) * (m_intGrowthDay + _Time.GetTime / 1440 - TheGridDt.Rows.Item(i - 1).Item(0)) / (TheGridDt.Rows.Item(i).Item(0) - TheGridDt.Rows.Item(i - 1).Item(0))))
                    End If
                    ' While the result is still zero, earlier rows' weights are tried in turn,
                    ' without the offset, until one is nonzero or row 0 is used.
                    While (m_objDtForDownGrid.Rows(0)(col_num) = 0 And i > 0)

                        m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.00}", TheGridDt.Rows.Item(i - 1).Item(col_num))
                        i -= 1
                    End While
                End If
            Else
                If m_intGrowthDay < TheGridDt.Rows.Item(0)(0) Then
                    m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.000}", TheGridDt.Rows.Item(0).Item(col_num) + offset)
                Else
                    Dim i As Integer = 30
                    ' Same backward search as in the kilogram branch.
                    While (i > 1 And (TheGridDt.Rows.Item(i - 1).Item(0) = 0 Or m_intGrowthDay < TheGridDt.Rows.Item(i - 1).Item(0)))

                        i -= 1
                    End While
                    m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.000}", TheGridDt.Rows.Item(i - 1).Item(col_num) + offset)
                    If i < 30 AndAlso (TheGridDt.Rows.Item(i).Item(col_num) > 0 And TheGridDt.Rows.Item(i).Item(0) - TheGridDt.Rows.Item(i - 1).Item(0)) Then

                        m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.000}", m_objDtForDownGrid.Rows(0)(col_num) + ((TheGridDt.Rows.Item(i).Item(col_num) - TheGridDt.Rows.Item(i - 1).Item(col_num)) * (m_intGrowthDay + _Time.GetTime / 1440 - TheGridDt.Rows.Item(i - 1).Item(0)) / (TheGridDt.Rows.Item(i).Item(0) - TheGridDt.Rows.Item(i - 1).Item(0))))
                    End If
                    While (m_objDtForDownGrid.Rows(0)(col_num) = 0 And i > 0)

                        m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.000}", TheGridDt.Rows.Item(i - 1).Item(col_num))
                        i -= 1
                    End While
                End If
            End If

            gp.Data = m_objDtForDownGrid

            ' Only Data is set on the properties passed to the update callback.
            m_objUpdateLowerGridMethod.Invoke(gp)

        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdCurve::ValueValidationDownGrid")
            ' On an error the callback is not invoked, so the lower grid keeps its previous
            ' values.
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Handles mouse-up on the chart after points may have been dragged. Chart series n maps to
    ''' table column n+1, because column 0 holds the day.
    ''' </summary>
    Private Sub ChangeChartValues(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim tChart As Dundas.Charting.WinControl.Chart = CType(sender, Dundas.Charting.WinControl.Chart)
        Dim flag As Boolean = False


        For series = 0 To tChart.Series.Count - 1
            If tChart.Series(series).Enabled Then
                With tChart.Series(series).Points
                    For row = 0 To .Count - 1
                        With .Item(row)
                            Dim yvals As Double() = .YValues
                            ' Values are compared as formatted text with the series format, so a
                            ' drag that does not change the rounded value counts as no edit.
                            If my_dt(row, series + 1) <> String.Format("{0:" + m_objChart.SeriesFormat(series) + "}", yvals(0)) Then
                                my_dt(row, series + 1) = String.Format("{0:" + m_objChart.SeriesFormat(series) + "}", yvals(0))
                                ' Only the first changed point is validated, and the search stops
                                ' there. ValueValidation may roll the cell back.
                                ValueValidation(row, series + 1, my_dt)
                                flag = True
                                Exit For
                            End If
                        End With
                    Next
                End With
            End If
            If flag Then Exit For
        Next

        For series = 0 To tChart.Series.Count - 1
            For row = 0 To tChart.Series(series).Points.Count - 1
                ' Every point is reloaded from the table, so a rejected edit snaps back on the
                ' chart.
                tChart.Series(series).Points(row).YValues(0) = my_dt(row, series + 1)
            Next
        Next

        If flag Then
            tChart.Invalidate()
        End If
    End Sub

    Public Overrides Sub UpdateVariables(ByRef param As Byte)
        ' Hands back this table's own scale mode.
        param = m_enumScaleMode
    End Sub

    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        ' Adds the scale mode read from the global settings object, which may differ from the
        ' table's own copy.
        VariablesList.Add(_GlobalSetting.ScaleMode)
    End Sub

    Public Overrides Function LoadChart(ByRef dg_table As datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean
        m_objChart = Nothing
        Dim chart_dt As New DataTable
        Dim max_dd1 As Integer = 0

        chart_dt = dg_table.GetDataTable.Copy
        ' Counts leading rows whose day value rises strictly. For example, days 0, 7, 14, 0, ...
        ' give 3. The first row is always counted when any row exists.
        For i As Integer = 0 To chart_dt.Rows.Count - 1
            If i = 0 Then
                max_dd1 = max_dd1 + 1
            ElseIf Val(chart_dt.Rows(i).Item(0)) > Val(chart_dt.Rows(i - 1).Item(0)) Then
                max_dd1 = max_dd1 + 1
            Else : Exit For
            End If

        Next

        m_objChart = New ZalviNo.Chart(chart_dt, form_title, max_dd1, file_path, TableCaption, table_index.BirdCurve, 0)
        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = True
        ' The 99 cap on the Y axis matches the weight maximum enforced in ValueValidation.
        m_objChart.MaxYAxis = 99
        m_objChart.InitializeChart()
        For i As Integer = 0 To m_objChart.NumberOfSeries - 1
            If weight_unit = WeightUnits.kilograms Then
                m_objChart.SeriesFormat(i) = "0.00"
            Else
                m_objChart.SeriesFormat(i) = "0.000"
            End If
        Next

        ' Keeps a reference to the grid's table so ChangeChartValues can write dragged values into
        ' it and validate them.
        my_dt = dg_table


        AddHandler m_objChart.ActiveChart.MouseUp, AddressOf ChangeChartValues

        m_objChart.ShowChart()


        Return True

    End Function


End Class
