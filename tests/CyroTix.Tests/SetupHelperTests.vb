Public Class SetupHelperTests
    <Fact>
    Public Sub OldVersionIsFoundByItsAlarmAndFarmListFiles()
        Dim dir = Path.Combine(Path.GetTempPath(), "setuphelper_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Environment.SetEnvironmentVariable("TEMP", dir)
        Dim utils As New SetupHelper.CUtils()
        utils.Logger_InitLog(Path.Combine(dir, "setup.log"))
        Assert.False(utils.Version_1_4_27_Exist("NoSuchProduct", dir))
        File.WriteAllText(Path.Combine(dir, "alarm.csv"), "")
        File.WriteAllText(Path.Combine(dir, "FarmList.mdb"), "")
        Assert.True(utils.Version_1_4_27_Exist("NoSuchProduct", dir))
    End Sub
End Class
