''' <summary>
''' SetupHelper CUtils called as a setup's custom action calls it: find the old (1.4.27) layout in the
''' install folder, then move its data into the new DB, Setting and History folders.
''' </summary>
<Collection("Setup")>
Public Class SetupHelperTests
    <Fact>
    Public Sub OldLayoutIsFoundAndMovedIntoTheNewFolders()
        ' The GUID-named folder is the install folder; Finally deletes it and everything in it.
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "setuphelper_" & Guid.NewGuid().ToString("N"))
        ' Saved so that Finally can restore the process's TEMP.
        Dim strOldTemp As String = Environment.GetEnvironmentVariable("TEMP")
        ' The empty history folder alone does not make the old layout check below true.
        Directory.CreateDirectory(Path.Combine(strDir, "CyroTix_History"))
        ' CUtils writes its log into TEMP.
        Environment.SetEnvironmentVariable("TEMP", strDir)
        Try
            Dim utils As New SetupHelper.CUtils()
            utils.Logger_InitLog(Path.Combine(strDir, "setup.log"))
            Assert.False(utils.Version_1_4_27_Exist("CyroTix", strDir))
            File.WriteAllText(Path.Combine(strDir, "alarm.csv"), "")
            File.WriteAllText(Path.Combine(strDir, "FarmList.mdb"), "farms")
            File.WriteAllText(Path.Combine(strDir, "complete.wav"), "")
            File.WriteAllText(Path.Combine(strDir, "Config.xml"), "<conn_type>Local</conn_type>")
            File.WriteAllText(Path.Combine(strDir, "CyroTix_History", "h1.xml"), "<h/>")
            Assert.True(utils.Version_1_4_27_Exist("CyroTix", strDir))

            Dim strNew As String = Path.Combine(strDir, "New")
            ' The located old layout is the source: FarmList.mdb moves to DB, Config.xml moves to
            ' Setting with its Local connection type rewritten to Serial, history files move to
            ' History, and the old history folder is removed.
            Assert.True(utils.MoveFilesToNewFolders("CyroTix", utils.GetOldVersionLocation("CyroTix", strDir), strNew))
            Assert.Equal("farms", File.ReadAllText(Path.Combine(strNew, "DB", "FarmList.mdb")))
            Assert.Equal("<conn_type>Serial</conn_type>", File.ReadAllText(Path.Combine(strNew, "Setting", "Config.xml")))
            Assert.True(File.Exists(Path.Combine(strNew, "History", "h1.xml")))
            Assert.False(Directory.Exists(Path.Combine(strDir, "CyroTix_History")))
        Finally
            ' TEMP is restored before the folder, which held the log, is deleted.
            Environment.SetEnvironmentVariable("TEMP", strOldTemp)
            Directory.Delete(strDir, True)
        End Try
    End Sub
End Class
