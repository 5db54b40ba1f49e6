' Checks that saving the sensors upload form with no interval selected leaves the manager's
' two-hour upload interval unchanged. Shared globals are set before the form is built: the site
' has no controllers, the English messages come from the output's LanguageFiles folder, and a new
' manager holds the interval.
Imports DalnoMex

''' <summary>
''' The sensors upload settings form.
''' </summary>
Public Class SensorsDBFormTests

    <Fact>
    Public Sub SavingTheSensorsFormWithNoIntervalChosenKeepsTheStoredInterval()
        CyroTix.modGlobals.mySite.Controllers.Clear()
        CyroTix.modGlobals.Language = Utilities.Load_International_Msg(Lang.ENGLISH, Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "LanguageFiles", CyroTix.modGlobals.LANGUAGE_FILE))
        CyroTix.modGlobals.g_objSensorsDBManager = New SensorsDBManager.clsSensorsDBManager(New SensorsDBManager.SensorsDBSettings With {.UploadInterval = COLLECT_RESULOTION.Two_Hours})
        Using objForm As New CyroTix.frmSensorsDBSetting
            objForm.Show()
            ' The choice cleared, as typing over the interval's text leaves it.
            objForm.cmbUploadResulotion.SelectedIndex = -1
            objForm.btnSave.PerformClick()
        End Using
        ' Read from the global manager, which the save click may have rewritten.
        Assert.Equal(COLLECT_RESULOTION.Two_Hours, CyroTix.modGlobals.g_objSensorsDBManager.UploadIntervals)
    End Sub

End Class
