' Stand-in for the update servers: the update web service (WebServicesVerChecker.asmx), the
' address page getipserver.aspx, the resolvers (RemoteAccess.asmx) and the LAN update service
' (WCF), all answered from one data folder by the library's own server side.
Imports System.Net
Imports System.ServiceModel
Imports System.Text.RegularExpressions
Imports System.Xml
Imports GetWcfDataSetVerChecker

Public Class VerCheckerHost
    Implements IDisposable

    Public Const WcfAddress As String = "net.tcp://127.0.0.1:42222/WcfVerCherker"
    Private Const SoapNs As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private ReadOnly sData As String
    Private ReadOnly nPort As Integer
    Private ReadOnly oServer As AccWcfData
    Private ReadOnly oHost As ServiceHost
    Private ReadOnly oListener As New HttpListener()

    Public Shared Function Start(ByVal sDataFolder As String, ByVal nHttpPort As Integer) As VerCheckerHost
        Return New VerCheckerHost(sDataFolder, nHttpPort)
    End Function

    Private Sub New(ByVal sDataFolder As String, ByVal nHttpPort As Integer)
        sData = Path.GetFullPath(sDataFolder)
        nPort = nHttpPort
        oServer = New AccWcfData("UPDATE_NEW") With {.sServerUpdatePath = sData & "\Microcode", .sUpdatePath = sData & "\MUpdate"}
        Dim oBinding As New NetTcpBinding(SecurityMode.None)
        oBinding.MaxReceivedMessageSize = Integer.MaxValue
        oBinding.ReaderQuotas.MaxArrayLength = Integer.MaxValue
        oBinding.ReaderQuotas.MaxStringContentLength = Integer.MaxValue
        oBinding.ReaderQuotas.MaxBytesPerRead = Integer.MaxValue
        oHost = New ServiceHost(New WcfService(Me))
        oHost.AddServiceEndpoint(GetType(WcfProxyVerChecker.IService1), oBinding, WcfAddress)
        oHost.Open()
        oListener.Prefixes.Add("http://*:" & nPort & "/")
        oListener.Start()
        Dim oThread As New Threading.Thread(AddressOf Listen) With {.IsBackground = True}
        oThread.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        oListener.Close()
        oHost.Close()
    End Sub

    ' Gateway END asks the market's folders, any other the LAN server's own update folder.
    Private Shared Function IsEnd(ByVal sGateWay As String) As Boolean
        Return UCase(sGateWay) = "END"
    End Function

    Friend Function VerCheck(ByVal sKey As String, ByVal sNo1 As String, ByVal sMarketId As String, ByVal Bytes() As Byte, ByVal sGateWay As String, ByVal sOther() As String) As Byte()
        If IsEnd(sGateWay) Then Return oServer.VerCheck(sKey, sNo1, sMarketId, Bytes, sOther)
        Return oServer.VerCheckFromDream2(sKey, sNo1, sMarketId, Bytes, sOther)
    End Function

    Private Function PackagePath(ByVal sGateWay As String, ByVal sBz As String, ByVal sFile As String) As String
        Return If(IsEnd(sGateWay), oServer.sServerUpdatePath, oServer.sUpdatePath & "\update") & "\" & sBz & "\" & sFile
    End Function

    Friend Function FileLength(ByVal sGateWay As String, ByVal sBz As String, ByVal sFile As String) As Long
        Dim sPath As String = PackagePath(sGateWay, sBz, sFile)
        Return If(File.Exists(sPath), New FileInfo(sPath).Length, -1)
    End Function

    ' Chunk n (from 1) holds buffer + 1 bytes, as a Visual Basic array Dim b(buffer) does.
    Friend Function DownloadFileBybyte(ByVal sGateWay As String, ByVal sBz As String, ByVal sFile As String, ByVal buffer As Long, ByVal n As Long) As Byte()
        Dim sPath As String = PackagePath(sGateWay, sBz, sFile)
        If Not File.Exists(sPath) Then Return Nothing
        Using fs As New FileStream(sPath, FileMode.Open, FileAccess.Read)
            Dim nStart As Long = (n - 1) * (buffer + 1)
            Dim b(CInt(Math.Max(0, Math.Min(buffer + 1, fs.Length - nStart))) - 1) As Byte
            If b.Length > 0 Then
                fs.Position = nStart
                fs.Read(b, 0, b.Length)
            End If
            Return b
        End Using
    End Function

    ' Each SQL "select * from <table> [where <condition>]" runs on <data>\<table>.xml.
    Private Function GetAccessDset(ByVal sSql() As String, ByVal sTableName() As String) As DataSet
        Dim ds As New DataSet()
        For i As Integer = 0 To sSql.Length - 1
            Dim m As Match = Regex.Match(sSql(i), "^\s*select\s+\*\s+from\s+(\w+)(?:\s+where\s+(.+?))?\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not m.Success Then Throw New NotSupportedException("SQL not served: " & sSql(i))
            Dim dSource As New DataTable()
            dSource.ReadXml(Path.Combine(sData, m.Groups(1).Value & ".xml"))
            Dim dTable As DataTable = dSource.Clone()
            dTable.TableName = sTableName(i)
            For Each dRow As DataRow In dSource.Select(m.Groups(2).Value)
                dTable.ImportRow(dRow)
            Next
            ds.Tables.Add(dTable)
        Next
        ds.AcceptChanges()
        Return ds
    End Function

    Private Sub Listen()
        Do While oListener.IsListening
            Dim oContext As HttpListenerContext
            Try
                oContext = oListener.GetContext()
            Catch ex As Exception
                Exit Do
            End Try
            Threading.ThreadPool.QueueUserWorkItem(Sub() Answer(oContext))
        Loop
    End Sub

    Private Sub Answer(ByVal oContext As HttpListenerContext)
        Dim sPath As String = oContext.Request.Url.AbsolutePath.ToLowerInvariant()
        Dim sBody As String = ""
        oContext.Response.ContentType = "text/xml; charset=utf-8"
        Try
            If sPath.EndsWith("/getipserver.aspx") Then
                oContext.Response.ContentType = "text/plain; charset=utf-8"
                Dim dMarket As New DataTable()
                dMarket.ReadXml(Path.Combine(sData, "market1.xml"))
                If oContext.Request.QueryString("Command") = "Get_UpdateServer" AndAlso
                    dMarket.Select().Any(Function(r) r("marketid").ToString() = oContext.Request.QueryString("marketid")) Then
                    sBody = "http://127.0.0.1:" & nPort & "/WebServicesVerChecker.asmx"
                End If
            ElseIf sPath.EndsWith(".asmx") Then
                sBody = AnswerSoap(oContext.Request.InputStream)
            Else
                oContext.Response.StatusCode = 404
            End If
        Catch ex As Exception
            oContext.Response.StatusCode = 500
            sBody = "<?xml version=""1.0"" encoding=""utf-8""?><soap:Envelope xmlns:soap=""" & SoapNs & """><soap:Body><soap:Fault><faultcode>soap:Server</faultcode><faultstring>" &
                System.Security.SecurityElement.Escape(ex.Message) & "</faultstring></soap:Fault></soap:Body></soap:Envelope>"
        End Try
        Dim bBody() As Byte = New Text.UTF8Encoding(False).GetBytes(sBody)
        oContext.Response.ContentLength64 = bBody.Length
        oContext.Response.OutputStream.Write(bBody, 0, bBody.Length)
        oContext.Response.Close()
    End Sub

    ' A SOAP 1.1 document/literal call as WebVerChecker.WebServicesVerChecker sends it.
    Private Function AnswerSoap(ByVal oRequest As Stream) As String
        Dim oDoc As New XmlDocument()
        ' A GET, such as a request for ?wsdl, carries no XML body, so Load throws and the caller
        ' gets a SOAP fault with status 500; ASP.NET web services answer ?wsdl with the service
        ' description instead.
        oDoc.Load(oRequest)
        ' The method is chosen from the first element inside the SOAP 1.1 Body, and the SOAPAction
        ' header is never read, unlike ASP.NET web services, which route on SOAPAction by default.
        ' A SOAP 1.2 envelope has no Body in this namespace, so indexing the empty node list
        ' throws and the caller gets a fault, whereas ASP.NET web services accept SOAP 1.2 as
        ' well.
        Dim oCall As XmlElement = oDoc.GetElementsByTagName("Body", SoapNs)(0).SelectSingleNode("*")
        Dim ParamText As Func(Of String, String) = Function(sName) oCall(sName, oCall.NamespaceURI)?.InnerText
        Dim ParamTexts As Func(Of String, String()) = Function(sName) oCall(sName, oCall.NamespaceURI)?.ChildNodes.Cast(Of XmlNode)().Select(Function(x) x.InnerText).ToArray()
        Dim oResult As Object
        Select Case oCall.LocalName
            Case "test"
                oResult = "OK"
            Case "VerCheck"
                oResult = VerCheck(ParamText("sKey"), ParamText("sNo1"), ParamText("sMarketId"), Convert.FromBase64String(ParamText("Bytes")), ParamText("sGateWay"), ParamTexts("sOther"))
            Case "FileLength"
                oResult = FileLength("END", ParamText("sBz"), ParamText("sFile"))
            Case "DownloadFileBybyte"
                oResult = DownloadFileBybyte("END", ParamText("sBz"), ParamText("sFile"), CLng(ParamText("buffer")), CLng(ParamText("n")))
            Case "GetAccessDset"
                oResult = GetAccessDset(ParamTexts("sSql"), ParamTexts("sTableName"))
            Case Else
                Throw New NotSupportedException("No such method: " & oCall.LocalName)
        End Select
        Dim oText As New StringWriter()
        Using w As XmlWriter = XmlWriter.Create(oText, New XmlWriterSettings With {.OmitXmlDeclaration = True})
            w.WriteStartElement("soap", "Envelope", SoapNs)
            w.WriteStartElement("Body", SoapNs)
            w.WriteStartElement(oCall.LocalName & "Response", "http://tempuri.org/")
            If oResult IsNot Nothing Then
                w.WriteStartElement(oCall.LocalName & "Result")
                If TypeOf oResult Is DataSet Then
                    CType(oResult, DataSet).WriteXmlSchema(w)
                    CType(oResult, DataSet).WriteXml(w, XmlWriteMode.DiffGram)
                ElseIf TypeOf oResult Is Byte() Then
                    w.WriteString(Convert.ToBase64String(CType(oResult, Byte())))
                Else
                    w.WriteString(oResult.ToString())
                End If
            End If
        End Using
        Return oText.ToString()
    End Function

    <ServiceBehavior(InstanceContextMode:=InstanceContextMode.Single, ConcurrencyMode:=ConcurrencyMode.Multiple)>
    Private Class WcfService
        Implements WcfProxyVerChecker.IService1
        Private ReadOnly oHost As VerCheckerHost

        Public Sub New(ByVal oVerCheckerHost As VerCheckerHost)
            oHost = oVerCheckerHost
        End Sub

        Public Function test() As String Implements WcfProxyVerChecker.IService1.test
            Return "OK"
        End Function

        Public Function VerCheck(ByVal sKey As String, ByVal sNo1 As String, ByVal sMarketId As String, ByVal Bytes() As Byte, ByVal sGateWay As String, ByVal sOther() As String) As Byte() Implements WcfProxyVerChecker.IService1.VerCheck
            Return oHost.VerCheck(sKey, sNo1, sMarketId, Bytes, sGateWay, sOther)
        End Function

        Public Function FileLength(ByVal sGateWay As String, ByVal sBz As String, ByVal sFile As String) As Long Implements WcfProxyVerChecker.IService1.FileLength
            Return oHost.FileLength(sGateWay, sBz, sFile)
        End Function

        Public Function DownloadFileBybyte(ByVal sGateWay As String, ByVal sBz As String, ByVal sFile As String, ByVal buffer As Long, ByVal n As Long) As Byte() Implements WcfProxyVerChecker.IService1.DownloadFileBybyte
            Return oHost.DownloadFileBybyte(sGateWay, sBz, sFile, buffer, n)
        End Function

        Public Function getSystemDateTime() As Date Implements WcfProxyVerChecker.IService1.getSystemDateTime
            Return Date.Now
        End Function
    End Class
End Class
