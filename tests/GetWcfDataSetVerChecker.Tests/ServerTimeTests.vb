Imports MicrocodeShared.MicrocodeStrIoClass

''' <summary>
''' Shares the "StandIn" collection and its fixture with ClientUpdateTests, so xUnit runs the two
''' classes one after the other.
''' </summary>
<Collection("StandIn")>
Public Class ServerTimeTests
    Implements IDisposable

    ''' <summary>
    ''' Unique per test instance. File.Delete does not throw when the file is already gone.
    ''' </summary>
    Private ReadOnly sIni As String = Path.Combine(Path.GetTempPath(), "vct" & Guid.NewGuid().ToString("N") & ".ini")
    Private ReadOnly lStates As New List(Of String)

    Public Sub Dispose() Implements IDisposable.Dispose
        File.Delete(sIni)
    End Sub

    Private Function NewClient(ByVal ParamArray sSettings() As String) As AccWcfData
        File.WriteAllLines(sIni, {"[wcf]"}.Concat(sSettings).Concat({"ServerIp=127.0.0.1", "RemoteServerVerChecker="}))
        Dim oClient As New AccWcfData(sIni)
        ' Only the note part of each UpdateState event is kept.
        AddHandler oClient.UpdateState, Sub(sState, sNote, nAll, nNow) lStates.Add(sNote)
        Return oClient
    End Function

    <Fact>
    Public Sub ServerTimeFromTheLanServerSavesTheEndpointThatWorked()
        Dim oClient As AccWcfData = NewClient("P_MarketId=1001", "GetServerFromInternet=N")
        Dim bRaised As Boolean = False
        AddHandler oClient.JlDate, Sub(dDate) bRaised = True

        ' Besides a time within the last minute, the call must raise JlDate and save the WCF
        ' address that answered into the ini.
        Assert.InRange(oClient.getServerDateTime(), Date.Now.AddMinutes(-1), Date.Now)
        Assert.True(bRaised)
        Assert.Equal(VerCheckerServer.VerCheckerHost.WcfAddress, GetS.RIni(sIni, "wcf", "RemoteServerVerChecker", ""))
    End Sub

    <Fact>
    Public Sub AnUnreachableLanServerTakesTheFailureBranches()
        Dim oDown As AccWcfData = NewClient("P_MarketId=1001", "GetServerFromInternet=N", "ServerIp=127.0.0.2")
        oDown.GetUPdate()
        Assert.Contains("内网服务器登陆不成功!!...", lStates)
        ' As a Date, Nothing is the type's default value, so this expects the default date when
        ' the server cannot be reached.
        Assert.Equal(Nothing, oDown.getServerDateTime())

        ' A saved endpoint that does not answer is expected to be replaced by the one found next.
        Dim oStale As AccWcfData = NewClient("P_MarketId=1001", "GetServerFromInternet=Y", "RemoteServerVerChecker=net.tcp://127.0.0.2:42222/WcfVerCherker")
        Assert.InRange(oStale.getServerDateTime(), Date.Now.AddMinutes(-1), Date.Now)
        Assert.Equal(VerCheckerServer.VerCheckerHost.WcfAddress, GetS.RIni(sIni, "wcf", "RemoteServerVerChecker", ""))
    End Sub

    <Fact>
    Public Sub ServerTimeThroughTheResolversOnlyForAKnownMarket()
        Assert.InRange(NewClient("P_MarketId=1001", "GetServerFromInternet=Y").getServerDateTime(), Date.Now.AddMinutes(-1), Date.Now)
        Assert.Equal(VerCheckerServer.VerCheckerHost.WcfAddress, GetS.RIni(sIni, "wcf", "RemoteServerVerChecker", ""))

        Assert.Equal(Nothing, NewClient("P_MarketId=nosuch", "GetServerFromInternet=Y").getServerDateTime())
        ' The default "x" would show if the key were missing, so "" proves the key is present and
        ' was cleared.
        Assert.Equal("", GetS.RIni(sIni, "wcf", "RemoteServerVerChecker", "x"))
        ' The log lies under the application base in Log/<yyyyMMdd>/<yyyyMMdd>_VerChecker.Log,
        ' using today's date.
        Dim sLog As String = AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "Log/" & Format(Date.Now, "yyyyMMdd") & "/" & Format(Date.Now, "yyyyMMdd") & "_VerChecker.Log"
        Assert.Contains("企业无注册信息:->【nosuch解析服务器:【美西雅图】", File.ReadAllText(sLog))
    End Sub

    <Fact>
    Public Sub GetUrlDataReturnsTheBodyOrEmptyAndTheError()
        Dim oClient As AccWcfData = NewClient()
        ' On success the body comes back as is and no state event is raised.
        Assert.Equal("http://127.0.0.1:" & StandInFixture.Port & "/WebServicesVerChecker.asmx", oClient.GetUrlData("http://www.update.example/getipserver.aspx", "Command=Get_UpdateServer&marketid=1001"))
        Assert.Empty(lStates)

        ' On a 404 the result is empty, and exactly one state note carries the error.
        Assert.Equal("", oClient.GetUrlData("http://www.update.example/none.aspx", "x=1"))
        Assert.Contains("404", lStates.Single())
    End Sub

    <Fact>
    Public Sub GetIP4FindsTheFirstAddress()
        ' The first dotted IPv4 in the text is expected. Text with only a host name gives an empty
        ' string.
        Assert.Equal("198.51.100.7", AccWcfData.GetIP4("net.tcp://198.51.100.7:42222/a 127.0.0.1"))
        Assert.Equal("", AccWcfData.GetIP4("www.update.example:8085"))
    End Sub
End Class
