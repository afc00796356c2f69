' Client side of a SOAP service with two operations, UpdaterToken and UpdaterTokenFile, each
' taking a web code, customer, pass and force-update flag. Data-contract body classes hold either
' those four values or the single result. Message-contract classes place those bodies directly in
' the SOAP body, unwrapped, in the service's XML namespace. RequestTokenSoapClient builds on
' ClientBase: its four-argument overloads fill a request body, send it through the channel, and
' unwrap returnToken or returnString from the response body.
Imports System.ServiceModel

Namespace RequestTokenHttp

    ''' <summary>
    ''' Response body for UpdaterToken. A result left as Nothing is omitted from the XML on send,
    ''' and an absent element deserialises as Nothing.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UpdaterTokenResponseBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UpdaterTokenResult As returnToken
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal UpdaterTokenResult As returnToken)
            MyBase.New
            Me.UpdaterTokenResult = UpdaterTokenResult
        End Sub
    End Class
    
    ''' <summary>
    ''' Unwrapped message contract: the Body member becomes the SOAP body's only child, instead of
    ''' sitting inside an extra wrapper element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UpdaterTokenFileRequest
        
        ''' <summary>
        ''' The element name and namespace given here are what the service reads as the operation's
        ''' request element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdaterTokenFile", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UpdaterTokenFileRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As UpdaterTokenFileRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UpdaterTokenFileRequestBody
        
        ''' <summary>
        ''' Order fixes the element sequence webcode, customer, pass, forceUpdate. Because
        ''' EmitDefaultValue is false, a string left as Nothing is omitted rather than sent as nil.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public webcode As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=1)>  _
        Public customer As String
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=2)>  _
        Public pass As String
        
        ''' <summary>
        ''' Without EmitDefaultValue false, forceUpdate is always sent, including when it is False.
        ''' </summary>
        <System.Runtime.Serialization.DataMemberAttribute(Order:=3)>  _
        Public forceUpdate As Boolean
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal webcode As String, ByVal customer As String, ByVal pass As String, ByVal forceUpdate As Boolean)
            MyBase.New
            Me.webcode = webcode
            Me.customer = customer
            Me.pass = pass
            Me.forceUpdate = forceUpdate
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false)>  _
    Public Class UpdaterTokenFileResponse
        
        ''' <summary>
        ''' Names the response element UpdaterTokenFileResponse, and its body class reads the
        ''' UpdaterTokenFileResult element as returnString.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="UpdaterTokenFileResponse", [Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Body As UpdaterTokenFileResponseBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Body As UpdaterTokenFileResponseBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.Runtime.Serialization.DataContractAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UpdaterTokenFileResponseBody
        
        <System.Runtime.Serialization.DataMemberAttribute(EmitDefaultValue:=false, Order:=0)>  _
        Public UpdaterTokenFileResult As returnString
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal UpdaterTokenFileResult As returnString)
            MyBase.New
            Me.UpdaterTokenFileResult = UpdaterTokenFileResult
        End Sub
    End Class
    
    ''' <summary>
    ''' Each constructor maps to the ClientBase constructor of the same shape. No argument uses the
    ''' client endpoint configured for RequestTokenSoap, a configuration name picks a named
    ''' endpoint, and a remote address overrides that endpoint's address. A binding together with an
    ''' address needs no configuration at all.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class RequestTokenSoapClient
        Inherits System.ServiceModel.ClientBase(Of RequestTokenHttp.RequestTokenSoap)
        Implements RequestTokenHttp.RequestTokenSoap
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub
        
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Overloads Function UpdaterToken(ByVal request As RequestTokenHttp.UpdaterTokenRequest) As RequestTokenHttp.UpdaterTokenResponse Implements RequestTokenHttp.RequestTokenSoap.UpdaterToken
            ' Hands the message as it is to the channel, which serialises it, sends it and waits
            ' for the reply.
            Return MyBase.Channel.UpdaterToken(request)
        End Function
        
        ''' <summary>
        ''' Convenience form: fills a new request body with the four arguments and calls the
        ''' operation through the RequestTokenSoap interface, which reaches the forwarding method
        ''' above. It returns only the result taken from the response body.
        ''' </summary>
        Public Overloads Function UpdaterToken(ByVal webcode As String, ByVal customer As String, ByVal pass As String, ByVal forceUpdate As Boolean) As returnToken
            Dim inValue As UpdaterTokenRequest = New UpdaterTokenRequest
            inValue.Body = New UpdaterTokenRequestBody
            inValue.Body.webcode = webcode
            inValue.Body.customer = customer
            inValue.Body.pass = pass
            inValue.Body.forceUpdate = forceUpdate
            Dim retVal As UpdaterTokenResponse = CType(Me,RequestTokenHttp.RequestTokenSoap).UpdaterToken(inValue)
            Return retVal.Body.UpdaterTokenResult
        End Function
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Public Overloads Function UpdaterTokenFile(ByVal request As RequestTokenHttp.UpdaterTokenFileRequest) As RequestTokenHttp.UpdaterTokenFileResponse Implements RequestTokenHttp.RequestTokenSoap.UpdaterTokenFile
            ' Same channel forwarding as UpdaterToken, but for the file operation.
            Return MyBase.Channel.UpdaterTokenFile(request)
        End Function
        
        ''' <summary>
        ''' Mirrors the four-argument UpdaterToken overload but returns the returnString result of
        ''' the file operation.
        ''' </summary>
        Public Overloads Function UpdaterTokenFile(ByVal webcode As String, ByVal customer As String, ByVal pass As String, ByVal forceUpdate As Boolean) As returnString
            Dim inValue As UpdaterTokenFileRequest = New UpdaterTokenFileRequest
            inValue.Body = New UpdaterTokenFileRequestBody
            inValue.Body.webcode = webcode
            inValue.Body.customer = customer
            inValue.Body.pass = pass
            inValue.Body.forceUpdate = forceUpdate
            Dim retVal As UpdaterTokenFileResponse = CType(Me,RequestTokenHttp.RequestTokenSoap).UpdaterTokenFile(inValue)
            Return retVal.Body.UpdaterTokenFileResult
        End Function
    End Class
    
End Namespace
