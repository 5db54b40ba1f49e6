''' Stand-in for the mail server that FilesUploader.clsMail sends to (the SMTP host of its
''' MailHost/MailPort settings): a small SMTP receiver on this machine that keeps and prints each
''' mail. Start: mono MailStandIn.exe [port] (default 2525); Enter stops it.
Module Program
    Sub Main(args As String())
        Dim objServer As New SmtpStandIn()
        AddHandler objServer.MessageReceived, Sub(objMessage) Console.WriteLine(objMessage.Data)
        objServer.Start(If(args.Length > 0, CInt(args(0)), 2525))
        Console.WriteLine("Mail stand-in listening on 127.0.0.1:" & objServer.Port & " (Enter stops it)")
        Console.ReadLine()
        objServer.Stop()
    End Sub
End Module
