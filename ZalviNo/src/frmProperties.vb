' Dialog for editing how one table's chart looks: legend, header, colours, 3D wall width, bar
' width, and each series' name, colour and visibility. Each handler writes the new value into
' table_property and applies it straight to chart_form.Chart, so changes show while the dialog is
' open. table_property and chart_form are set by a constructor, and every handler reads them. The
' controls are filled from table_property on Load. Closing the dialog hands control back to the
' chart form.
Imports Dundas.Charting.WinControl

Friend Class frmProperties

    Private table_settings As Tables_Settings    'since we are changing all the charts that show us the same table info, we actualy dont need to check any changes in te tables setting prtu
    ''' <summary>
    ''' The settings object that every handler edits in place; the chart form reads from the same
    ''' object.
    ''' </summary>
    Private table_property As Table_Properties
    Private chart_form As frmChart
    Private table_index As Integer
    ''' <summary>
    ''' Series item under the last right-click. It is Nothing if that click hit empty space, so the
    ''' context menu actions do nothing then.
    ''' </summary>
    Private list_item As ListViewItem
    Private msg_string As String
    ''' <summary>
    ''' True only while InitializeComponent runs. It stops the ValueChanged handlers from writing
    ''' the designer's default values into table_property.
    ''' </summary>
    Private first_load As Boolean

    Public ReadOnly Property TablesSettings() As Tables_Settings
        Get
            Return table_settings
        End Get
    End Property

    Public Property MsgString() As String
        Get
            Return msg_string
        End Get
        Set(ByVal Value As String)
            msg_string = Value
        End Set
    End Property

    ''' <summary>
    ''' Edits entry tbl_index of a settings collection, and keeps the collection so TablesSettings
    ''' can return it.
    ''' </summary>
    Public Sub New(ByVal chart_form As frmChart, ByVal t_settings As Tables_Settings, ByVal tbl_index As Integer)
        Me.chart_form = chart_form
        table_settings = t_settings
        table_index = tbl_index
        table_property = t_settings.table(tbl_index)
        first_load = True
        InitializeComponent()
        first_load = False
    End Sub

    ''' <summary>
    ''' Edits a single Table_Properties directly. table_settings stays Nothing, so TablesSettings
    ''' returns Nothing for forms built this way.
    ''' </summary>
    Public Sub New(ByVal chart_form As frmChart, ByRef t_properties As Table_Properties)
        Me.chart_form = chart_form
        table_property = t_properties
        first_load = True
        InitializeComponent()
        first_load = False
    End Sub


    Private Sub frmProperties_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Selects the first tab again, so the dialog starts there if it is shown again.
        TabControl1.SelectedIndex = 0 'reset the first tab as selected
        ' Lets the chart form run its calc_chart_Start_End_point step once editing is over.
        chart_form.calc_chart_Start_End_point()
    End Sub


    ''' <summary>
    ''' first_load is already False here. Setting these controls can therefore raise their change
    ''' handlers, which write the same values back into table_property and the chart.
    ''' </summary>
    Private Sub frmProperties_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        CheckBoxLegends.Checked = table_property.show_legend
        ComboBoxLegend.Enabled = CheckBoxLegends.Checked
        CheckBoxHeader.Checked = table_property.show_header
        ' Colours are stored as Int32 ARGB values. For example, opaque red is stored as -65536 and
        ' FromArgb turns it back into the colour.
        btnBackColor.BackColor = Color.FromArgb(table_property.chart_back_color)
        btnColor.BackColor = Color.FromArgb(table_property.chart_color)
        NumericUpDownWall.Value = table_property.wall_width
        NumericUpDownSeriesWidth.Value = table_property.series_width
        ' The combo items must be in the same order as the chart's Docking values.
        ' ComboBoxLegend_SelectedIndexChanged passes the index straight through.
        ComboBoxLegend.SelectedIndex = table_property.legend_position
        AddSeriesToListView()
    End Sub


    Private Sub btnBackColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBackColor.Click
        ' Create an instance of the ColorDialog
        Dim SetColorDialog As New ColorDialog
        SetColorDialog.Color = Color.FromArgb(table_property.chart_back_color)
        Dim Result As DialogResult = SetColorDialog.ShowDialog

        ' If the Cancel button is pressed then exit
        If Result <> Windows.Forms.DialogResult.OK Then Exit Sub

        btnBackColor.BackColor = SetColorDialog.Color
        table_property.chart_back_color = btnBackColor.BackColor.ToArgb
        ' The chart-wide background setting goes to the gradient end colour. It does not go to the
        ' chart areas, which btnColor controls.
        chart_form.Chart.BackGradientEndColor = Color.FromArgb(table_property.chart_back_color)
        chart_form.Refresh()

    End Sub

    Private Sub CheckBoxHeader_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxHeader.CheckedChanged
        table_property.show_header = CheckBoxHeader.Checked
        If table_property.show_header = True Then
            ' The count check stops a second title being added when the box is ticked again.
            If chart_form.Chart.Titles.Count = 0 Then
                chart_form.Chart.Titles.Add(chart_form.ChartTitle)
                ' Title styling is set only when the title is created. Unticking clears all
                ' titles, and ticking again rebuilds the title with this same style.
                chart_form.Chart.Titles(0).Font = New Font("Times New Roman", 22, FontStyle.Regular)
                chart_form.Chart.Titles(0).Alignment = ContentAlignment.MiddleCenter
                chart_form.Chart.Titles(0).ShadowColor = Color.LightGray
                chart_form.Chart.Titles(0).ShadowOffset = 2        ' Set ShadowOffset
            End If
        Else
            If chart_form.Chart.Titles.Count > 0 Then
                chart_form.Chart.Titles.Clear()
            End If
        End If
    End Sub

    Private Sub CheckBoxLegends_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxLegends.CheckedChanged
        table_property.show_legend = CheckBoxLegends.Checked
        For i As Integer = 0 To chart_form.Chart.Legends.Count - 1
            ' Only legends whose chart area at the same index is visible change. Legends of hidden
            ' areas keep their current state.
            If chart_form.Chart.ChartAreas(i).Visible Then
                chart_form.Chart.Legends(i).Enabled = CheckBoxLegends.Checked
            End If
        Next
        ' Legend position only makes sense while legends are shown.
        ComboBoxLegend.Enabled = CheckBoxLegends.Checked

    End Sub

    Private Sub NumericUpDownWall_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NumericUpDownWall.ValueChanged
        If Not first_load Then
            table_property.wall_width = Convert.ToInt32(NumericUpDownWall.Value)
            For i As Integer = 0 To chart_form.Chart.ChartAreas.Count - 1
                ' Each chart area is cast to ChartArea3D to reach its 3D style, so every area gets
                ' the same wall width.
                CType(chart_form.Chart.ChartAreas(i), Dundas.Charting.WinControl.ChartArea3D).Area3DStyle.WallWidth = table_property.wall_width
            Next
        End If
    End Sub

    Private Sub ComboBoxLegend_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxLegend.SelectedIndexChanged
        table_property.legend_position = ComboBoxLegend.SelectedIndex
        For i As Integer = 0 To chart_form.Chart.Legends.Count - 1
            If chart_form.Chart.ChartAreas(i).Visible Then
                chart_form.Chart.Legends(i).Docking = ComboBoxLegend.SelectedIndex
            End If
        Next
    End Sub

    Private Sub btnColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnColor.Click
        ' Create an instance of the ColorDialog
        Dim SetColorDialog As New ColorDialog
        SetColorDialog.Color = Color.FromArgb(table_property.chart_color)
        Dim Result As DialogResult = SetColorDialog.ShowDialog

        ' If the Cancel button is pressed then exit
        If Result <> DialogResult.OK Then Exit Sub

        btnColor.BackColor = SetColorDialog.Color
        table_property.chart_color = SetColorDialog.Color.ToArgb
        For i As Integer = 0 To chart_form.Chart.ChartAreas.Count - 1
            ' The series colour is applied as the background of every chart area.
            chart_form.Chart.ChartAreas(i).BackColor = Color.FromArgb(table_property.chart_color)
        Next
        chart_form.Refresh()

    End Sub

    Private Sub AddSeriesToListView()
        ' List view with checkboxes: a ticked item means the series is enabled.
        ListViewSeries.View = View.List          'check or uncheck it
        ListViewSeries.CheckBoxes = True

        ListViewSeries.Items.Clear()
        For i As Integer = 0 To chart_form.Chart.Series.Count - 1
            ListViewSeries.Items.Add(chart_form.Chart.Series(i).Name)
            ' Setting Checked here raises ItemCheck. Its guards see the series already in that
            ' state, so rebuilding the list changes nothing.
            ListViewSeries.Items(i).Checked = chart_form.Chart.Series(i).Enabled
            ListViewSeries.Items(i).ForeColor = chart_form.Chart.Series(i).Color
        Next
    End Sub

    Private Sub NumericUpDownSeriesWidth_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDownSeriesWidth.ValueChanged
        If Not first_load Then
            table_property.series_width = Convert.ToInt32(NumericUpDownSeriesWidth.Value)
            For i As Integer = 0 To chart_form.Chart.Series.Count - 1
                ' PixelPointWidth is a string custom attribute. For example, a width of 12 is
                ' written as "12".
                chart_form.Chart.Series(i)("PixelPointWidth") = (table_property.series_width).ToString   'pixel width of bar in bar charts
            Next
        End If
    End Sub

    Private Sub ListViewSeries_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles ListViewSeries.AfterLabelEdit
        ' Label is Nothing when the edit was cancelled or left unchanged, so nothing is renamed
        ' then.
        If e.Label IsNot Nothing Then
            Dim same_name_flag As Boolean = False

            ' check if series name is already in used
            For i As Integer = 0 To chart_form.Chart.Series.Count - 1
                ' The name comparison ignores case, and it skips the series being renamed. For
                ' example, renaming another series to "SALES" is rejected when "Sales" exists, but
                ' changing "Sales" to "SALES" on its own item is allowed.
                If String.Compare(chart_form.Chart.Series(i).Name, e.Label, True) = 0 And i <> e.Item Then
                    same_name_flag = True
                End If
            Next
            If same_name_flag = False Then
                chart_form.Chart.Series(e.Item).Name = e.Label
            Else
                ' MsgString must be set by the caller before the dialog is used; it is the
                ' duplicate-name warning.
                MessageBox.Show(MsgString)
                ' Cancelling the edit restores the old label, so the list stays in step with the
                ' series names.
                e.CancelEdit = True
            End If
        End If
    End Sub

    Private Sub ListViewSeries_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ListViewSeries.ItemCheck
        ' ItemCheck fires before the checkbox changes, so NewValue is the state about to take
        ' effect. The chart series and series_set are updated to match it.
        Select Case CType(e.NewValue, CheckState)
            Case CheckState.Checked
                ' Each guard writes only on a real change, so a series and its stored
                ' enable_series flag move together.
                If chart_form.Chart.Series(e.Index).Enabled = False Then
                    chart_form.Chart.Series(e.Index).Enabled = True
                    table_property.series_set(e.Index).enable_series = True
                End If
            Case CheckState.Unchecked
                If chart_form.Chart.Series(e.Index).Enabled = True Then
                    chart_form.Chart.Series(e.Index).Enabled = False
                    table_property.series_set(e.Index).enable_series = False
                End If
        End Select
    End Sub

    Private Sub ListViewSeries_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles ListViewSeries.MouseClick
        If e.Button = Windows.Forms.MouseButtons.Right Then
            Dim mouse_position As ListViewHitTestInfo = ListViewSeries.HitTest(e.X, e.Y)
            ' The item is remembered so the menu actions know which series to act on after the
            ' menu closes.
            list_item = mouse_position.Item
            ContextMenuStrip1.Show(ListViewSeries, e.X, e.Y)
        End If
    End Sub

    Private Sub ChangeColorToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChangeColorToolStripMenuItem.Click
        If list_item IsNot Nothing Then
            Dim dialog_ref As ColorDialog = New ColorDialog()
            ' List items keep their series colour as ForeColor, so the dialog opens on the current
            ' colour.
            dialog_ref.Color = list_item.ForeColor      ' use the existing color as the dialog's base color
            dialog_ref.AllowFullOpen = True
            dialog_ref.FullOpen = True
            If dialog_ref.ShowDialog = DialogResult.OK Then
                list_item.ForeColor = dialog_ref.Color
                chart_form.Chart.Series(list_item.Index).Color = dialog_ref.Color
                ' series_set is indexed like the list and the chart series, so one index reaches
                ' all three.
                table_property.series_set(list_item.Index).series_color = dialog_ref.Color.ToArgb
            End If
        End If
    End Sub

    Private Sub RenameToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RenameToolStripMenuItem.Click
        If list_item IsNot Nothing Then
            ' Starts in-place editing; the result is checked and applied in
            ' ListViewSeries_AfterLabelEdit.
            list_item.BeginEdit()
        End If
    End Sub

End Class
