Imports System.Data.SqlClient
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.ServiceModel.Description
Imports System.IO
Imports MicrocodeShared.MicrocodeStrIoClass
Imports VerTools.VerTools
Imports ZipDbClass.DSClass

''' <summary>
''' Serves both ends of a version check. The VerCheck functions answer a zipped version table. The
''' GetUPdate family sends the local table to a web service (through RIp) or to a net.tcp WCF
''' service (through myCodsClient), then downloads each listed file in chunks into the update and
''' Can folders under sUpdatePath. Settings come from the setup file in the constructor. Progress
''' and errors go out through UpdateState and a daily log file.
''' </summary>
Public Class AccWcfData
    Implements IDisposable
    ''' <summary>
    ''' Progress channel for the caller. sState is a short tag such as "NEW", "NO", "DOWNLOAD",
    ''' "OVER" or "ERROR"; the casing varies ("Error") and some messages use an empty tag. nAll and
    ''' nNow are -1 except for "DOWNLOAD", where they carry the server-reported file length and the
    ''' bytes written so far.
    ''' </summary>
    Public Event UpdateState(ByVal sState As String, ByVal sNote As String, ByVal nAll As Long, ByVal nNow As Long)
    ''' <summary>
    ''' Comma-separated text that GetUPdate_Single splits and sends as the last VerCheck argument.
    ''' The default empty string still splits into a one-element array holding an empty string.
    ''' </summary>
    Public p_Info As String = ""
    Private _p_Info As String
    ''' <summary>
    ''' Replaced by each web login (StartLoginWeb, StartLoginWebV2). Every later web call in the
    ''' same run, including chunk downloads, goes through RIp.RAcess at the URL set there.
    ''' </summary>
    Private RIp As RA
    Public Function VerCheckFromDream2(ByVal sKey As String, ByVal sNo1 As String, ByVal sMarkid_Id As String, ByVal Bytes() As Byte, ByVal sOther() As String) As Byte()
        Try
            WriteFile("VerCheckFromDream2:解压升级表")
            Dim bytecompress() As Byte
            Dim dStemp As DataTable = UnZipDataTable(Bytes)

            WriteFile("VerCheckFromDream2:进行版本比较" & sUpdatePath & "\update " & sNo1 & " " & sKey)
            CheckUpdate(dStemp, sUpdatePath & "\update", sNo1, sKey)
            If dStemp.Rows.Count > 0 Then
                bytecompress = ZipDataTable(dStemp)
            Else
                bytecompress = System.Text.Encoding.Default.GetBytes("N")
            End If

            Return bytecompress
        Catch ex As Exception
            WriteFile("VerCheckFromDream2:" & vbCrLf & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same reply contract as VerCheckFromDream2, but the folder is chosen per market:
    ''' sServerUpdatePath\&lt;sMarkid_Id&gt;, e.g. ending in "\Microcode\M01" for market id "M01".
    ''' The table is zipped before the row count is checked, and those bytes are returned only when
    ''' at least one row is left.
    ''' </summary>
    Public Function VerCheck(ByVal sKey As String, ByVal sNo1 As String, ByVal sMarkid_Id As String, ByVal Bytes() As Byte, ByVal sOther() As String) As Byte()
        Try
            Dim bTempBytes() As Byte
            Dim bytecompress() As Byte
            Dim dStemp As DataTable = UnZipDataTable(Bytes)
            CheckUpdate(dStemp, sServerUpdatePath & "\" & sMarkid_Id, sNo1, sKey)
            bTempBytes = ZipDataTable(dStemp)
            If dStemp.Rows.Count > 0 Then
                bytecompress = bTempBytes
            Else
                bytecompress = System.Text.Encoding.Default.GetBytes("N")
            End If
            Return bytecompress
        Catch ex As Exception
            WriteFile("VerCheck:" & vbCrLf & ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the first substring shaped like a dotted IPv4 address, or an empty string when
    ''' nothing matches. The shape is four groups of one to three digits bounded by word breaks, and
    ''' the groups are not range-checked.
    ''' </summary>
    Public Shared Function GetIP4(ByVal sUrl As String) As String
        Dim reg As System.Text.RegularExpressions.Regex = New System.Text.RegularExpressions.Regex("\b\d{1,3}\.\d{1,3}\.\d{1,3}\.\d{1,3}\b")
        Return reg.Match(sUrl).Value
    End Function
    Private Function StartLoginWebV2(ByVal sUpdateUrl As String) As Boolean
        RaiseEvent UpdateState("", "开始登陆升级服务器", -1, -1)
        Dim murl As String
        murl = "http://" & sUpdateUrl & "/WebServicesVerChecker.asmx"
        RIp = New RA()
        RIp.RAcess.Url = murl
        RaiseEvent UpdateState("", "测试服务器状态:" & RIp.RAcess.Url, -1, -1)
        Try
            RIp.RAcess.test()
            Return True
        Catch ex As Exception
            RaiseEvent UpdateState("", ex.Message, -1, -1)
            WriteFile("startloginweb:" & vbCrLf & ex.Message)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Sent as the first VerCheck argument; "SC" is the default both here and when the setup file
    ''' has no Bz entry.
    ''' </summary>
    Private bz As String = "SC"
    Public No1 As String = ""

    ''' <summary>
    ''' Web login where the server address is looked up. A GET to the resolver page with the market
    ''' id returns the service URL as plain text. An empty answer falls back to a fixed address;
    ''' GetUrlData also returns empty on any failure, so a resolver outage still leads to a test
    ''' call. Returns whether test() succeeded.
    ''' </summary>
    Private Function StartLoginWeb() As Boolean


        RaiseEvent UpdateState("", "开始登陆升级服务器", -1, -1)

        WriteFile("开始升级-->正在从解析服务器请求升级服务器地址...")

        Dim sPost As String = ""


        sPost = "Command=Get_UpdateServer&marketid=" + P_MarketId

        ' sM_Web is public and keeps the resolved address after the call.
        sM_Web = GetUrlData("http://www.update.example/getipserver.aspx", sPost)

        WriteFile("使用升级服务器:" & sM_Web)
        RIp = New RA()
        ' Blank resolver text selects the built-in service address.
        If sM_Web.Trim() = "" Then
            RIp.RAcess.Url = "http://203.0.113.10/WebServicesVerChecker.asmx"
        Else
            RIp.RAcess.Url = sM_Web
        End If

        WriteFile("开始升级-->经过解析后的最终服务器:" & RIp.RAcess.Url)

        RaiseEvent UpdateState("", "测试服务器状态:" & RIp.RAcess.Url, -1, -1)
        Try
            RIp.RAcess.test()
            Return True
        Catch ex As Exception
            RaiseEvent UpdateState("", ex.Message, -1, -1)
            WriteFile("startloginweb:" & vbCrLf & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends a GET to sUrl?sData with a 30000 ms (30 s) timeout and returns the whole response body
    ''' as text. Any failure is logged, raised as a state message and returns "", so callers must
    ''' treat empty text as no answer. The reader and the response are closed in Finally on both
    ''' paths.
    ''' </summary>
    Public Function GetUrlData(ByVal sUrl As String, ByVal sData As String) As String
        Dim req As System.Net.HttpWebRequest = System.Net.HttpWebRequest.Create(sUrl + "?" + sData)
        Dim webResponse As System.Net.HttpWebResponse = Nothing
        Dim responsestream As Stream = Nothing
        Dim sWebSite As StreamReader = Nothing
        req.Timeout = 30000
        Try
            webResponse = req.GetResponse()
            responsestream = webResponse.GetResponseStream()
            sWebSite = New StreamReader(responsestream)
            Return sWebSite.ReadToEnd
        Catch ex As Exception
            WriteFile("verchecker---->【西部数码(示例)】;http://www.update.example/remoteaccess.asmx;出现错误" & vbCrLf & ex.Message)
            RaiseEvent UpdateState("", "【西部数码(示例)】;http://www.update.example/remoteaccess.asmx;出现错误" & vbCrLf & ex.Message, -1, -1)
            Return ""
        Finally
            If Not req Is Nothing Then
                req = Nothing
            End If
            If Not sWebSite Is Nothing Then
                sWebSite.Close()
            End If
            If Not webResponse Is Nothing Then
                webResponse.Close()
            End If
        End Try
    End Function
    Private Function StartLoginByLocal(Optional ByVal sMode As String = "") As Boolean
        Dim bFlag As Boolean = False
        Dim sRemoteServer As String = ""
        sRemoteServer = "net.tcp://" & ServerIp & ":" & WcfPort & "/" & WcfInstance
        RaiseEvent UpdateState("", "正在登陆内网升级服务..." & sRemoteServer, -1, -1)
        WriteFile("verchecker--->使用(Local -> lanend 模式):" & sRemoteServer)
        bFlag = LoginServer(sRemoteServer, "本地保留", sMode)
        Return bFlag
    End Function
    ''' <summary>
    ''' Chooses how to reach the WCF service. When _GetServerFromInternet is exactly "Y", the
    ''' endpoint is found by GetMarkServer; otherwise the fixed LAN endpoint is used, as in
    ''' StartLoginByLocal. Unlike GetUPdate, the "Y" test here is case-sensitive.
    ''' </summary>
    Private Function StartLogin(Optional ByVal sMode As String = "") As Boolean
        Dim bFlag As Boolean = False
        If CheckOnLine() = False Then
            WriteFile("")
            WriteFile("【网络监测不在线!!】")
            WriteFile("Lan=监测本地局域网Ip为:" & ServerIp)
            WriteFile("如果是监测局域网,可以适当更改局域网服务端Ip地址,现在是:" & ServerIp)
            WriteFile("LanEnd=监测InterNet,监测地址为:" & CheckInterNetAddress)
            WriteFile("如果是监测Internet在线可以适当更改InterNetAddress属性,现在是:" & CheckInterNetAddress)
            WriteFile("")
            Return False
        End If

        If _GetServerFromInternet = "Y" Then

            bFlag = GetMarkServer()
        Else
            Dim sRemoteServer As String = ""
            sRemoteServer = "net.tcp://" & ServerIp & ":" & WcfPort & "/" & WcfInstance
            bFlag = LoginServer(sRemoteServer, "本地保留", sMode)
        End If
        Return bFlag
    End Function
    ''' <summary>
    ''' Wraps CreateClient with logging. The return value comes from whether myCodsClient is set,
    ''' which matches CreateClient's result because CreateClient clears the client on every failure.
    ''' Any exception closes the client and yields False.
    ''' </summary>
    Private Function LoginServer(ByVal sRemoteServer As String, ByVal sName As String, ByVal sMode As String) As Boolean

        Try
            Dim bFlag As Boolean
            bFlag = CreateClient(sRemoteServer, sMode)
            If bFlag = True Then
                WriteFile("【LoginServer】登陆成功,保存可以使用的EndPoint->" & sRemoteServer)
                WriteFile("【LoginServer】登陆成功使用的EndPoint=" & sRemoteServer)
            Else
                WriteFile("登陆不成功!!->" & sRemoteServer)
                WriteFile("登陆不成功!!EndPoint=" & sRemoteServer)
            End If
            If Not myCodsClient Is Nothing Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception

            CloseClient()
            WriteFile("verchecker---->【LoginServer】" & vbCrLf & ex.Message)
            If Not ex.InnerException Is Nothing Then
                WriteFile("verchecker---->【Inner】" & vbCrLf & ex.InnerException.Message)
            End If

            Return False
        End Try
    End Function

    ''' <summary>
    ''' Endpoint that last logged in. It is loaded from RemoteServerVerChecker in the setup file and
    ''' written back by SaveOkLogin, so GetMarkServer tries it before asking the resolvers.
    ''' </summary>
    Private WebUpdateUrl As String = ""
    Private RemoteServer As String = ""
    Private sNowServer As String = ""
    ''' <summary>
    ''' Assigned the number 42222 in both constructor paths; implicit conversion stores it as the
    ''' text "42222" for the endpoint strings.
    ''' </summary>
    Private WcfPort As String = ""
    ''' <summary>
    ''' LAN host for net.tcp endpoints; GetMarkServer overwrites it with the address that just
    ''' logged in.
    ''' </summary>
    Private ServerIp As String = ""
    Private EndIp As String = "LAN"
    Private WcfInstance As String = ""
    Public P_MarketId As String = ""
    ''' <summary>
    ''' When this equals "END" in any casing, download folders on the server get the market id as a
    ''' prefix (see DownLoadFile). MakePara stores it upper-cased, and it is also sent with every
    ''' VerCheck call.
    ''' </summary>
    Private GateWay As String = "End"
    Private updateFromWho As String = "WEB"
    Private sLogPath As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase + "Log"
    Private CheckInterNetAddress As String = ""
    ''' <summary>
    ''' "Y" makes GetUPdate use the web path and makes StartLogin use GetMarkServer. The field
    ''' starts as "Y", but MakePara defaults it to "N" when the setting is missing.
    ''' </summary>
    Private _GetServerFromInternet As String = "Y"
    ''' <summary>
    ''' Local root for update files. The sub-folders update\&lt;mode&gt; and Can\&lt;mode&gt; and
    ''' the temporary downloadupdate folder all sit under it, and IsUpdateRowInside confines every
    ''' row to them.
    ''' </summary>
    Public sUpdatePath As String = "D:\Microcode\MUpdate"

    Public sServerUpdatePath As String = System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "\Microcode"
    Public sM_Web As String = ""
    Public use_make As String = "N"


    ''' <summary>
    ''' Web check that reports instead of downloading. sreturn ends as error text when login or the
    ''' call fails, "NO" when the server answers "N", "OK" when every returned row has an empty
    ''' newfile, and "NEW" with the returned table when a row names a new file. Every other outcome
    ''' returns Nothing. After login, the client is closed in Finally on all paths.
    ''' </summary>
    Public Function GetUPdateFromWeb_Single(ByVal sUpdateUrl As String, ByVal sExeMode As String, ByVal sInfo As String, ByVal sDownLoadPath As String, ByRef sreturn As String) As DataTable
        Dim bFlag As Boolean = StartLoginWebV2(sUpdateUrl)
        If bFlag = False Then
            sreturn = "登陆升级服务器发生错误!!"
            Return Nothing
        End If
        Try
            Dim dWcf As DataTable
            dWcf = createVerTab()

            Dim dRow As DataRow
            Dim sNewfile As String = ""
            Dim bUpdateOk As Boolean = False
            ' Fills the table through GetLocalVerFile_Single with sExeMode, unlike the other
            ' checks, which pass the update folder to GetLocalVerFile.
            Call GetLocalVerFile_Single(dWcf, sExeMode)

            Dim bytetemp As Byte() = ZipDataTable(dWcf)
            Dim bytecompress As Byte()
            ' Arguments are bz, No1, the market id, the zipped local table, GateWay and the split
            ' info list. Replies are Nothing for a server-side failure, the one byte "N" for no
            ' update, and otherwise a zipped table.
            bytecompress = RIp.RAcess.VerCheck(bz, No1, P_MarketId, bytetemp, GateWay, sInfo.Split(","c))
            If bytecompress Is Nothing Then
                RaiseEvent UpdateState("Nothing", "发生错误不能升级!!", -1, -1)
                WriteFile("【GetUPdate】返回Nothing,要到下一个终结点查看错误原因.")
                sreturn = "升级服务器拒绝访问"
                Return Nothing
            End If
            ' The length test limits text decoding to one-byte replies; any other one-byte reply
            ' goes on to UnZipDataTable.
            If bytecompress.Length = 1 Then
                Dim sTemp As String = System.Text.Encoding.Default.GetString(bytecompress)
                If sTemp = "N" Then
                    WriteFile("无版本更新")
                    RaiseEvent UpdateState("NO", "没有发现新版本", -1, -1)
                    sreturn = "NO"
                    Return Nothing
                End If
            End If

            dWcf = UnZipDataTable(bytecompress)

            bUpdateOk = False
            ' Only the first row with a non-empty newfile matters; rows that only delete (empty
            ' newfile) give "OK" on their own.
            For Each dRow In dWcf.Rows
                If dRow("newfile").ToString.Length > 0 Then
                    sNewfile = dRow("newfile").ToString
                    bUpdateOk = True
                    Exit For
                End If
            Next
            If bUpdateOk = False Then
                sreturn = "OK"
                Return Nothing
            Else
                sreturn = "NEW"
                Return dWcf
            End If

        Catch ex As Exception
            WriteFile("【GetUPdate】" & vbCrLf & ex.Message)
            sreturn = "发生错误不能升级!!"
            Return Nothing
        Finally
            CloseClient()
        End Try
    End Function


    ''' <summary>
    ''' Web update against a caller-given host. It logs in, sends the whole local version table and,
    ''' on a reply other than "N", downloads every returned row with DownloadUpdateFromWeb into
    ''' sUpdatePath. Failures are only logged, so the caller learns the outcome through UpdateState.
    ''' CloseClient in Finally acts on the WCF client, not RIp.
    ''' </summary>
    Public Sub GetUPdateFromWebV2(ByVal sUpdateUrl As String)
        Dim bFlag As Boolean = StartLoginWebV2(sUpdateUrl)
        If bFlag = False Then
            Exit Sub
        End If
        Try
            Dim dWcf As DataTable
            dWcf = createVerTab()
            Call GetLocalVerFile(dWcf, sUpdatePath & "\update")
            Dim bytecompress As Byte()
            Dim bytetemp As Byte() = ZipDataTable(dWcf)
            bytecompress = RIp.RAcess.VerCheck(bz, No1, P_MarketId, bytetemp, GateWay, Nothing)


            If bytecompress Is Nothing Then
                RaiseEvent UpdateState("Nothing", "发生错误不能升级!!", -1, -1)
                WriteFile("【GetUPdate】返回Nothing,要到下一个终结点查看错误原因.")
                Exit Sub
            End If
            If bytecompress.Length = 1 Then
                Dim sTemp As String = System.Text.Encoding.Default.GetString(bytecompress)
                If sTemp = "N" Then
                    WriteFile("无版本更新")
                    RaiseEvent UpdateState("NO", "没有发现新版本", -1, -1)
                    Exit Sub
                End If
            End If

            dWcf = UnZipDataTable(bytecompress)
            RaiseEvent UpdateState("NEW", "发现新版本,正在下载...", -1, -1)
            DownloadUpdateFromWeb(dWcf)
        Catch ex As Exception
            WriteFile("【GetUPdate】" & vbCrLf & ex.Message)
        Finally
            CloseClient()
        End Try
    End Sub
    ''' <summary>
    ''' Same flow as GetUPdateFromWebV2, but the server address comes from the resolver lookup in
    ''' StartLoginWeb.
    ''' </summary>
    Public Sub GetUPdateFromWeb()
        Dim bFlag As Boolean = StartLoginWeb()
        If bFlag = False Then
            Exit Sub
        End If
        Try


            Dim dWcf As DataTable
            dWcf = createVerTab()
            Call GetLocalVerFile(dWcf, sUpdatePath & "\update")

            Dim bytecompress As Byte()
            Dim bytetemp As Byte() = ZipDataTable(dWcf)
            bytecompress = RIp.RAcess.VerCheck(bz, No1, P_MarketId, bytetemp, GateWay, Nothing)


            If bytecompress Is Nothing Then
                RaiseEvent UpdateState("Nothing", "发生错误不能升级!!", -1, -1)
                WriteFile("VerChecker----->【GetUPdate】返回Nothing,要到下一个终结点查看错误原因.")
                Exit Sub
            End If
            If bytecompress.Length = 1 Then
                Dim sTemp As String = System.Text.Encoding.Default.GetString(bytecompress)
                If sTemp = "N" Then
                    WriteFile("VerChecker-------->无版本更新")
                    RaiseEvent UpdateState("NO", "没有发现新版本", -1, -1)
                    Exit Sub
                End If
            End If


            dWcf = UnZipDataTable(bytecompress)
            RaiseEvent UpdateState("NEW", "发现新版本,正在下载...", -1, -1)
            DownloadUpdateFromWeb(dWcf)


        Catch ex As Exception

            WriteFile("【GetUPdate】" & vbCrLf & ex.Message)
        Finally
            CloseClient()
        End Try
    End Sub
    Public Sub getUpdateV2(ByVal sUpdateURl As String)
        RaiseEvent UpdateState("", "正在开始进行Web升级", -1, -1)
        GetUPdateFromWebV2(sUpdateURl)
    End Sub
    ''' <summary>
    ''' Entry for single-mode checks. It passes ExeMode and p_Info from the public fields, so set
    ''' those before calling.
    ''' </summary>
    Public Function GetUPdate_Single(ByVal sUpdateUrl As String, ByVal sDownLoadPath As String, ByRef sReturn As String) As DataTable
        RaiseEvent UpdateState("", "正在开始进行Web升级", -1, -1)
        Return GetUPdateFromWeb_Single(sUpdateUrl, ExeMode, p_Info, sDownLoadPath, sReturn)

    End Function
    ''' <summary>
    ''' _GetServerFromInternet "Y" in any casing uses the resolved web server. Otherwise
    ''' sUse_Fix_Update_Server "Y" (exact case) also uses it. Only when neither is set does the LAN
    ''' WCF service run, through GetUPdateFromCods.
    ''' </summary>
    Public Sub GetUPdate()

        If UCase(_GetServerFromInternet) = "Y" Then
            RaiseEvent UpdateState("", "正在开始进行Web升级", -1, -1)
            GetUPdateFromWeb()
        Else
            RaiseEvent UpdateState("", "正在开始进行网内升级", -1, -1)
            If sUse_Fix_Update_Server = "Y" Then
                GetUPdateFromWeb()

            Else
                GetUPdateFromCods()
            End If
        End If
    End Sub
    ''' <summary>
    ''' LAN update over WCF; login success is judged by myCodsClient being set. The reply contract
    ''' matches the web paths, but downloads go through DownloadUpdate, which fetches chunks with
    ''' myCodsClient and writes under sUpdatePath.
    ''' </summary>
    Public Sub GetUPdateFromCods()
        StartLoginByLocal()
        If myCodsClient Is Nothing Then
            RaiseEvent UpdateState("", "内网服务器登陆不成功!!...", -1, -1)
            Exit Sub
        End If
        Try
            Dim dWcf As DataTable
            dWcf = createVerTab()
            Call GetLocalVerFile(dWcf, sUpdatePath & "\update")
            Dim bytecompress As Byte()
            Dim bytetemp As Byte() = ZipDataTable(dWcf)
            bytecompress = myCodsClient.VerCheck(bz, No1, P_MarketId, bytetemp, GateWay, Nothing)
            If bytecompress Is Nothing Then
                RaiseEvent UpdateState("ERROR", "返回Nothing,要到下一个终结点查看错误原因", -1, -1)
                WriteFile("verchecker---->【GetUPdate】返回Nothing,要到下一个终结点查看错误原因.")
                Exit Sub
            End If
            If bytecompress.Length = 1 Then
                Dim sTemp As String = System.Text.Encoding.Default.GetString(bytecompress)
                If sTemp = "N" Then
                    RaiseEvent UpdateState("", "内网没有发现需要升级的升序!", -1, -1)
                    WriteFile("verchecker---->无版本更新")
                    Exit Sub
                End If
            End If
            RaiseEvent UpdateState("NEW", "发现新版本,正在下载...", -1, -1)
            dWcf = UnZipDataTable(bytecompress)
            DownloadUpdate(dWcf)

        Catch ex As Exception

            WriteFile("【GetUPdate】" & vbCrLf & ex.Message)
        Finally
            CloseClient()
        End Try

    End Sub


    ''' <summary>
    ''' A blank sDownLoadPath falls back to sUpdatePath. Rows are applied in table order, and an
    ''' exception from one row ends the loop and reaches the caller's Catch.
    ''' </summary>
    Public Sub DownloadUpdateFromWeb(ByVal dVerTab As DataTable, Optional ByVal sDownLoadPath As String = "")
        Dim dRow As DataRow
        Dim sPath As String = ""
        If Not sDownLoadPath.Trim() = "" Then
            sPath = sDownLoadPath
        Else
            sPath = sUpdatePath
        End If

        For Each dRow In dVerTab.Rows

            WriteFile("VerChecker-------->开始下载--->" & dRow("newfile").ToString())
            WriteFile("VerChecker-------->开始下载--->" & dRow("mode").ToString())
            WriteFile("VerChecker-------->开始下载--->" & dRow("oldfile").ToString())
            WriteFile("VerChecker-------->开始下载--->" & dRow("op").ToString())
            DownloadUpdateFileFromWeb(dRow, sPath)
        Next


    End Sub
    ''' <summary>
    ''' Applies one row. It refuses rows whose paths would leave the update folders and recreates an
    ''' empty downloadupdate staging folder. It then performs a DEL of oldfile in
    ''' update\&lt;mode&gt; and Can\&lt;mode&gt;, downloads newfile into staging and copies it,
    ''' overwriting, into both folders. A row with op DEL and a newfile both deletes and downloads;
    ''' a blank newfile ends after the delete step.
    ''' </summary>
    Private Sub DownloadUpdateFileFromWeb(ByVal dRow As DataRow, ByVal sUPdatePath As String)
        If Not IsUpdateRowInside(sUPdatePath, dRow("mode").ToString, dRow("oldfile").ToString, dRow("newfile").ToString) Then
            WriteFile("VerChecker-------->文件路径不在升级目录内--->" & dRow("mode").ToString & " " & dRow("newfile").ToString & " " & dRow("oldfile").ToString)
            Exit Sub
        End If
        ' A plain file named downloadupdate would block CreateDirectory, and an existing folder is
        ' wiped, so each row starts from an empty staging folder.
        If My.Computer.FileSystem.FileExists(sUPdatePath & "\downloadupdate") Then
            My.Computer.FileSystem.DeleteFile(sUPdatePath & "\downloadupdate")
        End If
        If My.Computer.FileSystem.DirectoryExists(sUPdatePath & "\downloadupdate") Then
            My.Computer.FileSystem.DeleteDirectory(sUPdatePath & "\downloadupdate", FileIO.DeleteDirectoryOption.DeleteAllContents)
        End If
        My.Computer.FileSystem.CreateDirectory(sUPdatePath & "\downloadupdate")
        Dim sNewFile As String = ""
        Dim sMode As String = ""
        Dim sOldFile As String = ""
        Dim sOp As String = ""
        sNewFile = dRow("newfile").ToString()
        sMode = dRow("mode").ToString
        sOldFile = dRow("oldfile").ToString
        sOp = dRow("op").ToString
        ' "DEL" matches in any casing; a blank oldfile is skipped so only named files are removed.
        If UCase(sOp) = "DEL" Then
            If sOldFile.Trim <> "" Then
                If My.Computer.FileSystem.FileExists(sUPdatePath & "\update\" & sMode & "\" & sOldFile) Then
                    My.Computer.FileSystem.DeleteFile(sUPdatePath & "\update\" & sMode & "\" & sOldFile)
                End If
                If My.Computer.FileSystem.FileExists(sUPdatePath & "\Can\" & sMode & "\" & sOldFile) Then
                    My.Computer.FileSystem.DeleteFile(sUPdatePath & "\Can\" & sMode & "\" & sOldFile)
                End If
            End If
        End If
        If sNewFile.Trim() = "" Then
            Exit Sub
        End If
        Dim bDownOk As Boolean = False
        ' Chunks of 204800 bytes (200 KiB) are requested; mode names the server sub-folder, and
        ' the file keeps its name locally.
        bDownOk = DownLoadFileFromWeb(sMode, sUPdatePath & "\downloadupdate", sNewFile, sNewFile, 204800, "下载升级包")
        If bDownOk = True Then
            If My.Computer.FileSystem.FileExists(sUPdatePath & "\downloadupdate\" & sNewFile) Then
                If My.Computer.FileSystem.DirectoryExists(sUPdatePath & "\update\" & sMode) = False Then
                    My.Computer.FileSystem.CreateDirectory(sUPdatePath & "\update\" & sMode)
                End If
                If My.Computer.FileSystem.DirectoryExists(sUPdatePath & "\Can\" & sMode) = False Then
                    My.Computer.FileSystem.CreateDirectory(sUPdatePath & "\Can\" & sMode)
                End If
                My.Computer.FileSystem.CopyFile(sUPdatePath & "\downloadupdate\" & sNewFile, sUPdatePath & "\update\" & sMode & "\" & sNewFile, True)
                My.Computer.FileSystem.CopyFile(sUPdatePath & "\downloadupdate\" & sNewFile, sUPdatePath & "\Can\" & sMode & "\" & sNewFile, True)

            End If
        End If
    End Sub
    ''' <summary>
    ''' Downloads one file chunk by chunk from the web service into sPath\sSaveFileName. With
    ''' GateWay "END", market "M01" and mode "APP" give the server folder "M01\APP"; otherwise it is
    ''' just "APP". CreateDownLoadFileFromWeb first empties the target and returns the total length
    ''' used for progress, or -1 to abort. Chunks are numbered from 1 and appended, and a Nothing
    ''' chunk returns False.
    ''' </summary>
    Private Function DownLoadFileFromWeb(ByVal sBz As String, ByVal sPath As String, ByVal sFile As String, ByVal sSaveFileName As String, ByVal buffer As Long, ByVal sNote As String) As Boolean
        Dim bytecompress As Byte()
        Dim fs As FileStream = Nothing

        Dim nLength As Long = -1
        Dim sDownServer As String = ""
        If UCase(GateWay) = "END" Then
            sDownServer = P_MarketId & "\" & sBz
        Else
            sDownServer = sBz
        End If
        WriteFile("VerChecker-------->下载进行中" & sFile & "  " & sSaveFileName)
        nLength = CreateDownLoadFileFromWeb(sDownServer, sPath, sSaveFileName)
        If nLength = -1 Then
            Return False
        End If
        Dim n As Long = 1
        Dim i As Long = 0
        Try
            ' Append works on the empty file just created, so bytes land in chunk order.
            fs = New FileStream(sPath & "\" & sSaveFileName, FileMode.Append)

            Do
                bytecompress = RIp.RAcess.DownloadFileBybyte(sDownServer, sFile, buffer, n)

                If bytecompress Is Nothing Then
                    WriteFile("【DownLoadFile】" & vbCrLf & "服务器上没有需要下载的文件!->" & sFile)
                    RaiseEvent UpdateState("ERROR", "服务器上没有需要下载的文件!->" & sFile, -1, -1)

                    Return False
                End If
                i += bytecompress.Length
                fs.Write(bytecompress, 0, bytecompress.Length)
                RaiseEvent UpdateState("DOWNLOAD", "正在下载!->" & sFile, nLength, i)
                n = n + 1
                System.Threading.Thread.Sleep(nSleep)
                ' A chunk of buffer bytes or fewer ends the loop. With buffer 204800, even a
                ' 204800-byte chunk stops it, so chunk n+1 is requested only after a chunk longer
                ' than buffer.
                If bytecompress.Length < buffer + 1 Then
                    Exit Do
                End If
            Loop
            RaiseEvent UpdateState("OVER", sFile & "下载完毕", -1, -1)
            Return True
        Catch ex As Exception
            RaiseEvent UpdateState("Error", "【DownLoadFile】" & ex.Message, -1, -1)
            WriteFile("verchecker----->【DownLoadFile】错误---->" & vbCrLf & ex.Message)
            If Not ex.InnerException Is Nothing Then
                WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message)
            End If

            ' On failure the partial file is removed; this path uses sFile, which equals
            ' sSaveFileName for both callers shown.
            If Not fs Is Nothing Then
                fs.Close()
                fs.Dispose()
                fs = Nothing
                If File.Exists(sPath & "\" & sFile) Then
                    My.Computer.FileSystem.DeleteFile(sPath & "\" & sFile)
                End If
            End If

            Return False
        Finally
            If Not fs Is Nothing Then
                fs.Close()
                fs = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Prepares an empty target. It creates sPath if needed, deletes an existing file and asks the
    ''' server for the length of sFile in folder sBz, then creates the file with CreateNew. The old
    ''' file must go first because CreateNew throws on an existing file and Append would add to old
    ''' bytes. Returns the length, or -1 when the length call or the creation throws; a creation
    ''' failure also deletes the file.
    ''' </summary>
    Private Function CreateDownLoadFileFromWeb(ByVal sBz As String, ByVal sPath As String, ByVal sFile As String) As Long
        Dim fsstartpos As FileStream = Nothing
        Dim pos As Long = -1
        Try
            If Not Directory.Exists(sPath) Then
                System.IO.Directory.CreateDirectory(sPath)
            End If
            If File.Exists(sPath & "\" & sFile) Then
                Kill(sPath & "\" & sFile)
            End If

            pos = RIp.RAcess.FileLength(sBz, sFile)
        Catch ex As Exception
            WriteFile("verchecker----->【myCodsMe.FileLength】" & vbCrLf & ex.Message)
            If Not ex.InnerException Is Nothing Then
                WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message)
            End If

            Return -1
        End Try
        Try

            fsstartpos = New FileStream(sPath & "\" & sFile, FileMode.CreateNew)
            fsstartpos.Close()

        Catch ex As Exception
            WriteFile("verchecker----->【CreateDownLoadFile】" & vbCrLf & ex.Message)
            If Not ex.InnerException Is Nothing Then
                WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message)
            End If

            If Not fsstartpos Is Nothing Then
                fsstartpos.Close()
                fsstartpos = Nothing
            End If
            If File.Exists(sPath & "\" & sFile) Then
                My.Computer.FileSystem.DeleteFile(sPath & "\" & sFile)
            End If
            Return -1
        Finally
            If Not fsstartpos Is Nothing Then
                fsstartpos.Close()
                fsstartpos = Nothing
            End If
        End Try


        Return pos
    End Function
    ''' <summary>
    ''' LAN counterpart of DownloadUpdateFromWeb without a path override: each row is applied under
    ''' sUpdatePath.
    ''' </summary>
    Private Sub DownloadUpdate(ByVal dVerTab As DataTable)
        Dim dRow As DataRow
        For Each dRow In dVerTab.Rows
            DownloadUpdateFile(dRow, sUpdatePath)
        Next
    End Sub


    ''' <summary>
    ''' Same row handling as DownloadUpdateFileFromWeb (path check, staging folder, DEL, download,
    ''' copy to update and Can), but the bytes come from the WCF client via DownLoadFile.
    ''' </summary>
    Private Sub DownloadUpdateFile(ByVal dRow As DataRow, ByVal sUPdatePath As String)
        If Not IsUpdateRowInside(sUPdatePath, dRow("mode").ToString, dRow("oldfile").ToString, dRow("newfile").ToString) Then
            WriteFile("VerChecker-------->文件路径不在升级目录内--->" & dRow("mode").ToString & " " & dRow("newfile").ToString & " " & dRow("oldfile").ToString)
            Exit Sub
        End If
        If My.Computer.FileSystem.FileExists(sUPdatePath & "\downloadupdate") Then
            My.Computer.FileSystem.DeleteFile(sUPdatePath & "\downloadupdate")
        End If
        If My.Computer.FileSystem.DirectoryExists(sUPdatePath & "\downloadupdate") Then
            My.Computer.FileSystem.DeleteDirectory(sUPdatePath & "\downloadupdate", FileIO.DeleteDirectoryOption.DeleteAllContents)
        End If
        My.Computer.FileSystem.CreateDirectory(sUPdatePath & "\downloadupdate")
        Dim sNewFile As String = ""
        Dim sMode As String = ""
        Dim sOldFile As String = ""
        Dim sOp As String = ""
        sNewFile = dRow("newfile").ToString()
        sMode = dRow("mode").ToString
        sOldFile = dRow("oldfile").ToString
        sOp = dRow("op").ToString
        If UCase(sOp) = "DEL" Then
            If sOldFile.Trim <> "" Then
                If My.Computer.FileSystem.FileExists(sUPdatePath & "\update\" & sMode & "\" & sOldFile) Then
                    My.Computer.FileSystem.DeleteFile(sUPdatePath & "\update\" & sMode & "\" & sOldFile)
                End If
                If My.Computer.FileSystem.FileExists(sUPdatePath & "\Can\" & sMode & "\" & sOldFile) Then
                    My.Computer.FileSystem.DeleteFile(sUPdatePath & "\Can\" & sMode & "\" & sOldFile)
                End If
            End If
        End If
        If sNewFile.Trim() = "" Then
            Exit Sub
        End If
        WriteFile("VerChecker-------->下载--->" & dRow("newfile").ToString())
        WriteFile("VerChecker-------->下载--->" & dRow("mode").ToString())
        WriteFile("VerChecker-------->下载--->" & dRow("oldfile").ToString())
        WriteFile("VerChecker-------->下载--->" & dRow("op").ToString())

        Dim bDownOk As Boolean = False
        bDownOk = DownLoadFile(sMode, sUPdatePath & "\downloadupdate", sNewFile, sNewFile, 204800, "下载升级包")
        If bDownOk = True Then
            If My.Computer.FileSystem.FileExists(sUPdatePath & "\downloadupdate\" & sNewFile) Then
                If My.Computer.FileSystem.DirectoryExists(sUPdatePath & "\update\" & sMode) = False Then
                    My.Computer.FileSystem.CreateDirectory(sUPdatePath & "\update\" & sMode)
                End If
                If My.Computer.FileSystem.DirectoryExists(sUPdatePath & "\Can\" & sMode) = False Then
                    My.Computer.FileSystem.CreateDirectory(sUPdatePath & "\Can\" & sMode)
                End If
                My.Computer.FileSystem.CopyFile(sUPdatePath & "\downloadupdate\" & sNewFile, sUPdatePath & "\update\" & sMode & "\" & sNewFile, True)
                My.Computer.FileSystem.CopyFile(sUPdatePath & "\downloadupdate\" & sNewFile, sUPdatePath & "\Can\" & sMode & "\" & sNewFile, True)

            End If
        End If
    End Sub
    ''' <summary>
    ''' WCF version of DownLoadFileFromWeb, with the same server-folder rule, 1-based chunk numbers
    ''' and ending test. GateWay is also passed to FileLength and DownloadFileBybyte, and
    ''' myCodsClient must already be open.
    ''' </summary>
    Private Function DownLoadFile(ByVal sBz As String, ByVal sPath As String, ByVal sFile As String, ByVal sSaveFileName As String, ByVal buffer As Long, ByVal sNote As String) As Boolean
        Dim bytecompress As Byte()
        Dim fs As FileStream = Nothing
        Dim n As Long = 1
        Dim nLength As Long = -1
        Dim i As Long = 0
        Dim sDownServer As String = ""
        If UCase(GateWay) = "END" Then
            sDownServer = P_MarketId & "\" & sBz
        Else
            sDownServer = sBz
        End If
        nLength = CreateDownLoadFile(sDownServer, sPath, sSaveFileName)
        If nLength = -1 Then
            Return False
        End If
        Try
            fs = New FileStream(sPath & "\" & sSaveFileName, FileMode.Append)

            Do
                bytecompress = myCodsClient.DownloadFileBybyte(GateWay, sDownServer, sFile, buffer, n)

                If bytecompress Is Nothing Then
                    WriteFile("VerChecker----->【DownLoadFile】:服务器上没有需要下载的文件!->" & sFile)
                    RaiseEvent UpdateState("ERROR", "服务器上没有需要下载的文件!->" & sFile, -1, -1)

                    Return False
                End If
                i += bytecompress.Length
                fs.Write(bytecompress, 0, bytecompress.Length)
                RaiseEvent UpdateState("DOWNLOAD", "正在下载!->" & sFile, nLength, i)
                n = n + 1
                System.Threading.Thread.Sleep(nSleep)
                If bytecompress.Length < buffer + 1 Then
                    Exit Do
                End If
            Loop
            RaiseEvent UpdateState("OVER", sFile & "下载完毕", -1, -1)
            Return True
        Catch ex As Exception
            WriteFile("verchecker----->【DownLoadFile】" & ex.Message)
            RaiseEvent UpdateState("Error", "【DownLoadFile】" & ex.Message, -1, -1)
            If Not ex.InnerException Is Nothing Then
                WriteFile("【Inner】:" & ex.InnerException.Message)
            End If

            If Not fs Is Nothing Then
                fs.Close()
                fs.Dispose()
                fs = Nothing
                If File.Exists(sPath & "\" & sFile) Then
                    My.Computer.FileSystem.DeleteFile(sPath & "\" & sFile)
                End If
            End If

            Return False
        Finally
            If Not fs Is Nothing Then
                fs.Close()
                fs = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Same preparation as CreateDownLoadFileFromWeb, but the length is asked from myCodsClient;
    ''' returns -1 on any failure.
    ''' </summary>
    Private Function CreateDownLoadFile(ByVal sBz As String, ByVal sPath As String, ByVal sFile As String) As Long
        Dim fsstartpos As FileStream = Nothing
        Dim pos As Long = -1
        Try
            If Not Directory.Exists(sPath) Then
                System.IO.Directory.CreateDirectory(sPath)
            End If
            If File.Exists(sPath & "\" & sFile) Then
                Kill(sPath & "\" & sFile)
            End If

            pos = myCodsClient.FileLength(GateWay, sBz, sFile)

        Catch ex As Exception
            WriteFile("【myCodsMe.FileLength】" & vbCrLf & ex.Message)
            If Not ex.InnerException Is Nothing Then
                WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message)
            End If

            Return -1
        End Try
        Try

            fsstartpos = New FileStream(sPath & "\" & sFile, FileMode.CreateNew)
            fsstartpos.Close()

        Catch ex As Exception
            WriteFile("【CreateDownLoadFile】" & vbCrLf & ex.Message)
            If Not ex.InnerException Is Nothing Then
                WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message)
            End If

            If Not fsstartpos Is Nothing Then
                fsstartpos.Close()
                fsstartpos = Nothing
            End If
            If File.Exists(sPath & "\" & sFile) Then
                Kill(sPath & "\" & sFile)
            End If
            Return -1
        Finally
            If Not fsstartpos Is Nothing Then
                fsstartpos.Close()
                fsstartpos = Nothing
            End If
        End Try


        Return pos
    End Function

    ''' <summary>
    ''' True only when all five paths built from the row stay inside their folders. Those are
    ''' oldfile and newfile under update\&lt;mode&gt; and Can\&lt;mode&gt;, and newfile directly in
    ''' downloadupdate. A mode or file name such as "..\..\x" makes the row fail. A blank oldfile
    ''' still passes because it resolves to the mode folder itself. The differing folder casing is
    ''' ignored by IsInsideFolder.
    ''' </summary>
    Private Function IsUpdateRowInside(ByVal sUPdatePath As String, ByVal sMode As String, ByVal sOldFile As String, ByVal sNewFile As String) As Boolean
        Return IsInsideFolder(sUPdatePath & "\update", sUPdatePath & "\update\" & sMode & "\" & sOldFile) _
            AndAlso IsInsideFolder(sUPdatePath & "\can", sUPdatePath & "\can\" & sMode & "\" & sOldFile) _
            AndAlso IsInsideFolder(sUPdatePath & "\update", sUPdatePath & "\update\" & sMode & "\" & sNewFile) _
            AndAlso IsInsideFolder(sUPdatePath & "\Can", sUPdatePath & "\Can\" & sMode & "\" & sNewFile) _
            AndAlso IsInsideFolder(sUPdatePath & "\downloadupdate", sUPdatePath & "\downloadupdate\" & sNewFile)
    End Function
    Private Function IsInsideFolder(ByVal sBase As String, ByVal sTarget As String) As Boolean
        Try
            Dim sFullBase As String = Path.GetFullPath(sBase).TrimEnd("\"c, "/"c) & Path.DirectorySeparatorChar
            Dim sFullTarget As String = Path.GetFullPath(sTarget)
            Return sFullTarget.StartsWith(sFullBase, StringComparison.OrdinalIgnoreCase)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Column layout of the exchanged table: mode, oldfile, newfile, op and other, all strings. The
    ''' download code reads the first four by name.
    ''' </summary>
    Private Function createVerTab() As DataTable
        Dim dTemp As New DataTable
        dTemp.Columns.Add("mode", GetType(String))
        dTemp.Columns.Add("oldfile", GetType(String))
        dTemp.Columns.Add("newfile", GetType(String))
        dTemp.Columns.Add("op", GetType(String))
        dTemp.Columns.Add("other", GetType(String))
        Return dTemp
    End Function
    Public Delegate Sub JlDateEventHandler(ByVal dNowDate As Date)
    Public Event JlDate As JlDateEventHandler
    ''' <summary>
    ''' Logs in through StartLogin, reads the server clock, raises JlDate with it and returns it.
    ''' When no client exists or the call throws, Nothing is returned, which for a Date is its
    ''' default value. CloseClient does nothing once the client is already cleared.
    ''' </summary>
    Public Function getServerDateTime() As Date
        StartLogin()
        If myCodsClient Is Nothing Then
            Return Nothing
        End If
        Try
            Dim dNowDate As DateTime
            dNowDate = myCodsClient.getSystemDateTime()
            RaiseEvent JlDate(dNowDate)
            CloseClient()
            Return dNowDate
        Catch ex As Exception
            CloseClient()
            WriteFile("【getServerDateTime】" & vbCrLf & ex.Message)
            If Not ex.InnerException Is Nothing Then
                WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message)
            End If

            Return Nothing
        Finally
            CloseClient()
        End Try
    End Function
    ''' <summary>
    ''' Builds a net.tcp binding with SecurityMode.None and maximal message and array quotas, opens
    ''' a proxy to sRemoteServer and proves it with test(). "VIP" mode (any casing) uses 20 s
    ''' send/receive, 10 s open/close and 30 s per operation. Any other mode allows 30 min
    ''' send/receive and per operation, and 2 min open/close. On success the endpoint is remembered
    ''' and saved; on failure the client is cleared and False returned.
    ''' </summary>
    Private Function CreateClient(ByVal sRemoteServer As String, ByVal sMode As String) As Boolean
        ' Any previous proxy is closed first so only one is held at a time.
        CloseClient()


        Dim serviceNetTcpBinding As New NetTcpBinding
        Try
            serviceNetTcpBinding.Security.Mode = SecurityMode.None
            serviceNetTcpBinding.ReaderQuotas.MaxArrayLength = Integer.MaxValue
            serviceNetTcpBinding.MaxReceivedMessageSize = Integer.MaxValue
            serviceNetTcpBinding.ReaderQuotas.MaxStringContentLength = Integer.MaxValue
            serviceNetTcpBinding.ReaderQuotas.MaxBytesPerRead = Integer.MaxValue
            serviceNetTcpBinding.ReaderQuotas.MaxDepth = 32
            serviceNetTcpBinding.TransactionFlow = True
            serviceNetTcpBinding.TransactionProtocol = TransactionProtocol.WSAtomicTransactionOctober2004

            If UCase(sMode) = "VIP" Then
                serviceNetTcpBinding.ReceiveTimeout = New System.TimeSpan(0, 0, 20)
                serviceNetTcpBinding.SendTimeout = New System.TimeSpan(0, 0, 20)
                serviceNetTcpBinding.OpenTimeout = New System.TimeSpan(0, 0, 10)
                serviceNetTcpBinding.CloseTimeout = New System.TimeSpan(0, 0, 10)

            Else
                serviceNetTcpBinding.ReceiveTimeout = New System.TimeSpan(0, 30, 0)
                serviceNetTcpBinding.SendTimeout = New System.TimeSpan(0, 30, 0)
                serviceNetTcpBinding.OpenTimeout = New System.TimeSpan(0, 2, 0)
                serviceNetTcpBinding.CloseTimeout = New System.TimeSpan(0, 2, 0)
            End If

            myCodsClient = New WcfProxyVerChecker.Service1Client(serviceNetTcpBinding, New EndpointAddress(sRemoteServer))

            If UCase(sMode) = "VIP" Then
                myCodsClient.InnerChannel.OperationTimeout = New System.TimeSpan(0, 0, 30)
            Else
                myCodsClient.InnerChannel.OperationTimeout = New System.TimeSpan(0, 30, 0)
            End If
            System.Threading.Thread.Sleep(nSleep)

            ' First real call on the channel; if it throws, the Catch below clears the client, so
            ' LoginServer sees it as missing.
            myCodsClient.test()
            RemoteServer = sRemoteServer
            SaveOkLogin()
            Return True
        Catch ex As Exception
            CloseClient()
            WriteFile("创建服务登陆失败!" & vbCrLf & ex.Message)

            Return False
        End Try

    End Function
    ''' <summary>
    ''' Closes the proxy, its factory and its channel, then aborts. Errors from any step are
    ''' swallowed and the field is always cleared, so it may be called after success or failure.
    ''' </summary>
    Public Sub CloseClient()
        If Not myCodsClient Is Nothing Then
            Try
                myCodsClient.Close()
                myCodsClient.ChannelFactory.Close()
                myCodsClient.InnerChannel.Close()
                myCodsClient.Abort()
            Catch ex As Exception
            End Try

            myCodsClient = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Stores the working endpoint under the same key MakePara reads into RemoteServer.
    ''' </summary>
    Private Sub SaveOkLogin()
        GetS.WIni(_WcfSetupFile, "wcf", "RemoteServerVerChecker", RemoteServer)
    End Sub
    Private Function GetMarkServer(Optional ByVal sMode As String = "") As Boolean
        Dim bFlag As Boolean = False

        CloseClient()

        If CheckOnLine() = False Then
            WriteFile("【网络监测不在线!!】")
            WriteFile("Lan=监测本地局域网Ip为:" & ServerIp)
            WriteFile("如果是监测局域网,可以适当更改局域网服务端Ip地址,现在是:" & CheckInterNetAddress)
            WriteFile("LanEnd=监测InterNet,监测地址为:" & CheckInterNetAddress)
            WriteFile("如果是监测Internet在线可以适当更改InterNetAddress属性,现在是:" & CheckInterNetAddress)
            Return False
        End If

        If Not RemoteServer.Trim = "" Then
            WriteFile("开始尝试使用上次正常登陆的EndPoint连接登陆:" & RemoteServer)
            bFlag = LoginServer(RemoteServer, "本地保留", sMode)
            If bFlag = True Then
                Return True
            Else
                WriteFile("上次正常登陆的连接不能登录,开始重新查询服务端Ip地址...")
            End If
        End If


        Dim msRemote As New RA

        Dim sIp As String = ""
        ' Quotes in the market id are doubled so the id stays a single SQL string literal.
        Dim accessRemote() As String = {"select * from market1 where marketid='" & Replace(P_MarketId, "'", "''") & "'"}

        Dim sTempIp As String = "net.tcp://@IP:" & WcfPort & "/" & WcfInstance
        Dim sServerName As String = ""
        Dim nId As Short

        For nId = 1 To 4
            sTempIp = GetServerIp(nId)

            sServerName = GetServerIpName(nId)
            msRemote.RAcess.Url = sTempIp
            Try

                dIpTable = msRemote.RAcess.GetAccessDset(accessRemote, {"T1"}).Tables(0)
                For Each dre As DataRow In dIpTable.Rows
                    sIp = dre.Item("Ip")

                    sIp = MicrocodeShared.MicrocodeStrIoClass.En.ReCdkeyV2(sIp, En)

                    sTempIp = "net.tcp://" & sIp & ":" & WcfPort & "/" & WcfInstance
                    bFlag = LoginServer(sTempIp, sServerName, sMode)
                    If bFlag Then
                        ServerIp = sIp
                        WriteFile("登陆成功!使用了->" + sServerName + "解析!和" + dre.Item("Servermc") + "Ip更新时间为:" + dre.Item("Chgdate") + "网络端口为:" + dre.Item("port"))
                        Return True
                    End If
                    ' Short pause (nSleep ms) between endpoint attempts from the same resolver.
                    System.Threading.Thread.Sleep(nSleep)
                Next
                If dIpTable Is Nothing Then
                    WriteFile("")
                    WriteFile("企业无注册信息:->【" & P_MarketId & "解析服务器:" & sServerName & "】请致电000-00000000联系")
                Else
                    If dIpTable.Rows.Count <= 0 Then
                        WriteFile("")
                        WriteFile("企业无注册信息:->【" & P_MarketId & "解析服务器:" & sServerName & "】请致电000-00000000联系")
                    End If
                End If

            Catch ex As Exception
                WriteFile("使用:" & sServerName & "查找解析地址出错!!索引号为:" & nId.ToString)
                dIpTable = Nothing
                WriteFile(sServerName)
                WriteFile("【GetMarkServer】" & vbCrLf & ex.Message)
                If Not ex.InnerException Is Nothing Then
                    WriteFile("【Inner】" & vbCrLf & ex.InnerException.Message)
                End If

            End Try
        Next

        Return False
    End Function
    ''' <summary>
    ''' Maps a resolver index to its service URL. GetMarkServer only passes 1 to 4; 0 and any other
    ''' value give the same URL as 2.
    ''' </summary>
    Private Function GetServerIp(ByVal nid As Short) As String
        Dim sTemp As String = ""
        Select Case nid
            Case 1
                sTemp = "http://resolver1.example/RemoteAccess.asmx"
            Case 2
                sTemp = "http://www.resolver2.example/remoteaccess.asmx"
            Case 3
                sTemp = "http://resolver3.example/remoteaccess.asmx"
            Case 4
                sTemp = "http://www.resolver4.example/remoteaccess.asmx"
            Case 0
                sTemp = "http://www.resolver2.example/remoteaccess.asmx"
            Case Else
                sTemp = "http://www.resolver2.example/remoteaccess.asmx"

        End Select
        Return sTemp
    End Function
    ''' <summary>
    ''' Log label for the same index: 0 shares the label of 1, and any other value that of 2.
    ''' </summary>
    Private Function GetServerIpName(ByVal nid As Short) As String
        Dim sTemp As String = ""
        Select Case nid
            Case 1
                sTemp = "【中国万网】"
            Case 2
                sTemp = "【香港美称】"
            Case 3
                sTemp = "【香港 7E 】"
            Case 4
                sTemp = "【美西雅图】"
            Case 0
                sTemp = "【中国万网】"
            Case Else
                sTemp = "【香港美称】"

        End Select
        Return sTemp
    End Function
    Private Function CheckOnLine() As Boolean
        Return True
    End Function
    ''' <summary>
    ''' Pings ServerIp; an exception from the ping counts as offline.
    ''' </summary>
    Private Function CheckLanOnline() As Boolean
        Try
            Return My.Computer.Network.Ping(ServerIp)
        Catch ex As Exception
            Return False
        End Try

    End Function
    Private _WcfSetupFile As String = ""
    ''' <summary>
    ''' "UPDATE_NEW" in any casing sets fixed values for port, bz, No1, instance and check address
    ''' and skips the setup file. In that case _WcfSetupFile and the log file path stay empty and
    ''' sUpdatePath is not created. Any other argument is taken as the setup file path and read by
    ''' MakePara.
    ''' </summary>
    Public Sub New(ByVal sWcfSetupFile As String)

        If UCase(sWcfSetupFile) = "UPDATE_NEW" Then
            WcfPort = 42222
            bz = "SC"
            No1 = "0000"
            WcfInstance = "WcfVerCherker"
            CheckInterNetAddress = "www.baidu.com"
            WebUpdateUrl = "WEB"


        Else
            _WcfSetupFile = sWcfSetupFile
            MakePara()
        End If
    End Sub
    Private _LogFile As String = ""
    Private En As String = ""
    Private sUse_Fix_Update_Server As String = "N"
    ''' <summary>
    ''' Reads the settings from the setup file, sections "wcf" and "host", with defaults for missing
    ''' keys. It then creates sUpdatePath and a per-day log folder Log\yyyyMMdd under the
    ''' application base. The log file name is fixed here, so a long-running instance keeps writing
    ''' to the file of the day it was created.
    ''' </summary>
    Private Sub MakePara()
        En = GetS.RIni(_WcfSetupFile, "wcf", "en", "EN_KEY_PLACEHOLDER")
        bz = GetS.RIni(_WcfSetupFile, "wcf", "Bz", "SC")
        No1 = GetS.RIni(_WcfSetupFile, "wcf", "No1", "默认")
        sUse_Fix_Update_Server = GetS.RIni(_WcfSetupFile, "wcf", "使用固定升级服务器升级", "N")

        RemoteServer = GetS.RIni(_WcfSetupFile, "wcf", "RemoteServerVerChecker", "")
        sNowServer = GetS.RIni(_WcfSetupFile, "wcf", "RemoteServer", "")
        WcfPort = 42222
        ServerIp = GetS.RIni(_WcfSetupFile, "wcf", "ServerIp", "192.168.0.1")
        ' Without a RemoteServer entry the LAN ip is logged as the current server.
        If sNowServer = "" Then
            sNowServer = ServerIp
        End If
        WcfInstance = "WcfVerCherker"
        P_MarketId = GetS.RIni(_WcfSetupFile, "wcf", "P_MarketId", "")


        EndIp = GetS.RIni(_WcfSetupFile, "host", "EndIp", "")
        CheckInterNetAddress = GetS.RIni(_WcfSetupFile, "wcf", "InterNetAddress", "www.baidu.com")
        _GetServerFromInternet = GetS.RIni(_WcfSetupFile, "wcf", "GetServerFromInternet", "N")
        GateWay = UCase(GetS.RIni(_WcfSetupFile, "wcf", "Gateway", "End"))
        WebUpdateUrl = GetS.RIni(_WcfSetupFile, "wcf", "webUpdateUrl", "http://www.resolver2.example/WebServicesVerChecker.asmx")
        updateFromWho = GetS.RIni(_WcfSetupFile, "wcf", "updateFromWho", "WEB")
        ' "@Path/" is replaced case-insensitively by the application base, giving the folder "Log"
        ' under it.
        sLogPath = ReplPath("@Path/Log")
        If Not My.Computer.FileSystem.DirectoryExists(sUpdatePath) Then
            My.Computer.FileSystem.CreateDirectory(sUpdatePath)
        End If
        If My.Computer.FileSystem.DirectoryExists(sLogPath & "\" & Format(Date.Now, "yyyyMMdd")) = False Then
            My.Computer.FileSystem.CreateDirectory(sLogPath & "\" & Format(Date.Now, "yyyyMMdd"))
        End If
        _LogFile = sLogPath & "\" & Format(Date.Now, "yyyyMMdd") & "\" & Format(Date.Now, "yyyyMMdd") & "_VerChecker.Log"
        ' Puts the market id in place of any "@ID" marker in the server-side path.
        sServerUpdatePath = Replace(sServerUpdatePath, "@ID", P_MarketId)
        WriteFile("开始升级-->升级服务器为:" & sNowServer)

    End Sub

    Public ExeMode As String = "APP"
    Private ServerMode As String = ""
    Private ServerNy As String = ""
    Private ServerTime As String = ""
    Private Function ReplPath(ByVal sFile As String, Optional ByVal bReplSystemPath As Boolean = True) As String
        Dim sNewPath As String = sFile
        If bReplSystemPath Then
            sNewPath = ReplaceExp(sNewPath, "@path/", System.AppDomain.CurrentDomain.SetupInformation.ApplicationBase)
        End If
        Return sNewPath
    End Function
    ''' <summary>
    ''' patrn is a regular expression and replStr a replacement pattern, so characters such as "."
    ''' or "$" in them carry regex meaning.
    ''' </summary>
    Private Function ReplaceExp(ByVal srcstr, ByVal patrn, ByVal replStr) As String
        Return Regex.Replace(srcstr, patrn, replStr, RegexOptions.IgnoreCase)
    End Function
    ''' <summary>
    ''' Appends one timestamped line to _LogFile; any sMode other than "APP" overwrites the file
    ''' instead. Every exception is swallowed, so logging never interrupts an update.
    ''' </summary>
    Private Sub WriteFile(ByVal sString As String, Optional ByVal sMode As String = "APP")
        Dim sr As StreamWriter = Nothing
        Try
            If sMode = "APP" Then
                sr = New StreamWriter(_LogFile, True, Encoding.Default)
            Else
                sr = New StreamWriter(_LogFile, False, Encoding.Default)
            End If
            sr.WriteLine((DateTime.Now.ToString() & ":" & sString))
        Catch ex As Exception
        Finally
            If Not sr Is Nothing Then
                sr.Close()
                sr.Dispose()
                sr = Nothing
            End If
        End Try
    End Sub
    Private dIpTable As DataTable = Nothing
    ''' <summary>
    ''' Shared by all WCF paths. It is created by CreateClient and cleared by CloseClient, so its
    ''' being Nothing is how callers detect a failed login.
    ''' </summary>
    Private myCodsClient As WcfProxyVerChecker.Service1Client = Nothing
    Private context As System.ServiceModel.InstanceContext
    Private disposedValue As Boolean = False        ' 检测冗余的调用

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' 增加此代码是为了正确实现可处置模式。
    Public Sub Dispose() Implements IDisposable.Dispose
        ' 不要更改此代码。请将清理代码放入上述的 Dispose(ByVal disposing As Boolean) 中。
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
    ''' <summary>
    ''' Milliseconds paused after each downloaded chunk, between endpoint attempts and before the
    ''' first test call.
    ''' </summary>
    Private nSleep As Short = 5

End Class
