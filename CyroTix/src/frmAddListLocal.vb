''' <summary>
''' Dialog that collects a farm name and a controller count. On load it pre-fills the name from the
''' global setting slot indexed by conn_type, and OK writes the name back to that slot and to
''' FarmName.
''' </summary>
Public Class frmAddListLocal
    Public FarmName As String
    Public NofControllers As Integer

    Private Sub cmdOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOk.Click
        FarmName = txtFarmName.Text
        config_set.global_set(config_set.comm_set.conn_type) = FarmName
        NofControllers = Convert.ToInt32(UpDnPrimery.Value)
        ' Hiding rather than closing keeps the form and its public fields readable by the caller.
        ' Cancel also hides, leaving both fields unchanged.
        Me.Hide()
    End Sub

    Private Sub frmAddListLocal_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblFarmName.Text = CStr(Language("COMMON_Farm_Name"))
        lblNofControllers.Text = CStr(Language("COMMON_set_controller_num"))
        cmdcancel.Text = CStr(Language("COMMON_cancel"))
        cmdOk.Text = CStr(Language("COMMON_ok"))

        txtFarmName.Text = CStr(config_set.global_set(config_set.comm_set.conn_type))
    End Sub

    Private Sub cmdcancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdcancel.Click
        Me.Hide()
    End Sub


End Class
