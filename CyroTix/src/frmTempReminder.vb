''' <summary>
''' Reminds the user that a house's set temperature is due to change (the controller's reminder
''' flag); the house, its current set temperature and the day of the last reminder are set before
''' Show.
''' </summary>
Public Class frmTempReminder

    Public barn As Integer
    Public last_day As Integer
    Public CurrentTemperature As Object

    Private Sub frmTempReminder_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = My.Application.Info.ProductName
        lblMessage.Text = Language("COMMON_house") & " " & barn & ": " & Language("COMMON_Temperature_Reminder") & " " & CStr(CurrentTemperature) &
                          " (" & Language("COMMON_Day") & " " & last_day & ")"
        btnOK.Text = Language("COMMON_ok")
    End Sub

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.Hide()
    End Sub

End Class
