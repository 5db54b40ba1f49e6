<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLogger
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLogger))
        Me.txtLogger = New System.Windows.Forms.TextBox
        Me.btnClose = New System.Windows.Forms.Button
        Me.btnFreeze = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'txtLogger
        '
        Me.txtLogger.Location = New System.Drawing.Point(12, 12)
        Me.txtLogger.MaxLength = 150000000
        Me.txtLogger.Multiline = True
        Me.txtLogger.Name = "txtLogger"
        Me.txtLogger.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.txtLogger.Size = New System.Drawing.Size(938, 558)
        Me.txtLogger.TabIndex = 0
        Me.txtLogger.WordWrap = False
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(505, 587)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 1
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'btnFreeze
        '
        Me.btnFreeze.Location = New System.Drawing.Point(383, 587)
        Me.btnFreeze.Name = "btnFreeze"
        Me.btnFreeze.Size = New System.Drawing.Size(75, 23)
        Me.btnFreeze.TabIndex = 2
        Me.btnFreeze.Text = "Freeze"
        Me.btnFreeze.UseVisualStyleBackColor = True
        '
        'frmLogger
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(962, 625)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnFreeze)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.txtLogger)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmLogger"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "frmLogger"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtLogger As System.Windows.Forms.TextBox
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents btnFreeze As System.Windows.Forms.Button
End Class
