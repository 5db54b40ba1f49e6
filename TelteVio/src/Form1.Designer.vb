<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.ProgressBarTimer = New System.Windows.Forms.Timer(Me.components)
        Me.PnlBaner = New System.Windows.Forms.Panel()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.lblBanerTitle = New System.Windows.Forms.Label()
        Me.PnlBeforInstallImage = New System.Windows.Forms.Panel()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.cmdBack = New System.Windows.Forms.Button()
        Me.cmdNext = New System.Windows.Forms.Button()
        Me.lblInfo = New System.Windows.Forms.Label()
        Me.ProgressBar = New System.Windows.Forms.ProgressBar()
        Me.PnlInstallCompleteImage = New System.Windows.Forms.Panel()
        Me.PictureBox3 = New System.Windows.Forms.PictureBox()
        Me.PnlBaner.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PnlBeforInstallImage.SuspendLayout()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PnlInstallCompleteImage.SuspendLayout()
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ProgressBarTimer
        '
        Me.ProgressBarTimer.Interval = 20
        '
        'PnlBaner
        '
        Me.PnlBaner.BackColor = System.Drawing.Color.White
        Me.PnlBaner.Controls.Add(Me.PictureBox1)
        Me.PnlBaner.Controls.Add(Me.lblBanerTitle)
        Me.PnlBaner.ForeColor = System.Drawing.Color.MediumVioletRed
        Me.PnlBaner.Location = New System.Drawing.Point(3, 0)
        Me.PnlBaner.Name = "PnlBaner"
        Me.PnlBaner.Size = New System.Drawing.Size(518, 65)
        Me.PnlBaner.TabIndex = 5
        Me.PnlBaner.Visible = False
        '
        'PictureBox1
        '
        Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Right
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(405, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(113, 65)
        Me.PictureBox1.TabIndex = 5
        Me.PictureBox1.TabStop = False
        '
        'lblBanerTitle
        '
        Me.lblBanerTitle.AutoSize = True
        Me.lblBanerTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBanerTitle.ForeColor = System.Drawing.Color.SteelBlue
        Me.lblBanerTitle.Location = New System.Drawing.Point(12, 9)
        Me.lblBanerTitle.Name = "lblBanerTitle"
        Me.lblBanerTitle.Size = New System.Drawing.Size(51, 15)
        Me.lblBanerTitle.TabIndex = 0
        Me.lblBanerTitle.Text = "Label1"
        '
        'PnlBeforInstallImage
        '
        Me.PnlBeforInstallImage.Controls.Add(Me.PictureBox2)
        Me.PnlBeforInstallImage.Location = New System.Drawing.Point(0, 0)
        Me.PnlBeforInstallImage.Name = "PnlBeforInstallImage"
        Me.PnlBeforInstallImage.Size = New System.Drawing.Size(169, 312)
        Me.PnlBeforInstallImage.TabIndex = 6
        '
        'PictureBox2
        '
        Me.PictureBox2.Image = CType(resources.GetObject("PictureBox2.Image"), System.Drawing.Image)
        Me.PictureBox2.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(168, 314)
        Me.PictureBox2.TabIndex = 0
        Me.PictureBox2.TabStop = False
        '
        'cmdBack
        '
        Me.cmdBack.Location = New System.Drawing.Point(169, 337)
        Me.cmdBack.Name = "cmdBack"
        Me.cmdBack.Size = New System.Drawing.Size(75, 23)
        Me.cmdBack.TabIndex = 9
        Me.cmdBack.Text = "Abourt"
        Me.cmdBack.UseVisualStyleBackColor = True
        '
        'cmdNext
        '
        Me.cmdNext.Location = New System.Drawing.Point(274, 337)
        Me.cmdNext.Name = "cmdNext"
        Me.cmdNext.Size = New System.Drawing.Size(75, 23)
        Me.cmdNext.TabIndex = 8
        Me.cmdNext.Text = "Install"
        Me.cmdNext.UseVisualStyleBackColor = True
        '
        'lblInfo
        '
        Me.lblInfo.Location = New System.Drawing.Point(174, 84)
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.Size = New System.Drawing.Size(332, 181)
        Me.lblInfo.TabIndex = 12
        Me.lblInfo.Text = "Label1"
        '
        'ProgressBar
        '
        Me.ProgressBar.Location = New System.Drawing.Point(115, 277)
        Me.ProgressBar.Name = "ProgressBar"
        Me.ProgressBar.Size = New System.Drawing.Size(289, 23)
        Me.ProgressBar.TabIndex = 11
        Me.ProgressBar.Visible = False
        '
        'PnlInstallCompleteImage
        '
        Me.PnlInstallCompleteImage.Controls.Add(Me.PictureBox3)
        Me.PnlInstallCompleteImage.Location = New System.Drawing.Point(0, 0)
        Me.PnlInstallCompleteImage.Name = "PnlInstallCompleteImage"
        Me.PnlInstallCompleteImage.Size = New System.Drawing.Size(169, 312)
        Me.PnlInstallCompleteImage.TabIndex = 14
        Me.PnlInstallCompleteImage.Visible = False
        '
        'PictureBox3
        '
        Me.PictureBox3.Image = CType(resources.GetObject("PictureBox3.Image"), System.Drawing.Image)
        Me.PictureBox3.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox3.Name = "PictureBox3"
        Me.PictureBox3.Size = New System.Drawing.Size(168, 314)
        Me.PictureBox3.TabIndex = 0
        Me.PictureBox3.TabStop = False
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(518, 377)
        Me.ControlBox = False
        Me.Controls.Add(Me.PnlInstallCompleteImage)
        Me.Controls.Add(Me.ProgressBar)
        Me.Controls.Add(Me.cmdBack)
        Me.Controls.Add(Me.cmdNext)
        Me.Controls.Add(Me.PnlBeforInstallImage)
        Me.Controls.Add(Me.PnlBaner)
        Me.Controls.Add(Me.lblInfo)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CyroTix Setup"
        Me.PnlBaner.ResumeLayout(False)
        Me.PnlBaner.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PnlBeforInstallImage.ResumeLayout(False)
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PnlInstallCompleteImage.ResumeLayout(False)
        CType(Me.PictureBox3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ProgressBarTimer As System.Windows.Forms.Timer
    Friend WithEvents PnlBaner As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblBanerTitle As System.Windows.Forms.Label
    Friend WithEvents PnlBeforInstallImage As System.Windows.Forms.Panel
    Friend WithEvents PictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents cmdBack As System.Windows.Forms.Button
    Friend WithEvents cmdNext As System.Windows.Forms.Button
    Friend WithEvents lblInfo As System.Windows.Forms.Label
    Friend WithEvents ProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents PnlInstallCompleteImage As System.Windows.Forms.Panel
    Friend WithEvents PictureBox3 As System.Windows.Forms.PictureBox

End Class
