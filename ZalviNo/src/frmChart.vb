' Shows the owner's chart in a window and keeps its view settings (3D, 2D zoom, graph type, window
' placement) in the owner's TableProperties. Load copies those settings into the controls, and
' each control's handler applies its value to the chart and writes it back to the owner. Closing
' stops the owner's real-time thread, stores the window placement and saves both the table
' properties and the site settings. On charts that allow updates, mouse down, move and up together
' drag a data point's first Y value with the cursor.
Imports Dundas.Charting.WinControl

''' <summary>
''' The chart window of a ZalviNo.Chart: the chart itself, a bar with 3D, 2D zoom and graph type,
''' a scroll bar over the X axis, and the chart's Properties menu.
''' </summary>
Friend Class frmChart

    Private m_objOwner As Global.ZalviNo.Chart
    Private m_strChartTitle As String = ""
    ' the point being dragged, on charts whose values may be changed (AllowUpdateChart)
    Private m_objDragSeries As Series
    Private m_intDragPoint As Integer
    ' Series types by Chart.GraphType, in the order of cmbGraphType's items.
    Private Shared ReadOnly m_arrGraphTypes() As SeriesChartType = {SeriesChartType.Line, SeriesChartType.Area, SeriesChartType.Bar, SeriesChartType.Column, SeriesChartType.Point, SeriesChartType.Bubble, SeriesChartType.StepLine, SeriesChartType.Spline}

    Public Sub New(ByVal owner As Global.ZalviNo.Chart)
        m_objOwner = owner
        InitializeComponent()
        ' The chart area is named "Default", and one legend is added here.
        Chart.ChartAreas.Add("Default")
        Chart.Legends.Add(New Legend)
        For Each strName As String In [Enum].GetNames(GetType(Global.ZalviNo.Chart.GraphType))
            ' Each enum name is shown without its "GraphType_" prefix, so a name GraphType_X would
            ' appear as X.
            cmbGraphType.Items.Add(strName.Replace("GraphType_", ""))
        Next
    End Sub

    Public Property ChartTitle() As String
        Get
            Return m_strChartTitle
        End Get
        Set(ByVal value As String)
            m_strChartTitle = value
        End Set
    End Property

    ''' <summary>Fits the Y axis again to the series now shown.</summary>
    Public Sub calc_chart_Start_End_point()
        m_objOwner.calc_chart_Start_End_point()
        Chart.Invalidate()
    End Sub

    Private Sub frmChart_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim table_property As Table_Properties = m_objOwner.TableProperties
        chk3D.Checked = table_property.enable_3d_mode
        chk2DZoom.Checked = table_property.enable_2D_zoom
        ' An out-of-range stored type leaves the combo unselected and the series types unchanged;
        ' a valid one raises SelectedIndexChanged, which applies that type to every series.
        If table_property.graph_type >= 0 And table_property.graph_type < cmbGraphType.Items.Count Then cmbGraphType.SelectedIndex = table_property.graph_type
        ' A width of zero means no placement was ever saved, so the designer's default location
        ' and size are kept.
        If table_property.form_set.form_size.Width > 0 Then
            Location = table_property.form_set.form_location
            Size = table_property.form_set.form_size
            WindowState = table_property.form_set.form_state
        End If
    End Sub

    Private Sub frmChart_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' A live chart's feed thread must stop before the chart is gone.
        m_objOwner.StopRealTimeThread()
        Dim table_property As Table_Properties = m_objOwner.TableProperties
        table_property.form_set.form_state = WindowState
        ' Bounds are saved only in the Normal state, so a maximized or minimized window does not
        ' overwrite the size that is restored next time.
        If WindowState = FormWindowState.Normal Then
            table_property.form_set.form_location = Location
            table_property.form_set.form_size = Size
        End If
        ' The properties are read, changed and assigned back to the owner, the same pattern each
        ' handler here uses.
        m_objOwner.TableProperties = table_property
        m_objOwner.save_table_properties(table_property)
        cXml.SerializeObjectToXMLFile(GetType(Site_Settings), m_objOwner.SiteSettings, m_objOwner.SettingsFile)
    End Sub

    Private Sub chk3D_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk3D.CheckedChanged
        For i As Integer = 0 To Chart.ChartAreas.Count - 1
            ' Every area is cast to ChartArea3D to reach its 3D style.
            CType(Chart.ChartAreas(i), ChartArea3D).Area3DStyle.Enable3D = chk3D.Checked
        Next
        Dim table_property As Table_Properties = m_objOwner.TableProperties
        table_property.enable_3d_mode = chk3D.Checked
        m_objOwner.TableProperties = table_property
        Chart.Invalidate()
    End Sub

    Private Sub chk2DZoom_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk2DZoom.CheckedChanged
        Dim table_property As Table_Properties = m_objOwner.TableProperties
        table_property.enable_2D_zoom = chk2DZoom.Checked
        m_objOwner.TableProperties = table_property
    End Sub

    Private Sub cmbGraphType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbGraphType.SelectedIndexChanged
        ' SelectedIndex is -1 when the selection is cleared, which would otherwise index before
        ' the start of the array.
        If cmbGraphType.SelectedIndex < 0 Then Exit Sub
        For i As Integer = 0 To Chart.Series.Count - 1
            Chart.Series(i).Type = m_arrGraphTypes(cmbGraphType.SelectedIndex)
        Next
        Dim table_property As Table_Properties = m_objOwner.TableProperties
        table_property.graph_type = cmbGraphType.SelectedIndex
        m_objOwner.TableProperties = table_property
        Chart.Invalidate()
    End Sub

    ''' <summary>The scroll value is the first shown point (points are numbered from 1).</summary>
    Private Sub HScrollBar_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HScrollBar.ValueChanged
        For i As Integer = 0 To Chart.ChartAreas.Count - 1
            ' The scroll value counts from 0, so a value of 0 gives position 1, the first point.
            Chart.ChartAreas(i).AxisX.View.Position = HScrollBar.Value + 1
        Next
        Chart.Invalidate()
    End Sub

    ''' <summary>
    ''' Where the chart's values may be changed, a point is dragged up or down with the left mouse
    ''' button; the table's own MouseUp handler then takes the new value.
    ''' </summary>
    Private Sub Chart_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Chart.MouseDown
        If Not m_objOwner.AllowUpdateChart Or e.Button <> Windows.Forms.MouseButtons.Left Then Exit Sub
        Dim hit As HitTestResult = Chart.HitTest(e.X, e.Y)
        If hit.ChartElementType = ChartElementType.DataPoint Then
            m_objDragSeries = hit.Series
            ' A series that is not Nothing marks a drag in progress; MouseMove reads this series
            ' and point index.
            m_intDragPoint = hit.PointIndex
        End If
    End Sub

    Private Sub Chart_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Chart.MouseMove
        If m_objDragSeries Is Nothing Then Exit Sub
        ' The first area is the fallback when no area's name matches the series' ChartArea.
        Dim area As ChartArea = Chart.ChartAreas(0)
        For i As Integer = 0 To Chart.ChartAreas.Count - 1
            If Chart.ChartAreas(i).Name = m_objDragSeries.ChartArea Then area = Chart.ChartAreas(i)
        Next
        ' A series plotted on the secondary Y axis is converted with AxisY2, so the dragged value
        ' is on the scale that series is drawn against.
        Dim y_value As Double = If(m_objDragSeries.YAxisType = AxisType.Secondary, area.AxisY2, area.AxisY).PixelPositionToValue(e.Y)
        ' A NaN result leaves the point's old value in place.
        If Not Double.IsNaN(y_value) Then m_objDragSeries.Points(m_intDragPoint).YValues(0) = y_value
        Chart.Invalidate()
    End Sub

    Private Sub Chart_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Chart.MouseUp
        ' Releasing any button ends the drag.
        m_objDragSeries = Nothing
    End Sub

    Private Sub PropertiesToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PropertiesToolStripMenuItem.Click
        ' The properties window gets this form and the owner's current properties, and it is shown
        ' modeless with this form as its owner.
        Dim frm As New frmProperties(Me, m_objOwner.TableProperties)
        frm.MsgString = "A series with this name already exists"
        frm.ComboBoxLegend.Items.AddRange([Enum].GetNames(GetType(LegendDocking)))
        frm.Show(Me)
    End Sub

End Class
