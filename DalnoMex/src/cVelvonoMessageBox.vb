' Shows a message box that can close itself after a given number of seconds. Show stores the
' title, countdown and button set, starts a one-second System.Timers.Timer, and then blocks in
' MessageBox.Show. The Elapsed handler finds the dialog by its exact title, counts message_time
' down once per tick and, at zero, posts window messages that dismiss it. message_title,
' message_time and message_buttons are the state the two methods share.
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D

Public Class cVelvonoMessageBox

    '<-- Declare constants:
    Private Const WM_CLOSE = &H10
    Private Const WM_SETFOCUS = &H7
    Private Const WM_ACTIVATE = &H6
    Private Const WM_KEYDOWN = &H100

    '<-- Declare Windows API Functions:
    Private Declare Function FindWindow Lib "user32" _
    Alias "FindWindowA" (ByVal lpClassName As String, _
    ByVal lpWindowName As String) As Integer

    Private Declare Function PostMessage Lib "user32" _
    Alias "PostMessageA" (ByVal hwnd As Integer, _
    ByVal wMsg As Integer, _
    ByVal wParam As Integer, _
    ByVal lParam As Integer) As Integer


    '<-- Declare member variables to contain
    '    the text and caption of the MsgBox:
    Private message_text As String
    Private message_title As String
    ''' <summary>
    ''' WithEvents ties Elapsed to msg_timer_Elapsed. With no SynchronizingObject set, ticks arrive
    ''' on a thread-pool thread rather than the UI thread.
    ''' </summary>
    Dim WithEvents msg_timer As New System.Timers.Timer
    Private message_time As Integer
    Private message_buttons As MessageBoxButtons

    ''' <summary>
    ''' The stored countdown is replaced by the message_display_time argument of each Show call.
    ''' </summary>
    Public Sub New(ByVal default_msg_time As Integer)
        message_time = default_msg_time
        msg_timer.Stop()
    End Sub

    Public Sub New()
        message_time = 5
        msg_timer.Stop()
    End Sub

    '<-- Properties to expose the MsgBox's properties
    '    to clients of this Class:
    Public Property message() As String
        Get
            Return message_text
        End Get
        Set(ByVal Value As String)
            message_text = Value
        End Set
    End Property

    Public Property title() As String
        Get
            Return message_title
        End Get
        Set(ByVal Value As String)
            message_title = Value
        End Set
    End Property

    Public Property time() As Integer
        Get
            Return message_time
        End Get
        Set(ByVal Value As Integer)
            message_time = Value
        End Set
    End Property

    '<-- Overload Method:
    Public Function Show(ByVal text As String, Optional ByVal message_display_time As Integer = -1, Optional ByVal caption As String = " Message", Optional ByVal buttons As MessageBoxButtons = MessageBoxButtons.OK, Optional ByVal icon As MessageBoxIcon = MessageBoxIcon.Error, Optional ByVal defaultButton As MessageBoxDefaultButton = MessageBoxDefaultButton.Button1, Optional ByVal options As MessageBoxOptions = MessageBoxOptions.ServiceNotification) As DialogResult

        '<-- Raise the timer if necessary:

        caption = My.Application.Info.ProductName & caption

        message_time = message_display_time
        message_text = text
        message_title = caption
        message_buttons = buttons

        ' The timer starts before MessageBox.Show because that call blocks until the dialog
        ' closes. Zero or the default -1 shows the box with no auto-close.
        If message_time > 0 Then
            msg_timer.Interval = 1000 ' 1 second
            msg_timer.Start()
        End If
        Dim result As DialogResult
        result = MessageBox.Show(text, caption, buttons, icon, defaultButton, options)
        Return result
    End Function

    Private Sub msg_timer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles msg_timer.Elapsed

        '<-- Find the popup dialog, given it's caption property.
        Dim hWnd As Integer = FindWindow(vbNullString, message_title)
        ' If no window has this title, for example because the user already closed it, the timer
        ' stops and no longer polls.
        If hWnd = 0 Then '<-- Can't find it.
            msg_timer.Stop()
        Else '<-- We've Got The PopUp
            ' Example: a display time of 3 counts down to 2, 1 and 0 on the first three ticks and
            ' dismisses on the fourth, about four seconds after Show.
            If message_time = 0 Then
                '<-- Close it as if the USER CLICKED 'cancel'
                If message_buttons = Windows.Forms.MessageBoxButtons.OK Then
                    PostMessage(hWnd, WM_CLOSE, 0, 0)
                Else
                    '<-- mimic pressing of ENTER key
                    PostMessage(hWnd, WM_SETFOCUS, 0, 0)
                    PostMessage(hWnd, WM_ACTIVATE, 0, 0)
                    PostMessage(hWnd, WM_KEYDOWN, Keys.Return, 0)
                End If
                msg_timer.Stop()
            Else
                message_time -= 1
            End If
        End If

    End Sub

End Class
