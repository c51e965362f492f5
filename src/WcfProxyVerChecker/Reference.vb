Namespace WcfProxyVerChecker
    
    ''' <summary>
    ''' The contract of the LAN update service at net.tcp://ServerIp:42222/WcfVerCherker.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="WcfProxyVerChecker.IService1")>  _
    Public Interface IService1
        
        ''' <summary>
        ''' WCF matches messages to operations by Action, so the service must use these exact Action
        ''' and ReplyAction strings. tempuri.org is WCF's default namespace for a contract declared
        ''' without one.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/test", ReplyAction:="http://tempuri.org/IService1/testResponse")>  _
        Function test() As String
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/VerCheck", ReplyAction:="http://tempuri.org/IService1/VerCheckResponse")>  _
        Function VerCheck(ByVal sKey As String, ByVal sNo1 As String, ByVal sMarketId As String, ByVal Bytes() As Byte, ByVal sGateWay As String, ByVal sOther() As String) As Byte()
        
        ''' <summary>
        ''' The gateway, folder name and file name reach the service unchanged. The proxy adds no
        ''' checks of its own.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/FileLength", ReplyAction:="http://tempuri.org/IService1/FileLengthResponse")>  _
        Function FileLength(ByVal sGateWay As String, ByVal sBz As String, ByVal sFile As String) As Long
        
        ''' <summary>
        ''' buffer and n are passed through as given. The service decides which slice of the file
        ''' they select, so a client's chunk loop must follow the same rule as the server.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/DownloadFileBybyte", ReplyAction:="http://tempuri.org/IService1/DownloadFileBybyteResponse")>  _
        Function DownloadFileBybyte(ByVal sGateWay As String, ByVal sBz As String, ByVal sFile As String, ByVal buffer As Long, ByVal n As Long) As Byte()
        
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/IService1/getSystemDateTime", ReplyAction:="http://tempuri.org/IService1/getSystemDateTimeResponse")>  _
        Function getSystemDateTime() As Date
    End Interface
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Partial Public Class Service1Client
        Inherits System.ServiceModel.ClientBase(Of WcfProxyVerChecker.IService1)
        Implements WcfProxyVerChecker.IService1
        
        ''' <summary>
        ''' Binding and address are given directly, so no endpoint is needed in the config file.
        ''' Message size limits and reader quotas come from this binding, so large byte arrays fail
        ''' unless the binding raises them.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        ''' <summary>
        ''' Each member forwards to ClientBase's Channel, which opens on first use. Communication
        ''' failures surface as exceptions from these calls. A client whose channel has faulted must
        ''' be aborted and replaced rather than used again.
        ''' </summary>
        Public Function test() As String Implements WcfProxyVerChecker.IService1.test
            Return MyBase.Channel.test
        End Function
        
        Public Function VerCheck(ByVal sKey As String, ByVal sNo1 As String, ByVal sMarketId As String, ByVal Bytes() As Byte, ByVal sGateWay As String, ByVal sOther() As String) As Byte() Implements WcfProxyVerChecker.IService1.VerCheck
            Return MyBase.Channel.VerCheck(sKey, sNo1, sMarketId, Bytes, sGateWay, sOther)
        End Function
        
        Public Function FileLength(ByVal sGateWay As String, ByVal sBz As String, ByVal sFile As String) As Long Implements WcfProxyVerChecker.IService1.FileLength
            Return MyBase.Channel.FileLength(sGateWay, sBz, sFile)
        End Function
        
        Public Function DownloadFileBybyte(ByVal sGateWay As String, ByVal sBz As String, ByVal sFile As String, ByVal buffer As Long, ByVal n As Long) As Byte() Implements WcfProxyVerChecker.IService1.DownloadFileBybyte
            Return MyBase.Channel.DownloadFileBybyte(sGateWay, sBz, sFile, buffer, n)
        End Function
        
        Public Function getSystemDateTime() As Date Implements WcfProxyVerChecker.IService1.getSystemDateTime
            Return MyBase.Channel.getSystemDateTime
        End Function
    End Class
End Namespace
