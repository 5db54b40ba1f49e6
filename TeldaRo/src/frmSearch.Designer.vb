<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSearch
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
        Me.txtSearched = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.chkCase = New System.Windows.Forms.CheckBox
        Me.chkHighlight = New System.Windows.Forms.CheckBox
        Me.btnFind = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'txtSearched
        '
        Me.txtSearched.Location = New System.Drawing.Point(16, 27)
        Me.txtSearched.Name = "txtSearched"
        Me.txtSearched.Size = New System.Drawing.Size(260, 20)
        Me.txtSearched.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 11)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(59, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Find What:"
        '
        'chkCase
        '
        Me.chkCase.AutoSize = True
        Me.chkCase.Location = New System.Drawing.Point(16, 53)
        Me.chkCase.Name = "chkCase"
        Me.chkCase.Size = New System.Drawing.Size(82, 17)
        Me.chkCase.TabIndex = 2
        Me.chkCase.Text = "Match case"
        Me.chkCase.UseVisualStyleBackColor = True
        '
        'chkHighlight
        '
        Me.chkHighlight.AutoSize = True
        Me.chkHighlight.Location = New System.Drawing.Point(16, 76)
        Me.chkHighlight.Name = "chkHighlight"
        Me.chkHighlight.Size = New System.Drawing.Size(67, 17)
        Me.chkHighlight.TabIndex = 3
        Me.chkHighlight.Text = "Highlight"
        Me.chkHighlight.UseVisualStyleBackColor = True
        '
        'btnFind
        '
        Me.btnFind.Location = New System.Drawing.Point(109, 103)
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(75, 23)
        Me.btnFind.TabIndex = 4
        Me.btnFind.Text = "Find Next"
        Me.btnFind.UseVisualStyleBackColor = True
        '
        'frmSearch
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 129)
        Me.Controls.Add(Me.btnFind)
        Me.Controls.Add(Me.chkHighlight)
        Me.Controls.Add(Me.chkCase)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtSearched)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSearch"
        Me.Text = "Search"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtSearched As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents chkCase As System.Windows.Forms.CheckBox
    Friend WithEvents chkHighlight As System.Windows.Forms.CheckBox
    Friend WithEvents btnFind As System.Windows.Forms.Button
End Class
