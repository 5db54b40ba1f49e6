' Runs a wizard-style setup window as a state machine: each Next or Back click moves
' m_enumInstallState one step, and InstallProcessManager then runs the following states on the UI
' thread until one needs the user again. A full run checks the registry and Program Files for an
' earlier install and installs .NET Framework version 4 when its registry value is absent. It then
' stages the old databases, settings and history in a TEMP tree, runs the bundled setup, and
' copies the staged data back into the per-user folders. Form1_Load must run first, because it
' fills the folder fields, the OS kind, VERSION and the caption lists that every later step reads.
' A failing step sets m_enumInstallError, which freezes the captions and chooses the text shown
' beside the Finish button.
Imports System.IO
Imports Microsoft.Win32
Imports System.Environment
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.VisualBasic.FileIO

Public Class Form1
    ''' <summary>
    ''' Indexed by InstallErrors, so entry 0 is the empty text for None and the order must follow
    ''' that enum. Form1_Load replaces [VERSION] in place and then copies the entries into
    ''' m_listErrorMessages, which is the list GoToErrorInInstallState and DisplayErrorMessageToUser
    ''' read.
    ''' </summary>
    Private m_strArrayErrorMessages() As String = {"", _
                                                   "Another version of this product is already installed." & vbNewLine & _
                                                   "Installation of this version cannot continue." & vbNewLine & vbNewLine & _
                                                   "Please remove the existing version of this product, use the program files uninstall menu or use Add/Remove Programs on the Control Panel." & vbNewLine & vbNewLine & _
                                                   "Please Contact your dealer for assistance." & vbNewLine & vbNewLine & _
                                                   "Please click Finish to exit this installer.", _
                                                   "CyroTix [VERSION] Setup failed. Installation of this version cannot continue." & vbNewLine & _
                                                   "Please Contact your dealer for assistance." & vbNewLine & _
                                                   "Please click Finish to exit this installer.", _
                                                   ".NET Framework Setup failed. Installation of this version cannot continue." & vbNewLine & _
                                                   "Please Contact your dealer for assistance." & vbNewLine & _
                                                   "Please click Finish to exit this installer.", _
                                                   "An Error occur during installation. Installation of this version cannot continue." & vbNewLine & _
                                                   "Please Contact your dealer for assistance."}
    Private m_listErrorMessages As New List(Of String)

    ''' <summary>
    ''' One caption per InstallState, in enum order. Entry 7 is empty because the error page shows
    ''' the error text instead. Entry 8 is the completion text, which SetMainFormDesign also shows
    ''' for RestoreOldVersionDataStart. A new state needs an entry here and in the button arrays
    ''' below, or indexing by its value throws.
    ''' </summary>
    Private m_strArrayLableInfoCaption() As String = {"Welcome to the installer for CyroTix [VERSION]." _
                                            + vbNewLine + vbNewLine _
                                            + "It is strongly recommended that you exit all Windows programs before continuing with this installation." _
                                            + vbNewLine + vbNewLine _
                                            + "If you have any other programs running, please click Cancel, close the programs, and run this setup again." _
                                            + vbNewLine + vbNewLine _
                                            + "Otherwise, click Next to continue.", _
                                            "Installer check System for previous CyroTix version.", _
                                            "Please wait while Installer check system for .NET Framework", _
                                            "Please wait while .NET Framework being installed.", _
                                            "Please wait while some actions are performed on your system.", _
                                            "Please wait while CyroTix Version [VERSION] being installed.", _
                                            "Please wait while some actions are performed on your system.", _
                                            "", _
                                            "The CyroTix Version [VERSION] installation is complete. Please click Finish to exit this installer."}
    Private m_listLableInfoCaption As New List(Of String)

    ''' <summary>
    ''' Nine Next captions in InstallState order. The error and final pages replace the caption with
    ''' Finish in SetMainFormDesign, so only the Install label on the first page comes straight from
    ''' here.
    ''' </summary>
    Private m_strArrayNextBtnCaption() As String = {"Install", "Next", "Next", "Next", "Next", "Next", "Next", "Next", "Finish"}
    ''' <summary>
    ''' Field initializers run in declaration order, so each array must be declared above the list
    ''' that copies it.
    ''' </summary>
    Private m_listNextBtnCaption As New List(Of String)(m_strArrayNextBtnCaption)

    Private m_boolArrayNextBtnEnableState() As Boolean = {True, False, False, False, False, False, False, False, True}
    Private m_listNextBtnEnableState As New List(Of Boolean)(m_boolArrayNextBtnEnableState)

    ''' <summary>
    ''' The first page labels Back as Cancel because _BACK turns StartInstaller into ExitInstall,
    ''' which ends the program. The last entry is empty for the final page.
    ''' </summary>
    Private m_strArrayBackBtnCaption() As String = {"Cancel", "Back", "Back", "Back", "Back", "Back", "Back", "Back", ""}
    Private m_listBackBtnCaption As New List(Of String)(m_strArrayBackBtnCaption)

    Private m_boolArrayBtnEnableState() As Boolean = {True, False, False, False, False, False, False, False, True}
    Private m_listBackBtnEnableState As New List(Of Boolean)(m_boolArrayBtnEnableState)

    ''' <summary>
    ''' Current wizard step, written by the click handlers, InstallProcessManager and
    ''' GoToErrorInInstallState. Its integer value doubles as the index into every caption list.
    ''' </summary>
    Private m_enumInstallState As InstallState = InstallState.StartInstaller

    ''' <summary>
    ''' Filled by ReadVersion. It stays empty when the version file or its tag is missing, and then
    ''' every [VERSION] placeholder becomes empty text.
    ''' </summary>
    Private VERSION As String = ""
    Private PRODUCT_NAME As String = "CyroTix"
    Private INSTALLION_TYPE As String = "Full"

    ''' <summary>
    ''' Folder of the installed program, ending in a backslash once SetValidPath has run.
    ''' OldVersionExist fills it from the registry or a folder search.
    ''' DeleteDataFileFromOldApplicationFolder may replace it with the VirtualStore copy,
    ''' SaveOldLocationDB reads it, and ApplicationInstalled overwrites it with the folder the new
    ''' setup records.
    ''' </summary>
    Private m_strVersionExeFileLocation As String = ""

    ''' <summary>
    ''' Keeps the InstallProcessManager loop running. Only the ExitInstall step clears it, just
    ''' before Application.Exit.
    ''' </summary>
    Private m_RunInstall As Boolean = True

    ''' <summary>
    ''' Stays None until a step fails. Any other value stops SetMainFormDesign from refreshing the
    ''' captions and selects the entry of m_listErrorMessages that is shown.
    ''' </summary>
    Private m_enumInstallError As InstallErrors = InstallErrors.None

    ''' <summary>
    ''' Staging root under the TEMP environment variable, with DB, Logs, Setting and History
    ''' subfolders made by SetInstallTempFolders. The whole tree is deleted at the end of a
    ''' successful restore.
    ''' </summary>
    Private TEMP_FOLDER As String
    Private APP_DATA_FOLDER As String
    ''' <summary>
    ''' Per-user data folder of the product. DB_FOLDER, SETTING_FOLDER, HISTORY_FOLDER and
    ''' LOGS_FOLDER are subfolders of this same path, and each of them ends with a backslash so file
    ''' names can be appended directly.
    ''' </summary>
    Private EXIST_APP_DATA_FOLDER As String
    Private DB_FOLDER As String
    Private SETTING_FOLDER As String
    Private HISTORY_FOLDER As String
    Private PROGRAM_FILE_FOLDER_64BIT_MACHINE As String
    Private PROGRAM_FILE_FOLDER_XP_MACHINE As String
    ''' <summary>
    ''' ProgramFiles(x86) when that variable is set, otherwise ProgramFiles. OldVersionExist and
    ''' SetOSVersion build their paths from it.
    ''' </summary>
    Private PROGRAM_FILE_FOLDER As String
    Private LOGS_FOLDER As String

    Private MACHINE_OS As WindowsOS
    ''' <summary>
    ''' Set only when SetOSVersion detects Vista_And_UP. It is the per-user VirtualStore mirror of
    ''' PROGRAM_FILE_FOLDER, where Windows keeps files that virtualized programs wrote into Program
    ''' Files.
    ''' </summary>
    Private VIRTUAL_FOLDER As String
    ''' <summary>
    ''' Keyed by the full source path of each history file staged by SaveOldLocationHistory. The
    ''' value is True for files created on or before that method's cut-off day outside any Archive
    ''' folder, and False for the rest.
    ''' </summary>
    Private m_listBoolArchiveHistoryFile As New SortedList(Of String, Boolean)

    ''' <summary>
    ''' The numeric values give the wizard order. _NEXT and _BACK step by adding or subtracting one,
    ''' and each caption list is indexed by the value, so the members must stay consecutive from 0
    ''' to 8.
    ''' </summary>
    Private Enum InstallState
        StartInstaller = 0
        CheckForOldVersion = 1
        CheckForFramework = 2
        InstallFrameworkStart = 3
        SaveOldVersionDataStart = 4
        InstallCyroTixStart = 5
        RestoreOldVersionDataStart = 6
        ErrorInInstall = 7
        ExitInstall = 8
    End Enum

    ''' <summary>
    ''' Each value indexes m_listErrorMessages, so None must stay 0 to match the empty first
    ''' message.
    ''' </summary>
    Private Enum InstallErrors
        None = 0
        InstallError_OldVersionExist = 1
        InstallError_CyroTixSetupFailed = 2
        InstallError_FrameworkSetupFailed = 3
        InstallError_General = 4
    End Enum

    ''' <summary>
    ''' Roots that Registry_OpenKey can open. Registry_OpenKey opens HKEY_LOCAL_MACHINE read-only
    ''' and every other root for writing.
    ''' </summary>
    Public Enum RegistryRootKeys
        HKEY_CLASSES_ROOT
        HKEY_CURRENT_CONFIG
        HKEY_CURRENT_USER
        HKEY_LOCAL_MACHINE
        HKEY_USERS
    End Enum

    'Supported Windows OS
    Public Enum WindowsOS
        ''' <summary>
        ''' SetOSVersion assigns these values. Only Vista_And_UP changes later behaviour: it sets
        ''' VIRTUAL_FOLDER and redirects the old-folder cleanup. Win_3_1 is also the field's default
        ''' value when no case assigns anything.
        ''' </summary>
        Win_3_1 'Windows 3.1 OS
        Win95 'Windows 95 OS
        Win98 'Windows 98 OS
        WinME 'Windows Me OS
        Unknown 'Unknown OS
        'WINNT Family
        NT_3_51 'Windows NT 3.51 OS
        NT_4_0 'Windows NT 4.0 OS
        Win2000 'Windows 2000 OS
        WinXP 'Windows XP and Windows XP 64 OS
        Win2003 'Windows 2003 OS
        Vista_Win2008Server 'Windows Vista and Windows 2008 Server OS
        Vista_And_UP 'Windows Vista and above OS
        Win_CE 'Windows CE OS
    End Enum

    ''' <summary>
    ''' The order below matters. SetWoringFolders creates the Logs folder that every log call writes
    ''' to, and it sets PROGRAM_FILE_FOLDER, which SetOSVersion needs for VIRTUAL_FOLDER.
    ''' ReadVersion must precede the replacement loops, and the loops must precede AddRange, because
    ''' the lists receive the array entries as they are at that moment.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetWoringFolders()
        SetOSVersion()

        ' Marks the start of each run in InstallLog.txt, since successive runs append to the same
        ' file.
        Logger_WriteToLog(vbCrLf & "***********************************************************************************" & vbCrLf & _
                          "*************************    TELTEVIO START    *************************" & vbCrLf & _
                          "***********************************************************************************", "")

        Call ReadVersion()

        'Replace [VERSION] in the Error message caption to the correct value of VERSION
        For i As Integer = 0 To m_strArrayErrorMessages.Length - 1
            m_strArrayErrorMessages(i) = m_strArrayErrorMessages(i).Replace("[VERSION]", VERSION)
        Next

        'Replace [VERSION] in the Labels info caption to the correct value of VERSION
        For i As Integer = 0 To m_strArrayLableInfoCaption.Length - 1
            m_strArrayLableInfoCaption(i) = m_strArrayLableInfoCaption(i).Replace("[VERSION]", VERSION)
        Next

        'Data in Array will be moved as Enum, this will allow to change the order only in the Enum
        m_listLableInfoCaption.AddRange(m_strArrayLableInfoCaption)
        m_listErrorMessages.AddRange(m_strArrayErrorMessages)

        'Config the menu
        SetMainFormDesign()

        ' With an empty VERSION the title reads as PRODUCT_NAME, two spaces, then Setup.
        Me.Text = Me.PRODUCT_NAME & " " & Me.VERSION & " Setup"
        Me.lblBanerTitle.Text = Me.Text
    End Sub

    Private Sub cmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBack.Click
        ' On the first page this button is Cancel. _BACK turns StartInstaller into ExitInstall,
        ' and the manager's ExitInstall case then closes the application.
        m_enumInstallState = _BACK()

        InstallProcessManager()
    End Sub

    Private Sub cmdInstall_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdNext.Click
        ' Next from StartInstaller moves to CheckForOldVersion and starts the automatic run. On a
        ' Finish page the state is already ExitInstall, _NEXT keeps it there, and the manager
        ' exits.
        m_enumInstallState = _NEXT()

        InstallProcessManager()
    End Sub

    Private Sub ProgressBarTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ProgressBarTimer.Tick

        ' The timer is paused while the bar is updated. With a Maximum of 100 and the start value
        ' 1 from StartProgressBar, the bar shows 1, 11, up to 91. At 91 the sum 101 equals Maximum
        ' + 1, so it jumps to 98. At 98 the sum 108 matches neither test, so it restarts at 1: an
        ' endless sweep, not real progress.
        Me.ProgressBarTimer.Stop()
        If ProgressBar.Value + 10 < ProgressBar.Maximum Then
            ProgressBar.Value = ProgressBar.Value + 10
        Else
            If ProgressBar.Value + 10 = ProgressBar.Maximum + 1 Then
                ProgressBar.Value = ProgressBar.Maximum - 2
            Else
                ProgressBar.Value = 1
            End If
        End If
        Me.ProgressBarTimer.Start()
    End Sub

    ''' <summary>
    ''' Runs states one after another inside the click handler on the UI thread. It returns at the
    ''' error page, the completion page or the exit. Between states it refreshes the form and sleeps
    ''' 100 ms. Sleep does not process window messages, so during long steps the window stays
    ''' responsive through the DoEvents calls in the setup waits.
    ''' </summary>
    Private Sub InstallProcessManager()

        While m_RunInstall

            Select Case m_enumInstallState

                Case InstallState.StartInstaller

                    ' Shows the welcome text and moves on to CheckForOldVersion in the same call.
                    Me.lblInfo.Text = m_listLableInfoCaption(CInt(m_enumInstallState))
                    m_enumInstallState = _NEXT()

                Case InstallState.CheckForOldVersion

                    ' Switches to the banner layout and disables Next before the search begins.
                    SetMainFormDesign()

                    'Check if old version is exist, if old version exist go to error state
                    If OldVersionExist() = True Then
                        ' A found install stops the run. The user first sees the message in a
                        ' modal dialog, then the error page with Finish.
                        GoToErrorInInstallState(True)
                    Else
                        m_enumInstallState = _NEXT()
                    End If

                Case InstallState.CheckForFramework

                    ' When the version 4 registry value is already present, InstallFrameworkStart
                    ' is skipped by jumping straight to SaveOldVersionDataStart.
                    If FrameworkExist() = False Then
                        'If CyroTix framework is not installed start the installation process
                        m_enumInstallState = _NEXT()
                    Else
                        'If CyroTix framework is allready installed start the cyrotix setup process
                        m_enumInstallState = InstallState.SaveOldVersionDataStart
                    End If

                Case InstallState.InstallFrameworkStart

                    'Install framework, if the installer answer False go to error state, else continue to the next state
                    If RunFrameworkSetup() = False Then
                        ' Setup failures pass False, so no dialog appears. The error page alone
                        ' shows the message chosen by the failing function.
                        GoToErrorInInstallState(False)
                    Else
                        m_enumInstallState = _NEXT()
                    End If

                Case InstallState.SaveOldVersionDataStart

                    'Saving databases and setting data
                    SaveExistApplicationData()
                    ' Saving has no failure branch. Errors inside SaveExistApplicationData are
                    ' only logged, and the run moves on to the product setup regardless.
                    m_enumInstallState = _NEXT()

                Case InstallState.InstallCyroTixStart

                    'Running the new CyroTix version setup 
                    If RunCyroTixSetup() = False Then
                        GoToErrorInInstallState(False)
                    Else
                        m_enumInstallState = _NEXT()
                    End If

                Case InstallState.RestoreOldVersionDataStart

                    'Restore databases and setting
                    If RestoreSavedApplicationData() = True Then
                        ' SetMainFormDesign runs while the state is still
                        ' RestoreOldVersionDataStart, which is why that case draws the completion
                        ' page. Exit Sub then leaves the state at ExitInstall, waiting for Finish.
                        SetMainFormDesign()
                        m_enumInstallState = InstallState.ExitInstall
                        Exit Sub
                    Else
                        ' The general error is recorded, and GoToErrorInInstallState moves to
                        ' ErrorInInstall with its text, which the next loop pass displays.
                        m_enumInstallError = InstallErrors.InstallError_General
                        GoToErrorInInstallState(False)
                    End If

                Case InstallState.ErrorInInstall
                    ' Reached on the pass after GoToErrorInInstallState. The state is advanced to
                    ' ExitInstall before returning, so the Finish click only has to exit.
                    SetMainFormDesign()
                    m_enumInstallState = _NEXT()
                    Exit Sub

                Case InstallState.ExitInstall
                    m_RunInstall = False
                    Application.Exit()
                    Exit Sub

            End Select
            SetMainFormDesign()
            ' Blocks the UI thread between states. Window messages, the progress timer included,
            ' wait until the handler returns or a DoEvents call runs.
            System.Threading.Thread.Sleep(100)
        End While
    End Sub

#Region "Contorls functions"

    ''' <summary>
    ''' The lists are indexed with the enum value through implicit conversion. While an error is
    ''' set, the three captions keep whatever GoToErrorInInstallState wrote. The Select then adjusts
    ''' the layout per state, and the four working states change nothing, keeping the banner layout
    ''' from CheckForOldVersion.
    ''' </summary>
    Private Sub SetMainFormDesign()

        If Me.m_enumInstallError = InstallErrors.None Then
            Me.lblInfo.Text = Me.m_listLableInfoCaption.Item(m_enumInstallState)
            Me.cmdNext.Text = Me.m_listNextBtnCaption.Item(m_enumInstallState)
            Me.cmdBack.Text = Me.m_listBackBtnCaption.Item(m_enumInstallState)
        End If

        Select Case m_enumInstallState

            Case InstallState.StartInstaller
                Me.PnlBaner.Visible = False
                Me.PnlBeforInstallImage.Visible = True
                Me.PnlInstallCompleteImage.Visible = False

            Case InstallState.CheckForOldVersion
                ' lblInfo sits at 10 on the banner pages and at 174 on the pages that show an
                ' image panel.
                Me.lblInfo.Left = 10
                Me.PnlBaner.Visible = True
                Me.PnlBeforInstallImage.Visible = False
                Me.cmdNext.Enabled = False

            Case InstallState.CheckForFramework
            Case InstallState.InstallFrameworkStart
            Case InstallState.SaveOldVersionDataStart
            Case InstallState.InstallCyroTixStart

            Case InstallState.RestoreOldVersionDataStart
                ' Overrides the caption set at the top with the ExitInstall text, because this
                ' case draws the final page before the state changes.
                Me.lblInfo.Text = Me.m_listLableInfoCaption.Item(InstallState.ExitInstall)
                Me.cmdNext.Enabled = True
                Me.lblInfo.Left = 174
                Me.PnlBaner.Visible = False
                Me.PnlInstallCompleteImage.Visible = True
                Me.cmdNext.Text = "Finish"

            Case InstallState.ErrorInInstall
                Me.lblInfo.Left = 174
                Me.PnlBaner.Visible = False
                Me.PnlBeforInstallImage.Visible = True
                Me.cmdNext.Text = "Finish"
                Me.cmdNext.Enabled = True

            Case InstallState.ExitInstall
                Me.PnlBaner.Visible = False
                Me.PnlBeforInstallImage.Visible = False
                Me.PnlInstallCompleteImage.Visible = True
                Me.cmdNext.Text = "Finish"
                Me.cmdNext.Enabled = True

        End Select
    End Sub

#End Region

#Region "Installer main functions"

    ''' <summary>
    ''' Reads the whole version file from the CAB folder beside the installer and takes the text
    ''' between the tag "[Version: " and the next "]". For the contents "x [Version: V] y", i moves
    ''' past the tag onto V, j finds the bracket, and VERSION becomes "V". A missing file, tag or
    ''' bracket leaves VERSION unchanged.
    ''' </summary>
    Private Sub ReadVersion()
        Dim ver_file As String = My.Application.Info.DirectoryPath + "\CAB\3.ver"
        Dim lines As String = ""
        Dim data As String = ""
        Dim i As Integer = 0
        Dim j As Integer = 0

        If FileExist(ver_file) Then
            lines = My.Computer.FileSystem.ReadAllText(ver_file)

            'Find start tag in lines
            i = lines.IndexOf("[Version: ")
            If i >= 0 Then
                i = i + Len("[Version: ")
                j = lines.IndexOf("]", i)
                If j >= 0 Then
                    VERSION = lines.Substring(i, j - i)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looks for an earlier install in this order: HKLM AppPath, HKCU AppPath, HKCU Folder, then
    ''' CyroTix.exe in the default Velvono folder, and last in the Program Files root. On True
    ''' it sets InstallError_OldVersionExist.
    ''' </summary>
    Private Function OldVersionExist() As Boolean

        Try
            Dim sw_installed As Boolean = False
            Dim registry As String = ""
            ' The default install folder is PROGRAM_FILE_FOLDER plus a fixed subfolder and
            ' PRODUCT_NAME. SetValidPath adds the trailing backslash so the exe name can be
            ' appended.
            Dim strOldVersionLocation As String = Me.PROGRAM_FILE_FOLDER + "Velvono\" + PRODUCT_NAME

            SetValidPath(strOldVersionLocation)

            'Looking for Software registry that may contain data on the OLD version
            m_strVersionExeFileLocation = ""
            Logger_WriteToLog("Check if a path to the old version location existing the registry under HKEY_LOCAL_MACHINE\Software\" + PRODUCT_NAME + "\AppPath", "CheckIfPreviousVersionExist")
            ' Each probe writes the path only when Software\PRODUCT_NAME opens under that root. A
            ' key that lacks the named value yields an empty path, so the next probe still runs.
            CheckRegistryForOldVersion(RegistryRootKeys.HKEY_LOCAL_MACHINE, PRODUCT_NAME, "AppVersion", registry, "AppPath", m_strVersionExeFileLocation)

            If m_strVersionExeFileLocation = "" Then
                Logger_WriteToLog("Check if a path to the old version location existing the registry under HKEY_CURRENT_USER\Software\" + PRODUCT_NAME + "\AppPath", "CheckIfPreviousVersionExist")
                CheckRegistryForOldVersion(RegistryRootKeys.HKEY_CURRENT_USER, PRODUCT_NAME, "AppVersion", registry, "AppPath", m_strVersionExeFileLocation)
            End If

            If m_strVersionExeFileLocation = "" Then
                Logger_WriteToLog("Check if a path to the old version location existing the registry under HKEY_CURRENT_USER\Software\" + PRODUCT_NAME + "\Folder", "CheckIfPreviousVersionExist")
                CheckRegistryForOldVersion(RegistryRootKeys.HKEY_CURRENT_USER, PRODUCT_NAME, "Version", registry, "Folder", m_strVersionExeFileLocation)
            End If

            'Searching for CyroTix.exe in the old verions default location. If File found it may be a veriation of CyroTix
            Dim files As List(Of String)
            If m_strVersionExeFileLocation = "" Then
                Logger_WriteToLog("A path to the old version location not found, search for CyroTix.exe under " + strOldVersionLocation, "CheckIfPreviousVersionExist")
                ' GetFiles throws when the folder does not exist, so a missing folder is skipped.
                If My.Computer.FileSystem.DirectoryExists(strOldVersionLocation) Then
                    files = My.Computer.FileSystem.GetFiles(strOldVersionLocation, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, "*.exe").ToList()
                    ' GetFiles returns full paths and List.Contains compares strings exactly, so
                    ' the built path must match the returned one, including letter case.
                    If files.Contains(strOldVersionLocation + PRODUCT_NAME + ".exe") Then
                        sw_installed = True
                    End If
                End If
            Else
                ' A registry path may lack the trailing backslash or contain doubled ones. It is
                ' normalised before the exe name is appended.
                SetValidPath(m_strVersionExeFileLocation)
                If My.Computer.FileSystem.FileExists(m_strVersionExeFileLocation + PRODUCT_NAME + ".exe") Then
                    sw_installed = True
                End If
            End If

            ' The Program Files root is searched only when no registry path was found at all. A
            ' registry path without the exe does not fall back here. A missing folder is skipped,
            ' since GetFiles throws on it.
            If sw_installed = False And m_strVersionExeFileLocation = "" And My.Computer.FileSystem.DirectoryExists(Me.PROGRAM_FILE_FOLDER) Then
                'If no old data is found in the windows registry, and no old files founded on the original location
                'Search for CyroTix version based on Program Files location backup
                strOldVersionLocation = Me.PROGRAM_FILE_FOLDER
                SetValidPath(strOldVersionLocation)
                Logger_WriteToLog("A path to the old version location not found, search for CyroTix.exe under " + strOldVersionLocation, "CheckIfPreviousVersionExist")
                files = My.Computer.FileSystem.GetFiles(strOldVersionLocation, Microsoft.VisualBasic.FileIO.SearchOption.SearchTopLevelOnly, "*.exe").ToList()
                If files.Contains(strOldVersionLocation + PRODUCT_NAME + ".exe") Then
                    Logger_WriteToLog("A file CyroTix.exe found!", "CheckIfPreviousVersionExist")
                    sw_installed = True
                End If
            End If

            ' When no registry path was found, the recorded folder is strOldVersionLocation: the
            ' default folder, or the Program Files root if that search found the exe.
            If sw_installed Then
                Logger_WriteToLog("A file CyroTix.exe found!", "CheckIfPreviousVersionExist")
                m_enumInstallError = InstallErrors.InstallError_OldVersionExist
                If m_strVersionExeFileLocation = "" Then
                    m_strVersionExeFileLocation = strOldVersionLocation
                End If
                ' A registry path already ends with a backslash after the earlier SetValidPath, so
                ' this call matters for the folder copied from strOldVersionLocation.
                SetValidPath(m_strVersionExeFileLocation)
                ' Stores the found folder in HKCU Folder. The value is written only if
                ' Software\CyroTix already exists there, since Registry_OpenKey never creates
                ' keys.
                Registry_AddNewKeyValue(RegistryRootKeys.HKEY_CURRENT_USER, "Software\" + PRODUCT_NAME, "Folder", m_strVersionExeFileLocation)
                Return True
            Else
                Logger_WriteToLog("A file CyroTix.exe    N O T    found!", "CheckIfPreviousVersionExist")
                Return False
            End If

        Catch ex As Exception
            m_enumInstallError = InstallErrors.InstallError_General
            Logger_WriteErrorToLog(ex.ToString(), "CheckIfPreviousVersionExist")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reads two values from Software\ProductName under RootKey into the ByRef arguments and
    ''' returns whether that key opened. Registry_GetKeyValue gives an empty string for a missing
    ''' value, so True does not mean either value is filled. When the key is absent, both ByRef
    ''' targets keep their earlier contents.
    ''' </summary>
    Private Function CheckRegistryForOldVersion(ByVal RootKey As RegistryRootKeys, ByVal ProductName As String, ByVal ExistVersionValueName As String, ByRef ExistVersionValue As String, ByVal OldVersionLocationValueName As String, ByRef OldVersionLocationValue As String) As Boolean

        Try
            If (Registry_KeyExist(RootKey, "Software\" + ProductName)) Then
                ExistVersionValue = Registry_GetKeyValue(RootKey, "Software\" + ProductName, ExistVersionValueName)
                OldVersionLocationValue = Registry_GetKeyValue(RootKey, "Software\" + ProductName, OldVersionLocationValueName)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sets the error state and writes the error text straight into lblInfo, where
    ''' SetMainFormDesign leaves it because m_enumInstallError is no longer None. Every caller sets
    ''' m_enumInstallError first; otherwise the empty None text would appear. Back is disabled so
    ''' the user cannot step back into the run.
    ''' </summary>
    Private Sub GoToErrorInInstallState(ByVal DisplayMessageToUser As Boolean)
        If DisplayMessageToUser Then
            Call DisplayErrorMessageToUser()
        End If

        m_enumInstallState = InstallState.ErrorInInstall
        ' This caption comes from entry 7 and lasts only until SetMainFormDesign sets Finish on
        ' the next pass.
        Me.cmdNext.Text = Me.m_listNextBtnCaption.Item(CInt(m_enumInstallState))
        Me.lblInfo.Text = Me.m_listErrorMessages.Item(CInt(m_enumInstallError))
        Me.cmdBack.Enabled = False
    End Sub

    ''' <summary>
    ''' Shows the current error text in a separate modal form, so the run waits until the user
    ''' closes it.
    ''' </summary>
    Private Sub DisplayErrorMessageToUser()
        Dim MessageForm As frmMessage = New frmMessage
        MessageForm.Label1.Text = Me.m_listErrorMessages.Item(CInt(m_enumInstallError))
        MessageForm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Tests for the Version value under the full .NET Framework version 4 setup key in HKLM. Any
    ''' failure, including a missing key, counts as not installed and leads to running the bundled
    ''' framework setup.
    ''' </summary>
    Private Function FrameworkExist() As Boolean
        Try
            If Registry_CheckKeyValueExist(RegistryRootKeys.HKEY_LOCAL_MACHINE, "Software\Microsoft\Net Framework Setup\NDP\v4\Full", "Version") Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Launches the bundled framework installer, minimises this window and polls HasExited every
    ''' 250 ms. DoEvents keeps the form and the progress timer alive meanwhile. The exit code is not
    ''' read; FrameworkExist decides success afterwards. A launch failure, such as a missing
    ''' installer file, restores the window and records InstallError_FrameworkSetupFailed.
    ''' </summary>
    Private Function RunFrameworkSetup() As Boolean
        Try
            Me.lblInfo.Text = Me.m_listLableInfoCaption.Item(CInt(m_enumInstallState))
            Dim P As New System.Diagnostics.Process
            P.StartInfo.FileName = My.Application.Info.DirectoryPath + "\CAB\DotNetFX40\dotNetFx40_Full_x86_x64.exe"
            P.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            Application.DoEvents()
            StartProgressBar()
            Me.WindowState = FormWindowState.Minimized
            P.Start()
            While Not P.HasExited
                Application.DoEvents()
                System.Threading.Thread.Sleep(250)
            End While
            StopProgressBar()
            P.Close()
            Me.WindowState = FormWindowState.Normal


            If FrameworkExist() Then
                Return True
            Else
                m_enumInstallError = InstallErrors.InstallError_FrameworkSetupFailed
                Return False
            End If
        Catch ex As Exception
            Me.WindowState = FormWindowState.Normal
            StopProgressBar()
            m_enumInstallError = InstallErrors.InstallError_FrameworkSetupFailed
            Logger_WriteErrorToLog(ex.ToString(), "RunFrameworkSetup")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same launch-and-poll pattern as RunFrameworkSetup, for Setup.exe in the CAB folder. Success
    ''' is decided by ApplicationInstalled, not by the exit code.
    ''' </summary>
    Private Function RunCyroTixSetup() As Boolean
        Try
            Me.lblInfo.Text = Me.m_listLableInfoCaption.Item(CInt(m_enumInstallState))
            Dim P As New System.Diagnostics.Process
            P.StartInfo.FileName = My.Application.Info.DirectoryPath + "\CAB\Setup.exe"
            P.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            Application.DoEvents()
            Me.WindowState = FormWindowState.Minimized
            StartProgressBar()
            P.Start()
            While Not P.HasExited
                Application.DoEvents()
                System.Threading.Thread.Sleep(250)
            End While
            StopProgressBar()
            P.Close()
            Me.WindowState = FormWindowState.Normal

            ' Success means the new setup wrote HKCU Software\CyroTix\Folder and
            ' CyroTix.exe exists in that folder.
            If ApplicationInstalled() Then
                Return True
            Else
                m_enumInstallError = InstallErrors.InstallError_CyroTixSetupFailed
                Return False
            End If

        Catch ex As Exception
            Me.WindowState = FormWindowState.Normal
            StopProgressBar()
            m_enumInstallError = InstallErrors.InstallError_CyroTixSetupFailed
            Logger_WriteErrorToLog(ex.ToString(), "RunCyroTixSetup")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Re-reads the Folder value from HKCU into m_strVersionExeFileLocation and checks that the exe
    ''' exists there. No SetValidPath runs here, so the stored folder must already end with a
    ''' backslash for the file test to match. If the HKCU key is absent, the field keeps its
    ''' previous value.
    ''' </summary>
    Private Function ApplicationInstalled() As Boolean
        Try
            Dim strVersion As String = ""
            'Looking for Software registry that may contain data on the OLD version
            Logger_WriteToLog("Check if a path to the old version location existing the registry under HKEY_CURRENT_USER\Software\CyroTix\Folder", "CheckIfPreviousVersionExist")
            ' InstallDate is read into strVersion only because CheckRegistryForOldVersion fills
            ' two values; the result itself depends on Folder alone.
            CheckRegistryForOldVersion(RegistryRootKeys.HKEY_CURRENT_USER, PRODUCT_NAME, "InstallDate", strVersion, "Folder", m_strVersionExeFileLocation)

            'Searching for CyroTix.exe in the old verions default location. If File found it may be a veriation of CyroTix
            If (m_strVersionExeFileLocation <> "") And _
               My.Computer.FileSystem.FileExists((m_strVersionExeFileLocation + PRODUCT_NAME + ".exe")) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Restoring database and setting files"

    ''' <summary>
    ''' Normalises a folder path in place. One Replace pass turns each pair of backslashes into one,
    ''' so "C:\\A\B" becomes "C:\A\B\" after the trailing backslash is added. Empty input, and
    ''' Nothing, which VB treats as equal to an empty string, is left as it is. SetWoringFolders
    ''' relies on this to detect an unset variable.
    ''' </summary>
    Private Sub SetValidPath(ByRef PathToValid As String)
        If PathToValid = "" Then
            Exit Sub
        End If
        'Replace double backslashes in PathToValid with a single one
        PathToValid = PathToValid.Replace("\\", "\")

        If PathToValid.LastIndexOf("\"c) <> PathToValid.Length - 1 Then
            PathToValid = PathToValid & "\"
        End If
    End Sub

    ''' <summary>
    ''' Stages the current data in TEMP_FOLDER before the new setup runs. The old-folder cleanup
    ''' goes first, and it saves the databases before deleting. If the per-user DB folder holds
    ''' FarmList.mdb, the databases, Config.xml, archived settings and history are copied; otherwise
    ''' only settings are staged, through SaveOldLocationSetting. The copies run in order inside the
    ''' inner Try, so one failure skips the rest but is only logged.
    ''' </summary>
    Private Sub SaveExistApplicationData()
        Try
            'Delete data folders found in the old application folder
            DeleteDataFileFromOldApplicationFolder()

            Me.lblInfo.Text = Me.m_listLableInfoCaption.Item(CInt(m_enumInstallState))

            Me.StartProgressBar()
            Try
                If Me.FileExist(Me.DB_FOLDER & "FarmList.mdb") Then
                    Logger_WriteToLog("Data Founded In {" & Me.DB_FOLDER & "}, Copy it to {" & Me.TEMP_FOLDER & "}", "SaveExistApplicationData")

                    'Copy database file to temp folder
                    Logger_WriteToLog("Copy " & Me.DB_FOLDER & "FarmList.mdb", "SaveExistApplicationData")
                    ' Each copy overwrites the staged file. names.mdb has no existence check of
                    ' its own, so if it is absent the copy throws and the settings and history
                    ' copies after it are skipped.
                    My.Computer.FileSystem.CopyFile(Me.DB_FOLDER & "FarmList.mdb", Me.TEMP_FOLDER & "DB\FarmList.mdb", True)
                    Logger_WriteToLog("Copy " & Me.DB_FOLDER & "names.mdb", "SaveExistApplicationData")
                    My.Computer.FileSystem.CopyFile(Me.DB_FOLDER & "names.mdb", Me.TEMP_FOLDER & "DB\names.mdb", True)

                    'Copy setting files to temp folder
                    Logger_WriteToLog("Copy " & Me.SETTING_FOLDER & "*.xml", "SaveExistApplicationData")
                    My.Computer.FileSystem.CopyFile(Me.SETTING_FOLDER & "Config.xml", Me.TEMP_FOLDER & "Setting\Config.xml", True)
                    ' FilesIO_CopyFiles returns False without copying when the source Archive
                    ' folder is missing, and that result is not checked here.
                    FilesIO_CopyFiles(Me.SETTING_FOLDER + "Archive\", Me.TEMP_FOLDER & "Setting\Archive\", "*.xml", FileIO.SearchOption.SearchAllSubDirectories)

                    'Copy history files to temp folder
                    Logger_WriteToLog("Copy " & Me.HISTORY_FOLDER & "*.xml", "SaveExistApplicationData")
                    Call SaveOldLocationHistory()
                Else
                    Call SaveOldLocationSetting()
                End If
            Catch ex As Exception
                Logger_WriteErrorToLog(ex.ToString(), "SaveExistApplicationData {1}")
            End Try
            Call StopProgressBar()
        Catch ex As Exception
            Call StopProgressBar()
            Logger_WriteErrorToLog(ex.ToString(), "SaveExistApplicationData {2}")
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the DB, Setting, History and Logs folders, with all their contents, under
    ''' m_strVersionExeFileLocation, after SaveOldLocationDB and before any other data is saved.
    ''' </summary>
    Private Sub DeleteDataFileFromOldApplicationFolder()

        ' On Vista_And_UP the target becomes the VirtualStore copy of the Velvono folder. The new
        ' value stays in m_strVersionExeFileLocation and is used by SaveOldLocationDB.
        If Me.MACHINE_OS = WindowsOS.Vista_And_UP Then
            'If more than one version (exe file) exist in instllation folder, These new files (db & setting) should not be copied to the app_data folder
            m_strVersionExeFileLocation = Me.VIRTUAL_FOLDER + "Velvono\" + Me.PRODUCT_NAME + "\"
        End If

        ' The target folder is final at this point: the registry or search result, or the
        ' VirtualStore folder on Vista_And_UP.
        Logger_WriteToLog("Check (For OLD OLD Versions) if Application Folder Contains Exist Application Data (MDB file & Config files): " + m_strVersionExeFileLocation, "DeleteDataFileFromOldApplicationFolder")

        ' The databases are saved from here, before their DB folder is deleted.
        Call SaveOldLocationDB()

        'Delete DB files folder
        If My.Computer.FileSystem.DirectoryExists(m_strVersionExeFileLocation + "DB") Then
            ' DeleteAllContents removes the folder with every file and subfolder, so old-folder
            ' data that SaveOldLocationDB did not stage before this point is gone.
            Logger_WriteToLog("Delete OLD Application MDB files from: " + m_strVersionExeFileLocation + "DB", "DeleteDataFileFromOldApplicationFolder")
            My.Computer.FileSystem.DeleteDirectory(m_strVersionExeFileLocation + "DB\", Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents)
        End If

        'Delete Set files folder
        If My.Computer.FileSystem.DirectoryExists(m_strVersionExeFileLocation + "Setting") Then
            Logger_WriteToLog("Delete OLD Application MDB files from: " + m_strVersionExeFileLocation + "Setting", "DeleteDataFileFromOldApplicationFolder")
            My.Computer.FileSystem.DeleteDirectory(m_strVersionExeFileLocation + "Setting\", Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents)
        End If

        'Delete History files folder
        If My.Computer.FileSystem.DirectoryExists(m_strVersionExeFileLocation + "History") Then
            Logger_WriteToLog("Delete OLD Application MDB files from: " + m_strVersionExeFileLocation + "History", "DeleteDataFileFromOldApplicationFolder")
            My.Computer.FileSystem.DeleteDirectory(m_strVersionExeFileLocation + "History\", Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents)
        End If

        'Delete Logs files folder
        If My.Computer.FileSystem.DirectoryExists(m_strVersionExeFileLocation + "Logs") Then
            Logger_WriteToLog("Delete OLD Application MDB files from: " + m_strVersionExeFileLocation + "Logs", "DeleteDataFileFromOldApplicationFolder")
            My.Computer.FileSystem.DeleteDirectory(m_strVersionExeFileLocation + "Logs\", Microsoft.VisualBasic.FileIO.DeleteDirectoryOption.DeleteAllContents)
        End If

    End Sub

    ''' <summary>
    ''' For each of the two databases the per-user copy is preferred and the old program folder is
    ''' the fallback. Either way the file lands in the staging DB folder, overwriting an earlier
    ''' copy. Both copies share one Try, so a failure on FarmList.mdb also skips names.mdb.
    ''' </summary>
    Private Sub SaveOldLocationDB()
        Logger_WriteToLog("", "SaveOldLocationDB")
        Try
            If My.Computer.FileSystem.FileExists(EXIST_APP_DATA_FOLDER + "DB\FarmList.mdb") Then
                Logger_WriteToLog("Copy " + EXIST_APP_DATA_FOLDER + "DB\FarmList.mdb to:" + TEMP_FOLDER + "DB\FarmList.mdb", "SaveOldLocationDB")
                My.Computer.FileSystem.CopyFile(EXIST_APP_DATA_FOLDER + "DB\FarmList.mdb", TEMP_FOLDER + "DB\FarmList.mdb", True)
            Else
                If My.Computer.FileSystem.FileExists(m_strVersionExeFileLocation + "DB\FarmList.mdb") Then
                    Logger_WriteToLog("Copy " + m_strVersionExeFileLocation + "DB\FarmList.mdb to:" + TEMP_FOLDER + "DB\FarmList.mdb", "SaveOldLocationDB")
                    My.Computer.FileSystem.CopyFile(m_strVersionExeFileLocation + "DB\FarmList.mdb", TEMP_FOLDER + "DB\FarmList.mdb", True)
                End If
            End If

            If My.Computer.FileSystem.FileExists(EXIST_APP_DATA_FOLDER + "DB\names.mdb") Then
                Logger_WriteToLog("Copy " + EXIST_APP_DATA_FOLDER + "DB\names.mdb to:" + TEMP_FOLDER + "DB\names.mdb", "SaveOldLocationDB")
                My.Computer.FileSystem.CopyFile(EXIST_APP_DATA_FOLDER + "DB\names.mdb", TEMP_FOLDER + "DB\names.mdb", True)
            Else
                If My.Computer.FileSystem.FileExists(m_strVersionExeFileLocation + "DB\names.mdb") Then
                    Logger_WriteToLog("Copy " + m_strVersionExeFileLocation + "DB\names.mdb to:" + TEMP_FOLDER + "DB\names.mdb", "SaveOldLocationDB")
                    My.Computer.FileSystem.CopyFile(m_strVersionExeFileLocation + "DB\names.mdb", TEMP_FOLDER + "DB\names.mdb", True)
                End If
            End If

        Catch ex As Exception
            Logger_WriteErrorToLog(ex.ToString(), "SaveOldLocationDB")
        End Try
    End Sub

    ''' <summary>
    ''' Used when no per-user database exists. It returns early when Config.xml is missing, and
    ''' otherwise copies every xml under Setting, placing archived files in the staged Archive
    ''' subfolder. It then edits the staged Config.xml.
    ''' </summary>
    Private Sub SaveOldLocationSetting()

        Logger_WriteToLog("Search For " & Me.EXIST_APP_DATA_FOLDER & "Setting\Config.xml", "SaveOldLocationSetting")
        Try
            If My.Computer.FileSystem.FileExists(Me.EXIST_APP_DATA_FOLDER & "Setting\Config.xml") = False Then
                Me.Logger_WriteErrorToLog("File Config.xml Not Found At: " & Me.EXIST_APP_DATA_FOLDER & "Setting\", "SaveOldLocationSetting")
                Exit Sub
            End If

            'Copy xml file to temp folders
            FilesIO_CopyFiles(Me.EXIST_APP_DATA_FOLDER + "Setting\", Me.TEMP_FOLDER + "Setting\", "*.xml", FileIO.SearchOption.SearchAllSubDirectories)

            'Change the existing connection type of Local to Serial
            Dim tmp_setting_data As String
            Logger_WriteToLog("Load " + Me.TEMP_FOLDER + "Setting\Config.xml to replace <conn_type>Local</conn_type> with <conn_type>Serial</conn_type>", "SaveOldLocationSetting")
            tmp_setting_data = My.Computer.FileSystem.ReadAllText(TEMP_FOLDER + "Setting\Config.xml")
            ' Replace changes every exact occurrence of the Local element. Other spacing or letter
            ' case inside the tag is left unchanged.
            tmp_setting_data = tmp_setting_data.Replace("<conn_type>Local</conn_type>", "<conn_type>Serial</conn_type>")
            Logger_WriteToLog("Save " + TEMP_FOLDER + "Setting\Config.xml after replacing ", "SaveOldLocationSetting")
            ' The edit is made on the staged copy. The per-user original keeps its value until the
            ' restore copies the staged file back over it.
            My.Computer.FileSystem.WriteAllText(TEMP_FOLDER + "Setting\Config.xml", tmp_setting_data, False)

        Catch ex As Exception
            Logger_WriteErrorToLog("While trying to replace config.xml" & Chr(13) & Chr(10) & ex.ToString(), "SaveOldLocationSetting")
        End Try

    End Sub

    ''' <summary>
    ''' Copies every history xml under HISTORY_FOLDER into the staging History tree, keeping the
    ''' subfolder below History, and records per file whether it counts as old. Both the source and
    ''' the staging History folders must exist, or nothing is copied. An exception ends the loop,
    ''' leaving only the earlier files staged.
    ''' </summary>
    Private Sub SaveOldLocationHistory()

        Logger_WriteToLog("m_strOldVersionLocation=" + Me.EXIST_APP_DATA_FOLDER + " , TEMP_FOLDER=" + TEMP_FOLDER, "SaveOldLocationHistory")
        Try
            If My.Computer.FileSystem.DirectoryExists(Me.HISTORY_FOLDER) = False Then
                Exit Sub
            End If
            If My.Computer.FileSystem.DirectoryExists(Me.TEMP_FOLDER + "History\") = False Then
                Exit Sub
            End If

            Dim srcHistoryByMonth As String = ""
            Dim fileName As String
            Dim fileInfoH As System.IO.FileInfo

            For Each fileName In My.Computer.FileSystem.GetFiles(Me.HISTORY_FOLDER, FileIO.SearchOption.SearchAllSubDirectories, "*.xml")
                fileInfoH = New System.IO.FileInfo(fileName)
                ' This is the folder part after "\History\". For DirectoryName
                ' "...\CyroTix\History\Archive" it gives "Archive\".
                srcHistoryByMonth = FolderOf(fileInfoH).Substring(FolderOf(fileInfoH).IndexOf("\History\") + "\History\".Length) & "\"

                ' A day-based DateDiff is positive only when the creation day falls after the
                ' fixed cut-off. Such files, and any under an Archive folder, are stored as False;
                ' all others are stored as True.
                If DateDiff(DateInterval.Day, New DateTime(2011, 7, 31), fileInfoH.CreationTime) > 0 Or srcHistoryByMonth.Contains("\Archive") Then
                    m_listBoolArchiveHistoryFile.Add(fileName, False)
                Else
                    m_listBoolArchiveHistoryFile.Add(fileName, True)
                End If

                ' The relative folder is kept, so "...\History\Archive\a.xml" goes to TEMP_FOLDER
                ' plus "History\Archive\a.xml". An existing staged file is overwritten.
                My.Computer.FileSystem.CopyFile(fileName, Me.TEMP_FOLDER + "History\" + srcHistoryByMonth + fileInfoH.Name, True)
            Next

        Catch ex As Exception
            Logger_WriteErrorToLog(ex.ToString(), "SaveOldLocationHistory")
        End Try
    End Sub

    ''' <summary>
    ''' FarmList.mdb in the staging DB folder marks that staging ran. Without it nothing is copied
    ''' back, but the staging tree is still deleted. The result reflects only exceptions, such as
    ''' those from RestoreHistoryFiles or the final delete. FilesIO_CopyFiles logs its own failures,
    ''' and its return value is not checked here.
    ''' </summary>
    Private Function RestoreSavedApplicationData() As Boolean

        Try

            Logger_WriteToLog("Restoring Saved Data from {" + Me.TEMP_FOLDER + "} To {" + Me.DB_FOLDER + "}", "SaveOldLocationHistory")
            ' If database exist in temp folder it indicate that the temp folder contain all databases and setting files from older folder
            If My.Computer.FileSystem.FileExists(Me.TEMP_FOLDER & "DB\FarmList.mdb") = True Then

                'Move all db files from temp folder to DB_FOLDER, old db files will be override by the new db files
                FilesIO_CopyFiles(Me.TEMP_FOLDER & "DB\", Me.DB_FOLDER, "*.mdb", FileIO.SearchOption.SearchTopLevelOnly)

                ' Move all setting files from temp folder to SETTING__FOLDER, old setting files will be override by the new setting files
                FilesIO_CopyFiles(Me.TEMP_FOLDER & "Setting\", Me.SETTING_FOLDER, "*.xml", FileIO.SearchOption.SearchAllSubDirectories)

                RestoreHistoryFiles()

                StopProgressBar()
            End If

            'Delete temp install folders
            DeleteInstallTempFolders()

            Return True
        Catch ex As Exception
            Logger_WriteErrorToLog(ex.ToString(), "RestoreSavedApplicationData")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each pass copies the single saved file fileName. Its creation date chooses the destination:
    ''' the dated folder or its Archive.
    ''' </summary>
    Private Function RestoreHistoryFiles() As Boolean
        Dim strHistoryFileName As String
        Dim fileName As String
        Dim fileInfoH As System.IO.FileInfo

        For Each fileName In My.Computer.FileSystem.GetFiles(Me.TEMP_FOLDER + "History\", FileIO.SearchOption.SearchAllSubDirectories, "*.xml")
            strHistoryFileName = ""
            fileInfoH = New System.IO.FileInfo(fileName)
            ' A file directly in the staged History folder has a DirectoryName ending in
            ' "\History" with no trailing backslash. The test fails, the prefix stays empty, and
            ' the file goes to HISTORY_FOLDER itself or to its Archive subfolder.
            If FolderOf(fileInfoH).Contains("\History\") Then
                strHistoryFileName = FolderOf(fileInfoH).Substring(FolderOf(fileInfoH).IndexOf("\History\") + "\History\".Length) & "\"
            End If
            Logger_WriteToLog("The file " + fileName + " creation date is " + CStr(fileInfoH.CreationTime), "RestoreHistoryFiles")

            ' The day difference is positive only for files created after this method's cut-off
            ' day; all others go to an Archive subfolder of the same relative folder. Same-named
            ' files at the destination are overwritten.
            If DateDiff(DateInterval.Day, New DateTime(2011, 8, 1), fileInfoH.CreationTime) > 0 Then
                'Copy the history file from temp folder, old history files will be override by the new history files
                Logger_WriteToLog("Restoring the file:" + fileName + " To " + Me.HISTORY_FOLDER, "RestoreHistoryFiles")
                My.Computer.FileSystem.CopyFile(fileName, Me.HISTORY_FOLDER + strHistoryFileName + fileInfoH.Name, True)
            Else
                'Copy the history file from temp folder to the archive, old history files will be override by the new history files
                Logger_WriteToLog("Restoring the file:" + fileName + " To " + Me.HISTORY_FOLDER + "Archive\", "RestoreHistoryFiles")
                My.Computer.FileSystem.CopyFile(fileName, Me.HISTORY_FOLDER + strHistoryFileName + "Archive\" + fileInfoH.Name, True)
            End If
        Next

    End Function

#End Region

#Region "Helper Functions"

    ''' <summary>
    ''' Returns the following state without storing it. ExitInstall is the last value and maps to
    ''' itself, so repeated Finish clicks stay there.
    ''' </summary>
    Private Function _NEXT() As InstallState
        If m_enumInstallState = InstallState.ExitInstall Then
            Return m_enumInstallState
        Else
            Return CType((CInt(m_enumInstallState) + 1), InstallState)
        End If
    End Function

    ''' <summary>
    ''' Unlike _NEXT, this also stores the result. From StartInstaller it wraps to ExitInstall,
    ''' which is how the first page's Cancel ends the program. Otherwise it subtracts one, so
    ''' CheckForFramework becomes CheckForOldVersion.
    ''' </summary>
    Private Function _BACK() As InstallState
        If m_enumInstallState = InstallState.StartInstaller Then
            m_enumInstallState = InstallState.ExitInstall
        Else
            m_enumInstallState = CType((CInt(m_enumInstallState) - 1), InstallState)
        End If

        Return m_enumInstallState

    End Function

    ''' <summary>
    ''' Builds every working path from the ApplicationData special folder. The Logs folder is
    ''' created before the first log call, because Logger_WriteToLog appends to a file inside
    ''' LOGS_FOLDER. Each derived folder ends with a backslash.
    ''' </summary>
    Private Sub SetWoringFolders()

        APP_DATA_FOLDER = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\"
        EXIST_APP_DATA_FOLDER = Me.APP_DATA_FOLDER + Me.PRODUCT_NAME + "\"

        LOGS_FOLDER = Me.APP_DATA_FOLDER + Me.PRODUCT_NAME + "\Logs\"
        FilesIO_CreateDirectory(LOGS_FOLDER)

        Logger_WriteToLog("Log Folder: " + Me.LOGS_FOLDER, "")
        Logger_WriteToLog("Application Data Folder: " + APP_DATA_FOLDER, "")

        ' ProgramFiles(x86) exists only on 64-bit Windows. When it is unset,
        ' GetEnvironmentVariable returns Nothing, SetValidPath leaves it alone, and the comparison
        ' with an empty string below is True, so plain ProgramFiles is used.
        PROGRAM_FILE_FOLDER_64BIT_MACHINE = GetEnvironmentVariable("ProgramFiles(x86)")
        SetValidPath(PROGRAM_FILE_FOLDER_64BIT_MACHINE)
        Logger_WriteToLog("Program File (x86): " + PROGRAM_FILE_FOLDER_64BIT_MACHINE, "")
        PROGRAM_FILE_FOLDER_XP_MACHINE = GetEnvironmentVariable("ProgramFiles")
        SetValidPath(PROGRAM_FILE_FOLDER_XP_MACHINE)
        Logger_WriteToLog("Program File: " + PROGRAM_FILE_FOLDER_XP_MACHINE, "")

        PROGRAM_FILE_FOLDER = PROGRAM_FILE_FOLDER_64BIT_MACHINE
        If PROGRAM_FILE_FOLDER = "" Then
            PROGRAM_FILE_FOLDER = PROGRAM_FILE_FOLDER_XP_MACHINE
        End If
        Logger_WriteToLog("Working Program File: " + PROGRAM_FILE_FOLDER, "")

        ' The staging folders are created at start-up, before any state runs. FilesIO_CopyFiles
        ' returns False when its destination folder is missing, so the save steps depend on these
        ' folders.
        Call SetInstallTempFolders()

        DB_FOLDER = Me.APP_DATA_FOLDER + Me.PRODUCT_NAME + "\DB\"
        FilesIO_CreateDirectory(DB_FOLDER)
        Logger_WriteToLog("DB Folder: " + Me.DB_FOLDER, "")

        SETTING_FOLDER = Me.APP_DATA_FOLDER + Me.PRODUCT_NAME + "\Setting\"
        FilesIO_CreateDirectory(SETTING_FOLDER)
        Logger_WriteToLog("Setting Folder: " + Me.SETTING_FOLDER, "")

        HISTORY_FOLDER = Me.APP_DATA_FOLDER + Me.PRODUCT_NAME + "\History\"
        FilesIO_CreateDirectory(HISTORY_FOLDER)
        Logger_WriteToLog("Setting Folder: " + Me.HISTORY_FOLDER, "")

    End Sub

    ' Setting the temp folders before run the install process
    Private Sub SetInstallTempFolders()

        ' Creates the staging root and each subfolder the save and restore steps copy into,
        ' including the Archive subfolders of Logs, Setting and History.
        TEMP_FOLDER = Environment.GetEnvironmentVariable("TEMP") + "\" + Me.PRODUCT_NAME + "\"
        Logger_WriteToLog("Temp Folder: " + Me.TEMP_FOLDER, "")
        FilesIO_CreateDirectory(TEMP_FOLDER)
        FilesIO_CreateDirectory(TEMP_FOLDER + "\DB")
        FilesIO_CreateDirectory(TEMP_FOLDER + "\Logs")
        FilesIO_CreateDirectory(TEMP_FOLDER + "\Logs\Archive")
        FilesIO_CreateDirectory(TEMP_FOLDER + "\Setting")
        FilesIO_CreateDirectory(TEMP_FOLDER + "\Setting\Archive")
        FilesIO_CreateDirectory(TEMP_FOLDER + "\History")
        FilesIO_CreateDirectory(TEMP_FOLDER + "\History\Archive")

    End Sub

    Private Sub DeleteInstallTempFolders()
        ' Removes the whole TEMP\CyroTix tree. DeleteDirectory throws if the tree is already
        ' gone, which RestoreSavedApplicationData turns into False.
        My.Computer.FileSystem.DeleteDirectory(TEMP_FOLDER, DeleteDirectoryOption.DeleteAllContents)
    End Sub

    'This sub start the progress bar while the user waits
    Private Sub StartProgressBar()
        ' Resets the bar to 1, the start value the Tick sweep assumes, then starts the timer.
        ' Ticks arrive only while window messages are processed, as in the DoEvents loops.
        Me.ProgressBar.Value = 1
        Me.ProgressBar.Visible = True
        Me.ProgressBarTimer.Start()
    End Sub

    'This sub stop the progress bar when the wait is over
    Private Sub StopProgressBar()
        ' Fills the bar before hiding it, and stops the timer so the next StartProgressBar begins
        ' a fresh sweep.
        Me.ProgressBar.Value = Me.ProgressBar.Maximum
        Me.ProgressBarTimer.Stop()
        Me.ProgressBar.Visible = False
    End Sub

#End Region

#Region "Files IO functions"

    ''' <summary>
    ''' The folder of a file with "\" between its parts, as the History and Archive tests expect
    ''' (Mono gives "/").
    ''' </summary>
    Private Function FolderOf(ByVal fi As System.IO.FileInfo) As String
        Return fi.DirectoryName.Replace("/"c, "\"c)
    End Function

    ''' <summary>
    ''' The Object argument is converted to a string for FileExists.
    ''' </summary>
    Public Function FileExist(ByVal file_name As Object) As Boolean
        FileExist = My.Computer.FileSystem.FileExists(file_name)
    End Function

    ''' <summary>
    ''' Moves matching files flat into destDirectory, dropping any subfolder structure, and
    ''' overwrites same-named files. Both folders must exist. The first failed move is logged and
    ''' ends the method with False, and files moved before it stay moved.
    ''' </summary>
    Public Function FilesIO_MoveFiles(ByVal srcDirectory As String, ByVal destDirectory As String, ByVal fileType As String, ByVal searchType As FileIO.SearchOption) As Boolean
        If Not My.Computer.FileSystem.DirectoryExists(srcDirectory) Then Return False
        If Not My.Computer.FileSystem.DirectoryExists(destDirectory) Then Return False

        For Each File As String In My.Computer.FileSystem.GetFiles(srcDirectory, searchType, fileType)
            Dim fi As New System.IO.FileInfo(File)
            Try
                My.Computer.FileSystem.MoveFile(File, destDirectory + fi.Name, True)
            Catch ex As Exception
                Logger_WriteErrorToLog("srcDirectory=" + srcDirectory + _
                                       "destDirectory=" + destDirectory + _
                                       "fileType=" + fileType + _
                                       "searchType=" + searchType.ToString + vbCrLf + ex.ToString, "MoveFiles")
                Return False
            End Try
        Next
        Return True
    End Function

    ''' <summary>
    ''' Copies matching files into destDirectory and rebuilds part of the source structure. A file
    ''' below a History folder keeps its path below History, unless the destination already contains
    ''' that path. A file under an Archive folder goes into an Archive subfolder when the
    ''' destination is not one. Both folders must exist, and any exception is logged and returns
    ''' False.
    ''' </summary>
    Public Function FilesIO_CopyFiles(ByVal srcDirectory As String, ByVal destDirectory As String, ByVal fileType As String, ByVal searchType As FileIO.SearchOption) As Boolean
        Try
            If Not My.Computer.FileSystem.DirectoryExists(srcDirectory) Then Return False
            If Not My.Computer.FileSystem.DirectoryExists(destDirectory) Then Return False
            Dim srcHistoryByMonth As String = ""

            For Each file As String In My.Computer.FileSystem.GetFiles(srcDirectory, searchType, fileType)
                Dim fi As New System.IO.FileInfo(file)
                ' src and destenation should have the same History folder structure, if exist
                If FolderOf(fi).Contains("\History\") Then
                    ' For "...\History\Sub\a.xml" the folder part is "Sub\", so with destination
                    ' "D\" the copy goes to "D\Sub\a.xml". A destination that already contains
                    ' "Sub\" drops the part, as does an empty part, since every string contains
                    ' "".
                    srcHistoryByMonth = FolderOf(fi).Substring(FolderOf(fi).IndexOf("\History\") + "\History\".Length) & "\"
                End If
                If destDirectory.Contains(srcHistoryByMonth) Then
                    srcHistoryByMonth = ""
                End If

                ' For "...\Setting\Archive\c.xml" copied to "T\Setting\", the source contains
                ' \Archive and the destination does not. The text from Archive onward gives
                ' "Archive\", so the copy goes to "T\Setting\Archive\c.xml".
                If FolderOf(fi).Contains("\Archive") And Not destDirectory.Contains("\Archive") Then
                    srcHistoryByMonth = fi.DirectoryName.Substring(fi.DirectoryName.IndexOf("Archive")) & "\"
                End If

                My.Computer.FileSystem.CopyFile(file, destDirectory + srcHistoryByMonth + fi.Name, True)
            Next

            Return True
        Catch ex As Exception
            Logger_WriteErrorToLog("srcDirectory=" + srcDirectory + _
                                   "destDirectory=" + destDirectory + _
                                   "fileType=" + fileType + _
                                   "searchType=" + searchType.ToString + vbCrLf + ex.ToString, "CopyFiles")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes every match, searching subfolders when searchType asks. A missing folder returns
    ''' False with nothing deleted. The first failure stops the loop, and files deleted before it
    ''' are already gone.
    ''' </summary>
    Public Function FilesIO_DeleteFiles(ByVal srcDirectory As String, ByVal fileType As String, ByVal searchType As FileIO.SearchOption) As Boolean
        Try
            If Not My.Computer.FileSystem.DirectoryExists(srcDirectory) Then Return False

            For Each file As String In My.Computer.FileSystem.GetFiles(srcDirectory, searchType, fileType)
                Dim fi As New System.IO.FileInfo(file)
                My.Computer.FileSystem.DeleteFile(file)
            Next

            Return True
        Catch ex As Exception
            Logger_WriteErrorToLog("srcDirectory=" + srcDirectory + _
                                   "fileType=" + fileType + _
                                   "searchType=" + searchType.ToString + vbCrLf + ex.ToString, "DeleteFiles")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' One trailing backslash is removed before the existence test, so "X\" and "X" are treated
    ''' alike. An existing folder is left alone and still gives True.
    ''' </summary>
    Public Function FilesIO_CreateDirectory(ByVal DirectoryName As String) As Boolean

        Try

            If DirectoryName.LastIndexOf("\"c) = DirectoryName.Length - 1 Then
                DirectoryName = DirectoryName.Substring(0, DirectoryName.Length - 1)
            End If

            If My.Computer.FileSystem.DirectoryExists(DirectoryName) = False Then
                My.Computer.FileSystem.CreateDirectory(DirectoryName)
            End If

            Return True

        Catch ex As Exception
            Logger_WriteErrorToLog("DirectoryName=" + DirectoryName + vbCrLf + ex.ToString, "CreateDirectory")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A missing folder counts as success. Otherwise the folder and all its contents are removed,
    ''' and any error is logged and returns False.
    ''' </summary>
    Public Function FilesIO_DeleteDirectory(ByVal DirectoryName As String) As Boolean

        Try

            If My.Computer.FileSystem.DirectoryExists(DirectoryName) = True Then
                My.Computer.FileSystem.DeleteDirectory(DirectoryName, DeleteDirectoryOption.DeleteAllContents)
            End If

            Return True

        Catch ex As Exception
            Logger_WriteErrorToLog("DirectoryName=" + DirectoryName + vbCrLf + ex.ToString, "CreateDirectory")
            Return False
        End Try
    End Function

#End Region

#Region "Registry IO Functions"

    ''' <summary>
    ''' Returns an open key that the caller must Close, or Nothing when the key is missing or cannot
    ''' be opened. HKEY_LOCAL_MACHINE is opened read-only and the other roots for writing. Under
    ''' those roots a key the user may only read fails like a missing one. Writes and deletes
    ''' through an HKLM key throw.
    ''' </summary>
    Private Function Registry_OpenKey(ByVal RootKey As RegistryRootKeys, ByVal KeyFullName As String) As Microsoft.Win32.RegistryKey
        Logger_WriteToLog("RootKey=" + RootKey.ToString + " KeyFullName=" + KeyFullName, "Registry_OpenKey")

        Dim RegKey As Microsoft.Win32.RegistryKey = Nothing
        Try

            Select Case RootKey
                Case RegistryRootKeys.HKEY_CLASSES_ROOT
                    RegKey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(KeyFullName, True)
                Case RegistryRootKeys.HKEY_CURRENT_CONFIG
                    RegKey = Microsoft.Win32.Registry.CurrentConfig.OpenSubKey(KeyFullName, True)
                Case RegistryRootKeys.HKEY_CURRENT_USER
                    RegKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(KeyFullName, True)
                Case RegistryRootKeys.HKEY_LOCAL_MACHINE
                    RegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(KeyFullName, False)
                Case RegistryRootKeys.HKEY_USERS
                    RegKey = Microsoft.Win32.Registry.Users.OpenSubKey(KeyFullName, True)
            End Select

            If RegKey IsNot Nothing Then
                Logger_WriteToLog("Succeed ", "Registry_OpenKey")
            Else
                Logger_WriteToLog("Failed ", "Registry_OpenKey")
            End If

            Return RegKey

        Catch ex As Exception
            Logger_WriteErrorToLog("RootKey=" + RootKey.ToString + " KeyFullName=" + KeyFullName + vbCrLf + ex.ToString, "Registry_OpenKey")
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' A key counts as existing only if Registry_OpenKey can open it with its access rights, which
    ''' means write access outside HKLM.
    ''' </summary>
    Public Function Registry_KeyExist(ByVal RootKey As RegistryRootKeys, ByVal KeyFullName As String) As Boolean

        Dim RegKey As Microsoft.Win32.RegistryKey = Registry_OpenKey(RootKey, KeyFullName)
        If RegKey IsNot Nothing Then
            RegKey.Close()
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Array.IndexOf compares names exactly, so ValueName must match the stored name's letter case
    ''' even though registry names ignore case. A missing key also gives False.
    ''' </summary>
    Public Function Registry_CheckKeyValueExist(ByVal RootKey As RegistryRootKeys, ByVal KeyFullName As String, ByVal ValueName As String) As Boolean

        Dim RegKey As Microsoft.Win32.RegistryKey = Registry_OpenKey(RootKey, KeyFullName)
        Dim bolKeyValueExist As Boolean = True
        If RegKey IsNot Nothing Then
            Try
                'If registry value name do not found the return value will be -1
                If Array.IndexOf(RegKey.GetValueNames, ValueName) < 0 Then
                    bolKeyValueExist = False
                End If
                RegKey.Close()
                Return bolKeyValueExist
            Catch ex As Exception
                Logger_WriteErrorToLog("RootKey=" + RootKey.ToString + " KeyFullName=" + KeyFullName + " ValueName=" + ValueName + vbCrLf + ex.ToString, "Registry_CheckKeyValueExist")
                RegKey.Close()
                Return False
            End Try

        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Creates KeyName beneath an existing KeyPath. If KeyPath cannot be opened, nothing is created
    ''' and the result is False.
    ''' </summary>
    Public Function Registry_AddNewKey(ByVal RootKey As RegistryRootKeys, ByVal KeyPath As String, ByVal KeyName As String) As Boolean

        Dim RegKey As Microsoft.Win32.RegistryKey = Registry_OpenKey(RootKey, KeyPath)
        If RegKey IsNot Nothing Then
            Try
                RegKey.CreateSubKey(KeyName)
            Catch ex As Exception
                Logger_WriteErrorToLog("RootKey=" + RootKey.ToString + " KeyPath=" + KeyPath + " KeyName=" + KeyName + vbCrLf + ex.ToString, "Registry_AddNewKey")
                Return False
            End Try
            RegKey.Close()
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Writes the value under an existing key and overwrites a value of the same name. The guard
    ''' checks subkey names, so the write is skipped only when a subkey called ValueName exists, and
    ''' True is returned in that case too.
    ''' </summary>
    Public Function Registry_AddNewKeyValue(ByVal RootKey As RegistryRootKeys, ByVal KeyFullName As String, ByVal ValueName As String, ByVal value As Object) As Boolean

        Dim RegKey As Microsoft.Win32.RegistryKey = Registry_OpenKey(RootKey, KeyFullName)
        If RegKey IsNot Nothing Then
            Try
                If (Array.IndexOf(RegKey.GetSubKeyNames, ValueName) < 0) Then
                    RegKey.SetValue(ValueName, value)
                End If
                RegKey.Close()
                Return True
            Catch ex As Exception
                Logger_WriteErrorToLog("RootKey=" + RootKey.ToString + " KeyFullName=" + KeyFullName + " ValueName=" + ValueName + " value=" + value.ToString + vbCrLf + ex.ToString, "Registry_AddNewKeyValue")
                Return False
            End Try
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns the value through CStr, which gives decimal text for a DWORD and an empty string for
    ''' Nothing. A missing key or value, or a read error, also gives an empty string, so callers
    ''' cannot tell a missing value from an empty one. The loop only writes True or False per value
    ''' name to the debug output.
    ''' </summary>
    Public Function Registry_GetKeyValue(ByVal RootKey As RegistryRootKeys, ByVal KeyFullName As String, ByVal ValueName As String) As String

        Logger_WriteToLog("RootKey=" + RootKey.ToString + " KeyFullName=" + KeyFullName + " ValueName=" + ValueName, "Registry_GetKeyValue")
        Dim RegKey As Microsoft.Win32.RegistryKey = Registry_OpenKey(RootKey, KeyFullName)
        Dim strKeyValue As String = ""
        Dim strValueName As String
        Dim sa() As String

        If RegKey IsNot Nothing Then
            Try
                'If registry value name do not found the return value will be -1
                If Array.IndexOf(RegKey.GetValueNames, ValueName) < 0 Then
                    sa = RegKey.GetValueNames
                    For inx As Integer = 0 To sa.Length - 1
                        strValueName = sa(inx)
                        System.Diagnostics.Debug.WriteLine(strValueName = ValueName)
                    Next

                    Logger_WriteErrorToLog("The registry key [" + KeyFullName + "] don't had key value " + ValueName, "Registry_GetKeyValue")
                    RegKey.Close()
                    Return ""
                End If
                strKeyValue = CStr(RegKey.GetValue(ValueName))

                RegKey.Close()
                Return strKeyValue
            Catch ex As Exception
                Logger_WriteErrorToLog("RootKey=" + RootKey.ToString + " KeyFullName=" + KeyFullName + " ValueName=" + ValueName + vbCrLf + ex.ToString, "Registry_GetKeyValue")
                Return ""
            End Try
        Else
            Return ""
        End If
    End Function


    ''' <summary>
    ''' Maps Environment.OSVersion to WindowsOS. On the NT platform, major 5 with minor 0, 1 or 2
    ''' gives Win2000, WinXP or Win2003. Major 6 with minor 0 gives Vista_Win2008Server, and any
    ''' higher minor gives Vista_And_UP; any other major gives Unknown. Major 5 with any other minor
    ''' assigns nothing, leaving Win_3_1.
    ''' </summary>
    Public Sub SetOSVersion()
        Logger_WriteToLog("Windows OS Details:", "SetOSVersion")
        Logger_WriteToLog("                    Platform: " + System.Environment.OSVersion.Platform.ToString, "SetOSVersion")
        Logger_WriteToLog("                    Version.Major: " + CStr(System.Environment.OSVersion.Version.Major), "SetOSVersion")
        Logger_WriteToLog("                    Version.Minor: " + CStr(System.Environment.OSVersion.Version.Minor), "SetOSVersion")

        Dim Major As Integer
        Dim Minor As Integer

        Select Case System.Environment.OSVersion.Platform

            Case System.PlatformID.Win32S
                MACHINE_OS = WindowsOS.Win_3_1

            Case System.PlatformID.Win32Windows
                Minor = System.Environment.OSVersion.Version.Minor
                Select Case Minor
                    Case 0
                        MACHINE_OS = WindowsOS.Win95
                    Case 10
                        MACHINE_OS = WindowsOS.Win98
                    Case 90
                        MACHINE_OS = WindowsOS.WinME
                    Case Else
                        MACHINE_OS = WindowsOS.Unknown
                End Select

            Case System.PlatformID.Win32NT
                Major = System.Environment.OSVersion.Version.Major
                Select Case Major
                    Case 3
                        MACHINE_OS = WindowsOS.NT_3_51
                    Case 4
                        MACHINE_OS = WindowsOS.NT_4_0
                    Case 5
                        Minor = System.Environment.OSVersion.Version.Minor
                        Select Case Minor
                            Case 0 '' Windows 2000
                                MACHINE_OS = WindowsOS.Win2000
                            Case 1 '' Windows XP
                                MACHINE_OS = WindowsOS.WinXP
                            Case 2
                                MACHINE_OS = WindowsOS.Win2003 '' "Windows Server 2003"
                        End Select
                    Case 6
                        Minor = System.Environment.OSVersion.Version.Minor
                        If Minor = 0 Then
                            MACHINE_OS = WindowsOS.Vista_Win2008Server '' "Windows Vista/Server 2008"
                        Else
                            MACHINE_OS = WindowsOS.Vista_And_UP
                            ' Built from PROGRAM_FILE_FOLDER, so SetWoringFolders must have run
                            ' first. The literal "C:\" prefix is removed, so "C:\Program Files
                            ' (x86)\" yields LOCALAPPDATA plus "\VirtualStore\Program Files
                            ' (x86)\".
                            VIRTUAL_FOLDER = GetEnvironmentVariable("LOCALAPPDATA") + "\VirtualStore\" + Me.PROGRAM_FILE_FOLDER.Replace("C:\", "")
                            SetValidPath(VIRTUAL_FOLDER)
                            Logger_WriteToLog("VIRTUAL_FOLDER:" + VIRTUAL_FOLDER, "SetOSVersion")
                        End If
                    Case Else
                        MACHINE_OS = WindowsOS.Unknown
                End Select

            Case System.PlatformID.WinCE
                MACHINE_OS = WindowsOS.Win_CE

        End Select

        Logger_WriteToLog("WindowsOS=" + MACHINE_OS.ToString, "GetOSVersion")
    End Sub

    ''' <summary>
    ''' Deletes KeyName under KeyPath with all its values and subkeys, depth first. Each subkey is
    ''' removed by the recursive call, and the second subkey pass deletes anything still left before
    ''' the key is removed from its parent. Under HKLM the keys are read-only, so the first delete
    ''' throws and gives False. A missing KeyName throws on the Nothing subkey and also gives False.
    ''' </summary>
    Public Function Registry_DeleteKey(ByVal RootKey As RegistryRootKeys, ByVal KeyPath As String, ByVal KeyName As String) As Boolean
        Logger_WriteToLog("RootKey=" + RootKey.ToString + " KeyPath=" + KeyPath + " KeyName=" + KeyName, "Registry_DeleteKey")

        Dim RegKey As Microsoft.Win32.RegistryKey = Registry_OpenKey(RootKey, KeyPath)
        If RegKey IsNot Nothing Then
            Try
                Dim RegSubKey As Microsoft.Win32.RegistryKey = Registry_OpenKey(RootKey, KeyPath + "\" + KeyName)

                ' Delete all values under requested key
                Dim valuearr() As String = RegSubKey.GetValueNames()
                For Each valuename As String In valuearr
                    RegSubKey.DeleteValue(valuename)
                Next

                ' Delete all subkeys and all their values
                Dim subkeyarr() As String = RegSubKey.GetSubKeyNames()
                For Each subkeyname As String In subkeyarr
                    Registry_DeleteKey(RootKey, KeyPath + "\" + KeyName, subkeyname)
                Next

                ' Delete all subkeys
                Dim arr() As String = RegSubKey.GetSubKeyNames()
                For Each subkeyname As String In arr
                    RegSubKey.DeleteSubKey(subkeyname)
                Next

                ' Remove the requested key itself
                RegSubKey.Close()
                RegKey.DeleteSubKey(KeyName)
                RegKey.Close()

                Return True
            Catch ex As Exception
                Logger_WriteErrorToLog("RootKey=" + RootKey.ToString + " KeyPath=" + KeyPath + " KeyName=" + KeyName + vbCrLf + ex.ToString, "Registry_DeleteKey")
                RegKey.Close()
                Return False
            End Try
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Deletes ValueName only when it is present. A missing value is not an error and still returns
    ''' True.
    ''' </summary>
    Public Function Registry_DeleteKeyValue(ByVal RootKey As RegistryRootKeys, ByVal KeyFullName As String, ByVal ValueName As String) As Boolean
        Logger_WriteToLog("RootKey=" + RootKey.ToString + " KeyFullName=" + KeyFullName + " KeyName=" + ValueName, "Registry_DeleteKeyValue")

        Dim RegKey As Microsoft.Win32.RegistryKey = Registry_OpenKey(RootKey, KeyFullName)
        If RegKey IsNot Nothing Then
            Try
                If (Array.IndexOf(RegKey.GetValueNames, ValueName) < 0) = False Then
                    RegKey.DeleteValue(ValueName)
                End If
                RegKey.Close()
                Return True
            Catch ex As Exception
                Logger_WriteErrorToLog("RootKey=" + RootKey.ToString + " KeyFullName=" + KeyFullName + " ValueName=" + ValueName + vbCrLf + ex.ToString, "Registry_DeleteKeyValue")
                RegKey.Close()
                Return False
            End Try
        Else
            Return False
        End If
    End Function
#End Region

#Region "Log files functions"

    ''' <summary>
    ''' Appends one line, "[Date: time],[Function: name],[text]", to InstallLog.txt in LOGS_FOLDER,
    ''' leaving out the function part when func_nm is empty. The file is opened and closed on every
    ''' call. A failure shows a message box, which holds the run until dismissed.
    ''' </summary>
    Public Sub Logger_WriteToLog(ByVal LogString As String, Optional ByVal func_nm As String = "")
        Try
            Dim fp As System.IO.StreamWriter
            Dim LogLine As String

            fp = System.IO.File.AppendText(Me.LOGS_FOLDER + "InstallLog.txt")
            LogLine = "[Date: " & My.Computer.Clock.LocalTime & "]"
            If (func_nm <> "") Then
                LogLine = LogLine & ",[Function: " & func_nm & "]"
            End If
            LogLine = LogLine & ",[" & LogString & "]"
            fp.WriteLine(LogLine)
            fp.Flush()
            fp.Close()
        Catch ex As Exception
            MessageBox.Show("Failed to access temp folder" + vbCrLf + ex.ToString, Me.PRODUCT_NAME + " " + Me.VERSION)
        End Try
    End Sub

    ''' <summary>
    ''' Errors go to CyroTixInstallLog.txt, separate from InstallLog.txt. There is no Try here,
    ''' so a failed write throws into the caller, which is often already inside a Catch.
    ''' </summary>
    Public Sub Logger_WriteErrorToLog(ByVal LogString As String, Optional ByVal func_nm As String = "")
        Dim fp As System.IO.StreamWriter
        Dim LogLine As String

        fp = System.IO.File.AppendText(Me.LOGS_FOLDER + "CyroTixInstallLog.txt")
        LogLine = "[ERROR],[Date: " & My.Computer.Clock.LocalTime
        If (func_nm <> "") Then
            LogLine = LogLine & ",[Function: " & func_nm & "]"
        End If
        LogLine = LogLine & ",[" & LogString & "]"
        fp.WriteLine(LogLine)
        fp.Flush()
        fp.Close()

    End Sub

#End Region

End Class
