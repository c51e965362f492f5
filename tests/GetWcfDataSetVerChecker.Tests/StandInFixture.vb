Imports System.Net

''' <summary>
''' Starts the stand-in for the update servers once for the whole run, on a copy of stubs/data,
''' and sends this process's web requests through it as a proxy.
''' </summary>
Public Class StandInFixture
    Implements IDisposable

    Public Const Port As Integer = 18085
    Public ReadOnly DataFolder As String = Path.Combine(Path.GetTempPath(), "vcdata" & Guid.NewGuid().ToString("N"))
    Private ReadOnly oHost As VerCheckerServer.VerCheckerHost

    Public Sub New()
        Dim sRepo As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(sRepo, "stubs", "data"))
            sRepo = Path.GetDirectoryName(sRepo.TrimEnd("/"c))
        Loop
        FileIO.FileSystem.CopyDirectory(Path.Combine(sRepo, "stubs", "data"), DataFolder)
        oHost = VerCheckerServer.VerCheckerHost.Start(DataFolder, Port)
        WebRequest.DefaultWebProxy = New WebProxy("http://127.0.0.1:" & Port)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oHost.Dispose()
        Directory.Delete(DataFolder, True)
    End Sub
End Class

<CollectionDefinition("StandIn")>
Public Class StandInCollection
    Implements ICollectionFixture(Of StandInFixture)
End Class
