<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConnectToFarm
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
        Me.lblConnectTo = New System.Windows.Forms.Label()
        Me.cmbFarmList = New System.Windows.Forms.ComboBox()
        Me.lblFarm = New System.Windows.Forms.Label()
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.btnNewFarm = New System.Windows.Forms.Button()
        Me.btnAbort = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblConnectTo
        '
        Me.lblConnectTo.AutoSize = True
        Me.lblConnectTo.Location = New System.Drawing.Point(20, 27)
        Me.lblConnectTo.Name = "lblConnectTo"
        Me.lblConnectTo.Size = New System.Drawing.Size(63, 13)
        Me.lblConnectTo.TabIndex = 0
        Me.lblConnectTo.Text = "Connect To"
        '
        'cmbFarmList
        '
        Me.cmbFarmList.FormattingEnabled = True
        Me.cmbFarmList.Location = New System.Drawing.Point(89, 23)
        Me.cmbFarmList.Name = "cmbFarmList"
        Me.cmbFarmList.Size = New System.Drawing.Size(189, 21)
        Me.cmbFarmList.TabIndex = 1
        '
        'lblFarm
        '
        Me.lblFarm.AutoSize = True
        Me.lblFarm.Location = New System.Drawing.Point(284, 27)
        Me.lblFarm.Name = "lblFarm"
        Me.lblFarm.Size = New System.Drawing.Size(30, 13)
        Me.lblFarm.TabIndex = 2
        Me.lblFarm.Text = "Farm"
        '
        'btnConnect
        '
        Me.btnConnect.Location = New System.Drawing.Point(125, 62)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(75, 23)
        Me.btnConnect.TabIndex = 3
        Me.btnConnect.Text = "Connect"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'btnNewFarm
        '
        Me.btnNewFarm.Location = New System.Drawing.Point(320, 23)
        Me.btnNewFarm.Name = "btnNewFarm"
        Me.btnNewFarm.Size = New System.Drawing.Size(90, 23)
        Me.btnNewFarm.TabIndex = 4
        Me.btnNewFarm.Text = "Add New Farm"
        Me.btnNewFarm.UseVisualStyleBackColor = True
        '
        'btnAbort
        '
        Me.btnAbort.Location = New System.Drawing.Point(230, 62)
        Me.btnAbort.Name = "btnAbort"
        Me.btnAbort.Size = New System.Drawing.Size(75, 23)
        Me.btnAbort.TabIndex = 5
        Me.btnAbort.Text = "Abort"
        Me.btnAbort.UseVisualStyleBackColor = True
        '
        'frmConnectToFarm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(430, 109)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnAbort)
        Me.Controls.Add(Me.btnNewFarm)
        Me.Controls.Add(Me.btnConnect)
        Me.Controls.Add(Me.lblFarm)
        Me.Controls.Add(Me.cmbFarmList)
        Me.Controls.Add(Me.lblConnectTo)
        Me.Name = "frmConnectToFarm"
        Me.Text = "Select Farm To Connect"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblConnectTo As System.Windows.Forms.Label
    Friend WithEvents cmbFarmList As System.Windows.Forms.ComboBox
    Friend WithEvents lblFarm As System.Windows.Forms.Label
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents btnNewFarm As System.Windows.Forms.Button
    Friend WithEvents btnAbort As System.Windows.Forms.Button
End Class
