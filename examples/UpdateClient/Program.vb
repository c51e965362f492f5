' Brings an update folder in step with the update server named by an ini file.
' Usage: UpdateClient <iniFile> <updateFolder>
Imports System.IO
Imports GetWcfDataSetVerChecker

Module Program
    Sub Main(ByVal args() As String)
        Dim oClient As New AccWcfData(args(0))
        oClient.sUpdatePath = args(1)
        AddHandler oClient.UpdateState, Sub(sState, sNote, nAll, nNow) Console.WriteLine(sState & " " & sNote & " " & nAll & "/" & nNow)
        oClient.GetUPdate()
        Dim sUpdate As String = Path.Combine(args(1), "update")
        If Directory.Exists(sUpdate) Then
            For Each sFile As String In Directory.GetFiles(sUpdate, "*", SearchOption.AllDirectories)
                Console.WriteLine(sFile)
            Next
        End If
        Console.WriteLine("Server time: " & oClient.getServerDateTime().ToString("yyyy-MM-dd HH:mm:ss"))
    End Sub
End Module
