''' <summary>
''' Lets the user pick the farm to connect to from the local FarmList.mdb database, showing only
''' farms that suit the current connection type. The farm name chosen for the current conn_type key
''' is stored in global settings and placed in the box when the form loads. Connect writes the
''' chosen name back under that key and closes with OK, and Abort closes with Abort. Adding a farm
''' inserts its name into the database and then reloads the list.
''' </summary>
Public Class frmConnectToFarm
    Private Sub frmConnectToFarm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Language.Item("SelectFarmToConnect")
        lblConnectTo.Text = Language.Item("ConnectTo")
        lblFarm.Text = Language.Item("Farm")
        LoadFarmNameList()

        ' Only a non-empty stored name is applied, after the list has been bound, so the previous
        ' choice is put back in the box.
        If config_set.global_set.Item(config_set.comm_set.conn_type) <> "" Then
            cmbFarmList.Text = config_set.global_set.Item(config_set.comm_set.conn_type)
        End If
    End Sub


    Private Sub btnConnect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnConnect.Click
        ' With no farm chosen, the dialog stays open and the stored setting is left as it was.
        If cmbFarmList.Text <> "" Then
            config_set.global_set.Item(config_set.comm_set.conn_type) = cmbFarmList.Text
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()

        End If
    End Sub
    Private Sub btnNewFarm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNewFarm.Click
        Dim addfarm As New frmAddListLocal
        ' This form is hidden while the modal add dialog is open and shown again once that dialog
        ' closes.
        Me.Hide()
        addfarm.ShowDialog()
        Me.Show()
        If addfarm.FarmName <> "" Then
            ' Single quotes are doubled for the SQL literal, so Farm's is sent as 'Farm''s'.
            DalnoMex.Utilities.Command_on_database("INSERT INTO FarmList (Farm_Name) VALUES ('" & addfarm.FarmName.Replace("'", "''") & "')", DalnoMex.modConsts.DBFolder & "FarmList.mdb")
            LoadFarmNameList()
        End If
    End Sub
    Private Sub btnAbort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAbort.Click
        Me.DialogResult = Windows.Forms.DialogResult.Abort
        Me.Close()
    End Sub
    Private Sub LoadFarmNameList()
        Dim Query As String
        Dim farmNameList As DataTable

        ' The binding is removed first, because Items.Clear is not allowed while a DataSource is
        ' set.
        cmbFarmList.DataSource = Nothing
        cmbFarmList.Items.Clear()
        Query = "SELECT Farm_Name FROM FarmList WHERE "

        '2012-11-29 - selected farm type from iChip to IP to Modem the links will change and presented properly!
        'selecting connection type where if it is phone type- intialized farms with phones, if it is iChip initializing Farms with iChip_SN
        Select Case mySite.CurrentConnectionType
            Case Communication.TransportersType.ChipType
                Query += "iChip_SN<>''"
            Case Communication.TransportersType.ModemType
                Query += "Farm_Phone<>''"
            Case Communication.TransportersType.IPType
                ' IP farms are rows where both columns are NULL, so a row with empty strings in
                ' those columns is not listed here.
                Query += "iChip_SN is null and Farm_Phone is null"
        End Select


        farmNameList = DalnoMex.Utilities.Select_from_database(Query, DalnoMex.modConsts.DBFolder & "FarmList.mdb")
        cmbFarmList.DataSource = farmNameList
        cmbFarmList.DisplayMember = "Farm_Name"


    End Sub
End Class
