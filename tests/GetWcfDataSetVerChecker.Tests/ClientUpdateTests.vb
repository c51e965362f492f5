<Collection("StandIn")>
Public Class ClientUpdateTests
    Implements IDisposable

    Private ReadOnly oStandIn As StandInFixture
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own root, and Dispose
    ''' deletes it recursively afterwards.
    ''' </summary>
    Private ReadOnly sRoot As String = Path.Combine(Path.GetTempPath(), "vcc" & Guid.NewGuid().ToString("N"))
    Private ReadOnly sClient As String = Path.Combine(sRoot, "client")
    Private ReadOnly lStates As New List(Of String)

    Public Sub New(ByVal oFixture As StandInFixture)
        oStandIn = oFixture
        Directory.CreateDirectory(sRoot)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Directory.Delete(sRoot, True)
    End Sub

    ''' <summary>
    ''' Each call overwrites client.ini, so a second client in the same test sees only its own
    ''' settings. The client's update folder is always sClient.
    ''' </summary>
    Private Function NewClient(ByVal ParamArray sSettings() As String) As AccWcfData
        Dim sIni As String = Path.Combine(sRoot, "client.ini")
        ' The extra settings are appended after ServerIp, so they all land in the [wcf] section.
        File.WriteAllLines(sIni, {"[wcf]", "ServerIp=127.0.0.1"}.Concat(sSettings))
        Dim oClient As New AccWcfData(sIni) With {.sUpdatePath = sClient}
        AddHandler oClient.UpdateState, Sub(sState, sNote, nAll, nNow) lStates.Add(sState & " " & sNote)
        Return oClient
    End Function

    Private Function Files(ByVal sFolder As String) As String()
        If Not Directory.Exists(sFolder) Then Return {}
        ' Length + 1 also strips the separator. For example, folder "<root>/update" and file
        ' "<root>/update/APP/a.upd" give "APP/a.upd". A missing folder gives an empty array rather
        ' than an exception.
        Return Directory.GetFiles(sFolder, "*", SearchOption.AllDirectories).Select(Function(s) s.Substring(sFolder.Length + 1)).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray()
    End Function

    ''' <summary>
    ''' Creates only the parent directories. The caller writes the file, or only reads a path that
    ''' already exists.
    ''' </summary>
    Private Function ServerFile(ByVal ParamArray sParts() As String) As String
        Dim sFile As String = Path.Combine({oStandIn.DataFolder}.Concat(sParts).ToArray())
        Directory.CreateDirectory(Path.GetDirectoryName(sFile))
        Return sFile
    End Function

    <Fact>
    Public Sub WebUpdateDownloadsFromTheMarketsServerAndRemovesSupersededFiles()
        ' Seeds an old package in both update and Can, so the assertions below also show that a
        ' superseded file is removed from each.
        For Each sFolder As String In {"update", "Can"}
            Directory.CreateDirectory(Path.Combine(sClient, sFolder, "APP"))
            File.WriteAllText(Path.Combine(sClient, sFolder, "APP", "App_20261101.upd"), "old")
        Next
        Dim oClient As AccWcfData = NewClient("P_MarketId=1001", "GetServerFromInternet=Y")

        oClient.GetUPdate()

        Dim sExpected() As String = {"APP/App_20261201.upd", "APP/Help_20261120.upd", "DB/Db_20261201.upd"}
        Assert.Equal(sExpected, Files(Path.Combine(sClient, "update")))
        Assert.Equal(sExpected, Files(Path.Combine(sClient, "Can")))
        ' The downloaded package must match the market 1001 copy in the server's Microcode folder
        ' byte for byte as text.
        Assert.Equal(File.ReadAllText(ServerFile("Microcode", "1001", "APP", "App_20261201.upd")), File.ReadAllText(Path.Combine(sClient, "update", "APP", "App_20261201.upd")))
        oClient.GetUPdate()
        ' A second run finds nothing new. The last recorded entry must be state "NO" followed by
        ' its note.
        Assert.Equal("NO 没有发现新版本", lStates.Last())
    End Sub

    <Fact>
    Public Sub LanUpdateOverWcfAsksTheFolderThatTheGatewayNames()
        ' Gateway LAN is expected to bring the older pair of packages, and Gateway End the
        ' market's three newer ones. The second client reuses the same sClient folder.
        NewClient("P_MarketId=1001", "GetServerFromInternet=N", "Gateway=LAN").GetUPdate()
        Assert.Equal({"APP/App_20261101.upd", "DB/Db_20261101.upd"}, Files(Path.Combine(sClient, "update")))

        Dim oClient As AccWcfData = NewClient("P_MarketId=1001", "GetServerFromInternet=N", "Gateway=End")
        oClient.GetUPdate()
        Assert.Equal({"APP/App_20261201.upd", "APP/Help_20261120.upd", "DB/Db_20261201.upd"}, Files(Path.Combine(sClient, "Can")))
        oClient.GetUPdate()
        ' The leading space shows that the expected state is empty and only the note is set.
        Assert.Equal(" 内网没有发现需要升级的升序!", lStates.Last())
    End Sub

    <Fact>
    Public Sub UpdateFromAGivenServerBringsAPackageOfSeveralChunksWhole()
        ' A Visual Basic bound is the upper index, so the array holds 2 * 204801 + 5 = 409607
        ' bytes.
        Dim bPackage(2 * 204801 + 4) As Byte
        ' Seed 7 makes the content repeatable. Random bytes expose chunks that are dropped,
        ' repeated or reordered.
        Call New Random(7).NextBytes(bPackage)
        File.WriteAllBytes(ServerFile("Microcode", "big", "APP", "Big_1.upd"), bPackage)

        NewClient("P_MarketId=big").getUpdateV2("127.0.0.1:" & StandInFixture.Port)

        Assert.Equal(bPackage, File.ReadAllBytes(Path.Combine(sClient, "update", "APP", "Big_1.upd")))
        Assert.Equal(bPackage, File.ReadAllBytes(Path.Combine(sClient, "Can", "APP", "Big_1.upd")))
    End Sub

    <Fact>
    Public Sub SingleModeCheckAnswersNewNoOkOrALoginError()
        ' The mode name is unique because sLocal lies under the application's base folder, which
        ' outlives the temp root. The Finally block deletes it.
        Dim sMode As String = "S" & Guid.NewGuid().ToString("N")
        Dim sLocal As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "update", sMode)
        File.WriteAllText(ServerFile("Microcode", "single", sMode, "One_1.upd"), "one")
        Dim oClient As AccWcfData = NewClient("P_MarketId=single")
        oClient.ExeMode = sMode
        Dim sUrl As String = "127.0.0.1:" & StandInFixture.Port
        Dim sReturn As String = ""
        Try
            Dim dNew As DataTable = oClient.GetUPdate_Single(sUrl, sRoot, sReturn)
            Assert.Equal("NEW", sReturn)
            oClient.DownloadUpdateFromWeb(dNew, sRoot)
            Assert.Equal({sMode & "/One_1.upd"}, Files(Path.Combine(sRoot, "update")))

            ' Copying the download into sLocal makes the local files match the server, so the
            ' expected answer is NO with no table.
            FileIO.FileSystem.CopyDirectory(Path.Combine(sRoot, "update", sMode), sLocal)
            Assert.Null(oClient.GetUPdate_Single(sUrl, sRoot, sReturn))
            Assert.Equal("NO", sReturn)

            ' A local file that the server lacks must give OK, still with no table.
            File.WriteAllText(Path.Combine(sLocal, "Old_0.upd"), "old")
            Assert.Null(oClient.GetUPdate_Single(sUrl, sRoot, sReturn))
            Assert.Equal("OK", sReturn)

            ' Port 1 has no listener, so the login-error text is expected in sReturn.
            Assert.Null(oClient.GetUPdate_Single("127.0.0.1:1", sRoot, sReturn))
            Assert.Equal("登陆升级服务器发生错误!!", sReturn)
        Finally
            If Directory.Exists(sLocal) Then Directory.Delete(sLocal, True)
        End Try
    End Sub

    <Fact>
    Public Sub RowsWhoseFilesLeaveTheUpdateFolderAreRefused()
        Dim sOutside As String = Path.Combine(sRoot, "keep.txt")
        File.WriteAllText(sOutside, "keep")
        Dim dRows As DataTable = ServerVerCheckTests.VerTable()
        ' The values fill the table's columns in order. One DEL row names the outside file, and
        ' one row asks for a new file outside the folder.
        dRows.Rows.Add("APP", "..\..\..\keep.txt", "", "DEL")
        dRows.Rows.Add("APP", "", "..\..\..\x.upd", "")

        NewClient("P_MarketId=1001").DownloadUpdateFromWeb(dRows)

        Assert.True(File.Exists(sOutside))
        ' GetFiles without SearchOption looks only at sRoot itself. client.ini, written by
        ' NewClient, is filtered out.
        Assert.Equal({"keep.txt"}, Directory.GetFiles(sRoot, "*.*").Select(Function(s) Path.GetFileName(s)).Where(Function(s) s <> "client.ini").ToArray())
    End Sub
End Class
