' Maps a 30-row growth table of days and weights between a byte buffer and an editable
' three-column grid. It also keeps a one-row lower grid that shows the value for the current
' growth day. Each row holds a day and a 3×2 weight array: the buffer carries all three weight
' sets, while the grid shows and writes back only the set chosen by the general setting's
' CurveSelector. InitializeTable must run first, because CopyData and the grid methods read the
' related objects it stores. Grid edits and chart drags both pass through ValueValidation, which
' reverts rejected cells from help_array and recomputes the lower grid; LoadChart must run before
' any chart drag, since it stores the grid that ChangeChartValues edits.
Imports SolnoLio.cPlatinumTable.Dir_enum
Public Class BirdCurve
    Inherits SolnoLio.cPlatinumTable

    ''' <summary>
    ''' Thirty rows, indices 0 to 29; the constructor initializes each one, and the loops in
    ''' CopyDataVer1 and UpdateDataGridVer1 assume exactly this count.
    ''' </summary>
    Private bird_curve(29) As BirdCurve_Struct
    ''' <summary>
    ''' These three are filled by InitializeTable; m_objGeneralSetting supplies the scale mode and
    ''' the curve selector, and m_objTime the time of day used for interpolation.
    ''' </summary>
    Private m_objWeightReference As ScaleReference
    Private m_objGeneralSetting As ScaleGeneralSetting
    Private m_objTime As Time

    Dim t_date As String
    Dim dd1 As Integer
    Dim arr_tdate(13) As String
    Dim arr_dd1(13) As Integer
    Dim arr_week(13) As Integer
    ''' <summary>
    ''' Grid handed to LoadChart, kept so ChangeChartValues can write chart edits back into it.
    ''' </summary>
    Dim my_dt As DalnoMex.datagridTable


    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 54
        _ShowColumnsHeader = True

        Dim i As Integer
        For i = 0 To 29
            bird_curve(i).Initialize()
        Next

        enable_send_to = True
        '''''''''''''''''''''
        ' Related to the upper grid
        '''''''''''''''''''''
        m_intRecordSize = Len(bird_curve(0))
        '''''''''''''''''''''
        ' Related to the Down grid
        '''''''''''''''''''''
        m_boolShowDownGrid = True
        ' The lower grid has one row and three columns: column 0 holds the "now" label and columns
        ' 1 and 2 hold the values computed for the two weight columns.
        m_objDtForDownGrid = New System.Data.DataTable

        ' Thirty rows match bird_curve; the three columns are the day and the two weights of the
        ' selected curve.
        m_intTableTotalRows = 30
        m_intTableTotalColumns = 3
        For i = 0 To m_intTableTotalColumns - 1
            m_objDtForDownGrid.Columns.Add()
        Next
        m_objDtForDownGrid.Rows.Add()
    End Sub
    Public Overrides ReadOnly Property DownGridProperties() As DalnoMex.GridProperties
        Get
            Dim Properties As DalnoMex.GridProperties
            Properties.TotalColumns = m_objDtForDownGrid.Columns.Count
            Properties.TotalRows = m_objDtForDownGrid.Rows.Count
            Properties.ColumnsAlignment = New System.Collections.Generic.List(Of DataGridViewContentAlignment)
            Properties.ColumnsAlignment.Add(DataGridViewContentAlignment.MiddleCenter)
            Properties.Data = m_objDtForDownGrid
            Return Properties
        End Get
    End Property
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        Dim i As Integer
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Dim TypeName As String

        ' A related object is recognized only by its runtime type name. Other objects are ignored,
        ' and a later object of the same type overwrites an earlier one. A missing one leaves its
        ' field Nothing, so later calls that use it fail.
        For i = 0 To _RelatedObjects.Count - 1

            TypeName = _RelatedObjects(i).GetType.Name
            Select Case TypeName
                Case "ScaleReference"
                    m_objWeightReference = _RelatedObjects(i)
                Case "ScaleGeneralSetting"
                    m_objGeneralSetting = _RelatedObjects(i)
                Case "Time"
                    m_objTime = _RelatedObjects(i)
            End Select
        Next
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Only table version 1 is converted; for any other version the structures and buffer are
        ' left as they are.
        m_enumScaleMode = m_objGeneralSetting.ScaleMode

        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    Public Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)

        ' The same position x, starting at 1, goes to every conversion, so the loop order fixes
        ' the buffer layout: all 30 days first, then 30 values for each weight slot in the order
        ' (0,0), (0,1), (1,0), (1,1), (2,0), (2,1).
        Dim x As Integer = 1
        Dim a As Integer
        Dim b As Integer

        Try
            a = 0
            b = 0
            While a <= 29
                DalnoMex.Utilities.ElementConverter(conv_buf, bird_curve(a).Day, data_direction, x, Me.IsBigEndian)
                a += 1
                b += 1
            End While

            a = 0
            b = 0
            While a <= 29
                DalnoMex.Utilities.ElementConverter(conv_buf, bird_curve(a).Weight(0, 0), data_direction, x, Me.IsBigEndian)
                a += 1
                b += 1
            End While

            a = 0
            b = 0
            While a <= 29
                DalnoMex.Utilities.ElementConverter(conv_buf, bird_curve(a).Weight(0, 1), data_direction, x, Me.IsBigEndian)
                a += 1
                b += 1
            End While

            a = 0
            b = 0
            While a <= 29
                DalnoMex.Utilities.ElementConverter(conv_buf, bird_curve(a).Weight(1, 0), data_direction, x, Me.IsBigEndian)
                a += 1
                b += 1
            End While

            a = 0
            b = 0
            While a <= 29
                DalnoMex.Utilities.ElementConverter(conv_buf, bird_curve(a).Weight(1, 1), data_direction, x, Me.IsBigEndian)
                a += 1
                b += 1
            End While

            a = 0
            b = 0
            While a <= 29
                DalnoMex.Utilities.ElementConverter(conv_buf, bird_curve(a).Weight(2, 0), data_direction, x, Me.IsBigEndian)
                a += 1
                b += 1
            End While

            a = 0
            b = 0
            While a <= 29
                DalnoMex.Utilities.ElementConverter(conv_buf, bird_curve(a).Weight(2, 1), data_direction, x, Me.IsBigEndian)
                a += 1
                b += 1
            End While
        Catch ex As Exception

            ' An exception ends the copy at the failing element and is only shown in a message
            ' box; elements after it are not converted.
            MessageBox.Show(ex.Message, "BirdCurve::CopyDataVer1")
        End Try

    End Sub
    Public Overrides Function PrepareGridForDisplay(ByRef dg_display As DalnoMex.datagridDisplay) As Boolean

        Try
            Dim i As Integer
            For i = 0 To m_intTableTotalColumns - 1
                dg_display.ColumnAlignment(i) = DataGridViewContentAlignment.MiddleCenter
            Next
            dg_display.TheDataGrid.Columns(0).HeaderText = Language("PPE_Bird_Curve0")
            dg_display.TheDataGrid.Columns(1).HeaderText = Language("PPE_Bird_Curve1")
            dg_display.TheDataGrid.Columns(2).HeaderText = Language("PPE_Bird_Curve2")

            ' The day shows as a whole number; weights get three decimals in grams and two
            ' otherwise, the same precision UpdateDownGrid and LoadChart use.
            dg_display.ColumnFormat(0) = "{0:0}"
            If weight_unit = DalnoMex.WeightUnits.GR Then
                dg_display.ColumnFormat(1) = "{0:0.000}"
                dg_display.ColumnFormat(2) = "{0:0.000}"
            Else
                dg_display.ColumnFormat(1) = "{0:0.00}"
                dg_display.ColumnFormat(2) = "{0:0.00}"
            End If

            m_objDtForDownGrid.Rows(0)(0) = Language("PPE_Now")
            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdCurve::DisplayDataGrid")
            Return False
        End Try
    End Function
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable)

        If Table_Version = 1 Then
            Call UpdateDataGridVer1(dg_table)
        End If

    End Sub
    Public Sub UpdateDataGridVer1(ByRef dg_table As DalnoMex.datagridTable)

        Dim i As Integer

        Try
            For i = 0 To m_intTableTotalRows - 1
                dg_table(i, 0) = bird_curve(i).Day
                ' Only the weight set chosen by CurveSelector is shown; its first value goes to
                ' column 1 and its second to column 2, converted for display by WeightToView.
                dg_table(i, 1) = WeightToView(bird_curve(i).Weight(m_objGeneralSetting.CurveSelector(), 0), False)
                dg_table(i, 2) = WeightToView(bird_curve(i).Weight(m_objGeneralSetting.CurveSelector(), 1), False)
            Next

            ' The lower grid is computed for both weight columns from the freshly filled table
            ' before help_array is refreshed from it.
            For i = 1 To 2
                UpdateDownGrid(i, dg_table.GetDataTable)
            Next
            ' help_array keeps the last accepted value of each cell; ValueValidationVer1 restores
            ' from it when an edit is rejected.
            Call UpdateHelpArray(dg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdCurve::CopyDataVer1")
        End Try

    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, ByRef dg_display As DalnoMex.datagridDisplay, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 1 Then
            UpdateStructVer1(dg_table, dg_display, AbortTransmit)
        End If
    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridDisplay, ByRef AbortTransmit As Boolean)

        Dim i As Integer

        Try
            ' Only the selected weight set is written back; the other two weight pairs in each row
            ' keep their current values.
            For i = 1 To m_intTableTotalRows
                bird_curve(i - 1).Day = dg_display(i - 1, 0)
                bird_curve(i - 1).Weight(m_objGeneralSetting.CurveSelector(), 0) = WeightToTransmit(CSng(dg_display(i - 1, 1)))
                bird_curve(i - 1).Weight(m_objGeneralSetting.CurveSelector(), 1) = WeightToTransmit(CSng(dg_display(i - 1, 2)))
            Next
        Catch ex As Exception
            ' AbortTransmit is returned True so the caller can stop; rows before the failing one
            ' have already been changed.
            AbortTransmit = True
            MessageBox.Show(ex.Message, "BirdCurve::UpdateStructVer1")
        End Try
    End Sub
    Public Overrides Sub ValueValidation(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)
        If Me.Table_Version = 1 Then
            Call ValueValidationVer1(row_num, col_num, dg_table)
            ' A day edit moves the interpolation point, so the down grid is recomputed for columns
            ' 1 and 2 as well.
            If col_num = 0 Then
                UpdateDownGrid(2, dg_table.GetDataTable)
                col_num = 1
            End If
            UpdateDownGrid(col_num, dg_table.GetDataTable)
        End If
    End Sub
    Private Sub ValueValidationVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As DalnoMex.datagridTable)

        Dim Min As Object = 0
        Dim Max As Object = 0
        Dim Value As Object
        Value = dg_table(row_num, col_num)
        Try
            ' An emptied cell is restored from help_array rather than validated.
            If dg_table(row_num, col_num).ToString = "" Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If

            ' A value rejected by CheckMinus or not numeric is also restored, without the range
            ' message.
            If Not DalnoMex.Utilities.CheckMinus(Value) Or Not IsNumeric(Value) Then
                dg_table(row_num, col_num) = help_array(row_num, col_num)
                Exit Sub
            End If

            ' Columns 1 and 2 are checked and stored inside their own cases and then exit. For
            ' example, typing 120 in column 1 fails the 0 to 99 range, shows PPE_Message3 with the
            ' limits and puts back the previous cell value.
            Select Case col_num
                Case 0 'day
                    Max = 999
                    Min = 0
                Case 1 'avg
                    Max = 99
                    Min = 0
                    If DalnoMex.Utilities.CheckMinMaxValue(Value, Min, Max) Then
                        dg_table(row_num, col_num) = dg_table(row_num, col_num)
                        help_array(row_num, col_num) = dg_table(row_num, col_num)
                    Else
                        DalnoMex.Utilities.ShowMinMaxMsg(Language("PPE_Message3"), Min, Max)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    End If
                    Exit Sub
                Case 2 'top
                    Max = 99
                    Min = 0
                    If DalnoMex.Utilities.CheckMinMaxValue(Value, Min, Max) Then
                        dg_table(row_num, col_num) = dg_table(row_num, col_num)
                        help_array(row_num, col_num) = dg_table(row_num, col_num)
                    Else
                        DalnoMex.Utilities.ShowMinMaxMsg(Language("PPE_Message3"), Min, Max)
                        dg_table(row_num, col_num) = help_array(row_num, col_num)
                    End If
                    Exit Sub
                Case Else
            End Select

            ' Of the grid's three columns, only column 0 reaches this shared check, using the day
            ' range 0 to 999.
            If DalnoMex.Utilities.CheckMinMaxValue(Value, Min, Max) Then
                dg_table(row_num, col_num) = Value
                help_array(row_num, col_num) = dg_table(row_num, col_num)
            Else
                DalnoMex.Utilities.ShowMinMaxMsg(Language("PPE_Message3"), Min, Max)
                dg_table(row_num, col_num) = help_array(row_num, col_num)
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdCurve::ValueValidationVer1")
        End Try

    End Sub
    ''' <summary>
    ''' Computes the lower-grid value for one weight column at the current growth day. Before the
    ''' first row's day it takes row 0's value. Otherwise it finds the last row whose day is nonzero
    ''' and not above m_intGrowthDay, then interpolates linearly toward the next row, adding the day
    ''' fraction from the time object. The result is passed to the view through
    ''' m_objUpdateLowerGridMethod.
    ''' </summary>
    Private Sub UpdateDownGrid(ByVal col_num As Integer, ByVal TheGridDt As System.Data.DataTable)

        Dim MyDg_table As DalnoMex.GridProperties
        Dim i As Integer

        Try
            m_objDtForDownGrid.Rows(0)(0) = Language("PPE_Now")
            ' Kilograms use two decimals and other units three; the two branches are otherwise the
            ' same.
            If WeightUnit = DalnoMex.WeightUnits.KG Then

                If m_intGrowthDay < TheGridDt.Rows(0)(0) Then
                    m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.00}", TheGridDt.Rows(0)(col_num))
                Else
                    ' Searching down from row 30, rows with day 0 count as empty and are skipped;
                    ' the loop stops at i = 1, so row 0 is the fallback even when it matches
                    ' neither test.
                    i = 30
                    While i > 1 And (m_intGrowthDay < TheGridDt.Rows(i - 1)(0) Or TheGridDt.Rows(i - 1)(0) = 0)
                        i = i - 1
                    End While
                    m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.00}", TheGridDt.Rows(i - 1)(col_num))
                    If i < 30 Then
                        ' Interpolates only when the next row's weight is positive and the day gap
                        ' is nonzero, which also avoids division by zero. Example: days 7 and 14
                        ' with weights 0.20 and 0.48, growth day 10 and GetTime 720 give 0.20 +
                        ' 0.28 × (10 + 0.5 − 7) / 7 = 0.34.
                        If TheGridDt.Rows(i)(col_num) > 0 And TheGridDt.Rows(i)(0) - TheGridDt.Rows(i - 1)(0) Then
                            m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.00}", _
                                               m_objDtForDownGrid.Rows(0)(col_num) + _
                                               (TheGridDt.Rows(i)(col_num) - TheGridDt.Rows(i - 1)(col_num)) * _
                                               (m_intGrowthDay + m_objTime.GetTime / 1440 - TheGridDt.Rows(i - 1)(0)) / _
                                               (TheGridDt.Rows(i)(0) - TheGridDt.Rows(i - 1)(0)))
                        End If
                    End If
                    ' If the result is still zero, earlier rows are tried in turn until a nonzero
                    ' value is found or row 0 has been used.
                    While m_objDtForDownGrid.Rows(0)(col_num) = 0 And i > 0
                        m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.00}", TheGridDt.Rows(i - 1)(col_num))
                        i = i - 1
                    End While
                End If
            Else
                If m_intGrowthDay < TheGridDt.Rows(0)(0) Then
                    m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.000}", TheGridDt.Rows(0)(col_num))
                Else
                    i = 30
                    While i > 1 And (m_intGrowthDay < TheGridDt.Rows(i - 1)(0) Or TheGridDt.Rows(i - 1)(0) = 0)
                        i = i - 1
                    End While
                    m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.000}", TheGridDt.Rows(i - 1)(col_num))
                    If i < 30 Then
                        If TheGridDt.Rows(i)(col_num) > 0 And TheGridDt.Rows(i)(0) - TheGridDt.Rows(i - 1)(0) Then
                            m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.000}", m_objDtForDownGrid.Rows(0)(col_num) + (TheGridDt.Rows(i)(col_num) - TheGridDt.Rows(i - 1)(col_num)) * (m_intGrowthDay + m_objTime.GetTime / 1440 - TheGridDt.Rows(i - 1)(0)) / (TheGridDt.Rows(i)(0) - TheGridDt.Rows(i - 1)(0)))
                        End If
                    End If
                    While m_objDtForDownGrid.Rows(0)(col_num) = 0 And i > 0
                        m_objDtForDownGrid.Rows(0)(col_num) = String.Format("{0:0.000}", TheGridDt.Rows(i - 1)(col_num))
                        i = i - 1
                    End While
                End If
            End If
            MyDg_table.Data = m_objDtForDownGrid
            m_objUpdateLowerGridMethod.Invoke(MyDg_table)
        Catch ex As Exception
            MessageBox.Show(ex.Message, "BirdCurve::ValueValidationDownGrid")
        End Try
    End Sub
#Region "Chart"
    Public Overrides Function LoadChart(ByRef dg_table As DalnoMex.datagridTable, ByVal file_path As String, ByVal form_title As String) As Boolean

        m_objChart = Nothing

        Dim obDt As New System.Data.DataTable
        Dim i As Integer
        i = 0

        ' The chart gets a copy of the grid's table, so changes reach the grid only through
        ' ChangeChartValues.
        obDt = dg_table.GetDataTable.Copy
        ' Counts the leading rows whose day strictly increases and stops at the first row that
        ' does not. With days 0, 7, 14, 0 the count is 3, and that count is passed to the chart.
        For j = 0 To obDt.Rows.Count - 1
            If j = 0 Then
                i = i + 1
            ElseIf Val(obDt.Rows(j)(0)) > Val(obDt.Rows(j - 1)(0)) Then
                i = i + 1
            Else
                Exit For
            End If
        Next

        m_objChart = New ZalviNo.Chart(obDt, form_title, i, file_path, Me.TableCaption(), table_index.BirdCurve, 0)
        m_objChart.Language = LangCollection
        m_objChart.AllowUpdateChart = True
        ' The axis top matches the 0 to 99 limit that ValueValidationVer1 applies to both weight
        ' columns.
        m_objChart.MaxYAxis = 99
        m_objChart.InitializeChart()

        ' Series formats follow the unit, two decimals for kilograms and three otherwise;
        ' ChangeChartValues compares and writes values using these formats.
        For j = 0 To m_objChart.NumberOfSeries - 1
            If weight_unit = DalnoMex.WeightUnits.KG Then
                m_objChart.SeriesFormat(j) = "0.00"
            Else
                m_objChart.SeriesFormat(j) = "0.000"
            End If

        Next
        my_dt = dg_table
        ' Each mouse release on the chart runs ChangeChartValues, which writes a dragged point
        ' back into my_dt.
        AddHandler m_objChart.ActiveChart.MouseUp, New MouseEventHandler(AddressOf ChangeChartValues)
        m_objChart.ShowChart()
        Return True

    End Function
    ''' <summary>
    ''' Series i corresponds to grid column i + 1. It finds the first enabled series point whose
    ''' formatted value differs from its grid cell, writes it to the grid and validates it, stopping
    ''' after that one change. It then copies every grid value back into every point, so a value
    ''' that validation rejected and reverted snaps back on the chart.
    ''' </summary>
    Private Sub ChangeChartValues(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim chrt As Dundas.Charting.WinControl.Chart = CType(sender, Dundas.Charting.WinControl.Chart)
        Dim i, j As Integer
        Dim flag As Boolean = False
        For i = 0 To chrt.Series.Count - 1
            If chrt.Series(i).Enabled Then
                Dim dcollection As Dundas.Charting.WinControl.DataPointCollection = chrt.Series(i).Points
                For j = 0 To dcollection.Count - 1
                    Dim d As Dundas.Charting.WinControl.DataPoint = dcollection(j)
                    Dim y = d.YValues
                    ' The comparison is by formatted string, so changes smaller than the series
                    ' precision do not count as edits.
                    If my_dt(j, i + 1) <> String.Format("{0:" & m_objChart.SeriesFormat(i) & "}", y(0)) Then
                        my_dt(j, i + 1) = String.Format("{0:" & m_objChart.SeriesFormat(i) & "}", y(0))
                        Call ValueValidation(j, i + 1, my_dt)

                        flag = True
                        Exit For

                    End If

                Next
            End If
            If flag Then
                Exit For
            End If
        Next

        For i = 0 To chrt.Series.Count - 1
            For j = 0 To chrt.Series(i).Points.Count - 1
                Dim p As Dundas.Charting.WinControl.DataPoint = chrt.Series(i).Points(j)
                p.YValues(0) = my_dt(j, i + 1)

            Next
        Next
        ' The chart is redrawn only when a cell was changed.
        If flag Then
            chrt.Invalidate()
        End If
    End Sub
#End Region

End Class
