Partial Class frmMain

    ''' <summary>
    ''' The way to the sensors database settings (built with frmSensorsDBSetting).
    ''' </summary>
    Private Sub btnSensorsDB_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSensorsDB.Click
        Using frmSensorsDB As New frmSensorsDBSetting
            frmSensorsDB.ShowDialog(Me)
        End Using
    End Sub

End Class
