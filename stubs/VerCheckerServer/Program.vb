' Stand-in for the update servers: starts VerCheckerHost on a data folder and an HTTP port.
Module Program
    Sub Main(ByVal args() As String)
        Dim sData As String = If(args.Length > 0, args(0), "stubs/data")
        Dim nPort As Integer = If(args.Length > 1, CInt(args(1)), 8085)
        Using oServer As VerCheckerHost = VerCheckerHost.Start(sData, nPort)
            Console.WriteLine("http://*:" & nPort & "/getipserver.aspx")
            Console.WriteLine("http://*:" & nPort & "/WebServicesVerChecker.asmx, RemoteAccess.asmx")
            Console.WriteLine(VerCheckerHost.WcfAddress)
            Threading.Thread.Sleep(Threading.Timeout.Infinite)
        End Using
    End Sub
End Module
