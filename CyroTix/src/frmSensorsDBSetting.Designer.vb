<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSensorsDBSetting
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
        Me.btnSave = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.grpSensorsUploadSelect = New System.Windows.Forms.GroupBox
        Me.grpTables = New System.Windows.Forms.GroupBox
        Me.grpHouses = New System.Windows.Forms.GroupBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown
        Me.lblCollectAt = New System.Windows.Forms.Label
        Me.txtOnceADayTime = New System.Windows.Forms.TextBox
        Me.chkActivate = New System.Windows.Forms.CheckBox
        Me.lblResulotionNote = New System.Windows.Forms.Label
        Me.cmbUploadResulotion = New System.Windows.Forms.ComboBox
        Me.lblIntervals = New System.Windows.Forms.Label
        Me.grpSensorsUploadSelect.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'btnSave
        '
        Me.btnSave.BackColor = System.Drawing.Color.LightSkyBlue
        Me.btnSave.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.btnSave.ForeColor = System.Drawing.Color.Navy
        Me.btnSave.Location = New System.Drawing.Point(300, 454)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.TabIndex = 0
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = False
        '
        'btnCancel
        '
        Me.btnCancel.BackColor = System.Drawing.Color.LightSkyBlue
        Me.btnCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.btnCancel.ForeColor = System.Drawing.Color.Navy
        Me.btnCancel.Location = New System.Drawing.Point(157, 454)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = False
        '
        'grpSensorsUploadSelect
        '
        Me.grpSensorsUploadSelect.Controls.Add(Me.grpTables)
        Me.grpSensorsUploadSelect.Controls.Add(Me.grpHouses)
        Me.grpSensorsUploadSelect.Location = New System.Drawing.Point(15, 123)
        Me.grpSensorsUploadSelect.Name = "grpSensorsUploadSelect"
        Me.grpSensorsUploadSelect.Size = New System.Drawing.Size(503, 308)
        Me.grpSensorsUploadSelect.TabIndex = 4
        Me.grpSensorsUploadSelect.TabStop = False
        Me.grpSensorsUploadSelect.Text = "Sensors Tables Upload Selection"
        '
        'grpTables
        '
        Me.grpTables.Location = New System.Drawing.Point(189, 20)
        Me.grpTables.Name = "grpTables"
        Me.grpTables.Size = New System.Drawing.Size(304, 274)
        Me.grpTables.TabIndex = 5
        Me.grpTables.TabStop = False
        Me.grpTables.Text = "Table Select For Upload"
        '
        'grpHouses
        '
        Me.grpHouses.Location = New System.Drawing.Point(9, 20)
        Me.grpHouses.Name = "grpHouses"
        Me.grpHouses.Size = New System.Drawing.Size(162, 274)
        Me.grpHouses.TabIndex = 4
        Me.grpHouses.TabStop = False
        Me.grpHouses.Text = "Exist Houses"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.NumericUpDown1)
        Me.GroupBox1.Controls.Add(Me.lblCollectAt)
        Me.GroupBox1.Controls.Add(Me.chkActivate)
        Me.GroupBox1.Controls.Add(Me.lblResulotionNote)
        Me.GroupBox1.Controls.Add(Me.cmbUploadResulotion)
        Me.GroupBox1.Controls.Add(Me.lblIntervals)
        Me.GroupBox1.Controls.Add(Me.txtOnceADayTime)
        Me.GroupBox1.Location = New System.Drawing.Point(15, 12)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(503, 105)
        Me.GroupBox1.TabIndex = 29
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Upload Time Setting"
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.NumericUpDown1.Location = New System.Drawing.Point(405, 59)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {25, 0, 0, 0})
        Me.NumericUpDown1.Minimum = New Decimal(New Integer() {25, 0, 0, -2147483648})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(18, 20)
        Me.NumericUpDown1.TabIndex = 35
        Me.NumericUpDown1.Value = New Decimal(New Integer() {1, 0, 0, 0})
        Me.NumericUpDown1.Visible = False
        '
        'lblCollectAt
        '
        Me.lblCollectAt.AutoSize = True
        Me.lblCollectAt.Font = New System.Drawing.Font("Arial Unicode MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.lblCollectAt.Location = New System.Drawing.Point(304, 61)
        Me.lblCollectAt.Name = "lblCollectAt"
        Me.lblCollectAt.Size = New System.Drawing.Size(56, 15)
        Me.lblCollectAt.TabIndex = 33
        Me.lblCollectAt.Text = "Collect At:"
        Me.lblCollectAt.Visible = False
        '
        'txtOnceADayTime
        '
        Me.txtOnceADayTime.BackColor = System.Drawing.Color.White
        Me.txtOnceADayTime.ForeColor = System.Drawing.Color.Black
        Me.txtOnceADayTime.Location = New System.Drawing.Point(363, 58)
        Me.txtOnceADayTime.Name = "txtOnceADayTime"
        Me.txtOnceADayTime.ReadOnly = True
        Me.txtOnceADayTime.Size = New System.Drawing.Size(60, 20)
        Me.txtOnceADayTime.TabIndex = 34
        Me.txtOnceADayTime.Text = "00:00"
        Me.txtOnceADayTime.Visible = False
        '
        'chkActivate
        '
        Me.chkActivate.AutoSize = True
        Me.chkActivate.Location = New System.Drawing.Point(14, 26)
        Me.chkActivate.Name = "chkActivate"
        Me.chkActivate.RightToLeft = System.Windows.Forms.RightToLeft.Yes
        Me.chkActivate.Size = New System.Drawing.Size(128, 17)
        Me.chkActivate.TabIndex = 32
        Me.chkActivate.Text = ":Activate Auto Collect"
        Me.chkActivate.UseVisualStyleBackColor = True
        '
        'lblResulotionNote
        '
        Me.lblResulotionNote.AutoSize = True
        Me.lblResulotionNote.Enabled = False
        Me.lblResulotionNote.Font = New System.Drawing.Font("Arial Unicode MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.lblResulotionNote.Location = New System.Drawing.Point(15, 70)
        Me.lblResulotionNote.Name = "lblResulotionNote"
        Me.lblResulotionNote.Size = New System.Drawing.Size(110, 15)
        Me.lblResulotionNote.TabIndex = 31
        Me.lblResulotionNote.Text = "(Starting From 24:00)"
        Me.lblResulotionNote.Visible = False
        '
        'cmbUploadResulotion
        '
        Me.cmbUploadResulotion.Enabled = False
        Me.cmbUploadResulotion.Font = New System.Drawing.Font("Arial Unicode MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.cmbUploadResulotion.FormattingEnabled = True
        Me.cmbUploadResulotion.Location = New System.Drawing.Point(131, 57)
        Me.cmbUploadResulotion.Name = "cmbUploadResulotion"
        Me.cmbUploadResulotion.Size = New System.Drawing.Size(145, 23)
        Me.cmbUploadResulotion.TabIndex = 30
        '
        'lblIntervals
        '
        Me.lblIntervals.AutoSize = True
        Me.lblIntervals.Enabled = False
        Me.lblIntervals.Font = New System.Drawing.Font("Arial Unicode MS", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(177, Byte))
        Me.lblIntervals.Location = New System.Drawing.Point(34, 55)
        Me.lblIntervals.Name = "lblIntervals"
        Me.lblIntervals.Size = New System.Drawing.Size(89, 15)
        Me.lblIntervals.TabIndex = 29
        Me.lblIntervals.Text = "Upload Intervals:"
        '
        'frmSensorsDBSetting
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(532, 495)
        Me.ControlBox = False
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.grpSensorsUploadSelect)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnSave)
        Me.Name = "frmSensorsDBSetting"
        Me.Text = "frmSensorsDBSetting"
        Me.grpSensorsUploadSelect.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents grpSensorsUploadSelect As System.Windows.Forms.GroupBox
    Friend WithEvents grpTables As System.Windows.Forms.GroupBox
    Friend WithEvents grpHouses As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents chkActivate As System.Windows.Forms.CheckBox
    Friend WithEvents lblResulotionNote As System.Windows.Forms.Label
    Friend WithEvents cmbUploadResulotion As System.Windows.Forms.ComboBox
    Friend WithEvents lblIntervals As System.Windows.Forms.Label
    Friend WithEvents lblCollectAt As System.Windows.Forms.Label
    Friend WithEvents txtOnceADayTime As System.Windows.Forms.TextBox
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
End Class
