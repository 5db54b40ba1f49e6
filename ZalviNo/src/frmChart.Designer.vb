<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChart
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Chart = New Dundas.Charting.WinControl.Chart()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.chk3D = New System.Windows.Forms.CheckBox()
        Me.chk2DZoom = New System.Windows.Forms.CheckBox()
        Me.cmbGraphType = New System.Windows.Forms.ComboBox()
        Me.HScrollBar = New System.Windows.Forms.HScrollBar()
        Me.ContextMenuChart = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PropertiesToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Panel1.SuspendLayout()
        Me.ContextMenuChart.SuspendLayout()
        Me.SuspendLayout()
        '
        'Chart
        '
        Me.Chart.ContextMenuStrip = Me.ContextMenuChart
        Me.Chart.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Chart.Name = "Chart"
        Me.Chart.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.chk3D)
        Me.Panel1.Controls.Add(Me.chk2DZoom)
        Me.Panel1.Controls.Add(Me.cmbGraphType)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(700, 30)
        Me.Panel1.TabIndex = 1
        '
        'chk3D
        '
        Me.chk3D.Location = New System.Drawing.Point(8, 6)
        Me.chk3D.Name = "chk3D"
        Me.chk3D.Size = New System.Drawing.Size(60, 20)
        Me.chk3D.Text = "3D"
        '
        'chk2DZoom
        '
        Me.chk2DZoom.Location = New System.Drawing.Point(72, 6)
        Me.chk2DZoom.Name = "chk2DZoom"
        Me.chk2DZoom.Size = New System.Drawing.Size(90, 20)
        Me.chk2DZoom.Text = "2D Zoom"
        '
        'cmbGraphType
        '
        Me.cmbGraphType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbGraphType.Location = New System.Drawing.Point(170, 4)
        Me.cmbGraphType.Name = "cmbGraphType"
        Me.cmbGraphType.Size = New System.Drawing.Size(120, 21)
        '
        'HScrollBar
        '
        Me.HScrollBar.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.HScrollBar.LargeChange = 1
        Me.HScrollBar.Maximum = 0
        Me.HScrollBar.Name = "HScrollBar"
        '
        'ContextMenuChart
        '
        Me.ContextMenuChart.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PropertiesToolStripMenuItem})
        Me.ContextMenuChart.Name = "ContextMenuChart"
        '
        'PropertiesToolStripMenuItem
        '
        Me.PropertiesToolStripMenuItem.Name = "PropertiesToolStripMenuItem"
        Me.PropertiesToolStripMenuItem.Text = "Properties"
        '
        'frmChart
        '
        Me.ClientSize = New System.Drawing.Size(700, 500)
        Me.Controls.Add(Me.Chart)
        Me.Controls.Add(Me.HScrollBar)
        Me.Controls.Add(Me.Panel1)
        Me.Name = "frmChart"
        Me.Panel1.ResumeLayout(False)
        Me.ContextMenuChart.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Chart As Dundas.Charting.WinControl.Chart
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents chk3D As System.Windows.Forms.CheckBox
    Friend WithEvents chk2DZoom As System.Windows.Forms.CheckBox
    Friend WithEvents cmbGraphType As System.Windows.Forms.ComboBox
    Friend WithEvents HScrollBar As System.Windows.Forms.HScrollBar
    Friend WithEvents ContextMenuChart As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents PropertiesToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
End Class
