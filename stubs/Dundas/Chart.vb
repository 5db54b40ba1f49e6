' Stand-in for the Dundas chart control (Dundas.Charting.WinControl.Chart): a Control that paints
' its titles, legend, axes with grid and labels, and series (lines, areas, columns, points) plainly
' with GDI+, flat (3D settings are kept but not drawn).
Namespace Dundas.Charting.WinControl

    Public Class Chart
        Inherits Control

        ''' <summary>
        ''' Series with no Color set take colors from this fixed eight-color list by their index in
        ''' Series, wrapping after eight, rather than from Dundas's own palettes.
        ''' </summary>
        Private Shared ReadOnly s_arrPalette() As Color = {Color.Red, Color.Green, Color.Blue, Color.Orange, Color.Purple, Color.Brown, Color.Teal, Color.Magenta}

        Public ReadOnly Property ChartAreas As New ChartAreaCollection
        Public ReadOnly Property Series As SeriesCollection
        Public ReadOnly Property Legends As New LegendCollection
        Public ReadOnly Property Titles As New TitleCollection
        Public Property BackGradientEndColor As Color = Color.Empty
        ' the points as last drawn, for HitTest
        Private m_lstDrawn As New List(Of Tuple(Of Series, Integer, PointF))

        Public Sub New()
            Series = New SeriesCollection(Me)
            BackColor = Color.White
            DoubleBuffered = True
            SetStyle(ControlStyles.ResizeRedraw, True)
        End Sub

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Draw(e.Graphics, New RectangleF(0, 0, ClientSize.Width, ClientSize.Height))
        End Sub

        Private Function SeriesColor(ByVal objSeries As Series) As Color
            If Not objSeries.Color.IsEmpty Then Return objSeries.Color
            Return s_arrPalette(Math.Max(0, Series.IndexOf(objSeries)) Mod s_arrPalette.Length)
        End Function

        ''' <summary>The drawn data point within 6 pixels of (x, y), if any.</summary>
        Public Function HitTest(ByVal x As Integer, ByVal y As Integer) As HitTestResult
            ' Only drawn data points within 6 pixels are found here. Any other position, including
            ' axes, legend, titles or an empty plot, gives ChartElementType.Nothing with
            ' PointIndex -1, whereas Dundas also reports those chart elements.
            Dim objResult As New HitTestResult
            Dim dblBest As Double = 6
            For Each objDrawn In m_lstDrawn
                Dim dblDistance As Double = Math.Sqrt((objDrawn.Item3.X - x) ^ 2 + (objDrawn.Item3.Y - y) ^ 2)
                If dblDistance <= dblBest Then
                    dblBest = dblDistance
                    objResult.ChartElementType = ChartElementType.DataPoint
                    objResult.Series = objDrawn.Item1
                    objResult.PointIndex = objDrawn.Item2
                End If
            Next
            Return objResult
        End Function

        Private Shared Sub SetScale(ByVal objAxis As Axis, ByVal sngPixelLow As Single, ByVal sngPixelHigh As Single, ByVal dblLow As Double, ByVal dblHigh As Double)
            objAxis.PixelLow = sngPixelLow : objAxis.PixelHigh = sngPixelHigh
            objAxis.ValueLow = dblLow : objAxis.ValueHigh = dblHigh
        End Sub

        Private Sub Draw(ByVal g As Graphics, ByVal rectChart As RectangleF)
            m_lstDrawn.Clear()
            If rectChart.Width < 10 OrElse rectChart.Height < 10 Then Exit Sub
            g.SmoothingMode = SmoothingMode.AntiAlias
            If BackGradientEndColor.IsEmpty Then
                g.Clear(BackColor)
            Else
                Using brBack As New LinearGradientBrush(rectChart, BackColor, BackGradientEndColor, LinearGradientMode.Vertical)
                    g.FillRectangle(brBack, rectChart)
                End Using
            End If

            ' titles, stacked from the top
            Dim rectRest As RectangleF = RectangleF.Inflate(rectChart, -5, -5)
            For Each objTitle As Title In Titles
                Dim szText As SizeF = g.MeasureString(objTitle.Text, objTitle.Font)
                Dim sngX As Single = rectRest.X + (rectRest.Width - szText.Width) / 2
                If Not objTitle.ShadowColor.IsEmpty AndAlso objTitle.ShadowOffset > 0 Then
                    Using brShadow As New SolidBrush(objTitle.ShadowColor)
                        g.DrawString(objTitle.Text, objTitle.Font, brShadow, sngX + objTitle.ShadowOffset, rectRest.Y + objTitle.ShadowOffset)
                    End Using
                End If
                ' Every title is centered and drawn in black, because Title.Alignment is never
                ' read here; Dundas places the title by its Alignment.
                g.DrawString(objTitle.Text, objTitle.Font, Brushes.Black, sngX, rectRest.Y)
                rectRest.Y += szText.Height + 4 : rectRest.Height -= szText.Height + 4
            Next

            ' Only the first legend is drawn, and its DockInsideChartArea and DockToChartArea are
            ' not read, so it always sits against the chart's free space outside the areas. Dundas
            ' draws every enabled legend and can dock one inside a named chart area.
            If Legends.Count > 0 AndAlso Legends(0).Enabled Then rectRest = DrawLegend(g, Legends(0), rectRest)

            For Each objArea As ChartArea In ChartAreas
                If objArea.Visible Then DrawArea(g, objArea, objArea.Position.Place(rectRest))
            Next
        End Sub

        ''' <summary>Draws the legend docked to one side of rectFree and gives back what is left.</summary>
        Private Function DrawLegend(ByVal g As Graphics, ByVal objLegend As Legend, ByVal rectFree As RectangleF) As RectangleF
            Dim lstShown As New List(Of Series)
            For Each objSeries As Series In Series
                If objSeries.Enabled AndAlso objSeries.ShowInLegend Then lstShown.Add(objSeries)
            Next
            If lstShown.Count = 0 Then Return rectFree

            Dim sngRow As Single = Font.GetHeight(g) + 4
            Dim sngItem As Single = 0
            For Each objSeries As Series In lstShown
                sngItem = Math.Max(sngItem, g.MeasureString(objSeries.Name, Font).Width + 26)
            Next
            Dim blnVertical As Boolean = objLegend.Docking = LegendDocking.Left OrElse objLegend.Docking = LegendDocking.Right
            Dim intPerRow As Integer = If(blnVertical, 1, Math.Max(1, CInt(Math.Floor(rectFree.Width / sngItem))))
            Dim intRows As Integer = CInt(Math.Ceiling(lstShown.Count / intPerRow))
            Dim szBox As New SizeF(sngItem * Math.Min(intPerRow, lstShown.Count) + 8, sngRow * intRows + 8)
            Dim ptBox As PointF
            Select Case objLegend.Docking
                Case LegendDocking.Top
                    ptBox = New PointF(rectFree.X + (rectFree.Width - szBox.Width) / 2, rectFree.Y)
                    rectFree.Y += szBox.Height + 4 : rectFree.Height -= szBox.Height + 4
                Case LegendDocking.Bottom
                    ptBox = New PointF(rectFree.X + (rectFree.Width - szBox.Width) / 2, rectFree.Bottom - szBox.Height)
                    rectFree.Height -= szBox.Height + 4
                Case LegendDocking.Left
                    ptBox = New PointF(rectFree.X, rectFree.Y + (rectFree.Height - szBox.Height) / 2)
                    rectFree.X += szBox.Width + 4 : rectFree.Width -= szBox.Width + 4
                Case Else
                    ptBox = New PointF(rectFree.Right - szBox.Width, rectFree.Y + (rectFree.Height - szBox.Height) / 2)
                    rectFree.Width -= szBox.Width + 4
            End Select
            g.FillRectangle(Brushes.White, ptBox.X, ptBox.Y, szBox.Width, szBox.Height)
            g.DrawRectangle(Pens.Black, ptBox.X, ptBox.Y, szBox.Width, szBox.Height)
            For i As Integer = 0 To lstShown.Count - 1
                Dim sngX As Single = ptBox.X + 4 + (i Mod intPerRow) * sngItem
                Dim sngY As Single = ptBox.Y + 4 + (i \ intPerRow) * sngRow
                Using brSeries As New SolidBrush(SeriesColor(lstShown(i)))
                    g.FillRectangle(brSeries, sngX, sngY + 3, 18, sngRow - 8)
                End Using
                g.DrawString(lstShown(i).Name, Font, Brushes.Black, sngX + 22, sngY)
            Next
            Return rectFree
        End Function

        ''' <summary>The series of an area; series naming no existing area belong to the first.</summary>
        Private Function AreaSeries(ByVal objArea As ChartArea) As List(Of Series)
            Dim lstSeries As New List(Of Series)
            For Each objSeries As Series In Series
                Dim objOwn As ChartArea = ChartAreas(0)
                For Each objFind As ChartArea In ChartAreas
                    If objFind.Name = objSeries.ChartArea Then objOwn = objFind
                Next
                If objOwn Is objArea AndAlso objSeries.Enabled Then lstSeries.Add(objSeries)
            Next
            Return lstSeries
        End Function

        ''' <summary>All points with no X value are placed by index (1, 2, ...), as text X values are.</summary>
        Private Shared Function IsIndexed(ByVal objSeries As Series) As Boolean
            For Each objPoint As DataPoint In objSeries.Points
                If objPoint.XValue <> 0 Then Return False
            Next
            Return True
        End Function

        Private Shared Function PointX(ByVal objSeries As Series, ByVal i As Integer, ByVal blnIndexed As Boolean) As Double
            If blnIndexed Then Return i + 1
            Return objSeries.Points(i).XValue
        End Function

        ''' <summary>The shown range of an axis: its limits (or the data's) narrowed by its view.</summary>
        Private Shared Sub AxisRange(ByVal objAxis As Axis, ByVal dblDataMin As Double, ByVal dblDataMax As Double, ByVal blnZero As Boolean, ByRef dblMin As Double, ByRef dblMax As Double)
            If Double.IsInfinity(dblDataMin) Then dblDataMin = 0 : dblDataMax = 10
            If blnZero Then dblDataMin = Math.Min(0, dblDataMin) : dblDataMax = Math.Max(0, dblDataMax)
            dblMin = If(Double.IsNaN(objAxis.Minimum), dblDataMin, objAxis.Minimum)
            dblMax = If(Double.IsNaN(objAxis.Maximum), dblDataMax, objAxis.Maximum)
            If Not Double.IsNaN(objAxis.View.Size) AndAlso objAxis.View.Size > 0 Then
                If Not Double.IsNaN(objAxis.View.Position) Then dblMin = objAxis.View.Position
                dblMax = Math.Min(dblMax, dblMin + objAxis.View.Size)
            End If
            If dblMax <= dblMin Then dblMax = dblMin + 1
        End Sub

        ''' <summary>The axis interval, or a round step giving about 8 marks when it is unset or too fine.</summary>
        Private Shared Function StepOf(ByVal objAxis As Axis, ByVal dblRange As Double) As Double
            Dim dblStep As Double = objAxis.Interval
            ' A set Interval is kept only while it gives at most 25 marks, and a finer one is
            ' replaced by an automatic round step, whereas Dundas uses the set interval as given.
            If dblStep > 0 AndAlso dblRange / dblStep <= 25 Then Return dblStep
            Dim dblRaw As Double = dblRange / 8
            Dim dblPow As Double = Math.Pow(10, Math.Floor(Math.Log10(dblRaw)))
            For Each dblMul As Double In New Double() {1, 2, 5, 10}
                If dblPow * dblMul >= dblRaw Then Return dblPow * dblMul
            Next
            Return dblPow * 10
        End Function

        Private Sub DrawArea(ByVal g As Graphics, ByVal objArea As ChartArea, ByVal rectArea As RectangleF)
            Dim lstSeries As List(Of Series) = AreaSeries(objArea)
            Dim lstPrimary As New List(Of Series), lstSecondary As New List(Of Series)
            Dim dblXMin As Double = Double.PositiveInfinity, dblXMax As Double = Double.NegativeInfinity
            Dim dblYMin As Double = Double.PositiveInfinity, dblYMax As Double = Double.NegativeInfinity
            Dim dblY2Min As Double = Double.PositiveInfinity, dblY2Max As Double = Double.NegativeInfinity
            Dim blnTimeX As Boolean = False, blnColumns As Boolean = False
            For Each objSeries As Series In lstSeries
                Dim blnIndexed As Boolean = IsIndexed(objSeries)
                blnTimeX = blnTimeX OrElse objSeries.XValueType = ChartValueTypes.Time
                blnColumns = blnColumns OrElse objSeries.Type = SeriesChartType.Column OrElse objSeries.Type = SeriesChartType.Bar
                If objSeries.YAxisType = AxisType.Secondary Then lstSecondary.Add(objSeries) Else lstPrimary.Add(objSeries)
                For i As Integer = 0 To objSeries.Points.Count - 1
                    Dim dblX As Double = PointX(objSeries, i, blnIndexed), dblY As Double = objSeries.Points(i).YValues(0)
                    dblXMin = Math.Min(dblXMin, dblX) : dblXMax = Math.Max(dblXMax, dblX)
                    If objSeries.YAxisType = AxisType.Secondary Then
                        dblY2Min = Math.Min(dblY2Min, dblY) : dblY2Max = Math.Max(dblY2Max, dblY)
                    Else
                        dblYMin = Math.Min(dblYMin, dblY) : dblYMax = Math.Max(dblYMax, dblY)
                    End If
                Next
            Next
            If objArea.AxisX.Margin OrElse blnColumns Then dblXMin -= 0.5 : dblXMax += 0.5

            Dim dblX0, dblX1, dblY0, dblY1, dblS0, dblS1 As Double
            AxisRange(objArea.AxisX, dblXMin, dblXMax, False, dblX0, dblX1)
            If Not (Double.IsNaN(objArea.AxisX.View.Size) OrElse Double.IsNaN(objArea.AxisX.View.Position)) Then
                dblX0 -= 0.5 : dblX1 += 0.5
            End If
            AxisRange(objArea.AxisY, dblYMin, dblYMax, objArea.AxisY.StartFromZero, dblY0, dblY1)
            AxisRange(objArea.AxisY2, dblY2Min, dblY2Max, objArea.AxisY.StartFromZero, dblS0, dblS1)

            ' plot rectangle: room for labels and titles unless an inner plot position is set
            Dim rectPlot As RectangleF
            If objArea.InnerPlotPosition.Auto Then
                Dim sngLeft As Single = 50 + If(objArea.AxisY.Title = "", 0, 20)
                Dim sngBottom As Single = 3 * Font.GetHeight(g) + 8 + If(objArea.AxisX.Title = "", 0, objArea.AxisX.TitleFont.GetHeight(g) + 4)
                Dim sngRight As Single = If(lstSecondary.Count > 0, 50, 15)
                rectPlot = New RectangleF(rectArea.X + sngLeft, rectArea.Y + 10, rectArea.Width - sngLeft - sngRight, rectArea.Height - sngBottom - 10)
            Else
                rectPlot = objArea.InnerPlotPosition.Place(rectArea)
            End If
            If rectPlot.Width < 10 OrElse rectPlot.Height < 10 Then Exit Sub

            ' The area's BackGradientType is not read, so the plot is always filled with BackColor
            ' alone; Dundas paints a gradient background when a gradient type is set.
            Using brArea As New SolidBrush(objArea.BackColor)
                g.FillRectangle(brArea, rectPlot)
            End Using
            SetScale(objArea.AxisX, rectPlot.X, rectPlot.Right, dblX0, dblX1)
            SetScale(objArea.AxisY, rectPlot.Bottom, rectPlot.Y, dblY0, dblY1)
            SetScale(objArea.AxisY2, rectPlot.Bottom, rectPlot.Y, dblS0, dblS1)
            Dim fnMapX = Function(dblX As Double) CSng(rectPlot.X + (dblX - dblX0) / (dblX1 - dblX0) * rectPlot.Width)
            Dim fnMapY = Function(dblY As Double, dblLow As Double, dblHigh As Double) CSng(rectPlot.Bottom - (Math.Max(dblLow, Math.Min(dblHigh, dblY)) - dblLow) / (dblHigh - dblLow) * rectPlot.Height)

            ' Y axis marks and grid
            Dim dblStep As Double = StepOf(objArea.AxisY, dblY1 - dblY0)
            Dim dblMark As Double = Math.Ceiling(dblY0 / dblStep - 0.000001) * dblStep
            While dblMark <= dblY1 + dblStep * 0.000001
                Dim sngY As Single = fnMapY(dblMark, dblY0, dblY1)
                If objArea.AxisY.MajorGrid.Enabled Then g.DrawLine(Pens.LightGray, rectPlot.X, sngY, rectPlot.Right, sngY)
                If objArea.AxisY.LabelStyle.Enabled Then
                    Dim strMark As String = Math.Round(dblMark, 6).ToString()
                    Dim szMark As SizeF = g.MeasureString(strMark, Font)
                    g.DrawString(strMark, Font, Brushes.Black, rectPlot.X - szMark.Width - 4, sngY - szMark.Height / 2)
                End If
                dblMark += dblStep
            End While
            If lstSecondary.Count > 0 Then
                dblStep = StepOf(objArea.AxisY2, dblS1 - dblS0)
                dblMark = Math.Ceiling(dblS0 / dblStep - 0.000001) * dblStep
                While dblMark <= dblS1 + dblStep * 0.000001
                    g.DrawString(Math.Round(dblMark, 6).ToString(), Font, Brushes.Black, rectPlot.Right + 4, fnMapY(dblMark, dblS0, dblS1) - Font.GetHeight(g) / 2)
                    dblMark += dblStep
                End While
            End If

            ' X axis marks: the point texts (indexed), times, or numbers
            Dim objFirst As Series = If(lstSeries.Count > 0, lstSeries(0), Nothing)
            dblStep = If(blnTimeX, (dblX1 - dblX0) / 6, StepOf(objArea.AxisX, dblX1 - dblX0))
            If Not blnTimeX AndAlso objFirst IsNot Nothing AndAlso IsIndexed(objFirst) Then dblStep = Math.Max(1, Math.Ceiling(dblStep))
            dblMark = If(blnTimeX, dblX0, Math.Ceiling(dblX0 / dblStep - 0.000001) * dblStep)
            While dblMark <= dblX1 + dblStep * 0.000001
                Dim sngX As Single = fnMapX(dblMark)
                Dim strMark As String = Math.Round(dblMark, 6).ToString()
                If blnTimeX Then
                    strMark = DateTime.FromOADate(dblMark).ToString("HH:mm:ss")
                ElseIf objFirst IsNot Nothing AndAlso IsIndexed(objFirst) Then
                    Dim intIndex As Integer = CInt(Math.Round(dblMark)) - 1
                    strMark = If(intIndex >= 0 AndAlso intIndex < objFirst.Points.Count AndAlso objFirst.Points(intIndex).AxisLabel <> "", objFirst.Points(intIndex).AxisLabel, If(intIndex >= 0 AndAlso intIndex < objFirst.Points.Count, CStr(intIndex + 1), ""))
                End If
                If objArea.AxisX.MajorGrid.Enabled Then g.DrawLine(Pens.LightGray, sngX, rectPlot.Y, sngX, rectPlot.Bottom)
                If objArea.AxisX.LabelStyle.Enabled AndAlso strMark <> "" Then
                    Dim szMark As SizeF = g.MeasureString(strMark, Font)
                    g.DrawString(strMark, Font, Brushes.Black, sngX - szMark.Width / 2, rectPlot.Bottom + 4)
                End If
                dblMark += dblStep
            End While

            ' axis lines and titles
            If objArea.AxisX.LineColor.A > 0 AndAlso objArea.AxisX.LineWidth > 0 Then
                Using penAxis As New Pen(objArea.AxisX.LineColor, objArea.AxisX.LineWidth)
                    g.DrawLine(penAxis, rectPlot.X, rectPlot.Bottom, rectPlot.Right, rectPlot.Bottom)
                End Using
            End If
            If objArea.AxisY.LineColor.A > 0 AndAlso objArea.AxisY.LineWidth > 0 Then
                Using penAxis As New Pen(objArea.AxisY.LineColor, objArea.AxisY.LineWidth)
                    g.DrawLine(penAxis, rectPlot.X, rectPlot.Y, rectPlot.X, rectPlot.Bottom)
                End Using
            End If
            If objArea.AxisX.Title <> "" Then
                Using brTitle As New SolidBrush(objArea.AxisX.TitleColor)
                    Dim szTitle As SizeF = g.MeasureString(objArea.AxisX.Title, objArea.AxisX.TitleFont)
                    g.DrawString(objArea.AxisX.Title, objArea.AxisX.TitleFont, brTitle, rectPlot.X + (rectPlot.Width - szTitle.Width) / 2, rectArea.Bottom - szTitle.Height)
                End Using
            End If
            If objArea.AxisY.Title <> "" Then
                Using brTitle As New SolidBrush(objArea.AxisY.TitleColor), sfVertical As New StringFormat(StringFormatFlags.DirectionVertical)
                    g.DrawString(objArea.AxisY.Title, objArea.AxisY.TitleFont, brTitle, rectArea.X, rectPlot.Y, sfVertical)
                End Using
            End If

            ' the series, clipped to the plot
            Dim rgnOld As Region = g.Clip
            g.SetClip(rectPlot)
            Dim intColumn As Integer = 0, intColumns As Integer = 0
            For Each objSeries As Series In lstSeries
                If objSeries.Type = SeriesChartType.Column OrElse objSeries.Type = SeriesChartType.Bar Then intColumns += 1
            Next
            For Each objSeries As Series In lstSeries
                Dim blnSecondary As Boolean = objSeries.YAxisType = AxisType.Secondary
                Dim dblLow As Double = If(blnSecondary, dblS0, dblY0), dblHigh As Double = If(blnSecondary, dblS1, dblY1)
                Dim blnIndexed As Boolean = IsIndexed(objSeries)
                Dim arrPt(objSeries.Points.Count - 1) As PointF
                For i As Integer = 0 To objSeries.Points.Count - 1
                    arrPt(i) = New PointF(fnMapX(PointX(objSeries, i, blnIndexed)), fnMapY(objSeries.Points(i).YValues(0), dblLow, dblHigh))
                    If RectangleF.Inflate(rectPlot, 1, 1).Contains(arrPt(i)) Then m_lstDrawn.Add(Tuple.Create(objSeries, i, arrPt(i)))
                Next
                Dim clrSeries As Color = SeriesColor(objSeries)
                Dim sngBase As Single = fnMapY(0, dblLow, dblHigh)
                Using penSeries As New Pen(clrSeries, Math.Max(1, objSeries.BorderWidth)), brSeries As New SolidBrush(clrSeries)
                    Select Case objSeries.Type
                        Case SeriesChartType.Line
                            If arrPt.Length > 1 Then g.DrawLines(penSeries, arrPt)
                        Case SeriesChartType.Spline
                            If arrPt.Length > 1 Then g.DrawCurve(penSeries, arrPt)
                        Case SeriesChartType.StepLine
                            For i As Integer = 1 To arrPt.Length - 1
                                g.DrawLine(penSeries, arrPt(i - 1).X, arrPt(i - 1).Y, arrPt(i).X, arrPt(i - 1).Y)
                                g.DrawLine(penSeries, arrPt(i).X, arrPt(i - 1).Y, arrPt(i).X, arrPt(i).Y)
                            Next
                        Case SeriesChartType.Area
                            If arrPt.Length > 1 Then
                                Dim lstPoly As New List(Of PointF)(arrPt)
                                lstPoly.Add(New PointF(arrPt(arrPt.Length - 1).X, sngBase))
                                lstPoly.Add(New PointF(arrPt(0).X, sngBase))
                                Using brArea As New SolidBrush(Color.FromArgb(Math.Min(180, CInt(clrSeries.A)), clrSeries))
                                    g.FillPolygon(brArea, lstPoly.ToArray())
                                End Using
                            End If
                        ' Bar is drawn here as vertical columns exactly like Column; in Dundas a
                        ' Bar series draws horizontal bars along a swapped axis layout.
                        Case SeriesChartType.Column, SeriesChartType.Bar
                            Dim sngSlot As Single = CSng(rectPlot.Width / (dblX1 - dblX0) * 0.8 / Math.Max(1, intColumns))
                            Dim sngWidth As Single = sngSlot
                            Dim sngPixels As Single
                            If Single.TryParse(objSeries("PixelPointWidth"), sngPixels) AndAlso sngPixels > 0 Then sngWidth = Math.Min(sngSlot, sngPixels)
                            For Each pt As PointF In arrPt
                                Dim sngLeft As Single = pt.X - sngSlot * intColumns / 2 + sngSlot * intColumn + (sngSlot - sngWidth) / 2
                                g.FillRectangle(brSeries, sngLeft, Math.Min(pt.Y, sngBase), sngWidth, Math.Abs(sngBase - pt.Y))
                            Next
                            intColumn += 1
                    End Select
                    For i As Integer = 0 To arrPt.Length - 1
                        Dim objPoint As DataPoint = objSeries.Points(i)
                        Dim enmMarker As MarkerStyle = If(objPoint.MarkerStyle <> MarkerStyle.None, objPoint.MarkerStyle, objSeries.MarkerStyle)
                        ' Bubble points are drawn as plain circles of MarkerSize; Dundas sizes
                        ' each bubble from the point's second Y value.
                        If enmMarker = MarkerStyle.None AndAlso (objSeries.Type = SeriesChartType.Point OrElse objSeries.Type = SeriesChartType.Bubble) Then enmMarker = MarkerStyle.Circle
                        If enmMarker <> MarkerStyle.None Then
                            Dim sngSize As Single = Math.Max(3, objSeries.MarkerSize)
                            g.FillEllipse(brSeries, arrPt(i).X - sngSize / 2, arrPt(i).Y - sngSize / 2, sngSize, sngSize)
                        End If
                        If objSeries.ShowLabelAsValue OrElse objPoint.ShowLabelAsValue Then
                            Dim strValue As String = objPoint.YValues(0).ToString(If(objSeries.LabelFormat = "", "G", objSeries.LabelFormat))
                            Dim szValue As SizeF = g.MeasureString(strValue, Font)
                            g.DrawString(strValue, Font, Brushes.Black, arrPt(i).X - szValue.Width / 2, arrPt(i).Y - szValue.Height - 2)
                        End If
                    Next
                End Using
            Next
            g.Clip = rgnOld
            If objArea.BorderColor.A > 0 Then
                Using penBorder As New Pen(objArea.BorderColor)
                    g.DrawRectangle(penBorder, rectPlot.X, rectPlot.Y, rectPlot.Width, rectPlot.Height)
                End Using
            End If
        End Sub

    End Class

End Namespace
