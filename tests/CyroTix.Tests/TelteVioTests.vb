''' <summary>
''' The installer wizard (TelteVio Form1) driven through its own Install button, with the setup and
''' framework stand-ins (stubs/Setup) in CAB beside the program and every folder it works on
''' (application data, temp, program files) under one temp folder.
''' </summary>
<Collection("Setup")>
Public Class TelteVioTests
    Implements IDisposable

    Private Const NDP_ROOT As String = "Software\Microsoft\Net Framework Setup"
    Private Const NDP_KEY As String = NDP_ROOT & "\NDP\v4\Full"
    Private ReadOnly m_strRoot As String = Path.Combine(Path.GetTempPath(), "teltevio_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly m_strData As String = Path.Combine(m_strRoot, "config", "CyroTix")
    ' History files in a dated folder and in History\Archive, and an archived setting file.
    Private ReadOnly m_arrOldFiles As String() = {Path.Combine("History", "2012_05", "House1.xml"), Path.Combine("History", "Archive", "House2.xml"), Path.Combine("Setting", "Archive", "Set1.xml")}
    Private ReadOnly m_dicOldEnv As New Dictionary(Of String, String)
    Private ReadOnly m_strOldDir As String = Environment.CurrentDirectory
    Private ReadOnly m_boolHadFramework As Boolean = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(NDP_ROOT) IsNot Nothing

    Public Sub New()
        Dim strCab As String = Path.Combine(TelteVio.My.MyProject.Application.Info.DirectoryPath, "CAB")
        Dim strBin As String = AppDomain.CurrentDomain.BaseDirectory
        Directory.CreateDirectory(Path.Combine(strCab, "DotNetFX40"))
        For Each strFile As String In {"Setup.exe", "3.ver", Path.Combine("DotNetFX40", "dotNetFx40_Full_x86_x64.exe")}
            File.Copy(Path.Combine(strBin, Path.GetFileName(strFile)), Path.Combine(strCab, strFile), True)
        Next
        SetEnv("TEMP", Path.Combine(m_strRoot, "temp"))
        SetEnv("XDG_CONFIG_HOME", Path.Combine(m_strRoot, "config"))
        SetEnv("ProgramFiles", Path.Combine(m_strRoot, "pf"))
        SetEnv("ProgramFiles(x86)", Nothing)
        SetEnv("SETUP_STANDIN_FAIL", Nothing)
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\CyroTix", False)
        ' Old data of an earlier version: the databases and settings in the application data folder.
        Directory.CreateDirectory(Path.Combine(m_strData, "DB"))
        Directory.CreateDirectory(Path.Combine(m_strData, "Setting"))
        File.WriteAllText(Path.Combine(m_strData, "DB", "FarmList.mdb"), "old farms")
        File.WriteAllText(Path.Combine(m_strData, "DB", "names.mdb"), "old names")
        File.WriteAllText(Path.Combine(m_strData, "Setting", "Config.xml"), "<conn_type>Serial</conn_type>")
        For Each strFile As String In m_arrOldFiles
            Directory.CreateDirectory(Path.GetDirectoryName(Path.Combine(m_strData, strFile)))
            File.WriteAllText(Path.Combine(m_strData, strFile), strFile)
        Next
        ' The wizard looks for old data folders relative to the working folder when no old program is found.
        Environment.CurrentDirectory = m_strRoot
    End Sub

    Private Sub SetEnv(ByVal strName As String, ByVal strValue As String)
        m_dicOldEnv(strName) = Environment.GetEnvironmentVariable(strName)
        Environment.SetEnvironmentVariable(strName, strValue)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.CurrentDirectory = m_strOldDir
        For Each kv In m_dicOldEnv
            Environment.SetEnvironmentVariable(kv.Key, kv.Value)
        Next
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\CyroTix", False)
        If Not m_boolHadFramework Then Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(NDP_ROOT, False)
        Directory.Delete(m_strRoot, True)
    End Sub

    ''' <summary>Opens the wizard, clicks Install and returns the form at the page it stops on.</summary>
    Private Function RunWizard() As TelteVio.Form1
        Dim frm As New TelteVio.Form1()
        frm.Show()
        frm.cmdNext.PerformClick()
        Return frm
    End Function

    <Fact>
    Public Sub InstallWalksToFinishAndRestoresOldDataOverTheNewSetup()
        Using frm As TelteVio.Form1 = RunWizard()
            Assert.Contains("installation is complete", frm.lblInfo.Text)
            Assert.Equal("Finish", frm.cmdNext.Text)
        End Using
        ' Both outside programs ran: the framework stand-in only when the framework was missing.
        Assert.True(File.Exists(Path.Combine(m_strRoot, "pf", "Velvono", "CyroTix", "CyroTix.exe")))
        Assert.True(Microsoft.Win32.Registry.LocalMachine.OpenSubKey(NDP_KEY) IsNot Nothing)
        ' The setup laid new empty databases; the saved old ones were put back over them.
        Assert.Equal("old farms", File.ReadAllText(Path.Combine(m_strData, "DB", "FarmList.mdb")))
        Assert.Equal("old names", File.ReadAllText(Path.Combine(m_strData, "DB", "names.mdb")))
        Assert.Equal("<conn_type>Serial</conn_type>", File.ReadAllText(Path.Combine(m_strData, "Setting", "Config.xml")))
        Assert.False(Directory.Exists(Path.Combine(m_strRoot, "temp", "CyroTix")))
        AssertOldFiles(m_strData)
        ' Each history file is put back in its own folder only.
        Assert.Equal(2, Directory.GetFiles(Path.Combine(m_strData, "History"), "*.xml", SearchOption.AllDirectories).Length)
        Assert.False(File.Exists(Path.Combine(m_strData, "Setting", "Set1.xml")))
    End Sub

    <Fact>
    Public Sub FailedSetupStopsOnTheSetupFailedPageWithDataSaved()
        Environment.SetEnvironmentVariable("SETUP_STANDIN_FAIL", "1")
        Using frm As TelteVio.Form1 = RunWizard()
            Assert.StartsWith("CyroTix 1.0.0 Setup failed.", frm.lblInfo.Text)
            Assert.Equal("Finish", frm.cmdNext.Text)
            Assert.False(frm.cmdBack.Enabled)
        End Using
        Assert.Equal("old farms", File.ReadAllText(Path.Combine(m_strRoot, "temp", "CyroTix", "DB", "FarmList.mdb")))
        ' The history and archived settings are saved in their folders; the old ones stay untouched.
        AssertOldFiles(Path.Combine(m_strRoot, "temp", "CyroTix"))
        AssertOldFiles(m_strData)
    End Sub

    <Fact>
    Public Sub DatabasesFoundOnlyInTheOldProgramFolderAreRestored()
        ' An earlier program folder, recorded in HKCU\Software\CyroTix\Folder, whose program was removed
        ' but whose DB folder still holds the databases; the application data folder holds none.
        Dim strOldFolder As String = Path.Combine(m_strRoot, "old") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(strOldFolder & "DB")
        File.WriteAllText(Path.Combine(strOldFolder, "DB", "FarmList.mdb"), "older farms")
        Directory.Delete(Path.Combine(m_strData, "DB"), True)
        Using objKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\CyroTix")
            objKey.SetValue("Folder", strOldFolder)
        End Using
        Using frm As TelteVio.Form1 = RunWizard()
            Assert.Contains("installation is complete", frm.lblInfo.Text)
        End Using
        Assert.Equal("older farms", File.ReadAllText(Path.Combine(m_strData, "DB", "FarmList.mdb")))
    End Sub

    Private Sub AssertOldFiles(ByVal strFolder As String)
        For Each strFile As String In m_arrOldFiles
            Assert.Equal(strFile, File.ReadAllText(Path.Combine(strFolder, strFile)))
        Next
    End Sub

    <Fact>
    Public Sub InstalledOldVersionIsReportedInTheMessageAndNothingIsInstalled()
        ' An earlier install: its program folder, recorded in HKCU\Software\CyroTix\Folder.
        Dim strOldFolder As String = Path.Combine(m_strRoot, "old") & Path.DirectorySeparatorChar
        Directory.CreateDirectory(strOldFolder)
        File.WriteAllText(strOldFolder & "CyroTix.exe", "")
        Using objKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\CyroTix")
            objKey.SetValue("Folder", strOldFolder)
        End Using
        Dim strMessage As String = Nothing
        ' frmMessage is modal: a timer on its message loop reads and closes it.
        Using tmr As New System.Windows.Forms.Timer With {.Interval = 100}
            AddHandler tmr.Tick, Sub()
                                     For Each frmOpen As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms
                                         If TypeOf frmOpen Is TelteVio.frmMessage Then
                                             strMessage = CType(frmOpen, TelteVio.frmMessage).Label1.Text
                                             frmOpen.Close()
                                             Exit For
                                         End If
                                     Next
                                 End Sub
            tmr.Start()
            Using frm As TelteVio.Form1 = RunWizard()
                Assert.StartsWith("Another version of this product is already installed.", strMessage)
                Assert.Equal(strMessage, frm.lblInfo.Text)
                Assert.Equal("Finish", frm.cmdNext.Text)
            End Using
        End Using
        Assert.Equal("old farms", File.ReadAllText(Path.Combine(m_strData, "DB", "FarmList.mdb")))
        Assert.False(Directory.Exists(Path.Combine(m_strRoot, "pf")))
    End Sub

End Class
