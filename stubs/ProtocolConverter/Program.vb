' Protocol converter stand-in (stubs/ProtocolConverter): the program that serves RNMultiCommPortAdapter's request
' folders (req, resp, complete, dump under one folder), answering each request file by asking the
' controller stand-in (stubs/Controller) through the program's own protocol (Communication clsRNP) over IP.
' Start: ProtocolConverter.exe <folder> <controller port> [<controller number> ...]
' (the controller numbers on its line, listed by RNMultiCommPortAdapter's GetControllers).

Public Module Program

    Function Main(ByVal args() As String) As Integer
        If args.Length < 2 Then
            Console.WriteLine("ProtocolConverter <folder> <controller port> [<controller number> ...]")
            Return 1
        End If
        Dim objConverter As New cConverter(args(0), CInt(args(1)), args.Skip(2).Select(Function(s) CInt(s)).ToArray)
        objConverter.Start()
        Console.WriteLine("Protocol converter serving " & Path.GetFullPath(args(0)) & " for the controllers at 127.0.0.1:" & args(1))
        Thread.Sleep(Timeout.Infinite)
        Return 0
    End Function

End Module
