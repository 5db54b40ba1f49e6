' Example of FilesUploader: mails a file with clsMail to the mail server of its settings
' (MailHost/MailPort, 127.0.0.1:2525, where the mail stand-in stubs/Mail listens).
' Start: FilesUploaderExample.exe <file> <to address>
Module Program
    Function Main(ByVal args() As String) As Integer
        Dim objSet As New FilesUploader.UploadDefinitionSet With {.UploadedFilePath = args(0), .FarmName = "Example farm",
            .MailTargetAddress = New List(Of String) From {args(1)}, .MailSubject = "History", .MailBody = "History file attached"}
        Dim boolSent As Boolean = New FilesUploader.clsMail().UploadFile(objSet)
        Console.WriteLine("Mailed " & args(0) & " to " & args(1) & ": " & boolSent)
        Return If(boolSent, 0, 1)
    End Function
End Module
