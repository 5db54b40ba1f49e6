''' <summary>
''' The installer wizard (in the TelteVioTests surroundings) and SetupHelper CUtils on
''' plain input.
''' </summary>
<Collection("Setup")>
Public Class InstallerFailureTests

    <Fact>
    Public Sub MissingSetupStopsOnTheSetupFailedPage()
        ' Setup.exe sits in a CAB folder under the wizard's own directory; the test deletes it so
        ' that clicking Next fails.
        Dim strSetup As String = Path.Combine(TelteVio.My.MyProject.Application.Info.DirectoryPath, "CAB", "Setup.exe")
        Using objSurroundings As New TelteVioTests()
            File.Delete(strSetup)
            Try
                Using frm As New TelteVio.Form1()
                    frm.Show()
                    frm.cmdNext.PerformClick()
                    ' The failure text is shown and the progress timer has stopped.
                    Assert.StartsWith("CyroTix 1.0.0 Setup failed.", frm.lblInfo.Text)
                    Assert.False(frm.ProgressBarTimer.Enabled)
                End Using
            Finally
                ' Setup.exe is copied back from the test directory even when an assertion fails,
                ' so later Setup tests find it.
                File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Setup.exe"), strSetup, True)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub OldLayoutWithoutCompleteWavIsMovedIntoTheNewFolders()
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "installerfailure_" & Guid.NewGuid().ToString("N"))
        Dim strOldTemp As String = Environment.GetEnvironmentVariable("TEMP")
        Directory.CreateDirectory(strDir)
        ' CUtils writes its log into TEMP.
        Environment.SetEnvironmentVariable("TEMP", strDir)
        Try
            File.WriteAllText(Path.Combine(strDir, "FarmList.mdb"), "farms")
            Dim strNew As String = Path.Combine(strDir, "New")
            ' FarmList.mdb at the old root is moved into the DB folder under the new path.
            Assert.True(New SetupHelper.CUtils().MoveFilesToNewFolders("CyroTix", strDir, strNew))
            Assert.Equal("farms", File.ReadAllText(Path.Combine(strNew, "DB", "FarmList.mdb")))
        Finally
            ' TEMP is restored before the folder holding the log is deleted.
            Environment.SetEnvironmentVariable("TEMP", strOldTemp)
            Directory.Delete(strDir, True)
        End Try
    End Sub

End Class
