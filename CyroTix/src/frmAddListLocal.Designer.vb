<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmAddListLocal
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtFarmName = New System.Windows.Forms.TextBox()
        Me.lblFarmName = New System.Windows.Forms.Label()
        Me.UpDnPrimery = New System.Windows.Forms.NumericUpDown()
        Me.lblNofControllers = New System.Windows.Forms.Label()
        Me.cmdOk = New System.Windows.Forms.Button()
        Me.cmdcancel = New System.Windows.Forms.Button()
        CType(Me.UpDnPrimery, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'txtFarmName
        '
        Me.txtFarmName.AcceptsReturn = True
        Me.txtFarmName.BackColor = System.Drawing.SystemColors.Window
        Me.txtFarmName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtFarmName.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtFarmName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtFarmName.Location = New System.Drawing.Point(148, 29)
        Me.txtFarmName.MaxLength = 0
        Me.txtFarmName.Name = "txtFarmName"
        Me.txtFarmName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtFarmName.Size = New System.Drawing.Size(175, 20)
        Me.txtFarmName.TabIndex = 10
        '
        'lblFarmName
        '
        Me.lblFarmName.BackColor = System.Drawing.SystemColors.Control
        Me.lblFarmName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblFarmName.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblFarmName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblFarmName.Location = New System.Drawing.Point(24, 29)
        Me.lblFarmName.Name = "lblFarmName"
        Me.lblFarmName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblFarmName.Size = New System.Drawing.Size(89, 21)
        Me.lblFarmName.TabIndex = 9
        Me.lblFarmName.Text = "Farm Name"
        '
        'UpDnPrimery
        '
        Me.UpDnPrimery.Font = New System.Drawing.Font("Arial", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.UpDnPrimery.Location = New System.Drawing.Point(148, 57)
        Me.UpDnPrimery.Maximum = New Decimal(New Integer() {63, 0, 0, 0})
        Me.UpDnPrimery.Name = "UpDnPrimery"
        Me.UpDnPrimery.Size = New System.Drawing.Size(48, 21)
        Me.UpDnPrimery.TabIndex = 29
        Me.UpDnPrimery.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.UpDnPrimery.Visible = False
        '
        'lblNofControllers
        '
        Me.lblNofControllers.BackColor = System.Drawing.SystemColors.Control
        Me.lblNofControllers.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblNofControllers.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNofControllers.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblNofControllers.Location = New System.Drawing.Point(24, 59)
        Me.lblNofControllers.Name = "lblNofControllers"
        Me.lblNofControllers.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblNofControllers.Size = New System.Drawing.Size(119, 17)
        Me.lblNofControllers.TabIndex = 28
        Me.lblNofControllers.Text = "Number Of Controllers"
        Me.lblNofControllers.Visible = False
        '
        'cmdOk
        '
        Me.cmdOk.Location = New System.Drawing.Point(89, 104)
        Me.cmdOk.Name = "cmdOk"
        Me.cmdOk.Size = New System.Drawing.Size(80, 24)
        Me.cmdOk.TabIndex = 31
        Me.cmdOk.Text = "OK"
        '
        'cmdcancel
        '
        Me.cmdcancel.Location = New System.Drawing.Point(175, 104)
        Me.cmdcancel.Name = "cmdcancel"
        Me.cmdcancel.Size = New System.Drawing.Size(82, 24)
        Me.cmdcancel.TabIndex = 30
        Me.cmdcancel.Text = "Cancel"
        '
        'frmAddListLocal
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(346, 147)
        Me.ControlBox = False
        Me.Controls.Add(Me.cmdOk)
        Me.Controls.Add(Me.cmdcancel)
        Me.Controls.Add(Me.UpDnPrimery)
        Me.Controls.Add(Me.lblNofControllers)
        Me.Controls.Add(Me.txtFarmName)
        Me.Controls.Add(Me.lblFarmName)
        Me.Name = "frmAddListLocal"
        Me.Text = "frmAddListLocal"
        CType(Me.UpDnPrimery, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout

End Sub
    Public WithEvents txtFarmName As System.Windows.Forms.TextBox
    Public WithEvents lblFarmName As System.Windows.Forms.Label
    Friend WithEvents UpDnPrimery As System.Windows.Forms.NumericUpDown
    Public WithEvents lblNofControllers As System.Windows.Forms.Label
    Friend WithEvents cmdOk As System.Windows.Forms.Button
    Friend WithEvents cmdcancel As System.Windows.Forms.Button
End Class
