' Stand-in for the CyroTix setup (CAB\Setup.exe) that TelteVio's Form1 runs and then checks:
' it installs CyroTix.exe into ProgramFiles(x86) (else ProgramFiles)\Velvono\CyroTix, lays new empty
' databases (FarmList.mdb, names.mdb) into ApplicationData\CyroTix\DB over whatever is there, and
' writes the program folder to HKCU\Software\CyroTix\Folder, as Form1.ApplicationInstalled expects.
' With the environment variable SETUP_STANDIN_FAIL=1 it installs nothing and exits with 1603 (failed).
Module modSetup

    Function Main() As Integer
        If Environment.GetEnvironmentVariable("SETUP_STANDIN_FAIL") = "1" Then Return 1603

        Dim strProgramFiles As String = Environment.GetEnvironmentVariable("ProgramFiles(x86)")
        If String.IsNullOrEmpty(strProgramFiles) Then strProgramFiles = Environment.GetEnvironmentVariable("ProgramFiles")
        Dim strFolder As String = Path.Combine(If(strProgramFiles, ""), "Velvono", "CyroTix") & Path.DirectorySeparatorChar

        Directory.CreateDirectory(strFolder)
        File.WriteAllBytes(strFolder & "CyroTix.exe", New Byte() {})

        Dim strDBFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "CyroTix", "DB")
        Directory.CreateDirectory(strDBFolder)
        For Each strDB As String In {"FarmList.mdb", "names.mdb"}
            File.WriteAllBytes(Path.Combine(strDBFolder, strDB), New Byte() {})
        Next

        Using objKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\CyroTix")
            objKey.SetValue("Folder", strFolder)
            objKey.SetValue("InstallDate", Now.ToString("yyyy-MM-dd"))
        End Using
        Return 0
    End Function

End Module
