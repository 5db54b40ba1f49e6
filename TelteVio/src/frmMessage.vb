''' <summary>
''' Modal message box of the installer: Form1.DisplayErrorMessageToUser puts the error text in
''' Label1 and shows it with ShowDialog.
''' </summary>
Public Class frmMessage

End Class
