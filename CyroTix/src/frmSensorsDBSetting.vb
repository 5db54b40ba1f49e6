' Lets the user set up sensor-table uploads for each house of the site: whether uploading is
' active, how often it runs, the hour for once-a-day mode, and which tables of each house are
' sent. On load, the global settings are read from g_objSensorsDBManager. A table list for each
' controller is read from Tables.mdb into m_dicHousesUploadDef, and each house gets one clickable
' label. Clicking a label rebuilds the check boxes for that house, and ticking a box edits that
' house's definition in memory. Only Save writes the interval, time and table definitions back,
' but the activate check box pushes its flag at once.
Option Explicit On
Imports DalnoMex
Imports SensorsDBManager

Public Class frmSensorsDBSetting
    Private Delegate Sub CheckBoxClickCallback(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Holds only the most recently created check box; each call to AddCheckBoxToGroupBox
    ''' overwrites it.
    ''' </summary>
    Private m_objCheckBox As CheckBox
    ''' <summary>
    ''' ControllerID of the house whose tables are shown and edited; 0 means no house has been
    ''' chosen yet.
    ''' </summary>
    Private m_intCurrentHouse As Integer
    Private m_intControlTop As Integer
    Private m_intControlLeft As Integer
    ''' <summary>
    ''' Counts controls added by both AddLabelToGroupBox and AddCheckBoxToGroupBox. AddHouseLabel
    ''' uses it as an index into grpHouses.Controls, which holds only while every label is added
    ''' before any check box, as LoadHousesData does.
    ''' </summary>
    Private m_intControlsCounter As Integer
    Private m_intNufControlsColumns As Integer
    ''' <summary>
    ''' Keyed and ordered by ControllerID, so house labels come out in ascending ID order; only
    ''' houses whose table query returned a result are added.
    ''' </summary>
    Private m_objListSiteHouseInfo As New SortedDictionary(Of Integer, DalnoMex.ControllerInfo)
    Private m_dicHousesUploadDef As New Dictionary(Of Integer, HouseTablesUploadDef)

    Private m_intCounter As Integer = 0
    ''' <summary>
    ''' Hour shown in txtOnceADayTime while spinning; it starts at the default Date, not at the
    ''' loaded upload time.
    ''' </summary>
    Private m_objTempTime As Date
    Private m_intLastValue As Integer = 0
    Private m_boolCountingEnable As Boolean

#Region "Form Controls Event Handlers"
    Private Sub frmSensorsDBSetting_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        LoadActiveAndIntervalSetting()
        LoadHousesData(mySite.Controllers)
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        g_objSensorsDBManager.EnableDisableUpload = Me.chkActivate.Checked
        If Me.cmbUploadResulotion.SelectedIndex >= 0 Then
            ' Index 0 becomes 5, index 1 becomes 6, and so on; with no selection the stored
            ' interval is left as it was.
            g_objSensorsDBManager.UploadIntervals = CType(Me.cmbUploadResulotion.SelectedIndex + 5, COLLECT_RESULOTION)
        End If
        g_objSensorsDBManager.UpLoadTime = Me.txtOnceADayTime.Text
        ' Every loaded house is saved, whether or not its boxes were touched.
        For Each objUploadDef As HouseTablesUploadDef In m_dicHousesUploadDef.Values
            g_objSensorsDBManager.SaveHouseTablesDef(objUploadDef)
        Next

        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub NumericUpDown1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles NumericUpDown1.ValueChanged
        ' Ignores value changes made before the form is shown.
        If Not Me.Visible Then Exit Sub

        ' The first visible change only arms counting and moves no hour.
        If m_boolCountingEnable Then
            ' A value not above the last one counts as a step down. Example: last value 3, new
            ' value 4 moves 22:00 to 23:00, and one more step up gives 00:00, because only
            ' TimeOfDay.Hours is shown.
            If m_intLastValue >= Me.NumericUpDown1.Value Then
                m_objTempTime = DateAdd(DateInterval.Hour, -1, m_objTempTime)
            Else
                m_objTempTime = DateAdd(DateInterval.Hour, 1, m_objTempTime)
            End If
            m_intLastValue = Me.NumericUpDown1.Value
            Me.txtOnceADayTime.Text = String.Format("{0:00}", m_objTempTime.TimeOfDay.Hours) & ":00"
            m_intCounter += 1
            ' After 25 steps the spinner is reset to 1. If that changes its value, this handler
            ' runs again inside itself, takes the Else branch and re-arms counting before the last
            ' value and counter are reset.
            If m_intCounter = 25 Then
                m_boolCountingEnable = False
                Me.NumericUpDown1.Value = 1
                m_intLastValue = 0
                m_intCounter = 1
            End If

        Else
            m_boolCountingEnable = True
        End If

    End Sub

#End Region

#Region "Controls Engine"
    Private Sub LoadHousesData(ByVal ExistHouseInSite As LinkedList(Of cController))

        ' 0 serves as the no-house sentinel checked below.
        m_intCurrentHouse = 0

        For Each objHouse As cController In ExistHouseInSite
            LoadDefaultTablesDefFromDB(objHouse.ControllerInfo, clsSensorsDBManager.SensorsTableKey(objHouse.ControllerInfo))
        Next

        For Each objHouse As DalnoMex.ControllerInfo In m_objListSiteHouseInfo.Values
            ' The first house taken is the one with the smallest ControllerID, because the
            ' dictionary is sorted.
            If m_intCurrentHouse = 0 Then m_intCurrentHouse = objHouse.ControllerID

            AddHouseLabel(objHouse.ControllerID)
        Next

        ' With no loaded houses, the tables group stays empty.
        If Not (m_intCurrentHouse = 0) Then LoadHouseTables()
    End Sub

    ''' <summary>
    ''' this sub mostly for new Houses in a site that do not have Tables Definition
    ''' </summary>
    Private Sub LoadDefaultTablesDefFromDB(ByVal HouseInfo As DalnoMex.ControllerInfo, ByVal SensorsDBTable As String)
        Dim DT As DataTable

        ' "]" is stripped so the key cannot close the bracketed table name. Only rows with sensor
        ' names are read.
        DT = DalnoMex.Utilities.Select_from_database("SELECT table_name,UploadTable,TableOrder FROM [" & Replace(SensorsDBTable, "]", "") & "_SensorsTable] WHERE [TableSensorNames] IS NOT NULL", DBFolder & "Tables.mdb")

        ' A house whose query gives no result gets neither a label nor an upload definition.
        If DT Is Nothing Then Exit Sub

        Dim objUploadDef As New HouseTablesUploadDef(HouseInfo)

        For Each objRow As DataRow In DT.Rows
            Dim objTableDef As New TableUploadSetting
            objTableDef.TableName = objRow("table_name")
            objTableDef.TableSelectForUpload = objRow("UploadTable")
            objTableDef.TableOrder = objRow("TableOrder")
            objUploadDef.TablesDef.Add(objTableDef)
            objUploadDef.SortTables()
        Next

        ' Add throws if the same ControllerID comes twice, whereas the indexer on the next line
        ' would overwrite.
        m_objListSiteHouseInfo.Add(HouseInfo.ControllerID, HouseInfo)
        m_dicHousesUploadDef(HouseInfo.ControllerID) = objUploadDef

    End Sub

#Region "Adding Dynamic Controls"

    Private Sub AddHouseLabel(ByVal HouseNumber As Integer)
        AddLabelToGroupBox(grpHouses, HouseNumber, 80, True, AddressOf LoadTablesListForHouse)

        ' Each ninth label starts a new column at the first label's top. Example: after label 9
        ' (left 0, width 80), the next left is 85. The group box widens only from the second new
        ' column on, that is after label 18.
        If (m_intControlsCounter Mod 9 = 0) And (m_intControlsCounter > 0) Then
            m_intControlTop = grpHouses.Controls(0).Top
            m_intControlLeft = grpHouses.Controls(m_intControlsCounter - 1).Left + 5 + grpHouses.Controls(m_intControlsCounter - 1).Width
            m_intNufControlsColumns += 1
            If m_intNufControlsColumns >= 2 Then grpHouses.Width += 5 + grpHouses.Controls(m_intControlsCounter - 1).Width
        Else
            ' Otherwise the next label goes 1 pixel below the previous one.
            m_intControlTop = grpHouses.Controls(m_intControlsCounter - 1).Top + grpHouses.Controls(m_intControlsCounter - 1).Height + 1
        End If
    End Sub

    Private Sub LoadTablesListForHouse(ByVal sender As Object, ByVal e As EventArgs)

        ' The label's Tag holds the house number as text, converted here to the integer key.
        m_intCurrentHouse = sender.Tag
        LoadHouseTables()
    End Sub

    ''' <summary>
    ''' One check box per sensors table of the current house, one under the other.
    ''' </summary>
    Private Sub LoadHouseTables()
        ' Boxes start at 20 to clear the group caption and step by 19: height 18 plus a 1-pixel
        ' gap.
        Dim intTop As Integer = 20
        ' Drops the previous house's boxes before the current house's are built.
        grpTables.Controls.Clear()
        grpTables.Text = "House " & m_intCurrentHouse
        For Each objTableDef As TableUploadSetting In m_dicHousesUploadDef(m_intCurrentHouse).TablesDef
            AddCheckBoxToGroupBox(grpTables, objTableDef.TableName, objTableDef.TableOrder, grpTables.Width - 20, intTop, 10, objTableDef.TableSelectForUpload, AddressOf HandleTableChkboxClick)
            intTop += 19
        Next
    End Sub

    Private Sub HandleTableChkboxClick(ByVal sender As Object, ByVal e As EventArgs)
        For Each objTableDef As TableUploadSetting In m_dicHousesUploadDef(m_intCurrentHouse).TablesDef
            ' Boxes are matched by TableOrder held in their Tag, so every definition with that
            ' order takes the box's state.
            If objTableDef.TableOrder = CInt(sender.Tag) Then objTableDef.TableSelectForUpload = CType(sender, CheckBox).Checked
        Next
    End Sub

    Private Sub AddCheckBoxToGroupBox(ByRef grpBox As GroupBox, ByVal Text As String, ByVal TableOrder As Integer, ByVal width As Integer, ByVal top As Integer, ByVal left As Integer, ByVal CheckState As Boolean, ByVal CheckBoxClickHandler As EventHandler)
        m_objCheckBox = New CheckBox

        m_objCheckBox.Left = left
        m_objCheckBox.Top = top

        m_objCheckBox.Font = New Font("Arial Unicode MS", 8.25, FontStyle.Regular, GraphicsUnit.Point, CType(177, Byte))

        m_objCheckBox.AutoSize = False
        m_objCheckBox.Height = 18
        m_objCheckBox.TextAlign = ContentAlignment.MiddleLeft

        m_objCheckBox.Text = Text
        m_objCheckBox.Tag = TableOrder
        m_objCheckBox.Width = width
        ' Checked is set before AddHandler, so setting the stored state does not fire the click
        ' handler.
        m_objCheckBox.Checked = CheckState
        m_objCheckBox.RightToLeft = Windows.Forms.RightToLeft.No
        AddHandler m_objCheckBox.CheckedChanged, CheckBoxClickHandler
        grpBox.Controls.Add(m_objCheckBox)
        m_intControlsCounter += 1
    End Sub
    Private Sub AddLabelToGroupBox(ByRef grpBox As GroupBox, ByVal Text As String, ByVal width As Integer, ByVal CheckState As Boolean, ByVal LabelClickHandler As EventHandler)
        Dim objLabel As New Label

        ' The position comes from the fields AddHouseLabel advances; the first label lands at 0,0
        ' because they start at zero.
        objLabel.Left = m_intControlLeft
        objLabel.Top = m_intControlTop
        objLabel.Tag = Text

        objLabel.Font = New Font("Arial Unicode MS", 9.75, FontStyle.Bold, GraphicsUnit.Point, CType(177, Byte))
        objLabel.BackColor = Color.LightSkyBlue
        objLabel.ForeColor = Color.Navy
        objLabel.AutoSize = False
        objLabel.Height = 18
        objLabel.TextAlign = ContentAlignment.MiddleLeft

        objLabel.Text = "House " & Text
        objLabel.Width = width
        objLabel.RightToLeft = Windows.Forms.RightToLeft.No

        AddHandler objLabel.Click, LabelClickHandler
        grpBox.Controls.Add(objLabel)
        m_intControlsCounter += 1
    End Sub
#End Region

#End Region

#Region "Upload Time Special Controls"
    Private Sub LoadActiveAndIntervalSetting()
        Me.chkActivate.Checked = g_objSensorsDBManager.IsActive
        Me.txtOnceADayTime.Text = g_objSensorsDBManager.UpLoadTime

        ' One item is added per enum value from One_Hour to OnceADay, so OnceADay is always the
        ' last item, as HandleResulotionSelect assumes.
        For i As COLLECT_RESULOTION = COLLECT_RESULOTION.One_Hour To COLLECT_RESULOTION.OnceADay
            If Not (i = COLLECT_RESULOTION.OnceADay) Then
                Me.cmbUploadResulotion.Items.Add(Language("COMMON_Every") & " " & Language("COMMON_CollectResulotion_" & i.ToString))
            Else
                Me.cmbUploadResulotion.Items.Add(Language("COMMON_CollectResulotion_" & i.ToString))
            End If
        Next
        Me.cmbUploadResulotion.Text = Language("COMMON_Select")

        ' The combo text is set to the same localized label as the loaded interval's item, because
        ' HandleResulotionSelect compares text.
        If g_objSensorsDBManager.UploadIntervals = COLLECT_RESULOTION.OnceADay Then
            Me.cmbUploadResulotion.Text = Language("COMMON_CollectResulotion_" & g_objSensorsDBManager.UploadIntervals.ToString)
        Else
            Me.cmbUploadResulotion.Text = Language("COMMON_Every") & " " & Language("COMMON_CollectResulotion_" & g_objSensorsDBManager.UploadIntervals.ToString)
        End If

        ' When inactive, everything is hidden and the text is reset, so HandleResulotionSelect
        ' also hides the time controls and note.
        If Me.chkActivate.Checked = False Then
            Me.cmbUploadResulotion.Visible = False
            Me.lblIntervals.Visible = False
            Me.lblResulotionNote.Visible = False
            Me.NumericUpDown1.Visible = False
            Me.lblCollectAt.Visible = False
            Me.txtOnceADayTime.Visible = False
            Me.cmbUploadResulotion.Text = Language("COMMON_Select")
        Else
            Me.cmbUploadResulotion.Visible = True
            Me.lblIntervals.Visible = True
            Me.cmbUploadResulotion.Enabled = True
            Me.lblIntervals.Enabled = True
        End If

        Call HandleResulotionSelect()
    End Sub

    Private Sub HandleResulotionSelect()
        ' The once-a-day case is decided by the displayed text, not by the index.
        If Me.cmbUploadResulotion.Text = Language("COMMON_CollectResulotion_OnceADay") Then
            Me.lblCollectAt.Visible = True
            Me.txtOnceADayTime.Visible = True
            Me.NumericUpDown1.Visible = True
            Me.lblResulotionNote.Visible = False
        Else
            Me.lblCollectAt.Visible = False
            Me.txtOnceADayTime.Visible = False
            Me.NumericUpDown1.Visible = False
        End If

        ' The note is shown only for a real selection other than the last (once-a-day) item, and
        ' only while uploading is active.
        If (Me.cmbUploadResulotion.Text <> Language("COMMON_Select")) And (Me.cmbUploadResulotion.SelectedIndex >= 0) And (Me.cmbUploadResulotion.SelectedIndex < (Me.cmbUploadResulotion.Items.Count - 1)) And (Me.chkActivate.Checked) Then
            Me.lblResulotionNote.Visible = True
        Else
            Me.lblResulotionNote.Visible = False
        End If
    End Sub
#End Region

#Region "More Form Controls Event Handlers"
    Private Sub cmbUploadResulotion_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbUploadResulotion.SelectedIndexChanged
        Call HandleResulotionSelect()
    End Sub

    Private Sub chkActivate_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkActivate.CheckedChanged
        ' This also runs when loading sets Checked from the stored flag, before the combo has been
        ' filled.
        If Me.chkActivate.Checked = True Then
            Me.cmbUploadResulotion.Enabled = True
            Me.lblIntervals.Enabled = True
            Me.lblResulotionNote.Enabled = True
            Me.cmbUploadResulotion.Visible = True
            Me.lblIntervals.Visible = True
            Me.NumericUpDown1.Visible = False
            Me.lblCollectAt.Visible = False
        Else
            Me.cmbUploadResulotion.Enabled = False
            Me.lblIntervals.Enabled = False
            Me.lblResulotionNote.Enabled = False
            Me.cmbUploadResulotion.Visible = False
            Me.lblIntervals.Visible = False
            Me.lblResulotionNote.Visible = False
            Me.NumericUpDown1.Visible = False
            Me.lblCollectAt.Visible = False
            Me.txtOnceADayTime.Visible = False
        End If

        ' The flag reaches the manager immediately, so closing with Cancel does not undo it.
        g_objSensorsDBManager.EnableDisableUpload = chkActivate.Checked

        Call HandleResulotionSelect()

    End Sub

#End Region

End Class
