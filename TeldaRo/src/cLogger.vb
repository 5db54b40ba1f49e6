''' <summary>
''' A simple action log (DBFunctions): each entry is one line in DBFunctions.Log beside the program.
''' </summary>
Public Class cLogger
    Private m_strFileName As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "DBFunctions.Log")

    Public Sub Add(ByVal level As Integer, ByVal action As String, ByVal source As String, ByVal showMessage As Boolean)
        Dim line As String = "[Date: " & Now.ToString & "],[Level: " & level & "],[Function: " & source & "], " & action
        IO.File.AppendAllText(m_strFileName, line & vbCrLf, System.Text.Encoding.Default)
        If showMessage Then MessageBox.Show(action, source)
    End Sub
End Class
