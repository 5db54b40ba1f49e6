<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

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

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.lblConnectionType = New System.Windows.Forms.Label()
        Me.cmbConnectionType = New System.Windows.Forms.ComboBox()
        Me.btnSelectFarm = New System.Windows.Forms.Button()
        Me.lblFarm = New System.Windows.Forms.Label()
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.btnLoadSettings = New System.Windows.Forms.Button()
        Me.btnSensorsDB = New System.Windows.Forms.Button()
        Me.btnLogger = New System.Windows.Forms.Button()
        Me.lstHouses = New System.Windows.Forms.ListBox()
        Me.dgvMainScreen = New System.Windows.Forms.DataGridView()
        Me.btnGraph = New System.Windows.Forms.Button()
        Me.btnSet = New System.Windows.Forms.Button()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.ImgListRelay = New System.Windows.Forms.ImageList(Me.components)
        Me.ImgListLight = New System.Windows.Forms.ImageList(Me.components)
        Me.tmrMainScreen = New System.Windows.Forms.Timer(Me.components)
        Me.mnuController = New System.Windows.Forms.MenuStrip()
        Me.lblTable = New System.Windows.Forms.Label()
        Me.dgvTable = New System.Windows.Forms.DataGridView()
        Me.lblDownGrid = New System.Windows.Forms.Label()
        Me.dgvDownGrid = New System.Windows.Forms.DataGridView()
        Me.btnCollect = New System.Windows.Forms.Button()
        Me.btnSaveSettingFile = New System.Windows.Forms.Button()
        Me.btnLoadSettingFile = New System.Windows.Forms.Button()
        Me.btnOffline = New System.Windows.Forms.Button()
        Me.HotKeysPanel = New System.Windows.Forms.FlowLayoutPanel()
        Me.MonthCalendar1 = New System.Windows.Forms.MonthCalendar()
        CType(Me.dgvMainScreen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvDownGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblConnectionType
        '
        Me.lblConnectionType.AutoSize = True
        Me.lblConnectionType.Location = New System.Drawing.Point(12, 15)
        Me.lblConnectionType.Name = "lblConnectionType"
        Me.lblConnectionType.Size = New System.Drawing.Size(90, 15)
        Me.lblConnectionType.Text = "Connection"
        '
        'cmbConnectionType
        '
        Me.cmbConnectionType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbConnectionType.Location = New System.Drawing.Point(110, 12)
        Me.cmbConnectionType.Name = "cmbConnectionType"
        Me.cmbConnectionType.Size = New System.Drawing.Size(120, 23)
        Me.cmbConnectionType.TabIndex = 0
        '
        'btnSelectFarm
        '
        Me.btnSelectFarm.Location = New System.Drawing.Point(240, 11)
        Me.btnSelectFarm.Name = "btnSelectFarm"
        Me.btnSelectFarm.Size = New System.Drawing.Size(100, 25)
        Me.btnSelectFarm.TabIndex = 1
        Me.btnSelectFarm.Text = "Farm..."
        '
        'lblFarm
        '
        Me.lblFarm.AutoSize = True
        Me.lblFarm.Location = New System.Drawing.Point(350, 15)
        Me.lblFarm.Name = "lblFarm"
        Me.lblFarm.Size = New System.Drawing.Size(40, 15)
        '
        'btnConnect
        '
        Me.btnConnect.Location = New System.Drawing.Point(12, 45)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(100, 25)
        Me.btnConnect.TabIndex = 2
        Me.btnConnect.Text = "Connect"
        '
        'btnLoadSettings
        '
        Me.btnLoadSettings.Enabled = False
        Me.btnLoadSettings.Location = New System.Drawing.Point(120, 45)
        Me.btnLoadSettings.Name = "btnLoadSettings"
        Me.btnLoadSettings.Size = New System.Drawing.Size(120, 25)
        Me.btnLoadSettings.TabIndex = 3
        Me.btnLoadSettings.Text = "Settings tables..."
        '
        'btnSensorsDB
        '
        Me.btnSensorsDB.Location = New System.Drawing.Point(248, 45)
        Me.btnSensorsDB.Name = "btnSensorsDB"
        Me.btnSensorsDB.Size = New System.Drawing.Size(120, 25)
        Me.btnSensorsDB.TabIndex = 4
        Me.btnSensorsDB.Text = "Sensors DB..."
        '
        'btnLogger
        '
        Me.btnLogger.Location = New System.Drawing.Point(376, 45)
        Me.btnLogger.Name = "btnLogger"
        Me.btnLogger.Size = New System.Drawing.Size(100, 25)
        Me.btnLogger.TabIndex = 5
        Me.btnLogger.Text = "Log..."
        '
        'lstHouses
        '
        Me.lstHouses.Location = New System.Drawing.Point(12, 80)
        Me.lstHouses.Name = "lstHouses"
        Me.lstHouses.Size = New System.Drawing.Size(150, 300)
        Me.lstHouses.TabIndex = 6
        '
        'dgvMainScreen
        '
        Me.dgvMainScreen.AllowUserToAddRows = False
        Me.dgvMainScreen.AllowUserToDeleteRows = False
        Me.dgvMainScreen.Location = New System.Drawing.Point(170, 80)
        Me.dgvMainScreen.Name = "dgvMainScreen"
        Me.dgvMainScreen.ReadOnly = True
        Me.dgvMainScreen.RowHeadersVisible = False
        Me.dgvMainScreen.Size = New System.Drawing.Size(410, 300)
        Me.dgvMainScreen.TabIndex = 7
        '
        'btnGraph
        '
        Me.btnGraph.Enabled = False
        Me.btnGraph.Location = New System.Drawing.Point(810, 390)
        Me.btnGraph.Name = "btnGraph"
        Me.btnGraph.Size = New System.Drawing.Size(85, 25)
        Me.btnGraph.TabIndex = 8
        Me.btnGraph.Text = "Graph"
        '
        'btnSet
        '
        Me.btnSet.Enabled = False
        Me.btnSet.Location = New System.Drawing.Point(905, 390)
        Me.btnSet.Name = "btnSet"
        Me.btnSet.Size = New System.Drawing.Size(85, 25)
        Me.btnSet.TabIndex = 9
        Me.btnSet.Text = "Set"
        '
        'lblMessage
        '
        Me.lblMessage.Location = New System.Drawing.Point(12, 425)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(978, 20)
        '
        'mnuController
        '
        Me.mnuController.AutoSize = False
        Me.mnuController.Dock = System.Windows.Forms.DockStyle.None
        Me.mnuController.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.mnuController.Location = New System.Drawing.Point(590, 11)
        Me.mnuController.Name = "mnuController"
        Me.mnuController.Size = New System.Drawing.Size(400, 58)
        Me.mnuController.TabIndex = 10
        '
        'lblTable
        '
        Me.lblTable.Location = New System.Drawing.Point(590, 80)
        Me.lblTable.Name = "lblTable"
        Me.lblTable.Size = New System.Drawing.Size(400, 20)
        '
        'dgvTable
        '
        Me.dgvTable.AllowUserToAddRows = False
        Me.dgvTable.AllowUserToDeleteRows = False
        Me.dgvTable.Location = New System.Drawing.Point(590, 100)
        Me.dgvTable.Name = "dgvTable"
        Me.dgvTable.RowHeadersVisible = False
        Me.dgvTable.Size = New System.Drawing.Size(400, 280)
        Me.dgvTable.TabIndex = 11
        '
        'lblDownGrid
        '
        Me.lblDownGrid.Location = New System.Drawing.Point(590, 280)
        Me.lblDownGrid.Name = "lblDownGrid"
        Me.lblDownGrid.Size = New System.Drawing.Size(400, 15)
        Me.lblDownGrid.Visible = False
        '
        'dgvDownGrid
        '
        Me.dgvDownGrid.AllowUserToAddRows = False
        Me.dgvDownGrid.AllowUserToDeleteRows = False
        Me.dgvDownGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgvDownGrid.Location = New System.Drawing.Point(590, 295)
        Me.dgvDownGrid.Name = "dgvDownGrid"
        Me.dgvDownGrid.RowHeadersVisible = False
        Me.dgvDownGrid.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.dgvDownGrid.Size = New System.Drawing.Size(400, 85)
        Me.dgvDownGrid.TabIndex = 17
        Me.dgvDownGrid.Visible = False
        '
        'MonthCalendar1
        '
        Me.MonthCalendar1.MaxSelectionCount = 1
        Me.MonthCalendar1.Name = "MonthCalendar1"
        Me.MonthCalendar1.Visible = False
        '
        'ImgListRelay
        '
        Me.ImgListRelay.ImageSize = New System.Drawing.Size(16, 16)
        '
        'ImgListLight
        '
        Me.ImgListLight.ImageSize = New System.Drawing.Size(16, 16)
        '
        'tmrMainScreen
        '
        Me.tmrMainScreen.Interval = 5000
        '
        'btnCollect
        '
        Me.btnCollect.Enabled = False
        Me.btnCollect.Location = New System.Drawing.Point(12, 390)
        Me.btnCollect.Name = "btnCollect"
        Me.btnCollect.Size = New System.Drawing.Size(110, 25)
        Me.btnCollect.TabIndex = 12
        Me.btnCollect.Text = "Collect history"
        '
        'btnSaveSettingFile
        '
        Me.btnSaveSettingFile.Enabled = False
        Me.btnSaveSettingFile.Location = New System.Drawing.Point(130, 390)
        Me.btnSaveSettingFile.Name = "btnSaveSettingFile"
        Me.btnSaveSettingFile.Size = New System.Drawing.Size(130, 25)
        Me.btnSaveSettingFile.TabIndex = 13
        Me.btnSaveSettingFile.Text = "Save settings file..."
        '
        'btnLoadSettingFile
        '
        Me.btnLoadSettingFile.Enabled = False
        Me.btnLoadSettingFile.Location = New System.Drawing.Point(268, 390)
        Me.btnLoadSettingFile.Name = "btnLoadSettingFile"
        Me.btnLoadSettingFile.Size = New System.Drawing.Size(130, 25)
        Me.btnLoadSettingFile.TabIndex = 14
        Me.btnLoadSettingFile.Text = "Load settings file..."
        '
        'btnOffline
        '
        Me.btnOffline.Location = New System.Drawing.Point(406, 390)
        Me.btnOffline.Name = "btnOffline"
        Me.btnOffline.Size = New System.Drawing.Size(100, 25)
        Me.btnOffline.TabIndex = 15
        Me.btnOffline.Text = "Open offline"
        '
        'HotKeysPanel
        '
        Me.HotKeysPanel.AutoScroll = True
        Me.HotKeysPanel.Location = New System.Drawing.Point(12, 450)
        Me.HotKeysPanel.Name = "HotKeysPanel"
        Me.HotKeysPanel.Size = New System.Drawing.Size(978, 62)
        Me.HotKeysPanel.TabIndex = 16
        '
        'frmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1002, 520)
        Me.Controls.Add(Me.lblConnectionType)
        Me.Controls.Add(Me.cmbConnectionType)
        Me.Controls.Add(Me.btnSelectFarm)
        Me.Controls.Add(Me.lblFarm)
        Me.Controls.Add(Me.btnConnect)
        Me.Controls.Add(Me.btnLoadSettings)
        Me.Controls.Add(Me.btnSensorsDB)
        Me.Controls.Add(Me.btnLogger)
        Me.Controls.Add(Me.lstHouses)
        Me.Controls.Add(Me.dgvMainScreen)
        Me.Controls.Add(Me.btnGraph)
        Me.Controls.Add(Me.btnSet)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.mnuController)
        Me.Controls.Add(Me.lblTable)
        Me.Controls.Add(Me.dgvTable)
        Me.Controls.Add(Me.lblDownGrid)
        Me.Controls.Add(Me.dgvDownGrid)
        Me.Controls.Add(Me.btnCollect)
        Me.Controls.Add(Me.btnSaveSettingFile)
        Me.Controls.Add(Me.btnLoadSettingFile)
        Me.Controls.Add(Me.btnOffline)
        Me.Controls.Add(Me.HotKeysPanel)
        Me.Controls.Add(Me.MonthCalendar1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "frmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CyroTix"
        CType(Me.dgvMainScreen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvDownGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblConnectionType As System.Windows.Forms.Label
    Friend WithEvents cmbConnectionType As System.Windows.Forms.ComboBox
    Friend WithEvents btnSelectFarm As System.Windows.Forms.Button
    Friend WithEvents lblFarm As System.Windows.Forms.Label
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents btnLoadSettings As System.Windows.Forms.Button
    Friend WithEvents btnSensorsDB As System.Windows.Forms.Button
    Friend WithEvents btnLogger As System.Windows.Forms.Button
    Friend WithEvents lstHouses As System.Windows.Forms.ListBox
    Friend WithEvents dgvMainScreen As System.Windows.Forms.DataGridView
    Friend WithEvents btnGraph As System.Windows.Forms.Button
    Friend WithEvents btnSet As System.Windows.Forms.Button
    Friend WithEvents lblMessage As System.Windows.Forms.Label
    Friend WithEvents ImgListRelay As System.Windows.Forms.ImageList
    Friend WithEvents ImgListLight As System.Windows.Forms.ImageList
    Friend WithEvents tmrMainScreen As System.Windows.Forms.Timer
    Friend WithEvents mnuController As System.Windows.Forms.MenuStrip
    Friend WithEvents lblTable As System.Windows.Forms.Label
    Friend WithEvents dgvTable As System.Windows.Forms.DataGridView
    Friend WithEvents lblDownGrid As System.Windows.Forms.Label
    Friend WithEvents dgvDownGrid As System.Windows.Forms.DataGridView
    Friend WithEvents btnCollect As System.Windows.Forms.Button
    Friend WithEvents btnSaveSettingFile As System.Windows.Forms.Button
    Friend WithEvents btnLoadSettingFile As System.Windows.Forms.Button
    Friend WithEvents btnOffline As System.Windows.Forms.Button
    Friend WithEvents HotKeysPanel As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents MonthCalendar1 As System.Windows.Forms.MonthCalendar

End Class
