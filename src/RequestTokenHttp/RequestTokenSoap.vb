' Defines the client contract for a token service with two operations. Each takes one request
' wrapper, returns one response wrapper and is dispatched by its SOAP action string.
Option Strict Off
Option Explicit On

Imports System
Imports System.ServiceModel

Namespace RequestTokenHttp

    ''' <summary>
    ''' ConfigurationName must match the contract name used by the client endpoint in configuration.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="RequestTokenHttp.RequestTokenSoap")>  _
    Public Interface RequestTokenSoap

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UpdaterToken", ReplyAction:="*")>  _
        Function UpdaterToken(ByVal request As UpdaterTokenRequest) As UpdaterTokenResponse

        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UpdaterTokenFile", ReplyAction:="*")>  _
        Function UpdaterTokenFile(ByVal request As UpdaterTokenFileRequest) As UpdaterTokenFileResponse
    End Interface

End Namespace
