''' <summary>
''' Shows log messages in a text box that keeps about the newest 1000 lines, taking them from any
''' thread through ChangeControlText, which marshals itself onto the form's thread. While Freeze is
''' on, incoming messages are dropped, not queued. Ctrl+F hands the log box to a search form, made
''' anew if the old one was disposed, and Close hides this form and closes that search form. Layout
''' is recomputed on each resize and when the form is first shown.
''' </summary>
Friend Class frmLogger
    Public Delegate Sub ChangeControlTextDelegate(ByVal text As String)
    Private freeze As Boolean = False
    Private frmSearch As New frmSearch

    Public Sub ChangeControlText(ByVal text As String)

        If txtLogger.InvokeRequired Then
            ' Re-enters this same method on the form's thread, where InvokeRequired is false.
            Dim d As New ChangeControlTextDelegate(AddressOf ChangeControlText)
            Me.Invoke(d, New Object() {text})
        Else
            If Not Me.freeze Then
                ' The text is appended and the oldest lines past 1000 removed in place (a message may
                ' bring several lines): setting Text anew makes the box re-read all of it, which takes
                ' seconds per line under Mono.
                txtLogger.AppendText(text)
                Dim strText As String = txtLogger.Text
                Dim i As Integer = 0
                ' Runs once per piece beyond 1001, each pass moving i just past the next line
                ' break; with 1003 pieces it runs for n = 1002 and 1003, so i ends after the
                ' second break and the first two lines are cut.
                For n As Integer = 1002 To strText.Split(vbNewLine).Length
                    i = strText.IndexOf(vbNewLine, i + 1) + vbNewLine.Length
                Next
                If i > 0 Then
                    ' Mono ignores a selection from 0 again after a removal until another is made.
                    txtLogger.Select(txtLogger.TextLength, 0)
                    txtLogger.Select(0, i)
                    txtLogger.SelectedText = ""
                End If
                ' Puts the caret at the end so ScrollToCaret brings the newest text into view.
                txtLogger.SelectionStart = txtLogger.Text.Length
                txtLogger.ScrollToCaret()
            End If
        End If
    End Sub

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.frmSearch.Close()
        Me.Hide()
    End Sub

    Private Sub frmLogger_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.Control And e.KeyCode = Keys.F Then
            If Me.frmSearch.IsDisposed Then Me.frmSearch = New frmSearch
            frmSearch.SetText(txtLogger)
            Me.frmSearch.Show()
        End If
    End Sub

    Private Sub frmLogger_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = My.Application.Info.ProductName & " Log"
    End Sub

    Private Sub btnFreeze_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFreeze.Click
        Me.freeze = Not Me.freeze
        If Me.freeze Then Me.btnFreeze.Text = "Continue" Else Me.btnFreeze.Text = "Freeze"
    End Sub

    Private Sub frmLogger_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize, Me.Shown
        Me.txtLogger.Size = New Size(Me.Size.Width - 20, Me.Size.Height - 80)
        Me.txtLogger.Location = New Point(5, 5)
        ' Both buttons sit 5 px below the log box, centred as a pair with 10 px between them.
        Me.btnFreeze.Location = New Point(Me.Width / 2 - 5 - Me.btnFreeze.Width, Me.txtLogger.Location.Y + Me.txtLogger.Height + 5)
        Me.btnClose.Location = New Point(Me.Width / 2 + 5, Me.btnFreeze.Location.Y)
    End Sub
End Class
