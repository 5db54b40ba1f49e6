' Wraps a Dundas WinControl chart hosted in a frmChart window. It fills the chart either from a
' DataTable or from a once-per-second real-time feed, and keeps per-controller, per-table display
' settings in ConfigChart.xml. A constructor calls InitializeObject, which loads or creates those
' settings and picks the Table_Properties for this controller and table. Callers then run
' InitializeChart to build series from the table and ShowChart to apply the stored properties and
' display the form. site_settings is the shared state: InitializeObject and the region helpers
' read and extend it, and save_table_properties copies one table's values back into it. Extra Y
' axes are drawn by stacking transparent chart areas over the first area.
Imports System.Threading
Imports Dundas.Charting.WinControl
Imports System.IO
Imports DalnoMex

Public Class Chart
    ''' <summary>
    ''' Member order must match the items of cmbGraphType, because Chart_type casts the combo's
    ''' SelectedIndex straight to and from this enum. LoadChartProperties maps each member to the
    ''' matching SeriesChartType.
    ''' </summary>
    Enum GraphType
        GraphType_Line
        GraphType_Area
        GraphType_Bar
        GraphType_Column
        GraphType_Point
        GraphType_Bubble
        GraphType_StepLine
        GraphType_Spline
    End Enum

    ''' <summary>
    ''' Type used for every series' Y values in LoadDataFromDataTable. Only Double and Time are
    ''' handled there; any other type adds no points.
    ''' </summary>
    Private y_value_type As ChartValueTypes
    Private chart_form As frmChart
    Private data_table As DataTable
    ''' <summary>
    ''' Number of table rows read into each series. InitializeObject also derives the horizontal
    ''' scroll range from it.
    ''' </summary>
    Private max_rows As Integer
    Private chart_title As String = ""
    Private settings_file As String
    Private allow_update_chart As Boolean
    ''' <summary>
    ''' Count of leading columns joined into each X label. Every column from this index onward
    ''' becomes a series.
    ''' </summary>
    Private cols_for_axis_x As Integer
    Private active_chart As Dundas.Charting.WinControl.Chart

    Friend tables_settings As Tables_Settings
    Public table_index As table_index
    Private show_up_to_max As Boolean
    Private max_y_axis As Double
    Private min_y_axis As Double
    ''' <summary>
    ''' One label format per series, indexed by series position. LoadDataFromDataTable sizes it and
    ''' fills it with "0"; LoadChartProperties applies it only when allow_update_chart is set.
    ''' </summary>
    Private series_format() As String

    Private axis_x_interval As Integer
    Private axis_y_interval As Double
    Private axis_x_title As String
    Private axis_y_title As String

    ''' <summary>
    ''' When True, LoadChartProperties leaves the X axis title, interval, point labels and marker
    ''' style alone. StopRealTimeThread acts only while it is True; StartRealTimeThread does not set
    ''' it, so callers set RealTimeData themselves.
    ''' </summary>
    Private real_time_data As Boolean
    Private addDataRunner As Thread
    Private addDataDel As AddDataDelegate
    Private language_collection As MyCol

    Friend site_settings As Site_Settings

    ''' <summary>
    ''' Key used to find this chart's Controller_Settings entry inside site_settings.
    ''' </summary>
    Private controller_id As Integer
    Private table_properties As Table_Properties

    Public Sub New(ByVal data_table As DataTable, ByVal form_text As String, ByVal max_rows As Integer, ByVal files_path As String, ByVal chart_title As String, ByVal tbl_index As Integer, Optional ByVal controller_id As Integer = 0)
        Me.max_rows = max_rows
        ' The controller id is the text after the first colon of form_text, implicitly converted
        ' to Integer. For example, "Graph:12" gives 12. With no colon, IndexOf returns -1 and the
        ' whole text is taken.
        Me.controller_id = form_text.Substring(form_text.IndexOf(":") + 1, form_text.Length - (form_text.IndexOf(":") + 1)) 'MDI Child no
        InitializeObject(data_table, form_text, Me.max_rows, files_path, chart_title, tbl_index, True)
    End Sub
    Public Sub New(ByVal data_table As DataTable, ByVal form_text As String, ByVal files_path As String, ByVal chart_title As String, ByVal tbl_index As Integer, Optional ByVal controller_id As Integer = 0)
        ' Plots every row of the given table.
        max_rows = data_table.Rows.Count
        Me.controller_id = form_text.Substring(form_text.IndexOf(":") + 1, form_text.Length - (form_text.IndexOf(":") + 1)) 'MDI Child no
        InitializeObject(data_table, form_text, max_rows, files_path, chart_title, tbl_index, True)
    End Sub

    ''' <summary>
    ''' No table is passed, so the current fields go to InitializeObject and set_max_axis_x is
    ''' False, which skips the axis view sizing.
    ''' </summary>
    Public Sub New(ByVal form_text As String, ByVal files_path As String, ByVal chart_title As String, ByVal tbl_index As Integer, Optional ByVal controller_id As Integer = 0)
        Me.controller_id = form_text.Substring(form_text.IndexOf(":") + 1, form_text.Length - (form_text.IndexOf(":") + 1)) 'MDI Child no
        InitializeObject(data_table, form_text, max_rows, files_path, chart_title, tbl_index, False)
    End Sub

    ''' <summary>
    ''' Builds the form, resets the settings and then fills them from the file or from defaults. The
    ''' settings must be in place before table_properties is chosen, and table_properties must be
    ''' chosen before the view sizes can be applied.
    ''' </summary>
    Private Sub InitializeObject(ByVal data_table As DataTable, ByVal form_text As String, ByVal max_rows As Integer, ByVal files_path As String, ByVal chart_title As String, ByVal tbl_index As Integer, ByVal set_max_axis_x As Boolean)
        Me.data_table = data_table
        chart_form = New frmChart(Me)
        active_chart = chart_form.Chart
        chart_form.Text = form_text
        Me.chart_title = chart_title
        Me.table_index = tbl_index
        show_up_to_max = True
        Me.real_time_data = False
        Me.max_y_axis = 0
        Me.min_y_axis = 0
        axis_x_interval = 1
        axis_y_interval = 5
        axis_x_title = "Day"
        axis_y_title = ""
        ' Both settings are reset before the file or the defaults fill them.
        site_settings.initialize()
        tables_settings.initialize()

        settings_file = SettingFolder & "ConfigChart.xml"
        If File.Exists(settings_file) Then
            ' A settings file last written before a fixed cutoff date is deleted and not read.
            ' site_settings then keeps its reset values, so the controller entry is added below
            ' and get_table_property appends default table settings.
            Dim myDateTime As Date = My.Computer.FileSystem.GetFileInfo(settings_file).LastWriteTime.ToShortDateString()  'For Settings save 
            If myDateTime < New Date(2009, 2, 17) Then
                My.Computer.FileSystem.DeleteFile(settings_file)
            Else
                cXml.DeserializeXMLFileToObject(GetType(Site_Settings), site_settings, settings_file)
            End If

            ' Ensures an entry for this controller exists before get_table_property searches for
            ' it.
            If Not control_setting_exist() Then add_controller_set()

            table_properties = get_table_property(table_index)
        Else
            ' With no file, the first controller's first table slot gets defaults for this
            ' controller and table. The settings are then written out so the next chart finds the
            ' file.
            DefaultSettings.DefaultAllTablesSettings(site_settings.Controllers(0).Controller_tables_settings(0), controller_id, table_index)
            If Not control_setting_exist() Then add_controller_set()
            table_properties = site_settings.Controllers(0).Controller_tables_settings(0)
            cXml.SerializeObjectToXMLFile(GetType(Site_Settings), site_settings, settings_file)
        End If

        If set_max_axis_x Then
            ' With more than 10 rows, the scroll bar maximum is max_rows - 10; for example, 25
            ' rows give 15. In both branches the first X view size is immediately replaced by the
            ' stored axis_X_view_size, so the stored size wins.
            If max_rows > 10 Then
                chart_form.HScrollBar.Maximum = max_rows - 10
                For i As Integer = 0 To chart_form.Chart.ChartAreas.Count - 1
                    chart_form.Chart.ChartAreas(i).AxisX.View.Size = 9
                    chart_form.Chart.ChartAreas(i).AxisX.View.Size = table_properties.axis_X_view_size
                    chart_form.Chart.ChartAreas(i).AxisY.View.Size = table_properties.axis_Y_view_size
                Next
            Else
                For i As Integer = 0 To chart_form.Chart.ChartAreas.Count - 1
                    chart_form.Chart.ChartAreas(i).AxisX.View.Size = max_rows - 1
                    chart_form.Chart.ChartAreas(i).AxisX.View.Size = table_properties.axis_X_view_size
                    chart_form.Chart.ChartAreas(i).AxisY.View.Size = table_properties.axis_Y_view_size
                Next
            End If
        End If
        ' Panel1 is hidden for table indexes 0, 20, 40 and 60 and shown for every other index.
        Select Case tbl_index
            Case 0, 20, 40, 60
                chart_form.Panel1.Visible = False ' hide the controlers
            Case Else
                chart_form.Panel1.Visible = True
        End Select
        ' Defaults are Double Y values and a single X label column. Set Y_ValueType and
        ' ColsForAxisX before InitializeChart to change them.
        y_value_type = ChartValueTypes.Double
        cols_for_axis_x = 1

    End Sub

    Public Property MaxRows() As Integer
        Get
            Return max_rows
        End Get
        Set(ByVal value As Integer)
            max_rows = value
        End Set
    End Property

    Public Property SiteSettings() As Site_Settings
        Get
            Return site_settings
        End Get
        Set(ByVal value As Site_Settings)
            site_settings = value
        End Set
    End Property
    Public Property TableProperties() As Table_Properties
        Get
            Return table_properties
        End Get
        Set(ByVal value As Table_Properties)
            table_properties = value
        End Set
    End Property

    Public Property DataTable() As DataTable
        Get
            Return data_table
        End Get
        Set(ByVal value As DataTable)
            data_table = value
        End Set
    End Property

    Public Property AxisXTitle() As String
        Get
            Return axis_x_title
        End Get
        Set(ByVal value As String)
            axis_x_title = value
        End Set
    End Property

    Public Property AxisYTitle() As String
        Get
            Return axis_y_title
        End Get
        Set(ByVal value As String)
            axis_y_title = value
        End Set
    End Property
    Public Property AxisXInterval() As Integer
        Get
            Return axis_x_interval
        End Get
        Set(ByVal value As Integer)
            axis_x_interval = value
        End Set
    End Property

    Public Property AxisYInterval() As Double
        Get
            Return axis_y_interval
        End Get
        Set(ByVal value As Double)
            axis_y_interval = value
        End Set
    End Property

    Public Property RealTimeData() As Boolean
        Get
            Return real_time_data
        End Get
        Set(ByVal value As Boolean)
            real_time_data = value
        End Set
    End Property

    Public ReadOnly Property ActiveChart() As Dundas.Charting.WinControl.Chart
        Get
            Return active_chart
        End Get
    End Property

    Public Property ChartTitle() As String
        Get
            Return chart_title
        End Get
        Set(ByVal value As String)
            chart_title = value
        End Set
    End Property

    Public ReadOnly Property SettingsFile() As String
        Get
            Return settings_file
        End Get
    End Property
    ''' <summary>
    ''' Returns the same value as MaxRows.
    ''' </summary>
    Public ReadOnly Property MaxXAxisValue() As Integer
        Get
            Return max_rows
        End Get
    End Property

    Public Property Y_ValueType() As ChartValueTypes
        Get
            Return y_value_type
        End Get
        Set(ByVal value As ChartValueTypes)
            y_value_type = value
        End Set
    End Property

    Public Property AllowUpdateChart() As Boolean
        Get
            Return allow_update_chart
        End Get
        Set(ByVal value As Boolean)
            allow_update_chart = value
        End Set
    End Property
    Public Property ColsForAxisX() As Integer
        Get
            Return cols_for_axis_x
        End Get
        Set(ByVal value As Integer)
            cols_for_axis_x = value
        End Set
    End Property

    ''' <summary>
    ''' Indexes the chart's series by position; the overload below indexes them by name.
    ''' </summary>
    Default Public Property SeriesColor(ByVal index As Integer) As Color
        Get
            Return chart_form.Chart.Series(index).Color
        End Get
        Set(ByVal value As Color)
            chart_form.Chart.Series(index).Color = value
        End Set
    End Property
    Default Public Property SeriesColor(ByVal name As String) As Color
        Get
            Return chart_form.Chart.Series(name).Color
        End Get
        Set(ByVal value As Color)
            chart_form.Chart.Series(name).Color = value
        End Set
    End Property

    Public ReadOnly Property SeriesName(ByVal index As Integer) As String
        Get
            Return chart_form.Chart.Series(index).Name
        End Get
    End Property

    Public ReadOnly Property NumberOfSeries() As Integer
        Get
            Return chart_form.Chart.Series.Count
        End Get
    End Property

    Public Property TableIndex() As table_index
        Get
            Return table_index
        End Get
        Set(ByVal value As table_index)
            table_index = value
        End Set
    End Property
    Public Property ShowUpToMax() As Boolean
        Get
            Return show_up_to_max
        End Get
        Set(ByVal value As Boolean)
            show_up_to_max = value
        End Set
    End Property
    Public Property MaxYAxis() As Double
        Get
            Return max_y_axis
        End Get
        Set(ByVal value As Double)
            max_y_axis = value
        End Set
    End Property
    Public Property MinYAxis() As Double
        Get
            Return min_y_axis
        End Get
        Set(ByVal value As Double)
            min_y_axis = value
        End Set
    End Property
    ''' <summary>
    ''' The array exists only after LoadDataFromDataTable has sized it, so use this afterwards and
    ''' with an index below the series count.
    ''' </summary>
    Public Property SeriesFormat(ByVal index As Integer) As String
        Get
            Return series_format(index)
        End Get
        Set(ByVal Value As String)
            series_format(index) = Value
        End Set
    End Property
    Public Property Language() As MyCol
        Get
            Return language_collection
        End Get
        Set(ByVal value As MyCol)
            language_collection = value
        End Set
    End Property
    Public Property Enable3D() As Boolean
        Get
            Return chart_form.chk3D.Enabled
        End Get
        Set(ByVal value As Boolean)
            chart_form.chk3D.Enabled = value
        End Set
    End Property
    Public Property Enable2DZooming() As Boolean
        Get
            Return chart_form.chk2DZoom.Enabled
        End Get
        Set(ByVal value As Boolean)
            chart_form.chk2DZoom.Enabled = value
        End Set
    End Property

    Public Property Active3DMode() As Boolean
        Get
            Return chart_form.chk3D.Checked
        End Get
        Set(ByVal value As Boolean)
            chart_form.chk3D.Checked = value
        End Set
    End Property
    Public Property Active2DZooming() As Boolean
        Get
            Return chart_form.chk2DZoom.Checked
        End Get
        Set(ByVal value As Boolean)
            chart_form.chk2DZoom.Checked = value
        End Set
    End Property
    ''' <summary>
    ''' Casts the combo's SelectedIndex to GraphType, which relies on the combo items being in enum
    ''' order.
    ''' </summary>
    Public Property Chart_type() As GraphType
        Get
            Return chart_form.cmbGraphType.SelectedIndex
        End Get
        Set(ByVal value As GraphType)
            chart_form.cmbGraphType.SelectedIndex = value
        End Set
    End Property
    ''' <summary>
    ''' Rebuilds all series from data_table. LoadDataFromDataTable rethrows, so any load error ends
    ''' here in a message box instead of reaching the caller.
    ''' </summary>
    Public Sub InitializeChart()
        Try
            chart_form.Chart.Series.Clear()
            LoadDataFromDataTable()
        Catch myException As Exception
            MessageBox.Show("Error loading graph", "Graph", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Stored properties are applied before the form is shown, so the first paint already uses
    ''' them.
    ''' </summary>
    Public Sub ShowChart()
        Try
            LoadChartProperties(table_properties)
            chart_form.Show()
        Catch myException As Exception
            MessageBox.Show("Error loading graph", "Graph", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Styles every chart area, then every series, then the title and legends, and finally the Y
    ''' range. Series are matched to table_property.series_set by position, so series_set needs at
    ''' least as many entries as there are series. Each area is cast to ChartArea3D.
    ''' </summary>
    Public Sub LoadChartProperties(ByVal table_property As Table_Properties)
        Try
            For i As Integer = 0 To chart_form.Chart.ChartAreas.Count - 1
                If Not real_time_data Then
                    ' Only the last area gets the X title, so stacked areas show a single title at
                    ' the bottom.
                    If i = chart_form.Chart.ChartAreas.Count - 1 Then chart_form.Chart.ChartAreas(i).AxisX.Title = axis_x_title
                    chart_form.Chart.ChartAreas(i).AxisX.TitleFont = New Font("Times New Roman", 12, FontStyle.Regular)
                    chart_form.Chart.ChartAreas(i).AxisX.TitleColor = Color.Black
                    chart_form.Chart.ChartAreas(i).AxisX.Interval = axis_x_interval
                End If
                chart_form.Chart.ChartAreas(i).AxisY.Interval = axis_y_interval
                CType(chart_form.Chart.ChartAreas(i), ChartArea3D).Area3DStyle.RightAngleAxes = True
                chart_form.Chart.ChartAreas(i).BackGradientType = GradientType.DiagonalRight
                CType(chart_form.Chart.ChartAreas(i), ChartArea3D).Area3DStyle.Enable3D = table_property.enable_3d_mode
                CType(chart_form.Chart.ChartAreas(i), ChartArea3D).Area3DStyle.YAngle = table_property.rotate_y
                CType(chart_form.Chart.ChartAreas(i), ChartArea3D).Area3DStyle.XAngle = table_property.rotate_x
                CType(chart_form.Chart.ChartAreas(i), ChartArea3D).Area3DStyle.WallWidth = table_property.wall_width
                chart_form.Chart.ChartAreas(i).BackColor = Color.FromArgb(table_property.chart_color)
                chart_form.Chart.ChartAreas(i).AxisX.Margin = False
            Next
            For i As Integer = 0 To chart_form.Chart.Series.Count - 1
                chart_form.Chart.Series(i)("PixelPointWidth") = table_property.series_width.ToString
                chart_form.Chart.Series(i)("DrawingStyle") = "Emboss"
                If Not real_time_data Then chart_form.Chart.Series(i).ShowLabelAsValue = table_property.show_point_labels
                chart_form.Chart.Series(i)("LabelStyle") = "Top"
                ' series_format is read by series position, so it must have an entry for each
                ' series when allow_update_chart is set.
                If allow_update_chart Then chart_form.Chart.Series(i).LabelFormat = series_format(i)
                If Not real_time_data Then chart_form.Chart.Series(i).MarkerStyle = table_property.marker_style
                chart_form.Chart.Series(i).MarkerSize = 7
                chart_form.Chart.Series(i).Color = Color.FromArgb(table_property.series_set(i).series_color)
                chart_form.Chart.Series(i).Enabled = table_property.series_set(i).enable_series
                Select Case table_property.graph_type
                    Case GraphType.GraphType_Bar
                        chart_form.Chart.Series(i).Type = SeriesChartType.Bar
                    Case GraphType.GraphType_Column
                        chart_form.Chart.Series(i).Type = SeriesChartType.Column
                    Case GraphType.GraphType_Area
                        chart_form.Chart.Series(i).Type = SeriesChartType.Area
                    Case GraphType.GraphType_Point
                        chart_form.Chart.Series(i).Type = SeriesChartType.Point
                    Case GraphType.GraphType_Line
                        chart_form.Chart.Series(i).Type = SeriesChartType.Line
                    Case GraphType.GraphType_Spline
                        chart_form.Chart.Series(i).Type = SeriesChartType.Spline
                    Case GraphType.GraphType_StepLine
                        chart_form.Chart.Series(i).Type = SeriesChartType.StepLine
                    Case GraphType.GraphType_Bubble
                        chart_form.Chart.Series(i).Type = SeriesChartType.Bubble
                End Select
            Next
            ' When ShowUpToMax is on, the Y range is fitted to the data; otherwise the fixed range
            ' below may apply.
            If show_up_to_max Then calc_chart_Start_End_point()
            chart_form.ChartTitle = chart_title

            ' The header is added only while the chart has no titles, so repeated calls such as
            ' those from StartRealTimeThread do not stack headers.
            If table_property.show_header And chart_form.Chart.Titles.Count = 0 Then
                chart_form.Chart.Titles.Add(chart_title)
                chart_form.Chart.Titles(0).Font = New Font("Times New Roman", 22, FontStyle.Regular)
                chart_form.Chart.Titles(0).Alignment = ContentAlignment.MiddleCenter
                chart_form.Chart.Titles(0).ShadowColor = Color.LightGray
                chart_form.Chart.Titles(0).ShadowOffset = 2
            End If
            For i As Integer = 0 To chart_form.Chart.Legends.Count - 1
                chart_form.Chart.Legends(i).Enabled = table_property.show_legend
                chart_form.Chart.Legends(i).Docking = table_property.legend_position
            Next
            chart_form.Chart.BackGradientEndColor = Color.FromArgb(table_property.chart_back_color)

            ' A fixed Y range applies only when auto-fit is off and MaxYAxis is positive. A
            ' MinYAxis of 0 leaves the axis minimum unchanged; for example, MaxYAxis 100 with
            ' MinYAxis 0 sets only the maximum to 100.
            If show_up_to_max = False And max_y_axis > 0 Then ' to get fix axis y value
                For i As Integer = 0 To chart_form.Chart.ChartAreas.Count - 1
                    chart_form.Chart.ChartAreas(i).AxisY.Maximum = max_y_axis
                    If Not min_y_axis = 0 Then chart_form.Chart.ChartAreas(i).AxisY.Minimum = min_y_axis ' if not set, use the 0 minimum
                Next
            End If
        Catch myException As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Fits area 0's Y axis to all enabled series on the primary axis. The first series with data
    ''' sets the range and later series widen it. The range is then padded by 10 on both sides and
    ''' the view is zoomed to it. For example, series ranging 5..40 and -3..20 give -3..40, padded
    ''' to -13..50. If no series qualifies, the existing limits are padded.
    ''' </summary>
    Public Sub calc_chart_Start_End_point()
        Dim points_max_val(), points_min_val() As Double
        Dim first_found As Boolean = True
        For i As Integer = 0 To chart_form.Chart.Series.Count - 1
            If chart_form.Chart.Series.Item(i).YAxisType = AxisType.Primary And chart_form.Chart.Series.Item(i).Enabled Then
                ' The arrays grow to index i, so they are indexed by series position even when
                ' earlier series were skipped.
                ReDim Preserve points_max_val(i), points_min_val(i)
                Dim max_point, min_point As DataPoint
                max_point = chart_form.Chart.Series.Item(i).Points.FindMaxValue
                min_point = chart_form.Chart.Series.Item(i).Points.FindMinValue
                ' A series whose minimum search returns Nothing is skipped. A series whose maximum
                ' and minimum are both 0 is also ignored, so all-zero data does not pull the
                ' range.
                If Not (min_point Is Nothing) Then
                    points_max_val(i) = max_point.YValues(0)
                    points_min_val(i) = min_point.YValues(0)
                    If Not (points_max_val(i) = 0 And points_min_val(i) = 0) Then
                        If first_found Then
                            first_found = False
                            chart_form.Chart.ChartAreas(0).AxisY.Maximum = points_max_val(i)
                            chart_form.Chart.ChartAreas(0).AxisY.Minimum = points_min_val(i)
                        Else
                            chart_form.Chart.ChartAreas(0).AxisY.Maximum = Math.Max(points_max_val(i), chart_form.Chart.ChartAreas(0).AxisY.Maximum)
                            chart_form.Chart.ChartAreas(0).AxisY.Minimum = Math.Min(points_min_val(i), chart_form.Chart.ChartAreas(0).AxisY.Minimum)
                        End If
                    End If
                End If
            End If
        Next
        chart_form.Chart.ChartAreas(0).AxisY.Maximum += 10
        chart_form.Chart.ChartAreas(0).AxisY.Minimum -= 10

        chart_form.Chart.ChartAreas(0).AxisY.View.Zoom(chart_form.Chart.ChartAreas(0).AxisY.Minimum, chart_form.Chart.ChartAreas(0).AxisY.Maximum)
    End Sub
    ''' <summary>
    ''' Each column from cols_for_axis_x onward becomes a Line series named by its caption, with one
    ''' point per row for the first max_rows rows. The X label joins the first cols_for_axis_x
    ''' columns with new lines. For example, with 2 label columns, row ("Day 1", "A", 7.5) gives the
    ''' label "Day 1" + newline + "A" and adds 7.5 to the series built from column 2.
    ''' </summary>
    Private Sub LoadDataFromDataTable()
        Dim i, y_axis_found, cols_count As Integer
        Dim x_cols As Integer = cols_for_axis_x
        Dim series_name, x_string As String
        x_string = ""
        y_axis_found = 0
        Try
            For series_Count As Integer = x_cols To data_table.Columns.Count - 1
                series_name = data_table.Columns(series_Count).Caption
                chart_form.Chart.Series.Add(series_name)
                ' Grows series_format to one entry per series, each defaulting to "0".
                ReDim Preserve series_format(y_axis_found)
                series_format(y_axis_found) = "0"
                y_axis_found += 1
                chart_form.Chart.Series(series_name).Type = SeriesChartType.Line
                chart_form.Chart.Series(series_name).BorderWidth = 3
                chart_form.Chart.Series(series_name).ShowLabelAsValue = False

                chart_form.Chart.Series(series_name).YValueType = y_value_type

                ' max_rows must not exceed data_table.Rows.Count, or the row access fails and the
                ' exception is rethrown.
                For num_rows_count As Integer = 0 To max_rows - 1
                    Select Case y_value_type
                        Case ChartValueTypes.Double
                            Dim y_val As Double = 0
                            ' Non-numeric cells are plotted as 0 instead of failing.
                            If IsNumeric(data_table.Rows(num_rows_count)(series_Count)) Then
                                y_val = data_table.Rows(num_rows_count)(series_Count)
                            End If
                            x_string = data_table.Rows(num_rows_count)(0)
                            For cols_count = 1 To cols_for_axis_x - 1
                                x_string &= vbNewLine & data_table.Rows(num_rows_count)(cols_count)
                            Next
                            chart_form.Chart.Series(series_name).Points.AddXY(x_string, y_val)
                            x_string = ""

                        Case ChartValueTypes.Time
                            Dim dt_val As Date
                            ' Time values are converted to Date directly, with no numeric check
                            ' like the Double branch has.
                            dt_val = data_table.Rows(num_rows_count)(series_Count)
                            x_string = data_table.Rows(num_rows_count)(0)
                            For cols_count = 1 To cols_for_axis_x - 1
                                x_string &= vbNewLine & data_table.Rows(num_rows_count)(cols_count)
                            Next
                            chart_form.Chart.Series(series_name).Points.AddXY(x_string, dt_val)

                            x_string = ""
                    End Select
                Next
            Next series_Count
        Catch myException As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Replaces all series with one per table column, for the first number_of_series columns, named
    ''' by ColumnName. It sets area 0's X axis to a five-minute window starting now, in OLE
    ''' Automation date units, then starts the polling thread. LoadChartProperties runs after each
    ''' Add, so every series present is restyled each time.
    ''' </summary>
    Public Sub StartRealTimeThread(ByVal number_of_series As Integer)
        chart_form.Chart.Series.Clear()
        Dim timeNow As Date = DateTime.Now
        Dim timeEnd As Date = timeNow.AddSeconds(60 * 5)

        chart_form.Chart.ChartAreas(0).AxisX.Minimum = timeNow.ToOADate()
        chart_form.Chart.ChartAreas(0).AxisX.Maximum = timeEnd.ToOADate()
        chart_form.Chart.ChartAreas(0).AxisY.Interval = 5
        Dim s1 As Series
        For i As Integer = 0 To number_of_series - 1
            s1 = New Series(data_table.Columns(i).ColumnName)
            s1.BorderWidth = 3
            s1.XValueType = ChartValueTypes.Time
            chart_form.Chart.Series.Add(s1)
            LoadChartProperties(table_properties)
        Next i

        addDataRunner = New Thread(AddressOf AddDataThreadLoop)
        ' The delegate is created before Start so the loop never invokes a null delegate.
        addDataDel = New AddDataDelegate(AddressOf AddData)
        addDataRunner.Start()
    End Sub

    ''' <summary>
    ''' Clears the flag, aborts the polling thread and waits at most 100 ms for it to end.
    ''' </summary>
    Public Sub StopRealTimeThread()
        If Not addDataRunner Is Nothing And real_time_data Then
            real_time_data = False
            addDataRunner.Abort()
            addDataRunner.Join(100)
        End If
    End Sub

    ''' <summary>
    ''' Runs until aborted. Invoke executes AddData on the chart's UI thread and waits for it, so
    ''' all series changes happen on that thread, one sample per second.
    ''' </summary>
    Private Sub AddDataThreadLoop()
        While True
            chart_form.Chart.Invoke(addDataDel)
            Thread.Sleep(1000)
        End While
    End Sub
    ''' <summary>
    ''' Passes one timestamp to every series so their points line up on the X axis.
    ''' </summary>
    Private Sub AddData()
        Dim timeNow As DateTime = DateTime.Now
        For j As Integer = 0 To chart_form.Chart.Series.Count - 1
            AddNewPoint(timeNow, j)
        Next j
    End Sub
    ''' <summary>
    ''' Appends the current value of row 0 in the column whose index matches the series, so row 0 of
    ''' data_table is expected to hold the latest readings. It drops points older than the window,
    ''' slides the X axis, and puts a label or marker on every 20th point. The counter is a static
    ''' local, kept per series across calls.
    ''' </summary>
    Private Sub AddNewPoint(ByVal timeStamp As DateTime, ByVal series_index As Integer)
        Static series_points_num_alerts() As Integer
        Dim pointYValue As Double = 0
        ' Add new data point to its series.
        'Add one value to the first points
        If (chart_form.Chart.Series(series_index).Points.Count = 0) Then
            ' On a series' first point, the counter array grows to cover the series and its
            ' counter starts at 1.
            ReDim Preserve series_points_num_alerts(series_index)
            series_points_num_alerts(series_index) = 1
        End If

        pointYValue = data_table.Rows(0).Item(series_index)
        chart_form.Chart.Series(series_index).Points.AddXY(timeStamp.ToOADate(), pointYValue)

        '' Remove points which are older than 5 mins.
        Dim oldestPointToKeep As Double = timeStamp.AddSeconds(-5 * 60 + 2).ToOADate()

        While chart_form.Chart.Series(series_index).Points(0).XValue < oldestPointToKeep
            chart_form.Chart.Series(series_index).Points.RemoveAt(0)
        End While
        ' All series share area 0, so the window follows the oldest kept point of the last series
        ' processed and spans five minutes from it.
        chart_form.Chart.ChartAreas(0).AxisX.Minimum = chart_form.Chart.Series(series_index).Points(0).XValue
        chart_form.Chart.ChartAreas(0).AxisX.Maximum = DateTime.FromOADate(chart_form.Chart.Series(series_index).Points(0).XValue).AddMinutes(5).ToOADate()
        '' Add a label every 20 points 
        If series_points_num_alerts(series_index) = 20 Then
            If table_properties.show_point_labels = True Then chart_form.Chart.Series(series_index).Points(chart_form.Chart.Series(series_index).Points.Count - 1).ShowLabelAsValue = True
            If Not table_properties.marker_style = MarkerStyle.None Then chart_form.Chart.Series(series_index).Points(chart_form.Chart.Series(series_index).Points.Count - 1).MarkerStyle = table_properties.marker_style
            series_points_num_alerts(series_index) = 1
        Else
            If table_properties.show_point_labels = True Or Not table_properties.marker_style = MarkerStyle.None Then
                series_points_num_alerts(series_index) += 1
            Else
                series_points_num_alerts(series_index) = 1
            End If
        End If
        ' Forces a redraw with the new point.
        chart_form.Chart.Invalidate()
    End Sub

    ''' <summary>
    ''' Moves the series at the given positions to the chosen Y axis. calc_chart_Start_End_point
    ''' only considers series on the primary axis.
    ''' </summary>
    Public Sub SetYAxisType(ByVal axis_type As AxisType, ByVal ParamArray series_number() As Integer)
        For i As Integer = 0 To series_number.Length - 1
            chart_form.Chart.Series(series_number(i)).YAxisType = axis_type
        Next
    End Sub

    ''' <summary>
    ''' Names not found give -1 from GetIndex and are skipped.
    ''' </summary>
    Public Sub SetYAxisType(ByVal axis_type As AxisType, ByVal series_names() As String)
        Dim series_index As Integer
        For i As Integer = 0 To series_names.Length - 1
            series_index = chart_form.Chart.Series.GetIndex(series_names(i))
            If series_index > -1 Then chart_form.Chart.Series(series_index).YAxisType = axis_type
        Next
    End Sub

    ''' <summary>
    ''' Names not found are skipped. Each removal shifts the positions of later series, which
    ''' matters for position-based lookups such as series_set and series_format.
    ''' </summary>
    Public Sub RemoveSeriesFromChart(ByVal series_names_to_remove() As String)
        Dim series_index As Integer
        For i As Integer = 0 To series_names_to_remove.Length - 1
            series_index = chart_form.Chart.Series.GetIndex(series_names_to_remove(i))
            If series_index > -1 Then chart_form.Chart.Series.RemoveAt(series_index)
        Next
    End Sub

    ''' <summary>
    ''' Builds two overlay areas at area 0's position. The first, "ChartArea_" plus the first
    ''' series' name, takes the listed series, copies area 0's layout, 3D settings, X view and
    ''' interval, and hides its own grid, ticks and labels. The listed series then get their own Y
    ''' scale while lining up with area 0. The second area holds transparent copies of those series
    ''' and keeps its Y axis labels, giving the visible extra axis. At least one series index is
    ''' needed, since series_number(0) names both areas.
    ''' </summary>
    Public Sub CreateNewYAxis(ByVal ParamArray series_number() As Integer)
        Dim y_Chart_Area, x_Chart_Area As ChartArea
        Dim x_Series As Series
        y_Chart_Area = chart_form.Chart.ChartAreas.Add("ChartArea_" & chart_form.Chart.Series(series_number(0)).Name)
        y_Chart_Area.BackColor = Color.Transparent
        y_Chart_Area.BorderColor = Color.Transparent
        y_Chart_Area.Position.FromRectangleF(chart_form.Chart.ChartAreas(0).Position.ToRectangleF)
        y_Chart_Area.InnerPlotPosition.FromRectangleF(chart_form.Chart.ChartAreas(0).InnerPlotPosition.ToRectangleF)

        y_Chart_Area.AxisX.MajorGrid.Enabled = False
        y_Chart_Area.AxisX.MajorTickMark.Enabled = False
        y_Chart_Area.AxisX.LabelStyle.Enabled = False
        y_Chart_Area.AxisY.MajorGrid.Enabled = False
        y_Chart_Area.AxisY.MajorTickMark.Enabled = False
        y_Chart_Area.AxisY.LabelStyle.Enabled = False


        CType(y_Chart_Area, ChartArea3D).Area3DStyle.Enable3D = CType(chart_form.Chart.ChartAreas(0), ChartArea3D).Area3DStyle.Enable3D


        y_Chart_Area.AxisX.View.Size = chart_form.Chart.ChartAreas(0).AxisX.View.Size
        y_Chart_Area.AxisX.Interval = chart_form.Chart.ChartAreas(0).AxisX.Interval

        y_Chart_Area.AxisY.StartFromZero = chart_form.Chart.ChartAreas(0).AxisY.StartFromZero
        CType(y_Chart_Area, ChartArea3D).Area3DStyle.YAngle = CType(chart_form.Chart.ChartAreas(0), ChartArea3D).Area3DStyle.YAngle
        CType(y_Chart_Area, ChartArea3D).Area3DStyle.XAngle = CType(chart_form.Chart.ChartAreas(0), ChartArea3D).Area3DStyle.XAngle

        y_Chart_Area.AxisX.Margin = chart_form.Chart.ChartAreas(0).AxisX.Margin
        y_Chart_Area.AxisX.LineColor = Color.Transparent
        y_Chart_Area.AxisY.LineColor = Color.Transparent
        For i As Integer = 0 To series_number.Length - 1
            ' Listed series leave area 0 here, so the second area's name below becomes
            ' "AxisY_ChartArea_" plus the first series' name.
            chart_form.Chart.Series(series_number(i)).ChartArea = y_Chart_Area.Name
        Next

        'Create new set of series to put on the new Y axis, 
        'Adding this series will push the original one a little down. 
        'To fix that i set the new series on the new axisY. 
        x_Chart_Area = chart_form.Chart.ChartAreas.Add("AxisY_" & chart_form.Chart.Series(series_number(0)).ChartArea)
        x_Chart_Area.BackColor = Color.Transparent
        x_Chart_Area.BorderColor = Color.Transparent
        x_Chart_Area.Position.FromRectangleF(chart_form.Chart.ChartAreas(chart_form.Chart.Series(series_number(0)).ChartArea).Position.ToRectangleF)
        x_Chart_Area.InnerPlotPosition.FromRectangleF(chart_form.Chart.ChartAreas(chart_form.Chart.Series(series_number(0)).ChartArea).InnerPlotPosition.ToRectangleF)

        Dim sery(series_number.Length - 1) As Series
        For i As Integer = 0 To series_number.Length - 1
            ' Copies are added at the end of the collection, so existing series keep their
            ' positions. The copies are hidden from the legend and fully transparent, so only
            ' their axis is visible.
            sery(i) = chart_form.Chart.Series.Add(chart_form.Chart.Series(series_number(i)).Name & "_Copy")
            sery(i).Type = chart_form.Chart.Series(series_number(i)).Type
            For Each p1 As DataPoint In chart_form.Chart.Series(series_number(i)).Points
                sery(i).Points.AddXY(p1.XValue, p1.YValues(0))  'x byte to more than 255 leangth
            Next p1
            sery(i).ShowInLegend = False
            sery(i).Color = Color.Transparent
            sery(i).BorderColor = Color.Transparent
            sery(i).ChartArea = x_Chart_Area.Name
            sery(i)("PixelPointWidth") = chart_form.Chart.Series(i)("PixelPointWidth")
            sery(i)("DrawingStyle") = chart_form.Chart.Series(i)("DrawingStyle")
        Next

        x_Chart_Area.AxisX.LineWidth = 0
        x_Chart_Area.AxisX.MajorGrid.Enabled = False
        x_Chart_Area.AxisX.MajorTickMark.Enabled = False
        x_Chart_Area.AxisX.LabelStyle.Enabled = False
        x_Chart_Area.AxisY.MajorGrid.Enabled = False
        CType(x_Chart_Area, ChartArea3D).Area3DStyle.YAngle = CType(chart_form.Chart.ChartAreas(0), ChartArea3D).Area3DStyle.YAngle
        CType(x_Chart_Area, ChartArea3D).Area3DStyle.XAngle = CType(chart_form.Chart.ChartAreas(0), ChartArea3D).Area3DStyle.XAngle
        x_Chart_Area.AxisY.StartFromZero = chart_form.Chart.ChartAreas(0).AxisY.StartFromZero
        CType(x_Chart_Area, ChartArea3D).Area3DStyle.Enable3D = CType(chart_form.Chart.ChartAreas(0), ChartArea3D).Area3DStyle.Enable3D
        x_Chart_Area.AxisX.LineColor = Color.Transparent
        ' The axis area is moved 10 left while its plot moves 5 right, placing its Y axis labels
        ' to the left of area 0's axis.
        x_Chart_Area.Position.X -= 10
        x_Chart_Area.InnerPlotPosition.X += 5
    End Sub

    Public Sub CloseChart()
        chart_form.Close()
    End Sub
    Public Sub AddAreasToChart(ByVal number_of_areas As Integer) 'depricate

    End Sub
    ''' <summary>
    ''' Stacks the areas vertically in chart percentages with 5-point gaps. For example, 3 areas
    ''' give margins 3*5+5 = 20 and height (100-20)\3 = 26, at Y positions 10, 41 and 72. Legends 1
    ''' and up are docked outside their matching areas, so at least total_areas legends must exist.
    ''' </summary>
    Friend Sub ArrangAreasPosition(ByVal total_areas As Integer)
        ' Top and Bottom margins are 5, therefore a series of 5 margins 
        Dim areas_margins As Integer = total_areas * 5 + 5
        Dim active_area_height As Integer = (100 - areas_margins) \ total_areas
        ' the first area
        chart_form.Chart.ChartAreas(0).Position.Y = 10
        chart_form.Chart.ChartAreas(0).Position.X = 0

        chart_form.Chart.ChartAreas(0).Position.Width = 80
        chart_form.Chart.ChartAreas(0).Position.Height = active_area_height
        ' the rest of the areas
        For i As Integer = 1 To total_areas - 1
            chart_form.Chart.ChartAreas(i).Position.Y = chart_form.Chart.ChartAreas(i - 1).Position.Y + active_area_height + 5
            chart_form.Chart.ChartAreas(i).Position.X = chart_form.Chart.ChartAreas(i - 1).Position.X
            chart_form.Chart.ChartAreas(i).Position.Height = active_area_height
            chart_form.Chart.ChartAreas(i).Position.Width = chart_form.Chart.ChartAreas(i - 1).Position.Width

            'set legends to this area
            chart_form.Chart.Legends(i).DockInsideChartArea = False
            chart_form.Chart.Legends(i).DockToChartArea = chart_form.Chart.ChartAreas(i).Name

        Next
    End Sub
    ''' <summary>
    ''' Negative numbers show an error and 0 does nothing, since series already sit in area 0. Any
    ''' positive number takes the same path: area 0 is resized and CreateNewYAxis builds overlays
    ''' for the listed series.
    ''' </summary>
    Public Sub AddSeriesToArea(ByVal area_number As Integer, ByVal ParamArray series_numbers() As Integer)
        If area_number < 0 Then
            MessageBox.Show("No such area " & CStr(area_number), "Chart", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If area_number = 0 Then
            Exit Sub
        End If

        ' Area 0 is resized before CreateNewYAxis runs, because the overlays copy its position and
        ' inner plot rectangles.
        chart_form.Chart.ChartAreas(0).Position = New ElementPosition(10, 10, 65, 85)
        chart_form.Chart.ChartAreas(0).InnerPlotPosition = New ElementPosition(10, 0, 90, 90)

        CreateNewYAxis(series_numbers)
    End Sub


#Region " controller_setting_exist "

    ''' <summary>
    ''' Linear search of the controller entries by id.
    ''' </summary>
    Private Function control_setting_exist() As Boolean
        Dim c_set As Controller_Settings
        For Each c_set In site_settings.Controllers
            If c_set.Controller_ID = controller_id Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

#Region " add_controller_set "

    ''' <summary>
    ''' A single entry with Controller_ID -1 is claimed for this controller. Otherwise the array
    ''' grows by one reset entry with this controller's id.
    ''' </summary>
    Private Sub add_controller_set()
        Dim temp_size As Integer = site_settings.Controllers.Length

        If temp_size = 1 And site_settings.Controllers(0).Controller_ID = -1 Then
            site_settings.Controllers(0).Controller_ID = controller_id
        Else
            ReDim Preserve site_settings.Controllers(temp_size)
            site_settings.Controllers(temp_size).initialize()
            site_settings.Controllers(temp_size).Controller_ID = controller_id
        End If

    End Sub

#End Region

#Region " get_table_property "

    ''' <summary>
    ''' Returns this controller's settings for the given table, appending default settings when the
    ''' table is missing. If no controller entry matches, the initial Nothing is returned.
    ''' </summary>
    Private Function get_table_property(ByVal table_type As table_index) As Table_Properties
        Dim i As Integer = 0
        Dim temp_set As Table_Properties = Nothing

        For i = 0 To site_settings.Controllers.Length - 1
            If site_settings.Controllers(i).Controller_ID = controller_id Then
                temp_set = table_property_exist(site_settings.Controllers(i), table_type)
                ' table_type 41 is the not-found marker set by table_property_exist.
                If Not temp_set.table_type = 41 Then
                    Return temp_set
                Else
                    temp_set = add_table(table_type, site_settings.Controllers(i))
                End If
            End If
        Next

        Return temp_set
    End Function

    ''' <summary>
    ''' Returns the first entry with a matching table_type. Otherwise it returns the loop variable's
    ''' last value with table_type set to 41 as the not-found marker.
    ''' </summary>
    Private Function table_property_exist(ByVal controller_set As Controller_Settings, ByVal table_type As table_index) As Table_Properties
        Dim t_prop As Table_Properties

        For Each t_prop In controller_set.Controller_tables_settings
            If t_prop.table_type = table_type Then
                Return t_prop
            End If
        Next
        t_prop.table_type = 41
        Return t_prop
    End Function

    ''' <summary>
    ''' Grows the table array by one, resets the new slot and fills it with defaults for this
    ''' controller and table. controller_set is ByRef, so the grown array lands back in the caller's
    ''' Controllers entry.
    ''' </summary>
    Private Function add_table(ByVal table_type As table_index, ByRef controller_set As Controller_Settings) As Table_Properties
        Dim temp As Integer

        ReDim Preserve controller_set.Controller_tables_settings(controller_set.Controller_tables_settings.Length)
        temp = controller_set.Controller_tables_settings.Length - 1
        controller_set.Controller_tables_settings(temp).initialize()

        DefaultSettings.DefaultAllTablesSettings(controller_set.Controller_tables_settings(temp), Me.controller_id, table_type)

        Return controller_set.Controller_tables_settings(temp)
    End Function

#End Region

#Region " save_table_properties "

    ''' <summary>
    ''' Copies the given properties into every table entry of this controller whose table_type
    ''' matches. This changes only site_settings in memory; writing SettingsFile is left to the
    ''' caller.
    ''' </summary>
    Public Sub save_table_properties(ByVal table_property As Table_Properties)
        Dim i, j As Integer
        i = 0 : j = 0
        For i = 0 To site_settings.Controllers.Length - 1
            If site_settings.Controllers(i).Controller_ID = controller_id Then
                For j = 0 To site_settings.Controllers(i).Controller_tables_settings.Length - 1
                    If site_settings.Controllers(i).Controller_tables_settings(j).table_type = table_property.table_type Then
                        site_settings.Controllers(i).Controller_tables_settings(j).axis_X_view_size = table_property.axis_X_view_size
                        site_settings.Controllers(i).Controller_tables_settings(j).axis_Y_view_size = table_property.axis_Y_view_size
                        site_settings.Controllers(i).Controller_tables_settings(j).axis_X_start_point = table_property.axis_X_start_point
                        site_settings.Controllers(i).Controller_tables_settings(j).axis_Y_start_point = table_property.axis_Y_start_point
                        site_settings.Controllers(i).Controller_tables_settings(j).axis_X_end_point = table_property.axis_X_end_point
                        site_settings.Controllers(i).Controller_tables_settings(j).axis_Y_end_point = table_property.axis_Y_end_point
                        site_settings.Controllers(i).Controller_tables_settings(j).chart_back_color = table_property.chart_back_color
                        site_settings.Controllers(i).Controller_tables_settings(j).chart_color = table_property.chart_color
                        site_settings.Controllers(i).Controller_tables_settings(j).enable_2D_zoom = table_property.enable_2D_zoom
                        site_settings.Controllers(i).Controller_tables_settings(j).enable_3d_mode = table_property.enable_3d_mode
                        site_settings.Controllers(i).Controller_tables_settings(j).form_set = table_property.form_set
                        site_settings.Controllers(i).Controller_tables_settings(j).graph_type = table_property.graph_type
                        site_settings.Controllers(i).Controller_tables_settings(j).legend_position = table_property.legend_position
                        site_settings.Controllers(i).Controller_tables_settings(j).marker_style = table_property.marker_style
                        site_settings.Controllers(i).Controller_tables_settings(j).rotate_x = table_property.rotate_x
                        site_settings.Controllers(i).Controller_tables_settings(j).rotate_y = table_property.rotate_y
                        Dim k As Integer
                        ' Series entries are copied up to the incoming array's length, so the
                        ' stored series_set must be at least as long.
                        For k = 0 To table_property.series_set.Length - 1
                            site_settings.Controllers(i).Controller_tables_settings(j).series_set(k).enable_series = table_property.series_set(k).enable_series
                            site_settings.Controllers(i).Controller_tables_settings(j).series_set(k).series_color = table_property.series_set(k).series_color
                        Next
                        site_settings.Controllers(i).Controller_tables_settings(j).series_width = table_property.series_width
                        site_settings.Controllers(i).Controller_tables_settings(j).show_header = table_property.show_header
                        site_settings.Controllers(i).Controller_tables_settings(j).show_legend = table_property.show_legend
                        site_settings.Controllers(i).Controller_tables_settings(j).show_point_labels = table_property.show_point_labels
                        site_settings.Controllers(i).Controller_tables_settings(j).table_type = table_property.table_type
                        site_settings.Controllers(i).Controller_tables_settings(j).wall_width = table_property.wall_width
                    End If
                Next
            End If
        Next
    End Sub

#End Region

    ''' <summary>
    ''' Signature used by AddDataThreadLoop to Invoke AddData on the chart's thread.
    ''' </summary>
    Private Delegate Sub AddDataDelegate()

End Class
