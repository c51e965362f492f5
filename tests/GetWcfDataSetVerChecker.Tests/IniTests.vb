Imports MicrocodeShared.MicrocodeStrIoClass

Public Class IniTests
    <Fact>
    Public Sub WIniCreatesWhatIsMissingAndRIniReadsItBackOrTheDefault()
        Dim sFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".ini")
        Try
            ' The file does not exist yet, so the default comes back.
            Assert.Equal("默认", GetS.RIni(sFile, "wcf", "No1", "默认"))
            GetS.WIni(sFile, "wcf", "使用固定升级服务器升级", "Y")
            GetS.WIni(sFile, "host", "EndIp", "LAN")
            ' "WCF" matches the existing [wcf] header regardless of case, so the key is added
            ' there instead of in a new section.
            GetS.WIni(sFile, "WCF", "ServerIp", "127.0.0.1")
            ' "serverip" replaces the ServerIp line, so the read below gets 127.0.0.2.
            GetS.WIni(sFile, "wcf", "serverip", "127.0.0.2")

            Assert.Equal("Y", GetS.RIni(sFile, "wcf", "使用固定升级服务器升级", "N"))
            Assert.Equal("127.0.0.2", GetS.RIni(sFile, "wcf", "ServerIp", ""))
            Assert.Equal("LAN", GetS.RIni(sFile, "host", "EndIp", ""))
            ' ServerIp exists only under [wcf], so a lookup under [host] yields the default.
            Assert.Equal("x", GetS.RIni(sFile, "host", "ServerIp", "x"))
            ' This directory cannot exist under a file. WIni must return without throwing.
            GetS.WIni(Path.Combine(sFile, "no", "such.ini"), "wcf", "en", "k")
        Finally
            File.Delete(sFile)
        End Try
    End Sub
End Class
