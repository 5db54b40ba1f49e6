' Stand-in for the .NET Framework 4 installer (CAB\DotNetFX40\dotNetFx40_Full_x86_x64.exe) that
' TelteVio's Form1 runs when the framework is missing: it registers the framework the way
' Form1.FrameworkExist looks for it (HKLM\Software\Microsoft\Net Framework Setup\NDP\v4\Full,
' value Version). Under Mono, HKLM lives in the folder named by MONO_REGISTRY_PATH.
Module modFrameworkSetup

    Function Main() As Integer
        Using objKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\Microsoft\Net Framework Setup\NDP\v4\Full")
            objKey.SetValue("Version", "4.0.30319")
            objKey.SetValue("Install", 1)
        End Using
        Return 0
    End Function

End Module
