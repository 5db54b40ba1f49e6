' Supports an installer that upgrades an earlier installation of a product. It finds the earlier
' install through the registry and marker files, makes sure no program or file under the install
' folder is in use, and then moves the old data files into a new folder layout. Registry helpers
' all go through Registry_OpenKey, which opens keys writable and returns Nothing on failure;
' callers close the key they get back. File helpers mostly report failure as False rather than
' throwing, so the higher-level routines keep going after a failed step. Most steps write to one
' of two append-only text logs: an info log under TEMP and an error log at a fixed path.
Imports System
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.Win32
Imports System.Configuration.Install
Imports System.Collections.Hashtable
Imports System.Windows.Forms


''' <summary>
''' Registry keys and file streams are opened per call rather than kept in fields, so the public
''' methods do not depend on being called in a particular order.
''' </summary>
Public Class CUtils

    ''' <summary>
    ''' Result of GetFileStatus. Any member other than FileOK makes VerifyProgramsAreClose treat the
    ''' file as in use. FileAlreadyOpened covers two cases: an IOException when opening, and a
    ''' window title that names the file.
    ''' </summary>
    Private Enum FileStatus As Integer
        FileAlreadyOpened
        FileNotExist
        FileDirectoryNotExist
        FileAccessDined
        FileSecurityAccessDenided
        FileGeneralError
        FileOK
    End Enum

    Public Enum NewFolders
        LanguageFolder = 0
        SettingFolder = 1
        DBFolder = 2
        HistoryFolder = 3
        LogsFolder = 4
        SkinFolder = 5
        VisionFolder = 6
        ManualsFolder = 7
        UpdateFolder = 8
        SpecialSkinFolder = 9
    End Enum

    ''' <summary>
    ''' Members take implicit values from 0 upward in declaration order. GetOSVersion produces them,
    ''' and Version_1_4_27_Exist and MoveFilesToNewFolders compare only against Vista_And_UP.
    ''' </summary>
    Public Enum WindowsOS
        Win_3_1 'Windows 3.1
        Win95 ' Windows 95
        Win98 'Windows 98
        WinME ' Windows ME
        Unknown 'Unknown from this Class
        NT_3_51 'Windows NT 3.51
        NT_4_0 'Windows NT 4
        Win2000 'Windows 2000
        WinXP 'Windows XP
        Win2003 'Windows 2003
        Vista_Win2008Server
        Vista_And_UP 'Windows NT 6.1 and up (win7, win2008 R2 and later)
        Win_CE 'Windows CE
    End Enum

#Region "Enums"
    ''' <summary>
    ''' Chooses the hive in Registry_OpenKey's Select. A member added here without a matching Case
    ''' there makes every open on it return Nothing.
    ''' </summary>
    Public Enum RegistryRootKeys As Integer
        HKEY_CLASSES_ROOT
        HKEY_CURRENT_CONFIG
        HKEY_CURRENT_USER
        HKEY_LOCAL_MACHINE
        HKEY_USERS
    End Enum
#End Region
    Public _LoggerFileName As String
    Public _ProductName As String
#Region "CheckIf Version Exist"

    ''' <summary>
    ''' Decides from files whether the earlier install is present; the registry's AppPath only
    ''' chooses which folder to search, and TargetDir is used when AppPath is empty. The result is
    ''' True when alarm.csv and FarmList.mdb are both found, or when alarm.csv and a
    ''' ProductName_History folder are both found.
    ''' </summary>
    Public Function Version_1_4_27_Exist(ByVal ProductName As String, ByVal TargetDir As String) As Boolean
        Dim VersionExist As Boolean = False
        Dim ExistVersionValue As String = ""
        Dim ExistVersionPath As String = ""
        Dim v1427_AlarmFileExist As Boolean = False
        Dim v1427_DBFileExist As Boolean = False

        Logger_WriteToLog("Check if version 1.4.27 registry key exist", "CheckIfPreviousVersionExist", "ProductName=" & ProductName.ToString)
        ' The key path is ProductName exactly as passed, opened under HKLM. If the key or its
        ' AppPath value is missing, ExistVersionPath stays empty and the TargetDir fallback below
        ' applies.
        VersionExist = CheckRegistryForOldVersion(RegistryRootKeys.HKEY_LOCAL_MACHINE, ProductName, "AppVersion", ExistVersionValue, "AppPath", ExistVersionPath)
        If ExistVersionPath = "" Then
            ExistVersionPath = TargetDir
        End If
        Logger_WriteToLog("Check if version 1.4.27 file " & ExistVersionPath & "\alarm.csv exist", "CheckIfPreviousVersionExist")
        v1427_AlarmFileExist = My.Computer.FileSystem.FileExists(ExistVersionPath & "\alarm.csv")
        Logger_WriteToLog(" version 1.4.27 file " & ExistVersionPath & "\alarm.csv exist=" & v1427_AlarmFileExist, "CheckIfPreviousVersionExist")

        Logger_WriteToLog("Check if version 1.4.27 file " & ExistVersionPath & "\FarmList.mdb exist", "CheckIfPreviousVersionExist")
        v1427_DBFileExist = My.Computer.FileSystem.FileExists(ExistVersionPath & "\FarmList.mdb")
        Logger_WriteToLog(" version 1.4.27 file " & ExistVersionPath & "\FarmList.mdb exist=" & v1427_DBFileExist, "CheckIfPreviousVersionExist")
        If v1427_DBFileExist And v1427_AlarmFileExist Then
            Return True 'previous version exist
        Else
            ' Only on Vista_And_UP is a second folder tried: the per-user VirtualStore copy of the
            ' program-files folder, where Windows redirects writes made there by a non-elevated
            ' program. Only the database is re-checked in that folder; v1427_AlarmFileExist keeps
            ' its result from the first folder.
            If GetOSVersion() = WindowsOS.Vista_And_UP Then 'to handle Vista and win7
                ExistVersionPath = Environment.GetEnvironmentVariable("LOCALAPPDATA") & "\VirtualStore\" & _
                                    If(Environment.GetEnvironmentVariable("ProgramFiles(x86)"), Environment.GetEnvironmentVariable("ProgramFiles")).Replace("C:\", "") & _
                                    "\Velvono\" & _
                                    ProductName
                Logger_WriteToLog("Detected a Vista/WIN7 OS, change folder to look for files to: " & ExistVersionPath, "CheckIfPreviousVersionExist")

                Logger_WriteToLog("Check if version 1.4.27 file " & ExistVersionPath & "\FarmList.mdb exist", "CheckIfPreviousVersionExist")
                v1427_DBFileExist = My.Computer.FileSystem.FileExists(ExistVersionPath & "\FarmList.mdb")
                Logger_WriteToLog(" version 1.4.27 file " & ExistVersionPath & "\FarmList.mdb exist=" & v1427_DBFileExist, "CheckIfPreviousVersionExist")
            End If
        End If
        ' Both flags can be true here only through the VirtualStore branch, because a success in
        ' the first folder has already returned.
        If v1427_DBFileExist And v1427_AlarmFileExist Then
            Return True 'previous version exist
        End If

        ' Last fallback: a ProductName_History folder in the folder searched last, which is the
        ' VirtualStore path on Vista_And_UP. It still requires alarm.csv from the first folder.
        Logger_WriteToLog("Check if version 1.4.27 folder" & ExistVersionPath & "\" _
                                   & ProductName & "_History exist", "CheckIfPreviousVersionExist")
        If My.Computer.FileSystem.DirectoryExists(ExistVersionPath & "\" _
                                   & ProductName & "_History") And v1427_AlarmFileExist Then
            Return True 'previous version exist
        End If

        Return False

    End Function

    ''' <summary>
    ''' Reports whether the key opens. When it does, it fills both ByRef outputs through
    ''' Registry_GetKeyValue, which yields an empty string for a missing value. On a missing key or
    ''' any exception, the outputs keep whatever the caller passed in.
    ''' </summary>
    Private Function CheckRegistryForOldVersion(ByVal RootKey As RegistryRootKeys, ByVal ProductName As String, _
                                                ByVal ExistVersionValueName As String, ByRef ExistVersionValue As String, _
                                                ByVal ExistVersionPathValueName As String, ByRef ExistVersionPathValue As String) As Boolean
        Try
            If Registry_KeyExist(RootKey, ProductName) Then
                ExistVersionValue = Registry_GetKeyValue(RootKey, ProductName, ExistVersionValueName)
                ExistVersionPathValue = Registry_GetKeyValue(RootKey, ProductName, ExistVersionPathValueName)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Looks for the install folder in this order: the HKLM SOFTWARE\ProductName AppPath value,
    ''' then the HKCU AppPath value, then the HKCU Folder value, and finally TargetDir.
    ''' Registry_GetKeyValue returns an empty string for both a missing value and an empty one, so
    ''' an empty registry entry falls through to the next source. The Catch returns an empty string,
    ''' not TargetDir.
    ''' </summary>
    Overloads Function GetOldVersionLocation(ByVal ProductName As String, ByVal TargetDir As String) As String
        Dim OldLocation As String
        Try
            OldLocation = Registry_GetKeyValue(RegistryRootKeys.HKEY_LOCAL_MACHINE, "SOFTWARE\" & ProductName, "AppPath")
            If OldLocation = "" Then
                OldLocation = Registry_GetKeyValue(RegistryRootKeys.HKEY_CURRENT_USER, "SOFTWARE\" & ProductName, "AppPath")
            End If
            If OldLocation = "" Then
                OldLocation = Registry_GetKeyValue(RegistryRootKeys.HKEY_CURRENT_USER, "SOFTWARE\" & ProductName, "Folder")
            End If
            If OldLocation = "" Then 'if no value found look in install location
                OldLocation = TargetDir
            End If
            Return OldLocation
        Catch ex As Exception
            Return ""
        End Try

    End Function
#End Region

#Region "Files function"
    ''' <summary>
    ''' Moves files matching fileType from srcDirectory into destDirectory, overwriting files of the
    ''' same name. destDirectory must end with a backslash because the target is built by plain
    ''' concatenation: C:\A\ plus x.mdb gives C:\A\x.mdb, while C:\A would give C:\Ax.mdb. If either
    ''' folder is missing, nothing is moved and False is returned.
    ''' </summary>
    Function FilesIO_MoveFiles(ByVal srcDirectory As String, _
                               ByVal destDirectory As String, _
                               ByVal fileType As String, _
                               ByVal searchType As FileIO.SearchOption) _
                               As Boolean
        If My.Computer.FileSystem.DirectoryExists(srcDirectory) = False Then
            Return False
        End If
        If My.Computer.FileSystem.DirectoryExists(destDirectory) = False Then
            Return False
        End If
        Dim sFileName As String
        Dim ofFileInfo As System.IO.FileInfo
        For Each sFileName In My.Computer. _
            FileSystem.GetFiles(srcDirectory, _
            searchType, _
            fileType)
            ofFileInfo = New System.IO.FileInfo(sFileName)
            Try
                ' The first move that throws is logged and returns False. Files moved before it
                ' stay moved and the rest stay in place. An exception while enumerating the source
                ' folder is not caught here and reaches the caller.
                My.Computer.FileSystem.MoveFile(sFileName, destDirectory & ofFileInfo.Name, True)
            Catch ex As Exception
                Logger_WriteErrorToLog(ex.ToString, "MoveFiles", "srcDirectory=" & srcDirectory, _
                                       "destDirectory=" & destDirectory, "fileType=" & fileType, "searchType=" & searchType.ToString)
                Return False
            End Try
        Next
        Return True
    End Function

    ''' <summary>
    ''' Same contract as FilesIO_MoveFiles, including the trailing backslash on destDirectory, but
    ''' the files are copied. CopyFile is called without overwrite, so a file already at the
    ''' destination throws. That ends the whole loop with a logged False, and files copied earlier
    ''' remain.
    ''' </summary>
    Function FilesIO_CopyFiles(ByVal srcDirectory As String, _
                              ByVal destDirectory As String, _
                              ByVal fileType As String, _
                              ByVal searchType As FileIO.SearchOption) _
                              As Boolean
        Dim sFileName As String
        Dim ofFileInfo As System.IO.FileInfo

        Try
            If My.Computer.FileSystem.DirectoryExists(srcDirectory) = False Then
                Return False
            End If
            If My.Computer.FileSystem.DirectoryExists(destDirectory) = False Then
                Return False
            End If
            For Each sFileName In My.Computer. _
            FileSystem.GetFiles(srcDirectory, _
            searchType, _
            fileType)
                ofFileInfo = New System.IO.FileInfo(sFileName)
                My.Computer.FileSystem.CopyFile(sFileName, destDirectory & ofFileInfo.Name)
            Next
            Return True
        Catch ex As Exception
            Logger_WriteErrorToLog(ex.ToString(), "CopyFiles", "srcDirectory=" & srcDirectory, _
                                           "destDirectory=" & destDirectory, "fileType=" & fileType, "searchType=" & searchType.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes every file in srcDirectory that matches fileType, including files in subfolders when
    ''' searchType asks for them; the folders themselves are left. A missing folder returns False.
    ''' The first deletion that throws stops the loop and leaves the remaining files.
    ''' </summary>
    Function FilesIO_DeleteFiles(ByVal srcDirectory As String, _
                              ByVal fileType As String, _
                              ByVal searchType As FileIO.SearchOption) _
                              As Boolean
        Dim sFileName As String
        Dim ofFileInfo As System.IO.FileInfo

        Try
            If My.Computer.FileSystem.DirectoryExists(srcDirectory) = False Then
                Return False
            End If
            For Each sFileName In My.Computer. _
            FileSystem.GetFiles(srcDirectory, _
            searchType, _
            fileType)
                ofFileInfo = New System.IO.FileInfo(sFileName)
                My.Computer.FileSystem.DeleteFile(sFileName)
            Next
            Return True
        Catch ex As Exception
            Logger_WriteErrorToLog(ex.ToString(), "DeleteFiles", "srcDirectory=" & srcDirectory, _
                                          "fileType=" & fileType, "searchType=" & searchType.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Trims one trailing backslash, then creates the folder, together with any missing parents,
    ''' when it is absent; an existing folder also returns True. An empty name makes LastIndexOf
    ''' return -1, which equals Length - 1 = -1. Substring(0, -1) then throws, and the method logs
    ''' and returns False.
    ''' </summary>
    Function FilesIO_CreateDirectory(ByVal DirectoryName As String) _
                              As Boolean
        Try
            If DirectoryName.LastIndexOf("\"c) = DirectoryName.Length - 1 Then
                DirectoryName = DirectoryName.Substring(0, DirectoryName.Length - 1)
            End If
            If My.Computer.FileSystem.DirectoryExists(DirectoryName) = False Then
                My.Computer.FileSystem.CreateDirectory(DirectoryName)
            End If
            Return True
        Catch ex As Exception
            Logger_WriteErrorToLog(ex.ToString(), "CreateDirectory", "DirectoryName=" & DirectoryName)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Removes the folder and everything in it. A folder that does not exist counts as success, so
    ''' callers cannot tell deletion apart from absence.
    ''' </summary>
    Function FilesIO_DeleteDirectory(ByVal DirectoryName As String) _
                              As Boolean
        Try
            If My.Computer.FileSystem.DirectoryExists(DirectoryName) Then
                My.Computer.FileSystem.DeleteDirectory(DirectoryName, _
                    FileIO.DeleteDirectoryOption.DeleteAllContents)
            End If
            Return True
        Catch ex As Exception
            Logger_WriteErrorToLog(ex.ToString(), "CreateDirectory", "DirectoryName=" & DirectoryName)
            Return False
        End Try
    End Function

#End Region

#Region "Registry function"
    ''' <summary>
    ''' Maps RootKey to the matching Registry hive and opens KeyFullName with write access. Nothing
    ''' comes back when OpenSubKey finds no key, when opening throws, or when RootKey matches no
    ''' Case. The caller owns a returned key and must Close it.
    ''' </summary>
    Private Function Registry_OpenKey(ByVal RootKey As RegistryRootKeys, ByVal KeyFullName As String) As Microsoft.Win32.RegistryKey
        ' This logging call sits outside the Try, so a failure to write the info log propagates to
        ' the caller.
        Logger_WriteToLog("", "Registry_OpenKey", "RootKey=" & RootKey.ToString(), "KeyFullName=" & KeyFullName)
        Dim OpenKey As Microsoft.Win32.RegistryKey
        OpenKey = Nothing
        Try
            Select Case RootKey
                Case RegistryRootKeys.HKEY_CLASSES_ROOT
                    OpenKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(KeyFullName, True)
                Case RegistryRootKeys.HKEY_CURRENT_CONFIG
                    OpenKey = Microsoft.Win32.Registry.CurrentConfig.OpenSubKey(KeyFullName, True)
                Case RegistryRootKeys.HKEY_CURRENT_USER
                    OpenKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(KeyFullName, True)
                Case RegistryRootKeys.HKEY_LOCAL_MACHINE
                    ' Every root is opened writable. A key the process
                    ' can only read therefore throws, lands in the Catch and is reported as
                    ' Nothing, the same as a missing key.
                    OpenKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(KeyFullName, True)
                Case RegistryRootKeys.HKEY_USERS
                    OpenKey = Microsoft.Win32.Registry.Users.OpenSubKey(KeyFullName, True)
            End Select
            If Not OpenKey Is Nothing Then
                Logger_WriteToLog("Succeed ", "Registry_OpenKey")
            Else
                Logger_WriteToLog("Failed ", "Registry_OpenKey")
            End If
            Return OpenKey
        Catch ex As Exception
            Logger_WriteErrorToLog(ex.ToString(), "Registry_OpenKey", "RootKey=" & RootKey.ToString(), "KeyFullName=" & KeyFullName)
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Existence is judged only by Registry_OpenKey returning a key, so anything that method
    ''' reports as Nothing counts as absent. The key is closed at once.
    ''' </summary>
    Function Registry_KeyExist(ByVal RootKey As RegistryRootKeys, ByVal KeyFullName As String) As Boolean

        Dim OpenKey As Microsoft.Win32.RegistryKey = Registry_OpenKey(RootKey, KeyFullName)

        If Not (OpenKey Is Nothing) Then
            OpenKey.Close()
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Array.IndexOf compares names exactly and case-sensitively. Asking for apppath when the
    ''' stored name is AppPath therefore returns False, even though the registry itself ignores
    ''' case. A key that cannot be opened and a failed read both give False, the same as a missing
    ''' value.
    ''' </summary>
    Function Registry_CheckKeyValueExist(ByVal RootKey As RegistryRootKeys, ByVal KeyFullName As String, _
                                         ByVal ValueName As String) As Boolean

        Dim ResultExist As Boolean
        Dim OpenKey As Microsoft.Win32.RegistryKey
        OpenKey = Registry_OpenKey(RootKey, KeyFullName)
        ResultExist = True
        If Not (OpenKey Is Nothing) Then
            Try
                If Array.IndexOf(OpenKey.GetValueNames(), ValueName) < 0 Then
                    ResultExist = False
                End If
                OpenKey.Close()
                Return ResultExist
            Catch ex As Exception
                Logger_WriteErrorToLog(ex.ToString(), "Registry_CheckKeyValueExist", "RootKey=" & RootKey.ToString(), "KeyFullName=" & KeyFullName, "ValueName=" & ValueName)
                OpenKey.Close()
                Return False
            End Try
        Else
            Return False 'if the key don't exist send a faliure result
        End If
    End Function

    ''' <summary>
    ''' Creates KeyName under an existing KeyPath; Registry_OpenKey does not create KeyPath itself.
    ''' CreateSubKey also opens a subkey that already exists, so an existing KeyName returns True.
    ''' </summary>
    Function Registry_AddNewKey(ByVal RootKey As RegistryRootKeys, ByVal KeyPath As String, ByVal KeyName As String) As Boolean

        Dim OpenKey As Microsoft.Win32.RegistryKey = Registry_OpenKey(RootKey, KeyPath)
        If Not OpenKey Is Nothing Then
            Try
                Dim NewKey As Microsoft.Win32.RegistryKey = OpenKey.CreateSubKey(KeyName)
                If Not NewKey Is Nothing Then NewKey.Close()
            Catch ex As Exception
                Logger_WriteErrorToLog(ex.ToString(), "Registry_AddNewKey", "RootKey=" & RootKey.ToString(), "KeyPath=" & KeyPath, "KeyName=" & KeyName)
                OpenKey.Close()
                Return False
            End Try
            OpenKey.Close()
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Writes value under ValueName unless KeyFullName has a subkey with that name, and returns
    ''' True whether the write happened or was skipped. SetValue overwrites an existing value of the
    ''' same name. The stored type follows the object passed: an Integer becomes a DWORD and a
    ''' String becomes a string value.
    ''' </summary>
    Function Registry_AddNewKeyValue(ByVal RootKey As RegistryRootKeys, ByVal KeyFullName As String, _
                                     ByVal ValueName As String, ByVal value As Object) As Boolean

        Dim OpenKey As Microsoft.Win32.RegistryKey
        OpenKey = Registry_OpenKey(RootKey, KeyFullName)
        If Not OpenKey Is Nothing Then
            Try
                If Array.IndexOf(OpenKey.GetSubKeyNames(), ValueName) < 0 Then
                    OpenKey.SetValue(ValueName, value)
                End If
                OpenKey.Close()
                Return True
            Catch ex As Exception
                Logger_WriteErrorToLog(ex.ToString(), "Registry_AddNewKeyValue", "RootKey=" & RootKey.ToString(), "KeyFullName=" & KeyFullName, "ValueName=" & ValueName, "value=" & value.ToString)
                Return False
            End Try
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the named value as a String. An empty string comes back when the key cannot be
    ''' opened, the value is absent, or reading fails. A missing value goes to the error log, while
    ''' a missing key is noted only in the info log by Registry_OpenKey.
    ''' </summary>
    Function Registry_GetKeyValue(ByVal RootKey As RegistryRootKeys, ByVal KeyFullName As String, _
                                  ByVal ValueName As String) As String

        Logger_WriteToLog("", "Registry_GetKeyValue", "RootKey=" & RootKey.ToString(), "KeyFullName=" & KeyFullName, "ValueName=" & ValueName)

        Dim OpenKey As Microsoft.Win32.RegistryKey
        Dim ResultValueString As String
        OpenKey = Registry_OpenKey(RootKey, KeyFullName)
        ResultValueString = ""
        If Not OpenKey Is Nothing Then
            Try
                If Array.IndexOf(OpenKey.GetValueNames(), ValueName) >= 0 Then
                    ' GetValue returns Object and the assignment converts it implicitly. A DWORD 5
                    ' becomes "5", while a multi-string value's String() cannot convert; it lands
                    ' in the Catch and yields an empty string.
                    ResultValueString = OpenKey.GetValue(ValueName)
                    OpenKey.Close()
                    Return ResultValueString
                Else
                    Logger_WriteErrorToLog("The registry key [" & KeyFullName & "] don't had key value " & ValueName, "Registry_GetKeyValue", "RootKey=" & RootKey.ToString(), "KeyFullName=" & KeyFullName, "ValueName=" & ValueName)
                    OpenKey.Close()
                    Return ""
                End If
            Catch ex As Exception
                Logger_WriteErrorToLog(ex.ToString(), "Registry_GetKeyValue", "RootKey=" & RootKey.ToString(), "KeyFullName=" & KeyFullName, "ValueName=" & ValueName)
                OpenKey.Close()
                Return ""
            End Try
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Maps Environment.OSVersion to WindowsOS, starting from WinXP. Any combination with no
    ''' matching Case keeps WinXP, such as NT 5.3 or a non-Windows platform. On NT, major 6 with
    ''' minor 0 is Vista_Win2008Server, any higher minor is Vista_And_UP, and major 7 or above is
    ''' Unknown. Example: a reported 6.1 maps to Vista_And_UP.
    ''' </summary>
    Function GetOSVersion() As WindowsOS

        Dim osVer As WindowsOS = WindowsOS.WinXP
        Select Case Environment.OSVersion.Platform
            Case PlatformID.Win32S
                osVer = WindowsOS.Win_3_1
            Case PlatformID.Win32Windows
                Select Case Environment.OSVersion.Version.Minor
                    Case 0
                        osVer = WindowsOS.Win95
                    Case 10
                        osVer = WindowsOS.Win98
                    Case 90
                        osVer = WindowsOS.WinME
                    Case Else
                        osVer = WindowsOS.Unknown
                End Select
            Case PlatformID.Win32NT
                Select Case Environment.OSVersion.Version.Major
                    Case 3
                        osVer = WindowsOS.NT_3_51
                    Case 4
                        osVer = WindowsOS.NT_4_0
                    Case 5
                        Select Case Environment.OSVersion.Version.Minor
                            Case 0
                                osVer = WindowsOS.Win2000
                            Case 1
                                osVer = WindowsOS.WinXP
                            Case 2
                                osVer = WindowsOS.Win2003
                        End Select
                    Case 6
                        Select Case Environment.OSVersion.Version.Minor
                            Case 0
                                osVer = WindowsOS.Vista_Win2008Server
                            Case Else
                                osVer = WindowsOS.Vista_And_UP
                        End Select
                    Case Else
                        osVer = WindowsOS.Unknown
                End Select
            Case PlatformID.WinCE
                osVer = WindowsOS.Win_CE
        End Select
        Logger_WriteToLog("", "GetOSVersion", "WindowsOS=" + osVer.ToString())
        Return osVer
    End Function


    ''' <summary>
    ''' Deletes KeyName under KeyPath with all its values and subkeys, working depth-first, because
    ''' DeleteSubKey only removes a key that has no subkeys. KeyPath must open writable. A failure
    ''' at any depth is logged, and False is returned for that level after the keys opened there are
    ''' closed.
    ''' </summary>
    Function Registry_DeleteKey(ByVal RootKey As RegistryRootKeys, ByVal KeyPath As String, ByVal KeyName As String) As Boolean

        Logger_WriteToLog("", "Registry_DeleteKey", "RootKey=" & RootKey.ToString(), "KeyPath=" & KeyPath, "KeyName=" & KeyName)

        Dim OpenKey As Microsoft.Win32.RegistryKey = Registry_OpenKey(RootKey, KeyPath)
        If Not OpenKey Is Nothing Then
            Dim NewOpenKey As Microsoft.Win32.RegistryKey = Nothing
            Dim sItem As String
            Try
                NewOpenKey = Registry_OpenKey(RootKey, KeyPath & "\" & KeyName)
                ' If KeyPath\KeyName cannot be opened, NewOpenKey is Nothing and this access
                ' throws. A missing KeyName therefore ends in the Catch with False.
                For Each sItem In NewOpenKey.GetValueNames()
                    NewOpenKey.DeleteValue(sItem)
                Next sItem
                For Each sItem In NewOpenKey.GetSubKeyNames()
                    ' Each subkey is emptied and removed from this key by the recursive call.
                    ' Example: deleting A under SOFTWARE\P with child B calls
                    ' Registry_DeleteKey(root, SOFTWARE\P\A, B), which clears B's values and
                    ' deletes B from A; the outer call then deletes A from SOFTWARE\P.
                    Registry_DeleteKey(RootKey, KeyPath & "\" & KeyName, sItem)
                Next
                ' Subkey names are read again after the recursion, so this loop only sees subkeys
                ' that are still present. DeleteSubKey throws if such a subkey still has children
                ' of its own.
                For Each sItem In NewOpenKey.GetSubKeyNames()
                    NewOpenKey.DeleteSubKey(sItem)
                Next
                NewOpenKey.Close()
                ' NewOpenKey is closed before its key is deleted from the parent. By this point
                ' KeyName must have no subkeys left.
                OpenKey.DeleteSubKey(KeyName)
                OpenKey.Close()

                Return True
            Catch ex As Exception
                Logger_WriteErrorToLog(ex.ToString(), "Registry_DeleteKey", "RootKey=" & RootKey.ToString(), "KeyPath=" & KeyPath, "KeyName=" & KeyName)
                If Not NewOpenKey Is Nothing Then NewOpenKey.Close()
                OpenKey.Close()
                Return False
            End Try
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns True both when the value was deleted and when it was not there; only a key that
    ''' cannot be opened or a delete that throws gives False. The name match is case-sensitive, so a
    ''' value named with different case is left in place and the method still returns True.
    ''' </summary>
    Function Registry_DeleteKeyValue(ByVal RootKey As RegistryRootKeys, ByVal KeyFullName As String, _
                                     ByVal ValueName As String) As Boolean

        Logger_WriteToLog("", "Registry_DeleteKeyValue", "RootKey=" & RootKey.ToString(), "KeyFullName=" & KeyFullName, "KeyName=" & ValueName)

        Dim OpenKey As Microsoft.Win32.RegistryKey = Registry_OpenKey(RootKey, KeyFullName)
        If Not OpenKey Is Nothing Then
            Try
                If Array.IndexOf(OpenKey.GetValueNames(), ValueName) >= 0 Then
                    OpenKey.DeleteValue(ValueName)
                End If
                OpenKey.Close()
                Return True
            Catch ex As Exception
                Logger_WriteErrorToLog(ex.ToString(), "Registry_DeleteKeyValue", "RootKey=" & RootKey.ToString(), "KeyFullName=" & KeyFullName, "ValueName=" & ValueName)
                OpenKey.Close()
                Return False
            End Try
        Else
            Return False
        End If
    End Function
#End Region
#Region "UnInstall Section"
    ''' <summary>
    ''' Blocks setup until nothing appears to be using the install folder, asking the user to Retry
    ''' or Cancel after each failed check. It returns False only when the user stops retrying; an
    ''' exception shows a message box and returns True. abourtReason receives the last reason found
    ''' and otherwise keeps its incoming value. The folder comes from HKLM SOFTWARE\ProductName
    ''' AppPath.
    ''' </summary>
    Function VerifyProgramsAreClose(ByVal ProductName As String, _
                                    Optional ByRef abourtReason As String = "A file Is Open") As Boolean
        Try
            Logger_WriteToLog("", "VerifyProgramsAreClose", "ProductName=" & ProductName, "abourtReason=" & abourtReason)

            Dim allProcess As Process()
            allProcess = Process.GetProcesses()
            Dim ProgramList() As String = {"NOTEPAD", "WORD", "EXCEL", "OUTLOOK", "ACCESS"}

            ' If AppPath names a folder that does not exist, the GetFiles calls below throw. The
            ' Catch then lets setup continue.
            Dim InstallPath As String = Registry_GetKeyValue(RegistryRootKeys.HKEY_LOCAL_MACHINE, "SOFTWARE\" & ProductName, "AppPath")

            Dim DirPath As System.IO.DirectoryInfo = Nothing
            Dim arrAllXlmFiles() As System.IO.FileInfo = Nothing
            Dim arrAllCsvFiles() As System.IO.FileInfo = Nothing
            Dim DontCheckFiles As Boolean = False

            If Not String.IsNullOrEmpty(InstallPath) Then
                DirPath = New System.IO.DirectoryInfo(InstallPath)
                ' These lists cover only the top level of the install folder and are taken once,
                ' before the retry loop.
                arrAllXlmFiles = DirPath.GetFiles("*.xml")
                arrAllCsvFiles = DirPath.GetFiles("*.csv")
            End If
            ' File checks are skipped only when InstallPath is Nothing or empty.
            DontCheckFiles = String.IsNullOrEmpty(InstallPath)
            Dim allowToContinue As Boolean = False
            Dim resDialog As DialogResult = DialogResult.Retry
            Dim programIsOpen As String = ""

            ' Each pass starts by assuming success and takes a fresh process list. The loop ends
            ' when a pass finds nothing, or when the user answers anything other than Retry.
            While (allowToContinue = False And (resDialog = DialogResult.Retry))
                allowToContinue = True
                Dim OpenFileName As String = ""
                allProcess = Process.GetProcesses()
                For Each Proc As Process In allProcess
                    If allowToContinue = True Then
                        For Each objProgramItem As String In ProgramList
                            ' Matching is a case-insensitive substring test on the process name.
                            ' WINWORD matches WORD and MSACCESS matches ACCESS, and any other
                            ' process whose name contains one of these words also blocks setup.
                            If Proc.ProcessName.ToUpper.Contains(objProgramItem) Then
                                abourtReason = "A program Is Open"
                                programIsOpen = objProgramItem
                                allowToContinue = False
                                Logger_WriteToLog(Proc.ProcessName & " program Is Open", "VerifyProgramsAreClose")
                                Exit For
                            End If
                        Next
                    End If
                    If (Not DontCheckFiles) Then
                        If allowToContinue = True Then
                            For Each CheckedFile As System.IO.FileInfo In arrAllXlmFiles
                                ' A file counts as open when a process's main window title
                                ' contains its name, ignoring case. For example, the title
                                ' Config.xml - Notepad matches Config.xml.
                                If Proc.MainWindowTitle.ToUpper.Contains(CheckedFile.Name.ToUpper) Then
                                    abourtReason = "A file Is Open"
                                    allowToContinue = False
                                    Logger_WriteToLog(CheckedFile.Name & " file Is Open", "VerifyProgramsAreClose")
                                    OpenFileName = CheckedFile.FullName

                                    Exit For
                                End If
                            Next
                        End If
                        If allowToContinue = True Then
                            For Each CheckedFile As System.IO.FileInfo In arrAllCsvFiles
                                If Proc.MainWindowTitle.ToUpper.Contains(CheckedFile.Name.ToUpper) Then
                                    abourtReason = "A file Is Open"
                                    Logger_WriteToLog(CheckedFile.Name & " file Is Open", "VerifyProgramsAreClose")
                                    allowToContinue = False
                                    OpenFileName = CheckedFile.FullName
                                    Exit For
                                End If
                            Next
                        End If
                    End If
                    If allowToContinue = False Then Exit For
                Next
                ' The on-disk lock test runs only when no process matched. It reuses
                ' arrAllXlmFiles for every file under the install folder, recursively. Any later
                ' pass therefore compares window titles against all of those files, not just the
                ' top-level .xml files.
                If allowToContinue And (Not DontCheckFiles) Then
                    arrAllXlmFiles = DirPath.GetFiles("*.*", _
                        System.IO.SearchOption.AllDirectories)

                    For Each CheckedFile As System.IO.FileInfo In arrAllXlmFiles
                        ' The exclusion compares the exact, case-sensitive file name.
                        If CheckedFile.Name <> "SetupHelper.dll" Then
                            Dim fs As FileStatus
                            fs = GetFileStatus(CheckedFile)

                            ' Any status other than FileOK blocks setup, so a read-only or
                            ' access-denied file is reported as open just like a locked one.
                            If fs <> FileStatus.FileOK Then
                                allowToContinue = False
                                OpenFileName = CheckedFile.FullName
                                Logger_WriteToLog(CheckedFile.Name & " file Is Open", "VerifyProgramsAreClose")
                                abourtReason = "A file Is Open"
                                Exit For
                            End If
                        End If
                    Next
                End If

                ' Only the file checks set OpenFileName. A program-name match therefore shows the
                ' general message, and a file match shows that file's path.
                If allowToContinue = False Then

                    If OpenFileName <> "" Then
                        resDialog = MessageBox.Show("The file " & OpenFileName & " open. " & _
                                                    "To continue setup, please close all programs and click {Retry}." & vbNewLine & _
                                                    "To abort setup click {Cancel}", "", _
                                                    MessageBoxButtons.RetryCancel, _
                                                    MessageBoxIcon.Error)
                    Else
                        resDialog = MessageBox.Show("You have some programs which are running. " & _
                                                    "Setup need that no other program will run durring the setup. " & _
                                                    "Please cose all programs and click {Retry}." & vbNewLine & _
                                                    "To abort setup click {Cancel}", "", _
                                                    MessageBoxButtons.RetryCancel, _
                                                    MessageBoxIcon.Error)
                    End If

                    Logger_WriteToLog("Detected that " & abourtReason & " and user selected to " & resDialog.ToString(), "VerifyProgramsAreClose")

                End If
            End While
            ' After the loop, allowToContinue is False only when the last dialog answer was not
            ' Retry. Closing a RetryCancel box returns Cancel.
            If resDialog = DialogResult.Cancel Or Not allowToContinue Then
                Return False
            End If

        Catch ex As Exception
            MsgBox("Eror in VerifyProgramsAreClose")
            Return True
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Tries to open the file for reading and writing with FileMode.Open and maps each exception
    ''' type to a FileStatus. This overload shares nothing, so any other open handle to the file
    ''' causes an IOException. Catch order matters: FileNotFoundException and
    ''' DirectoryNotFoundException derive from IOException and must stay above it, or they would be
    ''' reported as FileAlreadyOpened.
    ''' </summary>
    Private Function GetFileStatus(ByVal file As System.IO.FileInfo) As FileStatus
        Dim currentStatus As FileStatus
        Dim operationStream As System.IO.FileStream = Nothing

        currentStatus = FileStatus.FileOK

        Try
            'trying to open file with the widest scope
            operationStream = file.Open(System.IO.FileMode.Open, _
                      System.IO.FileAccess.ReadWrite)
        Catch ex As System.Security.SecurityException
            currentStatus = FileStatus.FileSecurityAccessDenided
        Catch ex As System.ArgumentException
            currentStatus = FileStatus.FileGeneralError
        Catch ex As System.IO.FileNotFoundException
            currentStatus = FileStatus.FileNotExist
        Catch ex As System.UnauthorizedAccessException
            currentStatus = FileStatus.FileAccessDined
        Catch ex As System.IO.DirectoryNotFoundException
            currentStatus = FileStatus.FileDirectoryNotExist
        Catch ex As System.IO.IOException
            currentStatus = FileStatus.FileAlreadyOpened
        End Try

        If Not operationStream Is Nothing Then operationStream.Close()
        ' A file that opened cleanly is still checked against window titles, because an editor can
        ' show a file it has already read and closed.
        If currentStatus = FileStatus.FileOK AndAlso FileOpenByProcess(file) Then currentStatus = FileStatus.FileAlreadyOpened

        Return currentStatus
    End Function


    ''' <summary>
    ''' Takes a new process snapshot on every call and returns True when any main window title
    ''' contains the file name, ignoring case. Processes without a window have an empty title and
    ''' never match. It is called once per file, so a folder of N files costs N full process scans.
    ''' </summary>
    Private Function FileOpenByProcess(ByVal file As System.IO.FileInfo) As Boolean
        Dim i As Integer
        ' Let's go over the list to find if any process is using this file
        Dim allProcess As Process()
        allProcess = Process.GetProcesses()
        For i = 0 To allProcess.Length - 1
            If allProcess(i).MainWindowTitle.ToUpper.Contains(file.Name.ToUpper) Then
                ' Yes!
                Return True
            End If
        Next
        Return False
    End Function

#End Region

    ''' <summary>
    ''' Rearranges an earlier install's data into Logs, History, DB and Setting subfolders. The
    ''' steps run in a fixed order: normalize both paths, remove icons and a sound file, choose the
    ''' data folder, copy then move the .mdb files, create the folders, rewrite Config.xml, then
    ''' move the history and log folders. Sub-steps report failure only through the log, and False
    ''' comes back only when an exception reaches the outer Catch.
    ''' </summary>
    Function MoveFilesToNewFolders(ByVal ProductName As String, ByVal srcFolder As String, ByVal TargetDir As String) As Boolean
        Try
            ' Example: C:\\App\\Data becomes C:\App\Data and then C:\App\Data\. Later
            ' concatenations such as TargetDir & "DB" therefore need no separator.
            srcFolder = srcFolder.Replace("\\", "\")
            TargetDir = TargetDir.Replace("\\", "\")
            If srcFolder.LastIndexOf("\"c) <> srcFolder.Length - 1 Then
                srcFolder = srcFolder & "\"
            End If
            If TargetDir.LastIndexOf("\"c) <> TargetDir.Length - 1 Then
                TargetDir = TargetDir & "\"
            End If

            ' Added in version 1.4.30 after change of file location
            Dim Is1427OnVistaWin7 As Boolean = False

            Logger_WriteToLog("", "MoveFilesToNewFolders", "ProductName=" & ProductName, "srcFolder=" & srcFolder, "TargetDir=" & TargetDir)

            'First delete the icons files
            FilesIO_MoveFiles(srcFolder, TargetDir & "DB" & "\", "*.mdb", SearchOption.SearchTopLevelOnly)
            ' srcFolder already ends with a backslash, so this path holds a doubled separator,
            ' which Windows accepts. complete.wav is deleted only when it is present.
            If My.Computer.FileSystem.FileExists(srcFolder & "\complete.wav") Then
                My.Computer.FileSystem.DeleteFile(srcFolder & "\complete.wav")
            End If
            ' The Icons files are deleted first, then the folder itself together with anything
            ' left in it.
            FilesIO_DeleteFiles(srcFolder & "\Icons\", "*.*", _
                          FileIO.SearchOption.SearchAllSubDirectories)
            FilesIO_DeleteDirectory(srcFolder & "\Icons\")

            'Try to look for data in 1.4.27 location 
            'when the new version is install the db data will be copy to there new location in the code
            'while the old version will be keep up in the old place!

            Logger_WriteToLog("Check Windows Version ", "MoveFilesToNewFolders")
            ' From here on, on Vista_And_UP, srcFolder points to the VirtualStore copy. The Icons
            ' and complete.wav cleanup above therefore applied only to the original folder.
            If GetOSVersion() = WindowsOS.Vista_And_UP Then 'to handle Vista and win7
                Is1427OnVistaWin7 = True

                Logger_WriteToLog("Windows Version is Vista_And_UP, set the source folder to: " & srcFolder, "MoveFilesToNewFolders")
                ' The replacement path ends with a backslash, like the srcFolder built
                ' above.
                srcFolder = Environment.GetEnvironmentVariable("LOCALAPPDATA") & "\VirtualStore\" & _
                            If(Environment.GetEnvironmentVariable("ProgramFiles(x86)"), Environment.GetEnvironmentVariable("ProgramFiles")).Replace("C:\", "") & _
                            "\Velvono\" & _
                            ProductName & "\"

            End If
            
            'first make a copy of the DB files - we can delete them in uninstall only.
            Logger_WriteToLog("Copy *.mdb files from " & srcFolder & " to " & _
                              TargetDir, "MoveFilesToNewFolders")
            ' The copy goes into the TargetDir passed in, before TargetDir can be redirected
            ' below. CopyFile does not overwrite, so a database of the same name already there
            ' stops the copy; a missing DB folder copies nothing. The result is not checked.
            FilesIO_CopyFiles(srcFolder, TargetDir & "DB" & "\", "*.mdb", SearchOption.SearchTopLevelOnly)

            ' On Vista_And_UP the new folders are built inside the VirtualStore folder instead of
            ' the TargetDir passed in. With TargetDir equal to srcFolder, every later move stays
            ' within that one folder.
            If (Is1427OnVistaWin7) Then
                TargetDir = srcFolder
            End If

            ' Each folder is created only when absent, so running this again keeps existing
            ' folders and their contents.
            Logger_WriteToLog("Create folder: " & TargetDir & "Logs", "MoveFilesToNewFolders")
            FilesIO_CreateDirectory(TargetDir & "Logs")

            Logger_WriteToLog("Create folder: " & TargetDir & "Logs\Archive", "MoveFilesToNewFolders")
            FilesIO_CreateDirectory(TargetDir & "Logs" & "\Archive")

            Logger_WriteToLog("Create folder: " & TargetDir & "History", "MoveFilesToNewFolders")
            FilesIO_CreateDirectory(TargetDir & "History")

            Logger_WriteToLog("Create folder: " & TargetDir & "History\Archive", "MoveFilesToNewFolders")
            FilesIO_CreateDirectory(TargetDir & "History" & "\Archive")

            Logger_WriteToLog("Create folder: " & TargetDir & "DB", "MoveFilesToNewFolders")
            FilesIO_CreateDirectory(TargetDir & "DB")

            Logger_WriteToLog("Create folder: " & TargetDir & "Setting", "MoveFilesToNewFolders")
            FilesIO_CreateDirectory(TargetDir & "Setting")

            Logger_WriteToLog("Move *.mdb files from " & srcFolder & " to " & _
                             TargetDir, "MoveFilesToNewFolders")
            ' Moves the top-level .mdb files into DB. On Vista_And_UP this is the DB subfolder of
            ' the same VirtualStore folder, and the copy above has already placed copies in the
            ' real install folder.
            FilesIO_MoveFiles(srcFolder, TargetDir & "DB" & "\", "*.mdb", SearchOption.SearchTopLevelOnly)

            Dim ConfigFileContent As String
            Logger_WriteToLog("Check if " & srcFolder & "Config.xml exist", "MoveFilesToNewFolders")
            ' Config.xml is read, its exact Local connection-type tag is switched to Serial by
            ' case-sensitive text replacement, and the result is written to Setting\Config.xml,
            ' overwriting any file there. The source is deleted only after the write. Any failure
            ' is logged, and the source file stays if the write did not complete.
            If My.Computer.FileSystem.FileExists(srcFolder & "Config.xml") Then
                Try
                    Logger_WriteToLog("Load " & srcFolder & "Config.xml to replace <conn_type>Local</conn_type> with <conn_type>Serial</conn_type>", "MoveFilesToNewFolders")
                    ConfigFileContent = My.Computer.FileSystem.ReadAllText(srcFolder & "Config.xml")

                    'Replace <conn_type>Local</conn_type> with <conn_type>Serial</conn_type> 
                    ConfigFileContent = ConfigFileContent.Replace("<conn_type>Local</conn_type>", "<conn_type>Serial</conn_type>")
                    Logger_WriteToLog("Save " & TargetDir & "Setting\Config.xml after replacing ", "MoveFilesToNewFolders")
                    ' The text is written back as UTF-8, the default of this WriteAllText
                    ' overload, whatever encoding the file was read in.
                    My.Computer.FileSystem.WriteAllText(TargetDir & "Setting\Config.xml", ConfigFileContent, False)
                    My.Computer.FileSystem.DeleteFile(srcFolder & "Config.xml")
                Catch ex As Exception
                    Logger_WriteErrorToLog("While trying to replace config.xml: " & ex.ToString, "MoveFilesToNewFolders", "ProductName=" & ProductName, "srcFolder=" & srcFolder)
                End Try
            End If

            Try
                Logger_WriteToLog("Move files from " & srcFolder & ProductName & "_History to " & _
                TargetDir & "History", "MoveFilesToNewFolders")
                ' The move results are not checked. The old _History folder is deleted with
                ' whatever it still holds, even when a move returned False.
                FilesIO_MoveFiles(srcFolder & ProductName & "_History\", TargetDir & "History\", _
                              "*.*", SearchOption.SearchTopLevelOnly)

                Logger_WriteToLog("Move files from " & srcFolder & ProductName & "_History\Archive to " & _
                TargetDir & "History\Archive", "MoveFilesToNewFolders")
                ' Archive files are moved in a separate call because the moves use
                ' SearchTopLevelOnly.
                FilesIO_MoveFiles(srcFolder & ProductName & "_History\Archive\", TargetDir _
                            & "History\" & "Archive\", "*.*", SearchOption.SearchTopLevelOnly)

                Logger_WriteToLog("Delete folder " & srcFolder & ProductName & "_History", "MoveFilesToNewFolders")
                FilesIO_DeleteDirectory(srcFolder & ProductName & "_History\")
            Catch ex As Exception
                Logger_WriteErrorToLog(ex.ToString, "MoveFilesToNewFolders", "ProductName=" & ProductName, "srcFolder=" & srcFolder)
            End Try

            Try
                Logger_WriteToLog("Move files from " & srcFolder & ProductName & "_Logs to " & _
                    TargetDir & "Logs", "MoveFilesToNewFolders")
                ' Logs follow the same pattern as History: the top level, then Archive, then
                ' deletion of the old _Logs folder regardless of the move results.
                FilesIO_MoveFiles(srcFolder & ProductName & "_Logs\", TargetDir & "Logs\", _
                              "*.*", SearchOption.SearchTopLevelOnly)

                Logger_WriteToLog("Move files from " & srcFolder & ProductName & "_Logs\Archive to " & _
                TargetDir & "Logs\Archive", "MoveFilesToNewFolders")
                FilesIO_MoveFiles(srcFolder & ProductName & "_Logs\Archive\", TargetDir & "Logs\Archive\", _
                              "*.*", SearchOption.SearchTopLevelOnly)

                Logger_WriteToLog("Delete folder " & srcFolder & ProductName & "_Logs", "MoveFilesToNewFolders")
                FilesIO_DeleteDirectory(srcFolder & ProductName & "_Logs\")
            Catch ex As Exception
                Logger_WriteErrorToLog(ex.ToString, "MoveFilesToNewFolders", "ProductName=" & ProductName, "srcFolder=" & srcFolder)
            End Try

            ' True means only that no exception escaped; individual moves and copies may still
            ' have failed.
            Return True
        Catch ex As Exception
            Logger_WriteErrorToLog(ex.ToString, "MoveFilesToNewFolders")
            Return False
        End Try

    End Function

    Private Sub SetValidPath(ByRef PathToValid As String)
        PathToValid = PathToValid.Replace("\\", "\")
        If PathToValid.LastIndexOf("\"c) <> PathToValid.Length - 1 Then
            PathToValid = PathToValid + "\"
        End If
    End Sub

    Public Sub Logger_InitLog(ByVal LogName As String)
        _LoggerFileName = LogName
    End Sub

    ''' <summary>
    ''' Appends one line to a fixed-name text file in the TEMP folder, opening and closing the file
    ''' on every call. There is no Try, so a missing TEMP variable or a file that cannot be opened
    ''' throws into the caller. Example: func_nm GetOSVersion, the parameter WindowsOS=WinXP and an
    ''' empty LogString give INFO --&gt; Date: &lt;local time&gt;, Function:
    ''' GetOSVersion(,WindowsOS=WinXP), followed by nothing.
    ''' </summary>
    Public Sub Logger_WriteToLog(ByVal LogString As String, ByVal func_nm As String, ByVal ParamArray FuncParamList() As String)
        Dim TempDir As String = Environment.GetEnvironmentVariable("TEMP")
        SetValidPath(TempDir)
        Dim objWriter As System.IO.StreamWriter = _
            System.IO.File.AppendText(TempDir + "CyroTixInstallLog.txt")
        Dim strToLog As String = "INFO --> Date: " & My.Computer.Clock.LocalTime
        Dim strParamList As String = "("
        If func_nm <> "" Then
            strToLog = strToLog + ", Function: " + func_nm
        End If
        If FuncParamList.Length > 0 Then
            For Each ParamToList As String In FuncParamList
                ' strParamList starts as "(" and is never empty, so a comma goes before every
                ' parameter, the first one included.
                If strParamList <> "" Then
                    strParamList = strParamList & ","
                End If
                strParamList = strParamList & ParamToList
            Next
            strParamList = strParamList & ")"
            ' The parameter list is appended directly after the function name, and with no
            ' parameters the parenthesis is dropped entirely.
            strToLog = strToLog & strParamList
        End If
        strToLog = strToLog & ", " & LogString
        objWriter.WriteLine(strToLog)
        objWriter.Flush()
        objWriter.Close()
    End Sub

    ''' <summary>
    ''' Uses the same line format as Logger_WriteToLog, with an ERROR prefix, but writes to a fixed
    ''' path on drive C. Unlike the info logger, a file that cannot be opened, for example because
    ''' its folder is missing, drops the entry silently instead of throwing into the caller.
    ''' </summary>
    Public Sub Logger_WriteErrorToLog(ByVal LogString As String, ByVal func_nm As String, ByVal ParamArray FuncParamList() As String)
        Dim objWriter As System.IO.StreamWriter
        Try
            objWriter = System.IO.File.AppendText("C:\Temp\InstallLog.txt")
        Catch ex As Exception
            Return
        End Try
        Dim strToLog As String = "ERROR -> Date: " & My.Computer.Clock.LocalTime
        Dim strParamList As String = "("
        If func_nm <> "" Then
            strToLog = strToLog + ", Function: " + func_nm
        End If
        If FuncParamList.Length > 0 Then
            For Each ParamToList As String In FuncParamList
                If strParamList <> "" Then
                    strParamList = strParamList & ","
                End If
                strParamList = strParamList & ParamToList
            Next
            strParamList = strParamList & ")"
            strToLog = strToLog & strParamList
        End If
        strToLog = strToLog & ", " & LogString
        objWriter.WriteLine(strToLog)
        objWriter.Flush()
        objWriter.Close()
    End Sub

End Class
