''' <summary>
''' Searches the text box handed over by SetText, one hit per Find click, placing the caret on it
''' (selecting it if chkHighlight is checked) and scrolling it into view.
''' </summary>
Public Class frmSearch

    Private InputTxt As TextBox
    ''' <summary>
    ''' One past the last hit, so overlapping hits are found too: "aa" in "aaa" matches at 0, then
    ''' 1.
    ''' </summary>
    Private lastPosition As Integer
   
    Public Sub SetText(ByRef text As TextBox)
        InputTxt = text
    End Sub

  
    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click
        Dim Position As Integer
        Position = InputTxt.Text.IndexOf(txtSearched.Text, lastPosition)
        ' When case does not matter, the case-sensitive result is replaced by a search over
        ' lowercased copies.
        If Not chkCase.Checked Then
            Position = InputTxt.Text.ToLower.IndexOf(txtSearched.Text.ToLower(), lastPosition)
        End If
        ' Wraps to the start once; a failed search that already began at 0 is not repeated.
        If Position = -1 And lastPosition > 0 Then
            lastPosition = 0
            Position = InputTxt.Text.IndexOf(txtSearched.Text, lastPosition)
            If Not chkCase.Checked Then
                Position = InputTxt.Text.ToLower.IndexOf(txtSearched.Text.ToLower, lastPosition)
            End If
        End If
        If Position >= 0 Then
            lastPosition = Position + 1
            InputTxt.Focus()
            InputTxt.SelectionStart = Position
            InputTxt.ScrollToCaret()
            If chkHighlight.Checked Then InputTxt.SelectionLength = txtSearched.Text.Length
        End If
    End Sub

    Private Sub txtSearched_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSearched.TextChanged
        Me.btnFind.Enabled = False
        ' Find needs two or more characters.
        If Me.txtSearched.Text.Length > 1 Then Me.btnFind.Enabled = True
    End Sub

    
End Class
