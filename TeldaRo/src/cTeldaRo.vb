''' <summary>
''' The program's log: writes lines to a file in the logs folder, moves the file to the archive
''' folder once it reaches the size limit, and shows the lines in frmLogger.
''' </summary>
Public Class cTeldaRo
    Private m_strName As String
    Private m_strFolder As String
    Private m_strArchiveFolder As String
    Private m_strVersion As String
    Private m_lngMaxSize As Long
    Private m_frmLogger As frmLogger
    Private ReadOnly m_objLock As New Object

    ''' <summary>Info lines are written only while this is True (or when asked to write anyway).</summary>
    Public Property ActivateLogger As Boolean = False

    Public Sub New(ByVal name As String, ByVal folder As String, ByVal archiveFolder As String, ByVal version As String, ByVal maxSize As Long)
        m_strName = name
        m_strFolder = folder
        m_strArchiveFolder = archiveFolder
        m_strVersion = version
        m_lngMaxSize = maxSize
    End Sub

    Private ReadOnly Property LogFileName As String
        Get
            Return FilePath(m_strName)
        End Get
    End Property

    Public Sub WriteErrorToFile(ByVal msg As String, Optional ByVal debugModule As String = "", Optional ByVal writeToDebugModuleOnly As Boolean = False)
        Write("[ERROR MSG:]," & msg, debugModule, writeToDebugModuleOnly)
    End Sub

    Public Sub WriteLoggerFile(ByVal msg As String, Optional ByVal writeAnyway As Boolean = False, Optional ByVal debugModule As String = "", Optional ByVal writeToDebugModuleOnly As Boolean = False)
        If Not (ActivateLogger Or writeAnyway) Then Exit Sub
        Write(msg, debugModule, writeToDebugModuleOnly)
    End Sub

    ''' <summary>Archives the current log file and clears the window, so the log starts anew.</summary>
    Public Sub ResetLogger()
        SyncLock m_objLock
            MoveToArchive(LogFileName)
        End SyncLock
        If m_frmLogger IsNot Nothing AndAlso Not m_frmLogger.IsDisposed Then
            If m_frmLogger.InvokeRequired Then
                m_frmLogger.BeginInvoke(New MethodInvoker(AddressOf m_frmLogger.txtLogger.Clear))
            Else
                m_frmLogger.txtLogger.Clear()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Opens the log window with the last lines of the log file (as many as the window keeps), handed
    ''' to it at once; new lines follow while it is open.
    ''' </summary>
    Public Sub ShowLoggerWindow()
        If m_frmLogger Is Nothing OrElse m_frmLogger.IsDisposed Then m_frmLogger = New frmLogger
        If Not m_frmLogger.Visible Then
            Dim lines() As String = {}
            SyncLock m_objLock
                If IO.File.Exists(LogFileName) Then lines = IO.File.ReadAllLines(LogFileName, System.Text.Encoding.Default)
            End SyncLock
            Dim first As Integer = Math.Max(0, lines.Length - 1000)
            m_frmLogger.Show()
            m_frmLogger.txtLogger.Text = String.Join(vbNewLine, lines, first, lines.Length - first) & If(lines.Length > 0, vbNewLine, "")
            m_frmLogger.txtLogger.SelectionStart = m_frmLogger.txtLogger.Text.Length
            m_frmLogger.txtLogger.ScrollToCaret()
        End If
        m_frmLogger.BringToFront()
    End Sub

    Private Function FilePath(ByVal fileName As String) As String
        Return IO.Path.Combine(m_strFolder, fileName)
    End Function

    Private Sub Write(ByVal msg As String, ByVal debugModule As String, ByVal debugModuleOnly As Boolean)
        SyncLock m_objLock
            If Not IO.Directory.Exists(m_strFolder) Then IO.Directory.CreateDirectory(m_strFolder)
            If debugModule <> "" Then AppendLine(FilePath(debugModule & ".Log"), msg)
            If debugModule <> "" And debugModuleOnly Then Exit Sub
            AppendLine(LogFileName, msg)
        End SyncLock
        ' Another thread hands the line to the window without waiting, so logging never blocks
        ' on the window's thread. A closed (hidden) window takes no lines.
        If m_frmLogger IsNot Nothing AndAlso Not m_frmLogger.IsDisposed AndAlso m_frmLogger.IsHandleCreated AndAlso m_frmLogger.Visible Then
            If m_frmLogger.InvokeRequired Then
                m_frmLogger.BeginInvoke(New frmLogger.ChangeControlTextDelegate(AddressOf m_frmLogger.ChangeControlText), msg & vbNewLine)
            Else
                m_frmLogger.ChangeControlText(msg & vbNewLine)
            End If
        End If
    End Sub

    ''' <summary>A file that has reached the size limit goes to the archive; a new file starts with the version.</summary>
    Private Sub AppendLine(ByVal path As String, ByVal msg As String)
        If IO.File.Exists(path) AndAlso New IO.FileInfo(path).Length >= m_lngMaxSize Then MoveToArchive(path)
        If Not IO.File.Exists(path) Then
            IO.File.AppendAllText(path, "[" & m_strName & " " & m_strVersion & "] " & Now.ToString & vbCrLf, System.Text.Encoding.Default)
        End If
        IO.File.AppendAllText(path, msg & vbCrLf, System.Text.Encoding.Default)
    End Sub

    Private Sub MoveToArchive(ByVal path As String)
        If Not IO.File.Exists(path) Then Exit Sub
        If Not IO.Directory.Exists(m_strArchiveFolder) Then IO.Directory.CreateDirectory(m_strArchiveFolder)
        Dim baseName As String = IO.Path.GetFileNameWithoutExtension(path)
        Dim target As String = IO.Path.Combine(m_strArchiveFolder, baseName & "_" & Now.ToString("yyyyMMdd_HHmmss") & IO.Path.GetExtension(path))
        Dim n As Integer = 1
        While IO.File.Exists(target)
            n += 1
            target = IO.Path.Combine(m_strArchiveFolder, baseName & "_" & Now.ToString("yyyyMMdd_HHmmss") & "_" & n & IO.Path.GetExtension(path))
        End While
        IO.File.Move(path, target)
    End Sub
End Class
