Imports System.Runtime.Serialization
Imports System.ServiceModel

' Message contracts of the RequestTokenSoap operation UpdaterToken, in the pattern that
' RequestTokenHttp.vb shows for UpdaterTokenFile (UpdaterTokenRequestBody is in
' RequestPageHttp/Reference.4.vb, UpdaterTokenResponseBody in RequestTokenHttp.vb).

Namespace RequestTokenHttp
    <MessageContract(IsWrapped:=False)>
    Public Class UpdaterTokenRequest
        <MessageBodyMember(Name:="UpdaterToken", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As UpdaterTokenRequestBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UpdaterTokenRequestBody)
            Me.Body = Body
        End Sub
    End Class

    <MessageContract(IsWrapped:=False)>
    Public Class UpdaterTokenResponse
        <MessageBodyMember(Name:="UpdaterTokenResponse", [Namespace]:="http://tempuri.org/", Order:=0)>
        Public Body As UpdaterTokenResponseBody
        Public Sub New()
        End Sub
        Public Sub New(ByVal Body As UpdaterTokenResponseBody)
            Me.Body = Body
        End Sub
    End Class
End Namespace
