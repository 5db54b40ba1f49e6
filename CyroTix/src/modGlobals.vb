''' <summary>
''' The program's shared objects: settings, language, the connected site and its houses, the main
''' window and the table on show. InitGlobals sets them up at start.
''' </summary>
Public Module modGlobals

    Public config_set As ConfigurationSet
    Public Language As LanguageCollection
    Public Language_Alarm As LanguageCollection
    Public mySite As New clsSite
    Public g_frmMainForm As frmMain
    ''' <summary>
    ''' The controller table on show, and the table whose values btnSet sends.
    ''' </summary>
    Public TableObj As Object
    Public SetTableObj As Object
    Public EventManagerObj As clsEventsManager
    Public ApplicationTimersClassObj As New clsApplicationTimers
    ''' <summary>
    ''' The relay test table of the Platinum family (PlatinumPro.RelaysTest), made on first use.
    ''' </summary>
    Public g_objRelaysTest As Object
    Public g_objSensorsDBManager As SensorsDBManager.clsSensorsDBManager

    Public Const LANGUAGE_FILE As String = "Common.csv"
    Public Const ALARM_LANGUAGE_FILE As String = "Alarm.csv"
    Public Const MAIN_SCREEN_PARAMETERS_FILE As String = "MainScreenParameters.csv"

    ''' <summary>
    ''' Logger, databases, settings and language, in the order the later ones use the earlier.
    ''' </summary>
    Public Sub InitGlobals()
        Utilities.InitLogger()
        Utilities.StartStopLogger(True)
        Utilities.CreateMissingDatabases(modConsts.DBFolder)
        CopyMissingShippedFiles("LanguageFiles", modConsts.LanguageFolder)
        CopyMissingShippedFiles("Skins", modConsts.SkinFolder)
        config_set = ConfigurationSet.Load()
        Language = Utilities.Load_International_Msg(config_set.global_set.languageIndex, modConsts.LanguageFolder & LANGUAGE_FILE, Nothing)
        Language_Alarm = Utilities.Load_International_Msg(config_set.global_set.languageIndex, modConsts.LanguageFolder & ALARM_LANGUAGE_FILE, Nothing)
        EventManagerObj = New clsEventsManager
        AddHandler EventManagerObj.CountdownTimerExpire, AddressOf mySite.CountdownTimerExpire
        g_objSensorsDBManager = New SensorsDBManager.clsSensorsDBManager(config_set.SensorsDBSet)
    End Sub

    ''' <summary>
    ''' The language files and skin icons ship beside the program; the user's folder gets those it
    ''' lacks or holds older.
    ''' </summary>
    Private Sub CopyMissingShippedFiles(ByVal strFolder As String, ByVal strTargetFolder As String)
        Dim strShipped As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, strFolder)
        If Not IO.Directory.Exists(strShipped) Then Exit Sub
        For Each strFile As String In IO.Directory.GetFiles(strShipped, "*", IO.SearchOption.AllDirectories)
            Dim strTarget As String = IO.Path.Combine(strTargetFolder, strFile.Substring(strShipped.Length + 1))
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(strTarget))
            If Not IO.File.Exists(strTarget) OrElse IO.File.GetLastWriteTimeUtc(strTarget) < IO.File.GetLastWriteTimeUtc(strFile) Then
                IO.File.Copy(strFile, strTarget, True)
            End If
        Next
    End Sub

End Module
