' Stand-in for the vendor's cloud portal services, written from this project's callers: the
' operation of WebService/RequestToken.asmx that src/WebRequestToken.vb calls (SOAP 1.1,
' http://tempuri.org/, as the client's message contracts in src/RequestTokenHttp expect).
Imports System.Web.Script.Serialization
Imports System.Web.Services

Namespace CloudPortal

    <WebService(Namespace:="http://tempuri.org/")>
    <WebServiceBinding(ConformsTo:=WsiProfiles.BasicProfile1_1)>
    Public Class RequestToken
        Inherits WebService

        ''' <summary>
        ''' The customer's access token as token JSON, valid for one hour from now (expires_on in
        ''' seconds since 1970-01-01 UTC). Every call hands out a fresh expiry, so forceUpdate
        ''' changes nothing.
        ''' </summary>
        <WebMethod()>
        Public Function UpdaterTokenFile(webcode As String, customer As String, pass As String, forceUpdate As Boolean) As returnString
            Try
                Dim c As Dictionary(Of String, Object) = Customers.Find(webcode, customer, pass)
                If c Is Nothing Then
                    Return New returnString With {.responseState = "error", .responseValue = "Wrong web code, customer or password."}
                End If
                Dim expiresOn As Long = CLng((DateTime.UtcNow.AddHours(1) - New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds)
                Dim token As New Dictionary(Of String, Object) From {
                    {"token_type", "Bearer"},
                    {"access_token", CStr(c("accessToken"))},
                    {"expires_on", expiresOn.ToString()}}
                Return New returnString With {.responseState = "ok", .responseValue = String.Empty, .returnValue = New JavaScriptSerializer().Serialize(token)}
            Catch ex As Exception
                Return New returnString With {.responseState = "error", .responseValue = ex.Message}
            End Try
        End Function

    End Class

End Namespace
