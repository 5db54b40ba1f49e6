''' <summary>
''' Stand-in for the sensors database web service. Usage: SensorsDBService.exe [address] [store folder]
''' (default http://127.0.0.1:8733/SensorsDB/); runs until Enter or end of input.
''' </summary>
Module Program
    Sub Main(ByVal args As String())
        Dim strAddress As String = If(args.Length > 0, args(0), "http://127.0.0.1:8733/SensorsDB/")
        Dim strFolder As String = If(args.Length > 1, args(1), "SensorsDBReceived")
        Using objHost As ServiceHost = ServerDAL.Host(New ServerDAL(strFolder), strAddress)
            Console.WriteLine("Sensors database stand-in at " & strAddress & ", storing into " & strFolder)
            Dim strLine As String = Console.ReadLine()
            While strLine Is Nothing
                Threading.Thread.Sleep(Threading.Timeout.Infinite)
            End While
        End Using
    End Sub
End Module
